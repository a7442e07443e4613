' The rules that the jobs rest on: who is a policy's user, who gets each enrollment email, and whose layout is kept.
Imports Xunit

<Collection("Site")>
Public Class RuleTests
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub CountsAUserNamedAndInAGroupOnceAndEveryUserForTheAllUsersRow()
        Dim policy As Integer = Site.NewPolicy("Counted")
        Dim named As String = Site.NewUser("Named")
        Site.Sql($"INSERT INTO PR_SecurityGroups VALUES ({policy}, 'Counted group')")
        ' Named is both a member of the policy's group and a named user of the policy.
        Site.Sql($"INSERT INTO PR_SecurityGroupMembers VALUES ({policy}, '{named}'), ({policy}, '{Site.NewUser("Member")}')")
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({policy}, '{named}', 0), ({policy}, '', {policy})")
        Dim everyone As Integer = Site.NewPolicy("Everyone")
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({everyone}, '0', 0)")

        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        ' Named is counted once even though it is reached twice, so the total is Named plus
        ' Member, that is 2.
        Assert.Contains("Counted 2 0 0 0 0", page.RowText("Counted"))
        ' The all-users row counts every account in the table. The trailing space stops a longer
        ' number that merely starts with the same digits from matching.
        Assert.Contains("Everyone " & Site.Sql("SELECT COUNT(*) FROM PR_UserAccounts") & " ", page.RowText("Everyone"))
    End Sub

    <Fact>
    Public Sub SendsEachEmailOnlyToUsersNotEnrolledNotYetSentItAndSentThePreviousOne()
        Dim policy As Integer = Site.NewPolicy("Rules")
        Dim enrolled As String = Site.NewUser("Enrolled", enrolled:=1)
        Dim sentFirst As String = Site.NewUser("SentFirst", sent1:=1)
        Dim grouped As String = Site.NewUser("Grouped")
        Dim named As String = Site.NewUser("Named")
        Site.Sql($"INSERT INTO PR_SecurityGroups VALUES ({policy}, 'Rules group')")
        Site.Sql($"INSERT INTO PR_SecurityGroupMembers VALUES ({policy}, '{grouped}')")
        Site.Sql($"INSERT INTO PR_VerificationPoliciesACL VALUES ({policy}, '{enrolled}', 0), ({policy}, '{sentFirst}', 0), ({policy}, '{named}', 0), ({policy}, '', {policy})")

        Dim page As Browser = New Browser(Site.NewAdmin()).Open()
        ' The emails go in the order 2, 1, 3. Email 2 reaches only SentFirst, which already had
        ' email 1. Email 1 then reaches Grouped and Named but not Enrolled. Email 3 reaches only
        ' SentFirst, which now has email 2.
        page.PostBack(page.Row("Rules").Id & "$RadMenu1", "0:2")
        page.PostBack(page.Row("Rules").Id & "$RadMenu1", "0:1")
        page.PostBack(page.Row("Rules").Id & "$RadMenu1", "0:3")

        Assert.Empty(Site.Mail(enrolled))
        Assert.Equal({"Subject 2", "Subject 3"}, Site.Mail(sentFirst).OrderBy(Function(subject) subject))
        Assert.Equal({"Subject 1"}, Site.Mail(grouped))
        Assert.Equal({"Subject 1"}, Site.Mail(named))
        ' Four users in total: 1 enrolled, 3 with email 1 (SentFirst, Grouped, Named), 1 with
        ' email 2, and 1 with email 3.
        Assert.Contains("Rules 4 1 3 1 1", page.RowText("Rules"))
    End Sub

    <Fact>
    Public Sub KeepsTheLayoutForEachUserAndScreenResolution()
        For index As Integer = 1 To 21
            Site.NewPolicy("Kept" & index)
        Next
        Dim user As String = Site.NewAdmin(Nothing)
        Call New Browser(user).Open().PostBack("GridActionsComboBox", layout:="20")

        Assert.Equal(20, New Browser(user).Open().Rows().Count)
        ' Layouts are stored per resolution, so signing in at 1280x1024 finds no saved layout and
        ' shows the default ten rows.
        Assert.Equal(10, New Browser(user, "1280x1024").Open().Rows().Count)
        ' A different admin with no saved layout also gets ten rows.
        Assert.Equal(10, New Browser(Site.NewAdmin(Nothing)).Open().Rows().Count)
    End Sub
End Class
