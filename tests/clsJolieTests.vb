''' <summary>
''' clsJolie against the HTTPJolie stand-in, started in-process as its Main starts it.
''' </summary>
Public Class clsJolieTests
    Implements IDisposable

    Private ReadOnly profile As String = IO.Path.Combine(AppContext.BaseDirectory, "profile.xml")
    Private ReadOnly listener As Net.HttpListener

    Public Sub New()
        ' The drive argument is split at its last "=", so "D:\" maps to the ID and every other
        ' drive answers as empty.
        listener = HTTPJolie.Start({profile, "D:\=0123456789ABCDEF"})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub

    <Fact>
    Public Sub Ping_GivesTheVersion_OrZeroWhenNothingListens()
        Assert.Equal(New Version(1, 70), clsJolie.Ping())
        ' With listening stopped, the send throws HttpRequestException, which Ping catches and
        ' turns into 0.0.
        listener.Stop()
        Assert.Equal(New Version(0, 0), clsJolie.Ping())
    End Sub

    <Fact>
    Public Sub GetResult_Xml_GivesTheProfile()
        Dim res = clsJolie.GetResult("?cmd=""xml""")
        Assert.Equal("200", res.HTTPResult)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(res.RawData)
        ' profile.xml must sit in the test output folder, with a DVD root whose Title is "Sample
        ' Movie".
        Assert.Equal("Sample Movie", doc.SelectSingleNode("DVD").SelectSingleNode("Title").InnerText)
    End Sub

    <Fact>
    Public Sub GetResult_DiscId_GivesTheIdOr417()
        Dim res = clsJolie.GetResult("?cmd=""getinfo""&item=""discid""&drive=""D:\""")
        Assert.Equal("200", res.HTTPResult)
        ' The body is "discid=" followed by the ID; that prefix is 7 characters, so characters 7
        ' to 22 are the 16-character ID.
        Assert.Equal("0123456789ABCDEF", res.RawData.Substring(7, 16))

        res = clsJolie.GetResult("?cmd=""getinfo""&item=""discid""&drive=""E:\""")
        ' E:\ was not named at start, so the 417 comes back as a result, not an exception.
        Assert.Equal("417", res.HTTPResult)
        Assert.Equal("Drive not ready", res.Description)
    End Sub

End Class
