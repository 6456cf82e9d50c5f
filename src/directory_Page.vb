Imports System.Web.UI.WebControls

Public Class directory_Page
    Inherits selvadorBaseControl

    Public Function SetXmlDataSource1() As String
        Dim bf As New BaseFunctions
        Dim bpp As New BasePathParser
        Dim fn As String
        Dim xml As String

        fn = bf.GetFileName(Me.Context.Request.Url.AbsolutePath)
        ' Appends to APIurl itself rather than to a local copy, so each call adds /ty-2 and the
        ' /BEFID- segment taken from ~b- again.
        APIurl = APIurl & "/ty-2"
        APIurl = APIurl & bf.AddIfNotEmpty("/BEFID-", bpp.GetParameter(fn, "~b-", "~", ""), "")
        xml = bf.GetHtml(APIurl)
        SetXmlDataSource(xml)
        Return ""
    End Function

End Class
