Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class compare_Page
    Inherits System.Web.UI.UserControl
    ' 0     не туда попали
    ' 1     сравнение цен
    ' 2     список офферов
    ' 3     карточка товара
    ' 4     список товаров
    ' 5     категории из 5 типа
    ' 555   доступ запрещен
    ' 666   no results

    Public Xml As String = ""
    ''' <summary>
    ''' Set from the API response by GetXml; New uses it to pick which skin control to load.
    ''' </summary>
    Public ResultType As String = "0"
    Public FileName As String
    Public NumberOfProducts As Integer = 0
    ''' <summary>
    ''' Builds the API request from the current URL. Product IDs come either from
    ''' "pid-&lt;id&gt;=on" pairs in a compare.* query string or from the ~pi- path parameter, and
    ''' are joined with dashes. It then fetches the XML, reads its result type and counts the IDs.
    ''' </summary>
    Sub GetXml()

        Dim bf As New BaseFunctions
        Dim bpp As New BasePathParser
        Dim compare_ApiUrl As String

        FileName = Me.Context.Request.Url.AbsoluteUri

        Dim scf As New scFunctions
        compare_ApiUrl = scf.GetApiUrl

        Dim xml_ids As String = ""
        Dim i As Integer


        'First compare.aspx
        If FileName.ToLower.IndexOf("compare.") > -1 Then
            If FileName.IndexOf("?") > -1 Then
                FileName = FileName.Substring(FileName.IndexOf("?") + 1)
                Dim b As Integer
                i = FileName.IndexOf("pid-")
                b = 0
                ' Each pass reads from just after "pid-" up to the next "=on"; the query
                ' pid-12=on&pid-34=on yields "12-34-", which is trimmed to "12-34" below. A "pid-"
                ' with no later "=on" ends the loop.
                Do While i > -1
                    i = i + 4
                    b = FileName.IndexOf("=on", i)
                    If b = -1 Then Exit Do
                    xml_ids = xml_ids & FileName.Substring(i, b - i) & "-"
                    i = FileName.IndexOf("pid-", b)
                Loop
                If xml_ids <> "" Then
                    xml_ids = xml_ids.Substring(0, xml_ids.Length - 1)
                End If
            End If
        Else
            xml_ids = bpp.GetParameter(FileName, "~pi-", "~", "")
        End If

        ' The IDs follow /SF-2/PID-; the page size comes from ~nm- or else the ResultsPerPage
        ' setting.
        compare_ApiUrl = compare_ApiUrl & bf.AddIfNotEmpty("/SF-2/PID-", xml_ids, "")
        compare_ApiUrl = compare_ApiUrl & bf.AddIfNotEmpty("/NM-", bpp.GetParameter(FileName, "~nm-", "~", ""), ConfigurationManager.AppSettings("ResultsPerPage"))

        ' FileName is rewritten into the ~pi- path form, so the comparison control gets the same
        ' link whichever input style was used.
        FileName = "x~pi-" & xml_ids & Constans.Ext

        Xml = bf.GetHtml(compare_ApiUrl)

        Dim hf As New HelpFunctions
        ResultType = hf.GetResultType(Xml)

        ' Counts dashes, reusing i as the search position. For "12-34-56" the count is 2, and the
        ' line below makes it 3. A single ID has no dash, so the count stays 0.
        For i = 0 To Integer.MaxValue
            i = xml_ids.IndexOf("-", i)
            If i > -1 Then
                NumberOfProducts = NumberOfProducts + 1
            Else
                Exit For
            End If
        Next

        If NumberOfProducts > 0 Then NumberOfProducts = NumberOfProducts + 1

    End Sub
    ''' <summary>
    ''' GetXml has to run first, because Xml, ResultType and NumberOfProducts decide which skin
    ''' control gets loaded; an empty response adds no control at all.
    ''' </summary>
    Sub New()
        GetXml()
        If Not String.IsNullOrEmpty(Xml) Then
            Dim SkinID As String = ConfigurationManager.AppSettings("SkinID")

            If ResultType = "0" Then
                Dim RePage As noresults_Page = Me.LoadControl(SkinID & "/noresults.ascx")
                RePage.Xml = Xml
                Me.Controls.Add(RePage)
            ElseIf ResultType = "1" Then
                Dim RePage As ProductPrices_Page = Me.LoadControl(SkinID & "/product-prices.ascx")
                RePage.Xml = Xml
                Me.Controls.Add(RePage)
            ElseIf ResultType = "2" Then
                Dim RePage As offer_Page = Me.LoadControl(SkinID & "/offers.ascx")
                RePage.Xml = Xml
                Me.Controls.Add(RePage)
            ElseIf ResultType = "3" Then
                ' A type 3 result with fewer than two counted products (0 for a single ID) shows
                ' one product's details. Two or more go to the comparison control, which also
                ' receives FileName and the count.
                If NumberOfProducts < 2 Then
                    Dim RePage As productInfo_Page = Me.LoadControl(SkinID & "/product-info.ascx")
                    RePage.Xml = Xml
                    Me.Controls.Add(RePage)
                Else
                    Dim RePage As compares_Page = Me.LoadControl(SkinID & "/compares.ascx")
                    RePage.Xml = Xml
                    RePage.FileName = FileName
                    RePage.NumberOfProducts = NumberOfProducts
                    Me.Controls.Add(RePage)
                End If
            ElseIf ResultType = "5" Then
                Dim RePage As type5Categories_Page = Me.LoadControl(SkinID & "/type5-categories.ascx")
                RePage.Xml = Xml
                Me.Controls.Add(RePage)
            Else
                ' Every result type not handled above, such as 4, 555 or 666, loads the 404
                ' control.
                Dim c As Control = Me.LoadControl(SkinID & "/404.ascx")
                Me.Controls.Add(c)
            End If
        End If
    End Sub


End Class
