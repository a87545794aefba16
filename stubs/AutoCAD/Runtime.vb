' Plain stand-in for the CAD host's API: plug-in attributes and interface, geometry, the editor's
' command line and colours. Only what the plug-in calls.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Global.Autodesk.AutoCAD.Runtime
    ''' <summary>The host calls Initialize when it loads a plug-in and Terminate when it ends.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        Session = &H200000
    End Enum

    ''' <summary>Registers a method as the command GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags
        Public Sub New(name As String)
            Me.New(name, CommandFlags.Modal)
        End Sub
        Public Sub New(name As String, commandFlags As CommandFlags)
            GlobalName = name
            Flags = commandFlags
        End Sub
    End Class

    ''' <summary>Names a class that holds commands; when an assembly has any, only those classes are searched.</summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Property Type As System.Type
        Public Sub New(commandClass As System.Type)
            Type = commandClass
        End Sub
    End Class

    ''' <summary>Names the class whose Initialize the host calls.</summary>
    <AttributeUsage(AttributeTargets.Assembly)>
    Public Class ExtensionApplicationAttribute
        Inherits Attribute
        Public ReadOnly Property Type As System.Type
        Public Sub New(applicationClass As System.Type)
            Type = applicationClass
        End Sub
    End Class

    ''' <summary>The error the host's API raises; the message is the error status, e.g. "eInvalidInput".</summary>
    Public Class Exception
        Inherits System.Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public ReadOnly X As Double, Y As Double, Z As Double
        Public Sub New(px As Double, py As Double, pz As Double)
            X = px : Y = py : Z = pz
        End Sub
        ''' <summary>0 gives X, 1 gives Y, 2 gives Z.</summary>
        Public ReadOnly Property Coordinate(index As Integer) As Double
            Get
                Return If(index = 0, X, If(index = 1, Y, Z))
            End Get
        End Property
    End Structure

    Public Class Tolerance
        Public Shared ReadOnly Property [Global] As New Tolerance
        ''' <summary>Two points closer than this are the same point.</summary>
        Public ReadOnly Property EqualPoint As Double = 0.0000000001
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.EditorInput
    ''' <summary>The drawing's command line; here the console.</summary>
    Public Class Editor
        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As DatabaseServices.ObjectId
        Friend Sub New(id As DatabaseServices.ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Implements IEnumerable(Of SelectedObject)
        Private ReadOnly items As New List(Of SelectedObject)
        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Dim s As New SelectionSet
            For Each id In ids
                s.items.Add(New SelectedObject(id))
            Next
            Return s
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of SelectedObject) Implements IEnumerable(Of SelectedObject).GetEnumerator
            Return items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.Colors
    Public Enum ColorMethod
        ByLayer = 192
        ByBlock = 193
        ByColor = 194
        ByAci = 195
    End Enum

    Public Class Color
        Private ReadOnly method As ColorMethod
        Private ReadOnly index As Short
        Private Sub New(colorMethod As ColorMethod, colorIndex As Short)
            method = colorMethod
            index = colorIndex
        End Sub
        Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
            Return New Color(colorMethod, colorIndex)
        End Function
    End Class
End Namespace
