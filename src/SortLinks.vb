Imports System.Web.UI.WebControls

Public Class SortLinks
    Inherits System.Web.UI.UserControl

    Private bf As New BaseFunctions
    Private bpp As New BasePathParser
    ''' <summary>
    ''' Computed from the request path when the control is created; the CategoryFormUrl setter may
    ''' replace it, and GetSortString builds every link from it.
    ''' </summary>
    Private fn As String = bf.GetFileName(Me.Context.Request.Url.AbsolutePath)
    ''' <summary>
    ''' Holds comma-separated key--value entries on input; the CategoryFormUrl setter replaces them
    ''' with the rendered HTML.
    ''' </summary>
    Public SortString As String
    Public DefaultSortType As String
    Public BeginString As String
    Public Divider As String
    Public EndString As String
    Public CategoryFormID As String = ""
    ''' <summary>
    ''' Setting this property does all the work: it parses SortString, may rebase fn on the given
    ''' URL, and then overwrites SortString with the link HTML. SortString, Divider, BeginString,
    ''' EndString and DefaultSortType must be assigned before it is set.
    ''' </summary>
    Public WriteOnly Property CategoryFormUrl() As String
        Set(ByVal Value As String)
            Dim Param As String
            Dim SortParams() As String

            Dim after_sort_arr As New Collections.SortedList

            SortParams = SortString.Split(",")
            For Each Param In SortParams
                ' Every entry must contain "--", or Substring gets a negative length.
                ' SortedList.Add throws on a repeated key, so keys must be unique. The list orders
                ' entries by the whole key, while the label shown later drops the key's first
                ' character.
                after_sort_arr.Add(Param.Substring(0, Param.IndexOf("--")), Param.Substring(Param.IndexOf("--") + 2))
            Next

            ' On search pages the links are built from the category URL passed in, tagged with ~b-
            ' when a category form ID is given, instead of from the current path.
            If fn.StartsWith("s~") Or fn.IndexOf("search.aspx") > -1 Then
                Dim sc As New scFunctions
                fn = sc.CreateLinkFromURL1(Value, "")
                If CategoryFormID <> "" Then fn = bpp.SetParameter(fn, "~b-", CategoryFormID)
            End If
            ' The ~i- page parameter is removed, so the sort links carry no page number.
            fn = bpp.RemoveParameter(fn, "~i-")
            SortString = GetSortString(after_sort_arr)
        End Set
    End Property
    ''' <summary>
    ''' Emits one link per entry, in key order. Within a value, a "d" makes the default order 2
    ''' instead of 1. An "n" renders the active entry without the arrow image. The value "10"
    ''' appears as a bold label with no link when it is not the active sort.
    ''' </summary>
    Public Function GetSortString(ByVal SortParams As Collections.SortedList) As String
        Dim Result As String
        Dim i As Integer
        Dim ParamName, ParamValue, NewParamValue, AdditionalHtmlAttr, key As String
        Dim Links As String
        ' The current sort and order are read from the ~s- and ~o- parameters of fn; when no sort
        ' is present, DefaultSortType is used.
        Dim current_value As String = bpp.GetParameter(fn, "~s-", "~", "")
        Dim reverse_order As String, current_order As String = bpp.GetParameter(fn, "~o-", "~", "")

        Dim n As String = vbCrLf

        If String.IsNullOrEmpty(current_value) Then current_value = DefaultSortType
        If Divider = "" Then Divider = "&nbsp;|&nbsp;"

        Links = BeginString
        For i = 0 To SortParams.Count - 1
            ParamName = SortParams.GetKey(i)
            ParamName = ParamName.Substring(1)
            ParamValue = SortParams.GetByIndex(i)
            NewParamValue = ""
            If ParamValue.IndexOf("d") > -1 Then
                ParamValue = ParamValue.Replace("d", "")
                NewParamValue = "2"
            Else
                NewParamValue = "1"
            End If

            key = ""
            If ParamValue.IndexOf("n") > -1 Then
                key = "no"
                ParamValue = ParamValue.Replace("n", "")
            End If

            ' Example: the value "pd" with ~s-p and no ~o- in the path. The "d" sets NewParamValue
            ' to 2, so reverse_order is 1, the image is sort2.gif, and the link asks for ~s-p with
            ' ~o-1.
            If ParamValue = current_value Then
                If Not String.IsNullOrEmpty(current_order) Then
                    NewParamValue = current_order
                End If
                If NewParamValue = "1" Then
                    reverse_order = "2"
                    AdditionalHtmlAttr = "Click to Sort High to Low"
                Else
                    reverse_order = "1"
                    AdditionalHtmlAttr = "Click to Sort Low to High"
                End If

                If String.IsNullOrEmpty(key) Then
                    'active sort link
                    Links = Links & "<b>" & ParamName & "</b>" & "&nbsp;<a href=" & """" & bpp.SetParameter(bpp.SetParameter(fn, "~s-", ParamValue), "~o-", reverse_order) & """" & "><img alt=" & """" & AdditionalHtmlAttr & """" & " src=images/" & Constans.Skin & "/sort" & NewParamValue & ".gif align=absmiddle border=0></a>" & Divider & n
                Else
                    Links = Links & "<b>" & ParamName & "</b>" & "&nbsp;<a href=" & """" & bpp.SetParameter(bpp.SetParameter(fn, "~s-", ParamValue), "~o-", reverse_order) & """" & "></a>" & Divider & n
                End If
            Else
                If ParamValue = "10" Then
                    Links = Links & "<b>" & ParamName & "</b>" & Divider & n
                Else
                    ' An inactive link requests that entry's default order, with a title
                    ' describing that order.
                    If NewParamValue = "1" Then
                        AdditionalHtmlAttr = "Click to Sort Low to High"
                    Else
                        AdditionalHtmlAttr = "Click to Sort High to Low"
                    End If
                    Links = Links & "<a href=""" & bpp.SetParameter(bpp.SetParameter(fn, "~s-", ParamValue), "~o-", NewParamValue) & """" & " title=""" & AdditionalHtmlAttr & """>" & ParamName & "</a>" & Divider & n
                End If
            End If
        Next
        ' Trims the last Divider plus the two-character vbCrLf after it before adding EndString.
        Result = Links.Substring(0, Links.Length - (Divider.Length + 2)) & EndString & n
        Return Result
    End Function


End Class
