' The plug-in loaded into the CAD host stand-in the host's way, and its command typed there.
Imports Autodesk.AutoCAD.ApplicationServices

Public Class HostLoadTests
    Private Shared ReadOnly PlugIn As String = GetType(Global.DWG2PDF.Commands).Assembly.Location

    <Fact>
    Public Sub LoadingTwiceAddsTheMenuAndTheToolbarOnce()
        LoadTwice(PlugIn)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(PlugIn)), "DWG2PDF.ico")))
    End Sub

    <Fact>
    Public Sub Dwg2pdfTypedIntoTheHostEndsAtTheLicenceCheckWithoutADialog()
        acad.Host.LoadPlugin(PlugIn)
        Dim configs = Application.AcadApplication.ActiveDocument.PlotConfigurations
        Dim before = configs.Count

        ' The first run checks for an update first; no update server answers here.
        Using shown As New Dialogs()
            Assert.True(acad.Host.RunCommand(Chr(3) & Chr(3) & "_DWG2PDF "))
            Assert.Empty(shown.Texts)
            Assert.Empty(shown.Forms)
        End Using
        ' Past the licence, the dialog's InitForm would add the plot configuration "DWG2PDF".
        Assert.Equal(before, configs.Count)
    End Sub
End Class
