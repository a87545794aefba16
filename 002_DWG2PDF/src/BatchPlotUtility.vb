Imports System
Imports Autodesk.AutoCAD.ApplicationServices

Partial Class BatchPlotUtility

    ''' <summary>
    ''' Saves SDI and CMDDIA, forces SDI to 1 and CMDDIA to 0 while plotting, then restores both.
    ''' </summary>
    Public Shared Sub BatchPlot(ByVal commandList As Collections.Specialized.StringCollection, Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim savedSdi As String
        ' Retrieve if this needs to be restored
        'Temporarily close the sheetset
        savedSdi = Application.GetSystemVariable("SDI").ToString
        Application.SetSystemVariable("SDI", 1)

        Dim cmdDia As Object
        cmdDia = Application.GetSystemVariable("CMDDIA")

        'Temporarily close the CMD dialog
        Application.SetSystemVariable("CMDDIA", 0)

        ' Process the batch plotting commands.
        Dim batchPlotProc As PlotProcessor = New PlotProcessor()
        batchPlotProc.BackgroundPlot = doPJ
        batchPlotProc.LogFilePath = outFilePath
        batchPlotProc.Commands = commandList

        ' SDI and CMDDIA are put back also when ProcessPlot throws.
        Try
            batchPlotProc.ProcessPlot()
        Finally

            'Setting it back
            If (savedSdi IsNot Nothing) Then
                Application.SetSystemVariable("SDI", CShort(savedSdi))
            Else
                Application.SetSystemVariable("SDI", 0)
            End If

            ' A saved 0 comes back as 0; only a missing value gives 1.
            If cmdDia IsNot Nothing Then
                Application.SetSystemVariable("CMDDIA", cmdDia)
            Else
                Application.SetSystemVariable("CMDDIA", 1)
            End If
        End Try
    End Sub
End Class
