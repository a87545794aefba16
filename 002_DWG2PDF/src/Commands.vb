Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Partial Public Class Commands

    ''' <summary>
    ''' Session context lets the form keep running while the user switches drawings.
    ''' </summary>
    <CommandMethod("DWG2PDF", CommandFlags.Session)> _
    Public Sub openFrmMain()

        BatchPDFFrm.Show()
    End Sub
End Class
