''' <summary>
''' Checks keyword search through search.aspx?q=&amp;b= and the s~ and c~ page names. A keyword
''' found in one category shows that category's list, one found in several shows the category
''' matches, one found in a single product shows its prices, and one found nowhere shows no results.
''' The last test fills the TY2 cache with the taxonomy so that ConvertCategoryToBEFID can turn
''' category names into ids.
''' </summary>
Public Class SearchTests
    <Fact>
    Public Sub KeywordOfOneCategoryShowsItsProducts()
        Dim html = GetPage("search.aspx?q=bravia&b=")
        ' bravia matches only televisions, so category 110's list is shown with the keyword as the
        ' last breadcrumb.
        Assert.Contains("<a href=""m~c-Televisions~b-110.aspx"">Televisions</a>&nbsp;>&nbsp;bravia", html)
        Assert.Contains("Results <b>1</b> - <b>6</b> of <b>6</b>", html)
        Assert.Contains("href=""p~p-1101.aspx"">Sony Bravia 32 in LCD TV model 100</a>", html)
        Assert.Contains("<a href=""m~c-Televisions~q-bravia~b-110~s-1~o-1.aspx""", html)
        Assert.Contains("<a href=""m~q-bravia~b-110~vt-list.aspx"">", html)
    End Sub

    <Fact>
    Public Sub KeywordOfSeveralCategoriesShowsTheCategoryMatches()
        ' The query form and the c~ page name must give the same category-match page.
        For Each page In {"search.aspx?q=grill", "c~q-grill.aspx"}
            Dim html = GetPage(page)
            Assert.Contains("<a href=/default.aspx>Home</a>&nbsp;>&nbsp;grill", html)
            Assert.Contains("<h3><a href=""m~q-grill~b-210~c-Grills.aspx"">Grills</a></h3>", html)
            Assert.Contains("<h3><a href=""m~q-grill~b-310~c-Cookbooks.aspx"">Cookbooks</a></h3>", html)
            Assert.Contains("The Grill Bible from ShopMart: <b>$16.05</b>", html)
            Assert.Equal(7, BuyLinks(html).Count)
        Next
    End Sub

    <Fact>
    Public Sub KeywordOfOneProductShowsItsPrices()
        Dim html = GetPage("s~q-genesis.aspx")
        Assert.Contains("<h1>Weber Genesis E310 Gas Grill</h1>", html)
        ' genesis matches a single product, so the search goes straight to its price page.
        Assert.Contains("<tr><td>1.</td><td>TV World</td><td><b>$200.00</b></td>", html)
        Assert.Contains("<a href=""p~p-2101~s-2~o-1.aspx""", html)
    End Sub

    <Fact>
    Public Sub KeywordFoundNowhereOrNoKeywordShowsNoResults()
        Assert.Contains("Nothing matched <b>zzz</b>", GetPage("search.aspx?q=zzz"))
        ' With no keyword at all, the page shows the no-results heading instead of "Nothing
        ' matched".
        Assert.Contains("<h2>No results</h2>", GetPage("search.aspx"))
    End Sub

    <Fact>
    Public Sub SearchWithinACategoryKeepsToIt()
        ' ~b-120 keeps the search for sony to category 120, where only one product matches, so its
        ' price page is shown.
        Dim html = GetPage("s~q-sony~b-120.aspx")
        Assert.Contains("<h1>Sony Cybershot W80 Digital Camera</h1>", html)
        ' Within 110 the same keyword finds 6 televisions and no camera.
        html = GetPage("search.aspx?q=sony&b=110")
        Assert.Contains("Results <b>1</b> - <b>6</b> of <b>6</b>", html)
        Assert.DoesNotContain("Cybershot", html)
    End Sub

    <Fact>
    Public Sub CategoryNamesTurnIntoTheirIds()
        ' TY2 is removed first so that the conversion has to fetch the taxonomy itself.
        Web.HttpRuntime.Cache.Remove("TY2")
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:1") ' the taxonomy fetch fails, and nothing is kept
        ' Run inside a request for a c~ page, the conversion must fail with XmlException when the
        ' fetch fails.
        InRequest("http://127.0.0.1/c~q-tv.aspx", Sub() Assert.Throws(Of Xml.XmlException)(Function() New type5Categories_Page().ConvertCategoryToBEFID("Electronics")))
        Assert.Null(Web.HttpRuntime.Cache("TY2"))
        Dim wc As New Net.WebClient
        ' The taxonomy is fetched once through the catalog service on port 8081 and cached under
        ' TY2, so the conversions below read it from the cache.
        wc.Proxy = New Net.WebProxy("http://127.0.0.1:8081")
        Web.HttpRuntime.Cache("TY2") = wc.DownloadString(New scFunctions().GetApiUrl() & "/TY-2")
        InRequest("http://127.0.0.1/c~q-tv.aspx",
            Sub()
                Dim page As New type5Categories_Page
                Assert.Equal("100", page.ConvertCategoryToBEFID("Electronics"))
                Assert.Equal("110", page.ConvertCategoryToBEFID("Televisions"))
                Assert.Equal("320", page.ConvertCategoryToBEFID("Children's Books"))
                ' A name missing from the taxonomy gives "".
                Assert.Equal("", page.ConvertCategoryToBEFID("Radios"))
            End Sub)
    End Sub
End Class
