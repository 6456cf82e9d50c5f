Imports System.Configuration
Imports System.Web.UI.WebControls

Public Class pagination
    Inherits System.Web.UI.UserControl

    Private _TotalMatches As String
    Public Next20 As String = ""
    Public Bar As String = ""
    Public BeginWord As String = ""
    Public NextWord As String = ""
    Public NextArrow As String = ""
    Public CategoryFormID As String = ""
    Public CategoryFormUrl As String = ""
    Public StartItemHtml As String = ""
    Public EndItemHtml As String = ""
    Public StartSelectedItemHtml As String = "<span class=SelectedItem>"
    Public EndSelectedItemHtml As String = "</span>"
    Public Divider As String = " · "
    Public ShowNextNumber As Boolean = True

    ''' <summary>
    ''' Setting TotalMatches builds Next20 and Bar in a single pass, so all the other public fields
    ''' must be assigned before it.
    ''' </summary>
    Public Property TotalMatches() As String
        Get
            Return _TotalMatches
        End Get
        Set(ByVal Value As String)
            If Value = "" Then
                _TotalMatches = "0"
            Else
                _TotalMatches = Value
            End If


            ' CInt throws when the value is not numeric.
            Dim TM As Integer = CInt(_TotalMatches)
            Dim Pages, i, page_number As Integer

            Dim n As String = vbCrLf

            ' With 20 or fewer matches, both outputs are cleared, whatever ResultsPerPage is.
            If TM > 20 Then
                Dim bf As New BaseFunctions
                Dim bpp As New BasePathParser
                Dim FileName As String = bf.GetFileName(Me.Context.Request.Url.AbsolutePath)
                ' On search pages, the links are built from the category form URL and ID.
                If FileName.StartsWith("s~") Or FileName.IndexOf("search.aspx") > -1 Then
                    'котегория из 5 типа
                    Dim hf As New HelpFunctions
                    FileName = hf.CreateLinkFromUrl1AndBEFID(CategoryFormUrl, CategoryFormID)
                End If

                Dim ResultsPerPage As Integer = CType(ConfigurationManager.AppSettings("ResultsPerPage"), Integer)

                ' The current page comes from ~i- and defaults to 1.
                page_number = CInt(bpp.GetParameter(FileName, "~i-", "~", "1"))

                ' Example with 95 matches, 20 per page: on page 2, 55 remain, so the link goes to
                ' page 3 and shows 20. On page 4, 15 remain, so it shows 15. On page 5, none
                ' remain and Next20 is empty.
                If TM - ResultsPerPage * page_number > 0 Then
                    Next20 = bpp.SetParameter(FileName, "~i-", CType(page_number + 1, String))
                    Next20 = "<a href=" & Next20 & " class=seeNext>" & NextWord
                    ' ShowNextNumber appends the size of the next page after NextWord.
                    If ShowNextNumber Then
                        If TM - ResultsPerPage * page_number >= ResultsPerPage Then
                            Next20 = Next20 & ResultsPerPage
                        Else
                            Next20 = Next20 & TM - ResultsPerPage * page_number
                        End If
                    End If
                    Next20 = Next20 & NextArrow & "</a>"
                Else
                    Next20 = ""
                End If

                ' Rounds up: for 95 matches, Int gives 4, and the 15 left over add a fifth page.
                Pages = CInt(Int(TM / ResultsPerPage))
                If TM - Pages * ResultsPerPage > 0 Then Pages = Pages + 1

                Bar = Bar & BeginWord
                Dim item_count_end As Integer
                Dim item_count_begin As Integer = 1
                item_count_end = 10
                ' With more than 10 pages, the window starts at the current page's tens and spans
                ' up to 11 numbers: page 7 shows 1 to 11, page 23 shows 20 to 30, and the end is
                ' capped at Pages.
                If Pages > 10 Then
                    item_count_begin = Int(page_number / 10) * 10
                    If item_count_begin = 0 Then item_count_begin = item_count_begin + 1
                    item_count_end = item_count_begin + 10
                    If item_count_end > Pages Then item_count_end = Pages
                Else
                    item_count_end = Pages
                    item_count_begin = 1
                End If
                Dim NewFileName As String
                For i = item_count_begin To item_count_end
                    If i = page_number Then
                        Bar = Bar & StartItemHtml & StartSelectedItemHtml & i & EndSelectedItemHtml & EndItemHtml & n
                    Else
                        NewFileName = bpp.SetParameter(FileName, "~i-", CType(i, String))
                        Bar = Bar & StartItemHtml & "<a href=" & """" & NewFileName & """" & ">" & i & "</a>" & EndItemHtml & n
                    End If
                    Bar = Bar & Divider
                Next
                Bar = Bar.Substring(0, Bar.Length - 2)
            Else
                Bar = ""
                Next20 = ""
            End If

        End Set
    End Property
End Class
