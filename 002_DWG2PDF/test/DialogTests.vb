' The dialogs' own features, the buy prompt, Form2, GetCadVer and tt33,
' each reached as DWG2PDFCommand reaches it after the licence check. Links go to our own xdg-open (Ui.Browser).
Imports System.Reflection
Imports DWG2PDF
Imports DWG2PDF.DWG2PDF

' Reaches the plug-in's private parts and raises the events the window system raises.
Public Module Ui
    ''' <summary>
    ''' The folder the plug-in assembly is loaded from; the manual is expected in the folder above
    ''' it.
    ''' </summary>
    Public ReadOnly PlugInDir As String = Path.GetDirectoryName(GetType(Form2).Assembly.Location)

    ' A dialog filled by the plug-in's private InitForm, as DWG2PDFCommand does after the licence check.
    Public Function Filled(formType As Type) As Form
        ' CreateInstance needs a public parameterless constructor on the form type.
        Dim frm = CType(Activator.CreateInstance(formType), Form)
        ' The ByRef parameter of the form's exact type picks that form's InitForm overload, as
        ' Init in ConvertTests does.
        Dim m = GetType(DWG2PDF_Commands).GetMethod("InitForm", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {formType.MakeByRefType()}, Nothing)
        Assert.True(CBool(m.Invoke(New DWG2PDF_Commands, {frm})))
        Return frm
    End Function

    Public Function Ctl(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Raise(c As Control, name As String, e As EventArgs)
        ' OnClick and OnKeyPress are protected on Control, so they are reached by reflection.
        ' Calling one runs the attached handlers without the form being shown or any mouse or key
        ' message.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    Public Sub Click(parent As Control, name As String)
        Raise(Ctl(Of Control)(parent, name), "OnClick", EventArgs.Empty)
    End Sub

    ' Waits for a file that another process writes; Nothing when it does not come.
    Public Function WaitFor(file As String) As String
        ' Up to 100 polls 50 ms apart, about 5 s in all.
        For i = 1 To 100
            ' The check for a trailing line feed waits until echo has written the whole line, not
            ' just created the file.
            If IO.File.Exists(file) AndAlso IO.File.ReadAllText(file).EndsWith(vbLf) Then Return IO.File.ReadAllText(file)
            Threading.Thread.Sleep(50)
        Next
        Return Nothing
    End Function

    ' Our own xdg-open, first on PATH: it records each address or path it is asked to open.
    Public Class Browser
        Implements IDisposable
        Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "xdg-" & Guid.NewGuid().ToString("N"))
        ''' <summary>
        ''' Saved so Dispose can put PATH back.
        ''' </summary>
        Private ReadOnly OldPath As String = Environment.GetEnvironmentVariable("PATH")

        Public Sub New()
            Directory.CreateDirectory(Dir)
            ' The script writes its first argument and a newline to Dir/opened with '>', which
            ' overwrites, so only the last address opened is kept. "$1" is quoted, so a path with
            ' spaces stays one argument.
            File.WriteAllText(Path.Combine(Dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & Dir & "/opened""" & vbLf)
            ' chmod makes the script executable so it can be run as a command.
            Process.Start("chmod", "+x " & Path.Combine(Dir, "xdg-open")).WaitForExit()
            ' Put first on PATH (':' separates entries) so it is found before any installed
            ' xdg-open. PATH is process-wide, which is one reason the tests run one at a time.
            Environment.SetEnvironmentVariable("PATH", Dir & ":" & OldPath)
        End Sub

        ' What clicking the named control opens.
        Public Function Opens(parent As Control, name As String) As String
            ' The old record is deleted first, so WaitFor cannot return an earlier click's
            ' address.
            File.Delete(Path.Combine(Dir, "opened"))
            Click(parent, name)
            ' Nothing when nothing was opened within about 5 s; TrimEnd drops the script's
            ' newline.
            Return WaitFor(Path.Combine(Dir, "opened"))?.TrimEnd()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Environment.SetEnvironmentVariable("PATH", OldPath)
            Directory.Delete(Dir, True)
        End Sub
    End Class
End Module

Public Class DialogTests
    ''' <summary>
    ''' The same path ConvertTests uses; the tt33 test sets it aside and puts it back.
    ''' </summary>
    Private Shared ReadOnly Sav As String = Path.GetTempPath() & "dwg2pdf.sav"

    <Theory>
    <InlineData(GetType(BRAVETIX_FrmAds))>
    <InlineData(GetType(BRAVETIX_FrmNoAds))>
    Public Sub InitFormOffersThePdfPrintersStylesAndSheets(formType As Type)
        Using frm = Filled(formType)
            Dim printers = Ctl(Of ComboBox)(frm, "cmbPlotConfigNames")
            ' Only one printer is offered, and it is already selected.
            Assert.Equal({"PDFCreator"}, printers.Items.Cast(Of String)())
            Assert.Equal("PDFCreator", printers.SelectedItem)
            Assert.Equal({"acad", "monochrome"}, Ctl(Of ComboBox)(frm, "cmbPlotStyleSheet").Items.Cast(Of String)())
            Dim sheets = Ctl(Of ComboBox)(frm, "cmbAppointTuFu")
            Assert.Equal({"自动判断图幅", "A0", "A1", "A2", "A3", "A4"}, sheets.Items.Cast(Of String)())
            ' Index 0 is the automatic-sheet choice.
            Assert.Equal(0, sheets.SelectedIndex)
        End Using
    End Sub

    <Theory>
    <InlineData(GetType(BRAVETIX_FrmAds), "<ENCKEY>", "10000&Site=vendor", "vendor")>
    <InlineData(GetType(BRAVETIX_FrmNoAds), "ENCRYPTION_KEY", "100000000&Site=example", "example")>
    Public Sub LinksOpenTheVendorPagesAndTheManualInTheParentFolder(formType As Type, key As String, qq As String, site As String)
        Dim jm As New AppRole.Jiami
        ' The sign-in travels over https, each encrypted value escaped for the query (base64 holds + / =).
        Dim enc = Function(text As String) Uri.EscapeDataString(jm.Encrypt(text, key))
        ' Every vendor page link shares this prefix; only the encrypted returnurl page differs.
        Dim signIn = "https://www.vendor.example/does.aspx?mode=" & enc("") & "&key=" & enc("") & "&returnurl="
        Using frm = Filled(formType), web As New Browser
            Assert.Equal(signIn & enc("Application/AppStore.aspx?pid=#comment"), web.Opens(frm, "LinkLabel1"))
            Assert.Equal(signIn & enc("Mail/FanKui.aspx"), web.Opens(frm, "LinkLabel2"))
            Assert.Equal("http://wpa.qq.com/msgrd?V=1&Uin=" & qq & "&Menu=yes", web.Opens(frm, "LinkLabel3"))
            Assert.Equal(signIn & enc("Mail/Invite.aspx?pid="), web.Opens(frm, "LinkLabel4"))
            Assert.Equal("http://weibo.com/" & site, web.Opens(frm, "PictureBox5"))
            Assert.Equal("http://t.qq.com/" & site, web.Opens(frm, "PictureBox6"))
            Dim manual = web.Opens(frm, "LinkLabel6")
            ' The manual sits in the folder above the plug-in's folder, and the file must exist
            ' there.
            Assert.Equal(Path.Combine(Path.GetDirectoryName(PlugInDir), "DWG批转PDF工具用户手册V3.3.5.pdf"), manual)
            Assert.True(File.Exists(manual))
        End Using
    End Sub

    <Fact>
    Public Sub TheXLabelShowsTheBuyPromptWhoseBuyButtonOpensTheShop()
        Using frm = Filled(GetType(BRAVETIX_FrmAds)), web As New Browser, d As New Dialogs
            Dim shop As String = Nothing
            ' Runs inside the timer tick while the modal buy prompt is open. Opens blocks for up
            ' to about 5 s there, then the prompt is left for Dialogs to track.
            d.OnForm = Sub(f) shop = web.Opens(f, "labBuy")
            Click(frm, "Label7")
            ' Exactly one form came up: the buy prompt.
            Assert.IsType(Of showBuy)(Assert.Single(d.Forms))
            Assert.Equal("http://shop.example/Pay/Pay.aspx?pid=1", shop)
        End Using
    End Sub

    <Fact>
    Public Sub LayoutChecksAreThePaidDialogsTheFreeOneShowsTheBuyPromptClosedByEsc()
        Using paid = Filled(GetType(BRAVETIX_FrmNoAds)), free = Filled(GetType(BRAVETIX_FrmAds)), d As New Dialogs
            Dim items = Ctl(Of ListView)(paid, "lbxDwgs").Items
            items.Add("/a.dwg") : items.Add("/b.dwg")
            ' In the paid dialog this one box checks every listed item.
            Ctl(Of CheckBox)(paid, "chkAllLayout").Checked = True
            Assert.All(items.Cast(Of ListViewItem)(), Sub(i) Assert.True(i.Checked))

            Dim escClosed = False
            d.OnForm = Sub(f)
                           ' Char 27 is Esc. escClosed is true only when the key alone hid the
                           ' prompt. Close follows either way, so the modal loop always ends.
                           Raise(f, "OnKeyPress", New KeyPressEventArgs(ChrW(27)))
                           escClosed = Not f.Visible
                           f.Close()
                       End Sub
            free.Show()
            Dim item = Ctl(Of ListView)(free, "lbxDwgs").Items.Add("/a.dwg")
            Ctl(Of CheckBox)(free, "chkAllLayout").Checked = True
            ' In the free dialog the same box leaves items unchecked and shows nothing.
            Assert.False(item.Checked)
            Assert.Empty(d.Forms)
            item.Checked = True
            ' Lets any posted messages run before the state is read.
            Application.DoEvents()
            ' Checking an item by hand is undone, and the buy prompt is shown.
            Assert.False(item.Checked)
            Assert.IsType(Of showBuy)(Assert.Single(d.Forms))
            Assert.True(escClosed)
            free.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FreeDialogSavesIntoNewPdfBelowTheChosenFolderAndAFolderEnablesKeepDirectory()
        Dim dir = Path.Combine(Path.GetTempPath(), "save-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Using frm = Filled(GetType(BRAVETIX_FrmAds))
            ' The folder browser opens on the folder last named; OK takes it. Its window is shown again each
            ' time, so each click gets its own Dialogs.
            Dim chooseOk = Sub(button As String)
                               ' A Dialogs handles each form object once (its Seen set), and the
                               ' folder browser's window comes back on the next click. So each
                               ' click needs a new Dialogs, or the second window would never be
                               ' answered. AcceptButton is OK.
                               Using d As New Dialogs With {.OnForm = Sub(f) CType(f.AcceptButton, Button).PerformClick()}
                                   Click(frm, button)
                               End Using
                           End Sub
            Ctl(Of TextBox)(frm, "txtAutoSaveDir").Text = dir
            chooseOk("Button1")
            ' Button1 appends NewPDF to the chosen folder.
            Assert.Equal(Path.Combine(dir, "NewPDF"), Ctl(Of TextBox)(frm, "txtAutoSaveDir").Text)
            chooseOk("Button5")
            Dim item = Assert.Single(Ctl(Of ListView)(frm, "lbxDwgs").Items.Cast(Of ListViewItem)())
            Assert.Equal(dir, item.Text)
            ' Button5 adds the folder as an item with Tag True and enables chkIsKeepDir.
            Assert.True(CBool(item.Tag))
            Assert.True(Ctl(Of CheckBox)(frm, "chkIsKeepDir").Enabled)
        End Using
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub Form2ShowsTheCountOpensTheSaveFolderAndCloses()
        Dim saveDir = GetType(Form2).Assembly.GetType("DWG2PDF.DWG2PDF.PrintOptionsData").GetProperty("AutoSaveDir")
        ' The path has a space, so it reaches the recorded address only if it is passed as a
        ' single argument.
        saveDir.SetValue(Nothing, Path.GetTempPath() & "my pdfs")
        ' Form2 takes the count as text and shows it in lblNum.
        Using result As New Form2("3"), web As New Browser
            result.Show()
            Assert.Equal("3", Ctl(Of Label)(result, "lblNum").Text)
            Assert.Equal(Path.GetTempPath() & "my pdfs", web.Opens(result, "btnOpenPdfDir"))
            Click(result, "LinkLabel7")
            ' LinkLabel7 hides the window.
            Assert.False(result.Visible)
        End Using
    End Sub

    <Theory>
    <InlineData("AC1018", 1018)>
    <InlineData(Nothing, 999999)>
    Public Sub GetCadVerReadsTheHeaderOrGives999999(header As String, version As Integer)
        Dim dwg = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dwg")
        ' With no header the file is never written, so a missing file must give 999999.
        If header IsNot Nothing Then File.WriteAllText(dwg, header & vbLf & "LINE 0 0 1 1" & vbLf)
        Dim m = GetType(Form2).Assembly.GetType("DWG2PDF.DWG2PDF.PrintOptionsData").GetMethod("GetCadVer")
        Assert.Equal(version, m.Invoke(Nothing, {dwg}))
        ' The drawing is let go: it opens for writing with no sharing.
        If header IsNot Nothing Then File.Open(dwg, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        File.Delete(dwg)
    End Sub

    <Fact>
    Public Sub Tt33ShowsTheFreeDialogThenConvertsWithMessageBoxes()
        Dim root = Path.Combine(Path.GetTempPath(), "tt33-" & Guid.NewGuid().ToString("N"))
        Dim dwg = Path.Combine(root, "a.dwg")
        Directory.CreateDirectory(root)
        File.WriteAllText(dwg, "AC1018" & vbLf & "PLINE 0 0 420 0 420 297 0 297 0 0" & vbLf)
        Dim savBefore = If(File.Exists(Sav), File.ReadAllBytes(Sav), Nothing)
        File.Delete(Sav)
        Using d As New Dialogs
            ' BeginInvoke posts the filling to the dialog's own message loop, so it runs after the
            ' modal dialog is fully up, not inside the timer tick that found it.
            d.OnForm = Sub(f) f.BeginInvoke(New MethodInvoker(Sub()
                                                                   Ctl(Of ListView)(f, "lbxDwgs").Items.Add(dwg)
                                                                   Ctl(Of TextBox)(f, "txtAutoSaveDir").Text = Path.Combine(root, "out")
                                                                   Click(f, "Button2")
                                                               End Sub))
            ' tt33 shows the free dialog modally and converts after its convert button is clicked.
            Call New DWG2PDF_Commands().tt33()
            Assert.IsType(Of BRAVETIX_FrmAds)(Assert.Single(d.Forms))
            ' Three message boxes, each with text "1", are answered OK.
            Assert.Equal({"1", "1", "1"}, d.Texts)
        End Using
        ' A single a.pdf with no sheet name, since the defaults add none.
        Assert.Equal({"a.pdf"}, Directory.GetFiles(Path.Combine(root, "out")).Select(AddressOf Path.GetFileName))
        Directory.Delete(root, True)
        ' The temp Dwg2PDF folder the conversion left behind is deleted.
        Directory.Delete(Path.GetTempPath() & "Dwg2PDF", True)
        If savBefore Is Nothing Then File.Delete(Sav) Else File.WriteAllBytes(Sav, savBefore)
    End Sub
End Class
