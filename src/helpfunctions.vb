Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Configuration
Imports System.Math


Public Class HelpFunctions

    ''' <summary>
    ''' Builds a relative link from an incoming URL and an offer id. The link has one letter per
    ''' section marker found, then optional ~q- keywords, then ~b- BEFID, then Constans.Ext. For
    ''' example, a URL holding "/xPP-" and the keywords "red shoes" with BEFID "123" gives
    ''' "m~q-red_shoes~b-123" followed by the extension.
    ''' </summary>
    Public Function CreateLinkFromUrl1AndBEFID(ByVal Url As String, ByVal BEFID As String) As String
        Dim bp As New BasePathParser()
        Dim Keywords As String = bp.GetParameter(Url, "~KW-", "~", "")
        ' The path-style "~KW-" value wins; "~kworg-" is only tried when that lookup yields
        ' nothing.
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url, "~kworg-", "~", "")

        Dim newUrl As String = ""
        ' Each marker is tested on its own and the letters are appended in the fixed order m, o,
        ' d. A URL holding several markers therefore gets several letters.
        If Url.IndexOf("/xPP-") > -1 Then newUrl &= "m"
        If Url.IndexOf("/xDN-") > -1 Then newUrl &= "o"
        If Url.IndexOf("/xCH-") > -1 Then newUrl &= "d"
        ' Only the "/xFS?" form falls back to query-string keywords ("?KW=" then "&kworg="),
        ' because its parameters follow "?" and are separated by "&".
        If Url.IndexOf("/xFS?") > -1 Then
            newUrl &= "s"
            If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url, "?KW=", "&", "")
            If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url, "&kworg=", "&", "")
            Dim fn As String = bp.GetParameter(Url, "&FN=", "&", "")
            ' A non-empty FN value is prefixed to the keywords with a dash. With FN "shoes" and no
            ' keywords, the result is "shoes-".
            If Not String.IsNullOrEmpty(fn) Then _
            Keywords = fn & "-" & Keywords
        End If

        ' Both literal spaces and encoded "%20" become underscores, so the keyword part of the
        ' link never contains a space.
        If Not String.IsNullOrEmpty(Keywords) Then _
        newUrl = newUrl & "~q-" & Keywords.Replace(" ", "_").Replace("%20", "_")
        If Not String.IsNullOrEmpty(BEFID) Then _
        newUrl = newUrl & "~b-" & BEFID

        newUrl &= Constans.Ext
        Return newUrl
    End Function

    ''' <summary>
    ''' Same path-marker scheme as the link builder above, without the "/xFS?" handling. The order
    ''' of the parts is ~q- keywords, then ~c- title, then ~b- BEFID, and each part is skipped when
    ''' its value is empty.
    ''' </summary>
    Public Function CreateLinkFromUrl1BEFIDAndTitle(ByVal Url As String, ByVal BEFID As String, ByVal Title As String) As String
        Dim bp As New BasePathParser()
        Dim Keywords As String = bp.GetParameter(Url, "~KW-", "~", "")
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url, "~kworg-", "~", "")

        Dim newUrl As String = ""
        If Url.IndexOf("/xPP-") > -1 Then newUrl &= "m"
        If Url.IndexOf("/xDN-") > -1 Then newUrl &= "o"
        If Url.IndexOf("/xCH-") > -1 Then newUrl &= "d"

        If Not String.IsNullOrEmpty(Keywords) Then _
        newUrl = newUrl & "~q-" & Keywords.Replace(" ", "_").Replace("%20", "_")
        ' In the title, ampersands become "_and_" and spaces become underscores, so neither
        ' character reaches the generated link.
        If Not String.IsNullOrEmpty(Title) Then _
            newUrl = newUrl & "~c-" & Title.Replace(" ", "_").Replace("&", "_and_")
        If Not String.IsNullOrEmpty(BEFID) Then _
            newUrl = newUrl & "~b-" & BEFID

        newUrl &= Constans.Ext

        Return newUrl
    End Function

    ''' <summary>
    ''' Unlike the other builders, the title part comes before the keywords here. The title is
    ''' always appended, so a Nothing title raises an exception instead of being skipped.
    ''' </summary>
    Public Function CreateLinkFromUrl1AndTitle(ByVal Url As String, ByVal Title As String) As String
        Dim bp As New BasePathParser()
        Dim Keywords As String = bp.GetParameter(Url, "~KW-", "~", "")
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url, "~kworg-", "~", "")

        Dim newUrl As String = ""
        If Url.IndexOf("/xPP-") > -1 Then newUrl &= "m"
        If Url.IndexOf("/xDN-") > -1 Then newUrl &= "o"
        If Url.IndexOf("/xCH-") > -1 Then newUrl &= "d"
        ' Only spaces are replaced in the title; ampersands pass through unchanged in this
        ' variant.
        newUrl = newUrl & "~c-" & Title.Replace(" ", "_")
        If Not String.IsNullOrEmpty(Keywords) Then _
        newUrl = newUrl & "~q-" & Keywords.Replace(" ", "_").Replace("%20", "_")

        newUrl &= Constans.Ext

        Return newUrl
    End Function

    ''' <summary>
    ''' Builds the title-and-BEFID form without reading keywords from the URL at all. BasePathParser
    ''' is not needed here.
    ''' </summary>
    Public Function CreateLinkFromUrl1AndTitleWithoutKeywords(ByVal Url As String, ByVal Title As String, ByVal BEFID As String) As String
        Dim newUrl As String = ""
        If Url.IndexOf("/xPP-") > -1 Then newUrl &= "m"
        If Url.IndexOf("/xDN-") > -1 Then newUrl &= "o"
        If Url.IndexOf("/xCH-") > -1 Then newUrl &= "d"
        newUrl = newUrl & "~c-" & Title.Replace(" ", "_")
        If Not String.IsNullOrEmpty(BEFID) Then _
            newUrl = newUrl & "~b-" & BEFID

        newUrl &= Constans.Ext

        Return newUrl
    End Function

    ''' <summary>
    ''' Tries four keyword sources in order: "~KW-", "~kworg-", "?KW=", "&amp;kworg=". The first
    ''' non-empty one wins.
    ''' </summary>
    Public Function GetKeywordFromUrl1(ByVal Url1 As String) As String
        Dim bp As New BasePathParser()
        Dim Keywords As String = bp.GetParameter(Url1, "~KW-", "~", "")
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url1, "~kworg-", "~", "")
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url1, "?KW=", "&", "")
        If String.IsNullOrEmpty(Keywords) Then Keywords = bp.GetParameter(Url1, "&kworg=", "&", "")

        ' Only "%20" is decoded back to a space here, whereas the link builders turn it into "_".
        ' Other percent-escapes stay as they are.
        Return Keywords.Replace("%20", " ")
    End Function

    ''' <summary>
    ''' Produces a relative link to buy.aspx with the given link passed as the "l" query parameter.
    ''' </summary>
    Public Function CreateBuyLink(ByVal BuyLink As String, ByVal LinkinID As String, Optional ByVal RealLinkinID As String = "7000610") As String
        BuyLink = "buy.aspx?l=" & BuyLink

        Return BuyLink
    End Function

    ''' <summary>
    ''' Formats a store count label. XPath2 is the fallback when XPath1 is empty, and an empty
    ''' result is returned when both are empty.
    ''' </summary>
    Public Function StoreOffers(ByVal XPath1 As String, ByVal XPath2 As String, Optional ByVal sText As String = "store") As String
        Dim result As String = ""
        If String.IsNullOrEmpty(XPath1) Then XPath1 = XPath2
        If Not String.IsNullOrEmpty(XPath1) Then
            result = XPath1 + "&nbsp;" + sText
            ' Pluralises only for numeric values above 1. So "3" gives "3&nbsp;stores", "1" gives
            ' "1&nbsp;store", and a non-numeric value keeps the singular word.
            If (IsNumeric(XPath1) AndAlso CInt(XPath1) > 1) Then result += "s"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns an HTML-entity price string chosen by Constans.CurrentCulture. A single price is
    ''' shown when both strings are equal, and a range otherwise. Cultures other than uk, de and fr
    ''' fall back to the dollar form.
    ''' </summary>
    Public Function ShowPrices(ByVal MinPrice As String, ByVal MaxPrice As String) As String
        Dim Prices As String

        ' The comparison is on strings, so "5" and "5.00" are not equal and produce a range. Equal
        ' values of "0" produce an empty string.
        If MinPrice = MaxPrice Then
            If MinPrice = "0" Then
                Prices = ""
            ElseIf Constans.CurrentCulture = "uk" Then
                Prices = "&pound;" + MinPrice
            ElseIf Constans.CurrentCulture = "de" Or Constans.CurrentCulture = "fr" Then
                Prices = MinPrice + "&euro;"
            Else
                Prices = "$" + MinPrice
            End If
        Else
            If Constans.CurrentCulture = "uk" Then
                Prices = "&pound;" + MinPrice + "&nbsp;-&nbsp;&pound;" + MaxPrice
            ElseIf Constans.CurrentCulture = "fr" Then
                ' French ranges join the two prices with "et" instead of a dash.
                Prices = MinPrice + "&euro;&nbsp;et&nbsp;" + MaxPrice + "&euro;"
            ElseIf Constans.CurrentCulture = "de" Then
                Prices = MinPrice + "&euro;&nbsp;-&nbsp;" + MaxPrice + "&euro;"
            Else
                Prices = "$" + MinPrice + "&nbsp;-&nbsp;$" + MaxPrice
            End If
        End If
        Return Prices
    End Function

    ''' <summary>
    ''' Builds an HTML star-rating image tag. The image file name is derived from the trailing part
    ''' of ProductRatingImage, and an empty ProductRating returns an empty string.
    ''' </summary>
    Public Function ShowProductRatingImage(ByVal ProductRating As String, _
                                           ByVal ProductRatingImage As String, _
                                           ByVal ProductTitle As String, _
                                           Optional ByVal Mode As Integer = 0) As String
        Dim ReturnStr As String
        ' Strips the fixed image prefix, the ".gif" extension and every remaining dot. What is
        ' left is a rating digit string.
        If ProductRating <> "" Then
            ProductRatingImage = ProductRatingImage.Replace("http://img.shopping.com/sc/pr/sdc_stars_sm_", "")
            ProductRatingImage = ProductRatingImage.Replace(".gif", "")
            ProductRatingImage = ProductRatingImage.Replace(".", "")
            ' Inserts an underscore after the first character. For example, "45" becomes "4_5", a
            ' single "4" becomes "4_0", and an empty value becomes "0_0". The result matches the
            ' "N_N" form that AbsRating produces.
            If ProductRatingImage.Length > 1 Then
                ProductRatingImage = ProductRatingImage.Insert(1, "_")
            ElseIf ProductRatingImage = "" Then
                ProductRatingImage = "0_0"
            Else
                ProductRatingImage = ProductRatingImage + "_0"
            End If
            ' Mode 1 emits only the image with vertical spacing. Any other mode prefixes a bold
            ' "Product rating:" label. In both modes the title is attribute-encoded inside the alt
            ' text.
            If Mode = 1 Then
                ReturnStr = _
                    "<img src=""images/" & Constans.Skin & "/stars/" & ProductRatingImage & "stars.gif"" " & _
                    "align=absmiddle vspace=5 alt=""" & HttpUtility.HtmlAttributeEncode(ProductTitle) & " " & System.Configuration.ConfigurationManager.AppSettings("cDomain") & " rating (" & ProductRating & "/5)"">"
            Else
                ReturnStr = _
                    "<b>Product rating:</b>&nbsp;<img src=""images/" & Constans.Skin & "/stars/" & ProductRatingImage & "stars.gif"" " & _
                    "align=absmiddle alt=""" & HttpUtility.HtmlAttributeEncode(ProductTitle) & " " & System.Configuration.ConfigurationManager.AppSettings("cDomain") & " rating (" & ProductRating & "/5)"">"
            End If
        Else
            ReturnStr = ""
        End If

        Return ReturnStr
    End Function

    ''' <summary>
    ''' Encodes an id by shortening "B000" to "5/" and then running ChangeSymbols over it, so "5/"
    ''' leaves as "4/".
    ''' </summary>
    Public Function ConvertAmazonID(ByVal ID As String) As String
        ID = ID.Replace("B000", "5/")
        Return ChangeSymbols(ID)
    End Function
    ''' <summary>
    ''' Reverses the encoding above; the order of steps is the reverse of the encoder. ChangeSymbols
    ''' must run first to turn "4/" back into "5/" before that is expanded to "B000".
    ''' </summary>
    Public Function ConvertAmazonIDBack(ByVal ID As String) As String
        ID = ChangeSymbols(ID)
        ID = ID.Replace("5/", "B000")
        Return ID
    End Function

    ''' <summary>
    ''' Each call swaps one disjoint pair of characters: digits mirror 0–9, each case of letters
    ''' mirrors a–z, and four punctuation pairs are swapped. Because every pair is independent, the
    ''' whole mapping is its own inverse: ChangeSymbols(ChangeSymbols(s)) returns s. The encoders
    ''' and decoders in this class rely on that.
    ''' </summary>
    Public Function ChangeSymbols(ByVal S As String) As String
        S = SwapSymbol(S, "0", "9")
        S = SwapSymbol(S, "1", "8")
        S = SwapSymbol(S, "2", "7")
        S = SwapSymbol(S, "3", "6")
        S = SwapSymbol(S, "4", "5")
        S = SwapSymbol(S, "a", "z")
        S = SwapSymbol(S, "b", "y")
        S = SwapSymbol(S, "c", "x")
        S = SwapSymbol(S, "d", "w")
        S = SwapSymbol(S, "e", "v")
        S = SwapSymbol(S, "f", "u")
        S = SwapSymbol(S, "g", "t")
        S = SwapSymbol(S, "h", "s")
        S = SwapSymbol(S, "i", "r")
        S = SwapSymbol(S, "j", "q")
        S = SwapSymbol(S, "k", "p")
        S = SwapSymbol(S, "l", "o")
        S = SwapSymbol(S, "m", "n")
        S = SwapSymbol(S, "A", "Z")
        S = SwapSymbol(S, "B", "Y")
        S = SwapSymbol(S, "C", "X")
        S = SwapSymbol(S, "D", "W")
        S = SwapSymbol(S, "E", "V")
        S = SwapSymbol(S, "F", "U")
        S = SwapSymbol(S, "G", "T")
        S = SwapSymbol(S, "H", "S")
        S = SwapSymbol(S, "I", "R")
        S = SwapSymbol(S, "J", "Q")
        S = SwapSymbol(S, "K", "P")
        S = SwapSymbol(S, "L", "O")
        S = SwapSymbol(S, "M", "N")
        S = SwapSymbol(S, "%", "-")
        S = SwapSymbol(S, ".", "_")
        S = SwapSymbol(S, "=", "~")
        S = SwapSymbol(S, "&", "^")
        Return S
    End Function

    ''' <summary>
    ''' Swaps every S1 with S2 in three passes, using vbNullChar as a temporary marker. For example,
    ''' "a9b" with S1 "9" and S2 "b" becomes "ab9". Any null character already present in S would
    ''' come out as S1.
    ''' </summary>
    Public Function SwapSymbol(ByVal S As String, ByVal S1 As String, ByVal S2 As String) As String
        S = S.Replace(S2, vbNullChar)
        S = S.Replace(S1, S2)
        S = S.Replace(vbNullChar, S1)
        Return S
    End Function

    ''' <summary>
    ''' Maps a numeric rating string to a half-star bucket name such as "3_5". Values no case
    ''' matches, such as "6" or text, return an empty string.
    ''' </summary>
    Public Function AbsRating(ByVal Rating As String) As String
        Dim RatingStr As String = ""
        ' Ratings like "3.75" are cut to "3.7" so that the string ranges below can match. "3.7"
        ' then falls in "3.5" To "3.9" and yields "3_5".
        If Len(Rating) > 3 AndAlso Rating.IndexOf(".") = 1 Then Rating = Rating.Substring(0, 3)

        ' Cases are compared as strings and the first match wins. That is why the exact "1", "1.0"
        ' and "1.00" entries are listed next to the "1.0" To "1.4" range.
        Select Case Rating
            Case "", "0", "0.0", "0.00"
                RatingStr = "0_0"
            Case "0.1" To "0.9"
                RatingStr = "0_5"
            Case "1", "1.0", "1.00", "1.0" To "1.4"
                RatingStr = "1_0"
            Case "1.5" To "1.9"
                RatingStr = "1_5"
            Case "2", "2.0", "2.00", "2.0" To "2.4"
                RatingStr = "2_0"
            Case "2.5" To "2.9"
                RatingStr = "2_5"
            Case "3", "3.0", "3.00", "3.0" To "3.4"
                RatingStr = "3_0"
            Case "3.5" To "3.9"
                RatingStr = "3_5"
            Case "4", "4.0", "4.00", "4.0" To "4.4"
                RatingStr = "4_0"
            Case "4.5" To "4.9"
                RatingStr = "4_5"
            Case "5", "5.0", "5.00"
                RatingStr = "5_0"
        End Select

        Return RatingStr
    End Function

    ''' <summary>
    ''' Returns the "type" attribute of the first descendant result element. It returns "404" when
    ''' no such element exists or the text is not well-formed XML, because the XmlException is
    ''' caught and ignored.
    ''' </summary>
    Public Function GetResultType(ByVal Xml As String) As String
        Dim Result As String = "404"
        Dim xmlDoc As New System.Xml.XmlDocument
        ' Setting the resolver to Nothing stops LoadXml from fetching external DTDs or entities.
        xmlDoc.XmlResolver = Nothing
        Dim xmlNode As System.Xml.XmlNode
        Dim xmlResultNode As System.Xml.XmlNode
        Try
            xmlDoc.LoadXml(Xml)
            xmlNode = xmlDoc.DocumentElement
            xmlResultNode = xmlNode.SelectSingleNode("descendant::result")
            If Not xmlResultNode Is Nothing Then _
                Result = xmlResultNode.Attributes("type").InnerText
        Catch ex As System.Xml.XmlException
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Rewrites an offer URL into an encoded query string. The prefix up to "?" is either dropped
    ''' (for the fixed frame prefix) or carried as a HeaderUrl parameter. Each parameter name is
    ''' then encoded by ConvertValueName, and the whole string goes through ChangeSymbols.
    ''' ConvertOfferUrlBack reverses all of this.
    ''' </summary>
    Public Function ConvertOfferUrl(ByVal Url As String) As String
        Dim NewUrl As String = ""
        Dim Position As Integer
        Position = Url.IndexOf("?")
        ' A URL without "?" yields ChangeSymbols(""), which is an empty string.
        If Position > -1 Then
            Position += 1
            NewUrl = Url.Substring(0, Position)
            ' The prefix is compared in lower case, so any capitalisation of the frame prefix is
            ' dropped instead of being stored.
            If NewUrl.ToLower = "http://stat.dealtime.com/dealframe/dealframe.cmp?" Then
                Url = Url.Substring(Position)
            Else
                Url = Url.Substring(Position)
                ' The prefix ends in "?", which becomes "&". That "&" separates the HeaderUrl
                ' value from the first real parameter. Colons and slashes are percent-escaped so
                ' that the value survives the later split.
                Url = "HeaderUrl=" & NewUrl.Replace("?", "&").Replace(":", "%3A").Replace("/", "%2F") & Url
            End If
            NewUrl = ""
            Dim Params() As String
            Dim Param As String
            ' Parts without "=" are discarded. Everything after the first "=" is kept as the
            ' value.
            Params = Url.Split("&"c)
            Dim SortedParamsList As New SortedList
            For Each Param In Params
                Position = Param.IndexOf("=")
                If Position > -1 Then
                    ' Known names get a freshly randomised code on each call, so the same name
                    ' rarely collides. Unknown names are kept as they are, and a repeated unknown
                    ' name is appended to the first entry's value as "&name=value", which keeps
                    ' both occurrences.
                    Dim Name As String = ConvertValueName(Param.Substring(0, Position))
                    If SortedParamsList.ContainsKey(Name) Then
                        SortedParamsList(Name) &= "&" & Name & Param.Substring(Position)
                    Else
                        SortedParamsList.Add(Name, Param.Substring(Position + 1))
                    End If
                End If
            Next
            ' SortedList orders entries by the encoded name. Because the codes are random, the
            ' original parameter order is shuffled.
            Dim DictItem As DictionaryEntry
            For Each DictItem In SortedParamsList
                NewUrl += DictItem.Key + "=" + DictItem.Value + "&"
            Next
            ' Drops the trailing "&" left by the join loop.
            NewUrl = NewUrl.Substring(0, NewUrl.Length - 1)
        End If

        Return ChangeSymbols(NewUrl)
    End Function

    ''' <summary>
    ''' Decodes a string from ConvertOfferUrl. ChangeSymbols undoes itself, names are decoded, and
    ''' the URL prefix is rebuilt from HeaderUrl or from the fixed frame prefix.
    ''' </summary>
    Public Function ConvertOfferUrlBack(ByVal Url As String) As String
        Dim NewUrl As String
        ' This must run before splitting. The encoded form has "&" and "=" swapped to "^" and "~",
        ' so only after this step do the separators reappear.
        NewUrl = ChangeSymbols(Url)
        Dim HeaderUrl As String
        HeaderUrl = ""
        Dim Params() As String
        Dim Position As Integer
        Dim Param As String
        Params = NewUrl.Split("&"c)
        NewUrl = ""
        For Each Param In Params
            Position = Param.IndexOf("=")
            If Position > -1 Then
                Dim NewValueName As String
                NewValueName = ConvertValueNameBack(Param.Substring(0, Position))
                ' The decoded HeaderUrl is taken out of the parameter list and later becomes the
                ' URL prefix instead of a query parameter.
                If Not NewValueName = "HeaderUrl" Then
                    NewUrl = NewUrl + NewValueName + Param.Substring(Position) + "&"
                Else
                    HeaderUrl = Param.Substring(Position + 1)
                End If
            End If
        Next
        ' The guard avoids taking a substring of an empty string when no parameter had "=".
        If NewUrl <> "" Then NewUrl = NewUrl.Substring(0, NewUrl.Length - 1)
        ' The "%3A" and "%2F" escapes added by ConvertOfferUrl are undone, and "?" is restored
        ' between the prefix and the query.
        If Not HeaderUrl = "" Then
            NewUrl = HeaderUrl.Replace("%3A", ":").Replace("%2F", "/") & "?" & NewUrl
        Else
            NewUrl = "http://stat.dealtime.com/DealFrame/DealFrame.cmp?" & NewUrl
        End If
        Return NewUrl
    End Function

    ''' <summary>
    ''' Hides a known parameter name as "V" plus two numbers that encode its fixed code. Unknown
    ''' names are returned unchanged.
    ''' </summary>
    Public Function ConvertValueName(ByVal ValueName As String) As String
        Dim VNCode As Integer = 0
        Select Case ValueName.ToLower
            Case "befid"
                VNCode = 161
            Case "acode"
                VNCode = 197
            Case "code"
                VNCode = 138
            Case "aon"
                VNCode = 231
            Case "crawler_id"
                VNCode = 50
            Case "dealid"
                VNCode = 69
            Case "prjid"
                VNCode = 281
            Case "url"
                VNCode = 83
            Case "dealname"
                VNCode = 92
            Case "merchantid"
                VNCode = 101
            Case "category"
                VNCode = 11
            Case "mt"
                VNCode = 127
            Case "db"
                VNCode = 37
            Case "mn"
                VNCode = 141
            Case "haslink"
                VNCode = 151
            Case "frameid"
                VNCode = 17
            Case "ar"
                VNCode = 170
            Case "rr"
                VNCode = 182
            Case "ng"
                VNCode = 22
            Case "gr"
                VNCode = 202
            Case "nd"
                VNCode = 301
            Case "fpt"
                VNCode = 220
            Case "nds"
                VNCode = 47
            Case "nms"
                VNCode = 248
            Case "ndp"
                VNCode = 251
            Case "mrs"
                VNCode = 263
            Case "ct"
                VNCode = 38
            Case "linkin_id"
                VNCode = 777
            Case "dmt"
                VNCode = 29
            Case "vk"
                VNCode = 21
            Case "searchid"
                VNCode = 319
            Case "pd"
                VNCode = 329
            Case "isftr"
                VNCode = 339
            Case "issmart"
                VNCode = 349
            Case "crn"
                VNCode = 355
            Case "istrsmrc"
                VNCode = 365
            Case "isathrsl"
                VNCode = 375
            Case "dlprc"
                VNCode = 275
            Case "headerurl"
                VNCode = 475
            Case Else
                VNCode = 0
        End Select
        If VNCode = 0 Then
            Return ValueName
        Else
            ' Randomize reseeds Rnd from the system timer, so repeated calls give different
            ' encodings of the same name.
            Randomize()
            ' Int(2*Rnd()+1) is 1 or 2 and picks the form. Int(1500*Rnd()+1000) is a random base r
            ' from 1000 to 2499. Every code is at most 777, so both derived numbers stay positive.
            Dim MathSymbol As Integer = Int((2 * Rnd()) + 1)
            Dim MathSymbolRnd As Integer = Int((1500 * Rnd()) + 1000)
            Dim NewValueName As String
            ' For code c=161 and r=1200, the subtraction form is "V1200S1039" and the addition
            ' form is "V1039A1361". ConvertValueNameBack recovers 161 from either one.
            If MathSymbol = 2 Then
                NewValueName = "V" & MathSymbolRnd & "S" & MathSymbolRnd - VNCode
            Else
                NewValueName = "V" & MathSymbolRnd - VNCode & "A" & MathSymbolRnd + VNCode
            End If
            Return NewValueName
        End If
    End Function

    ''' <summary>
    ''' Inverse of ConvertValueName. A name starting with "V" is parsed as number, letter, number,
    ''' and decoded: for "S" as first minus second, for "A" as (second minus first) divided by 2.
    ''' The resulting code is looked up to restore the name in a fixed capitalisation.
    ''' </summary>
    Public Function ConvertValueNameBack(ByVal NewValueName As String) As String
        Dim VNCode As Integer
        Dim ValueName As String
        If NewValueName.StartsWith("V") Then
            ValueName = NewValueName.Substring(1)
            Dim Position As Integer
            Dim MathSymbol As String
            Dim Symb1 As String
            Dim Symb2 As String
            ' "A" is tested before "S". The encoded body holds only digits and one letter, so at
            ' most one of them is present.
            Position = ValueName.IndexOf("A")
            If Position > -1 Then
                MathSymbol = "A"
            Else
                Position = ValueName.IndexOf("S")
                If Position > -1 Then
                    MathSymbol = "S"
                Else
                    MathSymbol = "N"
                End If
            End If
            ' A name starting with "V" that has neither letter, or whose parts are not numeric, is
            ' returned untouched. Such a name was not produced by the encoder.
            If Not MathSymbol = "N" Then
                Symb1 = ValueName.Substring(0, Position)
                Symb2 = ValueName.Substring(Position + 1)
                If IsNumeric(Symb1) And IsNumeric(Symb2) Then
                    If MathSymbol = "S" Then VNCode = CInt(Symb1) - CInt(Symb2)
                    If MathSymbol = "A" Then VNCode = (CInt(Symb2) - CInt(Symb1)) / 2
                Else
                    Return NewValueName
                End If
            Else
                Return NewValueName
            End If
        End If
        ' A name not starting with "V" leaves VNCode at 0. That matches no case, so the input is
        ' returned unchanged.
        Select Case VNCode
            Case 161
                ValueName = "BEFID"
            Case 197
                ValueName = "acode"
            Case 138
                ValueName = "code"
            Case 231
                ValueName = "aon"
            Case 50
                ValueName = "crawler_id"
            Case 69
                ValueName = "dealId"
            Case 281
                ValueName = "prjID"
            Case 83
                ValueName = "url"
            Case 92
                ValueName = "DealName"
            Case 101
                ValueName = "MerchantID"
            Case 11
                ValueName = "category"
            Case 127
                ValueName = "MT"
            Case 37
                ValueName = "DB"
            Case 141
                ValueName = "MN"
            Case 151
                ValueName = "HasLink"
            Case 17
                ValueName = "frameId"
            Case 170
                ValueName = "AR"
            Case 182
                ValueName = "RR"
            Case 22
                ValueName = "NG"
            Case 202
                ValueName = "GR"
            Case 301
                ValueName = "ND"
            Case 220
                ValueName = "FPT"
            Case 47
                ValueName = "NDS"
            Case 248
                ValueName = "NMS"
            Case 251
                ValueName = "NDP"
            Case 263
                ValueName = "MRS"
            Case 38
                ValueName = "CT"
            Case 777
                ValueName = "linkin_id"
            Case 29
                ValueName = "DMT"
            Case 21
                ValueName = "VK"
            Case 319
                ValueName = "searchID"
            Case 329
                ValueName = "PD"
            Case 339
                ValueName = "IsFtr"
            Case 349
                ValueName = "IsSmart"
            Case 355
                ValueName = "crn"
            Case 365
                ValueName = "istrsmrc"
            Case 375
                ValueName = "isathrsl"
            Case 275
                ValueName = "dlprc"
            Case 475
                ValueName = "HeaderUrl"
            Case Else
                ValueName = NewValueName
        End Select
        Return ValueName
    End Function

    ''' <summary>
    ''' Finds the result type and rewrites each offer-url child with ConvertOfferUrl. Types "1" and
    ''' "2" use store-offer elements, type "5" uses offer elements, and any other type returns the
    ''' document re-serialised without changes. Empty input returns "". Unlike GetResultType,
    ''' malformed XML is not caught here.
    ''' </summary>
    Public Function SecureOfferUrls(ByVal Xml As String) As String
        If String.IsNullOrEmpty(Xml) Then
            SecureOfferUrls = ""
            Exit Function
        End If
        Dim Result As String = ""
        Dim xmlDoc As New System.Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Dim xmlNode As System.Xml.XmlNode
        Dim xmlRootNode As System.Xml.XmlNode
        Dim xmlNL As System.Xml.XmlNodeList
        xmlDoc.LoadXml(Xml)
        xmlRootNode = xmlDoc.DocumentElement
        ' A missing result element is treated as type "0", which falls into the no-change branch.
        xmlNode = xmlRootNode.SelectSingleNode("descendant::result")
        If Not xmlNode Is Nothing Then
            Result = xmlNode.Attributes("type").InnerText
        Else
            Result = "0"
        End If
        If Result = "1" Or Result = "2" Then
            xmlNL = xmlRootNode.SelectNodes("descendant::store-offer")
        ElseIf Result = "5" Then
            xmlNL = xmlRootNode.SelectNodes("descendant::offer")
        Else
            ' Result doubles as a flag here: this sentinel text is what skips the rewrite loop
            ' below.
            Result = "Not needed to secure"
            xmlNL = Nothing
        End If
        If Result <> "Not needed to secure" Then
            For Each xmlNode In xmlNL
                Result = xmlNode("offer-url").InnerText
                xmlNode("offer-url").InnerText = ConvertOfferUrl(Result)
            Next
        End If

        ' OuterXml is returned in every branch after the empty check, so callers always receive
        ' re-serialised XML.
        Return xmlDoc.OuterXml
    End Function

    ''' <summary>
    ''' Resolves a zip code from the argument, then from the request parameter "ZipCode", then from
    ''' the user-settings cookie. A newly supplied value is saved to that cookie. Nothing is
    ''' returned when none of the sources has a value.
    ''' </summary>
    Public Function GetZipCode(ByVal Context As HttpContext, ByVal ZipCode As String) As String
        If String.IsNullOrEmpty(ZipCode) Then ZipCode = Context.Request.Params("ZipCode")
        If Not String.IsNullOrEmpty(ZipCode) Then
            Dim CookieUserSettings As New HttpCookie(Constans.cDomain & "_UserSettings")
            ' The existing cookie's values are copied into the new cookie first, so that writing
            ' ZIP keeps the other settings, such as ViewType, in the same cookie.
            If Not Context.Request.Cookies(Constans.cDomain & "_UserSettings") Is Nothing Then CookieUserSettings.Values.Add(Context.Request.Cookies(Constans.cDomain & "_UserSettings").Values)
            CookieUserSettings.Values("ZIP") = ZipCode
            ' The cookie lasts 1000 days from now.
            CookieUserSettings.Expires = System.DateTime.Now.Add(New TimeSpan(1000, 0, 0, 0))
            Context.Response.Cookies.Add(CookieUserSettings)
        ElseIf Not Context.Request.Cookies(Constans.cDomain & "_UserSettings") Is Nothing Then
            Dim CookieUserSettings As HttpCookie = Context.Request.Cookies(Constans.cDomain & "_UserSettings")
            ZipCode = CookieUserSettings.Values("ZIP")
        End If

        Return ZipCode
    End Function

    ''' <summary>
    ''' Stores a non-empty ViewType in the shared user-settings cookie and returns it. Otherwise it
    ''' reads the stored value from the cookie and defaults to "grid" when none exists.
    ''' </summary>
    Public Function SetGetViewType(ByVal Context As HttpContext, ByVal ViewType As String) As String
        If Not String.IsNullOrEmpty(ViewType) Then
            Dim CookieUserSettings As New HttpCookie(Constans.cDomain & "_UserSettings")
            If Not Context.Request.Cookies(Constans.cDomain & "_UserSettings") Is Nothing Then CookieUserSettings.Values.Add(Context.Request.Cookies(Constans.cDomain & "_UserSettings").Values)
            CookieUserSettings.Values("ViewType") = ViewType
            CookieUserSettings.Expires = System.DateTime.Now.Add(New TimeSpan(1000, 0, 0, 0))
            Context.Response.Cookies.Add(CookieUserSettings)
        Else
            If Not Context.Request.Cookies(Constans.cDomain & "_UserSettings") Is Nothing Then
                Dim CookieUserSettings As HttpCookie = Context.Request.Cookies(Constans.cDomain & "_UserSettings")
                ViewType = CookieUserSettings.Values("ViewType")
            End If
            If String.IsNullOrEmpty(ViewType) Then ViewType = "grid"
        End If

        Return ViewType
    End Function

    ''' <summary>
    ''' Adds the culture's currency sign to a price. Empty input becomes "0.00", so it shows as a
    ''' zero price.
    ''' </summary>
    Public Function AddCurrencySign(ByVal S As String) As String
        If String.IsNullOrEmpty(S) Then S = "0.00"
        Dim Sign As String = ""
        ' Only us, uk, de and fr get a sign. Unlike ShowPrices, any other culture returns the
        ' amount without a sign. The euro sign is appended as a suffix, while the dollar and pound
        ' signs are prefixed.
        If Constans.CurrentCulture = "us" Then
            Sign = "$"
            S = Sign & S
        End If
        If Constans.CurrentCulture = "uk" Then
            Sign = "&pound;"
            S = Sign & S
        End If
        If Constans.CurrentCulture = "de" Or Constans.CurrentCulture = "fr" Then
            Sign = "&euro;"
            S = S & Sign
        End If
        Return S
    End Function
End Class
