''' <summary>
''' Checks that IniTool writes a value and reads it back, and that it gives an empty string for a
''' missing key. Each test gets its own temp folder holding a subfolder and file with non-ASCII
''' names, and Dispose deletes the folder above them with all its contents.
''' </summary>
Public Class IniToolTests
    Implements IDisposable

    Private ReadOnly iniFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "initool-" & Guid.NewGuid().ToString("N"), "图纸")).FullName
    Private ReadOnly iniFile As String = Path.Combine(iniFolder, "设置.ini")

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(iniFolder), True)
    End Sub

    <Fact>
    Public Sub WriteStringThenGetStringReadsTheValueBack()
        IniTool.WriteString("Paths", "SaveDir", "/home/u/新建PDF", iniFile)

        Assert.Equal("/home/u/新建PDF", IniTool.GetString("Paths", "SaveDir", iniFile))
    End Sub

    <Fact>
    Public Sub MissingKeyGivesEmptyString()
        IniTool.WriteString("Paths", "SaveDir", "/tmp", iniFile)

        Assert.Equal("", IniTool.GetString("Paths", "Printer", iniFile))
    End Sub
End Class
