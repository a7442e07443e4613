' Lists password reset verification policies in a Telerik grid and lets a security admin page,
' save the grid layout, send enrollment emails or open a policy's user permissions. The grid pulls
' its rows through NeedDataSource whenever it is rebound. ItemDataBound stores "ID¿Name" in each
' row's menu items, and the menu click handler splits that value back apart. The key
' "PR_VerificationPolicies" and the screen resolution tie the saved layout loaded at first request
' to the one saved from the combo box. The PassiveNode session flag turns off the layout combo and
' every email action.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Passwordstate
Imports PasswordResetPortal

Partial Class admin_passwordresetportal_verificationpolicies_default
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs on the first request only, so postbacks skip the role check and the layout
        ' load.
        If Not Page.IsPostBack Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine + Common.ReturnCSSStyling()
            ' The key must match the one passed to SaveGridSettings, or saved page sizes never
            ' come back.
            GridSetting.LoadGridSettings("PR_VerificationPolicies", Session("ScreenResolution"), RadGrid1)

            If Not SecurityAdmin.QueryIfSecurityAdminRole("PR Verification Policies") Then
                ' Passing True ends the response, so no more of the page runs for a caller who is
                ' not an admin.
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            If Session("PassiveNode") = True Then
                GridActionsComboBox.Enabled = False
            End If
        End If
    End Sub

