Namespace fp
Public Class WELCOME

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Denigmate.Show()
        ' Hiding keeps this default instance for Denigmate's Button2 to show again.
        Me.Hide()
    End Sub
End Class
End Namespace
