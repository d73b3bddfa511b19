Imports System.Windows

Public Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Errors go to the program's error dialog instead of escaping Loaded.
        Try
            Me.txtName.Text = My.Application.Info.ProductName
            Me.txtVersion.Text = $"Version {My.Application.Info.Version}"
            Me.txtCopyright.Text = My.Application.Info.Copyright
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
