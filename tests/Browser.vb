' Test helper: a browser-like client of the running site (the README's test command starts it).
' It keeps the sign-in cookie, posts forms back with the served hidden fields, and reads the database.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each instance is one visitor: the cookies hold its sign-in, and Url and Html hold the last page,
''' which Post reads its fields from, so Open or SignIn must come first.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' Relative paths are appended to this directly, so it must end with a slash.
    ''' </summary>
    Public Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Public Const PagePath As String = "Inventory/AddReduceMonthlyStockAndCost_New.aspx"
    Private ReadOnly cookies As New CookieContainer()
    ''' <summary>
    ''' Shares the cookie container, so the sign-in cookie set during the login redirect goes with
    ''' every later request.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = cookies})
    Public Url As String = ""
    Public Html As String = ""

    Public Shared Function SignIn(ByVal staffID As Integer, Optional ByVal langID As Integer = 1) As Browser
        Dim b As New Browser
        ' The login page is loaded first so its hidden fields can be posted back; on success the
        ' redirect is followed to the inventory page, otherwise the browser stays on login.
        b.Open("login.aspx")
        b.Post(Nothing, "txtStaffID", staffID.ToString(), "ddlLang", langID.ToString(), "btnLogin", "Sign in")
        Return b
    End Function

    Public Function Open(ByVal path As String) As Browser
        Return Read(client.GetAsync(If(path.StartsWith("http"), path, Site & path)).Result)
    End Function

    ' Posts the form back as __doPostBack(target) does; pairs of name, value replace or add fields ("chk" may repeat).
    Public Function Post(ByVal target As String, ByVal ParamArray pairs() As String) As Browser
        Dim fields As List(Of KeyValuePair(Of String, String)) = FormFields()
        fields.RemoveAll(Function(f) f.Key = "__EVENTTARGET")
        fields.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", If(target, "")))
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Dim name As String = pairs(i)
            ' Other names replace served values, but chk is appended, so Post("btnDelete", "chk",
            ' "1") sends the served fields plus __EVENTTARGET=btnDelete and chk=1; pairs must come
            ' in twos.
            If name <> "chk" Then fields.RemoveAll(Function(f) f.Key = name)
            fields.Add(New KeyValuePair(Of String, String)(name, pairs(i + 1)))
        Next
        Return Read(client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result)
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As Browser
        ' The final request's address after followed redirects, so Url carries the query values
        ' the site chose.
        Url = response.RequestMessage.RequestUri.ToString()
        Html = Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Me
    End Function

    Private Function FormFields() As List(Of KeyValuePair(Of String, String))
        Dim fields As New List(Of KeyValuePair(Of String, String))
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>")
            ' Sends what a browser would: no type means text, and unnamed, disabled, submit and
            ' unchecked checkbox inputs are left out, so buttons are pressed through
            ' __EVENTTARGET.
            Dim type As String = If(Attr(m.Value, "type"), "text")
            If Attr(m.Value, "name") Is Nothing OrElse m.Value.Contains("disabled=") OrElse type = "submit" OrElse
               (type = "checkbox" AndAlso Not m.Value.Contains("checked")) Then Continue For
            fields.Add(New KeyValuePair(Of String, String)(Attr(m.Value, "name"), If(Attr(m.Value, "value"), "")))
        Next
        For Each m As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If m.Groups(1).Value.Contains("disabled=") Then Continue For
            ' Found only when selected="selected" precedes value; otherwise the first option is
            ' sent, and a select without options sends nothing.
            Dim selected As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not selected.Success Then selected = Regex.Match(m.Groups(2).Value, "value=""([^""]*)""")
            If selected.Success Then fields.Add(New KeyValuePair(Of String, String)(Attr(m.Groups(1).Value, "name"), WebUtility.HtmlDecode(selected.Groups(1).Value)))
        Next
        Return fields
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ' The text of the element with this id (tags stripped), or the value of the input with this name.
    Public Function Text(ByVal id As String) As String
        ' Stops at the first closing span, button or div after the id; inner tags become spaces,
        ' and no match gives an empty string.
        Dim m As Match = Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</(span|button|div)>", RegexOptions.Singleline)
        Return WebUtility.HtmlDecode(Regex.Replace(m.Groups(1).Value, "<[^>]+>", " ")).Trim()
    End Function

    ' Where the page sends this visitor (the Location of its redirect), or Nothing when it shows itself.
    Public Function RedirectOf(ByVal path As String) As String
        ' Does not follow redirects but shares the cookies, and leaves Url and Html untouched.
        Using c As New HttpClient(New HttpClientHandler With {.CookieContainer = cookies, .AllowAutoRedirect = False})
            Dim location As Uri = c.GetAsync(Site & path).Result.Headers.Location
            Return If(location Is Nothing, Nothing, location.ToString())
        End Using
    End Function

    Public Function Options(ByVal name As String) As String()
        ' Needs name right after the tag name; returns every option value in page order, selected
        ' or not.
        Dim list As String = Regex.Match(Html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return (From m As Match In Regex.Matches(list, "value=""([^""]*)""") Select m.Groups(1).Value).ToArray()
    End Function

    Public Function Value(ByVal name As String) As String
        ' A disabled input or unchecked box gives Nothing, as it would not be posted.
        Return FormFields().Find(Function(f) f.Key = name).Value
    End Function

    Public Function Tag(ByVal id As String) As String
        Return Regex.Match(Html, "<[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    Public Function Query(ByVal name As String) As Integer
        ' A missing or non-integer parameter leaves an empty match, and CInt then throws.
        Return CInt(Regex.Match(Url, "[?&]" & name & "=(-?\d+)").Groups(1).Value)
    End Function

    ' Create and save a document (status 1) from the page as it stands.
    Public Function NewWorkingDocument() As Browser
        Post("btnCreateDocument")
        Return Post("btnSave", "txtNote", "test")
    End Function

    Public Function AddLine(ByVal code As String, ByVal amount As String, ByVal price As String, Optional ByVal unitID As String = Nothing) As Browser
        ' The txtCode post-back looks the material up and fills the form that the later posts
        ' carry back; a unit change has to come before the save.
        Post("txtCode", "txtCode", code)
        If unitID IsNot Nothing Then Post("ddlUnit", "ddlUnit", unitID)
        Return Post("btnSaveMaterial", "txtAmount", amount, "txtPricePerUnit", price)
    End Function

    Public Shared Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        ' A new connection each call; values bind to @p0, @p1 and so on, and INSERT or DELETE
        ' statements leave an empty table.
        Using cnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("DB_CONNECTION"), "Server=127.0.0.1;Port=3307;Database=pos;Uid=pos;Pwd=pos;SslMode=Disabled"))
            cnn.Open()
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim dt As New DataTable
            dt.Load(cmd.ExecuteReader())
            Return dt
        End Using
    End Function
End Class
