''' <summary>
''' A small purchase prompt form in which the buy label opens a payment page and closes the form,
''' while the cancel label or the Escape key only closes it; both labels swap images on hover.
''' </summary>
Public Class showBuy

    Private Sub labBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labBuy.Click
        ' Passes the page address to xdg-open as a separate process, so the form closes without
        ' waiting for the page to open.
        System.Diagnostics.Process.Start("xdg-open", "http://shop.example/Pay/Pay.aspx?pid=1")
        Me.Close()
    End Sub

    Private Sub labCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labCancel.Click
        Me.Close()
    End Sub


    Private Sub labBuy_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labBuy.MouseEnter
        Me.labBuy.Image = My.Resources.buy2
    End Sub

    ''' <summary>
    ''' Leaving restores the normal image, so each label shows its alternate image only while the
    ''' pointer is over it.
    ''' </summary>
    Private Sub labBuy_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labBuy.MouseLeave
        Me.labBuy.Image = My.Resources.buy
    End Sub

    Private Sub labCancel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles labCancel.MouseEnter
        labCancel.Image = My.Resources.cancel2
    End Sub

    Private Sub labCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles labCancel.MouseLeave
        labCancel.Image = My.Resources.cancel1
    End Sub

    Private Sub showBuy_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' KeyPress reports characters, so Escape is matched by comparing against ChrW of its key
        ' code.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.Close()
        End If
    End Sub
End Class
