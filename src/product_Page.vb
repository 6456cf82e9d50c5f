' Shows a single product whose XML a parent control places in Xml. SetXmlDataSource1 binds it
' unchanged, and SetViewType produces the view type chooser.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Xml
Imports System.Web

Public Class product_Page
    Inherits selvadorBaseControl

    Public Xml As String = ""
    Public FileName As String = (New BaseFunctions).GetFileName(Context.Request.Url.AbsolutePath)
    Public ViewType As String

    Public n As Integer = 1

    Public Function SetXmlDataSource1() As String

        SetXmlDataSource(Xml)

        SetXmlDataSource1 = ""

    End Function

    Public Function SetViewType(ByVal CategoryFormID As String, ByVal CategoryFormUrl As String) As String
        Dim hf As New HelpFunctions
        Dim bpp As New BasePathParser
        Dim vtc As ViewTypeChooser

        ' On the search page FileName is replaced by the category link built from the URL and ID,
        ' so the "~vt-" tag is read from that link and later reads of FileName see it too.
        If FileName.IndexOf("search.aspx") > -1 Then
            FileName = hf.CreateLinkFromUrl1AndBEFID(CategoryFormUrl, CategoryFormID)
        End If

        ' The view type is lowercased before the chooser gets it.
        ViewType = hf.SetGetViewType(Context, bpp.GetParameter(FileName, "~vt-", "~", "")).ToLower


        vtc = New ViewTypeChooser
        vtc.FileName = FileName
        vtc.ViewType = ViewType
        SetViewType = vtc.CreateViewTypeChooser()

    End Function

End Class
