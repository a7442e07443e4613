<%@ Page Language="vb" AutoEventWireup="false" CodeFile="default.aspx.vb" Inherits="admin_passwordresetportal_verificationpolicies_default" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">

    <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
    <link href="~/App_Themes/Menu.Metro.css" rel="stylesheet" type="text/css" />

<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8136.min.js"></script>
<title></title>
    <asp:Literal ID="litHead" runat="server" />

    <telerik:RadCodeBlock runat="server">
        <style type="text/css">
            .RadGrid_Metro .rgFilterRow input[type=text]
            {
                width: auto;
            }
            /* <%= Telerik.Web.SkinRegistrar.GetWebResourceUrl(Page, GetType(Telerik.Web.UI.RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png") %> */
        </style>
        <script type="text/javascript">
            $(document).ready(function ()
            {
                repositionRadWindow();
            });
        </script>
    </telerik:RadCodeBlock>

    <telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
<script type="text/javascript">
    function onGridMenuClicked(sender, eventArgs) {
        var item = eventArgs.get_item();

        if (item.get_text() == 'Send Enrollment Email 1') {
            var alertMessage = "Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, or who have received this enrollment email in the past.";
            var proceed = confirm(alertMessage);
            if (!proceed) {
                eventArgs.set_cancel(true);
                sender.findItemByValue("RootMenu").close();
            }
        }

        if (item.get_text() == 'Send Enrollment Email 2') {
            var alertMessage = "Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, who have received this enrollment email in the past, or who are yet to receive Enrollment Email 1.";
            var proceed = confirm(alertMessage);
            if (!proceed) {
                eventArgs.set_cancel(true);
                sender.findItemByValue("RootMenu").close();
            }
        }

        if (item.get_text() == 'Send Enrollment Email 3') {
            var alertMessage = "Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, who have received this enrollment email in the past, or who are yet to receive Enrollment Email 2.";
            var proceed = confirm(alertMessage);
            if (!proceed) {
                eventArgs.set_cancel(true);
                sender.findItemByValue("RootMenu").close();
            }
        }
    }


    function showLoadingAnimation() {
        $('#LoadingAnimation').show();
    }
