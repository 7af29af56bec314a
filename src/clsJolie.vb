''' <summary>
''' Talks to HTTPJolie, the HTTP server of the disc catalogue program.
''' </summary>
Public Class clsJolie
    Private Const BaseAddress = "http://localhost:1280/"
    Private Shared ReadOnly client As New Net.Http.HttpClient

    ''' <summary>
    ''' GETs the query from HTTPJolie. Every answer comes back as a result; only a failed
    ''' connection throws.
    ''' </summary>
    Public Shared Function GetResult(query As String) As clsJolieResult
        Using response = client.Send(New Net.Http.HttpRequestMessage(Net.Http.HttpMethod.Get, BaseAddress & query))
            Using reader As New IO.StreamReader(response.Content.ReadAsStream())
                Return New clsJolieResult With {
                    .HTTPResult = CInt(response.StatusCode).ToString(),
                    .Description = response.ReasonPhrase,
                    .RawData = reader.ReadToEnd()}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the version of HTTPJolie, or 0.0 when HTTPJolie does not answer.
    ''' </summary>
    Public Shared Function Ping() As Version
        Try
            Dim res = GetResult("?cmd=""version""")
            If res.HTTPResult = "200" Then
                Return New Version(res.RawData)
            End If
        Catch ex As Net.Http.HttpRequestException
        End Try
        Return New Version(0, 0)
    End Function

End Class
