Imports System.IO
Imports System.Windows.Forms
Imports AUTOCHECK.CheckVersion
Imports AppRole
Imports System.Drawing
Imports System.Reflection
Imports DWG2PDF.DWG2PDF


''' <summary>
''' Main options window for batch conversion of drawings to PDF. Button2 runs its one success path:
''' it checks the inputs, copies the drawings into a temp folder, saves the settings and fills the
''' shared PrintOptionsData, then sets CanGo and closes. The code that opened the form reads CanGo
''' and IsReplaceShx afterwards. The form also hosts the account panel, link labels and a title bar
''' you can drag.
''' </summary>
Public Class BRAVETIX_FrmAds

#Region "平台默认信息"
    ''' <summary>
    ''' The title shows only the first five characters, so "3.3.5.20130108_Release" appears as
    ''' "3.3.5". The account panel and RoleConfig receive the full string.
    ''' </summary>
    Const APP_VER As String = "3.3.5.20130108_Release"  '软件版本号
    ''' <summary>
    ''' Resolved against the parent of the program folder, not the program folder itself;
    ''' LinkLabel6_Click swaps the backslash for the platform separator.
    ''' </summary>
    Const APP_HELP As String = "\DWG批转PDF工具用户手册V3.3.5.pdf"  '软件帮助pdf文件
    ''' <summary>
    ''' 软件所在路径
    ''' </summary>
    ''' <remarks></remarks>
    Dim strPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    ''' <summary>
    ''' 软件名称
    ''' </summary>
    ''' <remarks></remarks>
    Dim APP_NAME As String = "DWG批转PDF工具"

    ''' <summary>
    ''' Encrypts the login name, the password and each return path before they go into a URL.
    ''' </summary>
    Dim jm = New Jiami()
    ''' <summary>
    ''' logname and pwd hold the encrypted credentials used in URLs; username and password hold the
    ''' plain ones given to the account panel.
    ''' </summary>
    Dim logname As String
    Dim pwd As String
    Dim pid As String
    Dim username As String
    Dim password As String

    Dim urlJL As String
    Dim urlSina As String
    Dim urlQQ As String

    ''' <summary>
    ''' True after a folder is picked (Button5) and False after files are added (Button4); it
    ''' mirrors whether chkIsKeepDir is enabled.
    ''' </summary>
    Public isFolder As Boolean = False
    ''' <summary>
    ''' Set True only when Button2 passes every check; LinkLabel7 sets it False before closing.
    ''' </summary>
    Public CanGo As Boolean = False
    ''' <summary>
    ''' The Shown handler acts only when this is zero.
    ''' </summary>
    Public _RightFlag As Integer
    Private offset As Point
    ''' <summary>
    ''' Copied from chkIsReplaceShx only on a successful start, so it stays False if the form is
    ''' closed any other way.
    ''' </summary>
    Public IsReplaceShx As Boolean = False

