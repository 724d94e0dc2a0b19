Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' Drives the running site as a browser would: signs in, follows redirects, and posts the page's form back.
Public Class Browser
    ''' <summary>
    ''' Base address of the site under test. SITE_URL overrides the local default, and the sign-in
    ''' and every path given to Open are resolved against it.
    ''' </summary>
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly client As HttpClient
    Public Url As Uri
    Public Html As String = ""
    Public Redirects As New List(Of String)

    Public Sub New(Optional user As String = "manager", Optional password As String = "manager1")
        ' The handler does not follow redirects, so Send can record each Location and stop at
        ' logout. The cookie container keeps the forms sign-in cookie for every later request.
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        If user IsNot Nothing Then
            ' Nothing as the user skips this post and leaves the browser anonymous.
            Send(HttpMethod.Post, New Uri(New Uri(Site), "login.aspx"), New Dictionary(Of String, String) From {{"user", user}, {"password", password}})
        End If
    End Sub

    Public Shared Function PageUrl(staffID As Integer, invenID As Integer, Optional langID As Integer = 1, Optional extra As String = "") As String
        ' Staff 2 gets role 2 and every other staff role 1. For example, PageUrl(3, 3) yields
        ' StaffID=3&StaffRoleID=1 and InvenID=3. The extra text is appended as it stands, so it
        ' must begin with an ampersand.
        Dim role = If(staffID = 2, 2, 1)
        Return $"TransferWithCostDocument.aspx?LangID={langID}&StaffID={staffID}&StaffRoleID={role}&DocumentTypeID=46&RequestDocumentTypeID=17&InvenID={invenID}{extra}"
    End Function

    Public Function Open(path As String) As Browser
        Send(HttpMethod.Get, New Uri(New Uri(Site), path), Nothing)
        Return Me
    End Function

    ' Posts the form back with __EVENTTARGET, as the control's onclick or onchange would.
    Public Function PostBack(target As String, Optional changes As Dictionary(Of String, String) = Nothing, Optional checked As IEnumerable(Of String) = Nothing) As Browser
        ' Starting from the fields the current page would submit sends its hidden fields, such as
        ' view state, back with the post.
        Dim form = FormFields()
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        If changes IsNot Nothing Then
            For Each pair In changes
                form(pair.Key) = pair.Value
            Next
        End If
        ' Every checked box is named chk, which a dictionary cannot hold twice, so they are added
        ' to the list after it is built. Boxes not named in checked are posted unchecked.
        Dim fields = form.ToList()
        If checked IsNot Nothing Then
            fields.AddRange(checked.Select(Function(v) New KeyValuePair(Of String, String)("chk", v)))
        End If
        ' The action is HTML-decoded because its ampersands arrive as &amp;. It is then resolved
        ' against the current Url, and a page without a form posts back to that same Url.
        Dim action = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Send(HttpMethod.Post, New Uri(Url, action), fields)
        Return Me
    End Function

    Private Sub Send(method As HttpMethod, target As Uri, fields As IEnumerable(Of KeyValuePair(Of String, String)))
        Redirects.Clear()
        Dim request As New HttpRequestMessage(method, target)
        If fields IsNot Nothing Then request.Content = New FormUrlEncodedContent(fields)
        Dim response = client.Send(request)
        Url = target
        ' Only 302 responses are followed, each as a GET. A redirect to logout.aspx stops with
        ' empty Html and skips the success check, so tests assert on Redirects instead.
        Do While response.StatusCode = HttpStatusCode.Found
            Dim location = response.Headers.Location.OriginalString
            Redirects.Add(location)
            If location.Contains("logout.aspx") Then
                Html = ""
                Return
            End If
            ' Each Location is resolved against the address reached so far, so relative redirects
            ' work and Url ends on the final page.
            Url = New Uri(Url, location)
            response = client.Send(New HttpRequestMessage(HttpMethod.Get, Url))
        Loop
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, $"{CInt(response.StatusCode)} at {Url}: {Html}")
    End Sub

    ' The fields that a browser submits: inputs, text areas and the selected option of each list.
    Private Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim attrs = Attributes(tag.Value)
            ' Check boxes are left out so that PostBack decides which are checked. An input
            ' without a value posts an empty string, and a later field with the same name replaces
            ' an earlier one.
            If attrs.ContainsKey("name") AndAlso attrs.GetValueOrDefault("type") <> "checkbox" Then form(attrs("name")) = attrs.GetValueOrDefault("value", "")
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]+)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' Leading line breaks are trimmed because a browser drops the newline that follows the
            ' opening textarea tag.
            form(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
        Next
        For Each list As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(list.Groups(2).Value, "<option([^>]*)>")
            ' A list with no option marked selected posts its first option, as a browser would. A
            ' list with no options posts nothing.
            Dim chosen = options.FirstOrDefault(Function(o) o.Value.Contains("selected="))
            If chosen Is Nothing Then chosen = options.FirstOrDefault()
            If chosen IsNot Nothing Then form(list.Groups(1).Value) = Attributes(chosen.Value)("value")
        Next
        Return form
    End Function

    Private Shared Function Attributes(tag As String) As Dictionary(Of String, String)
        ' Only double-quoted name="value" pairs are read, and a repeated name keeps its first
        ' value. Values are HTML-decoded, so value="a&amp;b" gives a&b.
        Return Regex.Matches(tag, "([\w-]+)=""([^""]*)""").GroupBy(Function(m) m.Groups(1).Value).ToDictionary(Function(g) g.Key, Function(g) WebUtility.HtmlDecode(g.First().Groups(2).Value))
    End Function

    ' The text of the element with the id.
    Public Function Text(id As String) As String
        ' Takes the first span or button content after the id, strips inner tags, decodes and
        ' trims it. An id that is not found gives an empty string.
        Return WebUtility.HtmlDecode(Regex.Replace(Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</(span|button)>", RegexOptions.Singleline).Groups(1).Value, "<[^>]*>", "")).Trim()
    End Function

    Public Function Value(id As String) As String
        Dim tag = Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>").Value
        Return Attributes(tag).GetValueOrDefault("value", "")
    End Function

    ' The list's options as value=text, and the selected value.
    Public Function Options(id As String) As List(Of String)
        Dim body = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Each entry joins the option's value and its decoded text, for example 1=Head office.
        Return Regex.Matches(body, "<option[^>]*value=""([^""]*)""[^>]*>(.*?)</option>").Select(Function(m) m.Groups(1).Value & "=" & WebUtility.HtmlDecode(m.Groups(2).Value)).ToList()
    End Function

    Public Function Selected(id As String) As String
        Dim body = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Only the exact form selected="selected" value="…" is recognised. A list with no such
        ' option gives an empty string.
        Return Regex.Match(body, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    Public Function Query(name As String) As String
        ' Reads a parameter of the final address after redirects. An absent name gives Nothing.
        Return System.Web.HttpUtility.ParseQueryString(Url.Query)(name)
    End Function
End Class
