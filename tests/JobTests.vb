' One test a job of the Verification Policies screen, through the running site.
Imports System.Net
Imports Microsoft.Playwright
Imports Xunit

''' <summary>
''' Joining the "Site" collection hands every test here the one shared Site, so all of them hit the
''' same running server and database, and xUnit runs the collection's tests one at a time.
''' </summary>
<Collection("Site")>
Public Class JobTests
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub ListsEveryPolicyWithItsCountsInTheThemeAndThePagesOfTheSavedLayout()
        Dim policy As Integer = Site.NewPolicy("Listed", "Its description")
        Dim enrolled As String = Site.NewUser("Enrolled", enrolled:=1, sent1:=1)
        ' The last column is 0 for a named user; other tests put an empty user with a group ID for
        ' a security group, or user '0' for all users.
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({policy}, '{Site.NewUser("Plain")}', 0), ({policy}, '{enrolled}', 0)")
        ' Nine more policies make sure there are more than five rows, so a five-row layout has to
        ' go to a second page.
        For index As Integer = 1 To 9
            Site.NewPolicy("Paged" & index)
        Next

        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        Assert.Equal(HttpStatusCode.OK, page.Status)
        Assert.Contains("<style type=""text/css"">.BaseColor { background-color: #0072C6;", page.Html)
        Assert.Contains("<th align=""left"">Policy Name</th><th>Policy Description</th><th align=""center"" style=""width:100px;"">Total Users</th>", page.Html)
        ' Two users are listed. Only Enrolled has its enrolled and email-1 flags set, so the
        ' counts after the description read total 2, enrolled 1, email 1 sent 1, then 0 and 0 for
        ' emails 2 and 3.
        Assert.Contains("Listed Its description 2 1 1 0 0", page.RowText("Listed"))

        ' A saved layout of "5" for 1920x1080, the resolution Browser signs in with, sets five
        ' rows a page.
        page = New Browser(Site.NewAdmin("5")).Open()
        Dim firstPage = page.Rows()
        Assert.Equal(5, firstPage.Count)
        page.PostBack("RadGrid1$page1")
        Assert.Equal(5, page.Rows().Count)
        Assert.NotEqual(firstPage(0).Html, page.Rows()(0).Html)
        ' The link for the page now shown is rendered disabled.
        Assert.Contains("id=""RadGrid1_page1"" class=""aspNetDisabled""", page.Html)
    End Sub

    <Fact>
    Public Sub SendsAUserWithoutTheRoleToTheErrorPageAndARequestWithNoSessionToSignIn()
        ' An admin-role row whose role is not the one this page requires.
        Site.Sql("INSERT INTO SecurityAdminRoles VALUES ('other', 'PR Other Role')")
        Dim page As Browser = New Browser("other").Open()
        Assert.Equal(HttpStatusCode.Found, page.Status)
        Assert.Equal("/error/nonsecurityadmin.aspx", page.Location)

        ' With no sign-in there is no session cookie, so the redirect carries the page's path as
        ' an encoded, lower-case ReturnUrl.
        page = New Browser().Open()
        Assert.Equal(HttpStatusCode.Found, page.Status)
        Assert.Equal("/signin.aspx?ReturnUrl=%2fadmin%2fpasswordresetportal%2fverificationpolicies%2fdefault.aspx", page.Location)
    End Sub

    <Fact>
    Public Sub ExpandsEachPolicyToItsOwnUsersGroupsAndAllUsers()
        Dim first As Integer = Site.NewPolicy("Nested A")
        Dim second As Integer = Site.NewPolicy("Nested B")
        Site.NewPolicy("Nested C")
        Dim user As String = Site.NewUser("Alice")
        Site.Sql($"INSERT INTO PR_SecurityGroups VALUES ({first}, 'Group of A')")
        ' Nested A gets the named user Alice and the group whose ID equals the policy's. Nested B
        ' gets user '0', meaning all users. Nested C gets no rows at all.
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({first}, '{user}', 0), ({first}, '', {first}), ({second}, '0', 0)")

        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        Assert.EndsWith("Alice Tester (" & user & ") Group of A (AD Security Group)", page.RowText("Nested A"))
        ' RowText strips tags but leaves entities, so the ampersand stays encoded.
        Assert.EndsWith("All Users &amp; Security Groups", page.RowText("Nested B"))
        Assert.Contains("rgExpand", page.Row("Nested B").Html)
        ' A policy with no users or groups gets no expand control.
        Assert.DoesNotContain("rgExpand", page.Row("Nested C").Html)
        Assert.DoesNotContain("Tester", page.RowText("Nested C"))
    End Sub

    <Fact>
    Public Sub OpensTheEditPageOfTheClickedPolicy()
        Dim policy As Integer = Site.NewPolicy("Edited")
        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        ' The row's link button is addressed inside the row's naming container, for example
        ' "RadGrid1$i0$LinkButton1".
        page.PostBack(page.Row("Edited").Id & "$LinkButton1")
        Assert.Equal(HttpStatusCode.Found, page.Status)
        Assert.Equal("/admin/passwordresetportal/verificationpolicies/edit.aspx?VerificationPolicyID=" & policy, page.Location)
    End Sub

    <Fact>
    Public Sub AppliesThePolicyToUsersOnThePermissionsPage()
        ' The ampersand tests encoding twice: Row must be given the HTML-encoded name, and the
        ' redirect's query has to carry it as "+%26+".
        Dim policy As Integer = Site.NewPolicy("Sales & Marketing")
        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        ' The argument "0:0" names root 0, sub-item 0, in the stub menu's "root:index" form. Event
        ' validation passes because rendering registered that same argument.
        page.PostBack(page.Row("Sales &amp; Marketing").Id & "$RadMenu1", "0:0")
        Assert.Equal(HttpStatusCode.Found, page.Status)
        Assert.Equal("/admin/passwordresetportal/verificationpolicies/permissions.aspx?VerificationPolicyID=" & policy & "&policyname=Sales+%26+Marketing", page.Location)
    End Sub

    <Fact>
    Public Async Function SendsEnrollmentEmailOneAndShowsTheNewCountsButNotForAPolicyWithoutUsers() As Task
        Dim policy As Integer = Site.NewPolicy("Mailed")
        Site.NewPolicy("Unmailed")
        Dim user As String = Site.NewUser("Mailed")
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({policy}, '{user}', 0)")
        Dim admin As String = Site.NewAdmin()

        ' This HTTP session supplies the row IDs and the final postback, while the Chromium tab
        ' below signs in on its own.
        Dim page As Browser = New Browser(admin).Open()
        ' In Chromium, which dismisses the confirmation: the menu closes without a script error.
        Using playwright As IPlaywright = Await Microsoft.Playwright.Playwright.CreateAsync()
            Dim tab As IPage = Await (Await playwright.Chromium.LaunchAsync(New BrowserTypeLaunchOptions With {.ExecutablePath = "/usr/bin/chromium"})).NewPageAsync()
            Dim errors As New List(Of String)
            ' PageError collects uncaught script errors from the tab, so the Empty check below
            ' catches any failure in the click script or its handler.
            AddHandler tab.PageError, Sub(sender, message) errors.Add(message)
            Await tab.GotoAsync(Site.Root & "/signin.aspx?ReturnUrl=" & Site.PagePath)
            Await tab.FillAsync("[name=UserID]", admin)
            Await tab.FillAsync("[name=ScreenResolution]", "1920x1080")
            Await tab.ClickAsync("button")
            ' Postback IDs use '$' and client IDs use '_', so "RadGrid1$i0" becomes the element ID
            ' "RadGrid1_i0". The span holds the menu's root item.
            Dim menu As ILocator = tab.Locator("#" & page.Row("Mailed").Id.Replace("$", "_") & " span[data-value]")
            ' The image toggles the hidden list, which must be open before its item can be
            ' clicked.
            Await menu.Locator("img").ClickAsync()
            Await menu.GetByText("Send Enrollment Email 1").ClickAsync()
            Assert.Empty(errors)
            Assert.False(Await menu.Locator("ul").IsVisibleAsync())
        End Using
        ' Apostrophes are HTML-encoded in the onclick attribute, which names onGridMenuClicked as
        ' the client handler.
        Assert.Contains("radMenuItemClicking(this, &#39;onGridMenuClicked&#39;, &#39;Send Enrollment Email 1&#39;", page.Row("Mailed").Html)
        ' Unmailed has no users, so its email item is drawn disabled, with the reason as its
        ' tooltip.
        Assert.Contains("<li title=""This policy has not been applied to any users."" style=""color:#999"">Send Enrollment Email 1</li>", page.Row("Unmailed").Html)
        ' Index 1 under the first root is Send Enrollment Email 1; index 0 is Apply Policy to
        ' Users, as the earlier test shows.
        page.PostBack(page.Row("Mailed").Id & "$RadMenu1", "0:1")
        Assert.Equal("Email Notifications Successfully Sent", page.Popup())
        Assert.Equal({"Subject 1"}, Site.Mail(user))
        ' After the send, Mailed's user counts as having had email 1: total 1, enrolled 0, email 1
        ' sent 1.
        Assert.Contains("Mailed 1 0 1 0 0", page.RowText("Mailed"))
    End Function

    <Fact>
    Public Sub OpensTheUsersInMultiplePoliciesAndTheUsersWithNoPolicyPages()
        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        ' The button name is used exactly as the page spells it.
        Assert.Equal("/admin/passwordresetportal/verificationpolicies/checkconflicts.aspx", page.PostBack("CheckForConflicstButton").Location)
        ' The redirect response carries no hidden form fields, so the page is fetched again before
        ' the next postback reads them.
        page.Open()
        Assert.Equal("/admin/passwordresetportal/verificationpolicies/nopolicies.aspx", page.PostBack("NoPoliciesButton").Location)
    End Sub

    <Fact>
    Public Sub KeepsTheChosenLayoutForTheNextVisit()
        ' Thirty-one more policies leave more than 30 rows, so each layout of 10, 20 or 30 fills
        ' whole pages.
        For index As Integer = 1 To 31
            Site.NewPolicy("Layout" & index)
        Next
        ' With no saved layout, the grid falls back to ten rows.
        Dim user As String = Site.NewAdmin(Nothing)
        Dim page As Browser = New Browser(user).Open()
        Assert.Equal(10, page.Rows().Count)

        page.PostBack("GridActionsComboBox", layout:="20")
        Assert.Equal("Grid Settings Successfully Saved.", page.Popup())
        Assert.Equal(20, page.Rows().Count)
        ' After the change, the box returns to its prompt option.
        Assert.Contains("<option value=""Grid Layout Actions..."" selected=""selected"">", page.Html)
        Assert.Equal(20, New Browser(user).Open().Rows().Count)

        ' A layout of "0" shows every row with no pager, which is why more than 20 rows can
        ' appear.
        page.PostBack("GridActionsComboBox", layout:="0")
        Assert.DoesNotContain("RadGrid1_page", page.Html)
        Assert.True(New Browser(user).Open().Rows().Count > 20)

        ' Choosing 30 and then the Save entry must leave 30 rows both now and on a new visit.
        page = New Browser(user).Open().PostBack("GridActionsComboBox", layout:="30").PostBack("GridActionsComboBox", layout:="Save")
        Assert.Equal(30, page.Rows().Count)
        Assert.Equal(30, New Browser(user).Open().Rows().Count)
    End Sub

    <Fact>
    Public Sub DisablesTheLayoutBoxAndTheEmailItemsOnAPassiveNode()
        Dim policy As Integer = Site.NewPolicy("Passive")
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({policy}, '{Site.NewUser("Passive")}', 0)")
        ' passive:=True makes sign-in send PassiveNode=on.
        Dim page As Browser = New Browser(Site.NewAdmin(), passive:=True).Open()
        Assert.Contains("<select disabled=""disabled"" id=""GridActionsComboBox""", page.Html)
        ' On a passive node, the email item is disabled with an empty tooltip, unlike the no-users
        ' case, while Apply Policy stays a clickable link.
        Assert.Contains("<li title="""" style=""color:#999"">Send Enrollment Email 3</li>", page.Row("Passive").Html)
        Assert.Contains("&#39;Apply Policy to Users&#39;", page.Row("Passive").Html)
    End Sub
End Class
