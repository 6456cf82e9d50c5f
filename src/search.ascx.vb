' Runs a search and loads the page control that fits its result. GetXml builds the query, fetches
' it, reads the result type and resolves a zip code. The constructor loads the skin control for
' that type and hands it the same Xml, plus the zip code for the prices and offers controls. An
' empty answer adds no child, and an unknown type shows the skin's 404 control.
Imports Microsoft.VisualBasic

Imports System.Web.UI
Imports System.Xml

Imports System.Web
Imports System.Configuration
Public Class search_Page
    Inherits UserControl

    Public Xml As String = ""
    Public ResultType As String = "0"
    Public ZipCode As String = ""

    Sub GetXml()

        Dim bf As New BaseFunctions
        Dim bpp As BasePathParser
        Dim FileName As String
        Dim ApiUrl As String

        Dim hf As New HelpFunctions

        FileName = bf.GetFileName(Context.Request.Url.AbsolutePath)

        bpp = New BasePathParser


        Dim scf As New scFunctions

        ApiUrl = scf.GetApiUrl

        ' On the search page itself the category ID and keyword come from the "b" and "q" request
        ' parameters; on other pages they come from the "~b-" and "~q-" tags, with underscores in
        ' the keyword turned into spaces.
        If ((FileName.ToLower.IndexOf("search.") > -1)) Then

            ApiUrl = ApiUrl & bf.AddIfNotEmpty("/BEFID-", Context.Request.Params("b"), "")
            ApiUrl = ApiUrl & bf.AddIfNotEmpty("/keyword-", Context.Request.Params("q"), "")

        Else
            ApiUrl = ApiUrl & bf.AddIfNotEmpty("/BEFID-", bpp.GetParameter(FileName, "~b-", "~", ""), "")
            ApiUrl = ApiUrl & bf.AddIfNotEmpty("/keyword-", bpp.GetParameter(FileName, "~q-", "~", "").Replace("_", " "), "")

        End If

        ' The zip code goes through GetZipCode with the Context and the "~z-" tag, and is kept so
        ' the child controls below can be given it.
        ZipCode = hf.GetZipCode(Context, bpp.GetParameter(FileName, "~z-", "~", ""))

        ' Unlike products_Page, no category ID is required here, and page number, sort and
        ' attribute segments are not sent.
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/NM-", bpp.GetParameter(FileName, "~nm-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/ND-", bpp.GetParameter(FileName, "~nd-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/VA-", bpp.GetParameter(FileName, "~va-", "~", ""), ConfigurationManager.AppSettings("VA"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/NA-", bpp.GetParameter(FileName, "~na-", "~", ""), ConfigurationManager.AppSettings("NA"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/ZC-", ZipCode, "")

        Xml = bf.GetHtml(ApiUrl)
        ' ResultType keeps "0" until replaced by the type read from the answer.
        ResultType = hf.GetResultType(Xml)
    End Sub

    Public Sub New()

        GetXml()

        If Not String.IsNullOrEmpty(Xml) Then

            Dim SkinID As String = ConfigurationManager.AppSettings("SkinID")

            If ResultType = "0" Then 'no results
                Dim oNoPricesPage As noresults_Page
                oNoPricesPage = LoadControl(SkinID & "/noresults.ascx")
                oNoPricesPage.Xml = Xml
                Controls.Add(oNoPricesPage)

            ElseIf ResultType = "1" Then 'display prices instead of offers
                Dim oPricesPage As ProductPrices_Page
                oPricesPage = LoadControl(SkinID & "/product-prices.ascx")
                oPricesPage.Xml = Xml
                ' The prices page receives both the Xml and the zip code already resolved here, so
                ' it reuses them instead of fetching.
                oPricesPage.ZipCode = ZipCode
                Controls.Add(oPricesPage)

            ElseIf ResultType = "2" Then 'multiple items
                Dim oOffersPage As offer_Page
                oOffersPage = LoadControl(SkinID & "/offers.ascx")
                oOffersPage.Xml = Xml
                oOffersPage.ZipCode = ZipCode
                Controls.Add(oOffersPage)

            ElseIf ResultType = "3" Then 'display product info (product page)
                Dim oProductPage As product_Page
                oProductPage = LoadControl(SkinID & "/product.ascx")
                oProductPage.Xml = Xml
                Controls.Add(oProductPage)

            ElseIf ResultType = "5" Then
                Dim oType5Categories As type5Categories_Page
                oType5Categories = LoadControl(SkinID & "/type5-categories.ascx")
                oType5Categories.Xml = Xml
                Controls.Add(oType5Categories)

                ' new behavior. If the type is 9 or something else show the 404 page
            Else

                ' Type 9 and any other unhandled value load the 404 control.
                Dim lc404 As Control = LoadControl(SkinID & "/404.ascx")
                Controls.Add(lc404)

            End If


        End If


    End Sub

End Class
