' Part 005's own copies loaded into the CAD host stand-in the host's way.
Public Class HostLoadTests
    Private Shared ReadOnly PlugIn As String = GetType(Global.DWG2PDF.DWG2PDF.DWG2PDF_Commands).Assembly.Location

    <Fact>
    Public Sub LoadingBuildsTheMenuAndTheCommandEndsAtTheLicenceCheck()
        Dim macro = LoadTwice(PlugIn)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(PlugIn)), "DWG2PDF.ico")))

        Using shown As New Dialogs()
            Assert.True(acad.Host.RunCommand(macro))
            Assert.Empty(shown.Texts)
            Assert.Empty(shown.Forms)
        End Using
    End Sub
End Class
