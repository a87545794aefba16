''' <summary>
''' A dialog whose two image labels act as buttons: buy opens a purchase web page through xdg-open
''' and closes, while cancel or Escape only closes; hover handlers swap each label to a highlighted
''' image and restore it on leave.
''' </summary>
Public Class showBuy

    Private Sub labBuy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles labBuy.Click

        ' xdg-open opens the address with the system's default handler, and the form closes at
        ' once without waiting for it.
        System.Diagnostics.Process.Start("xdg-open", "http://www.shop.example/Pay/Pay.aspx?pid=1")
        Me.Close()
    End Sub

    Private Sub labCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles labCancel.Click

        Me.Close()

    End Sub

    Private Sub labBuy_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles labBuy.MouseEnter

        Me.labBuy.Image = My.Resources.Resources.buy2
    End Sub

    Private Sub labBuy_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles labBuy.MouseLeave

        Me.labBuy.Image = My.Resources.Resources.buy
    End Sub

    Private Sub labCancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles labCancel.MouseEnter

        Me.labCancel.Image = My.Resources.Resources.cancel2
    End Sub

    Private Sub labCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles labCancel.MouseLeave

        Me.labCancel.Image = My.Resources.Resources.cancel1

    End Sub

    Private Sub showBuy_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Labels cannot take focus, so key presses reach the form itself.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.Close()
        End If
    End Sub
End Class
