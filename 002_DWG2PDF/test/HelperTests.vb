' PdfTool.executePublish and MarkFun, each on a drawing opened in the CAD host stand-in.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class HelperTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own file name.
    ''' </summary>
    Private ReadOnly dwgFile As String = Path.Combine(Path.GetTempPath(), "helper-" & Guid.NewGuid().ToString("N") & ".dwg")
    Private doc As Document
    Private ids As ObjectId()

    ' Opens the drawing (the stand-in's text format) and takes the ids of its model space in drawing order.
    Private Sub OpenDrawing(ParamArray lines As String())
        File.WriteAllLines(dwgFile, {"AC1018"}.Concat(lines))
        ' Open appends the document to the list whose last entry is MdiActiveDocument, so plug-in
        ' code that works on the active drawing sees this one.
        doc = Application.DocumentManager.Open(dwgFile, False)
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Dim bt = CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)
            ' The reader adds one id per entity line in file order, and LAYER, LAYOUT and STYLE
            ' lines add none, so ids(i) is the i-th entity line; in
            ' UpdateTableLayerUsesTheLayerWhenItIsThere the LAYER line leaves two ids.
            ids = CType(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead), BlockTableRecord).ToArray()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' CloseAndDiscard takes the document off the list, so Drawing1.dwg is active again for the
        ' next test.
        If doc IsNot Nothing Then doc.CloseAndDiscard()
        File.Delete(dwgFile)
        Application.CommandQueue.Clear()
        Application.SetSystemVariable("SDI", 0S)
        Application.SetSystemVariable("CMDDIA", 1S)
        Application.SetSystemVariable("TILEMODE", 1S)
    End Sub

    Private Function Ent(i As Integer) As Entity
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(ids(i), OpenMode.ForRead), Entity)
        End Using
    End Function

    ' MarkFun is Friend in the plug-in.
    Private Shared Function Mark(name As String, ParamArray args As Object()) As Object
        ' MarkFun is looked up by name in the plug-in's assembly because this project cannot see
        ' it; GetMethod without flags finds only its public methods.
        Dim t = GetType(Global.DWG2PDF.PdfTool).Assembly.GetType("DWG2PDF.MarkFun")
        ' An ids array is an array of a structure, which VB cannot widen to Object(), so it
        ' reaches ParamArray as one element and the method receives the whole array as its single
        ' argument.
        Return t.GetMethod(name).Invoke(Nothing, args)
    End Function

    ' The layout list the publish strings carry, e.g. "/tmp/a.dwg,First;/tmp/a.dwg,Second;".
    Private Function Publish() As String()
        ' Clearing first leaves only the strings that this call sends.
        Application.CommandQueue.Clear()
        Dim folder = Path.GetDirectoryName(dwgFile) & Path.DirectorySeparatorChar
        Assert.True(Global.DWG2PDF.PdfTool.executePublish(folder, Path.GetFileName(dwgFile), folder))
        ' ToArray copies the queue in the order sent without taking anything off it.
        Return Application.CommandQueue.ToArray()
    End Function

    <Fact>
    Public Sub ExecutePublishSendsBothPublishStringsToTheHostAndPutsTheVariablesBack()
        OpenDrawing("LAYOUT First 1", "LAYOUT Second 2")

        Dim sent = Publish()

        ' Each prompt answer is followed by a carriage return, then comes the layout list of both
        ' tabs, and a carriage return plus two line feeds ends the command.
        Dim answers = "_-publish PDF" & vbCr & ".1234567890abcdefghijklmnopqrstuvwxyz" & vbCr & "InterActive.pc3" & vbCr &
            "Y" & vbCr & "N" & vbCr & "ISO_full_bleed_A2_(594.00_x_420.00_MM)" & vbCr &
            dwgFile & ",First;" & dwgFile & ",Second;" & vbCr & vbLf & vbLf
        ' Both strings sent are the same.
        Assert.Equal({answers, answers}, sent)
        Assert.Equal({0, 1, 1}, {"SDI", "CMDDIA", "TILEMODE"}.Select(Function(v) CInt(Application.GetSystemVariable(v))))
        ' The host runs the sent strings when the current command ends; it has no -PUBLISH and says so.
        Dim out = Console.Out
        Using said As New StringWriter
            Console.SetOut(said)
            acad.Host.RunCommand("")
            Console.SetOut(out)
            ' Splitting on the host's message gives one more piece than there are messages, so 2
            ' means each queued string was run and refused once.
            Assert.Equal(2, said.ToString().Split({"Unknown command ""-PUBLISH"". Not carried out: ""_-publish PDF\r"}, StringSplitOptions.None).Length - 1)
        End Using
        Assert.Empty(Application.CommandQueue)
    End Sub

    <Fact>
    Public Sub PublishListsLayoutsInTabOrderNotDrawingOrder()
        ' The tab orders are 2, 3 and 1 in drawing order; sorting by tab order gives First,
        ' Second, Third, and the end of each string must show that order.
        OpenDrawing("LAYOUT Second 2", "LAYOUT Third 3", "LAYOUT First 1")

        For Each s In Publish()
            Assert.EndsWith(vbCr & dwgFile & ",First;" & dwgFile & ",Second;" & dwgFile & ",Third;" & vbCr & vbLf & vbLf, s)
        Next
    End Sub

    <Fact>
    Public Sub PublishPutsASavedZeroOfCmddiaAndTilemodeBack()
        OpenDrawing("LAYOUT First 1", "LAYOUT Second 2")
        ' Setting non-default values before the call shows that executePublish puts back what it
        ' found rather than fixed defaults.
        Application.SetSystemVariable("CMDDIA", 0S)
        Application.SetSystemVariable("TILEMODE", 0S)

        Publish()

        Assert.Equal(0, CInt(Application.GetSystemVariable("CMDDIA")))
        Assert.Equal(0, CInt(Application.GetSystemVariable("TILEMODE")))
    End Sub

    <Fact>
    Public Sub UpdateTableLayerCreatesTheLayerAndMovesOnlyTheTables()
        ' There are tables on layer 0 and on Frame, a line on Frame and a block reference on 0;
        ' only the two tables are expected on L-AM-TABLE afterwards.
        OpenDrawing("TABLE 0 100 3 120", "LINE 0 0 10 10 layer=Frame", "TABLE 200 100 2 80 layer=Frame", "INSERT TITLE 0 0 10 10")

        Mark("UpdateTableLayer", ids)

        Using tr = doc.Database.TransactionManager.StartTransaction()
            Assert.True(CType(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has("L-AM-TABLE"))
        End Using
        Assert.Equal({"L-AM-TABLE", "Frame", "L-AM-TABLE", "0"}, ids.Select(Function(id, i) Ent(i).Layer))
    End Sub

    <Fact>
    Public Sub UpdateTableLayerUsesTheLayerWhenItIsThere()
        OpenDrawing("LAYER L-AM-TABLE", "LINE 0 0 10 10 layer=L-AM-TABLE", "TABLE 0 100 3 120 layer=Frame")

        Mark("UpdateTableLayer", ids)

        Assert.Equal({"L-AM-TABLE", "L-AM-TABLE"}, ids.Select(Function(id, i) Ent(i).Layer))
    End Sub

    <Fact>
    Public Sub TableWidthSetsColumnTwoTextHeightAndTheFirstTablesWidth()
        ' There are tables at ids 0, 2 and 3, with 3, 2 and 1 rows and widths 120, 80 and 95.
        ' Afterwards all three are 120 wide, and the first two carry one column-2 height per row.
        OpenDrawing("TABLE 0 100 3 120", "LINE 0 0 10 10", "TABLE 200 100 2 80", "TABLE 400 100 1 95")

        Mark("TableWidth", ids)

        Assert.Equal({120.0, 120.0, 120.0}, {0, 2, 3}.Select(Function(i) CType(Ent(i), Table).Width))
        ' The stand-in keeps the text heights set per "row,column".
        Dim heights = GetType(Table).GetField("heights", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The keys follow rows 0 to 2 of the three-row table, each in column 2, and every height
        ' is 2.3.
        Assert.Equal({"0,2", "1,2", "2,2"}, CType(heights.GetValue(Ent(0)), Dictionary(Of String, Double)).Keys)
        Assert.All(CType(heights.GetValue(Ent(0)), Dictionary(Of String, Double)).Values, Sub(h) Assert.Equal(2.3, h))
        Assert.Equal(2, CType(heights.GetValue(Ent(2)), Dictionary(Of String, Double)).Count)
    End Sub

    <Fact>
    Public Sub TableWidthWithoutATableInTheIdsChangesNothing()
        OpenDrawing("TABLE 0 100 3 80", "LINE 0 0 10 10", "INSERT TITLE 0 0 10 10")

        ' Without its first id the list holds no table; an empty array is tried as well.
        Mark("TableWidth", ids.Skip(1).ToArray())
        Mark("TableWidth", New ObjectId() {})

        Assert.Equal(80.0, CType(Ent(0), Table).Width)
        Assert.Empty(CType(GetType(Table).GetField("heights", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Ent(0)), IDictionary))
    End Sub

    <Fact>
    Public Sub NameGetEntFromIdAndSetTBAttributeReadTheDrawing()
        ' dyn=REMARKS makes the reader mark the reference dynamic and point its
        ' DynamicBlockTableRecord at a record named REMARKS, while Name stays *U5. The @ word
        ' becomes the attribute tag 备注 with the text first.
        OpenDrawing("INSERT *U5 300 10 410 60 dyn=REMARKS @备注=first", "INSERT TITLE 0 0 10 10", "TABLE 0 100 3 120")

        Assert.Same(Ent(0), Mark("GetEntFromID", ids(0)))
        ' The default ObjectId has handle 0, which names no object, and GetEntFromID is expected
        ' to give Nothing for it.
        Assert.Null(Mark("GetEntFromID", New ObjectId()))
        Dim remarks = CType(Ent(0), BlockReference)
        Assert.Equal("*U5", remarks.Name)
        Assert.Equal("REMARKS", Mark("Name", remarks))
        Assert.Equal("TITLE", Mark("Name", Ent(1)))
        ' It only reads 备注 into a list of its own; the attribute stays as it is.
        Mark("SetTBAttribute", ids)
        Using tr = doc.Database.TransactionManager.StartTransaction()
            Dim att = CType(tr.GetObject(remarks.AttributeCollection.Single(), OpenMode.ForRead), AttributeReference)
            Assert.Equal({"备注", "first"}, {att.Tag, att.TextString})
        End Using
    End Sub
End Class
