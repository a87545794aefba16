Imports System.Reflection

' Forms and the host's drawings are process-wide, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Test helper: answers the modal windows a test meets. Each message box is recorded (its text) and
' closed with Answer; any other modal form is handed to OnForm, or closed when OnForm is not set.
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public ReadOnly Forms As New List(Of Form)
    Public Answer As DialogResult
    Public OnForm As Action(Of Form)
    Private ReadOnly Seen As New HashSet(Of Form)
    Private WithEvents Timer As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal answer As DialogResult = DialogResult.OK)
        Me.Answer = answer
        Timer.Start()
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse Not Seen.Add(f) Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Texts.Add(CStr(text.GetValue(f)))
                f.DialogResult = Answer
            Else
                Forms.Add(f)
                If OnForm Is Nothing Then f.Close() Else OnForm(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Timer.Dispose()
    End Sub
End Class
