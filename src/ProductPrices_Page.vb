' Renders a price listing for one product. SetXmlDataSource1 uses Xml already handed in by a
' parent control, or otherwise fetches it with a query built from the tagged segments of the
' requested file name, then binds it to the base control's data source. SetBEFID stores a category
' ID that SetAmazonItemID then uses for its database lookup, so SetBEFID has to run first. ResetID
' and AddID drive the shared counter i. The Set*, ResetID and AddID functions all return an empty
' string, so they act only through the fields they change.
Imports Microsoft.VisualBasic

Imports System.Web.UI
Imports System.Xml
Imports System.Web

Imports System.Configuration

Public Class ProductPrices_Page
    Inherits selvadorBaseControl

    Public SortString As String
    Public ZipCode As String = ""

    Public BEFID As String = ""
    Public c As Integer = 0
    Public i As Integer = 0

    Public hf As New HelpFunctions

    Public bf As New BaseFunctions
    Public bpp As New BasePathParser
    Public FileName As String = bf.GetFileName(Context.Request.Url.AbsolutePath)

    ''' <summary>
    ''' Holds the item ID with its "~ai-" tag, or stays empty when no Amazon key is configured or no
    ''' ID is found.
    ''' </summary>
    Public AmazonItemID As String = ""
    Public Xml As String = ""

    Public Function CreateBuyLink(ByVal Url As String) As String
        CreateBuyLink = hf.CreateBuyLink(Url, ConfigurationManager.AppSettings("LinkinID"), "YOUR_CAMPAIGN_KEY")
    End Function

    Public Function SetBEFID(ByVal XPathBEFID As String) As String
        BEFID = XPathBEFID
        SetBEFID = ""
    End Function

    Public Function SetAmazonItemID() As String

        Dim sAmazonAccessId As String
        sAmazonAccessId = ConfigurationManager.AppSettings("AWSAccessKeyId")

        ' With no configured access key the lookup is skipped and AmazonItemID keeps its previous
        ' value.
        If Not (String.IsNullOrEmpty(sAmazonAccessId)) Then

            Dim oAmazon As New Amazon

            AmazonItemID = oAmazon.GetAmazonItemIDFromUrl(FileName, 1)

            ' The ID taken from the file name wins. The database is asked, with BEFID and the
            ' "~p-" product ID, only when the file name gives none.
            If String.IsNullOrEmpty(AmazonItemID) Then

                AmazonItemID = oAmazon.GetAmazonItemIDFromDB(BEFID, _
                                                             bpp.GetParameter(FileName, "~p-", "~", ""), 1)

            End If

            AmazonItemID = bf.AddIfNotEmpty("~ai-", AmazonItemID, "")

        End If

        SetAmazonItemID = ""

    End Function

    Public Function ResetID(ByVal XPath As String) As String

        i = 0
        ResetID = ""

    End Function

    Public Function AddID(ByVal XPath As String) As String

        i = i + 1
        AddID = ""

    End Function

    Public Function SetXmlDataSource1() As String
        '
        '  If neccessary, call XmlDataSource setter and punch in the data for the top caller
        ''
        If String.IsNullOrEmpty(Xml) Then

            ' Without a "~p-" product ID there is nothing to price, so Server.Transfer ends this
            ' page here and the 404 page is shown.
            If String.IsNullOrEmpty(bpp.GetParameter(FileName, "~p-", "~", "")) Then
                Context.Server.Transfer("html/404.html")
            End If

            ' APIurl is extended in place; for a file name carrying "~p-123~s-price" it gets
            ' "/SF-1/PID-123/sb-price", then the sort order and zip code segments, then
            ' "/nd-100/sby-1".
            APIurl = APIurl & "/SF-1"
            APIurl = APIurl & bf.AddIfNotEmpty("/PID-", bpp.GetParameter(FileName, "~p-", "~", ""), "")
            APIurl = APIurl & bf.AddIfNotEmpty("/sb-", bpp.GetParameter(FileName, "~s-", "~", ""), "")     ' SortBy
            APIurl = APIurl & bf.AddIfNotEmpty("/so-", bpp.GetParameter(FileName, "~o-", "~", ""), "")     ' SortOrder
            ' The resolved zip code is kept in ZipCode as well as sent with the query.
            ZipCode = hf.GetZipCode(Context, bpp.GetParameter(FileName, "~z-", "~", ""))
            APIurl = APIurl & bf.AddIfNotEmpty("/ZC-", ZipCode, "")

            APIurl = APIurl & "/nd-100/sby-1" ' NewDepth, sorted by value by default


            Xml = bf.GetHtml(APIurl)
        End If

        ' Both supplied and fetched XML pass through SecureOfferUrls before binding.
        Xml = hf.SecureOfferUrls(Xml)
        SetXmlDataSource(Xml)
        SetXmlDataSource1 = ""
    End Function


End Class
