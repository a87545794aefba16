' Plain stand-in for the CAD host's API: the drawing database (objects, ids, tables, layouts,
' entities, transactions) and the reader of the stand-in's own plain-text drawing format.
Imports System.Globalization
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

Namespace Global.Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
        ForNotify = 2
    End Enum

    ''' <summary>Identifies a database object by its handle; the default value (handle 0) is the null id.</summary>
    Public Structure ObjectId
        Friend ReadOnly Handle As Long
        Public Sub New(id As Long)
            Handle = id
        End Sub
        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Handle = b.Handle
        End Operator
        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.Handle <> b.Handle
        End Operator
        Friend ReadOnly Property Target As DBObject
            Get
                Dim o As DBObject = Nothing
                DBObject.All.TryGetValue(Handle, o)
                Return o
            End Get
        End Property
    End Structure

    ''' <summary>Every object gets a handle when made; ids find it again through All.</summary>
    Public Class DBObject
        Implements IDisposable
        Friend Shared ReadOnly All As New Dictionary(Of Long, DBObject)
        Private Shared lastHandle As Long
        Friend ReadOnly Id As ObjectId
        Friend Db As Database
        Public Sub New()
            lastHandle += 1
            Id = New ObjectId(lastHandle)
            All(lastHandle) = Me
        End Sub
        Public ReadOnly Property Database As Database
            Get
                Return Db
            End Get
        End Property
        ''' <summary>
        ''' This is always False here, as nothing is ever erased; in AutoCAD it turns true once the
        ''' object is erased.
        ''' </summary>
        Public ReadOnly Property IsErased As Boolean = False
        ''' <summary>Objects stay in their drawing; closing an opened object changes nothing here.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Changes made through a transaction take effect at once; Commit and Dispose only end it.</summary>
    Public Class Transaction
        Implements IDisposable
        Friend Manager As TransactionManager
        ''' <summary>
        ''' The mode is ignored here, so changes to an object opened ForRead take effect; AutoCAD
        ''' throws eNotOpenForWrite when such an object is modified.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Dim o = id.Target
            If o Is Nothing Then Throw New Runtime.Exception("eNullObjectId")
            Return o
        End Function
        ''' <summary>
        ''' This does nothing here; in AutoCAD it hands the new object to the transaction.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub
        Public Sub Commit()
            Dispose()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If Manager IsNot Nothing Then Manager.Active -= 1
            Manager = Nothing
        End Sub
    End Class

    ''' <summary>Counts the transactions started and not yet ended: as in the host, GetObject works only
    ''' inside one, and none starts on a disposed database.</summary>
    Public Class TransactionManager
        Implements IDisposable
        Friend Db As Database
        Friend Active As Integer
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public Function StartTransaction() As Transaction
            If Db.Disposed Then Throw New Runtime.Exception("eWasErased: the database was disposed")
            Active += 1
            Return New Transaction With {.Manager = Me}
        End Function
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If Active = 0 Then Throw New Runtime.Exception("eNoActiveTransactions")
            Return New Transaction().GetObject(id, mode)
        End Function
    End Class

    Public Class HostApplicationServices
        ''' <summary>The database of the active drawing.</summary>
        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class

    Public Structure Extents3d
        Public ReadOnly MinPoint As Point3d
        Public ReadOnly MaxPoint As Point3d
        Public Sub New(min As Point3d, max As Point3d)
            MinPoint = min
            MaxPoint = max
        End Sub
        Friend Shared Function Around(pts As IEnumerable(Of Point3d)) As Extents3d
            Return New Extents3d(New Point3d(pts.Min(Function(p) p.X), pts.Min(Function(p) p.Y), 0),
                                 New Point3d(pts.Max(Function(p) p.X), pts.Max(Function(p) p.Y), 0))
        End Function
    End Structure

    ''' <summary>A drawing: layers, blocks (model space, one per paper layout, block definitions),
    ''' layouts, text styles and a table style.</summary>
    Public Class Database
        Implements IDisposable
        Public ReadOnly Property TransactionManager As New TransactionManager With {.Db = Me}
        Friend Disposed As Boolean
        Friend ReadOnly Layers As New LayerTable
        Friend ReadOnly Blocks As New BlockTable
        Friend ReadOnly Layouts As New DBDictionary
        Friend ReadOnly Style As New TableStyle
        Friend ReadOnly TextStyles As New AcadTextStyles

        Public Sub New()
            For Each o As DBObject In {Layers, Blocks, Layouts, Style}
                o.Db = Me
            Next
            Layer("0")
            Layouts.Entries.Add("Model", New Layout With {.Db = Me, .LayoutName = "Model", .Block = Blocks.Record(BlockTableRecord.ModelSpace)})
            TextStyles.Items.Add(New AcadTextStyle With {.Name = "Standard", .BigFontFile = ""})
        End Sub
        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return Blocks.Id
            End Get
        End Property
        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return Layers.Id
            End Get
        End Property
        Public ReadOnly Property LayoutDictionaryId As ObjectId
            Get
                Return Layouts.Id
            End Get
        End Property
        Public ReadOnly Property Tablestyle As ObjectId
            Get
                Return Style.Id
            End Get
        End Property
        ''' <summary>Frees the drawing: no transaction starts on it afterwards.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Disposed = True
        End Sub

        Friend Function Layer(name As String) As LayerTableRecord
            If Not Layers.Has(name) Then Layers.Add(New LayerTableRecord With {.Name = name})
            Return CType(Layers.Records(name), LayerTableRecord)
        End Function

        ''' <summary>The paper layout of that name, made (with the next tab order) when missing.</summary>
        Friend Function PaperLayout(name As String) As Layout
            If Not Layouts.Entries.ContainsKey(name) Then
                Dim n = Layouts.Entries.Count - 1
                Layouts.Entries.Add(name, New Layout With {.Db = Me, .LayoutName = name, .TabOrder = n + 1,
                    .Block = Blocks.Record(BlockTableRecord.PaperSpace & If(n = 0, "", (n - 1).ToString()))})
            End If
            Return CType(Layouts.Entries(name), Layout)
        End Function

        ''' <summary>Reads a drawing in the stand-in's text format (see the README); Nothing gives an empty drawing.</summary>
        Friend Shared Function Read(path As String) As Database
            Dim db As New Database
            Dim space = db.Blocks.Record(BlockTableRecord.ModelSpace)
            Dim lines = If(path Is Nothing, {"AC1018"}, IO.File.ReadAllLines(path))
            For Each line In lines.Skip(1)
                Dim words = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length = 0 OrElse words(0).StartsWith("#") Then Continue For
                Dim args As New List(Of String), attrs As New List(Of String)
                Dim layerName = "0", dyn As String = Nothing, hidden = False
                For Each w In words.Skip(1)
                    If w.StartsWith("layer=") Then
                        layerName = w.Substring(6)
                    ElseIf w.StartsWith("dyn=") Then
                        dyn = w.Substring(4)
                    ElseIf w.StartsWith("@") Then
                        attrs.Add(w.Substring(1))
                    ElseIf w = "invisible" Then
                        hidden = True
                    Else
                        args.Add(w)
                    End If
                Next
                Dim ent As Entity = Nothing
                Select Case words(0).ToUpperInvariant()
                    Case "LAYER"
                        Dim l = db.Layer(args(0))
                        l.IsFrozen = args.Contains("frozen")
                        l.IsOff = args.Contains("off")
                    Case "STYLE"
                        Dim s = db.TextStyles.Items.FirstOrDefault(Function(t) t.Name = args(0))
                        If s Is Nothing Then
                            s = New AcadTextStyle With {.Name = args(0)}
                            db.TextStyles.Items.Add(s)
                        End If
                        s.BigFontFile = If(args.Count > 1, args(1), "")
                    Case "LAYOUT"
                        db.PaperLayout(args(0)).TabOrder = CInt(args(1))
                    Case "SPACE"
                        space = If(args(0) = "Model", db.Blocks.Record(BlockTableRecord.ModelSpace), db.PaperLayout(args(0)).Block)
                    Case "LINE"
                        ent = New Line
                    Case "PLINE"
                        ent = New Polyline
                    Case "LEADER"
                        ent = New Leader
                    Case "INSERT"
                        Dim br As New BlockReference With {.Name = args(0), .IsDynamicBlock = dyn IsNot Nothing}
                        br.DynamicBlockTableRecord = db.Blocks.Record(If(dyn, args(0))).Id
                        For Each a In attrs
                            Dim ar As New AttributeReference With {.Db = db, .Tag = a.Split("="c)(0), .TextString = a.Substring(a.IndexOf("="c) + 1)}
                            br.AttributeCollection.Ids.Add(ar.Id)
                        Next
                        args.RemoveAt(0)
                        ent = br
                    Case "TEXT"
                        ent = New DBText With {.TextString = String.Join(" ", args.Skip(2))}
                        args.RemoveRange(2, args.Count - 2)
                    Case "TABLE"
                        ent = New Table With {.RowCount = CInt(args(2)), .Width = Num(args(3))}
                        args.RemoveRange(2, 2)
                    Case Else
                        Throw New Runtime.Exception("eBadDwgHeader: " & line)
                End Select
                If ent Is Nothing Then Continue For
                For i = 0 To args.Count - 2 Step 2
                    ent.Points.Add(New Point3d(Num(args(i)), Num(args(i + 1)), 0))
                Next
                db.Layer(layerName)
                ent.Db = db
                ent.Layer = layerName
                ent.Visible = Not hidden
                space.Ids.Add(ent.Id)
            Next
            If db.Layouts.Entries.Count = 1 Then db.PaperLayout("Layout1")
            Return db
        End Function

        Private Shared Function Num(s As String) As Double
            Return Double.Parse(s, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class Entity
        Inherits DBObject
        ''' <summary>The points that give the entity's extents (ends, vertices, corners).</summary>
        Friend ReadOnly Points As New List(Of Point3d)
        ''' <summary>
        ''' Any name can be set here, even one with no layer, and LayerId then gives the null id;
        ''' AutoCAD throws when the layer does not exist.
        ''' </summary>
        Public Property Layer As String = "0"
        Public Property Visible As Boolean = True
        Public ReadOnly Property LayerId As ObjectId
            Get
                If Not Db.Layers.Has(Layer) Then Return Nothing
                Return Db.Layers.Records(Layer).Id
            End Get
        End Property
        Public Overridable ReadOnly Property GeometricExtents As Extents3d
            Get
                If Points.Count = 0 Then Throw New Runtime.Exception("eInvalidExtents")
                Return Extents3d.Around(Points)
            End Get
        End Property
        ''' <summary>The older name of GeometricExtents.</summary>
        Public ReadOnly Property GeomExtents As Extents3d
            Get
                Return GeometricExtents
            End Get
        End Property
    End Class

    Public Class Curve
        Inherits Entity
    End Class

    Public Class Line
        Inherits Curve
        Public ReadOnly Property StartPoint As Point3d
            Get
                Return Points(0)
            End Get
        End Property
        Public ReadOnly Property EndPoint As Point3d
            Get
                Return Points(1)
            End Get
        End Property
    End Class

    Public Class Polyline
        Inherits Curve
    End Class

    Public Class Leader
        Inherits Curve
    End Class

    Public Class Viewport
        Inherits Entity
    End Class

    Public Class DBText
        Inherits Entity
        Public Property TextString As String = ""
        ''' <summary>Text 2.5 high, each character 2.5 wide, from its insertion point.</summary>
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim p = Points(0)
                Return New Extents3d(p, New Point3d(p.X + 2.5 * Math.Max(TextString.Length, 1), p.Y + 2.5, 0))
            End Get
        End Property
    End Class

    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String
    End Class

    Public Class ObjectIdCollection
        Inherits ObjectModel.Collection(Of ObjectId)
    End Class

    Public Class AttributeCollection
        Implements IEnumerable(Of ObjectId)
        Friend ReadOnly Ids As New List(Of ObjectId)
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Ids.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids.GetEnumerator()
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity
        ''' <summary>For a dynamic block this is the anonymous name of the reference, e.g. *U12.</summary>
        Public Property Name As String
        Public Property IsDynamicBlock As Boolean
        ''' <summary>The record of the block's own definition: for a dynamic block the real name.</summary>
        Public Property DynamicBlockTableRecord As ObjectId
        Public ReadOnly Property AttributeCollection As New AttributeCollection
    End Class

    ''' <summary>A table whose top-left corner is its point; each row is 8 units high.</summary>
    Public Class Table
        Inherits Entity
        Friend RowCount As Integer
        Private ReadOnly heights As New Dictionary(Of String, Double)
        Public Property Width As Double
        Public ReadOnly Property Rows As List(Of Integer)
            Get
                Return Enumerable.Range(0, RowCount).ToList()
            End Get
        End Property
        Public Sub SetTextHeight(row As Integer, column As Integer, height As Double)
            heights(row & "," & column) = height
        End Sub
        Public Overrides ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim p = Points(0)
                Return New Extents3d(New Point3d(p.X, p.Y - 8 * RowCount, 0), New Point3d(p.X + Width, p.Y, 0))
            End Get
        End Property
    End Class

    ''' <summary>A block: model space, a paper layout's space or a block definition; it lists its entities.</summary>
    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"
        Friend ReadOnly Ids As New List(Of ObjectId)
        Public Property Name As String
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Ids.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ids.GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        Private ReadOnly records As New Dictionary(Of String, BlockTableRecord)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                If Not records.ContainsKey(name) Then Throw New Runtime.Exception("eKeyNotFound")
                Return records(name).Id
            End Get
        End Property
        Friend Function Record(name As String) As BlockTableRecord
            If Not records.ContainsKey(name) Then records(name) = New BlockTableRecord With {.Name = name, .Db = Db}
            Return records(name)
        End Function
    End Class

    Public Class LayerTableRecord
        Inherits DBObject
        Public Property Name As String
        Public Property IsFrozen As Boolean
        Public Property IsOff As Boolean
        Public Property Color As Colors.Color
    End Class

    Public Class LayerTable
        Inherits DBObject
        Friend ReadOnly Records As New Dictionary(Of String, DBObject)(StringComparer.OrdinalIgnoreCase)
        Public Function Has(name As String) As Boolean
            Return Records.ContainsKey(name)
        End Function
        Public Function Add(record As LayerTableRecord) As ObjectId
            If Has(record.Name) Then Throw New Runtime.Exception("eDuplicateRecordName")
            record.Db = Db
            Records.Add(record.Name, record)
            Return record.Id
        End Function
    End Class

    Public Class TableStyle
        Inherits DBObject
    End Class

    Public Structure DBDictionaryEntry
        Public ReadOnly Key As String
        Public ReadOnly Value As ObjectId
        Friend Sub New(k As String, v As ObjectId)
            Key = k
            Value = v
        End Sub
    End Structure

    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable(Of DBDictionaryEntry)
        Friend ReadOnly Entries As New Dictionary(Of String, DBObject)
        ''' <summary>
        ''' A missing name throws the .NET KeyNotFoundException here, and names match
        ''' case-sensitively; AutoCAD matches dictionary keys without regard to case and throws its
        ''' own eKeyNotFound exception.
        ''' </summary>
        Public Function GetAt(name As String) As ObjectId
            Return Entries(name).Id
        End Function
        Public Function GetEnumerator() As IEnumerator(Of DBDictionaryEntry) Implements IEnumerable(Of DBDictionaryEntry).GetEnumerator
            Return Entries.Select(Function(e) New DBDictionaryEntry(e.Key, e.Value.Id)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>Model or a paper layout, with the block that holds its entities.</summary>
    Public Class Layout
        Inherits DBObject
        Public Property LayoutName As String
        Public Property TabOrder As Integer
        Friend Block As BlockTableRecord
    End Class
End Namespace
