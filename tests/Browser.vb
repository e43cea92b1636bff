Imports System.Net
Imports System.Net.Http

''' <summary>
''' A user's browser: keeps the session cookie, follows redirects, and posts a page's form back
''' with the fields a browser would send (hidden, text, checked boxes, selected options).
''' </summary>
Public Class Browser
    Private ReadOnly client As HttpClient
    Public Html As String
    ' The rest of a tag up to its ">", which may stand inside a quoted attribute value.
    Private Const TagRest As String = "(?:[^>""']|""[^""]*""|'[^']*')*>"
    Public Url As Uri

    Public Sub New(ByVal baseUrl As String)
        Dim handler As New HttpClientHandler
        handler.CookieContainer = New CookieContainer
        client = New HttpClient(handler)
        client.BaseAddress = New Uri(baseUrl)
    End Sub

    Public Function GetPage(ByVal sUrl As String) As String
        Return Take(client.GetAsync(sUrl).Result)
    End Function

    ''' <summary>
    ''' Posts the current page's form; each pair name, value overrides a field, and a value of
    ''' Nothing leaves the field out (an unticked box).
    ''' </summary>
    Public Function Post(ByVal ParamArray nameValues() As String) As String
        Return PostTo(Url.ToString(), FormFields(Html), nameValues)
    End Function

    ''' <summary>Posts only the pairs name, value to that address, as a form would.</summary>
    Public Function PostForm(ByVal sUrl As String, ByVal ParamArray nameValues() As String) As String
        Return PostTo(sUrl, New Dictionary(Of String, String), nameValues)
    End Function

    Private Function PostTo(ByVal sUrl As String, ByVal fields As Dictionary(Of String, String), ByVal nameValues() As String) As String
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            If nameValues(i + 1) Is Nothing Then
                fields.Remove(nameValues(i))
            Else
                fields(nameValues(i)) = nameValues(i + 1)
            End If
        Next
        Return Take(client.PostAsync(sUrl, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>Posts the form as a click on the image button of that name.</summary>
    Public Function ClickImage(ByVal sName As String, ByVal ParamArray nameValues() As String) As String
        Return Post(nameValues.Concat({sName & ".x", "1", sName & ".y", "1"}).ToArray())
    End Function

    ''' <summary>The value of the current page's input of that name, or Nothing.</summary>
    Public Function Value(ByVal sName As String) As String
        Dim m As Match = Regex.Match(Html, "<input\b[^>]*\sname=""" & Regex.Escape(sName) & """" & TagRest, RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return If(Attr(m.Value, "value"), "")
    End Function

    ''' <summary>The texts of the options of the current page's list of that name.</summary>
    Public Function Options(ByVal sName As String) As List(Of String)
        Dim m As Match = Regex.Match(Html, "<select\b[^>]*\sname=""" & Regex.Escape(sName) & """[^>]*>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Return Regex.Matches(m.Groups(1).Value, "<option\b[^>]*>([^<]*)</option>").Cast(Of Match)().Select(Function(o) WebUtility.HtmlDecode(o.Groups(1).Value)).ToList()
    End Function

    Private Function Take(ByVal resp As HttpResponseMessage) As String
        Url = resp.RequestMessage.RequestUri
        Html = resp.Content.ReadAsStringAsync().Result
        If Not resp.IsSuccessStatusCode Then
            Throw New HttpRequestException(CInt(resp.StatusCode) & " " & Url.ToString() & vbLf & Html)
        End If
        Return Html
    End Function

    Public Shared Function Attr(ByVal sTag As String, ByVal sName As String) As String
        Dim m As Match = Regex.Match(sTag, "\s" & Regex.Escape(sName) & "\s*=\s*(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value)
    End Function

    Private Shared Function FormFields(ByVal sHtml As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(sHtml, "<input\b" & TagRest, RegexOptions.IgnoreCase)
            Dim sName As String = Attr(m.Value, "name")
            Dim sType As String = LCase(If(Attr(m.Value, "type"), "text"))
            If sName Is Nothing Then Continue For
            Select Case sType
                Case "hidden", "text", "password"
                    fields(sName) = If(Attr(m.Value, "value"), "")
                Case "checkbox", "radio"
                    If Regex.IsMatch(m.Value, "\schecked\b", RegexOptions.IgnoreCase) Then fields(sName) = If(Attr(m.Value, "value"), "on")
            End Select
        Next
        For Each m As Match In Regex.Matches(sHtml, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            fields(Attr(m.Groups(1).Value, "name")) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(sHtml, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim options As MatchCollection = Regex.Matches(m.Groups(2).Value, "<option\b" & TagRest, RegexOptions.IgnoreCase)
            Dim sValue As String = Nothing
            For Each o As Match In options
                If sValue Is Nothing OrElse Regex.IsMatch(o.Value, "\sselected\b", RegexOptions.IgnoreCase) Then sValue = Attr(o.Value, "value")
            Next
            If sValue IsNot Nothing Then fields(Attr(m.Groups(1).Value, "name")) = sValue
        Next
        Return fields
    End Function
End Class
