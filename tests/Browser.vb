' Drives the pages over HTTP as a browser does: keeps the session cookie, and posts a form back with
' every enabled field's current value, __VIEWSTATE and __EVENTVALIDATION among them, and the
' clicked button's name or the __EVENTTARGET of an auto-postback control.
Public Class Browser
    ' The rest of a tag, whose quoted attribute values may hold '>'.
    Private Const Rest As String = "(?:[^>""]|""[^""]*"")*"
    ''' <summary>
    ''' The cookie container keeps the session cookie between requests, and relative page names
    ''' passed to Open resolve against this fixed local address.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Public Html As String
    Public Url As Uri
    Public Fields As New Dictionary(Of String, String)

    ''' <summary>
    ''' Nothing checks that sign-in succeeded; the returned browser holds whatever page the login
    ''' button leads to.
    ''' </summary>
    Public Shared Function SignIn(ByVal user As String, ByVal password As String) As Browser
        Dim b As New Browser
        b.Open("login.aspx")
        b.Fields("UserIDTxt") = user
        b.Fields("PassTxt") = password
        b.Click("Button1")
        Return b
    End Function

    Public Sub Open(ByVal page As String)
        Load(Client.GetAsync(page).Result)
    End Sub

    Public Sub Click(ByVal button As String)
        ' Matches an input by its exact name attribute and fails the test if it is missing or
        ' disabled; only the clicked button's name and value join the form, as a browser sends it.
        Dim tag As Match = Regex.Match(Html, "<input" & Rest & "name=""" & Regex.Escape(button) & """" & Rest & ">")
        Assert.True(tag.Success AndAlso Not tag.Value.Contains("disabled"), button & " is not an enabled button")
        Post(New KeyValuePair(Of String, String)(button, Attr(tag.Value, "value")), "", "")
    End Sub

    ' Sets a field and posts back as its onchange does.
    Public Sub Change(ByVal name As String, ByVal value As String)
        Fields(name) = value
        PostBack(name)
    End Sub

    Public Sub PostBack(ByVal target As String, Optional ByVal argument As String = "")
        Post(Nothing, target, argument)
    End Sub

    Private Sub Post(ByVal button As KeyValuePair(Of String, String)?, ByVal target As String, ByVal argument As String)
        ' A button click sends both event fields empty, while a postback names its control in
        ' __EVENTTARGET. The button pair goes into a copy of the form, never into Fields.
        Fields("__EVENTTARGET") = target
        Fields("__EVENTARGUMENT") = argument
        Dim form As New List(Of KeyValuePair(Of String, String))(Fields)
        If button.HasValue Then form.Add(button.Value)
        Load(Client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Sub

    Private Sub Load(ByVal response As HttpResponseMessage)
        Html = response.Content.ReadAsStringAsync().Result
        ' The URL comes from after any redirects, so the next post goes back to the page actually
        ' shown.
        Url = response.RequestMessage.RequestUri
        ' Fields is rebuilt from each response, so a value set before a post survives only if the
        ' page renders it again; inputs other than text, password and hidden, such as checkboxes,
        ' are never sent.
        Fields = New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input" & Rest & ">")
            If Not Regex.IsMatch(Attr(tag.Value, "type"), "^(text|password|hidden)$") OrElse tag.Value.Contains("disabled=") Then Continue For
            Fields(Attr(tag.Value, "name")) = Attr(tag.Value, "value")
        Next
        ' One newline right after the opening textarea tag is dropped, as browsers ignore it.
        For Each tag As Match In Regex.Matches(Html, "<textarea(" & Rest & ")>\r?\n?(.*?)</textarea>", RegexOptions.Singleline)
            If Not tag.Groups(1).Value.Contains("disabled=") Then Fields(Attr(tag.Value, "name")) = WebUtility.HtmlDecode(tag.Groups(2).Value)
        Next
        ' A selected option is found only in the exact form selected="selected" before value;
        ' without one, a drop-down sends its first option, and a list box with a size attribute
        ' sends nothing.
        For Each tag As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(tag.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If chosen.Success Then
                Fields(Attr(tag.Value, "name")) = WebUtility.HtmlDecode(chosen.Groups(1).Value)
            ElseIf Not tag.Groups(1).Value.Contains("size=") Then
                Fields(Attr(tag.Value, "name")) = Options(Attr(tag.Value, "id")).FirstOrDefault()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The leading whitespace stops "name" matching inside a longer attribute name; a missing
    ''' attribute gives "".
    ''' </summary>
    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ' The text that a control with this id shows: an input's value, a textarea's or label's text.
    Public Function Value(ByVal id As String) As String
        ' The id goes into the pattern unescaped; a control that is not on the page gives "".
        Dim tag As Match = Regex.Match(Html, "<input" & Rest & "id=""" & id & """" & Rest & ">|<(textarea|span|a)" & Rest & "id=""" & id & """" & Rest & ">(.*?)</\1>", RegexOptions.Singleline)
        If tag.Value.StartsWith("<input") Then Return Attr(tag.Value, "value")
        Return WebUtility.HtmlDecode(Regex.Replace(tag.Groups(2).Value, "^\r?\n", ""))
    End Function

    Public Function Enabled(ByVal id As String) As Boolean
        Dim tag As Match = Regex.Match(Html, "<\w+" & Rest & "id=""" & id & """" & Rest & ">")
        Assert.True(tag.Success, id & " is not on the page")
        Return Not tag.Value.Contains("disabled=")
    End Function

    ' The option values of a select or list box.
    Public Function Options(ByVal id As String) As List(Of String)
        ' With no such select, an empty list comes back.
        Dim tag As Match = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Return Regex.Matches(tag.Groups(1).Value, "value=""([^""]*)""").Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function
End Class
