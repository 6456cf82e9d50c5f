Imports System.Configuration
Imports System.Web.UI.WebControls

Public Class pagination_mini
    Inherits System.Web.UI.UserControl

    Private _TotalMatches As String
    Public PageNum As String
    Public BeginWord As String = ""
    Public BeginNum As String = ""
    Public EndNum As String = ""
    Public TotalPages As String = ""

    ''' <summary>
    ''' Setting TotalMatches fills PageNum, BeginNum, EndNum and TotalPages from the count, the ~i-
    ''' page and the ResultsPerPage setting; an empty value or "0" leaves them untouched.
    ''' </summary>
    Public Property TotalMatches() As String
        Get
            Return _TotalMatches
        End Get
        Set(ByVal Value As String)
            _TotalMatches = Value
            If _TotalMatches <> "" And _TotalMatches <> "0" Then


                Dim bf As New BaseFunctions
                Dim bpp As New BasePathParser
                Dim FileName As String = bf.GetFileName(Me.Context.Request.Url.AbsolutePath)
                Dim TM, page_number, ResultsPerPage As Integer
                PageNum = bpp.GetParameter(FileName, "~i-", "~", "1")
                TM = CType(_TotalMatches, Integer)
                page_number = CType(PageNum, Integer)
                ResultsPerPage = CType(ConfigurationManager.AppSettings("ResultsPerPage"), Integer)


                ' Example with 45 matches, 20 per page, on page 3: BeginNum is 41, EndNum is 45
                ' because 60 exceeds 45, and TotalPages is (45-1)\20+1 = 3.
                If TM > ResultsPerPage Then
                    BeginNum = CType((page_number - 1) * ResultsPerPage + 1, String)
                    If page_number * ResultsPerPage <= TM Then EndNum = CType(page_number * ResultsPerPage, String) Else EndNum = _TotalMatches
                    TotalPages = CType((TM - 1) \ ResultsPerPage + 1, String)
                Else
                    BeginNum = "1"
                    EndNum = _TotalMatches
                End If
            End If
        End Set
    End Property
End Class
