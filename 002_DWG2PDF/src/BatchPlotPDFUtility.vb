' Batch plotting for PdfTool with the commands given as an array; BatchPlotUtility does the plotting.
Class BatchPlotPDFUtility
    Public Shared Sub BatchPlot(ByVal commandList As String(), Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim commands As New Collections.Specialized.StringCollection
        commands.AddRange(commandList)
        BatchPlotUtility.BatchPlot(commands, doPJ, outFilePath)
    End Sub
End Class
