' Stand-in for HTTPJolie, the HTTP server inside the user's disc catalogue program, which reads the
' discs in the optical drives: neither can be had here. It answers the queries of clsJolie on
' http://localhost:1280/, serving a profile XML file (read anew for each request) as the selected
' profile and the Disc IDs named on its command line as the discs in the drives.
' Usage: HTTPJolie profile.xml "D:\=0123456789ABCDEF" ...; a drive not named holds no disc.
Public Module HTTPJolie
    Public Const Version = "1.70"

    Sub Main(args As String())
        Start(args)
        Console.WriteLine("HTTPJolie stand-in listening on http://localhost:1280/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts listening and answers each request on a background task until the listener stops.
    ''' </summary>
    Public Function Start(args As String()) As Net.HttpListener
        Dim profile = args(0)
        Dim discIds As New Dictionary(Of String, String)
        For Each pair In args.Skip(1)
            Dim i = pair.LastIndexOf("="c)
            discIds(pair.Substring(0, i)) = pair.Substring(i + 1)
        Next

        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://localhost:1280/")
        listener.Start()
        Task.Run(Sub()
                     Do
                         Dim context As Net.HttpListenerContext
                         Try
                             context = listener.GetContext()
                         Catch ex As Exception When Not listener.IsListening
                             Exit Do
                         End Try
                         Answer(context, profile, discIds)
                     Loop
                 End Sub)
        Return listener
    End Function

    Private Sub Answer(context As Net.HttpListenerContext, profile As String, discIds As Dictionary(Of String, String))
        Dim query = context.Request.QueryString
        Dim response = context.Response
        Dim body = ""
        Select Case query("cmd")
            Case """version"""
                body = Version
            Case """xml"""
                body = IO.File.ReadAllText(profile)
            Case """getinfo"""
                Dim drive = If(query("drive"), "").Trim(""""c)
                If query("item") <> """discid""" Then
                    response.StatusCode = 400
                ElseIf discIds.ContainsKey(drive) Then
                    body = "discid=" & discIds(drive)
                Else
                    response.StatusCode = 417
                    response.StatusDescription = "Drive not ready"
                End If
            Case Else
                response.StatusCode = 400
        End Select
        Dim data = Text.Encoding.UTF8.GetBytes(body)
        response.OutputStream.Write(data, 0, data.Length)
        response.Close()
    End Sub

End Module
