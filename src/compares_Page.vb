''' <summary>
''' Binds the comparison XML that compare_Page assigns to Xml; that page also sets FileName and
''' NumberOfProducts.
''' </summary>
Public Class compares_Page
    Inherits selvadorBaseControl

    Public Xml As String = ""
    Public FileName As String = ""
    Public NumberOfProducts As Integer = 0

    Public Function SetXmlDataSource1() As String
        SetXmlDataSource(Xml)
        Return ""
    End Function

End Class
