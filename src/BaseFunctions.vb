Imports System
Imports System.Net

''' <summary>
''' String, file and HTTP helpers shared by the page and control classes.
''' </summary>
Public Class BaseFunctions

    ''' <summary>
    ''' The last segment of a URL path: "/a/m~c-TV~b-1.aspx" gives "m~c-TV~b-1.aspx".
    ''' </summary>
    Public Function GetFileName(ByVal Path As String) As String
        Return Path.Substring(Path.LastIndexOf("/") + 1)
    End Function

    ''' <summary>
    ''' The body of an HTTP GET. An empty address or a failed request gives "".
    ''' </summary>
    Public Function GetHtml(ByVal Url As String) As String
        If String.IsNullOrEmpty(Url) Then Return ""
        Try
            Dim wc As New WebClient
            wc.Encoding = Text.Encoding.UTF8
            Return wc.DownloadString(Url)
        Catch ex As WebException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Prefix and value; prefix and default where value is empty; "" where both are empty.
    ''' </summary>
    Public Function AddIfNotEmpty(ByVal Prefix As String, ByVal Value As String, ByVal DefaultValue As String) As String
        If Not String.IsNullOrEmpty(Value) Then Return Prefix & Value
        If Not String.IsNullOrEmpty(DefaultValue) Then Return Prefix & DefaultValue
        Return ""
    End Function

    ''' <summary>
    ''' The file's text, or "" where the file is absent.
    ''' </summary>
    Public Function ReadFile(ByVal Path As String) As String
        If Not IO.File.Exists(Path) Then Return ""
        Return IO.File.ReadAllText(Path)
    End Function

    ''' <summary>
    ''' Makes a category name safe inside a page name: spaces become "_", and everything but
    ''' letters, digits, "~", "-", "_" and "." is percent-encoded ("&amp;" gives "%26").
    ''' </summary>
    Public Function Csu(ByVal S As String) As String
        Return Uri.EscapeDataString(S.Replace(" ", "_"))
    End Function

    ''' <summary>
    ''' The text between the first FromText and the next ToText after it; "" where FromText is
    ''' absent, up to the end where ToText is absent.
    ''' </summary>
    Public Function vSubString(ByVal S As String, ByVal FromText As String, ByVal ToText As String) As String
        Dim i As Integer = S.IndexOf(FromText)
        If i = -1 Then Return ""
        i += FromText.Length
        Dim j As Integer = S.IndexOf(ToText, i)
        If j = -1 Then Return S.Substring(i)
        Return S.Substring(i, j - i)
    End Function

End Class
