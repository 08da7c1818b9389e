Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' A browser of its own (cookies, so its own session) that GETs the page and posts it back the way a browser does:
''' every hidden and text input and each select's chosen option, with __EVENTTARGET/__EVENTARGUMENT of the control.
''' Redirects are not followed: Location tells where the page sent the browser.
''' </summary>
Public Class Browser

    Private ReadOnly Client As HttpClient
    Private ReadOnly Url As String
    Public Html As String = ""
    Public Location As String

    Public Sub New(site As Site)
        Url = site.Url
        Client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
    End Sub

    Public Function Open() As String
        Return Send(Client.GetAsync(Url).Result)
    End Function

    Public Function PostBack(target As String, Optional argument As String = "", Optional fields As Dictionary(Of String, String) = Nothing) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim type = Attribute(input.Value, "type")
            If type = "hidden" Or type = "text" Then form(Attribute(input.Value, "name")) = Attribute(input.Value, "value")
        Next
        For Each list As Match In Regex.Matches(Html, "<select\b[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen = Regex.Match(list.Groups(1).Value, "<option\b[^>]*selected[^>]*>")
            If Not chosen.Success Then chosen = Regex.Match(list.Groups(1).Value, "<option\b[^>]*>")
            form(Attribute(list.Value, "name")) = Attribute(chosen.Value, "value")
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        If fields IsNot Nothing Then
            For Each field In fields
                form(field.Key) = field.Value
            Next
        End If
        Return Send(Client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Function

    Private Function Send(response As HttpResponseMessage) As String
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.OriginalString)
        Html = response.Content.ReadAsStringAsync().Result
        If Location Is Nothing AndAlso response.StatusCode <> HttpStatusCode.OK Then Throw New Exception(response.StatusCode & ": " & Html)
        Return Html
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

End Class
