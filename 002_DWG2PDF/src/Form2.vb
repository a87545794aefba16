''' <summary>
''' Shows the message passed to the constructor in a small dialog that can be closed by either its
''' button or its image link, and dragged with the mouse. MouseDown records the cursor's offset from
''' the window corner, and MouseMove uses it while the left button is held. Another button opens the
''' auto-save folder.
''' </summary>
Public Class Form2
    Public InfoStr As String
    Sub New(ByVal message As String)
        ' 此调用是设计器所必需的。
        InitializeComponent()
        ' 在 InitializeComponent() 调用之后添加任何初始化。
        InfoStr = message
        ' Wired here rather than with Handles; it must record the offset before MouseMove uses it.
        AddHandler Me.MouseDown, AddressOf Form2_MouseDown
    End Sub
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblNum.Text = InfoStr
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    Private Offset As Point
    Private Sub LinkLabel7_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseHover
        ' The hover image stays until MouseLeave restores the normal one.
        Me.LinkLabel7.Image = My.Resources.login_closed_hov
    End Sub
    Private Sub LinkLabel7_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel7.MouseLeave
        Me.LinkLabel7.Image = My.Resources.login_closed
    End Sub
    Private Sub LinkLabel7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel7.Click
        Me.Close()
    End Sub
    Private Sub Form2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim MP = Control.MousePosition
        ' With offset (40,10) and the cursor at (500,300), the window moves to (460,290), keeping
        ' the grab point under the cursor.
        Me.Location = New Point(MP.X - Me.Offset.X, MP.Y - Me.Offset.Y)
    End Sub

    ' Where the drag began: the cursor's distance from the window's corner, kept by MouseMove.
    Private Sub Form2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Offset = New Point(Control.MousePosition.X - Me.Left, Control.MousePosition.Y - Me.Top)
    End Sub

    Private Sub btnOpenPdfDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenPdfDir.Click
        ' The quotes keep a folder path with spaces as one argument to xdg-open.
        System.Diagnostics.Process.Start("xdg-open", """" & DWG2PDF.PrintOptionsData.AutoSaveDir.ToString & """")
    End Sub
End Class
