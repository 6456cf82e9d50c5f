' Picks and loads the page control that fits a category search. At construction GetXml reads the
' tagged segments of the requested file name, queries the API and asks HelpFunctions for the
' result type. The constructor then loads the skin's control for that type from the "SkinID"
' folder, hands it the same Xml and adds it as a child, so the child need not fetch again. An
' empty answer adds no child, and an unknown type shows the skin's 404 control.
Imports Microsoft.VisualBasic

Imports System.Web.UI
Imports System.Xml
Imports System.Web


Imports System.Configuration

Public Class products_Page
    Inherits UserControl

    Public Xml As String = ""
    Public ResultType As String = "0"

    Sub GetXml()

        Dim bf As New BaseFunctions
        Dim bpp As BasePathParser
        Dim FileName As String
        Dim ApiUrl As String

        FileName = bf.GetFileName(Context.Request.Url.AbsolutePath)
        bpp = New BasePathParser

        ' A category ID tagged "~b-" is required; without one Server.Transfer shows the 404 page
        ' and the query is never built.
        If String.IsNullOrEmpty(bpp.GetParameter(FileName, "~b-", "~", "")) Then
            Context.Server.Transfer("html/404.html")
        End If


        ApiUrl = New scFunctions().GetApiUrl()
        ApiUrl = ApiUrl & "/SF-6"
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/BEFID-", bpp.GetParameter(FileName, "~b-", "~", ""), "")
        ' Keywords travel in the file name with underscores for spaces, so "digital_camera" is
        ' sent as "digital camera".
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/keyword-", bpp.GetParameter(FileName, "~q-", "~", "").Replace("_", " "), "")
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/dnatrs-", bpp.GetParameter(FileName, "~a-", "~", ""), "")
        ' For the result counts and the VA and NA segments the third argument passes a value from
        ' configuration, where the other segments pass an empty string.
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/NM-", bpp.GetParameter(FileName, "~nm-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/ND-", bpp.GetParameter(FileName, "~nd-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/VA-", bpp.GetParameter(FileName, "~va-", "~", ""), ConfigurationManager.AppSettings("VA"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/NA-", bpp.GetParameter(FileName, "~na-", "~", ""), ConfigurationManager.AppSettings("NA"))
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/showallvalues-", bpp.GetParameter(FileName, "~sa-", "~", ""), "")
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/pgnum-", bpp.GetParameter(FileName, "~i-", "~", ""), "")
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/sb-", bpp.GetParameter(FileName, "~s-", "~", ""), "") ' Sort By
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/so-", bpp.GetParameter(FileName, "~o-", "~", ""), "") ' Sort Order
        ApiUrl = ApiUrl & bf.AddIfNotEmpty("/ZC-", bpp.GetParameter(FileName, "~z-", "~", ""), "")

        Xml = bf.GetHtml(ApiUrl)
        ' ResultType starts as "0" and is replaced by the type read from the answer.
        ResultType = New HelpFunctions().GetResultType(Xml)
    End Sub

    Public Sub New()

        GetXml()

        ' Xml stays empty when the fetch gives nothing, and then no control is added.
        If Not String.IsNullOrEmpty(Xml) Then

            Dim SkinID As String = ConfigurationManager.AppSettings("SkinID")

            If ResultType = "0" Then 'no results
                Dim oNoPricesPage As noresults_Page
                oNoPricesPage = LoadControl(SkinID & "/noresults.ascx")
                oNoPricesPage.Xml = Xml
                Controls.Add(oNoPricesPage)

            ElseIf ResultType = "1" Then 'display prices instead of offers
                ' ProductPrices_Page uses the Xml set here instead of building its own query;
                ' unlike in search_Page, no zip code is passed on.
                Dim oPricesPage As ProductPrices_Page
                oPricesPage = LoadControl(SkinID & "/product-prices.ascx")
                oPricesPage.Xml = Xml
                Controls.Add(oPricesPage)

            ElseIf ResultType = "2" Then 'multiple items
                Dim oOffersPage As offer_Page
                oOffersPage = LoadControl(SkinID & "/offers.ascx")
                oOffersPage.Xml = Xml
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

                ' Type 9 and any other value not handled above load the 404 control.
                Dim lc404 As Control = LoadControl(SkinID & "/404.ascx")
                Controls.Add(lc404)

            End If

        End If


    End Sub

End Class
