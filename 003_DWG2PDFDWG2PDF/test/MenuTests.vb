' Job 1 for the menu part (003): loaded into the CAD host stand-in twice, it adds its menu and toolbar once.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices

Public Class MenuTests
    <Fact>
    Public Sub LoadingTwiceAddsTheMenuAndTheToolbarOnce()
        Dim plugIn = GetType(Global.DWG2PDF.DWG2PDF.CheckVersionFunc).Assembly.Location
        Using shown As New Dialogs()
            acad.Host.LoadPlugin(plugIn)
            acad.Host.LoadPlugin(plugIn)
            Assert.Empty(shown.Texts)
        End Using

        Dim app = Application.AcadApplication
        Dim group = app.MenuGroups.Item("acad")
        Dim menu = Assert.Single(group.Menus.Where(Function(m) m.Name = "PYC工具(&P)"))
        Dim item = Assert.Single(menu)
        Assert.Equal("DWG批转PDF工具(&T)", item.Label)
        Assert.Equal(ChrW(3) & ChrW(3) & "_DWG2PDF ", item.Macro)
        Assert.Same(menu, app.MenuBar.Item(app.MenuBar.Count - 2))
        Dim button = Assert.Single(Assert.Single(group.Toolbars.Where(Function(t) t.Name = "PYC工具")))
        Assert.Equal(item.Macro, button.Macro)
        Dim icon = CStr(button.GetType().GetField("smallIcon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(button))
        Assert.Equal(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(plugIn)), "DWG2PDF.ico"), icon)
    End Sub
End Class
