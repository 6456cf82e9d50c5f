Option Explicit On
Imports System
Imports System.Web

Public Class Amazon
    ''' <summary>
    ''' Created once in the constructor; both ID conversion methods depend on it.
    ''' </summary>
    Dim hf As HelpFunctions
    Sub New()
        hf = New HelpFunctions()
    End Sub
    ''' <summary>
    ''' Takes the text between "~ai-" and the next "~" in FileName. DoConvert 1 returns it as found,
    ''' and any other value passes it through ConvertAmazonIDBack. A null or empty result is
    ''' returned unchanged.
    ''' </summary>
    Function GetAmazonItemIDFromUrl(ByVal FileName As String, Optional ByVal DoConvert As Integer = 1) As String
        Dim bpp As New BasePathParser()
        Dim sAmazonItemID As String = bpp.GetParameter(FileName, "~ai-", "~", "")
        If Not String.IsNullOrEmpty(sAmazonItemID) Then
            If DoConvert = 1 Then
                Return sAmazonItemID
            Else
                Return ConvertAmazonIDBack(sAmazonItemID)
            End If
        End If
        Return sAmazonItemID
    End Function
    ''' <summary>
    ''' Finds the item ID stored for PID in App_Data/AmazonReviews/&lt;BEFID&gt;.xml under
    ''' Constans.LocalPath, and returns an empty string when the path is rejected or nothing
    ''' matches. Here DoConvert 1 converts the ID, which is the reverse of GetAmazonItemIDFromUrl's
    ''' default.
    ''' </summary>
    Function GetAmazonItemIDFromDB(ByVal BEFID As String, ByVal PID As String, Optional ByVal DoConvert As Integer = 1) As String
        Dim sbf As New BaseFunctions
        Dim sAmazonItemID As String = ""
        Dim reviewsFolder As String = Constans.LocalPath & "/App_Data/AmazonReviews/"
        Dim reviewsFile As String = reviewsFolder & BEFID & ".xml"
        Dim xmlDoc As String = ""
        ' A BEFID such as "../x" resolves outside the reviews folder, so nothing is read and the
        ' result stays empty.
        If IsInsideFolder(reviewsFolder, reviewsFile) Then
            xmlDoc = sbf.ReadFile(reviewsFile)
        End If
        If Not String.IsNullOrEmpty(xmlDoc) Then
            Dim doc As New Xml.XmlDocument
            ' Malformed XML makes LoadXml throw, and this method does not catch it.
            doc.LoadXml(xmlDoc)
            Dim root As Xml.XmlNode = doc.DocumentElement
            Dim n As Xml.XmlNode = Nothing
            If Not root Is Nothing Then
                ' Selects the first p element anywhere under the root whose i attribute equals
                ' PID; its a attribute holds the ID.
                n = root.SelectSingleNode("descendant::p[@i=" & XPathLiteral(PID) & "]")
            Else
                n = Nothing
            End If
            If Not n Is Nothing Then
                sAmazonItemID = n.Attributes("a").InnerText
            End If
        End If
        If Not String.IsNullOrEmpty(sAmazonItemID) Then
            If DoConvert = 1 Then
                sAmazonItemID = ConvertAmazonID(sAmazonItemID)
            End If
        End If
        Return sAmazonItemID
    End Function
    Function ConvertAmazonID(ByVal ID As String) As String
        ID = ID.Replace("B000", "5%")
        Return hf.ChangeSymbols(ID)
    End Function
    ''' <summary>
    ''' Applies ConvertAmazonID's two steps in reverse order.
    ''' </summary>
    Function ConvertAmazonIDBack(ByVal ID As String) As String
        ID = hf.ChangeSymbols(ID)
        ID = ID.Replace("5%", "B000")
        Return ID
    End Function
    ''' <summary>
    ''' Returns an empty string unless both the AmazonApiUrl and AWSAccessKeyId settings are set.
    ''' Each part is appended with "&amp;", so the configured URL must already contain its query
    ''' start. With the defaults and ItemId X, the URL ends in
    ''' "&amp;Operation=ItemLookup&amp;ItemId=X&amp;ResponseGroup=Large&amp;ReviewPage=1".
    ''' </summary>
    Function GetAmazonUrl(ByVal ItemId As String, Optional ByVal ResponseGroup As String = "Large", Optional ByVal Operation As String = "ItemLookup", Optional ByVal ReviewPage As String = "1") As String
        Dim AmazonApiUrl = System.Configuration.ConfigurationManager.AppSettings("AmazonApiUrl")
        If Not String.IsNullOrEmpty(AmazonApiUrl) Then
            If Not String.IsNullOrEmpty(System.Configuration.ConfigurationManager.AppSettings("AWSAccessKeyId")) Then
                AmazonApiUrl &= "&AWSAccessKeyId=" & System.Configuration.ConfigurationManager.AppSettings("AWSAccessKeyId")
                Return AmazonApiUrl & "&Operation=" & Operation & "&ItemId=" & ItemId & "&ResponseGroup=" & ResponseGroup & "&ReviewPage=" & ReviewPage
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' The trailing separator keeps a sibling folder such as "AmazonReviewsOld" from matching as a
    ''' prefix. The comparison ignores case, and any path error yields False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal folder As String, ByVal file As String) As Boolean
        Try
            Dim baseFull As String = System.IO.Path.GetFullPath(folder)
            If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
                baseFull &= System.IO.Path.DirectorySeparatorChar
            End If
            Return System.IO.Path.GetFullPath(file).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns single quotes unless the value contains one, otherwise double quotes. A value
    ''' containing both quote kinds is split with concat, so a'b"c becomes concat('a',"'",'b"c').
    ''' </summary>
    Private Function XPathLiteral(ByVal value As String) As String
        If value Is Nothing Then value = ""
        If Not value.Contains("'") Then Return "'" & value & "'"
        If Not value.Contains("""") Then Return """" & value & """"
        Return "concat('" & value.Replace("'", "',""'"",'") & "')"
    End Function

End Class
