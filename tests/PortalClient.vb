Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser's part against the page as served: it signs in through the sign-in stand-in,
''' opens the page and posts back the page's own form fields, as a browser would.
''' </summary>
Public Class PortalClient
    ''' <summary>
    ''' The page every call works against: sign-in returns to it, Open fetches it, and every
    ''' postback is posted to it.
    ''' </summary>
    Public Const PagePath As String = "/admin/passwordresetportal/users/default.aspx"

    ''' <summary>
    ''' One client for the object's whole life, so the cookie container carries the signed-in
    ''' session from call to call. Automatic redirects are off, so a 302 reaches the test as Status
    ''' and Location rather than being followed.
    ''' </summary>
    Private ReadOnly _client As HttpClient

    ''' <summary>
    ''' Status, Location, ContentType and Html describe only the last response, and each Send
    ''' overwrites them.
    ''' </summary>
    Public Property Status As HttpStatusCode
    Public Property Location As String
    Public Property ContentType As String
    ''' <summary>
    ''' Starts empty, so a new client that is never given Html has no form fields to post back.
    ''' </summary>
    Public Property Html As String = ""

    Public Sub New()
        ' PORTAL_URL must be set: with it missing, the Uri constructor is handed Nothing and
        ' throws.
        _client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}) With {
            .BaseAddress = New Uri(Environment.GetEnvironmentVariable("PORTAL_URL"))}
    End Sub

    ''' <summary>
    ''' Posts the sign-in form and returns the client on whatever that response was. Callers chain
    ''' Open before any postback, because PostBack builds its form from the last page's Html.
    ''' </summary>
    Public Shared Function SignedIn(user As String, Optional resolution As String = "1920x1080") As PortalClient
        Dim client As New PortalClient()
        client.Send(HttpMethod.Post, "/signin.aspx?ReturnUrl=" & PagePath, New Dictionary(Of String, String) From {{"UserName", user}, {"ScreenResolution", resolution}})
        Return client
    End Function

    Public Function Open() As PortalClient
        Return Send(HttpMethod.Get, PagePath, Nothing)
    End Function

    ''' <summary>Posts the form of the last page back to target, with fields given as name, value pairs.</summary>
    Public Function PostBack(target As String, argument As String, ParamArray fields As String()) As PortalClient
        ' Starts from the fields of the page last received, so a postback carries the page's own
        ' state unless a field is overridden below.
        Dim form As Dictionary(Of String, String) = FormFields()
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        ' Fields come as name, value pairs and replace any same-named field from the page. A
        ' trailing name without a value is ignored: with 3 items the loop runs only for i = 0.
        For i As Integer = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Send(HttpMethod.Post, PagePath, form)
    End Function

    ''' <summary>Clicks a link of the user's row, found by a text that stands before its postback.</summary>
    Public Function Click(userID As String, marker As String) As PortalClient
        ' Takes the first occurrence of the marker in the row, then the first __doPostBack after
        ' it, whose two quoted arguments become the event target and argument. A marker missing
        ' from the row gives IndexOf -1, and Substring then throws.
        Dim link As Match = Regex.Match(Row(userID).Substring(Row(userID).IndexOf(marker)), "__doPostBack\('([^']*)','([^']*)'\)")
        Return PostBack(link.Groups(1).Value, link.Groups(2).Value)
    End Function

    Public Function ClickMenu(userID As String, itemText As String) As PortalClient
        ' The marker is the item text in quotes followed by a closing parenthesis: "Delete"
        ' becomes "Delete"), which must match the decoded markup exactly.
        Return Click(userID, """" & itemText & """)")
    End Function

    ''' <summary>The decoded markup of the grid row that lists the user.</summary>
    Public Function Row(userID As String) As String
        ' Cuts the decoded page at each row's id prefix and keeps the one piece that holds the
        ' user's link text. Single throws if no piece or more than one piece matches.
        Return WebUtility.HtmlDecode(Html).Split({"<tr id=""RadGrid1_i"}, StringSplitOptions.None).Single(Function(r) r.Contains(">" & userID & "</a>"))
    End Function

    Public Function CheckBoxName(userID As String) As String
        ' Gives an empty string when the row has no name ending in SelectCheckBox.
        Return Regex.Match(Row(userID), "name=""([^""]*SelectCheckBox)""").Groups(1).Value
    End Function

    Public Function UserIDs() As String()
        ' Reads the link texts in page order from the raw Html, not decoded, so the result is the
        ' grid's user IDs as rendered.
        Return Regex.Matches(Html, "_LinkButton1[^>]*>([^<]*)</a>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    Private Function Send(method As HttpMethod, path As String, form As Dictionary(Of String, String)) As PortalClient
        Dim request As New HttpRequestMessage(method, path)
        If form IsNot Nothing Then
            ' Fields whose value is Nothing are left out, as a browser leaves out unchecked boxes.
            ' UrlEncode turns spaces into "+".
            request.Content = New StringContent(String.Join("&", form.Where(Function(f) f.Value IsNot Nothing).Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value))),
                                                Text.Encoding.UTF8, "application/x-www-form-urlencoded")
        End If
        ' Blocks on the asynchronous send; each call finishes before the next one starts.
        Dim response As HttpResponseMessage = _client.SendAsync(request).Result
        Status = response.StatusCode
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.OriginalString)
        ContentType = If(response.Content.Headers.ContentType Is Nothing, Nothing, response.Content.Headers.ContentType.MediaType)
        Html = response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    ''' <summary>What a browser posts of the form, in document order: inputs, checked boxes, each list's choice.</summary>
    Private Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)()
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim type As String = Attribute(input.Value, "type"), name As String = Attribute(input.Value, "name")
            If name Is Nothing Then Continue For
            ' An unchecked box or radio is kept with a Nothing value. A caller can then set it,
            ' and otherwise Send drops it.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not input.Value.Contains("checked=") Then
                ' Kept in its place, in document order, in case the test checks it.
                If Not form.ContainsKey(name) Then form(name) = Nothing
                Continue For
            End If
            ' An input with no value attribute posts "on" if it is a checkbox and an empty string
            ' otherwise.
            form(name) = If(Attribute(input.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        ' Singleline lets .*? span lines, and laziness stops each match at its own </select>.
        For Each list As Match In Regex.Matches(Html, "<select [^>]*>.*?</select>", RegexOptions.Singleline)
            Dim options As String() = Regex.Matches(list.Value, "<option [^>]*>").Cast(Of Match)().Select(Function(m) m.Value).ToArray()
            If list.Value.Contains("disabled=") OrElse options.Length = 0 Then Continue For
            ' Posts the option marked selected, else the first option, as a browser would.
            form(Attribute(list.Value, "name")) = Attribute(If(options.FirstOrDefault(Function(o) o.Contains("selected=")), options(0)), "value")
        Next
        Return form
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        ' Needs whitespace before the attribute and a double-quoted value. Single-quoted or
        ' unquoted values give Nothing.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function
End Class
