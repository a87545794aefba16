' Publishes every paper-space layout of the active drawing by building a -publish command-line
' script and handing it to a batch plot utility. executePublish runs the publish twice through
' DoBatchPDFPublish. The first run is a background job through InvokePublishBatch and
' BatchPlotUtility. The second run has an output path and goes through InvokePublishPDF and
' BatchPlotPDFUtility. Both builders get the layouts in tab order from GetAllLayouts, switch
' TILEMODE to 0 around the plot, and set the old value back afterwards.
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports System
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.Runtime.InteropServices

Imports Acap = Autodesk.AutoCAD.ApplicationServices.Application
Imports AcCm = Autodesk.AutoCAD.Colors
Imports AcCo = Autodesk.AutoCAD.EditorInput

Partial Public Class PdfTool

    ''' <summary>
    ''' Paths are joined by plain concatenation, so _archivePath and _outFilePath need a trailing
    ''' separator: "C:\in\" plus "a.dwg" gives "C:\in\a.dwg", and the output becomes
    ''' "C:\out\a.dwg.pdf". A _dwgName with no dot makes LastIndexOf return -1, and Substring then
    ''' throws.
    ''' </summary>
    Public Shared Function executePublish(ByVal _archivePath As String, ByVal _dwgName As String, ByVal _outFilePath As String) As Boolean
        Dim acDoc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Autodesk.AutoCAD.DatabaseServices.Database = acDoc.Database
        Dim InParam As String = _archivePath + _dwgName
        Dim OutParam As String = _outFilePath + _dwgName + ".pdf"
        Dim layoutBtrName As String = _dwgName.Substring(0, _dwgName.LastIndexOf("."))
        ' 当前工作目录
        Dim CurPath As String = Directory.GetCurrentDirectory
        ChDir(CurPath)
        Acap.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "开始... " + CurPath)
        Acap.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf + "开始... " + InParam + " " + layoutBtrName)
        ' With the defaults, doPJ is True and there is no output path, so this call takes the
        ' InvokePublishBatch branch.
        DoBatchPDFPublish(Acap.DocumentManager.MdiActiveDocument, acCurDb, InParam, layoutBtrName)
        '把dwg图幅生成pdf
        DoBatchPDFPublish(Acap.DocumentManager.MdiActiveDocument, acCurDb, InParam, layoutBtrName, False, OutParam)

        ' True is returned whenever no exception escapes; plot results are not passed back.
        Return True
    End Function


    ''' <summary>
    ''' The plotter configuration and paper size are fixed here. doPJ alone picks the builder, and
    ''' outFilePath reaches only the PDF branch.
    ''' </summary>
    Public Shared Sub DoBatchPDFPublish(ByVal acDoc As Document, ByVal acCurDb As Database, ByVal sFileToPlot As String, ByVal sLayoutBtrName As String, Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim sFileName As String = "InterActive.pc3"
        Dim sCanonicalMediaName As String = "ISO_full_bleed_A2_(594.00_x_420.00_MM)"

        If doPJ = True Then
            InvokePublishBatch(acDoc, acCurDb, sFileToPlot, sLayoutBtrName, sFileName, sCanonicalMediaName, doPJ)
        Else
            InvokePublishPDF(acDoc, acCurDb, sFileToPlot, sLayoutBtrName, sFileName, sCanonicalMediaName, doPJ, outFilePath)
        End If

    End Sub

    Public Shared Sub InvokePublishBatch(ByVal acDoc As Document, ByVal acCurDb As Database, ByVal sFileToPlot As String, ByVal sLayoutBtrName As String, ByVal sFileName As String, ByVal sCanonicalMediaName As String, Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim TbVal As Object
        Dim PressParams As String
        Dim publishCmd As String

        ' Each vbCr ends one answer to a -publish prompt, in the order written here, ending with
        ' the media name and then the sheet list added below.
        PressParams = "PDF" & vbCr & ".1234567890abcdefghijklmnopqrstuvwxyz" & vbCr
        PressParams = PressParams & String.Format("{0}" & vbCr, sFileName)
        PressParams = PressParams & "Y" & vbCr
        PressParams = PressParams & "N" & vbCr
        PressParams = PressParams & String.Format("{0}" & vbCr, sCanonicalMediaName)
        ' -publish options
        ' <DWG name>,<Layout name>
        Dim objs As SelectionSet = GetAllLayouts(acDoc)
        ' There is one slot per layout, and GetAllLayouts returns them in tab order, so the sheet
        ' list follows the tab order.
        Dim layouts As String() = New String(objs.Count - 1) {}
        Dim i As Integer = 0
        Using docLock As DocumentLock = acDoc.LockDocument()
            Using t As Transaction = acCurDb.TransactionManager.StartTransaction()
                For Each obj As SelectedObject In objs
                    Dim lay As Layout = DirectCast(t.GetObject(obj.ObjectId, OpenMode.ForRead), Layout)
                    ' Entries are joined with no separator and each carries its own semicolon, for
                    ' example "C:\in\a.dwg,Layout1;C:\in\a.dwg,Layout2;".
                    layouts(i) = sFileToPlot + "," & lay.LayoutName & ";"
                    i += 1
                Next
            End Using
        End Using

        Dim layoutArray As String = String.Join("", layouts)

        PressParams = PressParams & String.Format("{0}" & vbCr, layoutArray)
        ' TILEMODE 0 puts the drawing in paper space for the publish. The old value is kept as an
        ' Object so that it can be set back unchanged.
        TbVal = Application.GetSystemVariable("TILEMODE")
        Application.SetSystemVariable("TILEMODE", 0)
        publishCmd = "_-publish " & PressParams & vbLf & vbLf

        Dim PlotList As New StringCollection
        PlotList.Add(publishCmd)

        ' In Visual Basic a string compared = Nothing is also True when it is empty, so "" takes
        ' the first branch.
        If outFilePath = Nothing Then
            BatchPlotUtility.BatchPlot(PlotList, doPJ)
        Else
            BatchPlotUtility.BatchPlot(PlotList, doPJ, outFilePath)
        End If

        ' A saved 0 comes back as 0; only a missing value gives 1.
        If TbVal IsNot Nothing Then
            Application.SetSystemVariable("TILEMODE", TbVal)
        Else
            Application.SetSystemVariable("TILEMODE", 1)
        End If


    End Sub


    ''' <summary>
    ''' Builds the same script as InvokePublishBatch but passes it as a one-element string array to
    ''' BatchPlotPDFUtility.
    ''' </summary>
    Public Shared Sub InvokePublishPDF(ByVal acDoc As Document, ByVal acCurDb As Database, ByVal sFileToPlot As String, ByVal sLayoutBtrName As String, ByVal sFileName As String, ByVal sCanonicalMediaName As String, Optional ByVal doPJ As Boolean = True, Optional ByVal outFilePath As String = Nothing)
        Dim TbVal As Object
        Dim PressParams As String
        Dim publishCmd As String

        PressParams = "PDF" & vbCr & ".1234567890abcdefghijklmnopqrstuvwxyz" & vbCr
        PressParams = PressParams & String.Format("{0}" & vbCr, sFileName)
        PressParams = PressParams & "Y" & vbCr
        PressParams = PressParams & "N" & vbCr
        PressParams = PressParams & String.Format("{0}" & vbCr, sCanonicalMediaName)
        ' -publish options
        ' <DWG name>,<Layout name>
        Dim objs As SelectionSet = GetAllLayouts(acDoc)
        Dim layouts As String() = New String(objs.Count - 1) {}
        Dim i As Integer = 0
        Using docLock As DocumentLock = acDoc.LockDocument()
            Using t As Transaction = acCurDb.TransactionManager.StartTransaction()
                For Each obj As SelectedObject In objs
                    Dim lay As Layout = DirectCast(t.GetObject(obj.ObjectId, OpenMode.ForRead), Layout)
                    layouts(i) = sFileToPlot + "," & lay.LayoutName & ";"
                    i += 1
                Next
            End Using
        End Using

        Dim layoutArray As String = String.Join("", layouts)

        PressParams = PressParams & String.Format("{0}" & vbCr, layoutArray)
        TbVal = Application.GetSystemVariable("TILEMODE")
        Application.SetSystemVariable("TILEMODE", 0)
        publishCmd = "_-publish " & PressParams & vbLf & vbLf

        Dim PlotList As String() = New String(0) {}
        PlotList(0) = publishCmd
        ' Any exception from the plot is caught and dropped, so the TILEMODE restore below still
        ' runs.
        Try
            If outFilePath = Nothing Then
                BatchPlotPDFUtility.BatchPlot(PlotList, doPJ)
            Else
                BatchPlotPDFUtility.BatchPlot(PlotList, doPJ, outFilePath)
            End If
        Catch

        End Try


        If TbVal IsNot Nothing Then
            Application.SetSystemVariable("TILEMODE", TbVal)
        Else
            Application.SetSystemVariable("TILEMODE", 1)
        End If


    End Sub

    ''' <summary>
    ''' Collects the ids of every layout except Model and returns them in tab order as a
    ''' SelectionSet, which here only carries the ids.
    ''' </summary>
    Private Shared Function GetAllLayouts(ByVal doc As Document) As SelectionSet
        Dim layouts = New SortedDictionary(Of Short, String)()
        Using docLock As DocumentLock = doc.LockDocument()
            Using t = doc.TransactionManager.StartTransaction()
                Dim bt As BlockTable = DirectCast(t.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim layoutDictionaryId As ObjectId = doc.Database.LayoutDictionaryId
                Dim layoutDictionary As DBDictionary = DirectCast(t.GetObject(layoutDictionaryId, OpenMode.ForRead), DBDictionary)

                For Each item As DBDictionaryEntry In layoutDictionary
                    ' Model is skipped by its dictionary key, so only paper-space layouts are
                    ' published.
                    If item.Key <> "Model" Then
                        Dim layoutKey As String = item.Key

                        Dim lay As Layout = DirectCast(t.GetObject(item.Value, OpenMode.ForRead), Layout)
                        ' Keying the SortedDictionary by tab order puts the layouts in tab order.
                        ' Two layouts with the same tab order would make Add throw.
                        layouts.Add(CShort(lay.TabOrder), layoutKey)
                    End If
                Next

                Dim selObjs As ObjectId() = New ObjectId(layouts.Count - 1) {}
                Dim i As Integer = 0
                For Each name In layouts.Values
                    ' Each id is looked up again by name in the layout dictionary, in the sorted
                    ' order.
                    Dim objId As ObjectId = layoutDictionary.GetAt(name)
                    selObjs(i) = objId
                    i += 1
                Next
                Return SelectionSet.FromObjectIds(selObjs)
            End Using
        End Using

    End Function

End Class
