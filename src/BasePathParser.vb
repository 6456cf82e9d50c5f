' Reads, replaces and removes marker-prefixed values inside a page name, where each value runs
' from just after its marker up to the next "~" or, for the last value, up to the extension.
' GetExtension supplies that extension, ignoring any query string, and the other three methods use
' it as the end boundary.
Imports System

Public Class BasePathParser

    Public Sub New()
    End Sub

    'param1:                           Path
    'param2:     param3                param4        param5
    'kw-standcove-Sea~sm-3~re-CA~c-us~ ct-300        ~rg-10006  
    Public Function GetParameter(ByVal FileName As String, ByVal Priznak As String, Optional ByVal EndPriznak As String = "~", Optional ByVal DeafultValue As String = "") As String
        Dim Temp As String = ""
        Dim s As String = GetExtension(FileName)
        ' A value ends at EndPriznak, else at the extension, else at the end of the text. For
        ' "s~q-tv~c-5.aspx" and "~c-", no "~" follows, so j lands on ".aspx" and the result is
        ' "5". If the extension isn't found after the value, DeafultValue is returned.
        Dim i As Integer = FileName.IndexOf(Priznak)
        If i > -1 Then
            i = i + Priznak.Length
            Dim j As Integer = FileName.IndexOf(EndPriznak, i)
            If j = -1 Then
                If Not String.IsNullOrEmpty(s) Then
                    j = FileName.IndexOf(s, i)
                Else : j = FileName.Length
                End If
            End If
            If j > -1 Then
                Temp = FileName.Substring(i, j - i)
            Else : Temp = DeafultValue
            End If
        Else : Temp = DeafultValue
        End If
        Return Temp
    End Function


    'param1:                       Path
    'param2:     param3            param4
    'kw-standcove-Sea~re-CA~c-us~ ct-300
    Public Function SetParameter(ByVal FileName As String, ByVal Priznak As String, ByVal Value As String) As String
        If String.IsNullOrEmpty(Value) OrElse String.IsNullOrEmpty(FileName) OrElse String.IsNullOrEmpty(Priznak) Then Return ""
        Dim s As String = GetExtension(FileName)
        Dim i As Integer = FileName.IndexOf(Priznak)
        If i > -1 Then
            i = i + Priznak.Length
            ' The end marker here is always "~". When the marker is absent, the new segment goes
            ' in front of the first occurrence of the extension.
            Dim j As Integer = FileName.IndexOf("~", i)
            If j = -1 Then j = FileName.IndexOf(s, i)
            FileName = FileName.Remove(i, j - i)
            FileName = FileName.Insert(i, Value)
        Else
            i = FileName.IndexOf(s)
            If i > -1 Then
                FileName = FileName.Insert(i, Priznak & Value)
            End If
        End If
        Return FileName
    End Function

    'test_linking_in.aspx/-kw-0~re-CA~c-us~ct-300.aspx 
    Public Function RemoveParameter(ByVal FileName As String, ByVal Priznak As String) As String
        Dim s As String = GetExtension(FileName)
        Dim i As Integer = FileName.IndexOf(Priznak)
        If i > -1 Then
            ' The search starts one past the marker, so the marker's own leading "~" isn't taken
            ' as its end. The marker and its value are dropped and the next "~" stays:
            ' "a~KW-tv~c-5.aspx" with "~KW-" gives "a~c-5.aspx".
            Dim j As Integer = FileName.IndexOf("~", i + 1)
            If j = -1 Then j = FileName.IndexOf(s, i)
            If j > -1 Then FileName = FileName.Remove(i, j - i) Else FileName = FileName.Remove(i)
        End If
        Return FileName
    End Function

    Public Function GetExtension(ByVal FileName As String) As String
        If String.IsNullOrEmpty(FileName) Then Return ""
        Dim Temp As String = ""
        ' Anything after "?" is cut first, so "x.aspx?f=a.b" gives ".aspx". The dot is kept, and a
        ' name with no dot gives an empty result.
        Dim i As Integer = FileName.IndexOf("?")
        If i > -1 Then FileName = FileName.Substring(0, i)
        i = FileName.LastIndexOf(".")
        If i > -1 Then Temp = FileName.Substring(i)
        Return Temp
    End Function

End Class
