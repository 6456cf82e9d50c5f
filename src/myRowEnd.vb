' Renders "</tbody>" in place of a row's opening tag and nothing as its end tag, closing a group
' that myRow opened.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class myRowEnd : Inherits TableRow
    Public Sub New()
    End Sub
    Public Overrides Sub RenderBeginTag(ByVal writer As System.Web.UI.HtmlTextWriter)
        writer.Write("</tbody>")
    End Sub
    Public Overrides Sub RenderEndTag(ByVal writer As System.Web.UI.HtmlTextWriter)
    End Sub
End Class
