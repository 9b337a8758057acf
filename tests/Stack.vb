Imports System.Net
Imports System.Net.Http

''' <summary>
''' The programs as run/start.sh starts them: the SQL Server stand-in, the database it made and
''' the web applications on 127.0.0.1 (ports from run/env.sh).
''' </summary>
Public Module Stack

    Public ReadOnly Root As String = FindRoot()

    Public ReadOnly Property TdsServer As String
        Get
            Return "127.0.0.1," & (If(Environment.GetEnvironmentVariable("AO_TDS_PORT"), "14330"))
        End Get
    End Property

    Public ReadOnly Property WebBase As String
        Get
            Return "http://127.0.0.1:" & (If(Environment.GetEnvironmentVariable("AO_WEB_PORT"), "8080"))
        End Get
    End Property

    Public Function ConnectionString(Optional database As String = Nothing) As String
        database = If(database, If(Environment.GetEnvironmentVariable("AO_DATABASE"), "AO2016"))
        Return "Data Source=" & TdsServer & ";Initial Catalog=" & database & ";User ID=sa;Password=sa;"
    End Function

    Public Function Scalar(sql As String, Optional database As String = Nothing) As Object
        Using cn As New SqlConnection(ConnectionString(database))
            cn.Open()
            Return New SqlCommand(sql, cn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>Runs a statement on AO2016 with its values as parameters @p0, @p1, ...; the first column of the first row.</summary>
    Public Function Exec(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(ConnectionString())
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The fields of a post: names and values in turn.</summary>
    Public Function Fields(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 2 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>The attachments of the mail the mail sink received for the recipient with the subject: file name and text.</summary>
    Public Function MailAttachments(subject As String, Optional recipient As String = "boss@example.test") As Dictionary(Of String, String)
        Dim mailDir = Path.Combine(If(Environment.GetEnvironmentVariable("AO_RUN"), Path.Combine(Stack.Root, ".run")), "mail")
        Dim mail As String = Nothing
        For i = 1 To 50
            mail = Directory.GetFiles(mailDir, "*.eml").Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(m) Regex.IsMatch(m, "^Subject: " & Regex.Escape(subject) & "\r?$", RegexOptions.Multiline) AndAlso m.Contains(recipient))
            If mail IsNot Nothing Then Exit For
            Threading.Thread.Sleep(200)
        Next
        Assert.NotNull(mail)
        Return Regex.Matches(mail, "Content-Disposition: attachment; filename=""?([^""\r\n]+)""?\r?\n(?:[^\r\n]+\r?\n)*\r?\n([A-Za-z0-9+/=\r\n]+)", RegexOptions.IgnoreCase).Cast(Of Match)().ToDictionary(
            Function(m) m.Groups(1).Value, Function(m) Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Groups(2).Value.Replace(vbCr, "").Replace(vbLf, ""))))
    End Function

    ''' <summary>The first group of the pattern in the page; the test fails where the page has none.</summary>
    Public Function Find(html As String, pattern As String) As String
        Dim m = Regex.Match(html, pattern)
        Assert.True(m.Success, "not found: " & pattern)
        Return m.Groups(1).Value
    End Function

    ''' <summary>A contact as the contact page saves one (shown name, last name, active, dates); returns its id.</summary>
    Public Function NewContact(name As String) As Guid
        Dim id = Guid.NewGuid()
        Exec("INSERT INTO contact (contact_id, contact_name, clc_contact_name_display, last_name, ol_client_id, clc_flag_active, create_date, modify_date) VALUES (@p0, @p1, @p1, @p1, 1, 1, @p2, @p2)",
             id, name, Date.Now)
        Return id
    End Function

    ''' <summary>Logs in and opens the contact's record, which hands the contact to its tabs.</summary>
    Public Function OpenContact(id As Guid) As WebUser
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Contact/ContactEdit.aspx?Page=Contact&ContactId=" & id.ToString())
        Return user
    End Function

    ''' <summary>A name no other test run has: the prefix, a hyphen and eight hex digits.</summary>
    Public Function Unique(prefix As String) As String
        Return prefix & "-" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>Logs in as Admin and opens the project record, which makes it the session's project.</summary>
    Public Function OpenProject(projectId As Guid) As WebUser
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Project/ProjectDetailView.aspx?pid=" & projectId.ToString())
        Return user
    End Function

    Private Function FindRoot() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d, "AO.sln"))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return d
    End Function

End Module

