Imports System.Web.UI.WebControls
Imports System.Xml

Public Class DefaultTopProducts
    Inherits selvadorBaseControl

    Public BEFID As String = ""
    Public Disp As String = "block"
    Public CompareIDs As String = ""

    Public Function SetXmlDataSource1() As String
        Dim bf As New BaseFunctions
        Dim xml As String = ""
        ' BEFID selects which cached file under App_Data is read, so it has to be set before this
        ' is called.
        Dim filename As String = Me.Context.Server.MapPath("App_Data/" & BEFID & ".xml")
        If System.IO.File.Exists(filename) Then
            xml = bf.ReadFile(filename)
        Else
            ' When no file exists, an empty result of type 0 is bound instead, so the control
            ' still renders, just with no items.
            xml = "<?xml version=""1.0"" ?><dsp ver=""2.0"" mode=""taxonomy""><result type=""0""></result></dsp>"
        End If
        SetXmlDataSource(xml)
        Return ""
    End Function

    Public Function AddToCompare(ByVal ProductID As String) As String
        ' Each call appends a dash and then the ID, so adding 12 and then 34 gives "-12-34", with
        ' the leading dash included.
        CompareIDs = CompareIDs & "-" & ProductID
        Return ""
    End Function

End Class
