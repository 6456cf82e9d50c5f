' Stand-in for the shopping data service and the product-reviews web service, which cannot be
' reached from here. web.config's defaultProxy sends the site's requests to it on 127.0.0.1; it
' computes every answer from catalog.xml beside it. Start: mono ShoppingService.exe [port].
Imports System.Globalization
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' Loads catalog.xml and numbers each distinct spec name and value pair in document order, so that
''' ValueId gives "1001" for the first pair, "1002" for the next, and so on. These two fields must
''' be filled before the listener starts, because every answer reads them. It then serves requests
''' one at a time on the port given as the first argument, or 8081, and answers each with UTF-8 XML.
''' Answer sends ItemLookup URLs to Reviews. Other URLs are split into path segments after
''' "linkin_id-", and each segment is read as a case-insensitive key before its first "-" and an
''' unescaped value after it. ty=2 then selects Taxonomy, sf 1, 2, 3 or 6 selects Prices, Details or
''' List, and anything else falls to Search. Result wraps each reply in a dsp result with a type
''' code, where 0 means nothing matched.
''' </summary>
Module ShoppingService
    Const Base As String = "http://api.shopping.com/scripts/GSIsapiExt.dll/linkin_id-YOUR_LINKIN_ID"
    Dim Catalog As XElement
    Dim ValueIds As New List(Of String)

    Sub Main(ByVal args() As String)
        Catalog = XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalog.xml"))
        For Each s In Catalog.Descendants("spec")
            If Not ValueIds.Contains(SpecKey(s)) Then ValueIds.Add(SpecKey(s))
        Next
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & If(args.Length > 0, args(0), "8081") & "/")
        listener.Start()
        Do
            Dim ctx = listener.GetContext()
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(Answer(ctx.Request.RawUrl))
            ctx.Response.ContentType = "text/xml; charset=utf-8"
            ctx.Response.OutputStream.Write(body, 0, body.Length)
            ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>Answers a request by its URL: a reviews lookup, or the segments after linkin_id-.</summary>
    Function Answer(ByVal url As String) As String
        If url.Contains("Operation=ItemLookup") Then Return Reviews(url)
        Dim q As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim i = url.IndexOf("linkin_id-")
        If i < 0 Then Return ""
        For Each seg In url.Substring(i).Split("/"c).Skip(1)
            Dim k = seg.IndexOf("-")
            If k > 0 Then q(seg.Substring(0, k)) = Uri.UnescapeDataString(seg.Substring(k + 1))
        Next
        Dim p = Function(key As String) If(q.ContainsKey(key), q(key), "")
        If p("ty") = "2" Then Return Taxonomy(p("befid"))
        Select Case p("sf")
            Case "1" : Return Prices(Catalog.Descendants("product").FirstOrDefault(Function(x) x.@id = p("pid")), If(p("sb") = "" AndAlso p("sby") = "1", "1", p("sb")), p("so"))
            Case "2" : Return Details(p("pid").Split("-"c))
            Case "3", "6" : Return List(FindCategory(p("befid")), p, p("sf") = "3")
        End Select
        Return Search(p)
    End Function

    Function Result(ByVal type As String, ByVal ParamArray content() As Object) As String
        Return <dsp ver="2.0"><result type=<%= type %>><%= content %></result></dsp>.ToString()
    End Function

    Function FindCategory(ByVal id As String) As XElement
        Return Catalog.Descendants("category").FirstOrDefault(Function(c) c.@id = id)
    End Function

    Function SpecKey(ByVal s As XElement) As String
        Return s.@name & "|" & s.@value
    End Function

    Function ValueId(ByVal s As XElement) As String
        Return (1001 + ValueIds.IndexOf(SpecKey(s))).ToString()
    End Function

    Function Has(ByVal text As String, ByVal keyword As String) As Boolean
        Return keyword = "" OrElse text.IndexOf(keyword, StringComparison.OrdinalIgnoreCase) > -1
    End Function

    Function Money(ByVal d As Decimal) As String
        Return d.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Function Price(ByVal o As XElement) As Decimal
        Return Decimal.Parse(o.@price, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The service URL of a category, in the forms the site reads: /xCH- with subcategories,
    ''' /xPP-name-keyword-values with products, /xDN-name-keyword-values with offers only.
    ''' </summary>
    Function CategoryUrl(ByVal c As XElement, Optional ByVal keyword As String = "", Optional ByVal values As String = "") As String
        If c.Elements("category").Any() Then Return Base & "/xCH-" & c.@name & "~BEFID-" & c.@id
        Dim kind = If(c.Elements("product").Any(), "/xPP-", "/xDN-")
        Dim kw = Uri.EscapeDataString(keyword)
        Return Base & kind & c.@name & "-" & kw & "-" & values & "~kworg-" & kw & "~BEFID-" & c.@id
    End Function

    Function Form(ByVal tag As String, ByVal c As XElement, Optional ByVal keyword As String = "") As XElement
        Dim f = <form id=<%= c.@id %> name=<%= c.@name %> url=<%= CategoryUrl(c, keyword) %>/>
        f.Name = tag
        Return f
    End Function

    ''' <summary>The category's form (its URL with the keyword) with its parent's and its top-level category's, for the breadcrumbs.</summary>
    Function Forms(ByVal c As XElement, Optional ByVal keyword As String = "") As Object()
        If c.Parent.Name <> "category" Then Return {Form("form", c, keyword)}
        Return {Form("form", c, keyword), Form("parent-form", c.Parent), Form("top-level-form", c.Ancestors("category").Last())}
    End Function

    Function TaxonomyForm(ByVal c As XElement) As XElement
        Dim f = Form("form", c)
        If c.Elements("category").Any() Then f.Add(<taxonomy><%= c.Elements("category").Select(AddressOf TaxonomyForm) %></taxonomy>)
        Return f
    End Function

    Function Taxonomy(ByVal befid As String) As String
        If befid <> "" Then
            Dim c = FindCategory(befid)
            If c Is Nothing Then Return Result("0")
            Return Result("4", Forms(c), <taxonomy><%= TaxonomyForm(c) %></taxonomy>)
        End If
        Return Result("4", <taxonomy><%= Catalog.Elements("category").Select(AddressOf TaxonomyForm) %></taxonomy>)
    End Function

    Function ProductElement(ByVal p As XElement) As XElement
        Dim prices = p.Elements("offer").Select(AddressOf Price)
        Return <product id=<%= p.@id %> title=<%= p.@title %> image=<%= "images/Skin1/product.gif" %>
                   min-price=<%= Money(prices.Min()) %> max-price=<%= Money(prices.Max()) %>
                   store-count=<%= prices.Count() %> rating=<%= p.@rating %> category-id=<%= p.Parent.@id %>
                   url=<%= Base & "/xPC-" & p.@id & "~PD-" & p.@id %>>
                   <description><%= p.<description>.Value %></description>
                   <full-description><%= p.<full>.Value %></full-description>
                   <specs><%= From s In p.<spec> Select <spec name=<%= s.@name %> value=<%= s.@value %>/> %></specs>
               </product>
    End Function

    Function OfferElement(ByVal o As XElement, Optional ByVal tag As String = "store-offer") As XElement
        Dim e = <offer store=<%= o.@store %> title=<%= If(o.@title, o.Parent.@title) %> price=<%= o.@price %>>
                    <offer-url><%= o.@url %></offer-url>
                </offer>
        e.Name = tag
        Return e
    End Function

    ''' <summary>Sorts by sb (1 price, 2 name or store) in the order so (1 up, 2 down).</summary>
    Function Sorted(ByVal items As IEnumerable(Of XElement), ByVal sb As String, ByVal so As String,
                    ByVal byPrice As Func(Of XElement, Decimal), ByVal byName As Func(Of XElement, String)) As IEnumerable(Of XElement)
        If sb = "1" Then items = items.OrderBy(byPrice)
        If sb = "2" Then items = items.OrderBy(byName)
        If so = "2" AndAlso (sb = "1" OrElse sb = "2") Then items = items.Reverse()
        Return items
    End Function

    ''' <summary>A category's products (type 3) or store offers (type 2), narrowed by keyword and attribute values, one page.</summary>
    Function List(ByVal c As XElement, ByVal p As Func(Of String, String), ByVal offersOnly As Boolean) As String
        If c Is Nothing Then Return Result("0")
        Dim kw = p("keyword")
        Dim chosen = p("dnatrs").Split({"-"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim products = c.Descendants("product").Where(Function(x) Has(x.@title, kw) AndAlso chosen.All(Function(v) x.<spec>.Any(Function(s) ValueId(s) = v))).ToList()
        Dim perPage = If(p("nm") = "", 20, CInt(p("nm")))
        Dim skip = (If(p("pgnum") = "", 1, CInt(p("pgnum"))) - 1) * perPage
        Dim crumbs = <breadcrumbs/>
        If kw <> "" Then crumbs.Add(<breadcrumb type="term" search-phrase=<%= kw %> result-phrase=<%= kw %>/>)
        For Each s In Catalog.Descendants("spec").Where(Function(x) chosen.Contains(ValueId(x))).GroupBy(AddressOf ValueId).Select(Function(g) g.First())
            crumbs.Add(<breadcrumb type="attribute" url-value=<%= ValueId(s) %> display-value=<%= s.@value %>/>)
        Next
        If Not offersOnly AndAlso products.Count > 0 Then
            Dim groups = From s In products.SelectMany(Function(x) x.<spec>) Group By s.@name Into g = Group
                         Select <attribute name=<%= name %>>
                                    <%= From v In g.GroupBy(AddressOf ValueId) Where Not chosen.Contains(v.Key)
                                        Select <value id=<%= v.Key %> name=<%= v.First().@value %> count=<%= v.Count() %>
                                                   url=<%= CategoryUrl(c, kw, String.Join("-", chosen.Concat({v.Key}))) %>/> %>
                                </attribute>
            Dim page = Sorted(products, p("sb"), p("so"), Function(x) x.<offer>.Min(AddressOf Price), Function(x) x.@title).Skip(skip).Take(perPage)
            Return Result("3", <total-matches><%= products.Count %></total-matches>, <keyword><%= kw %></keyword>, Forms(c, kw), crumbs,
                          <attributes><%= groups %></attributes>, <products><%= page.Select(AddressOf ProductElement) %></products>)
        End If
        Dim offers = If(products.Count > 0, products.SelectMany(Function(x) x.<offer>), c.Elements("offer").Where(Function(o) Has(o.@title, kw))).ToList()
        If offers.Count = 0 Then Return Result("0", <keyword><%= kw %></keyword>, Forms(c, kw))
        Dim offerPage = Sorted(offers, p("sb"), p("so"), AddressOf Price, Function(o) o.@store).Skip(skip).Take(perPage)
        Return Result("2", <total-matches><%= offers.Count %></total-matches>, <keyword><%= kw %></keyword>, Forms(c, kw), crumbs,
                      <store-offers><%= offerPage.Select(Function(o) OfferElement(o)) %></store-offers>)
    End Function

    ''' <summary>One product and its store offers (type 1), sorted as sb and so say.</summary>
    Function Prices(ByVal product As XElement, ByVal sb As String, ByVal so As String) As String
        If product Is Nothing Then Return Result("0")
        Dim offers = Sorted(product.<offer>, sb, so, AddressOf Price, Function(o) o.@store)
        Return Result("1", Forms(product.Parent), ProductElement(product), <store-offers><%= offers.Select(Function(o) OfferElement(o)) %></store-offers>)
    End Function

    ''' <summary>The details of the products asked for (type 3), or type 0 where none is known.</summary>
    Function Details(ByVal ids() As String) As String
        Dim products = ids.Select(Function(id) Catalog.Descendants("product").FirstOrDefault(Function(x) x.@id = id)).Where(Function(x) x IsNot Nothing).ToList()
        If products.Count = 0 Then Return Result("0")
        Return Result("3", <total-matches><%= products.Count %></total-matches>, Forms(products(0).Parent), <products><%= products.Select(AddressOf ProductElement) %></products>)
    End Function

    ''' <summary>
    ''' A keyword search over the catalog or within BEFID: one product gives its prices (1), one
    ''' category its list (3 or 2), several categories the category matches (5), none type 0.
    ''' </summary>
    Function Search(ByVal p As Func(Of String, String)) As String
        Dim kw = p("keyword")
        Dim scope As XElement = If(p("befid") = "", Catalog, FindCategory(p("befid")))
        If scope Is Nothing OrElse (kw = "" AndAlso scope Is Catalog) Then Return Result("0", <keyword><%= kw %></keyword>)
        Dim products = scope.DescendantsAndSelf("product").Where(Function(x) Has(x.@title, kw)).ToList()
        Dim offers = scope.DescendantsAndSelf("category").Elements("offer").Where(Function(o) Has(o.@title, kw)).ToList()
        Dim cats = products.Select(Function(x) x.Parent).Concat(offers.Select(Function(o) o.Parent)).Distinct().ToList()
        If products.Count = 1 AndAlso offers.Count = 0 Then Return Prices(products(0), "", "")
        If cats.Count = 1 Then Return List(cats(0), p, False)
        If cats.Count = 0 Then Return Result("0", <keyword><%= kw %></keyword>)
        Dim matches = From c In cats
                      Select <category id=<%= c.@id %> name=<%= c.@name %> url=<%= CategoryUrl(c, kw) %>>
                                 <%= (From o In c.Descendants("offer") Where Has(If(o.@title, o.Parent.@title), kw) Order By Price(o)).Take(3).Select(Function(o) OfferElement(o, "offer")) %>
                             </category>
        Return Result("5", <total-categories><%= cats.Count %></total-categories>, <keyword><%= kw %></keyword>, <categories><%= matches %></categories>)
    End Function

    ''' <summary>An ItemLookup of the reviews service: the item's title, review totals and the five reviews of ReviewPage.</summary>
    Function Reviews(ByVal url As String) As String
        Dim query = Web.HttpUtility.ParseQueryString(url.Substring(url.IndexOf("?") + 1))
        Dim item = Catalog.Descendants("product").FirstOrDefault(Function(x) x.@item = query("ItemId"))
        If item Is Nothing Then Return <ItemLookupResponse><Items/></ItemLookupResponse>.ToString()
        Dim all = item.<review>.ToList()
        Dim page = If(query("ReviewPage"), "1")
        Return <ItemLookupResponse xmlns="urn:oblarex:reviews-stand-in">
                   <Items><Item><ASIN><%= item.@item %></ASIN><ItemAttributes><Title><%= item.@title %></Title></ItemAttributes>
                       <CustomerReviews><TotalReviews><%= all.Count %></TotalReviews><TotalReviewPages><%= (all.Count + 4) \ 5 %></TotalReviewPages>
                           <%= From r In all.Skip((CInt(page) - 1) * 5).Take(5)
                               Select <Review><Rating><%= r.@rating %></Rating><Summary><%= r.@summary %></Summary>
                                          <Reviewer><%= r.@author %></Reviewer><Date><%= r.@date %></Date><Content><%= r.Value %></Content></Review> %>
                       </CustomerReviews></Item></Items>
               </ItemLookupResponse>.ToString()
    End Function
End Module
