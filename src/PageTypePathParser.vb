' Classifies a requested page name into a category and then a page type, which the request handler
' uses to pick a skin control. The constructor stores the name and its lowercase copy and asks
' GetPageTypeCategory for the category. It then calls SetPageType, which dispatches on that
' category to one of three per-category methods; this order is required because SetPageType reads
' PageTypeCategory. An empty name is treated as "404.aspx", with both values set to "404".
Imports System

Public Class PageTypePathParser
    Inherits BasePathParser
    Public FileName As String
    Public PageType As String
    Public PageTypeCategory As String
    ''' <summary>
    ''' Lowercase copy read by the substring checks, so matching there ignores case.
    ''' </summary>
    Private lowFileName As String
    Public Sub New(ByVal fn As String)
        If Not String.IsNullOrEmpty(fn) Then
            FileName = fn
            lowFileName = FileName.ToLower
            PageTypeCategory = GetPageTypeCategory()
            PageType = SetPageType()
        Else
            FileName = "404.aspx"
            lowFileName = FileName.ToLower
            PageTypeCategory = "404"
            PageType = "404"
        End If
    End Sub

    Public Function GetPageTypeCategory() As String
        Dim strResult As String
        ' The checks run in order. A name whose second character is "~" is New even if it also
        ' contains a Single or Special word, and "s_search.aspx" is Single rather than Special.
        If FromNewTypes() = True Then
            strResult = "New"
        ElseIf FromSingleTypes() = True Then
            strResult = "Single"
        ElseIf FromSpecialAspxPagesTypes() = True Then
            strResult = "SpecialAspxPages"
        Else
            strResult = "404"
        End If
        Return strResult
    End Function
    Public Function FromNewTypes() As Boolean
        Dim strResult As Boolean
        ' Only the second character is tested, so any one-character prefix followed by "~" counts.
        ' SetPageType_For_New_Category then decides whether the prefix is known.
        If FileName.Length > 1 AndAlso FileName.Chars(1).CompareTo("~"c) = 0 Then
            strResult = True
        Else
            strResult = False
        End If
        Return strResult
    End Function

    Public Function FromSingleTypes() As Boolean
        Dim strResult As Boolean
        ' These are substring tests, so "myfaq.aspx" also matches. The dot after each word keeps
        ' "feedbackemail.aspx" out of this list.
        If lowFileName.StartsWith("s_") _
          Or lowFileName.IndexOf("terms.") > -1 _
          Or lowFileName.IndexOf("privacy.") > -1 _
          Or lowFileName.IndexOf("contact.") > -1 _
          Or lowFileName.IndexOf("about.") > -1 _
          Or lowFileName.IndexOf("feedback.") > -1 _
          Or lowFileName.IndexOf("faq.") > -1 Then
            strResult = True
        Else
            strResult = False
        End If
        Return strResult
    End Function

    Public Function FromSpecialAspxPagesTypes() As Boolean
        Dim strResult As Boolean
        If lowFileName.IndexOf("search.aspx") > -1 _
         Or lowFileName.IndexOf("default.") > -1 _
         Or lowFileName.IndexOf("sitemap.") > -1 _
         Or lowFileName.IndexOf("compare.aspx") > -1 _
         Or lowFileName.IndexOf("changezip.aspx") > -1 _
         Or lowFileName.IndexOf("feedbackemail.aspx") > -1 _
         Or lowFileName.IndexOf("buy.aspx") > -1 _
         Or lowFileName.IndexOf("out.aspx") > -1 _
         Or lowFileName.IndexOf("getrss.aspx") > -1 Then
            strResult = True
        Else
            strResult = False
        End If
        Return strResult
    End Function

    Public Function SetPageType() As String
        Dim strResult As String
        If PageTypeCategory = "New" Then
            strResult = Me.SetPageType_For_New_Category()
        ElseIf PageTypeCategory = "Single" Then
            strResult = Me.SetPageType_For_Single_Category()
        ElseIf PageTypeCategory = "SpecialAspxPages" Then
            strResult = Me.SetPageType_For_SpecialAspxPages_Category()
        Else
            strResult = "404"
        End If
        Return strResult
    End Function

    Public Function SetPageType_For_New_Category() As String
        Dim strResult As String = ""
        ' The prefix comparison ignores case. "M~c-5.rss" gives "products", and the ".rss" check
        ' below turns it into "rss_products". Unknown prefixes stay "404" without the rss prefix.
        Dim pt As String = FileName.ToLower.Substring(0, 2)
        If pt = "s~" Then
            strResult = "search"
        ElseIf pt = "m~" Then
            strResult = "products"
        ElseIf pt = "o~" Then
            strResult = "offers"
        ElseIf pt = "d~" Then
            strResult = "directory"
        ElseIf pt = "p~" Then
            strResult = "product-prices"
        ElseIf pt = "i~" Then
            strResult = "product-info"
        ElseIf pt = "c~" Then
            strResult = "type5-categories"
        ElseIf pt = "x~" Then
            strResult = "compare"
        ElseIf pt = "r~" Then
            strResult = "reviews"
        ElseIf pt = "f~" Then
            strResult = "full-description"
        Else
            strResult = "404"
        End If
        If Me.GetExtension(FileName) = ".rss" And strResult <> "404" Then
            strResult = "rss_" + strResult
        End If
        Return strResult
    End Function

    Public Function SetPageType_For_Single_Category() As String
        Dim strResult As String
        ' Takes the text before the first dot, lowered, without an "s_" prefix. "S_Help.aspx"
        ' gives "help". A name with no dot gives "404".
        If FileName.IndexOf(".") = -1 Then
            strResult = "404"
        ElseIf FileName.ToLower.StartsWith("s_") Then
            strResult = FileName.Substring(2, FileName.IndexOf(".") - 2).ToLower
        Else
            strResult = FileName.Substring(0, FileName.IndexOf(".")).ToLower
        End If
        Return strResult
    End Function

    Public Function SetPageType_For_SpecialAspxPages_Category() As String
        Dim strResult As String
        ' Takes the text before the first occurrence of the extension, lowered: "Default.aspx"
        ' gives "default".
        strResult = FileName.Substring(0, FileName.IndexOf(Me.GetExtension(FileName))).ToLower
        Return strResult
    End Function

    ''' <summary>
    ''' Maps a numeric result-type code to a page type. "1", "2", "3" and "5" have names; every
    ''' other value, empty included, gives "noresults".
    ''' </summary>
    Public Function ConvertResultTypeToPageType(ByVal result_type As String) As String
        Dim res As String
        If result_type = "0" Then
            res = "noresults"
        ElseIf result_type = "1" Then
            res = "product-prices"
        ElseIf result_type = "2" Then
            res = "offers"
        ElseIf result_type = "3" Then
            res = "products"
        ElseIf result_type = "5" Then
            res = "type5-categories"
        ElseIf result_type = "" Then
            res = "noresults"
        Else
            res = "noresults"
        End If
        Return res
    End Function
End Class
