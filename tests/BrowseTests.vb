Public Class BrowseTests
    <Fact>
    Public Sub DirectoryListsSubcategoriesUnderTheBreadcrumb()
        Dim html = GetPage("d~c-Home_and_Garden~b-200.aspx")
        Assert.Contains("<a href=default.aspx>Home</a>&nbsp;>&nbsp;Home & Garden", html)
        Assert.Contains("<a href=""m~c-Grills~b-210.aspx"">Grills</a>", html)
        Assert.Contains("<a href=""o~c-Garden_Tools~b-220.aspx"">Garden Tools</a>", html)
    End Sub

    <Fact>
    Public Sub ProductListShowsProductsFiltersAndCompareForm()
        Dim html = GetPage("m~c-Televisions~b-110.aspx")
        Assert.Contains("<a class=""product"" href=""p~p-1101.aspx"">Sony Bravia 32 in LCD TV model 100</a>", html)
        Assert.Contains("$300.00&nbsp;-&nbsp;$342.00", html)
        Assert.Contains("3&nbsp;stores", html)
        Assert.Contains("4_5stars.gif", html)
        ' This is checked on HelpFunctions directly rather than in the page. The title's double
        ' quote must come out as &quot; inside the alt attribute, or it would end the attribute
        ' early.
        Assert.Contains("alt=""32&quot; TV ", New HelpFunctions().ShowProductRatingImage("4.5", "4.5", "32"" TV"))
        Assert.Contains("<input type=""checkbox"" name=""pid-1101"" />", html)
        Assert.Contains("<a href=""d~c-Electronics~b-100.aspx"">Electronics</a>&nbsp;>&nbsp;Televisions", html)
        ' ~a-1001 selects one attribute value by its id, and the (6) is how many of the listed
        ' products have that value.
        Assert.Contains("<a href=""m~c-Televisions~a-1001~b-110.aspx"">Sony</a> (6)", html)
        Assert.Contains("ddrivetip('The screen is measured diagonally", html)
        ' 22 matching televisions at 20 a page, so the first page shows results 1 to 20.
        Assert.Contains("Results <b>1</b> - <b>20</b> of <b>22</b>", html)
    End Sub

    <Fact>
    Public Sub OfferListShowsBuyLinks()
        Dim html = GetPage("o~c-Garden_Tools~b-220.aspx")
        Assert.Equal(5, Text.RegularExpressions.Regex.Matches(html, "href=""buy\.aspx\?l=[^""]+"">Buy").Count)
        Assert.Contains("<b>Steel Leaf Rake 24 in</b>", html)
        Assert.Contains("$19.99", html)
    End Sub

    <Fact>
    Public Sub UnmatchedKeywordShowsNoResults()
        Assert.Contains("Nothing matched <b>zzzz</b>", GetPage("m~c-Televisions~q-zzzz~b-110.aspx"))
    End Sub

    <Fact>
    Public Sub SecondPageShowsTheRestAndPageLinks()
        Dim first = GetPage("m~c-Televisions~b-110.aspx")
        ' Page two holds the remaining 22 - 20 = 2 products, hence "See next 2"; pid-1121 is one
        ' of those two, so it must be absent from page one.
        Assert.Contains("<a href=m~c-Televisions~b-110~i-2.aspx class=seeNext>See next 2", first)
        Assert.DoesNotContain("pid-1121", first)
        Dim second = GetPage("m~c-Televisions~b-110~i-2.aspx")
        Assert.Contains("pid-1121", second)
        Assert.DoesNotContain("pid-1101", second)
        Assert.Contains("<a href=""m~c-Televisions~b-110~i-1.aspx"">1</a>", second)
        Assert.Contains("<span class=SelectedItem>2</span>", second)
        ' The last page has no next link.
        Assert.DoesNotContain("seeNext", second)
    End Sub

    <Fact>
    Public Sub SortLinkTogglesTheOrder()
        ' s-1 sorts by price and o-2 puts it high to low. The active Price header links to the
        ' same sort with o-1, while the Name link starts low to high.
        Dim html = GetPage("m~c-Televisions~b-110~s-1~o-2.aspx")
        Assert.Contains("<b>Price</b>&nbsp;<a href=""m~c-Televisions~b-110~s-1~o-1.aspx"">", html)
        Assert.Contains("<a href=""m~c-Televisions~b-110~s-2~o-1.aspx"" title=""Click to Sort Low to High"">Name</a>", html)
        ' Under this sort, pid-1122 is expected to cost more than pid-1121 and so come first.
        Assert.True(html.IndexOf("pid-1122") < html.IndexOf("pid-1121"), "most expensive first")
    End Sub

    <Fact>
    Public Sub AttributeValueNarrowsTheList()
        Dim html = GetPage("m~c-Televisions~a-1001~b-110.aspx")
        ' Choosing value 1001 narrows the list to the 6 products that have it.
        Assert.Contains("Results <b>1</b> - <b>6</b> of <b>6</b>", html)
        Assert.DoesNotContain("Samsung Crystal", html)
        ' The category link in the breadcrumb drops the filter, so it leads back to the unfiltered
        ' list.
        Assert.Contains("<a href=""m~c-Televisions~b-110.aspx"">Televisions</a>&nbsp;>&nbsp;Sony", html)
        ' Each remaining value's link joins its id to the chosen ones with "-", so 1001 and 1002
        ' give a-1001-1002, and only 2 of the 6 have both.
        Assert.Contains("<a href=""m~c-Televisions~a-1001-1002~b-110.aspx"">32 in</a> (2)", html)
    End Sub

    <Fact>
    Public Sub ViewTypeIsKeptInTheCookie()
        Dim wc As New Net.WebClient
        ' Setting Proxy to Nothing keeps this request off any default proxy, so it goes straight
        ' to the site.
        wc.Proxy = Nothing
        Assert.Contains("class=""text""", wc.DownloadString("http://127.0.0.1:8080/m~c-Grills~b-210~vt-text.aspx"))
        Dim cookie = wc.ResponseHeaders("Set-Cookie")
        ' The vt- part of the name sets the view, and the response keeps it in the ViewType
        ' cookie.
        Assert.Contains("ViewType=text", cookie)
        ' Only the name=value part before the first ";" is sent back, as a browser would send it.
        wc.Headers.Add("Cookie", cookie.Split(";"c)(0))
        ' The same page without vt- must still render the text view, now from the cookie alone.
        Dim html = wc.DownloadString("http://127.0.0.1:8080/m~c-Grills~b-210.aspx")
        Assert.Contains("class=""text""", html)
        Assert.DoesNotContain("class=""grid""", html)
    End Sub

    <Fact>
    Public Sub ListWithoutCategoryIdGivesThePlainNotFoundPage()
        ' Without ~b- there is no category id. List pages then give the plain not-found page,
        ' which differs from the not-found control shown for unknown names.
        Assert.Contains("<title>Page not found</title>", GetPage("m~c-Televisions.aspx"))
        Assert.Contains("<title>Page not found</title>", GetPage("o~c-Garden_Tools.aspx"))
    End Sub
End Class
