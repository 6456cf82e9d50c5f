Option Explicit On

Imports System
Imports System.Xml
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls

Public Class selvadorAttributeList
    Inherits UserControl

    Public i As Integer = 0
    Public n As Integer = 0
    Public k As Integer = 0
    Public ListVisible As Boolean = True

    ''' <summary>
    ''' Set by SetPageType, and CreateUrl returns an empty string while it is empty.
    ''' </summary>
    Public PagePrefix As String = ""
    Public BEFID As String = ""
    Public Category As String = ""
    Public dnAttrs As String = ""
    Public Keyword As String = ""
    Private Tips As String = ""

    Dim doc As New System.Xml.XmlDocument
    Dim root As System.Xml.XmlNode

    ''' <summary>
    ''' "2" selects "o" and "3" selects "m"; any other value leaves the prefix as it was.
    ''' </summary>
    Public Function SetPageType(ByVal ResultType As String) As String
        If ResultType = "2" Then
            PagePrefix = "o"
        End If

        If ResultType = "3" Then
            PagePrefix = "m"
        End If
        Return ""
    End Function

    Public Function SetCategory(ByVal _BEFID As String, ByVal CategoryName As String) As String
        Category = CategoryName
        BEFID = _BEFID

        Dim bf As New BaseFunctions
        ' MapPath resolves this relative path against the current request's directory.
        Dim tipsFile As String = Me.Context.Server.MapPath("App_Data/Tips/" & BEFID & ".xml")
        If IsInsideFolder(Me.Context.Server.MapPath("App_Data/Tips/"), tipsFile) Then
            Tips = bf.ReadFile(tipsFile)
        Else
            Tips = ""
        End If
        ' With no tips loaded, root keeps its earlier value, which is Nothing on first use, and
        ' AddTip then returns an empty string.
        If Not String.IsNullOrEmpty(Tips) Then
            doc.LoadXml(Tips)
            root = doc.DocumentElement
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The last term wins. Each attribute is prefixed with "-", so attributes "5" then "9" give
    ''' "-5-9".
    ''' </summary>
    Public Function Add(ByVal bType As String, ByVal searchPhrase As String, ByVal urlValue As String) As String
        If bType = "term" Then
            Keyword = searchPhrase
        End If
        If bType = "attribute" Then
            dnAttrs = dnAttrs & "-" & urlValue
        End If
        Return ""
    End Function

    Public Function CreateUrl(ByVal Url As String, ByVal Attr As String) As String
        Dim iUrl As String = ""
        If Not String.IsNullOrEmpty(PagePrefix) Then
            iUrl = PagePrefix

            If Not String.IsNullOrEmpty(Category) Then
                iUrl &= "~c-" & Category
            End If

            If Not String.IsNullOrEmpty(Keyword) Then
                If Not String.IsNullOrEmpty(Category) Then
                    ' The keyword is added only when a category exists and differs from it.
                    If Category <> Keyword Then
                        iUrl &= "~q-" & Keyword
                    End If
                End If
            End If

            If Not String.IsNullOrEmpty(Attr) Then
                Url = Attr
            Else
                ' Without Attr, the value is the text after the third "-" up to the next "~", so
                ' "x-y-z-red~b-4" gives "red". With fewer than three dashes, Url is used whole.
                Dim i As Integer = Url.IndexOf("-")
                If i > -1 Then i = Url.IndexOf("-", i + 1)
                If i > -1 Then i = Url.IndexOf("-", i + 1)
                If i > -1 Then
                    Url = Url.Substring(i + 1)
                    i = Url.IndexOf("~")
                    If i > -1 Then
                        Url = Url.Substring(0, i)
                    End If
                End If
            End If

            If Not String.IsNullOrEmpty(dnAttrs) Then
                ' dnAttrs already begins with "-". For example, prefix "o", category "Shoes",
                ' dnAttrs "-5", value "red", BEFID "12" and Ext ".aspx" give
                ' "o~c-Shoes~a-5-red~b-12.aspx".
                iUrl &= "~a" & dnAttrs & "-" & Url
            Else
                iUrl &= "~a-" & Url
            End If

            If Not String.IsNullOrEmpty(BEFID) Then
                iUrl &= "~b-" & BEFID
            End If

            iUrl &= Constans.Ext
            iUrl = iUrl.Replace(" ", "_")
        End If

        Return iUrl
    End Function

    ''' <summary>
    ''' Only sets ListVisible from whether XPath is empty.
    ''' </summary>
    Public Function FindBy(ByVal XPath As String) As String
        If XPath <> "" Then
            ListVisible = True
        Else
            ListVisible = False
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Uses the v text of the first s element whose n child equals Title. Double quotes become
    ''' single quotes, then every single quote is backslash-escaped for the script string, so a"b'c
    ''' becomes a\'b\'c.
    ''' </summary>
    Public Function AddTip(ByVal Title As String) As String
        Dim btp As String = ""
        If Not root Is Nothing Then
            Dim a As System.Xml.XmlNode = root.SelectSingleNode("descendant::s[n=" & XPathLiteral(Title) & "]")
            If Not (a Is Nothing) Then
                btp = "&nbsp;<span style=""cursor:pointer;"" onMouseover=""ddrivetip('" & a.Item("v").InnerText.Replace("""", "'").Replace("'", "\'") & "', 200)"" onMouseout=""hideddrivetip()""><img src=images/" & Constans.Skin & "/help_onyellow.gif border=0 align=absmiddle></span>"
            End If
        End If
        Return btp
    End Function

    ''' <summary>
    ''' Same containment check as in Amazon: a path resolving outside the folder, or any path error,
    ''' gives False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal folder As String, ByVal file As String) As Boolean
        Try
            Dim baseFull As String = System.IO.Path.GetFullPath(folder)
            If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                baseFull &= System.IO.Path.DirectorySeparatorChar
            End If
            Return System.IO.Path.GetFullPath(file).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Produces an XPath string literal the same way as in Amazon, using concat when both quote
    ''' kinds appear.
    ''' </summary>
    Private Function XPathLiteral(ByVal value As String) As String
        If value Is Nothing Then value = ""
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function
End Class
