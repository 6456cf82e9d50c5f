Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml

Public Class LogoSearchBox
    Inherits System.Web.UI.UserControl

    Public Function SetXmlDataSource1() As String
        Dim bf As New BaseFunctions
        Dim xml As String = ""

        ' The file is chosen per culture, in upper case, so the culture "uk" reads
        ' MenuBarCategories_UK.xml.
        Dim filename As String = Me.Context.Server.MapPath("App_Data/MenuBarCategories_" & Constans.CurrentCulture.ToUpper & ".xml")
        If System.IO.File.Exists(filename) Then
            xml = bf.ReadFile(filename)
        Else
            ' When the file is missing, a single Home category is bound whose display name
            ' contains the missing path, so the repeater still shows one entry.
            xml = "<?xml version=""1.0"" ?><dsp ver=""2.0"" mode=""taxonomy""><result type=""0""><categories><category><name>Home</name><displayName>File '" & filename & "' Not Found</displayName><url>default</url></category></categories></result></dsp>"
        End If


        Dim oXml As XmlDocument = New XmlDocument()
        oXml.LoadXml(xml)
        Dim oRoot As XmlElement = oXml.DocumentElement
        ' descendant::category matches category elements at any depth below the root, in document
        ' order.
        Dim list As XmlNodeList = oRoot.SelectNodes("descendant::category")

        ' The repeater is looked up by its ID; if the markup has no MenuBarRepeater, the list is
        ' built but nothing is bound.
        Dim ctrl As Control = Me.FindControl("MenuBarRepeater")
        If Not ctrl Is Nothing Then
            DirectCast(ctrl, Repeater).DataSource = list
            DirectCast(ctrl, Repeater).DataBind()
        End If

        Return ""
    End Function


End Class