</script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
     <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeOut="3600"></telerik:RadScriptManager>
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="RadGrid1">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="RadGrid1" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
            </AjaxSettings>
        </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
        <div id="paddingContainer" class="paddingContainer">
     <div class="title"><asp:Image runat="server" ID="Image2" ImageUrl="~/images/black-user-account-policies-16.png" 
        ImageAlign="Baseline" />&nbsp;Verification Policies</div> 
    <div class="line" style="width: 240px;"></div> 
    Verification Policies are used to correctly identify the user when they need to reset or unlock their domain account through the Password Reset Portal. To use one ore more Verification Policies, you need to:<br /><br />
    1. Configure settings as appropriate for the Verification Method<br />
    2. Customize each of the Enrollment emails<br />
    3. Apply the policy to the intended users or security groups.
    <br /><br />

    <!-- HierarchyLoadMode is required as part of MasterTableView so the expand/collapse images show for the Email Notification Groups rows -->
     <telerik:RadGrid ID="RadGrid1" AllowPaging="True" AllowSorting="True" 
        ShowStatusBar="True" runat="server" Skin="Metro" AutoGenerateColumns="False" 
        AllowFilteringByColumn="True" AllowColumnResize="True"
        PageSize="10" EnableLinqExpressions="False">
        <MasterTableView DataKeyNames="VerificationPolicyID,PolicyName,TotalUsers" ClientDataKeyNames="VerificationPolicyID,PolicyName" 
            PagerStyle-Mode="Advanced" HierarchyLoadMode="ServerBind">
            <NestedViewSettings DataSourceID="SqlDataSource2">
                <ParentTableRelation>
                    <telerik:GridRelationFields DetailKeyField="VerificationPolicyID" MasterKeyField="VerificationPolicyID" />
                </ParentTableRelation>
            </NestedViewSettings>
            <NestedViewTemplate>
        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->
        <asp:Label runat="server" ID="Label1" Visible="False" Text='<%# Bind("VerificationPolicyID") %>' />
        
        <asp:Repeater ID="Repeater1" DataSourceID="SqlDataSource2" runat="server">
                    <ItemTemplate>
             
                 <div style="padding-left: 83px; padding-bottom: 5px;">
                     <asp:Image runat="server" ID="SecurityGroupImage" BorderWidth="0px" 
                                 Style="vertical-align: middle; width: 12px; height: 12px;" 
                                 ImageUrl='<%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem,"UserID").ToString) = "0", "~/images/allusers_12x12.png", IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem,"UserID").ToString) = "", "~/images/securitygroups.png", "~/images/useraccount.png")) %>' />
                     <%# HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem,"Name")) %> 
                     <%# IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem,"UserID").ToString) = "0", "", IIf(HttpUtility.HtmlEncode(DataBinder.Eval(Container.DataItem,"UserID").ToString) = "", "(AD Security Group)", "(" & HttpUtility.HtmlEncode(Eval("UserID")) & ")")) %>
                     <br />
                </div>

          </ItemTemplate>
                </asp:Repeater>
    </NestedViewTemplate>
            <Columns>
            
                <telerik:GridTemplateColumn UniqueName="ActionsColumn"  HeaderText="Actions" AllowFiltering="false" HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Left" HeaderStyle-Width="60" ItemStyle-Width="60">
                    <ItemTemplate>
        <telerik:RadMenu runat="server" ID="RadMenu1" Skin="Metro"  
                            style="padding-left: 15px; z-index: 10;" OnClientItemClicking="onGridMenuClicked"
                            BorderColor="Transparent" BackColor="Transparent" ForeColor="Transparent"   
                            ClickToOpen="True" ExpandAnimation-Duration="1" CollapseAnimation-Duration="1" OnItemClick="RadMenu1_ItemClick">
                            <Items>
                                <telerik:RadMenuItem GroupSettings-OffsetY="2" GroupSettings-OffsetX="1" PostBack="false" Value="RootMenu" style="height:18px; margin-top: -2px; cursor: pointer;" ImageUrl="~/images/action3.png" HoveredImageUrl="~/images/action3_hover.png" ExpandedImageUrl="~/images/action3_expanded.png">
                                    <Items>
                                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Apply Policy to Users" ImageUrl="~/images/black-user-accounts-16.png" style="cursor: pointer;" />    
                                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Send Enrollment Email 1" ImageUrl="~/images/black-email-templates-16.png" style="cursor: pointer;" />    
                                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Send Enrollment Email 2" ImageUrl="~/images/black-email-templates-16.png" style="cursor: pointer;" />    
                                        <telerik:RadMenuItem FocusedCssClass="BaseColor" Text="Send Enrollment Email 3" ImageUrl="~/images/black-email-templates-16.png" style="cursor: pointer;" />
                                    </Items>
                                </telerik:RadMenuItem>
                            </Items>
                        </telerik:RadMenu>
                    </ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="VerificationPolicyID" UniqueName="VerificationPolicyID"  SortExpression="VerificationPolicyID" DataType="System.Int32" HeaderText="VerificationPolicyID" Visible="false">
                    <ItemTemplate><%#Eval("VerificationPolicyID")%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn UniqueName="PolicyName" DataField="PolicyName"  SortExpression="PolicyName" HeaderText="Policy Name"  FilterControlWidth="200" HeaderStyle-HorizontalAlign="Left" ItemStyle-HorizontalAlign="Left">
                    <ItemTemplate>
            <asp:LinkButton ID="LinkButton1" runat="server" CssClass="GridHyperlink" CommandName="EditPolicy" CommandArgument='<%# Eval("VerificationPolicyID") %>'><%#HttpUtility.HtmlEncode(Eval("PolicyName"))%></asp:LinkButton>
            </ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="PolicyDescription" UniqueName="PolicyDescription" HeaderText="Policy Description"  SortExpression="PolicyDescription" DataType="System.String" FilterControlWidth="200"> 
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("PolicyDescription").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="TotalUsers" UniqueName="TotalUsers" HeaderText="Total Users"  SortExpression="TotalUsers" DataType="System.String" AllowFiltering="false"  HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-width="100">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("TotalUsers").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="EnrolledUsers" UniqueName="EnrolledUsers" HeaderText="Enrolled Users"  SortExpression="EnrolledUsers" DataType="System.String" AllowFiltering="false"  HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-width="100">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("EnrolledUsers").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="Email1Sent" UniqueName="Email1Sent" HeaderText="Email 1 Sent"  SortExpression="Email1Sent" DataType="System.String" AllowFiltering="false"  HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-width="100">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Email1Sent").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="Email2Sent" UniqueName="Email2Sent" HeaderText="Email 2 Sent"  SortExpression="Email2Sent" DataType="System.String" AllowFiltering="false"  HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-width="100">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Email2Sent").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                
                <telerik:GridTemplateColumn DataField="Email3Sent" UniqueName="Email3Sent" HeaderText="Email 3 Sent"  SortExpression="Email3Sent" DataType="System.String" AllowFiltering="false"  HeaderStyle-HorizontalAlign="Center" ItemStyle-HorizontalAlign="Center" HeaderStyle-width="100">
                    <ItemTemplate><%#HttpUtility.HtmlEncode(Eval("Email3Sent").ToString())%></ItemTemplate>
                </telerik:GridTemplateColumn>
                                
            </Columns>
        </MasterTableView>
        <GroupingSettings CaseSensitive="false" />
            <ClientSettings AllowColumnsReorder="True" ReorderColumnsOnClient="False" ColumnsReorderMethod="Reorder" EnableRowHoverStyle="true"> 
                <Selecting AllowRowSelect="False" />
                <Resizing AllowResizeToFit="true" AllowColumnResize="true" AllowRowResize="false" ResizeGridOnColumnResize="false" 
                    ClipCellContentOnResize="false" EnableRealTimeResize="false" />      
            </ClientSettings>
            <FilterMenu Skin="Metro" EnableTheming="True">
                <CollapseAnimation Duration="200" Type="OutQuint" />
        </FilterMenu>
    </telerik:RadGrid>
            <asp:SqlDataSource runat="server" ID="SqlDataSource2" ProviderName="System.Data.SqlClient" ConnectionString="<%$ ConnectionStrings:PasswordstateConnectionString %>"
        SelectCommand="SELECT PR_VerificationPolicies.VerificationPolicyID, PR_UserAccounts.UserID, COALESCE(PR_UserAccounts.FirstName, '') + ' ' + COALESCE(PR_UserAccounts.Surname, '') AS Name FROM [PR_UserAccounts] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPoliciesACL.UserID = PR_UserAccounts.UserID INNER JOIN [PR_VerificationPolicies] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID WHERE PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID UNION SELECT PR_VerificationPolicies.VerificationPolicyID, '' AS UserID, PR_SecurityGroups.SecurityGroupName As Name FROM [PR_SecurityGroups] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPoliciesACL.SecurityGroupID = PR_SecurityGroups.SecurityGroupID INNER JOIN [PR_VerificationPolicies] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID WHERE PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID UNION SELECT PR_VerificationPolicies.VerificationPolicyID, '0' AS UserID, 'All Users & Security Groups' As Name FROM [PR_VerificationPolicies] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID  WHERE PR_VerificationPoliciesACL.UserID = '0' AND PR_VerificationPoliciesACL.SecurityGroupID = 0 AND PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID ORDER BY Name">
        <SelectParameters>
            <asp:Parameter Name="VerificationPolicyID" />
        </SelectParameters>
    </asp:SqlDataSource>
    <div style="margin-top: 8px;">
    <asp:LinkButton ID="CheckForConflicstButton" runat="server" CssClass="stLink" OnClientClick="showLoadingAnimation();" causesValidation="false">Users In Multiple Policies</asp:LinkButton>&nbsp;|&nbsp;
    <asp:LinkButton ID="NoPoliciesButton" runat="server" CssClass="stLink" OnClientClick="showLoadingAnimation();" causesValidation="false">Users With No Policy</asp:LinkButton>&nbsp;|&nbsp;
    <div id="GridActions" runat="server" style="display:inline;">
        <telerik:RadComboBox ID="GridActionsComboBox" Width="160" runat="server" Skin="Metro" OnClientSelectedIndexChanging="GridActionsIndexChanging" AutoPostBack="True">
            <Items>
                <telerik:RadComboBoxItem Text="Grid Layout Actions..." Font-Italic="true" />
                <telerik:RadComboBoxItem Text="Save Grid Layout" Value="Save" ImageUrl="/images/black-save-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 10 Records" Value="10" ImageUrl="/images/black-bars-10-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 20 Records" Value="20" ImageUrl="/images/black-bars-20-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 30 Records" Value="30" ImageUrl="/images/black-bars-30-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 40 Records" Value="40" ImageUrl="/images/black-bars-40-16.png" />
                <telerik:RadComboBoxItem Text="Reset to 50 Records" Value="50" ImageUrl="/images/black-bars-50-16.png" />
                <telerik:RadComboBoxItem Text="Reset to All Records" Value="0" ImageUrl="/images/black-bars-all-16.png" />
            </Items>
        </telerik:RadComboBox>
        <asp:Image runat="server" ID="LoadingAnimation" BorderStyle="None" BorderWidth="0" 
        ImageUrl="~/images/loading.gif" ImageAlign="AbsMiddle" style="padding-left: 5px; display: none;" />
    </div>
    </div>
    </div>
    </div>
    </telerik:RadAjaxPanel>
    </div>
    
    </form>
</body>
</html>
