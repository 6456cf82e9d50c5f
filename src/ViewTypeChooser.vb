''' <summary>
''' Builds the HTML for the view-type switcher from the comma-separated names in ViewTypesString,
''' which defaults to List, Grid and Text when empty. A name matching ViewType gets a grey "_n" icon
''' and plain text. Every other name gets an "_a" icon and a label, each linked to FileName with
''' ~vt- set to the lowercased name. ViewType is compared against the lowercased name, so it must be
''' given in lowercase for the current entry to be marked.
''' </summary>
Public Class ViewTypeChooser
    Public ViewTypesString As String
    Public FileName As String = ""
    Public ViewType As String
    Public Function CreateViewTypeChooser() As String
        If String.IsNullOrEmpty(ViewTypesString) Then
            ViewTypesString = "List,Grid,Text"
        End If

        Dim vt, vt_link As String
        Dim bpp As New BasePathParser
        Dim ViewTypesHtml As String = "&nbsp;<b>View</b>:&nbsp;"
        Dim vts() As String = ViewTypesString.Split(",")
        Dim ViewTypeItem As String

        For Each ViewTypeItem In vts
            If ViewType = ViewTypeItem.ToLower Then
                'active view type
                ViewTypesHtml = ViewTypesHtml & "<img alt=" & """" & ViewTypeItem & """" & " src=" & """" & "images/" & Constans.Skin & "/view_" & ViewTypeItem.ToLower & "_n.gif" & """" & " border=0>&nbsp;<font color=#666666>" & ViewTypeItem & "</font>" & "&nbsp;&nbsp;"
            Else
                vt_link = "<a href=""" & bpp.SetParameter(FileName, "~vt-", ViewTypeItem.ToLower) & """>"
                vt = "<img alt=" & """" & ViewTypeItem & """" & " src=" & """" & "images/" & Constans.Skin & "/view_" & ViewTypeItem.ToLower & "_a.gif" & """" & " border=0>"
                ' The icon and the label get separate anchors that share the same href.
                ViewTypesHtml = ViewTypesHtml & vt_link & vt & "</a>&nbsp;" & vt_link & ViewTypeItem & "</a>&nbsp;&nbsp;"
            End If
        Next
        Return ViewTypesHtml
    End Function
End Class
