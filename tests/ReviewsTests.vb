''' <summary>
''' Checks the reviews page: five reviews to a page, the item id read from the ~ai- part of the name
''' or found without it, no review list for a product without an item id, and the page-number window
''' that GetPaginationForReviews builds inside a request set up by InRequest.
''' </summary>
Public Class ReviewsTests
    <Fact>
    Public Sub ReviewsPageShowsFiveReviewsAPage()
        Dim html = GetPage("r~p-1101~b-110.aspx")
        Assert.Contains("<h1>Sony Bravia 32 in LCD TV model 100</h1>", html)
        ' 12 reviews at 5 a page make 3 pages, and page 3 (i-3) holds the last 12 - 10 = 2.
        Assert.Contains("Results <b>1</b> - <b>5</b> of about <b>12</b>", html)
        Assert.Equal(5, Text.RegularExpressions.Regex.Matches(html, "class=""review""").Count)
        html = GetPage("r~p-1101~b-110~i-3.aspx")
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(html, "class=""review""").Count)
        Assert.Contains("<b>Review number 12</b> - rated 3 of 5<br />by Reviewer 12 on 2026-03-11", html)
    End Sub

    <Fact>
    Public Sub ItemIdComesFromTheLinkOrTheDataFile()
        Dim link = Text.RegularExpressions.Regex.Match(GetPage("i~p-1102.aspx"), "r~p-1102~b-110~ai-[^""]+").Value
        ' The details page writes the reviews link with ~ai- followed by the item id.
        Assert.Equal("r~p-1102~b-110~ai-4-GE8897.aspx", link)
        ' The ai- part wins over the p- id: with it, product 1101 shows the 3 reviews of 1102
        ' instead of its own 12.
        Assert.Contains("Results <b>1</b> - <b>3</b> of about <b>3</b>", GetPage("r~p-1101~b-110~ai-4-GE8897.aspx"))
        Assert.Contains("Results <b>1</b> - <b>3</b> of about <b>3</b>", GetPage("r~p-1102~b-110.aspx"))
    End Sub

    <Fact>
    Public Sub ProductWithoutItemIdShowsNoReviews()
        Dim html = GetPage("r~p-1103~b-110.aspx")
        Assert.Contains("<h1>LG Vivid 32 in LCD TV model 102</h1>", html)
        Assert.DoesNotContain("class=""review""", html)
        Assert.DoesNotContain("Results", html)
    End Sub

    <Fact>
    Public Sub PaginationShowsAWindowOfPagesAndTheNextCount()
        InRequest("http://127.0.0.1/r~p-1~b-2~i-11.aspx",
            Sub()
                Dim page As New reviews_Page
                page.sPageNumber = "11"
                ' 58 reviews at 5 a page make 12 pages. On page 11 the window shows 10 to 12 but
                ' not 9, and "See next 3" counts the 58 - 55 reviews on page 12.
                Dim html = page.GetPaginationForReviews("58")
                Assert.Contains("&#0183; <a href=""r~p-1~b-2~i-10.aspx"">10</a>", html)
                Assert.Contains("<span class=pSelected>11</span>", html)
                Assert.Contains("<a href=""r~p-1~b-2~i-12.aspx"">12</a>", html)
                Assert.DoesNotContain("~i-9.", html)
                Assert.Contains(">See next 3 &raquo;</a>", html)
                page.sPageNumber = "12"
                ' Page 12 is the last one, so it has no next link.
                Assert.DoesNotContain("See next", page.GetPaginationForReviews("58"))
            End Sub)
    End Sub
End Class
