''' <summary>
''' Lists categories for a keyword search and links each one to its category page. SetXmlDataSource1
''' fetches the listing unless Xml is already set, passes it through SecureOfferUrls and binds it.
''' CreateUrl turns a category title into a link by looking up its ID in a taxonomy that
''' ConvertCategoryToBEFID keeps in the application cache. SetCategoriesNumber stores a third of a
''' given count in CategoriesNumber.
''' </summary>
Public Class type5Categories_Page
    Inherits selvadorBaseControl

    Public CategoriesNumber As Integer
    Public i As Integer = 0


    Public hf As New HelpFunctions
    Public bf As New BaseFunctions
    Public bpp As New BasePathParser
    Public FileName As String = bf.GetFileName(Context.Request.Url.AbsolutePath)
    Public Xml As String = ""

    Public Function CreateUrl(ByVal Url As String, ByVal Title As String) As String
        Dim BEFID As String = ConvertCategoryToBEFID(Title)
        Dim sTempUrl As String
        sTempUrl = hf.CreateLinkFromUrl1AndBEFID(Url, BEFID)

        ' Spaces in the title become underscores in the "~c-" tag, so "Digital Cameras" gives
        ' "~c-Digital_Cameras".
        sTempUrl = bpp.SetParameter(sTempUrl, "~c-", Title.Replace(" ", "_"))
        CreateUrl = sTempUrl
    End Function

    Public Function SetCategoriesNumber(ByVal XPath As String) As String
        ' An empty argument keeps the previous value, which is still divided: 10 becomes 3, and a
        ' following empty call makes it 1.
        If XPath <> "" Then
            CategoriesNumber = CType(XPath, Integer)
        End If
        CategoriesNumber = Int(CategoriesNumber / 3)
        SetCategoriesNumber = ""
    End Function

    Public Function SetXmlDataSource1() As String

        If String.IsNullOrEmpty(Xml) Then
            APIurl = APIurl & bf.AddIfNotEmpty("/keyword-", bpp.GetParameter(FileName, "~q-", "~", "").Replace("_", " "), "")
            ' The third argument passes "20" for the result count, where products_Page passes its
            ' configured value.
            APIurl = APIurl & bf.AddIfNotEmpty("/nm-", bpp.GetParameter(FileName, "~nm-", "~", ""), "20")

            Xml = bf.GetHtml(APIurl)
        End If

        ' Supplied and fetched XML both pass through SecureOfferUrls.
        Xml = hf.SecureOfferUrls(Xml)

        SetXmlDataSource(Xml)
        SetXmlDataSource1 = ""
    End Function

    Public Function ConvertCategoryToBEFID(ByVal Category As String) As String
        If Category = "" Then Return ""

        Dim sXml As String = ""
        ' The taxonomy is fetched once and kept in the application cache under "TY2". It is
        ' fetched again only when that entry is absent. An empty answer is not kept.
        If Context.Cache("TY2") Is Nothing Then

            Dim scf As New scFunctions
            sXml = bf.GetHtml(scf.GetApiUrl & "/TY-2")
            If Not String.IsNullOrEmpty(sXml) Then Context.Cache("TY2") = sXml
        Else
            sXml = Context.Cache("TY2")

        End If

        Dim oXmlDoc As New System.Xml.XmlDocument
        oXmlDoc.LoadXml(sXml)
        Dim oNode As System.Xml.XmlNode
        Dim elt As System.Xml.XmlElement
        elt = oXmlDoc.DocumentElement

        ' Quoting the name keeps apostrophes in category names from breaking the XPath expression.
        Dim sCategoryLiteral As String = XPathLiteral(Category)

        ' Forms are searched at the first, second and third taxonomy depth in turn, and the
        ' shallowest match wins; a name found at none of them gives "".
        oNode = elt.SelectSingleNode("descendant::taxonomy/form[@name=" & sCategoryLiteral & "]")
        If Not (oNode Is Nothing) Then
            Return oNode.Attributes("id").InnerText
        Else
            oNode = oXmlDoc.SelectSingleNode("descendant::taxonomy/form/taxonomy/form[@name=" & sCategoryLiteral & "]")

            If Not (oNode Is Nothing) Then
                Return oNode.Attributes("id").InnerText
            Else
                oNode = oXmlDoc.SelectSingleNode("descendant::taxonomy/form/taxonomy/form/taxonomy/form[@name=" & sCategoryLiteral & "]")

                If Not (oNode Is Nothing) Then
                    Return oNode.Attributes("id").InnerText
                Else
                    Return ""
                End If

            End If
        End If


    End Function

    Private Function XPathLiteral(ByVal Value As String) As String
        ' O'Neil is wrapped in double quotes, while a'b"c, holding both quote kinds, becomes
        ' concat('a',"'",'b"c').
        If Not Value.Contains("'") Then Return "'" & Value & "'"
        If Not Value.Contains("""") Then Return """" & Value & """"
        Return "concat('" & Value.Replace("'", "',""'"",'") & "')"
    End Function


End Class
