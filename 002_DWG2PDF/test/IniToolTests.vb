Public Class IniToolTests
    Implements IDisposable

    Private ReadOnly iniFile As String = Path.Combine(Path.GetTempPath(), "initool-" & Guid.NewGuid().ToString("N") & ".ini")

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(iniFile)
    End Sub

    <Fact>
    Public Sub WriteStringThenGetStringReadsTheValueBack()
        IniTool.WriteString("Paths", "SaveDir", "/tmp/pdf out", iniFile)

        Assert.Equal("/tmp/pdf out", IniTool.GetString("Paths", "SaveDir", iniFile))
    End Sub

    <Fact>
    Public Sub MissingKeyGivesEmptyString()
        IniTool.WriteString("Paths", "SaveDir", "/tmp", iniFile)

        Assert.Equal("", IniTool.GetString("Paths", "Printer", iniFile))
    End Sub
End Class