#Region " RadGrid Code "
    Protected Sub RadGrid1_ItemCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.ItemCommand
        If e.CommandName = "EditPolicy" Then
            Response.Redirect("edit.aspx?VerificationPolicyID=" & e.CommandArgument)
        End If
    End Sub

    Protected Sub GridActionsComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles GridActionsComboBox.SelectedIndexChanged
        Dim SelectedValue As String = GridActionsComboBox.SelectedValue

        ' "0" means show all rows, so paging is turned off. A number such as "25" turns paging on
        ' with 25 rows per page. "Save" keeps the current size.
        If SelectedValue = "0" Then
            RadGrid1.AllowPaging = False
        Else
            If SelectedValue <> "Save" Then
                RadGrid1.AllowPaging = True
                RadGrid1.PageSize = SelectedValue
            Else
                ' The current page size replaces "Save", so the saved value is always a size or
                ' "0".
                SelectedValue = RadGrid1.PageSize
            End If
        End If

        GridSetting.SaveGridSettings("PR_VerificationPolicies", Session("ScreenResolution"), RadGrid1, SelectedValue)
        ' Going back to the first page keeps the current index inside the new page count. For
        ' example, page 5 at 10 rows no longer exists at 50 rows.
        RadGrid1.CurrentPageIndex = 0
        RadGrid1.Rebind()
        ' The combo goes back to its placeholder so the same choice can be picked again and still
        ' raise SelectedIndexChanged.
        GridActionsComboBox.SelectedValue = "Grid Layout Actions..."

        Dim Javascript As String = "displayPopupMessage('Grid Settings Successfully Saved.');"
        ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", Javascript, True)
    End Sub

    Protected Sub RadMenu1_ItemClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadMenuEventArgs)
        Dim CommandArguments As String = e.Item.Value

        ' The value comes from ItemDataBound in the form "ID¿Name". Index 0 is the policy ID and
        ' index 1 is its name.
        Dim CommandArgument() As String = CommandArguments.Split("¿"c)
        Dim MenuItem As String = e.Item.Text

        ' The menu item text picks the action, so these strings must match the texts looked up in
        ' ItemDataBound. The number sent is the enrollment email's sequence, 1 to 3.
        If MenuItem = "Send Enrollment Email 1" Then
            VerificationPolicy.SendEnrollmentEmail(CommandArgument(0), 1)
            ' Rebinding fetches the rows again, so the grid shows the policy data as it is after
            ' the send.
            RadGrid1.Rebind()

            Dim Javascript As String = "displayPopupMessage('Email Notifications Successfully Sent');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", Javascript, True)
        ElseIf MenuItem = "Send Enrollment Email 2" Then
            VerificationPolicy.SendEnrollmentEmail(CommandArgument(0), 2)
            RadGrid1.Rebind()

            Dim Javascript As String = "displayPopupMessage('Email Notifications Successfully Sent');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", Javascript, True)
        ElseIf MenuItem = "Send Enrollment Email 3" Then
            VerificationPolicy.SendEnrollmentEmail(CommandArgument(0), 3)
            RadGrid1.Rebind()

            Dim Javascript As String = "displayPopupMessage('Email Notifications Successfully Sent');"
            ScriptManager.RegisterStartupScript(Me, Me.GetType, "runJavaScript", Javascript, True)
        ElseIf MenuItem = "Apply Policy to Users" Then
            ' Only the name is URL-encoded, because it may hold spaces or '&'. The ID is placed in
            ' the query string as it is.
            Dim URL As String = "permissions.aspx?VerificationPolicyID=" & CommandArgument(0) & "&policyname=" & Web.HttpContext.Current.Server.UrlEncode(CommandArgument(1))
            Response.Redirect(URL)
        End If
    End Sub

    Protected Sub RadGrid1_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles RadGrid1.ItemDataBound
        If TypeOf e.Item Is Telerik.Web.UI.GridDataItem Then
            Dim RadMenu1 As Telerik.Web.UI.RadMenu = CType(e.Item.FindControl("RadMenu1"), Telerik.Web.UI.RadMenu)

            ' Each value is read by row index from the table's data keys, so all three fields must
            ' be declared as data key names on the grid.
            Dim VerificationPolicyID As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("VerificationPolicyID").ToString
            Dim PolicyName As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("PolicyName").ToString
            Dim TotalUsers As String = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("TotalUsers").ToString

            ' Every menu item gets the same value, and the click handler tells the items apart by
            ' their text.
            Dim CommandArg As String = VerificationPolicyID & "¿" & PolicyName
            RadMenu1.FindItemByText("Apply Policy to Users").Value = CommandArg
            RadMenu1.FindItemByText("Send Enrollment Email 1").Value = CommandArg
            RadMenu1.FindItemByText("Send Enrollment Email 2").Value = CommandArg
            RadMenu1.FindItemByText("Send Enrollment Email 3").Value = CommandArg

            ' TotalUsers is compared as text. A policy with no users gets its email items
            ' disabled, with a tooltip that gives the reason.
            If TotalUsers = "0" Then
                RadMenu1.FindItemByText("Send Enrollment Email 1").Enabled = False
                RadMenu1.FindItemByText("Send Enrollment Email 2").Enabled = False
                RadMenu1.FindItemByText("Send Enrollment Email 3").Enabled = False

                RadMenu1.FindItemByText("Send Enrollment Email 1").ToolTip = "This policy has not been applied to any users."
                RadMenu1.FindItemByText("Send Enrollment Email 2").ToolTip = "This policy has not been applied to any users."
                RadMenu1.FindItemByText("Send Enrollment Email 3").ToolTip = "This policy has not been applied to any users."
            End If

            ' On a passive node the email items are disabled whatever the user count is, but no
            ' tooltip is added.
            If Session("PassiveNode") = True Then
                RadMenu1.FindItemByText("Send Enrollment Email 1").Enabled = False
                RadMenu1.FindItemByText("Send Enrollment Email 2").Enabled = False
                RadMenu1.FindItemByText("Send Enrollment Email 3").Enabled = False
            End If
        End If
    End Sub

    Protected Sub RadGrid1_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        RadGrid1.DataSource = VerificationPolicy.QueryVerificationPolicies("")
    End Sub

    Protected Sub CheckForConflicstButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckForConflicstButton.Click
        Response.Redirect("checkconflicts.aspx")
    End Sub

    Protected Sub NoPoliciesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoPoliciesButton.Click
        Response.Redirect("nopolicies.aspx")
    End Sub

    ''' <summary>
    ''' For each nested view whose Label1 is empty, the expand button in the parent row is removed
    ''' by clearing its ExpandColumn cell. This runs after binding, so the label text is already
    ''' set.
    ''' </summary>
    Protected Sub RadGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadGrid1.PreRender
        Dim MasterTable As Telerik.Web.UI.GridTableView = RadGrid1.MasterTableView
        For Each item As Telerik.Web.UI.GridNestedViewItem In _
            MasterTable.GetItems(New Telerik.Web.UI.GridItemType() {Telerik.Web.UI.GridItemType.NestedView})
            Dim label1 As Label = CType(item.FindControl("Label1"), Label)
            If label1.Text = "" Then
                Dim parentItem As Telerik.Web.UI.GridDataItem = item.ParentItem
                Dim cell As TableCell = parentItem("ExpandColumn")
                cell.Controls.Clear()
            End If
        Next
    End Sub
#End Region

End Class
