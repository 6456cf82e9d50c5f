Option Explicit On

Imports System
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class NavString
    Inherits System.Web.UI.UserControl

    Dim bf As New BaseFunctions
    Dim bpp As New BasePathParser

    ''' <summary>
    ''' File name of the requested URL. Generated links are compared with it to decide whether a
    ''' crumb is the current page and should be plain text.
    ''' </summary>
    Dim fn As String = bf.GetFileName(Context.Request.Url.AbsolutePath)
    ''' <summary>
    ''' Collects attribute values joined by "-" across successive attribute crumbs, so each crumb
    ''' links to all attributes up to itself.
    ''' </summary>
    Dim bcUrlValue As String = ""
    ''' <summary>
    ''' Filled by CreateNavStringFromBreadCrumbs and appended by GetCategoryNavigation, so the
    ''' crumbs must be added before the navigation is built.
    ''' </summary>
    Public NavStringFromBreadCrumbs As String = ""
    Public a As String = ""
    Public HomePageName As String = "Home"

    Public top_level_form_id As String
    Public top_level_form_name As String
    Public parent_form_id As String
    Public parent_form_name As String
    Public form_id As String
    Public form_name As String
    Public form_url As String

    Public result_type As String
    Public result_phrase As String
    Public domain_title As String

    ''' <summary>
    ''' Stores the category and page values used by both navigation methods, so it must run before
    ''' them. form_id also feeds the term links. It returns an empty string so a render expression
    ''' outputs nothing.
    ''' </summary>
    Public Function SetVars(ByVal _top_level_form_id As String, ByVal _top_level_form_name As String, _
                            ByVal _parent_form_id As String, ByVal _parent_form_name As String, ByVal _form_id As String, _
                            ByVal _form_name As String, ByVal _form_url As String, ByVal _result_type As String, _
                            ByVal _result_phrase As String, ByVal _domain_title As String) As String
        top_level_form_id = _top_level_form_id
        top_level_form_name = _top_level_form_name
        parent_form_id = _parent_form_id
        parent_form_name = _parent_form_name
        form_id = _form_id
        form_name = _form_name
        form_url = _form_url

        result_type = _result_type
        result_phrase = _result_phrase
        domain_title = _domain_title
        Return ""
    End Function

    ''' <summary>
    ''' Builds the trail Home &gt; top category &gt; parent &gt; form &gt; breadcrumbs, then adds a
    ''' suffix chosen by page type.
    ''' </summary>
    Public Function GetCategoryNavigation() As String
        Dim ns1 As String
        ns1 = "<a href=default" & Constans.Ext & ">" & HomePageName & "</a>"

        If Not String.IsNullOrEmpty(top_level_form_name) Then
            ns1 &= "&nbsp;>&nbsp;<a href=""d~c-" & bf.Csu(top_level_form_name) & "~b-" & top_level_form_id & Constans.Ext & """>" & top_level_form_name & "</a>"
        End If
        ' The parent is skipped when its name equals the top-level name, which avoids a duplicate
        ' crumb.
        If Not String.IsNullOrEmpty(parent_form_name) AndAlso parent_form_name <> top_level_form_name Then
            ns1 &= "&nbsp;>&nbsp;<a href=""d~c-" & bf.Csu(parent_form_name) & "~b-" & parent_form_id & Constans.Ext & """>" & parent_form_name & "</a>"
        End If

        If Not String.IsNullOrEmpty(form_name) Then
            Dim hf As New HelpFunctions
            Dim formLink = hf.CreateLinkFromUrl1AndTitleWithoutKeywords(form_url, form_name, form_id)
            ' The form crumb is plain text when its link equals the current file name (ignoring
            ' case), or when both share the same ~b- value and the current URL has no ~q- or ~a-.
            ' For example, a current URL carrying ~b-12~a-5 keeps the form linked.
            If formLink.ToLower = fn.ToLower Or _
                (bpp.GetParameter(formLink, "~b-", "~", "") = bpp.GetParameter(fn, "~b-", "~", "") And bpp.GetParameter(fn, "~q-", "~", "") = "" And bpp.GetParameter(fn, "~a-", "~", "") = "") Then
                ns1 &= "&nbsp;>&nbsp;" & form_name
            Else
                ns1 &= "&nbsp;>&nbsp;<a href=""" & formLink & """>" & form_name & "</a>"
            End If
        End If

        ns1 &= NavStringFromBreadCrumbs

        Dim ptpp As New PageTypePathParser(fn)
        Dim fpt = ptpp.PageType

        ' Search pages have no page type of their own, so the type comes from result_type.
        If fpt = "search" Or fpt = "oldsearch" Then
            fpt = ptpp.ConvertResultTypeToPageType(result_type)
        End If

        If fpt = "product-prices" Or fpt = "product-info" Or fpt = "reviews" Or fpt = "full-description" Then
            If domain_title <> "" Then
                ' Only this value is HTML-encoded before output.
                ns1 &= "&nbsp;>&nbsp;" & HttpUtility.HtmlEncode(domain_title)
            End If
            If fpt = "product-prices" Then
                ns1 &= "&nbsp;>&nbsp;<span style='font-weight:normal'>Compare prices</span>"
            End If
            If fpt = "product-info" Then
                ns1 &= "&nbsp;>&nbsp;<span style='font-weight:normal'>Product Details</span>"
            End If
            If fpt = "reviews" Then
                ns1 &= "&nbsp;>&nbsp;<span style='font-weight:normal'>User Reviews</span>"
            End If

            If fpt = "full-description" Then
                ns1 &= "&nbsp;>&nbsp;<span style='font-weight:normal'>Product Description</span>"
            End If
        End If

        If fpt = "type5-categories" Then
            If result_phrase <> "" Then
                ' Replaces the whole trail built so far, linking home through the absolute
                ' FirstDomain.
                ns1 = "<a href=" & Constans.FirstDomain & "default" & Constans.Ext & ">Home</a>&nbsp;>&nbsp;" & result_phrase
            End If
        End If

        If fpt = "compare" Then
            ns1 &= "&nbsp;>&nbsp;Compare features"
        End If

        Return ns1
    End Function

    ''' <summary>
    ''' Call once per breadcrumb, in order. Each call appends one crumb to NavStringFromBreadCrumbs
    ''' and returns an empty string.
    ''' </summary>
    Public Function CreateNavStringFromBreadCrumbs(ByVal bType As String, _
                                                           ByVal searchPhrase As String, _
                                                           ByVal resultPhrase As String, _
                                                           ByVal urlValue As String, _
                                                           ByVal displayValue As String _
                                                           ) As String

        If bType = "term" Then
            ' Spaces become underscores, matching the phrase form in file names.
            Dim termLink = "s~q-" & resultPhrase.Replace(" ", "_") & bf.AddIfNotEmpty("~b-", form_id, "") & Constans.Ext
            Dim isPhrasePage As Boolean = (fn.ToLower = "s~q-" & searchPhrase.Replace(" ", "_") & Constans.Ext)

            ' Since a URL without ~a- always gives plain text, the term is linked only on pages
            ' that also carry attributes. For example, "s~q-red_shoes~a-5.aspx" links to the term
            ' page.
            If isPhrasePage Or fn.ToLower = "s~q-" & searchPhrase.Replace(" ", "_") & "~b-" & form_id & Constans.Ext Or _
                bpp.GetParameter(fn, "~a-", "~", "") = "" Or fn.ToLower = "search.aspx" Then
                NavStringFromBreadCrumbs &= "&nbsp;>&nbsp;" & resultPhrase
            Else
                NavStringFromBreadCrumbs &= "&nbsp;>&nbsp;<a href=" & termLink & ">" & resultPhrase & "</a>"
            End If
        End If

        If bType = "attribute" Then
            ' Values "5" then "9" give "5" then "5-9". The second crumb therefore links to the
            ' current URL with ~a- set to "5-9", and becomes plain text if that equals the current
            ' file.
            If bcUrlValue <> "" Then
                bcUrlValue &= "-"
            End If
            bcUrlValue &= urlValue

            Dim attributeLink As String = bpp.SetParameter(fn, "~a-", bcUrlValue)
            If fn.ToLower = attributeLink.ToLower Then
                NavStringFromBreadCrumbs &= "&nbsp;>&nbsp;" & displayValue
            Else
                NavStringFromBreadCrumbs &= "&nbsp;>&nbsp;<a href=""" & attributeLink & """>" & displayValue & "</a>"
            End If
        End If
        Return ""
    End Function


End Class
