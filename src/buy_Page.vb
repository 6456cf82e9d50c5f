Imports System.Configuration

Public Class buy_Page
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' All the work happens in the constructor. It takes the target URL after "?l=", rewrites the
    ''' linkin_id and VK values in it, and then either redirects or, in demo mode, shows or
    ''' redirects to a copy with the IDs mapped back.
    ''' </summary>
    Sub New()
        Dim deal_LinkIn_id As String = ""
        Dim LinkIn_id As String = ""
        Dim DemoMode As String
        Dim SwitchLinkinId As String


        Dim NewDealID As String = "7000610"

        ' Only the culture "uk" selects a different pair of IDs.
        If Constans.CurrentCulture = "uk" Then
            deal_LinkIn_id = "8002858"
            LinkIn_id = "8001233"
        Else
            deal_LinkIn_id = "8001142"
            LinkIn_id = "7000610"
        End If

        DemoMode = ConfigurationManager.AppSettings("DemoMode")
        SwitchLinkinId = "7000610"
        ' SwitchLinkinId starts out equal to NewDealID and, for "uk", becomes LinkIn_id; the
        ' branches below compare against it.
        If Constans.CurrentCulture = "uk" And SwitchLinkinId = "7000610" Then SwitchLinkinId = LinkIn_id
        Dim Buy_url As String = Me.Context.Request.Url.AbsoluteUri

        ' Everything after "?l=" is treated as the target URL; without "?l=", nothing is written
        ' and no redirect happens.
        Dim i As Integer = Buy_url.IndexOf("?l=")
        If i > -1 Then
            Dim t As String = Buy_url.Substring(i + 3)
            t = t.Replace("%5E", "^")
            t = t.Replace("&amp;", "&")
            Dim hf As New HelpFunctions
            t = hf.ConvertOfferUrlBack(t)
            Dim repl_url As String = t
            ' The counter lives in Constans and is shared by all requests, so the lock keeps
            ' increments from interleaving. Counting up from 0, it resets to 0 on every tenth
            ' pass.
            SyncLock GetType(Constans)
                Constans.Counter += 1
                If Constans.Counter > 9 Then
                    Constans.Counter = 0
                    If SwitchLinkinId <> LinkIn_id And SwitchLinkinId <> deal_LinkIn_id And SwitchLinkinId <> NewDealID Then
                        t = ReplaceLinkinID(t, deal_LinkIn_id)
                    End If
                End If
            End SyncLock
            ' For cultures other than "uk", LinkIn_id and NewDealID hold the same value, so once
            ' this replacement has run, the next one finds nothing left to change.
            If SwitchLinkinId = LinkIn_id Then
                t = ReplaceTestLinkinID(t, LinkIn_id, deal_LinkIn_id)
            End If
            If SwitchLinkinId = NewDealID Then
                t = ReplaceTestLinkinID(t, NewDealID, deal_LinkIn_id)
            End If

            ' Once the deal ID appears in the URL, it is rewrapped by CreateUrlForDalmevik.
            If t.ToLower.IndexOf("linkin_id=" + deal_LinkIn_id) > -1 Then t = CreateUrlForDalmevik(t)

            ' A missing or empty DemoMode setting means a plain redirect to the rewritten URL. Any
            ' other value uses repl_url, which is the converted URL from before the rewriting.
            If String.IsNullOrEmpty(DemoMode) Then
                Me.Context.Response.Redirect(t)
            Else
                ' Maps the deal ID and the switch ID in repl_url back to LinkIn_id.
                If repl_url.ToLower.IndexOf("linkin_id=" + deal_LinkIn_id) > -1 Then repl_url = ReplaceTestLinkinID(repl_url, deal_LinkIn_id, LinkIn_id)
                If repl_url.ToLower.IndexOf("linkin_id=" + SwitchLinkinId) > -1 Then repl_url = ReplaceTestLinkinID(repl_url, SwitchLinkinId, LinkIn_id)
                ' DemoMode "1" writes the counter and both URLs, HTML-encoded, instead of
                ' redirecting; any other non-empty value redirects to repl_url.
                If DemoMode = "1" Then
                    Me.Context.Response.Write("<h1>Counter = " & Constans.Counter & "</h1>")
                    Me.Context.Response.Write("<h2>Real Url:</h2>" & System.Web.HttpUtility.HtmlEncode(t) & "<br><br>")
                    Me.Context.Response.Write("<h2>Test Link:</h2><a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(repl_url) & """>" & System.Web.HttpUtility.HtmlEncode(repl_url) & "</a>")
                Else
                    Me.Context.Response.Redirect(repl_url)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Case-sensitive substring replacement of the ID after both "linkin_id=" and "VK=".
    ''' </summary>
    Function ReplaceTestLinkinID(ByVal Url As String, ByVal LinkinID As String, ByVal RealLinkinID As String) As String
        Url = Url.Replace("linkin_id=" + LinkinID, "linkin_id=" + RealLinkinID)
        Url = Url.Replace("VK=" + LinkinID, "VK=" + RealLinkinID)
        Url = Url.Replace("amp;linkin_id=" + LinkinID, "amp;linkin_id=" + RealLinkinID)
        Url = Url.Replace("amp;VK=" + LinkinID, "amp;VK=" + RealLinkinID)
        Return Url
    End Function

    ''' <summary>
    ''' Reads the current linkin_id value up to the next "&amp;" and swaps it everywhere through
    ''' ReplaceTestLinkinID. When no "&amp;" follows the value, the URL comes back unchanged.
    ''' </summary>
    Function ReplaceLinkinID(ByVal Url As String, ByVal RealLinkinID As String) As String
        Dim i, j As Integer
        Dim LinkinID As String
        i = Url.IndexOf("linkin_id=")
        If i > -1 Then
            i = i + 10
            j = Url.IndexOf("&", i)
            If j > -1 Then
                LinkinID = Url.Substring(i, j - i)
                If Not String.IsNullOrEmpty(LinkinID) Then Url = ReplaceTestLinkinID(Url, LinkinID, RealLinkinID)
            End If
        End If
        Return Url
    End Function

    ''' <summary>
    ''' Moves the original query to the front and appends the original address before the "?" as
    ''' VURI, with "/" and ":" percent-encoded. It then prefixes a buy.aspx address chosen by
    ''' culture. For p?x=1 the result is the prefix plus "?x=1&amp;VURI=" plus the encoded p. A URL
    ''' without "?" is returned unchanged.
    ''' </summary>
    Function CreateUrlForDalmevik(ByVal Url As String) As String
        Dim CurrentCulture As String
        Dim i As Integer = Url.IndexOf("?")
        If i > -1 Then
            ' Reads the CurrentCulture app setting, not the Constans.CurrentCulture used in the
            ' constructor.
            CurrentCulture = ConfigurationManager.AppSettings("CurrentCulture").ToLower
            Url = Url.Substring(i) & "&VURI=" & Url.Substring(0, i).Replace("/", "%2F").Replace(":", "%3A")
            If CurrentCulture = "uk" Then
                Url = "http://www.partnershop-uk.example/buy.aspx" & Url
            ElseIf CurrentCulture = "de" Then
                Url = "http://www.partnershop-de.example/buy.aspx" & Url
            ElseIf CurrentCulture = "fr" Then
                Url = "http://fr.partnershop.example/buy.aspx" & Url
            ElseIf CurrentCulture = "au" Then
                Url = "http://au.partnershop.example/buy.aspx" & Url
            Else
                Url = "http://www.partnershop.example/buy.aspx" & Url
            End If
        End If
        Return Url
    End Function
End Class
