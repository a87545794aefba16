' Gathers the inputs for a batch DWG-to-PDF run and, once the user confirms, publishes them into
' the shared DWG2PDF.PrintOptionsData before closing. Drawings are collected in lbxDwgs, either as
' loose files or as one folder entry. The convert button copies them into a temp working folder
' with MoveFileAndDir, validates the printer and page choices with CheckInput, saves the choices
' with WriteConfig, and only then sets CanGo and calls InputPrintData. ReadConfig restores the
' same settings on load from the same file, so both methods depend on one shared line order. The
' window can be dragged by its body or its title label.
Imports System
Imports System.Collections.Generic

Imports System.Windows.Forms



Imports System.Threading.Thread
Imports System.Diagnostics
Imports System.IO
Imports System.Drawing

Public Class BRAVETIX_FrmNoAds
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set to False whenever files are added through the file dialog; the folder button leaves it
    ''' untouched.
    ''' </summary>
    Public isFolder As Boolean = False
    ''' <summary>
    ''' Becomes True only after every check in Button2_Click has passed, and LinkLabel7_Click clears
    ''' it before closing, so it tells a confirmed run apart from a dismissed form.
    ''' </summary>
    Public CanGo As Boolean = False
    Public _RightFlag As Integer
#Region "方便用户的窗体移动"
    ''' <summary>
    ''' Cursor position relative to the form's top-left corner. It is captured when the mouse goes
    ''' down and subtracted on each move, so the window does not jump to the cursor.
    ''' </summary>
    Private offset As Point
#End Region

    ''' <summary>
    ''' Copied from chkIsReplaceShx only on a successful confirm, right before the form closes.
    ''' </summary>
    Public IsReplaceShx As Boolean = False

#Region "应用程序信息"
    ''' <summary>
    ''' Only the first five characters appear in the title, while the full string goes to the
    ''' settings panel and RoleConfig.
    ''' </summary>
    Private Const APP_VER As String = "3.3.5.20130108_Release"
    ''' <summary>
    ''' Resolved against the parent of the executable's folder; the leading backslash is swapped for
    ''' the platform separator in LinkLabel6_Click.
    ''' </summary>
    Private Const APP_HELP As String = "\DWG批转PDF工具用户手册V3.3.5.pdf"
    Private strPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    Private APP_NAME As String = "DWG批转PDF工具"
#End Region
#Region "关于关注、分享、反馈的QQ、SINA链接"
    ''' <summary>
    ''' Declared without As, so it is typed Object and every Encrypt call on it is late-bound.
    ''' </summary>
    Private jm = New AppRole.Jiami()

    ''' <summary>
    ''' Encrypted copies of the stored login name and password, URL-encoded into the site links.
    ''' UC_Set1_Load replaces both with values read through RoleConfig.
    ''' </summary>
    Private logname As String = jm.Encrypt(AppRole.Login.lname, "ENCRYPTION_KEY")
    Private pwd As String = jm.Encrypt(AppRole.Login.lpwd, "ENCRYPTION_KEY")
    Private pid As String = AppRole.RoleConfig.Pid
    Private urlJL As String = "http://wpa.qq.com/msgrd?V=1&Uin=100000000&Site=example&Menu=yes"
    Private urlSina As String = "http://weibo.com/example"
    Private urlQQ As String = "http://t.qq.com/example"
