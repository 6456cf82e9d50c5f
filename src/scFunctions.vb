' Turns long query-style addresses into short page names of the form read by PageTypePathParser,
' and builds the base address for the remote API. CreateLinkFromURL1 checks for each path marker
' in turn and pulls out category, keyword and attribute parts with BasePathParser and
' BaseFunctions. It assembles "~"-separated segments under an m~, d~, o~, s~ or p~ prefix, then
' appends Constans.Ext. GetApiUrl depends on Constans.CurrentCulture, which vPage sets lowercased
' on each request.
Imports System
Imports System.Web
Imports System.Web.Mail

Public Class scFunctions

#Region " Create SEO Links "
    Function CreateLinkFromURL1(ByVal Url1 As String, Optional ByVal dnAtrsFromBreadCrumbs As String = "") As String
        If String.IsNullOrEmpty(Url1) Then Return ""
        Dim Link As String = ""
        Dim PP As New BasePathParser
        Dim bf As New BaseFunctions
#Region " Product Results "
        If Url1.IndexOf("/xPP-") > -1 Then
            Dim DP As String = PP.GetParameter(Url1, "~KW-", "", "")
            If String.IsNullOrEmpty(DP) Then DP = PP.GetParameter(Url1, "~kworg-", "", "")
            If String.IsNullOrEmpty(DP) Then DP = PP.GetParameter(Url1, "~kworg-", "~", "")
            ' These parameters are removed before bc, dnAtrs and all are read, so those reads see
            ' the address without them.
            Url1 = PP.RemoveParameter(Url1, "~linkin_id-")
            Url1 = PP.RemoveParameter(Url1, "~DMT-")
            Url1 = PP.RemoveParameter(Url1, "~BEFID-")
            Url1 = PP.RemoveParameter(Url1, "~KW-")
            Url1 = PP.RemoveParameter(Url1, "~kworg-")
            Url1 = PP.RemoveParameter(Url1, "~VK-")
            Dim bc As String = bf.vSubString(Url1, "/xPP-", "-")
            If DP = "" Then DP = bf.vSubString(Url1, bc & "-", "-")
            Dim dnAtrs As String = bf.vSubString(Url1, "-" & DP & "-", "~")
            Dim all As String = bf.vSubString(Url1, "~all-", "~")
            ' With bc "5", DP "tv", breadcrumb attributes "b1" and no other attributes, the result
            ' so far is "m~c-5~q-tv~a-b1". Breadcrumb attributes come before those found in the
            ' address.
            Link = "m~c-" + bc
            If Not String.IsNullOrEmpty(DP) Then
                Link &= "~q-" + DP.Replace("%20", "_")
            End If
            If dnAtrs <> "" Or dnAtrsFromBreadCrumbs <> "" Then
                Link += "~a-"
            End If
            If dnAtrsFromBreadCrumbs <> "" Then
                Link += dnAtrsFromBreadCrumbs
            End If
            If dnAtrs <> "" Then
                Link += dnAtrs
            End If
            If all <> "" Then
                Link &= ("~sa-" + all)
            End If
        End If
#End Region
#Region " Category Results "
        If Url1.IndexOf("/xCH-") > -1 Then
            Dim bc As String = bf.vSubString(Url1, "/xCH-", "~")
            ' Unlike the other blocks, this one appends to Link instead of replacing it.
            Link &= "d~c-" + bc
        End If
#End Region
#Region " Offer Results "
        If Url1.IndexOf("/xDN-") > -1 Then
            Dim DP As String = PP.GetParameter(Url1, "~KW-", "", "")
            If String.IsNullOrEmpty(DP) Then DP = PP.GetParameter(Url1, "~kworg-", "", "")
            If String.IsNullOrEmpty(DP) Then DP = PP.GetParameter(Url1, "~kworg-", "~", "")
            Url1 = PP.RemoveParameter(Url1, "~linkin_id-")
            Url1 = PP.RemoveParameter(Url1, "~DMT-")
            Url1 = PP.RemoveParameter(Url1, "~FD-")
            Url1 = PP.RemoveParameter(Url1, "~act_kw-")
            Url1 = PP.RemoveParameter(Url1, "~KW-")
            Url1 = PP.RemoveParameter(Url1, "~kworg-")
            Url1 = PP.RemoveParameter(Url1, "~VK-")
            Dim bc As String = bf.vSubString(Url1, "/xDN-", "-")
            If DP = "" Then DP = bf.vSubString(Url1, bc & "-", "-")
            Dim dnAtrs As String = bf.vSubString(Url1, "-" & DP & "-", "~")
            Dim all As String = bf.vSubString(Url1, "~all-", "~")
            Link = "o~c-" + bc
            If Not String.IsNullOrEmpty(DP) Then
                Link &= "~q-" + DP.Replace("%20", "_")
            End If
            If dnAtrs <> "" Or dnAtrsFromBreadCrumbs <> "" Then
                Link += "~a-"
            End If
            If dnAtrsFromBreadCrumbs <> "" Then
                Link += dnAtrsFromBreadCrumbs
            End If
            If dnAtrs <> "" Then
                Link += dnAtrs
            End If
            If all <> "" Then
                Link &= ("~sa-" + all)
            End If
        End If
#End Region
#Region " Search Results "
        If Url1.IndexOf("/xFS?") > -1 Then
            ' KW is read only when it directly follows "?". FN falls back to the HTML-encoded
            ' "&amp;" form.
            Dim KW As String = bf.vSubString(Url1, "?KW=", "&")
            Dim FN As String = bf.vSubString(Url1, "&FN=", "&")
            If FN = "" Then FN = bf.vSubString(Url1, "&amp;FN=", "&amp;")
            ' For KW "tv" and FN "5", this gives "s~q-tv~c-5".
            Link = "s~q-" + KW + "~c-" + FN
        End If
#End Region
#Region " Product "
        If Url1.IndexOf("/xPC-") > -1 Then
            Dim PD As String = bf.vSubString(Url1, "~PD-", "~")
            Link = "p~p-" + PD
        End If
#End Region
        ' "%26" becomes the word "and" after Csu runs, before Constans.Ext is appended.
        Link = bf.Csu(Link).Replace("%26", "and")

        Return Link + Constans.Ext
    End Function
#End Region

#Region " Main "
    Public Function GetApiUrl() As String
        Dim ApiRef As String, LinkInId As String
        ' CurrentCulture is stored lowercased by vPage, so "uk" matches the setting in any case.
        ' Every other culture gets the default address and id.
        If Constans.CurrentCulture = "uk" Then
            LinkInId = "YOUR_UK_LINKIN_ID"
            ApiRef = "http://demo.uk.api.shopping.com/scripts/GSIsapiExt.dll/"
        Else
            LinkInId = "YOUR_LINKIN_ID"
            ApiRef = "http://api.shopping.com/scripts/GSIsapiExt.dll/"
        End If
        GetApiUrl = ApiRef & "linkin_id-" & LinkInId
    End Function
#End Region

End Class
