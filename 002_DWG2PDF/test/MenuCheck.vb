Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Interop.Common

' Test helper shared by the tests of parts 002, 003 and 005: loads a plug-in twice the host's
' way and checks that its menu item and its toolbar button stand there once. Returns the menu item's macro.
Public Module MenuCheck
    Public Function LoadTwice(ByVal plugIn As String) As String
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
        Assert.Equal(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(plugIn)), "DWG2PDF.ico"), icon)
        Return item.Macro
    End Function
End Module
