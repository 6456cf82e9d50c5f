' Shows Amazon reviews for a product, with counts and page links. SetAmazonXmlDataSource needs
' AmazonItemID from the inherited SetAmazonItemID, and must run before either pagination function
' because it sets sPageNumber from the "~i-" tag. It fetches the item lookup for that page, strips
' the default namespace and binds the result to the "AmazonXmlDataSource" control. The two
' pagination functions turn a total count into a results line and into table cells holding page
' numbers and a next link, at five reviews per page.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Web

Public Class reviews_Page
    Inherits productInfo_Page

    Private AmazonXml As String = ""
    Public i As Integer
    Public sPageNumber As String


    Public Function SetAmazonXmlDataSource() As String


        Dim sItemID As String

        sItemID = AmazonItemID

        If Not (String.IsNullOrEmpty(sItemID)) Then

            Dim loAmazon As New Amazon

            ' AmazonItemID carries the "~ai-" tag added by SetAmazonItemID, which has to be
            ' removed before the ID is converted back.
            sItemID = sItemID.Replace("~ai-", "")

            sItemID = loAmazon.ConvertAmazonIDBack(sItemID)
            ' Page "1" is used when the file name has no "~i-" tag.
            sPageNumber = bpp.GetParameter(FileName, "~i-", "~", "1")

            ' "%26" in the generated address is turned back into "&" before the request.
            AmazonXml = bf.GetHtml(loAmazon.GetAmazonUrl(sItemID, "Large", "ItemLookup", sPageNumber).Replace("%26", "&"))

        End If

        ' Dropping the default namespace lets unprefixed XPath match. Only the first " xmlns=" is
        ' handled, removed from its leading space up to but not including the next ">", so <Items
        ' xmlns="ns"> becomes <Items>.
        Dim nPos As Integer = AmazonXml.IndexOf(" xmlns=")

        If (nPos > -1) Then
            Dim nPos1 As Integer = AmazonXml.IndexOf(">", nPos)


            If (nPos1 > -1) Then
                AmazonXml = AmazonXml.Remove(nPos, nPos1 - nPos)
            End If


        End If


        ' With no item ID or an empty answer, the same empty result document as in
        ' SetXmlDataSource is bound.
        If String.IsNullOrEmpty(AmazonXml) Then
            AmazonXml = "<?xml version=""1.0"" ?><dsp ver=""2.0"" mode=""taxonomy""><result type=""0"" search-category=""0"" search-domain=""""></result></dsp>"
        End If

        ' When there is no control with this id, nothing is bound and no error is raised.
        Dim c As Control = FindControl("AmazonXmlDataSource")

        If Not c Is Nothing Then
            DirectCast(c, XmlDataSource).EnableCaching = False
            DirectCast(c, XmlDataSource).Data = AmazonXml
        End If

        ' Replacing Data rebinds AmazonRepeater, which is bound to it by DataSourceID.


        SetAmazonXmlDataSource = ""

    End Function

    ''' <summary>
    ''' 23 reviews on page 5 give first 21 and last 23, shown as "Results 21 - 23 of about 23"; on
    ''' page 3 they give 11 to 15. A total of five or fewer shows 1 to the total, and "" or "0"
    ''' returns an empty string.
    ''' </summary>
    Public Function GetMiniPaginationForReviews(ByVal _TotalMatches As String) As String

        Dim iResultsPerPage As Integer = 5

        Dim nCurrentPage As Integer

        Dim sFirstItemNumber As String = ""
        Dim sLastItemNumber As String = ""

        If _TotalMatches <> "" And _TotalMatches <> "0" Then
            Dim iTotalMatches As Integer = CType(_TotalMatches, Integer)

            nCurrentPage = CType(sPageNumber, Integer)

            If iTotalMatches > iResultsPerPage Then
                sFirstItemNumber = ((nCurrentPage - 1) * (iResultsPerPage) + 1)
                If nCurrentPage * iResultsPerPage <= iTotalMatches Then
                    sLastItemNumber = nCurrentPage * iResultsPerPage
                Else
                    sLastItemNumber = _TotalMatches
                End If
            Else
                sFirstItemNumber = "1"
                sLastItemNumber = _TotalMatches
            End If


            ' A single match gets its own wording; the string is compared with 1 as a number.
            If _TotalMatches = 1 Then
                GetMiniPaginationForReviews = "Results <b>1</b> of <b>1</b>"
            Else
                ' The format string groups thousands, so 1234 is shown as "1,234".
                GetMiniPaginationForReviews = "Results <b>" & sFirstItemNumber & "</b> - <b>" & sLastItemNumber & "</b> of about <b>" & String.Format("{0:#,#}", CType(_TotalMatches, Integer)) & "</b>"
            End If

        Else
            GetMiniPaginationForReviews = ""
        End If

    End Function

    Public Function GetPaginationForReviews(ByVal _TotalMatches As String) As String

        Dim iResultsPerPage As Integer = 5

        Dim n As String = vbCrLf


        Dim nCurrentPage As Integer

        Dim sNextLink, sPaginationNumbers As String
        sNextLink = ""
        sPaginationNumbers = ""

        Dim sPaginationTable As String

        If _TotalMatches <> "" And _TotalMatches <> "0" Then
            Dim iTotalMatches As Integer = CType(_TotalMatches, Integer)

            If iTotalMatches > iResultsPerPage Then

                nCurrentPage = CType(sPageNumber, Integer)

                ' The next link offers the smaller of five and the reviews left: with 23 reviews,
                ' page 3 leaves 8 and offers "See next 5", page 4 leaves 3 and offers "See next
                ' 3", and page 5 leaves none and shows no link.
                If iTotalMatches - iResultsPerPage * nCurrentPage > 0 Then
                    sNextLink = "<a class=NextArrow href=" & bpp.SetParameter(FileName, "~i-", nCurrentPage + 1) & ">"
                    sNextLink = sNextLink & "See next "
                    If iTotalMatches - iResultsPerPage * nCurrentPage >= iResultsPerPage Then
                        sNextLink = sNextLink & iResultsPerPage
                    Else
                        sNextLink = sNextLink & (iTotalMatches - iResultsPerPage * nCurrentPage)
                    End If
                    sNextLink = sNextLink & " &raquo;</a>"
                Else
                    sNextLink = ""
                End If

                ' Pages are rounded up: 23 / 5 truncates to 4, and the remaining 3 reviews add a
                ' fifth page.
                Dim iTotalPages As Integer = Int(iTotalMatches / iResultsPerPage)


                If iTotalMatches - iTotalPages * iResultsPerPage > 0 Then
                    iTotalPages = iTotalPages + 1
                End If

                sPaginationNumbers = sPaginationNumbers & "<b>Page</b> "

                'Pagination boxes
                Dim from, _to As Integer
                from = 1
                _to = 10
                ' With more than ten pages the window starts at the page number rounded down to a
                ' multiple of ten, or at 1 below page ten, and ends ten later, capped at the last
                ' page: for 25 pages, page 14 shows 10 to 20 and page 5 shows 1 to 11.
                If iTotalPages > 10 Then
                    from = Int(nCurrentPage / 10) * 10
                    If (from = 0) Then
                        from = from + 1
                    End If
                    _to = from + 10
                    If _to > iTotalPages Then
                        _to = iTotalPages
                    End If

                Else
                    _to = iTotalPages
                    from = 1
                End If
                Dim i As Integer
                For i = from To _to

                    ' The current page is shown as plain text; every other number links to the
                    ' file name with "~i-" set to that page.
                    If i = nCurrentPage Then

                        sPaginationNumbers = sPaginationNumbers & "&#0183; <span class=pSelected>" & i & "</span>" & n

                    Else
                        sPaginationNumbers = sPaginationNumbers & "&#0183; <a href=""" & bpp.SetParameter(FileName, "~i-", i) & """>" & i & "</a>" & n


                    End If

                Next

            Else

                ' Five or fewer reviews need no page numbers or next link.
                sPaginationNumbers = ""
                sNextLink = ""

            End If

        End If

        ' The two cells and the closing row tag are returned even when both are empty, so the
        ' surrounding table row is still closed.
        sPaginationTable = "<td width=50% align=center>" & sPaginationNumbers & "</td>" & _
            "<td width=20% align=right>" & sNextLink & "</td></tr>"


        GetPaginationForReviews = sPaginationTable


    End Function


End Class
