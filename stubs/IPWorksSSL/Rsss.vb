' Replacement for the RSS client component (nsoftware.IPWorksSSL.Rsss), written from its one
' caller: GetFeed downloads a feed (http, https, a file URI or a local path) within Timeout,
' through the proxy when one is set, and reads the RSS 2.0 channel's items into Items.
Public Class Rsss
    Public Property RuntimeLicense As String
    ''' <summary>Seconds.</summary>
    Public Property Timeout As Integer = 60
    ''' <summary>
    ''' GetFeed reads Proxy.Server, Port, User and Password but not Proxy.AutoDetect or anything in
    ''' Firewall. The component itself applies those settings when it connects.
    ''' </summary>
    Public ReadOnly Property Proxy As New ProxySettings
    Public ReadOnly Property Firewall As New FirewallSettings
    Public ReadOnly Property Items As New List(Of RSSItem)

    Public Sub GetFeed(url As String)
        Dim xml As String
        Dim address As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, address) AndAlso (address.Scheme = Uri.UriSchemeHttp OrElse address.Scheme = Uri.UriSchemeHttps) Then
            Dim request As Net.HttpWebRequest = CType(Net.WebRequest.Create(address), Net.HttpWebRequest)
            request.Timeout = Timeout * 1000
            request.ReadWriteTimeout = Timeout * 1000
            If Not String.IsNullOrEmpty(Proxy.Server) Then
                request.Proxy = New Net.WebProxy(Proxy.Server, Proxy.Port) With {.Credentials = New Net.NetworkCredential(Proxy.User, Proxy.Password)}
            End If
            Using response As Net.WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
                xml = reader.ReadToEnd()
            End Using
        ElseIf address IsNot Nothing AndAlso address.IsFile Then
            xml = IO.File.ReadAllText(address.LocalPath)
        Else
            xml = IO.File.ReadAllText(url)
        End If

        Dim channel As XElement = XDocument.Parse(xml).Root.Element("channel")
        If channel Is Nothing Then Throw New FormatException("The document is not an RSS feed.")
        Items.Clear()
        For Each item As XElement In channel.Elements("item")
            Items.Add(New RSSItem With {
                .Author = item.Element("author")?.Value,
                .Category = item.Element("category")?.Value,
                .CategoryDomain = item.Element("category")?.Attribute("domain")?.Value,
                .Comments = item.Element("comments")?.Value,
                .Description = item.Element("description")?.Value,
                .Link = item.Element("link")?.Value,
                .PubDate = item.Element("pubDate")?.Value,
                .Source = item.Element("source")?.Value,
                .SourceURL = item.Element("source")?.Attribute("url")?.Value,
                .Title = item.Element("title")?.Value})
        Next
    End Sub
End Class

Public Class ProxySettings
    Public Property AutoDetect As Boolean
    Public Property Server As String
    Public Property Port As Integer
    Public Property User As String
    Public Property Password As String
End Class

Public Class FirewallSettings
    Public Property AutoDetect As Boolean
End Class

Public Class RSSItem
    Public Property Author As String
    Public Property Category As String
    Public Property CategoryDomain As String
    Public Property Comments As String
    Public Property Description As String
    Public Property Link As String
    Public Property PubDate As String
    Public Property Source As String
    Public Property SourceURL As String
    Public Property Title As String
End Class
