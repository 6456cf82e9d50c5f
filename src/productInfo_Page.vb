' Loads the information for a single product and finds its Amazon item ID; reviews_Page builds on
' both. SetXmlDataSource1 fetches with the "~p-" product ID from the file name unless Xml is
' already set, then binds the result to the base control's data source, while SetAmazonItemID
' fills AmazonItemID.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Xml
Imports System.Web
Imports System.Configuration

Public Class productInfo_Page
    Inherits selvadorBaseControl

    Public hf As New HelpFunctions
    Public bf As New BaseFunctions
    Public bpp As New BasePathParser

    Public Xml As String = ""
    Public FileName As String = bf.GetFileName(Context.Request.Url.AbsolutePath)

    Public AmazonItemID As String = ""

    ''' <summary>
    ''' The caller supplies the category ID here. The URL lookup is tried first and the database
    ''' only when it yields nothing, and the result carries the "~ai-" tag.
    ''' </summary>
    Public Function SetAmazonItemID(ByVal BEFID As String) As String

        Dim sAmazonAccessId As String
        sAmazonAccessId = ConfigurationManager.AppSettings("AWSAccessKeyId")

        If Not (String.IsNullOrEmpty(sAmazonAccessId)) Then

            Dim oAmazon As New Amazon

            AmazonItemID = oAmazon.GetAmazonItemIDFromUrl(FileName, 1)

            If String.IsNullOrEmpty(AmazonItemID) Then

                AmazonItemID = oAmazon.GetAmazonItemIDFromDB(BEFID, _
                                                             bpp.GetParameter(FileName, "~p-", "~", ""), 1)

            End If

            AmazonItemID = bf.AddIfNotEmpty("~ai-", AmazonItemID, "")

        End If

        SetAmazonItemID = ""

    End Function

    Public Function SetXmlDataSource1() As String
        '
        '  If neccessary, call XmlDataSource setter and punch in the data for the top caller
        ''
        If String.IsNullOrEmpty(Xml) Then

            Dim ProductId As String = bpp.GetParameter(FileName, "~p-", "~", "")

            ' A missing product ID ends the page with a transfer to the 404 page before APIurl is
            ' touched.
            If String.IsNullOrEmpty(ProductId) Then

                Context.Server.Transfer("html/404.html")

            End If

            ' Product "123" gives APIurl followed by "/SF-2/PID-123".
            APIurl = APIurl & "/SF-2/PID-" & ProductId

            Xml = bf.GetHtml(APIurl)
        End If

        SetXmlDataSource(Xml)
        SetXmlDataSource1 = ""

    End Function

End Class
