' Jobs 1 and 2: the plug-in loaded into the CAD host stand-in the host's way, and its command typed there.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop.Common

Public Class HostLoadTests
    Private Shared ReadOnly PlugIn As String = GetType(Global.DWG2PDF.Commands).Assembly.Location

    <Fact>
    Public Sub LoadingTwiceAddsTheMenuAndTheToolbarOnce()
        Using shown As New Dialogs()
            acad.Host.LoadPlugin(PlugIn)
            acad.Host.LoadPlugin(PlugIn)
            Assert.Empty(shown.Texts)
        End Using

        Dim app = Application.AcadApplication
        Dim group = app.MenuGroups.Item("acad")
        Dim menu = Assert.Single(group.Menus.Where(Function(m) m.Name = "PYC工具(&P)"))
        Dim item = Assert.Single(menu)
        Assert.Equal("DWG批转PDF工具(&T)", item.Label)
        Assert.Equal(Chr(3) & Chr(3) & "_DWG2PDF ", item.Macro)
        Assert.Single(app.MenuBar.Where(Function(m) m Is menu))
        Assert.Same(menu, app.MenuBar.Item(app.MenuBar.Count - 2))
        Dim bar = Assert.Single(group.Toolbars.Where(Function(t) t.Name = "PYC工具"))
        Assert.True(bar.Visible)
        Assert.Equal(AcToolbarDockStatus.acToolbarDockTop, bar.DockStatus)
        Dim button = Assert.Single(bar)
        Assert.Equal("DWG批转PDF工具", button.Name)
        Assert.Equal(item.Macro, button.Macro)
        ' The icon lies in the parent of the plug-in's folder.
        Dim icon = CStr(button.GetType().GetField("smallIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(button))
        Assert.Equal(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(PlugIn)), "DWG2PDF.ico"), icon)
        Assert.True(File.Exists(icon))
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
