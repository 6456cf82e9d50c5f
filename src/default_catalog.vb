Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.Security

Partial Public Class default_catalog
    Inherits selvadorBaseControl
    Public i As Integer = 0
    Public k As Integer = 0

    ''' <summary>
    ''' Fetches XML from the inherited APIurl with "/ty-2" appended and hands it to
    ''' SetXmlDataSource. It returns an empty string for use in markup.
    ''' </summary>
    Function SetXmlDataSource1() As String
        Dim bf As New BaseFunctions
        Dim sXml As String = bf.GetHtml(APIurl & "/ty-2")
        SetXmlDataSource(sXml)
        Return ""
    End Function
End Class
