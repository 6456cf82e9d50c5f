' A table row that opens a tbody with the given id in place of a row tag and writes no closing
' tag. myRowEnd supplies the matching "</tbody>".
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class myRow : Inherits TableRow
    Private _ID As String
    Public Sub New(ByVal ID As String)
        _ID = ID
    End Sub
    Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.Write("<tbody id=" & _ID & ">")
    End Sub
    Public Overrides Sub RenderEndTag(ByVal writer As System.Web.UI.HtmlTextWriter)
    End Sub
End Class
