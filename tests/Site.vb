' Starts the site with run.sh on its own ports, database and mail folder, and drives it over HTTP as a browser does.
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite
Imports Xunit

''' <summary>
''' The name ties this definition to each test class marked Collection("Site"), so xUnit builds one
''' Site for them all and disposes it after the last one.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

Public Class Site
    Implements IDisposable

    Public Const Root As String = "http://127.0.0.1:18080"
    Public Const PagePath As String = "/admin/passwordresetportal/verificationpolicies/default.aspx"
    ''' <summary>
    ''' Each run gets a fresh temporary folder, handed to run.sh; the tests then read portal.db and
    ''' mail/new from it.
    ''' </summary>
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "portal-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Server As Process
    ''' <summary>
    ''' NewName and NewPolicy share this counter, so names and policy IDs never repeat within a run.
    ''' For example, NewUser gives "user1" and the next NewPolicy gets ID 2.
    ''' </summary>
    Private Count As Integer

    Public Sub New()
        ' run.sh is given the port from Root and the data folder.
        Server = Process.Start(New ProcessStartInfo("bash", {Path.Combine(RepositoryFolder(), "run.sh"), "18080", Data}) With {.RedirectStandardOutput = True})
        Do
            Dim line As String = Server.StandardOutput.ReadLine()
            If line Is Nothing Then Throw New InvalidOperationException("run.sh ended before it started the site")
            If line.StartsWith("http://") Then Exit Do
        Loop
        ' The rest of the output is drained in the background so the server cannot block on a full
        ' output pipe.
        Server.StandardOutput.ReadToEndAsync()
        Using client As New HttpClient()
            ' The sign-in page is polled for up to 120 seconds. A refused connection surfaces
            ' through Result as an AggregateException, which is swallowed so the next attempt can
            ' run.
            For attempt As Integer = 1 To 120
                Try
                    If client.GetAsync(Root & "/signin.aspx").Result.IsSuccessStatusCode Then Exit For
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' CallerFilePath fills in this source file's path when it is compiled. Two GetDirectoryName
    ''' steps go from tests/Site.vb up to the folder that holds run.sh.
    ''' </summary>
    Private Shared Function RepositoryFolder(<CallerFilePath> Optional source As String = "") As String
        Return Path.GetDirectoryName(Path.GetDirectoryName(source))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) ends the whole process tree, meaning bash and everything run.sh started,
        ' before the data folder is deleted.
        Server.Kill(True)
        Server.WaitForExit()
        Directory.Delete(Data, True)
    End Sub

    ''' <summary>
    ''' Each call opens its own connection and returns the first column of the first row, or Nothing
    ''' for statements that return no rows, such as an INSERT.
    ''' </summary>
    Public Function Sql(statement As String) As Object
        Using connection As New SqliteConnection("Data Source=" & Path.Combine(Data, "portal.db"))
            connection.Open()
            Return New SqliteCommand(statement, connection).ExecuteScalar()
        End Using
    End Function

    Public Function NewName(prefix As String) As String
        Count += 1
        Return prefix & Count
    End Function

    ' A policy with its three emails' texts; returns its ID.
    Public Function NewPolicy(name As String, Optional description As String = "") As Integer
        Count += 1
        ' The nine columns are the ID, name, description and three subject-and-body pairs, which
        ' Mail later matches as "Subject 1" to "Subject 3".
        Sql($"INSERT INTO PR_VerificationPolicies VALUES ({Count}, '{name}', '{description}', 'Subject 1', 'Body 1', 'Subject 2', 'Body 2', 'Subject 3', 'Body 3')")
        Return Count
    End Function

    ' A user whose mail goes to user@test; enrolled and the emails sent as given.
    Public Function NewUser(firstName As String, Optional enrolled As Integer = 0, Optional sent1 As Integer = 0, Optional sent2 As Integer = 0) As String
        Dim user As String = NewName("user")
        ' The columns are ID, first name, last name, mail address, the enrolled flag and the email
        ' 1, 2 and 3 sent flags; email 3 always starts unsent.
        Sql($"INSERT INTO PR_UserAccounts VALUES ('{user}', '{firstName}', 'Tester', '{user}@test', {enrolled}, {sent1}, {sent2}, 0)")
        Return user
    End Function

    ' A user with the page's security-admin role and, unless Nothing, a layout kept for 1920x1080.
    Public Function NewAdmin(Optional layout As String = "0") As String
        Dim user As String = NewName("admin")
        Sql($"INSERT INTO SecurityAdminRoles VALUES ('{user}', 'PR Verification Policies')")
        ' The default layout "0" shows every row on one page, so Row can find any policy however
        ' many exist.
        If layout IsNot Nothing Then Sql($"INSERT INTO GridSettings VALUES ('{user}', 'PR_VerificationPolicies', '1920x1080', '{layout}')")
        Return user
    End Function

    ' The subjects of the mail that reached user@test.
    Public Function Mail(user As String) As List(Of String)
        ' Each file in mail/new is one message. A missing folder means no mail has been delivered
        ' yet, so the result is an empty list.
        Dim folder As String = Path.Combine(Data, "mail", "new")
        If Not Directory.Exists(folder) Then Return New List(Of String)
        Return Directory.GetFiles(folder).Select(Function(file) IO.File.ReadAllText(file)).
            Where(Function(message) Regex.IsMatch(message, "^To: " & user & "@test\r?$", RegexOptions.Multiline)).
            Select(Function(message) Regex.Match(message, "^Subject: (.*?)\r?$", RegexOptions.Multiline).Groups(1).Value).ToList()
    End Function
End Class

Public Class Browser
    ''' <summary>
    ''' With redirects off, the tests see each 302 and its Location. The cookie container keeps the
    ''' sign-in session cookie across requests.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = New CookieContainer()})
    Public Status As HttpStatusCode
    Public Location As String
    Public Html As String

    ' Signs in through the sign-in stand-in, unless user is Nothing.
    Public Sub New(Optional user As String = Nothing, Optional resolution As String = "1920x1080", Optional passive As Boolean = False)
        ' Without a user, no cookie is set, so Open gets the sign-in redirect.
        If user Is Nothing Then Return
        Dim form As New Dictionary(Of String, String) From {{"UserID", user}, {"ScreenResolution", resolution}}
        If passive Then form("PassiveNode") = "on"
        Send("/signin.aspx?ReturnUrl=" & Site.PagePath, form)
        ' A successful sign-in must redirect back to the page named in ReturnUrl.
        Assert.Equal(Site.PagePath, Location)
    End Sub

    Public Function Open() As Browser
        Send(Site.PagePath, Nothing)
        Return Me
    End Function

    ' Posts the page back as the browser does when target raises an event; layout is the layout box's new value.
    Public Function PostBack(target As String, Optional argument As String = "", Optional layout As String = Nothing) As Browser
        ' View state, event validation and the other hidden inputs come from the last response,
        ' matched only in the attribute order name, id, value, and HTML-decoded back to their
        ' posted form. A repeated field name would make ToDictionary throw.
        Dim form As Dictionary(Of String, String) = Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""").
            ToDictionary(Function(field) field.Groups(1).Value, Function(field) WebUtility.HtmlDecode(field.Groups(2).Value))
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        ' With no layout given, the option currently selected is posted again, as a real browser
        ' would; if none is selected, an empty value is posted.
        form("GridActionsComboBox") = If(layout, Regex.Match(Html, "<option value=""([^""]*)"" selected").Groups(1).Value)
        Send(Site.PagePath, form)
        Return Me
    End Function

    Private Sub Send(address As String, form As Dictionary(Of String, String))
        Dim response As HttpResponseMessage = If(form Is Nothing, Client.GetAsync(Site.Root & address).Result,
            Client.PostAsync(Site.Root & address, New FormUrlEncodedContent(form)).Result)
        Status = response.StatusCode
        ' Location is Nothing when the response is not a redirect.
        Location = response.Headers.Location?.OriginalString
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    ' The grid rows: each one's ID in postbacks ("RadGrid1$i0"), and its markup up to the next row.
    Public Function Rows() As List(Of (Id As String, Html As String))
        ' Singleline lets a row span lines. The lazy match stops at the next item row, a bare <tr>
        ' or the end of a table, whichever comes first.
        Return Regex.Matches(Html, "<tr id=""RadGrid1_(i\d+)"">(.*?)(?=<tr id=""RadGrid1_i|<tr>|</table>)", RegexOptions.Singleline).
            Select(Function(row) ("RadGrid1$" & row.Groups(1).Value, row.Groups(2).Value)).ToList()
    End Function

    Public Function Row(policy As String) As (Id As String, Html As String)
        ' Single throws unless exactly one row links that name, and the name must be given as it
        ' appears in the markup, e.g. "Sales &amp; Marketing".
        Return Rows().Single(Function(item) item.Html.Contains(">" & policy & "</a>"))
    End Function

    ' A policy's row as text: its menu, name, description and counts, then its nested view.
    Public Function RowText(policy As String) As String
        ' Each tag becomes a space and runs of whitespace collapse into one, so cells read as
        ' "Listed Its description 2 1 1 0 0"; entities stay encoded.
        Return Regex.Replace(Regex.Replace(Row(policy).Html, "<[^>]*>", " "), "\s+", " ").Trim()
    End Function

    Public Function Popup() As String
        ' The result is the message of the first displayPopupMessage call in the response, or an
        ' empty string when there is none.
        Return Regex.Match(Html, "displayPopupMessage\('([^']*)'\)").Groups(1).Value
    End Function
End Class
