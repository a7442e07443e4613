Imports System.Data
Imports System.Net.Mail
Imports Passwordstate

Namespace PasswordResetPortal

    Public Class VerificationPolicy

        ' One row per policy ("" gives them all), with the counts of its users that the grid shows.
        Public Shared Function QueryVerificationPolicies(ByVal VerificationPolicyID As String) As DataTable
            Dim Policies As DataTable = Common.QueryDatabase("SELECT VerificationPolicyID, PolicyName, PolicyDescription FROM PR_VerificationPolicies WHERE @VerificationPolicyID = '' OR VerificationPolicyID = @VerificationPolicyID ORDER BY PolicyName",
                "@VerificationPolicyID", VerificationPolicyID)
            For Each Column As String In {"TotalUsers", "EnrolledUsers", "Email1Sent", "Email2Sent", "Email3Sent"}
                Policies.Columns.Add(Column, GetType(Integer))
            Next
            For Each Policy As DataRow In Policies.Rows
                Dim Users As DataTable = QueryPolicyUsers(Policy("VerificationPolicyID"))
                Policy("TotalUsers") = Users.Rows.Count
                Policy("EnrolledUsers") = Users.Select("Enrolled = 1").Length
                For EmailNumber As Integer = 1 To 3
                    Policy("Email" & EmailNumber & "Sent") = Users.Select("Email" & EmailNumber & "Sent = 1").Length
                Next
            Next
            Return Policies
        End Function

        ' Sends enrollment email EmailNumber to each of the policy's users who has not enrolled, has not been sent it,
        ' and has been sent the email before it, then records the sending.
        Public Shared Sub SendEnrollmentEmail(ByVal VerificationPolicyID As String, ByVal EmailNumber As Integer)
            Dim Policy As DataRow = Common.QueryDatabase("SELECT * FROM PR_VerificationPolicies WHERE VerificationPolicyID = @VerificationPolicyID",
                "@VerificationPolicyID", VerificationPolicyID).Rows(0)
            Dim Mail As New SmtpClient()
            For Each User As DataRow In QueryPolicyUsers(VerificationPolicyID).Rows
                If User("Enrolled") = 0 AndAlso User("Email" & EmailNumber & "Sent") = 0 AndAlso (EmailNumber = 1 OrElse User("Email" & (EmailNumber - 1) & "Sent") = 1) Then
                    Dim Message As New MailMessage()
                    Message.To.Add(User("EmailAddress"))
                    Message.Subject = Policy("Email" & EmailNumber & "Subject")
                    Message.Body = Policy("Email" & EmailNumber & "Body")
                    Mail.Send(Message)
                    Common.QueryDatabase("UPDATE PR_UserAccounts SET Email" & EmailNumber & "Sent = 1 WHERE UserID = @UserID", "@UserID", User("UserID"))
                End If
            Next
        End Sub

        ' A policy's users, each once: those named in its ACL, the members of the security groups named there, and
        ' every user when it holds the all-users row (UserID '0', SecurityGroupID 0).
        Private Shared Function QueryPolicyUsers(ByVal VerificationPolicyID As String) As DataTable
            Return Common.QueryDatabase("SELECT UserID, EmailAddress, Enrolled, Email1Sent, Email2Sent, Email3Sent FROM PR_UserAccounts " &
                "WHERE UserID IN (SELECT UserID FROM PR_VerificationPoliciesACL WHERE VerificationPolicyID = @VerificationPolicyID) " &
                "OR UserID IN (SELECT PR_SecurityGroupMembers.UserID FROM PR_SecurityGroupMembers INNER JOIN PR_VerificationPoliciesACL ON PR_VerificationPoliciesACL.SecurityGroupID = PR_SecurityGroupMembers.SecurityGroupID WHERE PR_VerificationPoliciesACL.VerificationPolicyID = @VerificationPolicyID) " &
                "OR EXISTS (SELECT VerificationPolicyID FROM PR_VerificationPoliciesACL WHERE VerificationPolicyID = @VerificationPolicyID AND UserID = '0' AND SecurityGroupID = 0)",
                "@VerificationPolicyID", VerificationPolicyID)
        End Function

    End Class

End Namespace
