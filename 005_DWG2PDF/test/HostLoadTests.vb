' Jobs 1 and 2 for part 005: its own copies loaded into the CAD host stand-in the host's way.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices

Public Class HostLoadTests
    Private Shared ReadOnly PlugIn As String = GetType(Global.DWG2PDF.DWG2PDF.DWG2PDF_Commands).Assembly.Location

    <Fact>
    Public Sub LoadingBuildsTheMenuAndTheCommandEndsAtTheLicenceCheck()
        Using shown As New Dialogs()
            acad.Host.LoadPlugin(PlugIn)
            acad.Host.LoadPlugin(PlugIn)
            Assert.Empty(shown.Texts)
        End Using
        Dim group = Application.AcadApplication.MenuGroups.Item("acad")
        Dim item = Assert.Single(Assert.Single(group.Menus.Where(Function(m) m.Name = "PYC工具(&P)")))
        Dim button = Assert.Single(Assert.Single(group.Toolbars.Where(Function(t) t.Name = "PYC工具")))
        Dim icon = CStr(button.GetType().GetField("smallIcon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(button))
        Assert.Equal(Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(PlugIn)), "DWG2PDF.ico"), icon)
        Assert.True(File.Exists(icon))

        Using shown As New Dialogs()
            Assert.True(acad.Host.RunCommand(item.Macro))
            Assert.Empty(shown.Texts)
            Assert.Empty(shown.Forms)
        End Using
    End Sub
End Class
