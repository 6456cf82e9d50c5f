Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Xml

''' <summary>
''' Base for controls bound to service XML. Each instance starts APIurl at the service base, and
''' subclasses append to it.
''' </summary>
Public Class selvadorBaseControl
    Inherits UserControl

    Public APIurl As String = (New scFunctions).GetApiUrl

    Public Function CreateUrl(ByVal BEFID As String, ByVal Url1 As String) As String

        Dim scf As New scFunctions
        Dim sTempUrl As String

        sTempUrl = scf.CreateLinkFromURL1(Url1, "")

        Dim bpp As New BasePathParser

        ' Sets "~b-" to the given BEFID on a link built from Url1.
        CreateUrl = bpp.SetParameter(sTempUrl, "~b-", BEFID)
    End Function

    Public Sub SetXmlDataSource(ByVal _Xml As String)

        ' An empty result of type "0" is bound instead of an empty string.
        If String.IsNullOrEmpty(_Xml) Then

            _Xml = "<?xml version=""1.0"" ?><dsp ver=""2.0"" mode=""taxonomy""><result type=""0"" search-category=""0"" search-domain=""""></result></dsp>"

        End If

        ' Relies on the markup id "XmlDataSource1". When it is missing, nothing is bound and no
        ' error is raised. Replacing Data rebinds the repeater bound to it by DataSourceID
        ' ("MyRepeater"), once; a second DataBind here would run its item templates twice.
        Dim Xds As Control = FindControl("XmlDataSource1")

        If Not Xds Is Nothing Then
            DirectCast(Xds, XmlDataSource).EnableCaching = False
            DirectCast(Xds, XmlDataSource).Data = _Xml
        End If
    End Sub

End Class
