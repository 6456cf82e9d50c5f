Imports System.Configuration
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Xml.Serialization
Public Class offer_Page
    Inherits selvadorBaseControl

    Public hf As New HelpFunctions
    Private bf As New BaseFunctions
    Private bpp As New BasePathParser
    ''' <summary>
    ''' Taken from the request path when the control is created; SetViewType may replace it on
    ''' search pages.
    ''' </summary>
    Public FileName As String = bf.GetFileName(Me.Context.Request.Url.AbsolutePath)
    Public ZipCode As String = ""
    Public ViewType As String
    Public n As Integer = 1
    Public i As Integer = 0
    Public Xml As String = ""

    Public Function SetXmlDataSource1() As String
        ' When Xml has already been set, for example by compare_Page, the API request is skipped,
        ' but the offer URLs are still secured and the XML is bound.
        If String.IsNullOrEmpty(Xml) Then
            ' Without a ~b- category in the path, the request is transferred to the 404 page,
            ' which ends processing of this request.
            If String.IsNullOrEmpty(bpp.GetParameter(FileName, "~b-", "~", "")) Then
                Me.Context.Server.Transfer("html/404.html")
            End If
            ' Each path parameter maps to one API segment; for NM, ND, VA and NA, the matching app
            ' setting is passed as the third argument.
            APIurl = APIurl & "/SF-3"
            APIurl = APIurl & bf.AddIfNotEmpty("/BEFID-", bpp.GetParameter(FileName, "~b-", "~", ""), "")
            ' Underscores in the ~q- keyword are turned into spaces.
            APIurl = APIurl & bf.AddIfNotEmpty("/keyword-", bpp.GetParameter(FileName, "~q-", "~", "").Replace("_", " "), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/dnatrs-", bpp.GetParameter(FileName, "~a-", "~", ""), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/NM-", bpp.GetParameter(FileName, "~nm-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
            APIurl = APIurl & bf.AddIfNotEmpty("/ND-", bpp.GetParameter(FileName, "~nd-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
            APIurl = APIurl & bf.AddIfNotEmpty("/VA-", bpp.GetParameter(FileName, "~va-", "~", ""), ConfigurationManager.AppSettings("VA"))
            APIurl = APIurl & bf.AddIfNotEmpty("/NA-", bpp.GetParameter(FileName, "~na-", "~", ""), ConfigurationManager.AppSettings("NA"))
            APIurl = APIurl & bf.AddIfNotEmpty("/showallvalues-", bpp.GetParameter(FileName, "~sa-", "~", ""), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/pgnum-", bpp.GetParameter(FileName, "~i-", "~", ""), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/sb-", bpp.GetParameter(FileName, "~s-", "~", ""), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/so-", bpp.GetParameter(FileName, "~o-", "~", ""), "")
            ' The zip code is resolved by HelpFunctions.GetZipCode from the context and the ~z-
            ' parameter, then sent as /ZC-.
            ZipCode = hf.GetZipCode(Me.Context, bpp.GetParameter(FileName, "~z-", "~", ""))
            APIurl = APIurl & bf.AddIfNotEmpty("/ZC-", ZipCode, "")

            Xml = bf.GetHtml(APIurl)
        End If
        Xml = hf.SecureOfferUrls(Xml)
        SetXmlDataSource(Xml)
        Return ""
    End Function

    ''' <summary>
    ''' On search pages, FileName is rebuilt from the category URL and ID before ~vt- is read, so
    ''' the view links are built from that URL. The resolved view type is stored in ViewType and the
    ''' chooser HTML is returned.
    ''' </summary>
    Public Function SetViewType(ByVal CategoryFormID As String, ByVal CategoryFormUrl As String) As String
        If FileName.IndexOf("search.aspx") > -1 Then
            FileName = hf.CreateLinkFromUrl1AndBEFID(CategoryFormUrl, CategoryFormID)
        End If
        ViewType = hf.SetGetViewType(Me.Context, bpp.GetParameter(FileName, "~vt-", "~", ""))

        Dim vtc As New ViewTypeChooser
        vtc.FileName = FileName
        vtc.ViewType = ViewType
        Dim ViewTypesHtml As String = vtc.CreateViewTypeChooser
        Return ViewTypesHtml
    End Function

End Class
