''' <summary>
''' Drives the running site over HTTP as a browser does: keeps the session cookie and posts back
''' every field of the page's form (hidden ones included), plus the clicked button.
''' The address comes from the TFSDEMO_URL setting, http://127.0.0.1:8080/ by default.
''' </summary>
Public Class Site
    Public Shared ReadOnly BaseAddress As String = If(Environment.GetEnvironmentVariable("TFSDEMO_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly Client As HttpClient
    ''' <summary>The page last answered, empty after a redirect.</summary>
    Public Html As String = ""
    ''' <summary>Where the last answer redirected to, or Nothing.</summary>
    Public Location As String
    Public ContentType As String
    Private Url As String

    Public Sub New()
        Dim Handler As New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer}
        Client = New HttpClient(Handler) With {.BaseAddress = New Uri(BaseAddress)}
    End Sub

    ''' <summary>Opens a page and follows its redirects; returns the page's name.</summary>
    Public Function Open(ByVal Page As String) As String
        Url = Page
        Answer(Client.GetAsync(Page).Result)
        If Location IsNot Nothing Then Return Open(Location)
        Return Url
    End Function

    Public Sub Login(ByVal UserName As String)
        Open("Login.aspx")
        Click("butLogin", "txbUId=" & UserName)
        Assert.Equal("Main.aspx", Location)
        Open(Location)
    End Sub

    ''' <summary>Clicks a submit or image button whose name is, or ends with "$", Button. Values
    ''' are "field=value", a field named by the end of its name as Button is.</summary>
    Public Function Click(ByVal Button As String, ByVal ParamArray Values() As String) As Site
        Dim Name As String = FieldName(Button)
        Dim Fields = FormFields(Values)
        If Regex.IsMatch(InputTag(Name), "type=""image""") Then
            Fields(Name & ".x") = "5"
            Fields(Name & ".y") = "5"
        Else
            Fields(Name) = Attr(InputTag(Name), "value")
        End If
        Return Submit(Fields)
    End Function

    ''' <summary>Posts back as a link or an AutoPostBack control does (__doPostBack).</summary>
    Public Function PostBack(ByVal Target As String, ByVal ParamArray Values() As String) As Site
        Dim Fields = FormFields(Values)
        Fields("__EVENTTARGET") = If(Target.Contains("$"), Target, FieldName(Target))
        Fields("__EVENTARGUMENT") = ""
        Return Submit(Fields)
    End Function

    ''' <summary>The postback target of the link whose text is Text, as a sort header has.</summary>
    Public Function LinkTarget(ByVal Text As String) As String
        Return Regex.Match(Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & Regex.Escape(Text) & "</a>|__doPostBack\('([^']+)',''\)"">" & Regex.Escape(Text) & "</a>").Groups.Cast(Of Group).Skip(1).First(Function(g) g.Success).Value
    End Function

    ''' <summary>The full name of the field ending in Suffix inside the table row that holds RowText.</summary>
    Public Function NameInRow(ByVal RowText As String, ByVal Suffix As String) As String
        Return Regex.Match(Row(RowText), "name=""([^""]*\$" & Regex.Escape(Suffix) & ")""").Groups(1).Value
    End Function

    ''' <summary>The last table row (its HTML) that holds RowText.</summary>
    Public Function Row(ByVal RowText As String) As String
        Return Regex.Matches(Html, "<tr[^>]*>(?:(?!</tr>).)*</tr>", RegexOptions.Singleline).Cast(Of Match).Last(Function(m) m.Value.Contains(RowText)).Value
    End Function

    ''' <summary>The value of the option whose text is Text in the list named (or ending in "$") List; "" if none.</summary>
    Public Function OptionValue(ByVal List As String, ByVal Text As String) As String
        Dim Options = Regex.Match(Html, "<select[^>]*name=""" & Regex.Escape(FieldName(List)) & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return WebUtility.HtmlDecode(Regex.Match(Options, "value=""([^""]*)"">" & Regex.Escape(WebUtility.HtmlEncode(Text)) & "</option>").Groups(1).Value)
    End Function

    ''' <summary>The current value of a field, as it would be posted.</summary>
    Public Function Value(ByVal Field As String) As String
        Dim Fields = FormFields()
        Dim Name = FieldName(Field)
        Return If(Fields.ContainsKey(Name), Fields(Name), Nothing)
    End Function

    Private Function Submit(ByVal Fields As Dictionary(Of String, String)) As Site
        Dim Action = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Url = New Uri(New Uri(Client.BaseAddress, Url), Action).PathAndQuery.TrimStart("/"c)
        Answer(Client.PostAsync(Url, New FormUrlEncodedContent(Fields)).Result)
        Return Me
    End Function

    Private Sub Answer(ByVal Response As HttpResponseMessage)
        ContentType = If(Response.Content.Headers.ContentType?.MediaType, "")
        Location = Nothing
        Html = Response.Content.ReadAsStringAsync().Result
        If CInt(Response.StatusCode) = 302 Then
            Location = Response.Headers.Location.OriginalString.TrimStart("/"c)
            Html = ""
        Else
            Assert.True(Response.IsSuccessStatusCode, Url & " answered " & CInt(Response.StatusCode) & ": " & Html)
        End If
    End Sub

    ''' <summary>What a browser posts of the form: hidden and text inputs, checked boxes, the
    ''' selected option of each list; then the given "field=value" pairs (a value of Nothing
    ''' after "=" unchecks a box: "ckbX=").</summary>
    Private Function FormFields(ByVal ParamArray Values() As String) As Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)
        For Each Tag As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim Type = Attr(Tag.Value, "type"), Name = Attr(Tag.Value, "name")
            If Name = "" OrElse Tag.Value.Contains("disabled=") Then Continue For
            If Type = "hidden" OrElse Type = "text" OrElse Type = "password" OrElse
               ((Type = "checkbox" OrElse Type = "radio") AndAlso Tag.Value.Contains("checked")) Then
                Fields(Name) = Attr(Tag.Value, "value")
                If Type = "checkbox" AndAlso Fields(Name) = "" Then Fields(Name) = "on"
            End If
        Next
        For Each List As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim Options = Regex.Matches(List.Groups(2).Value, "<option([^>]*)value=""([^""]*)""")
            If Options.Count = 0 Then Continue For
            Dim Chosen = Options.Cast(Of Match).FirstOrDefault(Function(o) o.Groups(1).Value.Contains("selected"))
            Fields(List.Groups(1).Value) = WebUtility.HtmlDecode(If(Chosen, Options(0)).Groups(2).Value)
        Next
        For Each Pair In Values
            Dim Name = FieldName(Pair.Substring(0, Pair.IndexOf("="c)))
            Dim Text = Pair.Substring(Pair.IndexOf("="c) + 1)
            If Text = "" AndAlso Regex.IsMatch(InputTag(Name), "type=""checkbox""") Then
                Fields.Remove(Name)
            ElseIf Regex.IsMatch(InputTag(Name), "type=""checkbox""") Then
                Fields(Name) = "on"
            Else
                Fields(Name) = Text
            End If
        Next
        Return Fields
    End Function

    ''' <summary>The full name of the first form field that is Suffix or ends with "$" Suffix.</summary>
    Private Function FieldName(ByVal Suffix As String) As String
        If Suffix.Contains("$") Then Return Suffix
        Dim Found = Regex.Match(Html, "name=""((?:[^""]*\$)?" & Regex.Escape(Suffix) & ")""")
        Assert.True(Found.Success, "no field " & Suffix & " on " & Url)
        Return Found.Groups(1).Value
    End Function

    Private Function InputTag(ByVal Name As String) As String
        Return Regex.Match(Html, "<(?:input|select)[^>]*name=""" & Regex.Escape(Name) & """[^>]*>").Value
    End Function

    Private Shared Function Attr(ByVal Tag As String, ByVal Name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Tag, "\s" & Name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>A name no earlier run has used, for rows and users a test makes.</summary>
    Public Shared Function NewName(ByVal Prefix As String) As String
        Return Prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function
End Class
