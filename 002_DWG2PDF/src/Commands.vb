Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Partial Public Class Commands
    ' One instance for the whole session, so that its first-run state (the update check) holds.
    Private Shared ReadOnly pdfCommands As New DWG2PDF.DWG2PDF_Commands

    ''' <summary>
    ''' Session context lets the form keep running while the user switches drawings.
    ''' </summary>
    <CommandMethod("DWG2PDF", CommandFlags.Session)> _
    Public Sub openFrmMain()

        pdfCommands.DWG2PDFCommand()
    End Sub
End Class
