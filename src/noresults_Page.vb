Imports System.Web.UI.WebControls
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization

Public Class noresults_Page
    Inherits selvadorBaseControl

    Public Xml As String = ""

    ''' <summary>
    ''' Binds whatever XML the loading page assigned to Xml, without fetching anything itself.
    ''' </summary>
    Public Function SetXmlDataSource1() As String
        SetXmlDataSource(Xml)
        Return ""
    End Function

End Class
