Imports System.Windows

Public Class clsError
    ''' <summary>
    ''' Shows the exception's message in the program's own dialog, with the error image.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        ShowMessage(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
End Class
