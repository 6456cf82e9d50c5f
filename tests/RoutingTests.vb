''' <summary>
''' Checks how page names map to page types, and how BasePathParser reads, sets and removes
''' ~key-value parameters in a name. BaseFunctionsTests checks the string helpers that page names
''' are built with.
''' </summary>
Public Class RoutingTests
    ''' <summary>
    ''' A one-letter prefix before "~" picks the type of an .aspx page, and only the price page also
    ''' has an .rss form. Whole names such as S_Help or Compare match regardless of case but need
    ''' the .aspx extension, and anything else gives 404.
    ''' </summary>
    <Theory>
    <InlineData("s~q-tv.aspx", "search")>
    <InlineData("m~c-TV~b-1.aspx", "products")>
    <InlineData("o~c-TV~b-1.aspx", "offers")>
    <InlineData("d~c-TV~b-1.aspx", "directory")>
    <InlineData("p~p-12.aspx", "product-prices")>
    <InlineData("i~p-12.aspx", "product-info")>
    <InlineData("c~q-tv.aspx", "type5-categories")>
    <InlineData("x~pi-1-2.aspx", "compare")>
    <InlineData("r~p-12~b-1.aspx", "reviews")>
    <InlineData("f~p-12.aspx", "full-description")>
    <InlineData("z~p-12.aspx", "404")>
    <InlineData("p~p-12.rss", "rss_product-prices")>
    <InlineData("z~p-12.rss", "404")>
    <InlineData("S_Help.aspx", "help")>
    <InlineData("s_help", "404")>
    <InlineData("myterms.aspx", "myterms")>
    <InlineData("Compare.aspx", "compare")>
    <InlineData("default.aspx", "default")>
    <InlineData("feedbackemail.aspx", "feedbackemail")>
    <InlineData("zzz.aspx", "404")>
    <InlineData("", "404")>
    Public Sub PageTypeFollowsTheName(ByVal name As String, ByVal pageType As String)
        Assert.Equal(pageType, New PageTypePathParser(name).PageType)
    End Sub

    <Fact>
    Public Sub GetParameterReadsUpToTheNextKeyOrTheExtension()
        Dim bpp As New BasePathParser
        ' The key c- is found without its "~". The value ends at the next "~" or at the extension.
        Assert.Equal("us", bpp.GetParameter("s~q-tv~c-us.aspx", "c-"))
        Assert.Equal("tv", bpp.GetParameter("s~q-tv~c-us.aspx", "~q-"))
        ' When the key is missing, the last argument is what comes back.
        Assert.Equal("none", bpp.GetParameter("s~q-tv.aspx", "~b-", "~", "none"))
        ' The value ends at the first .aspx after the key, so a ".aspx" earlier in the name does
        ' not cut it short.
        Assert.Equal("110", bpp.GetParameter("m~q-site.aspx~b-110.aspx", "~b-"))
    End Sub

    <Fact>
    Public Sub SetParameterReplacesOrInsertsBeforeTheExtension()
        Dim bpp As New BasePathParser
        ' An existing key has its value replaced in place.
        Assert.Equal("m~c-TV~i-3~b-1.aspx", bpp.SetParameter("m~c-TV~i-2~b-1.aspx", "~i-", "3"))
        ' A new key goes just before the extension.
        Assert.Equal("m~c-TV~b-1~i-2.aspx", bpp.SetParameter("m~c-TV~b-1.aspx", "~i-", "2"))
        ' An empty value gives "" rather than a name.
        Assert.Equal("", bpp.SetParameter("m~c-TV~b-1.aspx", "~i-", ""))
    End Sub

    <Fact>
    Public Sub RemoveParameterKeepsTheFollowingKey()
        Dim bpp As New BasePathParser
        ' Removing a key drops it and its value up to the next "~", which is kept.
        Assert.Equal("a~c-us.aspx", bpp.RemoveParameter("a~re-CA~c-us.aspx", "~re-"))
        ' When the key is last, its value runs up to the extension.
        Assert.Equal("a~c-us.aspx", bpp.RemoveParameter("a~c-us~i-4.aspx", "~i-"))
    End Sub
End Class

Public Class BaseFunctionsTests
    <Fact>
    Public Sub StringRulesOfThePageNames()
        Dim bf As New BaseFunctions
        Assert.Equal("/BEFID-110", bf.AddIfNotEmpty("/BEFID-", "110", "20"))
        ' The default 20 is used only because the value is empty.
        Assert.Equal("/NM-20", bf.AddIfNotEmpty("/NM-", "", "20"))
        Assert.Equal("", bf.AddIfNotEmpty("/ZC-", "", ""))
        Assert.Equal("Televisions", bf.vSubString("x/xCH-Televisions~BEFID-1", "/xCH-", "~"))
        Assert.Equal("Televisions", bf.vSubString("x/xPP-Televisions", "/xPP-", "-"))
        Assert.Equal("", bf.vSubString("x/xPP-Televisions", "/xDN-", "-"))
        ' Spaces become "_" and "&" becomes %26, while "~", "-" and "." stay as they are.
        Assert.Equal("d~c-Home_%26_Garden~b-1.aspx", bf.Csu("d~c-Home & Garden~b-1.aspx"))
        Assert.Equal("m~c-TV.aspx", bf.GetFileName("/shop/m~c-TV.aspx"))
        Assert.Equal("", bf.GetHtml(""))
    End Sub
End Class
