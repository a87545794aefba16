' Runs the installer's actions the way the setup does: through InstallerHost with /targetdir, on a
' registry holding a CAD release of the range (R18.0 = 2010) and one outside it (R19.0).
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' This is the registration key that install is expected to write for the R18.0 release the
    ''' constructor creates.
    ''' </summary>
    Const App As String = "HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\R18.0\ACAD-8001:804\Applications\DWG2PDF"
    Const PageSizes As String = "HKEY_CURRENT_USER\Software\PrinterSetting\PDFCreator"
    ''' <summary>
    ''' It is Shared, so it is read once, before any test puts its folder in front.
    ''' </summary>
    Shared ReadOnly PathBefore As String = Environment.GetEnvironmentVariable("PATH")
    ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "installevents-" & Guid.NewGuid().ToString("N"))
    ReadOnly docs As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDFCreator")
    ''' <summary>
    ''' This is recorded so that Dispose deletes the documents folder only when a test created it.
    ''' </summary>
    ReadOnly docsBefore As Boolean = Directory.Exists(docs)

    Public Sub New()
        ' One folder is made per year from 2006 to 2012 under the target folder; install is
        ' expected to keep only 2010, the year of R18.0.
        For year As Integer = 2006 To 2012
            Directory.CreateDirectory(Path.Combine(dir, year.ToString()))
        Next
        ' Close releases the handle at once; only the keys themselves are needed.
        Registry.LocalMachine.CreateSubKey("Software\Autodesk\AutoCAD\R18.0\ACAD-8001:804").Close()
        Registry.LocalMachine.CreateSubKey("Software\Autodesk\AutoCAD\R19.0\ACAD-B001:409").Close()
        Registry.CurrentUser.CreateSubKey("Software\PDFCreator\Program").Close()
        ' Our own xdg-open records the page the installer opens.
        File.WriteAllText(Path.Combine(dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & dir & "/opened""" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(dir, "xdg-open")).WaitForExit()
        ' Putting the test folder first on PATH makes this script the xdg-open that is found.
        Environment.SetEnvironmentVariable("PATH", dir & ":" & PathBefore)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", PathBefore)
        DeleteKey(Registry.LocalMachine, "Software\Autodesk\AutoCAD\R18.0")
        DeleteKey(Registry.LocalMachine, "Software\Autodesk\AutoCAD\R19.0")
        DeleteKey(Registry.CurrentUser, "Software\PDFCreator")
        DeleteKey(Registry.CurrentUser, "Software\PrinterSetting")
        If Not docsBefore AndAlso Directory.Exists(docs) Then Directory.Delete(docs, True)
        Directory.Delete(dir, True)
    End Sub

    ' Deletes the key and each parent it leaves empty.
    Private Shared Sub DeleteKey(ByVal root As RegistryKey, ByVal name As String)
        ' False makes a missing key no error, so Dispose also works when the key was never made or
        ' was already removed.
        root.DeleteSubKeyTree(name, False)
        ' The loop walks up one level at a time: after Software\Autodesk\AutoCAD\R18.0 it tries
        ' AutoCAD, then Autodesk, then Software, stopping at the first parent that is missing or
        ' still holds subkeys or values.
        Do While name.Contains("\")
            name = name.Substring(0, name.LastIndexOf("\"))
            ' The Using block closes the parent before DeleteSubKey removes it.
            Using k As RegistryKey = root.OpenSubKey(name)
                If k Is Nothing OrElse k.SubKeyCount + k.ValueCount > 0 Then Exit Do
            End Using
            root.DeleteSubKey(name)
        Loop
    End Sub

    Private Sub Run(ParamArray options As String())
        Dim asm As String = GetType(InstallEvents.InstallerFunc).Assembly.Location
        ' The target folder ends in a backslash and the installer's assembly comes last.
        InstallerHost.Program.Main(options.Concat({"/targetdir=" & dir & "\", asm}).ToArray())
    End Sub

    <Fact>
    Public Sub InstallRegistersFoundReleasesAndDeletesOtherYearFolders()
        Run()
        Assert.Equal(1, Registry.GetValue(App, "MANAGED", Nothing))
        Assert.Equal(2, Registry.GetValue(App, "LOADCTRLS", Nothing))
        Assert.Equal(dir & "\2010\DWG2PDF2010.dll", Registry.GetValue(App, "LOADER", Nothing))
        Assert.Equal("DWG2PDF", Registry.GetValue(App, "DESCRIPTION", Nothing))
        Assert.Equal("DWG2PDF.DWG2PDF_Commands.DWG2PDFCommand", Registry.GetValue(App & "\Commands", "DWG2PDF", Nothing))
        ' R19.0 is outside the range, so no Applications key is made under it.
        Assert.Null(Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\R19.0\ACAD-B001:409\Applications"))
        Assert.Equal({"2010"}, Directory.GetDirectories(dir).Select(Function(d) Path.GetFileName(d)))
        ' The value is expected as the string "1", not a number.
        Assert.Equal("1", Registry.GetValue("HKEY_CURRENT_USER\Software\PDFCreator\Program", "UseAutosave", Nothing))
        Assert.True(Directory.Exists(docs))
        Assert.Contains("install.aspx?pid=1", Opened())
    End Sub

    <Fact>
    Public Sub InstallWithoutTrailingSeparatorDeletesTheYearFoldersInsideTargetdirOnly()
        ' A folder named like the target with 2006 appended sits beside it, not inside, and must
        ' survive an install given no trailing separator.
        Directory.CreateDirectory(dir & "2006")
        InstallerHost.Program.Main({"/targetdir=" & dir, GetType(InstallEvents.InstallerFunc).Assembly.Location})
        Dim siblingKept = Directory.Exists(dir & "2006")
        ' It is deleted before the assertion so that a failure leaves nothing behind.
        If siblingKept Then Directory.Delete(dir & "2006")
        Assert.True(siblingKept)
        Assert.Equal({"2010"}, Directory.GetDirectories(dir).Select(Function(d) Path.GetFileName(d)))
        Assert.Equal(dir & "\2010\DWG2PDF2010.dll", Registry.GetValue(App, "LOADER", Nothing))
    End Sub

    Private Function Opened() As String
        ' Opened polls for up to 5 s in 100 ms steps, since the page is opened through the script
        ' outside the installer's own run; an empty string means nothing was opened.
        For i As Integer = 1 To 50
            If File.Exists(Path.Combine(dir, "opened")) Then Return File.ReadAllText(Path.Combine(dir, "opened"))
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub UninstallRemovesRegistration()
        Run()
        Run("/u")
        Assert.Null(Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\R18.0\ACAD-8001:804\Applications\DWG2PDF"))
        ' Opened returns as soon as the file exists, which the install run has already caused, so
        ' this wait gives the uninstall's line time to be written.
        Threading.Thread.Sleep(500)
        Assert.Contains("Uninstall.aspx?pid=1", Opened())
    End Sub

    <PdfCreatorPrinterFact>
    Public Sub PageSizesGoIntoPdfCreatorPrinterAndOutAgain()
        Run()
        Assert.NotNull(Registry.GetValue(PageSizes, "041791D7-588C-4900-A24D-344916DDD40E", Nothing))
        Run("/u")
        Assert.Null(Registry.GetValue(PageSizes, "041791D7-588C-4900-A24D-344916DDD40E", Nothing))
    End Sub
End Class

' Skips the printer test where no printer named like pdfcreator exists (README: the CUPS queue).
Public Class PdfCreatorPrinterFactAttribute
    Inherits FactAttribute
    Public Sub New()
        ' This matches any installed printer whose name contains pdfcreator in any letter case;
        ' setting Skip in the constructor makes xUnit skip the test.
        If Not Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().Any(Function(p) p.ToLower().Contains("pdfcreator")) Then Skip = "no pdfcreator printer"
    End Sub
End Class
