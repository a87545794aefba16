' The convert button and the conversion: the dialog filled by InitForm as DWG2PDFCommand does,
' filled by the user, its convert button clicked, then ExecuteConvert, on drawings in the host stand-in's format.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports DWG2PDF
Imports DWG2PDF.DWG2PDF

''' <summary>
''' Each test gets a new instance, so Root is unique to it. The constructor moves the saved-choices
''' file out of the way and Dispose puts it back, so every test starts from the dialog's defaults
''' and the user's own file is left as it was.
''' </summary>
Public Class ConvertTests
    Implements IDisposable

    ''' <summary>
    ''' The printer's output folder under My Documents. ChoicesAreSavedAndReadBack expects it, with
    ''' a trailing backslash, as the second saved line.
    ''' </summary>
    Private Shared ReadOnly PdfDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDFCreator")
    ''' <summary>
    ''' Built by plain concatenation, so it relies on GetTempPath ending in a separator. DialogTests
    ''' uses the same path.
    ''' </summary>
    Private Shared ReadOnly Sav As String = Path.GetTempPath() & "dwg2pdf.sav"
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "convert-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly SaveDir As String = Path.Combine(Root, "out")
    ''' <summary>
    ''' Nothing when no file existed before the test; Dispose then deletes whatever the test wrote
    ''' instead of restoring it.
    ''' </summary>
    Private ReadOnly SavBefore As Byte()
    ''' <summary>
    ''' Kept after Convert's Using block ends, so a test can still read the recorded message texts
    ''' and forms.
    ''' </summary>
    Private Shown As Dialogs
    Private Count As String

    Public Sub New()
        ' Read first, then deleted, so the dialog's Load finds no saved choices.
        If File.Exists(Sav) Then SavBefore = File.ReadAllBytes(Sav) : File.Delete(Sav)
        Directory.CreateDirectory(Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        ' The temp Dwg2PDF folder the conversion leaves behind is removed, so one test's leftovers
        ' cannot reach the next.
        If Directory.Exists(Path.Combine(Path.GetTempPath(), "Dwg2PDF")) Then Directory.Delete(Path.Combine(Path.GetTempPath(), "Dwg2PDF"), True)
        ' Only the PDFs go and the folder stays. A PDF left here would make the next conversion
        ' ask about it, which PdfLeftInThePrintersFolderIsAskedAbout shows.
        If Directory.Exists(PdfDir) Then Array.ForEach(Directory.GetFiles(PdfDir, "*.pdf"), AddressOf File.Delete)
        ' File.Delete does nothing when the file is missing, so this branch needs no existence
        ' check.
        If SavBefore IsNot Nothing Then File.WriteAllBytes(Sav, SavBefore) Else File.Delete(Sav)
    End Sub

    ' A drawing in the stand-in's text format, written under the test's folder.
    Private Function Dwg(name As String, ParamArray lines As String()) As String
        ' A name may hold a subfolder, such as "a/plan.dwg" or "proj/sub/plan.dwg", so its folder
        ' is created first.
        Dim f = Path.Combine(Root, name)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        ' The first line is the version header; GetCadVerReadsTheHeaderOrGives999999 shows
        ' "AC1018" being read as 1018.
        File.WriteAllLines(f, {"AC1018"}.Concat(lines))
        Return f
    End Function

    ' A closed polyline frame with its lower-left corner at x,y.
    Private Shared Function Frame(x As Double, y As Double, w As Double, h As Double, Optional more As String = "") As String
        ' Placeholders are {0}=x, {1}=y, {2}=x+w, {3}=y+h and {4}=more. Frame(0, 0, 420, 297)
        ' gives five points, "0 0 420 0 420 297 0 297 0 0", with the last repeating the first,
        ' followed by more (e.g. "layer=Off" or "invisible").
        Return String.Format("PLINE {0} {1} {2} {1} {2} {3} {0} {3} {0} {1} {4}", x, y, x + w, y + h, more)
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        ' Searches all nested controls. Single throws unless exactly one control has the name, so
        ' a renamed or duplicated control fails the test at once.
        Return CType(f.Controls.Find(name, True).Single(), T)
    End Function

    ' The plug-in's private InitForm(frm), as DWG2PDFCommand calls it.
    Private Shared Sub Init(cmds As DWG2PDF_Commands, frm As Form)
        ' The overload is picked by a ByRef parameter of the form's exact type, which tells the
        ' two dialogs' InitForm apart. With ByRef, Invoke writes any new reference into the
        ' argument array, not into frm.
        Dim m = GetType(DWG2PDF_Commands).GetMethod("InitForm", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {frm.GetType().MakeByRefType()}, Nothing)
        Assert.True(CBool(m.Invoke(cmds, {frm})))
    End Sub

    ' The dialog shown (Load reads dwg2pdf.sav), filled by InitForm, then by the user (fill), its convert button
    ' clicked; when it lets the conversion go, ExecuteConvert. Message boxes are answered with answer; Form2's count
    ' is kept in Count (Nothing when it is not shown). Returns whether the dialog let the conversion go.
    Private Function Convert(frm As Form, fill As Action(Of Form), Optional answer As DialogResult = DialogResult.OK) As Boolean
        Dim cmds As New DWG2PDF_Commands
        ' Reset, so a conversion that never shows Form2 leaves Nothing.
        Count = Nothing
        Shown = New Dialogs(answer) With {.OnForm = Sub(f)
                                                         ' Form2's lblNum is read before it is closed. It
                                                         ' holds the number of PDFs made: "2" for the two
                                                         ' frames of TwoFramesSideBySideGiveTwoPdfs.
                                                         If TypeOf f Is Form2 Then Count = Ctl(Of Label)(f, "lblNum").Text
                                                         f.Close()
                                                     End Sub}
        ' Disposing stops the timer, but Shown still holds Texts and Forms for the test's asserts.
        Using Shown
            Init(cmds, frm)
            ' Load runs on the first Show, so the saved choices are applied here and then
            ' overwritten by the lines below.
            frm.Show()
            ' Set after Show so a saved folder does not win. Each test writes into its own
            ' SaveDir.
            Ctl(Of TextBox)(frm, "txtAutoSaveDir").Text = SaveDir
            fill(frm)
            ' PerformClick runs the convert handler on this thread. Its message boxes are modal,
            ' and the Dialogs timer answers them because the modal loop keeps pumping messages.
            Ctl(Of Button)(frm, "Button2").PerformClick()
            ' Read late-bound through Object, so the same line serves either dialog type.
            Dim go = CBool(CType(frm, Object).CanGo)
            ' The click only validates and records choices. The PDFs come from ExecuteConvert,
            ' called here with the form's font-replacement choice.
            If go Then GetType(DWG2PDF_Commands).GetMethod("ExecuteConvert", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cmds, {CType(frm, Object).IsReplaceShx})
            frm.Close()
            Return go
        End Using
    End Function

    Private Shared Sub Add(frm As Form, item As String, Optional folder As Boolean = False, Optional layouts As Boolean = False)
        Dim i = Ctl(Of ListView)(frm, "lbxDwgs").Items.Add(item)
        ' A folder item is told apart by Tag True, as Button5 marks it; other items keep Tag
        ' Nothing.
        If folder Then i.Tag = True
        ' Checked asks for the paper layouts instead of model space, as FramesInPaperLayouts
        ' shows.
        i.Checked = layouts
    End Sub

    ' Ticks check boxes and radio buttons by name; "-name" clears a check box.
    Private Shared Sub Tick(f As Form, ParamArray names As String())
        For Each n In names
            ' TrimStart removes a leading '-', so "-chkAutoSeparate" finds chkAutoSeparate.
            Dim c = f.Controls.Find(n.TrimStart("-"c), True).Single()
            ' A radio button is only ever set, because choosing another in its group clears it. A
            ' control of any other type makes the CType throw.
            If TypeOf c Is CheckBox Then CType(c, CheckBox).Checked = Not n.StartsWith("-") Else CType(c, RadioButton).Checked = True
        Next
    End Sub

    ' The PDFs in a folder (names relative to it) with their sheets read from the MediaBox, e.g. "A3-plan.pdf A3L".
    Private Function Pdfs(Optional folder As String = Nothing) As String()
        folder = If(folder, SaveDir)
        ' Substring(folder.Length + 1) drops the folder and its separator, giving "sub/plan.pdf".
        ' Ordinal order puts '(' (0x28) before '.' (0x2E), so "A3-plan(1).pdf" sorts before
        ' "A3-plan.pdf".
        Return Directory.GetFiles(folder, "*.pdf", SearchOption.AllDirectories).Select(Function(f) f.Substring(folder.Length + 1) & " " & Sheet(f)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared Function Sheet(pdf As String) As String
        ' The first MediaBox with a 0 0 origin; its width and height are in points.
        Dim m = Regex.Match(File.ReadAllText(pdf), "/MediaBox \[0 0 ([\d.]+) ([\d.]+)\]")
        ' InvariantCulture makes '.' the decimal mark whatever the machine's culture.
        Dim w = Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), h = Double.Parse(m.Groups(2).Value, Globalization.CultureInfo.InvariantCulture)
        ' The long side is matched against A0–A4 long sides converted from mm to points, within
        ' half a point; the index is the A number. For example, 420 mm is 420*72/25.4 = 1190.55
        ' pt, index 3, "A3". When nothing matches the index is -1.
        Dim n = Array.FindIndex({1189, 841, 594, 420, 297}, Function(mm) Math.Abs(Math.Max(w, h) - mm * 72 / 25.4) < 0.5)
        ' Wider than tall gives L; otherwise P, including a square.
        Return "A" & n & If(w > h, "L", "P")
    End Function

    <Fact>
    Public Sub TwoFramesSideBySideGiveTwoPdfs()
        ' The second frame starts at x=500, 80 units past the first one's right edge at 420. The
        ' LINE inside the first frame makes no frame of its own.
        Dim plan = Dwg("plan.dwg", Frame(0, 0, 420, 297), "LINE 10 10 410 10", Frame(500, 0, 420, 297))

        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                       Add(f, plan)
                                                       ' chkAutoSeparate splits frames into their own PDFs.
                                                       ' chkAddTuFu with RadioButton1 puts the sheet before
                                                       ' the name ("A3-plan"); the second file of one name
                                                       ' gets "(1)".
                                                       Tick(f, "chkAutoSeparate", "chkAddTuFu", "RadioButton1")
                                                   End Sub))

        Assert.Equal({"A3-plan(1).pdf A3L", "A3-plan.pdf A3L"}, Pdfs())
        Assert.Equal("2", Count)
        ' Empty: the conversion raised no message box.
        Assert.Empty(Shown.Texts)
    End Sub

    <Fact>
    Public Sub DrawingsOfOneNameFromTwoFoldersAreBothConverted()
        Dim a = Dwg("a/plan.dwg", Frame(0, 0, 420, 297))
        Dim b = Dwg("b/plan.dwg", Frame(0, 0, 297, 210))
        ' Each dialog writes into its own subfolder named after frm.Name, so the second run's
        ' files cannot mix with the first's.
        For Each frm As Form In {New BRAVETIX_FrmNoAds, New BRAVETIX_FrmAds}
            Assert.True(Convert(frm, Sub(f)
                                         Add(f, a)
                                         Add(f, b)
                                         ' fill runs after Convert has set the save folder, so
                                         ' this value is the one used.
                                         Ctl(Of TextBox)(f, "txtAutoSaveDir").Text = Path.Combine(SaveDir, frm.Name)
                                     End Sub))
            ' The drawing added second, b/plan.dwg with its 297 x 210 frame, takes the repeat name
            ' plan(1).pdf.
            Assert.Equal({"plan(1).pdf A4L", "plan.pdf A3L"}, Pdfs(Path.Combine(SaveDir, frm.Name)))
        Next
    End Sub

    <Fact>
    Public Sub AMoveThatKeepsFailingEndsWithItsError()
        Directory.CreateDirectory(PdfDir)
        ' An empty d.pdf stands where the move looks for its file.
        File.WriteAllText(Path.Combine(PdfDir, "d.pdf"), "")
        Dim options = GetType(DWG2PDF_Commands).Assembly.GetType("DWG2PDF.DWG2PDF.PrintOptionsData")
        ' PrintOptionsData's shared properties are set by reflection and keep these values for
        ' later tests in the process.
        options.GetProperty("PrintOutPdf").SetValue(Nothing, PdfDir)
        options.GetProperty("IsKeepDirectory").SetValue(Nothing, False)
        ' Run on the pool so a move that never ends cannot hang the test.
        Dim move = Task.Run(Sub() Call New DWG2PDF_Commands().MovePlotPdfFile("d.dwg", Path.Combine(Root, "missing"), "A3"))
        ' Wait wraps the move's DirectoryNotFoundException, for the missing target Root\missing,
        ' in an AggregateException. If the move is still running after 30 s, Wait returns False,
        ' nothing is thrown, and Assert.Throws fails.
        Assert.IsType(Of DirectoryNotFoundException)(Assert.Throws(Of AggregateException)(Function() move.Wait(30000)).InnerException)
    End Sub

    <Fact>
    Public Sub SeveralDrawingsOneFailingWithFontsReplaced()
        Dim a = Dwg("a.dwg", "STYLE Chinese hztxt.shx", Frame(0, 0, 297, 210))
        Dim bad = Dwg("bad.dwg", "garbage")
        Dim b = Dwg("b.dwg", Frame(0, 0, 210, 297), Frame(300, 0, 420, 297))
        Dim empty = Dwg("empty.dwg")
        Dim files = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.Preferences.Files
        ' Cleared so the assertion below shows the conversion wrote txt.shx.
        files.AltFontFile = ""
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                       For Each d In {a, bad, b, empty}
                                                           Add(f, d)
                                                       Next
                                                       ' Auto-separate is off and SHX replacement is on.
                                                       ' The run has four drawings: a fine one, one with a
                                                       ' bad header, one with two frames, and an empty one.
                                                       Tick(f, "-chkAutoSeparate", "chkIsReplaceShx")
                                                   End Sub))
        ' Without auto-separate a drawing is one frame, its extents; an empty drawing gives none.
        Assert.Equal({"a.pdf A4L", "b.pdf A1L"}, Pdfs())
        ' Count is the number of PDFs made (2), not the four drawings listed.
        Assert.Equal("2", Count)
        ' bad.dwg gives the single message box, yet the drawings after it still convert.
        Assert.Equal({"eBadDwgHeader: garbage"}, Shown.Texts)
        Assert.Equal("txt.shx", files.AltFontFile)
        ' 1S is a Short literal. Assert.Equal on two Objects compares with Equals, so the boxed
        ' value must be of the same type.
        Assert.Equal(1S, Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("PROXYNOTICE"))
    End Sub

    <Fact>
    Public Sub MissingBigFontsBecomeGbcbig()
        Dim d = Dwg("fonts/d.dwg", "STYLE Chinese hztxt.shx", "STYLE Local local.shx")
        ' local.shx beside the drawing is found, so the Local style keeps its font.
        File.WriteAllText(Path.Combine(Root, "fonts/local.shx"), "")
        ' Opened read-only (the True argument).
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.Open(d, True)
        GetType(DWG2PDF_Commands).GetMethod("ReplaceNotExistsStyleFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New DWG2PDF_Commands, {doc.AcadDocument})
        ' Standard, which the drawing's lines never define, and Chinese, whose hztxt.shx is
        ' missing, both end with gbcbig.shx; Local is left alone.
        Assert.Equal({"Standard gbcbig.shx", "Chinese gbcbig.shx", "Local local.shx"}, doc.AcadDocument.TextStyles.Select(Function(t) t.Name & " " & t.BigFontFile))
        ' Closed without saving, so the drawing file stays as written.
        doc.CloseAndDiscard()
    End Sub

    <Fact>
    Public Sub StandardScaledAndClosestRatioSheets()
        ' 2970 x 4200 is A3 and 2100 x 2970 A4 (scaled), 841 x 594 A1; other frames take the closest long/short ratio in
        ' DWG2PDF.ini (500 x 300: A1's 1.416; a square: A0's 1.414), or A4 when no line is within 1.414 (900 x 300).
        Dim d = Dwg("d.dwg", Frame(0, 0, 2970, 4200), Frame(5000, 0, 2100, 2970), Frame(0, 5000, 500, 300), Frame(1000, 5000, 500, 500), Frame(2000, 5000, 841, 594), Frame(3000, 5000, 900, 300))
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                       Add(f, d)
                                                       ' Without RadioButton1 the sheet goes after the name
                                                       ' ("d-A3") instead of before it ("A3-d").
                                                       Tick(f, "chkAddTuFu")
                                                   End Sub))
        ' The two A1 frames (500 x 300 and 841 x 594) and the two A4 frames (2100 x 2970 portrait,
        ' 900 x 300 landscape) each share a name, so one of each pair takes "(1)".
        Assert.Equal({"d-A0.pdf A0L", "d-A1(1).pdf A1L", "d-A1.pdf A1L", "d-A3.pdf A3P", "d-A4(1).pdf A4L", "d-A4.pdf A4P"}, Pdfs())
    End Sub

    <Fact>
    Public Sub FolderWithSubfolderWithAndWithoutKeepDirectoryInTheFreeDialog()
        ' A folder item (Tag True, as Button5 adds it); the free dialog's save folder ends in NewPDF as its Button1 gives it.
        Dim proj = Path.GetDirectoryName(Dwg("proj/plan.dwg", Frame(0, 0, 420, 297)))
        Dwg("proj/sub/plan.dwg", Frame(0, 0, 297, 210))
        ' Both runs write into the same NewPDF folder, so the final list holds the files of both.
        For Each keep In {False, True}
            Assert.True(Convert(New BRAVETIX_FrmAds, Sub(f)
                                                         Add(f, proj, folder:=True)
                                                         Ctl(Of TextBox)(f, "txtAutoSaveDir").Text = SaveDir & "\NewPDF"
                                                         ' Enabled by hand here, as choosing a folder with
                                                         ' Button5 would.
                                                         Ctl(Of CheckBox)(f, "chkIsKeepDir").Enabled = True
                                                         Ctl(Of CheckBox)(f, "chkIsKeepDir").Checked = keep
                                                     End Sub))
        Next
        ' keep False puts proj/plan and proj/sub/plan side by side as plan.pdf and plan(1).pdf.
        ' keep True gives proj/plan.pdf and sub/plan.pdf.
        Assert.Equal({"plan(1).pdf A4L", "plan.pdf A3L", "proj/plan.pdf A3L", "sub/plan.pdf A4L"}, Pdfs(Path.Combine(SaveDir, "NewPDF")))
    End Sub

    <Fact>
    Public Sub FramesInPaperLayouts()
        ' Item checked: each paper layout in tab order, model space left out.
        Dim d = Dwg("lay.dwg", "LAYOUT Sheet1 1", "LAYOUT Sheet2 2", Frame(0, 0, 420, 297), "SPACE Sheet1", Frame(0, 0, 210, 297), "SPACE Sheet2", Frame(0, 0, 594, 420))
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f) Add(f, d, layouts:=True)))
        ' Sheet1's 210 x 297 frame gives lay.pdf (A4P) and Sheet2's 594 x 420 frame gives
        ' lay(1).pdf (A2L); the 420 x 297 frame in model space makes no file.
        Assert.Equal({"lay(1).pdf A2L", "lay.pdf A4P"}, Pdfs())
    End Sub

    <Fact>
    Public Sub AppointedSizePrefixAndRepeats()
        ' The appointed size is every frame's size; repeated names take (1), (2).
        Dim d = Dwg("d.dwg", Frame(0, 0, 420, 297), Frame(500, 0, 100, 100), Frame(700, 0, 297, 210))
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                       Add(f, d)
                                                       Tick(f, "chkAddTuFu", "RadioButton1")
                                                       ' Index 2 is "A1" (0 is the automatic choice, 1 A0),
                                                       ' so all three frames, the 100 x 100 one included,
                                                       ' go out on A1.
                                                       Ctl(Of ComboBox)(f, "cmbAppointTuFu").SelectedIndex = 2
                                                   End Sub))
        Assert.Equal({"A1-d(1).pdf A1L", "A1-d(2).pdf A1L", "A1-d.pdf A1L"}, Pdfs())
    End Sub

    <Fact>
    Public Sub NestedTouchingAndHiddenFrames()
        ' Only outermost boxes of curves and block references are frames: the inner frame and the title block go, two frames
        ' sharing an edge stay two, a frame block inserted twice at one place is one; diagonal lines, text, leaders, off or
        ' frozen layers and invisible entities make none.
        Dim d = Dwg("d.dwg", "LAYER Off off", "LAYER Frozen frozen", Frame(0, 0, 420, 297), Frame(10, 10, 100, 100), Frame(420, 0, 297, 210), "INSERT TB 300 10 410 60", "LINE 0 0 1000 1000", "TEXT -100 -100 outside", "LEADER -90 -90 1000 1000",
                    Frame(-50, -50, 2000, 2000, "layer=Off"), Frame(-60, -60, 2100, 2100, "layer=Frozen"), Frame(-70, -70, 2200, 2200, "invisible"), "INSERT A2 3000 0 3594 420", "INSERT A2 3000 0 3594 420")
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f) Add(f, d)))
        ' Three frames remain: 420 x 297 (A3L), the 297 x 210 beside it (A4L), and the A2 block's
        ' 594 x 420 (A2L) once. The larger frames on the off, frozen and invisible entries would
        ' enclose all of them if they counted.
        Assert.Equal({"d(1).pdf A4L", "d(2).pdf A2L", "d.pdf A3L"}, Pdfs())
    End Sub

    <Fact>
    Public Sub PdfLeftInThePrintersFolderIsAskedAbout()
        Dim d = Dwg("d.dwg", Frame(0, 0, 420, 297))
        Directory.CreateDirectory(PdfDir)
        File.WriteAllText(Path.Combine(PdfDir, "old.pdf"), "")
        ' Answering No to the question about old.pdf leaves it in place, and no result window
        ' appears.
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f) Add(f, d), DialogResult.No))
        Assert.Null(Count)
        Assert.True(File.Exists(Path.Combine(PdfDir, "old.pdf")))
        ' Yes empties the printer folder before plotting, and this time d.pdf is made.
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f) Add(f, d), DialogResult.Yes))
        Assert.Equal({"d.pdf A3L"}, Pdfs())
        Assert.Empty(Directory.GetFiles(PdfDir))
        ' That question is the only message box in the second run.
        Assert.Equal(1, Shown.Texts.Count)
    End Sub

    <Fact>
    Public Sub ConvertButtonRefusals()
        Dim d = Dwg("d.dwg", Frame(0, 0, 420, 297))
        ' Each refusal makes Convert return False, so ExecuteConvert never runs. Shown is new for
        ' each call, so Texts holds only that call's message.
        Assert.False(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                        End Sub))
        Assert.Equal({"请添加DWG文件！"}, Shown.Texts)
        Assert.False(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                        Add(f, d)
                                                        Ctl(Of TextBox)(f, "txtAutoSaveDir").Text = ""
                                                    End Sub))
        Assert.Equal({"保存地址不能为空！"}, Shown.Texts)
        Assert.False(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                        Add(f, d)
                                                        ' -1 leaves no printer chosen.
                                                        Ctl(Of ComboBox)(f, "cmbPlotConfigNames").SelectedIndex = -1
                                                    End Sub))
        Assert.Equal({"请选择虚拟打印机！"}, Shown.Texts)
        ' A drawing over 50 MB: OK on the question stops so the user can change the list.
        Dim big = Dwg("big.dwg", "#")
        Using s = File.OpenWrite(big)
            ' 50 MiB + 1 byte = 52,428,801 bytes, just over the size that draws the warning.
            s.SetLength(50 * 1024 * 1024 + 1)
        End Using
        ' The default answer, OK, is used, and the dialog does not let the conversion go.
        Assert.False(Convert(New BRAVETIX_FrmNoAds, Sub(f) Add(f, big)))
        Assert.Equal({"单张图纸大小超过10M，为了不影响转换速度，建议优化图纸大小！"}, Shown.Texts)
        ' None of the refused clicks wrote the choices file.
        Assert.False(File.Exists(Sav))
    End Sub

    <Fact>
    Public Sub ChoicesAreSavedAndReadBack()
        Dim d = Dwg("d.dwg", Frame(0, 0, 420, 297))
        Assert.True(Convert(New BRAVETIX_FrmNoAds, Sub(f)
                                                       Add(f, d)
                                                       Tick(f, "-chkAutoSeparate", "chkAddTuFu", "RadioButton1")
                                                       ' Index 4 is "A3"; it is saved as "4" and read back
                                                       ' as "A3" below.
                                                       Ctl(Of ComboBox)(f, "cmbAppointTuFu").SelectedIndex = 4
                                                       Ctl(Of ComboBox)(f, "cmbPlotStyleSheet").SelectedIndex = 1
                                                   End Sub))
        ' Nine lines in a fixed order: the printer and its output folder, the sheet index, the
        ' style sheet, the auto-separate flag, the save folder, then three more flags.
        Assert.Equal({"PDFCreator", Path.GetDirectoryName(PdfDir) & "\PDFCreator\", "4", "monochrome", "False", SaveDir, "False", "True", "True"}, File.ReadAllLines(Sav))
        Using f As New BRAVETIX_FrmNoAds
            ' A new dialog whose Load reads the file just written.
            Init(New DWG2PDF_Commands, f)
            f.Show()
            Assert.Equal("A3", Ctl(Of ComboBox)(f, "cmbAppointTuFu").Text)
            Assert.Equal("monochrome", Ctl(Of ComboBox)(f, "cmbPlotStyleSheet").Text)
            Assert.False(Ctl(Of CheckBox)(f, "chkAutoSeparate").Checked)
            Assert.Equal(SaveDir, Ctl(Of TextBox)(f, "txtAutoSaveDir").Text)
            Assert.True(Ctl(Of CheckBox)(f, "chkAddTuFu").Checked)
            Assert.True(Ctl(Of RadioButton)(f, "RadioButton1").Checked)
        End Using
    End Sub
End Class
