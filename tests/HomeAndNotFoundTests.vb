''' <summary>
''' Checks that the home page shows the category menu, the top products and a compare link, and that
''' unknown page names show the not-found control.
''' </summary>
Public Class HomeAndNotFoundTests
    <Fact>
    Public Sub HomePageShowsCatalogMenuBarAndTopProducts()
        Dim html = GetPage("default.aspx")
        Assert.Contains("<a href=""d~c-Home_and_Garden~b-200.aspx"">Home & Garden</a>", html)
        Assert.Contains("<a href=""o~c-Garden_Tools~b-220.aspx"">Garden Tools</a>", html)
        Assert.Contains("<a href=""m~c-Digital_Cameras~b-120.aspx"">Cameras</a>", html)
        Assert.Contains("<a href=""p~p-1102.aspx"">Samsung Crystal 32 in LCD TV model 101</a>", html)
        ' x~pi- joins the product ids with "-" so that one page compares them.
        Assert.Contains("href=""x~pi-1101-1102-1104.aspx""", html)
    End Sub

    <Fact>
    Public Sub UnknownPageShowsNotFoundControl()
        Assert.Contains("We could not find the page", GetPage("zzz.aspx"))
        ' terms.aspx is not one of the routed names, unlike myterms.aspx.
        Assert.Contains("We could not find the page", GetPage("terms.aspx"))
    End Sub
End Class