#End Region
    Public num As Integer = 0

    ''' <summary>
    ''' The title label gets the same MouseDown handler because it covers part of the form, and a
    ''' drag must be able to start on either surface. MouseMove is wired through Handles instead.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.MouseDown, AddressOf BRAVETIX_FrmNoAds_MouseDown
        AddHandler labTitle.MouseDown, AddressOf BRAVETIX_FrmNoAds_MouseDown
    End Sub

    ''' <summary>
    ''' Appends every chosen file without clearing the list, so repeated picks accumulate. Loose
    ''' files have no folder structure, so keep-directory is switched off and disabled.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try

            OpenFileDialog1.Multiselect = True
            ' Cleared so the dialog opens with an empty name box instead of the previous
            ' selection.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Filter = "DWG文件 (*.dwg)|*.dwg|所有文件 (*.*)|*.*"
            Dim filesText As String

            If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                For Each filesText In OpenFileDialog1.FileNames
                    lbxDwgs.Items.Add(filesText)
                Next
                isFolder = False
                chkIsKeepDir.Enabled = False
                chkIsKeepDir.Checked = False
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    Private Sub Button8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Click
        Try
            If lbxDwgs.SelectedItems.Count >= 0 Then
                Dim item As Object
                For Each item In lbxDwgs.SelectedItems
                    lbxDwgs.Items.Remove(item)
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    Private Sub Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button10.Click
        lbxDwgs.Items.Clear()
    End Sub

    ''' <summary>
    ''' Starts the browser at the current save folder when that folder exists. The text box is only
    ''' changed when the user presses OK.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = True
            If System.IO.Directory.Exists(txtAutoSaveDir.Text) = True Then
                FolderBrowserDialog1.SelectedPath = txtAutoSaveDir.Text
            End If
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtAutoSaveDir.Text = FolderBrowserDialog1.SelectedPath
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order. The list must be non-empty and a save folder named; a
    ''' missing folder is created; the drawings are copied to the temp folder; CheckInput validates
    ''' the choices; WriteConfig must succeed; only then are CanGo, InputPrintData and closing
    ''' reached. Any early exit leaves CanGo False and the form open.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If lbxDwgs.Items.Count <= 0 Then
            MsgBox("请添加DWG文件！", MsgBoxStyle.Information, "警告")
            Button4.Focus()
            Exit Sub
        ElseIf txtAutoSaveDir.Text = "" Then
            MsgBox("保存地址不能为空！", MsgBoxStyle.Information, "警告")
            Exit Sub
        End If
        If IO.Directory.Exists(txtAutoSaveDir.Text.ToString) = False Then My.Computer.FileSystem.CreateDirectory(txtAutoSaveDir.Text.ToString)
        ' MoveFileAndDir returns an empty list after any copy error, and a folder with no .dwg
        ' files also yields none. The next check catches both cases.
        DWG2PDF.PrintOptionsData.DwgList = MoveFileAndDir(lbxDwgs)
        If DWG2PDF.PrintOptionsData.DwgList.Count <= 0 Then
            MsgBox("请选择DWG文件或者包含DWG文件的文件夹", MsgBoxStyle.Information, "警告")
            Exit Sub
        End If

        If CheckInput() = False Then Exit Sub

        If WriteConfig() = False Then Exit Sub

        CanGo = True
        InputPrintData()
        IsReplaceShx = chkIsReplaceShx.Checked
        Me.Close()
    End Sub
    ''' <summary>
    ''' Finds where the chosen virtual printer writes its PDFs. Flag 1 scans subkeys of a per-user
    ''' key and takes AutoSaveDir from one whose Installed value is 1. Flag 2 scans subkeys of a
    ''' machine-wide key. Flag 3 builds a folder under My Documents, creating it if needed and
    ''' adding a trailing backslash. Any other flag gives an empty string.
    ''' </summary>
    Private Function GetPdfDirectory(ByVal Flag As Integer) As String
        GetPdfDirectory = ""
        Try
            If Flag <> 1 And Flag <> 2 And Flag <> 3 Then
                Return ""
            End If
            Dim k As Microsoft.Win32.RegistryKey
            If Flag <> 3 Then
                If Flag = 1 Then k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\FinePrint Software", False)
                If Flag = 2 Then k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Adobe\Acrobat Distiller", False)

                Dim Subkeys As String()
                ' If the key does not exist, OpenSubKey gives Nothing and this call throws. The
                ' empty Catch then returns the empty string assigned at the top.
                Subkeys = k.GetSubKeyNames
                k.Close()
                Dim x As String
                ' A later subkey overwrites an earlier result. For Flag 1 the last subkey marked
                ' installed wins. For Flag 2 every subkey assigns, so the last subkey's answer
                ' stands, even an empty one.
                For Each x In Subkeys
                    Dim AcrobatV As String = x

                    Dim Installed As Integer = 0
                    If Flag = 1 Then
                        Installed = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" & AcrobatV, "Installed", 0)
                        If Installed = 1 Then GetPdfDirectory = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" & AcrobatV, "AutoSaveDir", "").ToString
                    End If
                    If Flag = 2 Then
                        ' The default value holds a number. Below 2 it gives an empty result;
                        ' otherwise that number, as text, names the value that holds the path. For
                        ' example, a FolderNumber of 3 reads the value named "3".
                        Dim FolderNumber As Long = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & AcrobatV & "\AdobePDFOutputFolder", "", 0)
                        If FolderNumber < 2 Then
                            GetPdfDirectory = ""
                        Else
                            GetPdfDirectory = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & AcrobatV & "\AdobePDFOutputFolder", FolderNumber.ToString, "")
                        End If
                    End If
                Next
            Else
                GetPdfDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\PDFCreator"

                If Not System.IO.Directory.Exists(GetPdfDirectory) Then System.IO.Directory.CreateDirectory(GetPdfDirectory)

                GetPdfDirectory = GetPdfDirectory & "\"
            End If

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Validates the copied drawings and the form's choices. At the first failure it focuses the
    ''' offending control and returns False. It also fills txtPrintOutPath from the registry
    ''' according to which name fragment the chosen printer contains. If several fragments match,
    ''' the last test overrides the earlier ones.
    ''' </summary>
    Private Function CheckInput() As Boolean
        Dim BigDwgNum As Integer = 0
        For Each dd As DWG2PDF.DwgPrintdata In DWG2PDF.PrintOptionsData.DwgList
            ' 1024& * 1024& * 50 is 52,428,800 bytes; the & suffix makes the factors Long. FileLen
            ' measures the temp copies made by MoveFileAndDir, which have the same size as the
            ' originals.
            If FileLen(dd.dwgFile) > 1024& * 1024& * 50 Then BigDwgNum += 1
        Next

        If BigDwgNum > 0 Then
            ' Choosing OK aborts so the user can replace the drawings; Cancel carries on with the
            ' large files.
            If MsgBox("单张图纸大小超过10M，为了不影响转换速度，建议优化图纸大小！", MsgBoxStyle.OkCancel, "警告") = MsgBoxResult.Ok Then
                Button4.Focus()
                Return False
            End If
        End If
        ''判断打印机设置
        If cmbPlotConfigNames.SelectedIndex < 0 Then
            MsgBox("请选择虚拟打印机！", MsgBoxStyle.Information, "警告")
            cmbPlotConfigNames.Focus()
            Return False
        End If
        ' Cleared first, so a printer matching none of the three fragments ends with an empty path
        ' and is rejected below. This also overrides any path chosen with Button6 or restored by
        ' ReadConfig.
        txtPrintOutPath.Text = ""
        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("pdffactory") Then
            txtPrintOutPath.Text = GetPdfDirectory(1)
        End If
        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("adobe") Then
            txtPrintOutPath.Text = GetPdfDirectory(2)
        End If
        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("pdfcreator") Then
            txtPrintOutPath.Text = GetPdfDirectory(3)
        End If
        If txtPrintOutPath.Text.Trim = "" Then
            MsgBox("无法读取虚拟打印机设置中的PDF输出位置，请退出AutoCAD，并在打印机设置中进行设置！", MsgBoxStyle.Information, "警告")
            Return False
        End If
        ''判断PDF图面设置
        If cmbAppointTuFu.SelectedIndex < 0 Then
            MsgBox("请指定图幅！", MsgBoxStyle.Information, "警告")
            cmbAppointTuFu.Focus()
            Return False
        End If
        If cmbPlotStyleSheet.SelectedIndex < 0 Then
            MsgBox("请指定样式！", MsgBoxStyle.Information, "警告")
            cmbPlotStyleSheet.Focus()
            Return False
        End If
        ''//保存位置
        If System.IO.Directory.Exists(txtAutoSaveDir.Text) = False Then
            MsgBox("保存位置不存在！", MsgBoxStyle.Information, "警告")
            txtAutoSaveDir.Focus()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes nine settings, one per line, to dwg2pdf.sav in the user's temp folder, overwriting
    ''' any earlier file. ReadConfig reads the lines back in exactly this order, so adding or
    ''' reordering a setting means changing both methods. Paper size is stored by index, while
    ''' printer and style are stored by display text. A failure shows a message and returns False,
    ''' which stops Button2_Click.
    ''' </summary>
    Private Function WriteConfig() As Boolean
        Try
            Dim configFile As String = System.IO.Path.GetTempPath + "dwg2pdf.sav"
            Dim sw As New System.IO.StreamWriter(configFile, False)
            ' CheckInput has already ensured both combo boxes have a selection, so these indexers
            ' never receive -1 here.
            sw.WriteLine(cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString)
            sw.WriteLine(txtPrintOutPath.Text)
            sw.WriteLine(cmbAppointTuFu.SelectedIndex.ToString)
            sw.WriteLine(cmbPlotStyleSheet.Items(cmbPlotStyleSheet.SelectedIndex).ToString)
            sw.WriteLine(chkAutoSeparate.Checked.ToString)
            sw.WriteLine(txtAutoSaveDir.Text)
            sw.WriteLine(chkIsKeepDir.Checked.ToString)
            sw.WriteLine(chkAddTuFu.Checked.ToString)
            sw.WriteLine(RadioButton1.Checked.ToString)
            sw.Close()
            Return True
        Catch ex As Exception
            MsgBox("写配置文件失败：" + ex.Message, MsgBoxStyle.Information, "警告")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Restores the saved settings, each one guarded by EndOfStream, so a shorter file leaves the
    ''' remaining controls as they are. Printer and style names are matched against the current
    ''' items ignoring case and surrounding spaces. A saved name that is no longer listed leaves
    ''' that selection unchanged.
    ''' </summary>
    Private Sub ReadConfig()
        Dim configFile As String = System.IO.Path.GetTempPath + "dwg2pdf.sav"
        If System.IO.File.Exists(configFile) Then
            Dim sr As New System.IO.StreamReader(configFile)
            Dim lineValue As String
            Dim lineNo As Integer = 0
            Dim catchValue As Boolean = False
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                For o As Integer = 0 To cmbPlotConfigNames.Items.Count - 1
                    If cmbPlotConfigNames.Items(o).ToString.ToLower.Trim = lineValue.Trim.ToLower Then
                        cmbPlotConfigNames.SelectedIndex = o
                        Exit For
                    End If
                Next
            End If
            If Not sr.EndOfStream Then
                txtPrintOutPath.Text = sr.ReadLine
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                ' On text that does not parse, TryParse leaves lineNo at 0, which selects the
                ' first paper size.
                Int32.TryParse(lineValue, lineNo)
                cmbAppointTuFu.SelectedIndex = lineNo
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                For o As Integer = 0 To cmbPlotStyleSheet.Items.Count - 1
                    If cmbPlotStyleSheet.Items(o).ToString.ToLower.Trim = lineValue.Trim.ToLower Then
                        cmbPlotStyleSheet.SelectedIndex = o
                        Exit For
                    End If
                Next
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                ' Boolean.TryParse writes False for text it cannot read, so an unreadable line
                ' unticks the box.
                Boolean.TryParse(lineValue, catchValue)
                chkAutoSeparate.Checked = catchValue
            End If
            If Not sr.EndOfStream Then
                txtAutoSaveDir.Text = sr.ReadLine
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                catchValue = False
                Boolean.TryParse(lineValue, catchValue)
                chkIsKeepDir.Checked = catchValue
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                catchValue = False
                Boolean.TryParse(lineValue, catchValue)
                chkAddTuFu.Checked = catchValue
                ' The radio buttons are enabled to follow the check box, the same rule
                ' chkAddTuFu_CheckedChanged applies.
                RadioButton1.Enabled = catchValue
                rdoAddTuFuLast.Enabled = catchValue
            End If
            If Not sr.EndOfStream Then
                lineValue = sr.ReadLine
                catchValue = False
                Boolean.TryParse(lineValue, catchValue)
                RadioButton1.Checked = catchValue
                ' Only RadioButton1 is stored, because the other option is always its opposite.
                rdoAddTuFuLast.Checked = Not RadioButton1.Checked
            End If
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Choosing a folder replaces the whole list with a single entry. Its Tag is set to True so
    ''' MoveFileAndDir searches it recursively instead of copying it as one file. Keep-directory is
    ''' enabled only in this mode.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = False
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                lbxDwgs.Items.Clear()
                Dim dd As ListViewItem = lbxDwgs.Items.Add(FolderBrowserDialog1.SelectedPath)
                dd.Tag = True
                chkIsKeepDir.Enabled = True

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the PDF output folder by hand, although CheckInput rewrites this box from
    ''' the registry when the run starts.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = False
            If System.IO.Directory.Exists(txtPrintOutPath.Text) = True Then
                FolderBrowserDialog1.SelectedPath = txtPrintOutPath.Text
            End If
            If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                txtPrintOutPath.Text = FolderBrowserDialog1.SelectedPath

            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub
