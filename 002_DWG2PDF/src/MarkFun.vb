' Works on tables and block references in the active drawing, and each method resolves the object
' ids it is given. UpdateTableLayer and TableWidth first keep only the ids whose entity is a
' Table, tested through GetEntFromID. They then lock the document and change those tables in one
' committed transaction. SetTBAttribute uses Name so that dynamic blocks are matched by their
' definition name.
Imports System.Drawing.Drawing2D
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput


Imports System.Reflection
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.IO.Ports

Class MarkFun

    Public Shared Sub IniTableStyle()

    End Sub

    Public Shared Sub LoadCustomStyleAndLayer()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim ms As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                Dim lt As LayerTable = DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)

                'read the table style
                Dim myTablestyle As TableStyle = DirectCast(tr.GetObject(db.Tablestyle, OpenMode.ForWrite), TableStyle)

            End Using

        End Using
    End Sub

    ''' <summary>
    ''' Moves every Table among objectIds onto layer L-AM-TABLE and leaves the other ids untouched.
    ''' </summary>
    Public Shared Sub UpdateTableLayer(objectIds As ObjectId())
        '创建新的表格图层

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Dim i As Integer
        Dim EntObjIDs As ObjectIdCollection = New ObjectIdCollection
        Dim cnt As Integer
        ' GetEntFromID opens each id in its own short transaction, so this filter runs before the
        ' document lock. A null id yields Nothing, which fails the TypeOf test and is dropped.
        For i = 0 To objectIds.Count - 1
            If ((TypeOf GetEntFromID(objectIds(i)) Is Table) = True) Then
                cnt = cnt + 1
                EntObjIDs.Add(objectIds(i))
            End If
        Next
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()

                Dim bt As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim ms As BlockTableRecord = DirectCast(tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite), BlockTableRecord)
                Dim lt As LayerTable = DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)

                '创建新的表格图层
                Dim layerName As String = "L-AM-TABLE"
                ' The layer is made only when it is absent, so a later run reuses the existing
                ' L-AM-TABLE layer with whatever settings it has by then.
                If lt.Has(layerName) = False Then
                    Dim tableLayer As LayerTableRecord = New LayerTableRecord()
                    ' The name, color and frozen state are set on the record before it joins the
                    ' layer table, because Add needs a named record.
                    toCreateLayer(db, tableLayer, layerName)
                    lt.Add(tableLayer)
                    tr.AddNewlyCreatedDBObject(tableLayer, True)
                End If

                For Each entId As ObjectId In EntObjIDs
                    Dim ent As Entity = tr.GetObject(entId, OpenMode.ForWrite)
                    ent.Layer = layerName
                Next


                tr.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Fills in a layer record that is not yet in the database: not frozen, named, and color index
    ''' 7 by color. The caller adds the record to the layer table.
    ''' </summary>
    Public Shared Sub toCreateLayer(ByVal db As Database, ByVal klay As LayerTableRecord, ByVal name As String)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim lt As LayerTable = DirectCast(tr.GetObject(db.LayerTableId, OpenMode.ForWrite), LayerTable)
            klay.IsFrozen = False
            klay.Name = name
            klay.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByColor, 7)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Sets the text height of one cell per row in each selected Table, then makes all the tables
    ''' as wide as the first one.
    ''' </summary>
    Public Shared Sub TableWidth(objectIds As ObjectId())
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database

        Dim i As Integer
        Dim EntObjIDs As ObjectIdCollection = New ObjectIdCollection
        Dim cnt As Integer
        For i = 0 To objectIds.Count - 1
            If ((TypeOf GetEntFromID(objectIds(i)) Is Table) = True) Then
                cnt = cnt + 1
                EntObjIDs.Add(objectIds(i))
            End If
        Next
        ' Stopping here when no table was selected keeps EntObjIDs(0) below from running on an
        ' empty collection.
        If EntObjIDs.Count = 0 Then
            Return
        End If
        Using doc.LockDocument()
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each entId As ObjectId In EntObjIDs
                    Dim ent As Entity = tr.GetObject(entId, OpenMode.ForWrite)
                    Dim tb As Table = ent
                    Dim rowIndex As Integer = 0
                    While rowIndex < tb.Rows.Count
                        ' The arguments are row index, column index 2 and height 2.3, so in a
                        ' 5-row table the cells (0,2) through (4,2) get a height of 2.3.
                        tb.SetTextHeight(rowIndex, 2, 2.3)
                        rowIndex += 1
                    End While
                Next

                ' The first table in selection order is the reference: if it is 120 wide, every
                ' other selected table is set to 120. A single table keeps its width.
                Dim realTb As Table = tr.GetObject(EntObjIDs(0), OpenMode.ForWrite)
                Dim width As Double = realTb.Width
                Dim j As Integer
                For j = 1 To EntObjIDs.Count - 1
                    Dim currTb As Table = tr.GetObject(EntObjIDs(j), OpenMode.ForWrite)
                    currTb.Width = width
                Next
                tr.Commit()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Looks at each BlockReference among objectIds whose block name contains REMARKS and reads the
    ''' text of its attribute tagged 备注.
    ''' </summary>
    Public Shared Sub SetTBAttribute(objectIds As ObjectId())
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor
        Dim db As Database = doc.Database
        Dim index As Integer

        ' The block references and their attributes are opened in one transaction that stays open
        ' while they are read.
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            For index = 0 To objectIds.Count - 1
                If ((TypeOf tr.GetObject(objectIds(index), OpenMode.ForRead) Is BlockReference) = True) Then
                    Dim realBlk As BlockReference = tr.GetObject(objectIds(index), OpenMode.ForRead)

                    ' Name gives the definition name for dynamic blocks, so an anonymous dynamic
                    ' reference still matches on REMARKS.
                    Dim eName As String = Name(realBlk)

                    If eName.Contains("REMARKS") Then


                        Dim attId As ObjectId
                        Dim attCol As AttributeCollection = realBlk.AttributeCollection
                        For Each attId In attCol

                            ' Opened through the database's transaction manager, the attribute
                            ' joins the transaction started above, which is still open here.
                            Dim dbObj As DBObject = realBlk.Database.TransactionManager.GetObject(attId, OpenMode.ForWrite)
                            Dim dbAttRef As AttributeReference = TryCast(dbObj, AttributeReference)

                            If (dbAttRef IsNot Nothing) Then
                                ' Check to see if this is the tag we are looking for
                                If ("备注" = dbAttRef.Tag) Then
                                    Dim realString As List(Of String) = New List(Of String)
                                    Dim currentString As String = dbAttRef.TextString
                                    realString.Add(currentString)
                                End If
                            End If

                        Next
                    End If
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null id. Otherwise the entity is opened in a transaction that is
    ''' disposed right away without Commit, and callers only test its type.
    ''' </summary>
    Public Shared Function GetEntFromID(ByVal entID As ObjectId) As Entity
        Dim result As Entity = Nothing
        If (entID <> Nothing) Then
            Dim trans As Transaction = AppHelper.GetCurrentDatabase.TransactionManager.StartTransaction

            result = CType(trans.GetObject(entID, OpenMode.ForWrite), Entity)
            trans.Dispose()
        End If
        Return result
    End Function

    ''' <summary>
    ''' A dynamic block reference may point to an anonymous block, so its name is read from the
    ''' dynamic block definition in a short transaction.
    ''' </summary>
    Public Shared Function Name(ByVal br As BlockReference) As String

        Dim blkName As String

        If br.IsDynamicBlock = True Then 'if dynamic block get name

            Dim btrAttached As BlockTableRecord

            Dim myT As Transaction = br.Database.TransactionManager.StartTransaction()

            btrAttached = DirectCast(myT.GetObject(br.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord)

            blkName = btrAttached.Name
            myT.Dispose()
            Return blkName
        Else
            blkName = br.Name 'if not dynamic block, block is name
            Return blkName
        End If

    End Function

    ''' <summary>
    ''' Invokes the public static op_Implicit declared on type, with the object as its only
    ''' argument. ExactBinding needs the argument type to match that parameter exactly, otherwise
    ''' InvokeMember throws.
    ''' </summary>
    Public Shared Function CTypeDyn(ByVal [object] As Object, ByVal type As Type) As Object


        'CtypeDynamically is the equivalent of a CType in VB.net
        'Casts an object into the type that we feed into the function.

        Return type.InvokeMember("op_Implicit", _
            BindingFlags.ExactBinding Or _
            BindingFlags.Public Or _
            BindingFlags.Static Or _
            BindingFlags.InvokeMethod, Nothing, Nothing, _
            New Object() {[object]})

    End Function

End Class
