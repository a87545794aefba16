Imports System
Imports Autodesk.AutoCAD.ApplicationServices

Partial Class BatchPlotUtility

    ''' <summary>
    ''' Saves SDI and CMDDIA, forces SDI to 1 and CMDDIA to 0 while plotting, then restores both.
    ''' </summary>
    Public Shared Sub BatchPlot(ByVal commandList As Collections.Specialized.StringCollection, Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim sheetSetMgr As String
        ' Retrieve if this needs to be restored
        'Temporarily close the sheetset
        sheetSetMgr = Application.GetSystemVariable("SDI").ToString
        Application.SetSystemVariable("SDI", 1)

        Dim cmdDia As Integer
        cmdDia = Application.GetSystemVariable("CMDDIA")

        'Temporarily close the CMD dialog
        Application.SetSystemVariable("CMDDIA", 0)

        ' Process the batch plotting commands.
        Dim batchPlotProc As PlotProcessor = New PlotProcessor()
        batchPlotProc.BackgroundPlot = doPJ
        batchPlotProc.LogFilePath = outFilePath
        batchPlotProc.Commands = commandList

        ' If ProcessPlot throws, the restore below is skipped and SDI and CMDDIA stay changed.
        batchPlotProc.ProcessPlot()


        'Setting it back
        If (sheetSetMgr IsNot Nothing) Then
            Application.SetSystemVariable("SDI", CShort(sheetSetMgr))
        Else
            Application.SetSystemVariable("SDI", 0)
        End If

        ' Comparing with Nothing tests for 0, so a saved 0 comes back as 1.
        If Not (cmdDia = Nothing) Then
            Application.SetSystemVariable("CMDDIA", cmdDia)
        Else
            Application.SetSystemVariable("CMDDIA", 1)
        End If
    End Sub
End Class