#Region "Sub"
    Private Sub chkAddTuFu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddTuFu.CheckedChanged
        RadioButton1.Enabled = chkAddTuFu.Checked
        rdoAddTuFuLast.Enabled = chkAddTuFu.Checked
    End Sub

#Region "窗体加载和移动"
    ''' <summary>
    ''' ReadConfig runs here, after the constructor's InitializeComponent, because it selects items
    ''' in controls that must already exist.
    ''' </summary>
    Private Sub BRAVETIX_FrmNoAds_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Substring(0, 5) keeps only the leading x.y.z part of the version string.
        labTitle.Text = APP_NAME & "V" & APP_VER.Substring(0, 5)
        ReadConfig()
    End Sub

    ''' <summary>
    ''' Acts only while the left button is held. The new location is the screen cursor minus the
    ''' saved offset, so the grabbed point stays under the cursor. For example, a cursor at
    ''' (500,300) with an offset of (40,10) puts the form at (460,290).
    ''' </summary>
    Private Sub BRAVETIX_FrmNoAds_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove, labTitle.MouseMove
        If MouseButtons.Left <> e.Button Then Exit Sub
        Dim p As Point = MousePosition
        Me.Location = New Point(p.X - offset.X, p.Y - offset.Y)
    End Sub

    ' Where the drag began: the cursor's distance from the window's corner, kept by MouseMove.
    Private Sub BRAVETIX_FrmNoAds_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        offset = New Point(MousePosition.X - Me.Left, MousePosition.Y - Me.Top)
    End Sub

#End Region

    ''' <summary>
    ''' Opened modeless, so each click creates and shows another instance.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Dim frm3 As New Form3
        frm3.Show()
    End Sub

    Private Sub LinkLabel1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.MouseHover
        Me.LinkLabel1.Image = My.Resources.icon01_hov1
    End Sub

    Private Sub LinkLabel1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.MouseLeave
        Me.LinkLabel1.Image = My.Resources.icon011
    End Sub

    Private Sub LinkLabel2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.MouseHover
        Me.LinkLabel2.Image = My.Resources.icon02_hov1
    End Sub

    Private Sub LinkLabel2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.MouseLeave
        Me.LinkLabel2.Image = My.Resources.icon021
    End Sub

    Private Sub LinkLabel3_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.MouseHover
        Me.LinkLabel3.Image = My.Resources.icon03_hov1
    End Sub

    Private Sub LinkLabel3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.MouseLeave
        Me.LinkLabel3.Image = My.Resources.icon031
    End Sub

    Private Sub LinkLabel4_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.MouseHover
        Me.LinkLabel4.Image = My.Resources.icon04_hov1
    End Sub

    Private Sub LinkLabel4_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.MouseLeave
        Me.LinkLabel4.Image = My.Resources.icon041
    End Sub

    ''' <summary>
    ''' Builds a site link carrying the encrypted login name and password plus an encrypted return
    ''' path, each URL-encoded, and hands it to xdg-open. LinkLabel2 and LinkLabel4 follow the same
    ''' pattern with a different return path.
    ''' </summary>
    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        Dim link As String = "https://www.vendor.example/does.aspx?mode=" + Net.WebUtility.UrlEncode(logname) + "&key=" + Net.WebUtility.UrlEncode(pwd) + "&returnurl=" + Net.WebUtility.UrlEncode(jm.Encrypt("Application/AppStore.aspx?pid=" + pid + "#comment", "ENCRYPTION_KEY"))
        System.Diagnostics.Process.Start("xdg-open", link)
    End Sub

    Private Sub LinkLabel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.Click
        Dim link As String = "https://www.vendor.example/does.aspx?mode=" + Net.WebUtility.UrlEncode(logname) + "&key=" + Net.WebUtility.UrlEncode(pwd) + "&returnurl=" + Net.WebUtility.UrlEncode(jm.Encrypt("Mail/FanKui.aspx", "ENCRYPTION_KEY"))
        System.Diagnostics.Process.Start("xdg-open", link)
    End Sub

    Private Sub LinkLabel3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.Click
        ' Fixed addresses need no login data and are passed straight to xdg-open.
        System.Diagnostics.Process.Start("xdg-open", urlJL)
    End Sub

    Private Sub LinkLabel4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.Click
        Dim link As String = "https://www.vendor.example/does.aspx?mode=" + Net.WebUtility.UrlEncode(logname) + "&key=" + Net.WebUtility.UrlEncode(pwd) + "&returnurl=" + Net.WebUtility.UrlEncode(jm.Encrypt("Mail/Invite.aspx?pid=" + pid, "ENCRYPTION_KEY"))
        System.Diagnostics.Process.Start("xdg-open", link)
    End Sub

    Private Sub PictureBox5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox5.Click
        System.Diagnostics.Process.Start("xdg-open", urlSina)
    End Sub

    Private Sub PictureBox6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox6.Click
        System.Diagnostics.Process.Start("xdg-open", urlQQ)
    End Sub

    Private Sub LinkLabel6_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.MouseHover
        Me.LinkLabel6.Image = My.Resources.question_hov
    End Sub
    Private Sub LinkLabel6_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.MouseLeave
        Me.LinkLabel6.Image = My.Resources.question
    End Sub

    ''' <summary>
    ''' Looks for the help file in the parent of the executable's folder. The path is wrapped in
    ''' quotes so that spaces stay inside one argument. Any error, such as a folder with no parent,
    ''' is ignored silently.
    ''' </summary>
    Private Sub LinkLabel6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.Click
        Try
            Dim dir As New System.IO.DirectoryInfo(strPath)
            Dim PPpath As String = dir.Parent.FullName
            System.Diagnostics.Process.Start("xdg-open", """" & PPpath + APP_HELP.Replace("\"c, IO.Path.DirectorySeparatorChar) & """")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel7_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseHover
        Me.LinkLabel7.Image = My.Resources.login_closed_hov
    End Sub

    Private Sub LinkLabel7_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseLeave
        Me.LinkLabel7.Image = My.Resources.login_closed
    End Sub

    ''' <summary>
    ''' CanGo is cleared so that this close cannot be taken for a confirmed run.
    ''' </summary>
    Private Sub LinkLabel7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.Click
        Me.CanGo = False
        Me.Close()
    End Sub