''' <summary>
''' A browser's part in a WebForms exchange: keeps the cookies (the session), follows redirects,
''' and posts a page back with its hidden fields, the fields a user fills and the button pressed.
''' </summary>
Public Class WebUser
    Private ReadOnly _client As HttpClient
    Private ReadOnly _cookies As New CookieContainer()
    Public Property Html As String = ""
    Public Property Url As Uri

    ''' <summary>
    ''' The session of each user that logged in: 001 keeps a database connection open for every
    ''' session (Session("cnGlobal")), so the tests sign in again on the same session rather than
    ''' opening a new one each time, as one person in one browser does.
    ''' </summary>
    Private Shared ReadOnly Sessions As New Dictionary(Of String, String)

    Shared Sub New()
        ' Mono's HttpClient goes through ServicePointManager, which allows 2 connections to a host
        ServicePointManager.DefaultConnectionLimit = 100
    End Sub

    Public Sub New()
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = _cookies, .AllowAutoRedirect = True})
        _client.Timeout = TimeSpan.FromSeconds(90)
    End Sub

    Public Function [Get](path As String) As String
        Return Take(_client.GetAsync(Stack.WebBase & path).Result)
    End Function

    ''' <summary>Posts the current page back. An ImageButton is pressed as name.x / name.y.</summary>
    Public Function Post(fields As IDictionary(Of String, String), Optional button As String = Nothing, Optional imageButton As String = Nothing) As String
        Dim form = HiddenFields(fields)
        form.AddRange(fields)
        If button IsNot Nothing Then
            Dim value = Regex.Match(Html, "name=""" & Regex.Escape(button) & """[^>]*value=""([^""]*)""").Groups(1).Value
            form.Add(New KeyValuePair(Of String, String)(button, value))
        End If
        If imageButton IsNot Nothing Then
            form.Add(New KeyValuePair(Of String, String)(imageButton & ".x", "1"))
            form.Add(New KeyValuePair(Of String, String)(imageButton & ".y", "1"))
        End If
        ' encoded here: FormUrlEncodedContent refuses values as long as a big page's view state
        Dim body = String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value)))
        Return Take(_client.PostAsync(Url, New StringContent(body, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
    End Function

    ''' <summary>Posts the page back as multipart/form-data, as a page with a file box does: its hidden fields, the given fields and one file.</summary>
    Public Function PostFile(fields As IDictionary(Of String, String), fileField As String, fileName As String, data As Byte()) As String
        Using form As New MultipartFormDataContent()
            For Each f In HiddenFields(fields).Concat(fields)
                form.Add(New StringContent(f.Value), f.Key)
            Next
            form.Add(New ByteArrayContent(data), fileField, fileName)
            Return Take(_client.PostAsync(Url, form).Result)
        End Using
    End Function

    ''' <summary>The browser's own requests besides page posts (script calls, pictures), with the session cookie.</summary>
    Public ReadOnly Property Client As HttpClient
        Get
            Return _client
        End Get
    End Property

    ''' <summary>Logs in on 001's login page; the session cookie stays with this user.</summary>
    Public Function LogIn(Optional logon As String = "Admin", Optional password As String = "Admin") As String
        Dim site As New Uri(Stack.WebBase)
        Dim session As String = Nothing
        If Sessions.TryGetValue(logon, session) Then _cookies.Add(site, New Cookie("ASP.NET_SessionId", session, "/"))
        [Get]("/Default.aspx")
        Post(New Dictionary(Of String, String) From {{"txtUserName", logon}, {"txtPassword", password}}, imageButton:="ibOk")
        Dim cookie = _cookies.GetCookies(site)("ASP.NET_SessionId")
        If cookie IsNot Nothing Then Sessions(logon) = cookie.Value
        Return Html
    End Function

    ''' <summary>The current page's hidden fields, but those the post sets itself.</summary>
    Private Function HiddenFields(except As IDictionary(Of String, String)) As List(Of KeyValuePair(Of String, String))
        Dim form As New List(Of KeyValuePair(Of String, String))
        For Each m As Match In Regex.Matches(Html, "<input[^>]*type=""hidden""[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""").Groups(1).Value
            If name <> "" AndAlso Not except.ContainsKey(name) Then
                form.Add(New KeyValuePair(Of String, String)(name, WebUtility.HtmlDecode(Regex.Match(m.Value, "value=""([^""]*)""").Groups(1).Value)))
            End If
        Next
        Return form
    End Function

    Private Function Take(response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        response.Dispose()
        Return Html
    End Function
End Class
