Namespace fp
Public NotInheritable Class ENIGMA


    Private Sub ENIGMA_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Initialize all of the text displayed on the About Box.
        If My.Application.Info.Title <> "" Then
            Me.ApplicationTitle.Text = My.Application.Info.Title
        Else
            ' GetFileNameWithoutExtension drops the last dotted part of the name as well.
            Me.ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        ' The label text must hold the {0} and {1} placeholders. For example, "Version {0}.{1}"
        ' with version 2.5 becomes "Version 2.5".
        Me.Version.Text = System.String.Format(Me.Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
        Me.Copyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub Copyright_Click(sender As Object, e As EventArgs) Handles Copyright.Click

    End Sub

    Private Sub ApplicationTitle_Click(sender As Object, e As EventArgs) Handles ApplicationTitle.Click

    End Sub
End Class
End Namespace
