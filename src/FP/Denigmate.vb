' A form with two working buttons: one launches a separate executable from the application's
' startup folder, and the other swaps this form for WELCOME. Its other handlers are empty.
Namespace fp
Public Class Denigmate

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The path is built from the startup folder, so the launch does not depend on the current
        ' directory, and Shell returns without waiting for the program to exit.
        Shell(System.IO.Path.Combine(Application.StartupPath, "de-enigmate.exe"))
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        WELCOME.Show()
        ' Hiding keeps this instance alive instead of closing it.
        Me.Hide()
    End Sub

    Private Sub AxAcroPDF1_OnError(sender As Object, e As EventArgs)

    End Sub

    Private Sub Label5_Click(sender As Object, e As EventArgs) Handles Label5.Click

    End Sub
End Class
End Namespace
