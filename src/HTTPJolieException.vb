''' <summary>
''' An answer of HTTPJolie that the program can't use; the message is HTTPJolie's description.
''' </summary>
Public Class HTTPJolieException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
