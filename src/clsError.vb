Public Class clsError

    ''' <summary>
    ''' Shows the exception's message in a message box.
    ''' </summary>
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "DiscIDCheck", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Class
