''' <summary>Requests to the site started by site.sh at http://127.0.0.1:8080/.</summary>
Public Module Site
    Public Function GetPage(ByVal name As String) As String
        Dim wc As New Net.WebClient
        wc.Proxy = Nothing
        Return wc.DownloadString("http://127.0.0.1:8080/" & name)
    End Function
End Module