#End Region

    ''' <summary>
    ''' Passes the program folder, version file name, updater name and dialog texts to the shared
    ''' update check. UC_Set raises it through UpdateEvent, which is subscribed in UC_Set1_Load.
    ''' </summary>
    Private Sub CheckForUpdateFrm()
        Dim cPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim xmlFileName As String = "BRAVETIXVersion.xml"
        Dim updateFileName As String = "\BRAVETIXAutoUpdate.exe"
        Dim TitleText As String = "更新"
        Dim ContentText As String = "当前程序已经有新版本，更新前请将当前窗口中的文件进行保存。点击确定进行更新？"
        AUTOCHECK.CheckVersion.CheckVersionForAppRoleUpdate(cPath, xmlFileName, updateFileName, TitleText, ContentText)
    End Sub


#Region "关于弹出窗体的样式"
    ''' <summary>
    ''' Publishes this program's name, version, image path and freshly encrypted credentials into
    ''' the shared properties of UC_Set and RoleConfig, then subscribes to UC_Set's shared
    ''' UpdateEvent. Each load adds one more subscription, and FormClosing removes it.
    ''' </summary>
    Private Sub UC_Set1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles UC_Set1.Load '加载设置窗体

        Dim role As New AppRole.RoleConfig()
        Me.logname = jm.Encrypt(role.GetLogName(), "ENCRYPTION_KEY")
        Me.pwd = jm.Encrypt(role.GetPassWord(), "ENCRYPTION_KEY")
        AppRole.UC_Set.Pid = pid
        AppRole.UC_Set.IsSale = False
        AppRole.UC_Set.Logname = Me.logname
        AppRole.UC_Set.Password = Me.pwd
        AddHandler AppRole.UC_Set.UpdateEvent, AddressOf CheckForUpdateFrm
        AppRole.UC_Set.Pname = APP_NAME
        AppRole.UC_Set.Version = "版本：" + APP_VER
        AppRole.UC_Set.ImgPath = strPath + "\dwg2pdf.gif"
        AppRole.RoleConfig.Pid = pid
        AppRole.RoleConfig.Version = APP_VER
        AppRole.RoleConfig.AppName = APP_NAME
        AppRole.RoleConfig.ImgPath = strPath + "\dwg2pdf.gif"
        AppRole.RoleConfig.Pname = "DWG2PDF"
    End Sub

    ''' <summary>
    ''' UpdateEvent is shared, so without this removal the closed form would stay referenced and
    ''' would keep answering update requests.
    ''' </summary>
    Private Sub BRAVETIX_FrmNoAds_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        RemoveHandler AppRole.UC_Set.UpdateEvent, AddressOf CheckForUpdateFrm '如果窗体隐藏时 需要加这个语句
    End Sub
#End Region

    ''' <summary>
    ''' Sets every entry to match the box. Each entry's Checked state becomes the PrintLayout flag
    ''' of its copies in MoveFileAndDir.
    ''' </summary>
    Private Sub chkAllLayout_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllLayout.CheckedChanged
        If lbxDwgs.Items.Count > 0 Then
            Dim Item As ListViewItem
            For Each Item In lbxDwgs.Items
                Item.Checked = chkAllLayout.Checked
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies every listed drawing into %TEMP%\Dwg2PDF and returns the copies, so later steps never
    ''' touch the user's originals. That folder is deleted and recreated on each run. Any exception
    ''' stops the copying, and an empty list is returned.
    ''' </summary>
    Private Function MoveFileAndDir(ByVal dwgLst As ListView) As List(Of DWG2PDF.DwgPrintdata)
        Dim dwgList1 As New List(Of DWG2PDF.DwgPrintdata)
        Dim parentDir As String = My.Computer.FileSystem.SpecialDirectories.Temp + "\Dwg2PDF"
        Try
            If IO.Directory.Exists(parentDir) Then My.Computer.FileSystem.DeleteDirectory(parentDir, FileIO.DeleteDirectoryOption.DeleteAllContents)
            My.Computer.FileSystem.CreateDirectory(parentDir)
            For Each lvi As ListViewItem In dwgLst.Items
                ' Only the folder button sets Tag to True. File entries have no Tag, and Nothing
                ' compared with True is False, so they take the Else branch.
                If lvi.Tag = True Then
                    ' Folder contents keep their relative paths under a subfolder named after the
                    ' folder. For example, plans\x\1.dwg inside the chosen folder "plans" becomes
                    ' Dwg2PDF\plans\x\1.dwg in the temp folder.
                    Dim newParent As String = parentDir + "\" + IO.Path.GetFileNameWithoutExtension(lvi.Text)
                    Dim fs As String() = IO.Directory.GetFiles(lvi.Text, "*.dwg", IO.SearchOption.AllDirectories)
                    For Each fi As String In fs
                        Dim sf As String = fi.Replace(lvi.Text, newParent)
                        My.Computer.FileSystem.CopyFile(fi, sf)
                        Dim di As New DWG2PDF.DwgPrintdata
                        di.dwgFile = sf
                        di.PrintLayout = lvi.Checked
                        dwgList1.Add(di)
                    Next
                Else
                    ' Single files are copied flat. A file of the same name from another folder
                    ' is copied as name(1), name(2)...
                    Dim sf As String = parentDir + "\" + IO.Path.GetFileName(lvi.Text)
                    Dim n As Integer = 0
                    ' For example, if a.dwg is taken, a(1).dwg is tried, then a(2).dwg, until a
                    ' free name is found.
                    While IO.File.Exists(sf)
                        n += 1
                        sf = parentDir + "\" + IO.Path.GetFileNameWithoutExtension(lvi.Text) + "(" + n.ToString + ")" + IO.Path.GetExtension(lvi.Text)
                    End While
                    My.Computer.FileSystem.CopyFile(lvi.Text, sf, True)
                    Dim di As New DWG2PDF.DwgPrintdata
                    di.dwgFile = sf
                    di.PrintLayout = lvi.Checked
                    dwgList1.Add(di)
                End If
            Next
        Catch ex As Exception
            MsgBox("错误提示: " & ex.Message)
            ' Nothing is converted when a copy fails.
            dwgList1.Clear()
        End Try
        Return dwgList1
    End Function

    ''' <summary>
    ''' Copies the form's choices into the shared PrintOptionsData and resets OutPdfCount to zero
    ''' for the new run. Paper size is passed as display text here, unlike the saved config, which
    ''' stores its index.
    ''' </summary>
    Public Sub InputPrintData()
        DWG2PDF.PrintOptionsData.OutPdfCount = 0


        DWG2PDF.PrintOptionsData.AppointTuFu = cmbAppointTuFu.Text
        DWG2PDF.PrintOptionsData.PlotConfigName = cmbPlotConfigNames.Text
        DWG2PDF.PrintOptionsData.PrintStyleTable = cmbPlotStyleSheet.Text
        DWG2PDF.PrintOptionsData.IsAddTuFu = chkAddTuFu.Checked
        ' Keep-directory only counts in folder mode. With loose files the box is disabled, and the
        ' flag is forced False even if it was restored as ticked.
        If chkIsKeepDir.Enabled Then DWG2PDF.PrintOptionsData.IsKeepDirectory = chkIsKeepDir.Checked _
        Else DWG2PDF.PrintOptionsData.IsKeepDirectory = False
        DWG2PDF.PrintOptionsData.AutoSaveDir = txtAutoSaveDir.Text.Trim
        DWG2PDF.PrintOptionsData.AutoSeparate = chkAutoSeparate.Checked
        DWG2PDF.PrintOptionsData.AddTuFuInLast = rdoAddTuFuLast.Checked
        DWG2PDF.PrintOptionsData.PrintOutPdf = txtPrintOutPath.Text

    End Sub

    ''' <summary>
    ''' Copies every .dwg under sourceDir, searching recursively, to the same relative path under
    ''' destinationDir by replacing the source path in each file name. File.Copy refuses to
    ''' overwrite an existing file and does not create missing subfolders.
    ''' </summary>
    Private Sub CopyFilesToDestination(ByRef sourceDir As String, ByVal destinationDir As String)
        Dim files As String() = System.IO.Directory.GetFiles(sourceDir, "*.dwg", _
            IO.SearchOption.AllDirectories)
        For Each sourceFileName As String In files
            Dim destFileName As String = _
                sourceFileName.Replace(sourceDir, destinationDir)
            System.IO.File.Copy(sourceFileName, destFileName)
        Next
    End Sub

    Private Sub BRAVETIX_FrmNoAds_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

    End Sub

    Private Sub chkIsReplaceShx_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIsReplaceShx.MouseHover
        ' The tooltip text is assigned again on every hover; each assignment replaces the previous
        ' text for that control.
        ToolTip1.SetToolTip(chkIsReplaceShx, "勾选此项将使用gbcbig.shx替换图纸现有字体")
    End Sub

    Private Sub chkAutoSeparate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoSeparate.MouseHover
        ToolTip1.SetToolTip(chkAutoSeparate, "勾选此项将多张图纸拆分成单张图纸")
    End Sub

    Private Sub LinkLabel6_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked

    End Sub
End Class
