''' <summary>
''' Checks the pages of one product: p~ prices, i~ details, f~ full description, compare.aspx and
''' x~pi- comparisons, store sorting, and where buy links redirect. The last test renders myRow and
''' myRowEnd inside a plain Table to check the tbody they write around a group of rows.
''' </summary>
Public Class ProductPageTests
    <Fact>
    Public Sub PricePageListsStoresCheapestFirstWithBuyLinks()
        Dim html = GetPage("p~p-1101.aspx")
        Assert.Contains("<h1>Sony Bravia 32 in LCD TV model 100</h1>", html)
        ' By default the stores are numbered in price order: cheapest first at $300.00, dearest
        ' third at $342.00.
        Assert.Contains("<tr><td>1.</td><td>ShopMart</td><td><b>$300.00</b></td>", html)
        Assert.Contains("<tr><td>3.</td><td>TV World</td><td><b>$342.00</b></td>", html)
        Assert.Equal(3, BuyLinks(html).Count)
        Assert.Contains("<a href=""i~p-1101.aspx"">Product details</a>", html)
    End Sub

    <Fact>
    Public Sub DetailsPageShowsTheSpecifications()
        Dim html = GetPage("i~p-1202.aspx")
        Assert.Contains("<h1>Canon PowerShot A570 Digital Camera</h1>", html)
        Assert.Contains("<tr><td>Brand</td><td>Canon</td></tr>", html)
        Assert.Contains("<tr><td>Resolution</td><td>8 MP</td></tr>", html)
        Assert.Contains("<a href=""p~p-1202.aspx"">Compare prices</a>", html)
    End Sub

    <Fact>
    Public Sub DescriptionPageShowsTheFullText()
        Dim html = GetPage("f~p-3101.aspx")
        Assert.Contains("The Grill Bible by Steven Ray: more than 200 recipes", html)
        Assert.Contains("Product Description</span>", html)
    End Sub

    <Fact>
    Public Sub ComparingTwoProductsShowsOneTable()
        Dim html = GetPage("compare.aspx?pid-1101=on&pid-1102=on")
        Assert.Contains("<h1>Compare 2 products</h1>", html)
        Assert.Contains("<tr><th align=""left"">Brand</th><td>Sony</td><td>Samsung</td></tr>", html)
        Assert.Contains("<tr><th align=""left"">Resolution</th><td>720p</td><td>1080p</td></tr>", html)
        ' Ids taken from the x~pi- name give the same table as the compare.aspx checkboxes.
        Assert.Contains("<tr><th align=""left"">Brand</th><td>Sony</td><td>Sony</td></tr>", GetPage("x~pi-1101-1201.aspx"))
    End Sub

    <Fact>
    Public Sub BuyLinkRedirectsToTheMerchant()
        Dim link = BuyLinks(GetPage("p~p-1101.aspx"))(0)
        Assert.Equal("http://www.shopmart.example/item.php?id=1101&ref=compare", GetRedirect(link))
    End Sub

    <Fact>
    Public Sub BuyLinkWithTheSiteLinkinIdGoesToThePartnerShop()
        Dim links = BuyLinks(GetPage("o~c-Garden_Tools~b-220.aspx"))
        ' links(1) and links(3) are the second and fourth buy links. The second is expected to go
        ' to the partner shop with the merchant address percent-encoded in VURI, and the fourth
        ' straight to its merchant.
        Assert.Equal("http://www.partnershop.example/buy.aspx?sku=bam1&linkin_id=8001142&VURI=http%3A%2F%2Fwww.gardendepot.example%2Fp", GetRedirect(links(1)))
        Assert.Equal("http://www.megastore.example/product?cat=garden&pid=hose50", GetRedirect(links(3)))
    End Sub

    <Fact>
    Public Sub PricePageWithoutProductIdGivesThePlainNotFoundPage()
        ' p~s-1 names a sort but no ~p- product id.
        Assert.Contains("<title>Page not found</title>", GetPage("p~s-1.aspx"))
    End Sub

    <Fact>
    Public Sub StoreSortLinkTogglesTheOrder()
        Dim html = GetPage("p~p-1101~s-2~o-1.aspx")
        ' s-2 sorts by store name. The active header links to the reverse, o-2, which moves the
        ' first row from MegaStore to TV World.
        Assert.Contains("<b>Store</b>&nbsp;<a href=""p~p-1101~s-2~o-2.aspx"">", html)
        Assert.Contains("<tr><td>1.</td><td>MegaStore</td>", html)
        Assert.Contains("<tr><td>1.</td><td>TV World</td>", GetPage("p~p-1101~s-2~o-2.aspx"))
    End Sub

    <Fact>
    Public Sub ComparingOneProductShowsItsDetails()
        ' With only one product checked, the page shows that product's details instead of a
        ' one-column table.
        Dim html = GetPage("compare.aspx?pid-1101=on")
        Assert.Contains("<h1>Sony Bravia 32 in LCD TV model 100</h1>", html)
        Assert.Contains("<tr><td>Brand</td><td>Sony</td></tr>", html)
    End Sub

    <Fact>
    Public Sub RowGroupWritersOpenAndCloseTbody()
        Dim sw As New IO.StringWriter
        Dim w As New Web.UI.HtmlTextWriter(sw)
        Dim t As New Web.UI.WebControls.Table
        t.Rows.Add(New myRow("g1"))
        t.Rows.Add(New myRowEnd)
        t.RenderControl(w)
        ' The writer's line breaks and tabs are removed so only the tags are compared: myRow opens
        ' a tbody with its id, and myRowEnd closes it.
        Assert.Contains("<tbody id=g1></tbody>", sw.ToString().Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbTab, ""))
    End Sub
End Class