#End Region

    ''' <summary>
    ''' Appends the chosen files to the list without checking for duplicates and switches to file
    ''' mode. A folder item left from Button5 keeps its Tag, and MoveFileAndDir still treats it as a
    ''' folder.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try

            OpenFileDialog1.Multiselect = True
            ' Cleared so the dialog does not prefill the previous selection.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.Filter = "DWG文件 (*.dwg)|*.dwg|所有文件 (*.*)|*.*"

            If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim strFiles As String() = OpenFileDialog1.FileNames
                Dim strFile As String

                For Each strFile In strFiles
                    lbxDwgs.Items.Add(strFile)
                Next
                isFolder = False
                chkIsKeepDir.Enabled = False
                chkIsKeepDir.Checked = False
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    Private Sub btnDelFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelFiles.Click
        Try

            If lbxDwgs.SelectedItems.Count >= 0 Then
                For Each selctItem As ListViewItem In lbxDwgs.SelectedItems
                    lbxDwgs.Items.Remove(selctItem)
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub


    ''' <summary>
    ''' Empties the list but leaves isFolder and chkIsKeepDir as they were.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        lbxDwgs.Items.Clear()
    End Sub

    ''' <summary>
    ''' Picks the output root and always appends a NewPDF subfolder, e.g. choosing D:\Out gives
    ''' D:\Out\NewPDF. Button2 creates that folder.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = True
            ' Because the text already ends in NewPDF, browsing starts inside it when it exists;
            ' picking it again would give ...\NewPDF\NewPDF.
            If Directory.Exists(txtAutoSaveDir.Text) Then
                FolderBrowserDialog1.SelectedPath = txtAutoSaveDir.Text
            End If
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtAutoSaveDir.Text = FolderBrowserDialog1.SelectedPath & IO.Path.DirectorySeparatorChar & "NewPDF"
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The output folder is created before CheckInput tests that it exists. The
    ''' drawings are copied before CheckInput measures them, so sizes come from the copies. The
    ''' settings file is written before PrintOptionsData is filled, and closing with CanGo True
    ''' hands control back.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If lbxDwgs.Items.Count <= 0 Then
            MsgBox("请添加DWG文件！", MsgBoxStyle.Information, "警告")
            Button4.Focus()
            Return
        End If

        ' Only an exactly empty string is rejected; text of spaces goes on to CreateDirectory.
        If txtAutoSaveDir.Text = "" Then
            MsgBox("保存地址不能为空！", MsgBoxStyle.Information, "警告")
            Return
        End If


        If Not Directory.Exists(txtAutoSaveDir.Text.ToString) Then
            ' Creates any missing parent folders as well.
            My.Computer.FileSystem.CreateDirectory(txtAutoSaveDir.Text.ToString)
        Else

        End If

        ' The list holds copies under the temp folder. MoveFileAndDir returns an empty list on any
        ' copy error, which the next check turns into a message.
        PrintOptionsData.DwgList = MoveFileAndDir(lbxDwgs)

        If PrintOptionsData.DwgList.Count <= 0 Then
            MsgBox("请选择DWG文件或者包含DWG文件的文件夹", MsgBoxStyle.Information, "警告")
            Return
        End If

        If Not CheckInput() Then
            Return
        End If

        If Not WriteConfig() Then
            Return
        End If

        InputPrintData()
        CanGo = True
        IsReplaceShx = chkIsReplaceShx.Checked
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns the PDF output folder of a virtual printer. Flag 1 scans per-user registry subkeys
    ''' and takes AutoSaveDir from any subkey with Installed = 1. Flag 2 scans machine-wide subkeys,
    ''' and flag 3 uses a folder under the user's documents. Other flags give "". Any exception is
    ''' swallowed and returns whatever was found so far.
    ''' </summary>
    Private Function GetPdfDirectory(ByVal Flag As Integer) As String
        Dim strPdfDir As String = ""
        Try
            If Flag <> 1 And Flag <> 2 And Flag <> 3 Then
                Return ""
            End If

            If Flag <> 3 Then
                Dim RKey As Microsoft.Win32.RegistryKey
                If Flag = 1 Then
                    RKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\FinePrint Software", False)
                End If
                If Flag = 2 Then
                    RKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Adobe\Acrobat Distiller", False)
                End If

                ' If the key is absent, RKey stays Nothing; the call then throws and the empty
                ' result is returned.
                Dim Subkeys() As String = RKey.GetSubKeyNames
                RKey.Close()

                ' The loop never exits early, so when several subkeys qualify, the last one
                ' decides the result.
                For Each strSubKey As String In Subkeys
                    Dim Installed As Integer = 0
                    If Flag = 1 Then
                        Installed = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" & strSubKey, "Installed", 0)
                        If Installed = 1 Then
                            strPdfDir = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" & strSubKey, "AutoSaveDir", "").ToString
                        End If
                    End If

                    If Flag = 2 Then
                        ' The subkey's default value holds a number. Below 2 means no folder;
                        ' otherwise the value named by that number holds the path, e.g. default 3
                        ' means reading value "3".
                        Dim FolderNumber As Long = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & strSubKey & "\AdobePDFOutputFolder", "", 0)

                        If FolderNumber < 2 Then
                            strPdfDir = ""
                        Else
                            strPdfDir = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & strSubKey & "\AdobePDFOutputFolder", FolderNumber.ToString, "")
                        End If

                    End If

                Next
            Else
                strPdfDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\PDFCreator"
                If Not Directory.Exists(strPdfDir) Then
                    Directory.CreateDirectory(strPdfDir)
                End If
                ' Only this branch appends a trailing separator.
                strPdfDir = strPdfDir & "\"
            End If
        Catch ex As Exception
        End Try
        Return strPdfDir
    End Function

    ''' <summary>
    ''' Validates in a fixed order and stops at the first failure, focusing the control at fault. It
    ''' also fills txtPrintOutPath from the printer's settings, so it must run before WriteConfig
    ''' and InputPrintData.
    ''' </summary>
    Private Function CheckInput() As Boolean
        Dim BigDwgNum As Integer = 0
        For Each dwgfi As DWG2PDF.DwgPrintdata In PrintOptionsData.DwgList
            ' The limit is 50 * 1024 * 1024 = 52,428,800 bytes per copied drawing.
            If FileLen(dwgfi.dwgFile) > 50 * 1024 * 1024 Then
                BigDwgNum += 1
            End If
        Next

        If BigDwgNum > 0 Then
            ' OK aborts and returns focus to the add button; Cancel carries on with the large
            ' drawings.
            If MsgBox("单张图纸大小超过10M，为了不影响转换速度，建议优化图纸大小！", MsgBoxStyle.OkCancel, "警告") = MsgBoxResult.Ok Then
                Button4.Focus()
                Return False
            End If
        End If

        If cmbPlotConfigNames.SelectedIndex < 0 Then
            MsgBox("请选择虚拟打印机！", MsgBoxStyle.Information, "警告")
            cmbPlotConfigNames.Focus()
            Return False
        End If

        ' Cleared first so an unrecognized printer fails the check below. A path chosen by hand
        ' with Button6 is replaced here for printers whose names match.
        txtPrintOutPath.Text = ""

        ' The three name tests run in sequence; a name holding more than one keyword keeps the
        ' result of the last match.
        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("pdffactory") Then
            txtPrintOutPath.Text = GetPdfDirectory(1)
        End If
        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("adobe") Then
            txtPrintOutPath.Text = GetPdfDirectory(2)
        End If

        If cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString.Trim.ToLower.Contains("pdfcreator") Then
            txtPrintOutPath.Text = GetPdfDirectory(3)
        End If

        ' This also rejects any printer whose name matches none of the keywords, since the path
        ' was just cleared.
        If txtPrintOutPath.Text.Trim = "" Then
            MsgBox("无法读取虚拟打印机设置中的PDF输出位置，请退出AutoCAD，并在打印机设置中进行设置！", MsgBoxStyle.Information, "警告")
            Return False
        End If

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

        If Not Directory.Exists(txtAutoSaveDir.Text) Then
            MsgBox("保存位置不存在！", MsgBoxStyle.Information, "警告")
            txtAutoSaveDir.Focus()
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes nine lines in the fixed order that ReadConfig reads back, overwriting the previous
    ''' file. The printer and style are stored as names, the paper size as an index, and booleans as
    ''' "True"/"False".
    ''' </summary>
    Private Function WriteConfig() As Boolean

        WriteConfig = True
        Try
            ' GetTempPath ends with a separator, so plain concatenation gives a valid path.
            Dim TFName As String = Path.GetTempPath & "dwg2pdf.sav"
            Dim TempFile As New StreamWriter(TFName, False)
            ' CheckInput has already ensured a selection exists, so the index is not -1 here.
            TempFile.WriteLine(cmbPlotConfigNames.Items(cmbPlotConfigNames.SelectedIndex).ToString())
            TempFile.WriteLine(txtPrintOutPath.Text)
            TempFile.WriteLine(cmbAppointTuFu.SelectedIndex.ToString)
            TempFile.WriteLine(cmbPlotStyleSheet.Items(cmbPlotStyleSheet.SelectedIndex).ToString())
            TempFile.WriteLine(chkAutoSeparate.Checked.ToString)
            TempFile.WriteLine(txtAutoSaveDir.Text)
            TempFile.WriteLine(chkIsKeepDir.Checked.ToString)
            TempFile.WriteLine(chkAddTuFu.Checked.ToString)
            TempFile.WriteLine(RadioButton1.Checked.ToString)
            TempFile.Close()

            Return True
        Catch ex As Exception
            MsgBox("写配置文件失败：" & ex.Message, MsgBoxStyle.Information, "警告")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Restores the settings saved by WriteConfig, reading each line only if one remains. A shorter
    ''' or missing file leaves the remaining controls at their designer values. Printer and style
    ''' names are matched case-insensitively after trimming, and no match leaves the selection
    ''' unchanged.
    ''' </summary>
    Private Sub ReadConfig()

        Dim ConfigFileTempStr As String = Path.GetTempPath & "dwg2pdf.sav"

        If File.Exists(ConfigFileTempStr) Then
            Dim TempFile As New StreamReader(ConfigFileTempStr)
            Dim TempReadStr As String
            Dim i, j, STmp As Integer
            Dim blnReadSta As Boolean = False

            STmp = 0

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                For i = 0 To cmbPlotConfigNames.Items.Count - 1
                    If cmbPlotConfigNames.Items(i).ToString.ToLower.Trim = TempReadStr.Trim.ToLower Then
                        cmbPlotConfigNames.SelectedIndex = i
                        Exit For
                    End If
                Next
            End If

            If Not TempFile.EndOfStream Then
                txtPrintOutPath.Text = TempFile.ReadLine
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                ' If parsing fails, STmp stays 0 and the first paper size is selected.
                Integer.TryParse(TempReadStr, STmp)
                cmbAppointTuFu.SelectedIndex = STmp
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                For j = 0 To cmbPlotStyleSheet.Items.Count - 1
                    If cmbPlotStyleSheet.Items(j).ToString.ToLower.Trim = TempReadStr.Trim.ToLower Then
                        cmbPlotStyleSheet.SelectedIndex = j
                        Exit For
                    End If
                Next
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                Boolean.TryParse(TempReadStr, blnReadSta)
                chkAutoSeparate.Checked = blnReadSta
            End If

            If Not TempFile.EndOfStream Then
                txtAutoSaveDir.Text = TempFile.ReadLine
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                blnReadSta = False
                Boolean.TryParse(TempReadStr, blnReadSta)
                chkIsKeepDir.Checked = blnReadSta
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                blnReadSta = False
                Boolean.TryParse(TempReadStr, blnReadSta)
                chkAddTuFu.Checked = blnReadSta
                ' The radio buttons are enabled here as well, because CheckedChanged does not fire
                ' when the stored value equals the current one.
                RadioButton1.Enabled = blnReadSta
                rdoAddTuFuLast.Enabled = blnReadSta
            End If

            If Not TempFile.EndOfStream Then
                TempReadStr = TempFile.ReadLine
                blnReadSta = False
                Boolean.TryParse(TempReadStr, blnReadSta)
                RadioButton1.Checked = blnReadSta
                ' The two radio buttons are kept opposite, so AddTuFuInLast ends up as the inverse
                ' of the stored ninth line.
                rdoAddTuFuLast.Checked = Not RadioButton1.Checked
            End If

            TempFile.Close()
        End If

    End Sub

    ''' <summary>
    ''' A folder replaces the whole list. Tag = True marks the item so MoveFileAndDir searches it
    ''' recursively, and chkIsKeepDir becomes usable.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = False
            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim strFile As String = FolderBrowserDialog1.SelectedPath
                lbxDwgs.Items.Clear()
                Dim listItem As ListViewItem = lbxDwgs.Items.Add(strFile)
                listItem.Tag = True
                isFolder = True
                chkIsKeepDir.Enabled = True

            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the output path by hand; on start CheckInput overwrites it for printers it recognizes.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Try
            FolderBrowserDialog1.ShowNewFolderButton = False
            If Directory.Exists(txtPrintOutPath.Text) Then
                FolderBrowserDialog1.SelectedPath = txtPrintOutPath.Text
            End If

            If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim strFile As String = FolderBrowserDialog1.SelectedPath
                txtPrintOutPath.Text = strFile
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
        End Try
    End Sub

    Private Sub chkAddTuFu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAddTuFu.CheckedChanged
        RadioButton1.Enabled = chkAddTuFu.Checked
        rdoAddTuFuLast.Enabled = chkAddTuFu.Checked
    End Sub


    ''' <summary>
    ''' The title becomes APP_NAME + "V3.3.5", then the saved settings are applied to the controls.
    ''' </summary>
    Private Sub BRAVETIX_FrmAds_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        labTitle.Text = APP_NAME & "V" & APP_VER.Substring(0, 5)
        ReadConfig()
    End Sub

    ''' <summary>
    ''' Shared by the form and the title label, so either can drag the window while the left button
    ''' is held.
    ''' </summary>
    Private Sub BRAVETIX_FrmAds_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, labTitle.MouseMove
        If e.Button <> Windows.Forms.MouseButtons.Left Then
        Else
            Dim xy = Control.MousePosition
            ' The window's corner keeps the same distance from the cursor, e.g. cursor (500,300)
            ' with offset (40,10) puts it at (460,290).
            Me.Location = New Point(xy.X - offset.X, xy.Y - offset.Y)
        End If
    End Sub

    ' Where the drag began: the cursor's distance from the window's corner, kept by MouseMove.
    Private Sub BRAVETIX_FrmAds_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        offset = New Point(Control.MousePosition.X - Me.Left, Control.MousePosition.Y - Me.Top)
    End Sub


    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Opens a new modeless instance on every click.
        Dim f3 = New Form3
        f3.Show()
    End Sub

    '将鼠标移到联机帮助时对应图片发生变化
    Private Sub LinkLabel1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.MouseHover
        LinkLabel1.Image = My.Resources.icon01_hov1
    End Sub
    '将鼠标移出联机帮助时对应图片发生变化
    Private Sub LinkLabel1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.MouseLeave
        LinkLabel1.Image = My.Resources.icon011
    End Sub
    '将鼠标移到意见反馈时对应图片发生变化
    Private Sub LinkLabel2_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.MouseHover
        LinkLabel2.Image = My.Resources.icon02_hov1
    End Sub
    '将鼠标移出意见反馈时对应图片发生变化
    Private Sub LinkLabel2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.MouseLeave
        LinkLabel2.Image = My.Resources.icon021
    End Sub
    '将鼠标移到建议时对应图片发生变化
    Private Sub LinkLabel3_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.MouseHover
        LinkLabel3.Image = My.Resources.icon03_hov1
    End Sub
    '将鼠标移出建议时对应图片发生变化
    Private Sub LinkLabel3_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.MouseLeave
        LinkLabel3.Image = My.Resources.icon031
    End Sub
    '将鼠标移到邀请时对应图片发生变化
    Private Sub LinkLabel4_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.MouseHover
        LinkLabel4.Image = My.Resources.icon04_hov1
    End Sub
    '将鼠标移出邀请时对应图片发生变化
    Private Sub LinkLabel4_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.MouseLeave
        LinkLabel4.Image = My.Resources.icon041
    End Sub
    '点击后进入到官方微博
    Private Sub PictureBox5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox5.Click
        System.Diagnostics.Process.Start("xdg-open", urlSina)
    End Sub
    '点击后进入到官方腾讯微博
    Private Sub PictureBox6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox6.Click
        System.Diagnostics.Process.Start("xdg-open", urlQQ)
    End Sub
    '点击后进入到应用评论页面
    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' The login name and password are encrypted and URL-encoded into the query. The return
        ' path, with pid and a #comment anchor, is encrypted and then URL-encoded.
        Dim strUrl As String = "https://www.vendor.example/does.aspx?mode=" & Net.WebUtility.UrlEncode(logname) & "&key=" & Net.WebUtility.UrlEncode(pwd) & "&returnurl="
        Dim urlAll As String = strUrl + Net.WebUtility.UrlEncode(jm.Encrypt("Application/AppStore.aspx?pid=" & pid & "#comment", "<ENCKEY>"))
        System.Diagnostics.Process.Start("xdg-open", urlAll)
    End Sub
    '点击后进入到意见反馈地址
    Private Sub LinkLabel2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel2.Click
        Dim strUrl As String = "https://www.vendor.example/does.aspx?mode=" & Net.WebUtility.UrlEncode(logname) & "&key=" & Net.WebUtility.UrlEncode(pwd) & "&returnurl="
        Dim urlAll As String = strUrl + Net.WebUtility.UrlEncode(jm.Encrypt("Mail/FanKui.aspx", "<ENCKEY>"))
        System.Diagnostics.Process.Start("xdg-open", urlAll)
    End Sub
    '点击后进入到建议页面
    Private Sub LinkLabel3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel3.Click
        System.Diagnostics.Process.Start("xdg-open", urlJL)
    End Sub
    '点击后进入到邀请页面
    Private Sub LinkLabel4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel4.Click
        Dim strUrl As String = "https://www.vendor.example/does.aspx?mode=" & Net.WebUtility.UrlEncode(logname) & "&key=" & Net.WebUtility.UrlEncode(pwd) & "&returnurl="
        Dim urlAll As String = strUrl + Net.WebUtility.UrlEncode(jm.Encrypt("Mail/Invite.aspx?pid=" & pid, "<ENCKEY>"))
        System.Diagnostics.Process.Start("xdg-open", urlAll)
    End Sub


    '将鼠标移到帮助时对应图片发生变化
    Private Sub LinkLabel6_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.MouseHover
        LinkLabel6.Image = My.Resources.question_hov
    End Sub
    '将鼠标移出帮助时对应图片发生变化
    Private Sub LinkLabel6_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.MouseLeave
        LinkLabel6.Image = My.Resources.question
    End Sub
    '点击时打开帮助文件
    Private Sub LinkLabel6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel6.Click

        Try
            Dim NowDir As DirectoryInfo = New DirectoryInfo(strPath)
            Dim MyPath As String = NowDir.Parent.FullName

            ' Quoted so that a path with spaces reaches xdg-open as one argument; any failure is
            ' silently ignored.
            System.Diagnostics.Process.Start("xdg-open", """" & MyPath + APP_HELP.Replace("\"c, IO.Path.DirectorySeparatorChar) & """")

        Catch ex As Exception
        End Try

    End Sub

    '将鼠标移到关闭时对应图片发生变化
    Private Sub LinkLabel7_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseHover
        LinkLabel7.Image = My.Resources.login_closed_hov
    End Sub
    '将鼠标移出关闭时对应图片发生变化
    Private Sub LinkLabel7_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseLeave
        LinkLabel7.Image = My.Resources.login_closed
    End Sub
    '点击时关闭窗体
    Private Sub LinkLabel7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel7.Click
        ' Cleared so the caller does not start a conversion.
        CanGo = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Raised through AppRole.UC_Set.UpdateEvent. It passes the program folder, version file name,
    ''' updater path (with a leading backslash, appended to the folder) and prompt text to the
    ''' version check.
    ''' </summary>
    Private Sub CheckForUpdateFrm()
        Dim strPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim VerFile As String = "BRAVETIXVersion.xml"
        Dim UpdateExe As String = "\BRAVETIXAutoUpdate.exe"
        Dim TitleText As String = "更新"
        Dim ContentText As String = "当前程序已经有新版本，更新前请将当前窗口中的文件进行保存。点击确定进行更新？"

        CheckVersionForAppRoleUpdate(strPath, VerFile, UpdateExe, TitleText, ContentText)

    End Sub


    '获取用户信息后赋值
    Private Sub UC_Set1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UC_Set1.Load

        ' Refills the plain and encrypted credentials from RoleConfig only when the constructor
        ' found no login name.
        If String.IsNullOrEmpty(username) Then
            Dim config As AppRole.RoleConfig = New AppRole.RoleConfig
            username = config.GetLogName
            password = config.GetPassWord
            logname = jm.Encrypt(config.GetLogName, "<ENCKEY>")
            pwd = jm.Encrypt(config.GetPassWord, "<ENCKEY>")
        End If

        ' These are set on the types, not on the UC_Set1 instance, so every user of AppRole sees
        ' these values.
        AppRole.UC_Set.Pid = pid
        AppRole.UC_Set.IsSale = True
        AppRole.UC_Set.Logname = username
        AppRole.UC_Set.Password = password
        AddHandler AppRole.UC_Set.UpdateEvent, AddressOf CheckForUpdateFrm
        AppRole.UC_Set.Pname = APP_NAME
        AppRole.UC_Set.Version = "版本：" & APP_VER
        AppRole.UC_Set.ImgPath = strPath & "\dwg2pdf.gif"

        AppRole.RoleConfig.Pid = pid
        AppRole.RoleConfig.Version = APP_VER
        AppRole.RoleConfig.AppName = APP_NAME
        AppRole.RoleConfig.ImgPath = strPath & "\dwg2pdf.gif"
        AppRole.RoleConfig.Pname = "DWG2PDF"
    End Sub

    Private Sub BRAVETIX_FrmAds_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Detaches from the shared event so it no longer calls into this form after it closes.
        RemoveHandler AppRole.UC_Set.UpdateEvent, AddressOf CheckForUpdateFrm
    End Sub

    ''' <summary>
    ''' Checks or unchecks every list item only when RightNum is 1; an item's check becomes
    ''' PrintLayout in MoveFileAndDir.
    ''' </summary>
    Private Sub chkAllLayout_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllLayout.CheckedChanged

        If lbxDwgs.Items.Count > 0 And DWG2PDF.PrintOptionsData.RightNum = 1 Then
            For Each dwgItem As ListViewItem In lbxDwgs.Items
                dwgItem.Checked = chkAllLayout.Checked
            Next
        End If


    End Sub

    ''' <summary>
    ''' Reads the current login from AppRole.Login and keeps it both plain and encrypted. MouseDown
    ''' is wired by AddHandler here so that both the form and the title label record the drag start.
    ''' </summary>
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()
        logname = jm.Encrypt(AppRole.Login.lname, "<ENCKEY>")
        pwd = jm.Encrypt(AppRole.Login.lpwd, "<ENCKEY>")
        pid = AppRole.RoleConfig.Pid
        username = AppRole.Login.lname
        password = AppRole.Login.lpwd

        urlJL = "http://wpa.qq.com/msgrd?V=1&Uin=10000&Site=vendor&Menu=yes"
        urlSina = "http://weibo.com/vendor"
        urlQQ = "http://t.qq.com/vendor"

        AddHandler Me.MouseDown, AddressOf BRAVETIX_FrmAds_MouseDown
        AddHandler labTitle.MouseDown, AddressOf BRAVETIX_FrmAds_MouseDown
    End Sub

    ''' <summary>
    ''' Becomes 1 after the free-time check so Shown does it once; it stays 0 when _RightFlag is
    ''' nonzero.
    ''' </summary>
    Public num As Integer = 0
    Private Sub cmbPlotConfigNames_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPlotConfigNames.SelectedIndexChanged

    End Sub

    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)


    End Sub

    Private Sub Label7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label7.Click
        showbuyFrom()

    End Sub

    ''' <summary>
    ''' Shows the purchase dialog modally, 15 px right of the cursor; Manual start position is
    ''' needed for DesktopLocation to take effect.
    ''' </summary>
    Private Sub showbuyFrom()
        Me.Cursor = New Cursor(Cursor.Current.Handle)
        Dim B As New showBuy
        B.StartPosition = FormStartPosition.Manual ' 需要在这里设置属性
        B.DesktopLocation = New Point(Control.MousePosition.X + 15, Control.MousePosition.Y)
        B.ShowDialog()
    End Sub

    ''' <summary>
    ''' When RightNum is 0, any attempt to check an item is turned back and the purchase dialog
    ''' opens; unchecking is always allowed.
    ''' </summary>
    Private Sub lbxDwgs_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lbxDwgs.ItemCheck
        If DWG2PDF.PrintOptionsData.RightNum = 0 And e.NewValue = CheckState.Checked Then
            e.NewValue = CheckState.Unchecked
            showbuyFrom()
            lbxDwgs.BeginInvoke(New MethodInvoker(Sub() lbxDwgs.Items(e.Index).Checked = False)) ' Mono keeps the check despite NewValue
            Return
        End If
    End Sub

    Private Sub chkAllLayout_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkAllLayout.MouseDown
    End Sub

    ''' <summary>
    ''' Rebuilds temp\Dwg2PDF on each call and returns one record per copied drawing. Each record
    ''' has the copy's path and the item's check state. Folder items are searched recursively and
    ''' keep their subfolder layout under a folder named after the source. File items are copied
    ''' flat.
    ''' </summary>
    Private Function MoveFileAndDir(ByVal dwgLst As ListView) As Generic.List(Of DwgPrintdata)
        Dim prdata As New Generic.List(Of DwgPrintdata)
        Dim tempPathRoot As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\Dwg2PDF"

        Try
            If Directory.Exists(tempPathRoot) Then
                ' Deleting first keeps copies from an earlier run out of the list.
                My.Computer.FileSystem.DeleteDirectory(tempPathRoot, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            My.Computer.FileSystem.CreateDirectory(tempPathRoot)


            For Each lit As ListViewItem In dwgLst.Items

                If lit.Tag = True Then
                    ' The top folder takes the last segment of the source path, e.g. D:\Jobs\Site
                    ' becomes ...\Dwg2PDF\Site.
                    Dim TopDirctory As String = tempPathRoot & "\" & Path.GetFileNameWithoutExtension(lit.Text)
                    Dim SubFils As String() = Directory.GetFiles(lit.Text, "*.dwg", SearchOption.AllDirectories)

                    For Each CopyFile As String In SubFils
                        ' Swaps the source prefix for the temp one, e.g. D:\Jobs\Site\sub\a.dwg
                        ' becomes ...\Dwg2PDF\Site\sub\a.dwg.
                        Dim NewFileFullName As String = CopyFile.Replace(lit.Text, TopDirctory)
                        My.Computer.FileSystem.CopyFile(CopyFile, NewFileFullName)

                        Dim dwgPrdata As New DwgPrintdata
                        dwgPrdata.dwgFile = NewFileFullName
                        dwgPrdata.PrintLayout = lit.Checked

                        prdata.Add(dwgPrdata)
                    Next

                Else
                    Dim NewDwgFileName As String = tempPathRoot & "\" & Path.GetFileName(lit.Text)
                    ' A drawing of the same name from another folder is copied as name(1), name(2)...
                    Dim SameName As Integer = 0
                    While File.Exists(NewDwgFileName)
                        SameName += 1
                        ' E.g. two files named a.dwg are copied as a.dwg and a(1).dwg.
                        NewDwgFileName = tempPathRoot & "\" & Path.GetFileNameWithoutExtension(lit.Text) & "(" & SameName & ")" & Path.GetExtension(lit.Text)
                    End While
                    My.Computer.FileSystem.CopyFile(lit.Text, NewDwgFileName, True)

                    Dim dwgPrdata As New DwgPrintdata
                    dwgPrdata.dwgFile = NewDwgFileName
                    dwgPrdata.PrintLayout = lit.Checked

                    prdata.Add(dwgPrdata)
                End If
            Next

        Catch ex As Exception
            Dim strErr As String = ex.Message
            MsgBox("错误提示: " & strErr)
            ' Nothing is converted when a copy fails.
            prdata.Clear()
        End Try

        Return prdata
    End Function

    ''' <summary>
    ''' Copies the form's choices into the shared PrintOptionsData and resets the PDF count. Paper
    ''' size, printer and style are taken as display text, not indexes.
    ''' </summary>
    Public Sub InputPrintData()

        PrintOptionsData.OutPdfCount = 0

        PrintOptionsData.AppointTuFu = cmbAppointTuFu.Text
        PrintOptionsData.PlotConfigName = cmbPlotConfigNames.Text

        PrintOptionsData.PrintStyleTable = cmbPlotStyleSheet.Text
        PrintOptionsData.IsAddTuFu = chkAddTuFu.Checked

        ' Keep-directory applies only in folder mode, where the checkbox is enabled.
        If chkIsKeepDir.Enabled Then
            PrintOptionsData.IsKeepDirectory = chkIsKeepDir.Checked
        Else
            PrintOptionsData.IsKeepDirectory = False
        End If


        PrintOptionsData.AutoSaveDir = txtAutoSaveDir.Text.Trim
        PrintOptionsData.AutoSeparate = chkAutoSeparate.Checked
        PrintOptionsData.AddTuFuInLast = rdoAddTuFuLast.Checked
        PrintOptionsData.PrintOutPdf = txtPrintOutPath.Text


    End Sub

    ''' <summary>
    ''' When _RightFlag is 0, the free-time dialog opens once per form, and only if GetFreeTime
    ''' returns 0 or more.
    ''' </summary>
    Private Sub BRAVETIX_FrmAds_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        If num = 0 Then
            If String.IsNullOrEmpty(username) Then
                Dim config As AppRole.RoleConfig = New AppRole.RoleConfig
                username = config.GetLogName
            End If

            If _RightFlag = 0 Then
                Dim rflag As Integer = AppRole.RoleConfig.GetFreeTime(username)
                If rflag >= 0 Then
                    Dim frmFree As New frmFreeTime
                    frmFree.time = rflag
                    frmFree.frmMain = Me
                    frmFree.StartPosition = FormStartPosition.Manual
                    ' Places the dialog just left of the account panel; adding Height minus
                    ' ClientRectangle.Height offsets it by the title bar and borders.
                    frmFree.Left = UC_Set1.Left + Me.Left - frmFree.Width
                    frmFree.Top = UC_Set1.Top + Me.Top + Me.Height - Me.ClientRectangle.Height
                    frmFree.ShowDialog()
                End If
                num = 1
            End If


        End If
    End Sub

    Private Sub chkAutoSeparate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoSeparate.MouseHover
        ' The tooltip is set again on every hover; the text says the option splits multi-sheet
        ' drawings into single sheets.
        ToolTip1.SetToolTip(chkAutoSeparate, "勾选此项将多张图纸拆分成单张图纸")
    End Sub

    Private Sub chkIsReplaceShx_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIsReplaceShx.MouseHover
        ToolTip1.SetToolTip(chkIsReplaceShx, "勾选此项将使用gbcbig.shx替换图纸现有字体")
    End Sub

    Private Sub LinkLabel6_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel6.LinkClicked

    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

    End Sub
End Class
