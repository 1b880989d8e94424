''' <summary>
''' Drives the started site as a browser does: keeps the form's fields from each answer and posts
''' them back with __EVENTTARGET set to the control that raised the postback.
''' </summary>
Public Class Browser
    Public Const Site As String = "http://127.0.0.1:8080/DynReport/DynQuerySearch.aspx"
    Public ReadOnly Fields As New Dictionary(Of String, String)
    Public Answer As HttpResponseMessage
    Public Html As String
    ''' <summary>
    ''' Redirects are not followed, so a 302 stays in Answer with its Location header for tests to
    ''' read.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
    ''' <summary>
    ''' Set by Open and reused by every PostBack, so Open must come first.
    ''' </summary>
    Private address As String

    ''' <summary>
    ''' Fields is not cleared, so values from an earlier page remain unless the new answer
    ''' overwrites them.
    ''' </summary>
    Public Sub Open(Optional ByVal query As String = "")
        address = Site & query
        Receive(client.GetAsync(address).Result)
    End Sub

    ''' <summary>With async, posts the way the browser's UpdatePanel does and reads the delta answer.</summary>
    Public Sub PostBack(ByVal target As String, Optional ByVal async As Boolean = False)
        ' A copy keeps the postback-only keys below out of Fields.
        Dim form As New Dictionary(Of String, String)(Fields)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        Dim request As New HttpRequestMessage(HttpMethod.Post, address)
        If async Then
            form("ScriptManager1") = "UpdatePanel1|" & target
            form("__ASYNCPOST") = "true"
            request.Headers.Add("X-MicrosoftAjax", "Delta=true")
        End If
        request.Content = New FormUrlEncodedContent(form)
        Receive(client.SendAsync(request).Result)
    End Sub

    Private Sub Receive(ByVal response As HttpResponseMessage)
        Answer = response
        Html = response.Content.ReadAsStringAsync().Result
        ' A delta answer starts with digits and a pipe; anything else is read as a whole page.
        If Not Regex.IsMatch(Html, "^\d+\|") Then
            ReadFields(Html)
            Return
        End If
        ' A delta answer is a run of length|type|id|content| entries.
        Dim at As Integer = 0
        Do While at < Html.Length
            Dim parts() As String = Html.Substring(at).Split(New Char() {"|"c}, 4)
            ' The length prefix counts characters of content, which may itself hold pipes. For
            ' "5|hiddenField|__VIEWSTATE|abcde|", content is "abcde" and at moves 1+11+11+5+4 =
            ' 32, past the trailing pipe.
            Dim content As String = parts(3).Substring(0, CInt(parts(0)))
            If parts(1) = "hiddenField" Then Fields(parts(2)) = content
            If parts(1) = "updatePanel" Then ReadFields(content)
            at += parts(0).Length + parts(1).Length + parts(2).Length + content.Length + 4
        Loop
    End Sub

    Private Sub ReadFields(ByVal markup As String)
        For Each input As Match In Regex.Matches(markup, "<input\b[^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            ' Inputs without a name are ignored, and buttons are skipped so that the only trigger
            ' posted is __EVENTTARGET.
            If name <> "" AndAlso Attribute(input.Value, "type") <> "button" Then Fields(name) = Attribute(input.Value, "value")
        Next
        For Each list As Match In Regex.Matches(markup, "<select\b[^>]*>.*?</select>", RegexOptions.Singleline)
            Dim tags As List(Of String) = Options(list.Value)
            Dim values = tags.Select(Function(o) Attribute(o, "value")).ToList()
            Dim chosen = tags.Where(Function(o) o.Contains("selected=")).Select(Function(o) Attribute(o, "value"))
            ' The old value is removed first, so a select with no options posts nothing. Otherwise
            ' it posts the selected option's value, or the first option's value when none is
            ' selected.
            Fields.Remove(Attribute(list.Value, "name"))
            If values.Count > 0 Then Fields(Attribute(list.Value, "name")) = If(chosen.FirstOrDefault(), values(0))
        Next
    End Sub

    ''' <summary>The option tags of a select, or of the select with this id in the last answer.</summary>
    Public Function Options(ByVal selectOrId As String) As List(Of String)
        Dim markup As String = selectOrId
        ' An id is searched for only in the last answer's Html, which for a delta answer is the
        ' raw delta text.
        If Not markup.StartsWith("<") Then markup = Regex.Match(Html, "<select\b[^>]*id=""" & selectOrId & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Matches(markup, "<option\b.*?</option>", RegexOptions.Singleline).Cast(Of Match).Select(Function(m) m.Value).ToList()
    End Function

    Public Function OptionTexts(ByVal id As String) As List(Of String)
        ' Tags are stripped and entities decoded, leaving the option text as shown.
        Return Options(id).Select(Function(o) Net.WebUtility.HtmlDecode(Regex.Replace(o, "<[^>]*>", ""))).ToList()
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Only the opening tag up to its first ">" is searched, so an option's text cannot match.
        ' The attribute needs whitespace before it and double quotes; if absent, the result is "".
        Return Net.WebUtility.HtmlDecode(Regex.Match(tag.Substring(0, tag.IndexOf(">") + 1), "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
