' Carries out a batch of plot commands for BatchPlotUtility: each command string goes to the active
' drawing's command line.
Class PlotProcessor
    Public BackgroundPlot As Boolean
    Public LogFilePath As String
    Public Commands As Collections.Specialized.StringCollection

    Public Sub ProcessPlot()
        For Each cmd As String In Commands
            Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(cmd, True, False, True)
        Next
    End Sub
End Class
