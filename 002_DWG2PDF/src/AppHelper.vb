' Access to the CAD host's state for MarkFun.
Class AppHelper
    ''' <summary>The database of the active drawing.</summary>
    Public Shared Function GetCurrentDatabase() As Autodesk.AutoCAD.DatabaseServices.Database
        Return Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
    End Function
End Class
