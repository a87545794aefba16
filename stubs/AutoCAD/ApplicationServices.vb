' Plain stand-in for the CAD host's API: the application (system variables, dialogs), the open
' drawings and the command line that takes the strings a plug-in sends.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Global.Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Private Shared ReadOnly vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"SDI", 0S}, {"CMDDIA", 1S}, {"TILEMODE", 1S}, {"PROXYNOTICE", 1S}, {"BACKGROUNDPLOT", 2S}, {"PSTYLEMODE", 1S}}
        Private Shared ReadOnly app As New Interop.AcadApplication
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
        ''' <summary>Strings sent with Document.SendStringToExecute; the host runs them when the current command ends.</summary>
        Public Shared ReadOnly Property CommandQueue As New Queue(Of String)

        Public Shared ReadOnly Property AcadApplication As Interop.AcadApplication
            Get
                Return app
            End Get
        End Property
        Public Shared Function GetSystemVariable(name As String) As Object
            If Not vars.ContainsKey(name) Then Throw New Runtime.Exception("eInvalidInput")
            Return vars(name)
        End Function
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            If Not vars.ContainsKey(name) Then Throw New Runtime.Exception("eInvalidInput")
            vars(name) = value
        End Sub
        Public Shared Function ShowModalDialog(form As Form) As DialogResult
            Return form.ShowDialog()
        End Function
        Public Shared Sub ShowAlertDialog(message As String)
            MessageBox.Show(message, "acad")
        End Sub
    End Class

    ''' <summary>The open drawings; the last one opened is active. It starts with the empty Drawing1.dwg.</summary>
    Public Class DocumentCollection
        Private ReadOnly docs As New List(Of Document) From {New Document("", "Drawing1.dwg", Database.Read(Nothing))}
        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Return docs.LastOrDefault()
            End Get
        End Property
        ''' <summary>Reads a drawing in the stand-in's text format and makes it the active drawing.
        ''' A "\" in the path is taken as the folder separator.</summary>
        Public Function Open(fileName As String, forReadOnly As Boolean) As Document
            Dim full = IO.Path.GetFullPath(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar))
            If Not IO.File.Exists(full) Then Throw New Runtime.Exception("eFileNotFound")
            Dim doc As New Document(full, IO.Path.GetFileName(full), Database.Read(full))
            docs.Add(doc)
            Return doc
        End Function
        Friend Sub Remove(doc As Document)
            docs.Remove(doc)
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As New Editor
        Public ReadOnly Property AcadDocument As Interop.AcadDocument
        Friend Sub New(fullName As String, name As String, db As Database)
            Database = db
            AcadDocument = New Interop.AcadDocument(fullName, name, db)
        End Sub
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return Database.TransactionManager
            End Get
        End Property
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock
        End Function
        ''' <summary>Closes the drawing without saving; the drawing opened before it is active again.</summary>
        Public Sub CloseAndDiscard()
            Application.DocumentManager.Remove(Me)
        End Sub
        ''' <summary>Puts the string on the command line; it runs when the current command ends.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Application.CommandQueue.Enqueue(command)
        End Sub
    End Class

    ''' <summary>Only one command runs at a time here, so the lock guards nothing.</summary>
    Public Class DocumentLock
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
