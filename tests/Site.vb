''' <summary>Requests to the site started by site.sh at http://127.0.0.1:8080/.</summary>
Public Module Site
    Public Function GetPage(ByVal name As String) As String
        Dim wc As New Net.WebClient
        wc.Proxy = Nothing
        Return wc.DownloadString("http://127.0.0.1:8080/" & name)
    End Function

    ''' <summary>The Location that the page redirects to.</summary>
    Public Function GetRedirect(ByVal name As String) As String
        Dim rq = CType(Net.WebRequest.Create("http://127.0.0.1:8080/" & name), Net.HttpWebRequest)
        rq.Proxy = Nothing
        rq.AllowAutoRedirect = False
        Using rs = rq.GetResponse()
            Return rs.Headers("Location")
        End Using
    End Function

    ''' <summary>The buy links of a page, in page order.</summary>
    Public Function BuyLinks(ByVal html As String) As List(Of String)
        Return (From m In Text.RegularExpressions.Regex.Matches(html, "href=""(buy\.aspx\?l=[^""]+)""").Cast(Of Text.RegularExpressions.Match)() Select m.Groups(1).Value).ToList()
    End Function

    ''' <summary>Runs a test of a control inside a request for the given page, outside the site.</summary>
    Public Sub InRequest(ByVal url As String, ByVal test As Action)
        Dim ext = Constans.Ext ' the settings are read before a request exists, as in the site
        Web.HttpContext.Current = New Web.HttpContext(New Web.HttpRequest("", url, ""), New Web.HttpResponse(New IO.StringWriter))
        Try
            test()
        Finally
            Web.HttpContext.Current = Nothing
        End Try
    End Sub
End Module
