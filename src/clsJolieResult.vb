''' <summary>
''' One answer of HTTPJolie.
''' </summary>
Public Class clsJolieResult
    ''' <summary>The status code as text, e.g. "200" or "417".</summary>
    Public Property HTTPResult As String
    ''' <summary>The reason phrase.</summary>
    Public Property Description As String
    ''' <summary>The body.</summary>
    Public Property RawData As String
End Class
