Imports System.Globalization
Imports System.Web
Imports System.Web.Compilation
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class admin_passwordresetportal_verificationpolicies_default_aspx
        Inherits Global.admin_passwordresetportal_verificationpolicies_default
        Implements System.Web.SessionState.IRequiresSessionState

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/passwordresetportal/verificationpolicies/default.aspx"
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildMenuStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/Menu.Metro.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildLitHead() As Literal
            Dim literal As New Literal()
            litHead = literal
            literal.ID = "litHead"
            Return literal
        End Function

        Private Function BuildStartupCodeBlock() As RadCodeBlock
            Dim codeBlock As New RadCodeBlock()
            codeBlock.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderStartupCodeBlock))
            Return codeBlock
        End Function

        Private Sub RenderStartupCodeBlock(writer As HtmlTextWriter, parameterContainer As Control)
            writer.Write(String.Join(vbCrLf, New String() {
                "",
                "        <style type=""text/css"">",
                "            .RadGrid_Metro .rgFilterRow input[type=text]",
                "            {",
                "                width: auto;",
                "            }",
                "            /* "}))
            writer.Write(Telerik.Web.SkinRegistrar.GetWebResourceUrl(Me.Page, GetType(RadGrid), "Telerik.Web.UI.Skins.Metro.Common.radActionsSprite.png"))
            writer.Write(String.Join(vbCrLf, New String() {
                " */",
                "        </style>",
                "        <script type=""text/javascript"">",
                "            $(document).ready(function ()",
                "            {",
                "                repositionRadWindow();",
                "            });",
                "        </script>",
                "    "}))
        End Sub

        Private Function BuildRadCodeBlock1() As RadCodeBlock
            Dim codeBlock As New RadCodeBlock()
            RadCodeBlock1 = codeBlock
            codeBlock.ID = "RadCodeBlock1"
            Dim script As New LiteralControl(String.Join(vbCrLf, New String() {
                "",
                "<script type=""text/javascript"">",
                "    function onGridMenuClicked(sender, eventArgs) {",
                "        var item = eventArgs.get_item();",
                "",
                "        if (item.get_text() == 'Send Enrollment Email 1') {",
                "            var alertMessage = ""Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, or who have received this enrollment email in the past."";",
                "            var proceed = confirm(alertMessage);",
                "            if (!proceed) {",
                "                eventArgs.set_cancel(true);",
                "                sender.findItemByValue(""RootMenu"").close();",
                "            }",
                "        }",
                "",
                "        if (item.get_text() == 'Send Enrollment Email 2') {",
                "            var alertMessage = ""Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, who have received this enrollment email in the past, or who are yet to receive Enrollment Email 1."";",
                "            var proceed = confirm(alertMessage);",
                "            if (!proceed) {",
                "                eventArgs.set_cancel(true);",
                "                sender.findItemByValue(""RootMenu"").close();",
                "            }",
                "        }",
                "",
                "        if (item.get_text() == 'Send Enrollment Email 3') {",
                "            var alertMessage = ""Are you sure you want to send this Enrollment Email? Emails will not be sent to users who have already enrolled, who have received this enrollment email in the past, or who are yet to receive Enrollment Email 2."";",
                "            var proceed = confirm(alertMessage);",
                "            if (!proceed) {",
                "                eventArgs.set_cancel(true);",
                "                sender.findItemByValue(""RootMenu"").close();",
                "            }",
                "        }",
                "    }",
                "",
                "",
                "    function showLoadingAnimation() {",
                "        $('#LoadingAnimation').show();",
                "    }",
                "</script>",
                ""}))
            Dim parser As IParserAccessor = codeBlock
            parser.AddParsedSubObject(script)
            Return codeBlock
        End Function

        Private Function BuildHead() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(BuildMenuStylesheetLink())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8136.min.js""></script>" & vbCrLf))
            parser.AddParsedSubObject(New HtmlTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(BuildStartupCodeBlock())
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            Return head
        End Function

        Private Function BuildRadScriptManager1() As RadScriptManager
            Dim scriptManager As New RadScriptManager()
            RadScriptManager1 = scriptManager
            scriptManager.ID = "RadScriptManager1"
            scriptManager.AsyncPostBackTimeout = 3600
            Return scriptManager
        End Function

        Private Function BuildRadAjaxManager1() As RadAjaxManager
            Dim ajaxManager As New RadAjaxManager()
            RadAjaxManager1 = ajaxManager
            ajaxManager.ApplyStyleSheetSkin(Me)
            ajaxManager.ID = "RadAjaxManager1"
            CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            Dim updatedGrid As New AjaxUpdatedControl()
            updatedGrid.ControlID = "RadGrid1"
            Dim gridSetting As New AjaxSetting()
            gridSetting.AjaxControlID = "RadGrid1"
            gridSetting.UpdatedControls.Add(updatedGrid)
            ajaxManager.AjaxSettings.Add(gridSetting)
            Return ajaxManager
        End Function

        Private Function BuildImage2() As Global.System.Web.UI.WebControls.Image
            Dim titleImage As New Global.System.Web.UI.WebControls.Image()
            Image2 = titleImage
            titleImage.ApplyStyleSheetSkin(Me)
            titleImage.ID = "Image2"
            titleImage.ImageUrl = "~/images/black-user-account-policies-16.png"
            titleImage.ImageAlign = WebControls.ImageAlign.Baseline
            Return titleImage
        End Function

        Private Function BuildPolicyIdLabel() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "Label1"
            label.Visible = False
            AddHandler label.DataBinding, AddressOf PolicyIdLabel_DataBinding
            Return label
        End Function

        Public Sub PolicyIdLabel_DataBinding(sender As Object, e As EventArgs)
            Dim label As Label = CType(sender, Label)
            If Me.Page.GetDataItem() IsNot Nothing Then
                label.Text = Convert.ToString(Me.Eval("VerificationPolicyID"), CultureInfo.CurrentCulture)
            End If
        End Sub

        Private Function BuildSecurityGroupImage() As Global.System.Web.UI.WebControls.Image
            Dim memberImage As New Global.System.Web.UI.WebControls.Image()
            memberImage.TemplateControl = Me
            memberImage.ApplyStyleSheetSkin(Me)
            memberImage.ID = "SecurityGroupImage"
            memberImage.BorderWidth = WebControls.Unit.Pixel(0)
            CType(memberImage, IAttributeAccessor).SetAttribute("Style", "vertical-align: middle; width: 12px; height: 12px;")
            AddHandler memberImage.DataBinding, AddressOf SecurityGroupImage_DataBinding
            Return memberImage
        End Function

        Public Sub SecurityGroupImage_DataBinding(sender As Object, e As EventArgs)
            Dim memberImage As Global.System.Web.UI.WebControls.Image = CType(sender, Global.System.Web.UI.WebControls.Image)
            Dim container As RepeaterItem = CType(memberImage.BindingContainer, RepeaterItem)
            memberImage.ImageUrl = Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID").ToString()) = "0", "~/images/allusers_12x12.png", IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID").ToString()) = "", "~/images/securitygroups.png", "~/images/useraccount.png")), CultureInfo.CurrentCulture)
        End Sub

        Private Function BuildMemberNameLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                     ")
            literal.SetStaticString(1, " " & vbCrLf & "                     ")
            literal.SetStaticString(2, vbCrLf & "                     <br />" & vbCrLf & "                </div>" & vbCrLf & vbCrLf & "          ")
            AddHandler literal.DataBinding, AddressOf MemberNameLiteral_DataBinding
            Return literal
        End Function

        Public Sub MemberNameLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As RepeaterItem = CType(literal.BindingContainer, RepeaterItem)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "Name")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID").ToString()) = "0", "", IIf(HttpUtility.HtmlEncode(DataBinder.Eval(container.DataItem, "UserID").ToString()) = "", "(AD Security Group)", "(" & HttpUtility.HtmlEncode(Me.Eval("UserID")) & ")")), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildMemberTemplate(container As Control)
            Dim literal As New LiteralControl(vbCrLf & "             " & vbCrLf & "                 <div style=""padding-left: 83px; padding-bottom: 5px;"">" & vbCrLf & "                     ")
            literal.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
            parser.AddParsedSubObject(BuildSecurityGroupImage())
            parser.AddParsedSubObject(BuildMemberNameLiteral())
        End Sub

        Private Function BuildMembersRepeater() As Repeater
            Dim repeater As New Repeater()
            repeater.TemplateControl = Me
            repeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildMemberTemplate))
            repeater.ID = "Repeater1"
            repeater.DataSourceID = "SqlDataSource2"
            Return repeater
        End Function

        Private Sub BuildNestedViewTemplate(container As Control)
            Dim commentLiteral As New LiteralControl(vbCrLf & "        <!-- Don't need to see the following label - it's just there so we can test in the RadGrid1_PreRender method if we need to hide the expansion arrow image if there are no records -->" & vbCrLf & "        ")
            commentLiteral.TemplateControl = Me
            Dim spacerLiteral As New LiteralControl(vbCrLf & "        " & vbCrLf & "        ")
            spacerLiteral.TemplateControl = Me
            Dim closingLiteral As New LiteralControl(vbCrLf & "    ")
            closingLiteral.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(commentLiteral)
            parser.AddParsedSubObject(BuildPolicyIdLabel())
            parser.AddParsedSubObject(spacerLiteral)
            parser.AddParsedSubObject(BuildMembersRepeater())
            parser.AddParsedSubObject(closingLiteral)
        End Sub

        Public Function ExtractNestedViewValues(container As Control) As System.Collections.Specialized.IOrderedDictionary
            Dim label As Label = CType(container.FindControl("Label1"), Label)
            Dim values As New System.Collections.Specialized.OrderedDictionary()
            If label IsNot Nothing Then
                values("VerificationPolicyID") = label.Text
            End If
            Return values
        End Function

        Private Function BuildApplyPolicyMenuItem() As RadMenuItem
            Dim item As New RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Apply Policy to Users"
            item.ImageUrl = "~/images/black-user-accounts-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildEnrollmentEmail1MenuItem() As RadMenuItem
            Dim item As New RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Send Enrollment Email 1"
            item.ImageUrl = "~/images/black-email-templates-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildEnrollmentEmail2MenuItem() As RadMenuItem
            Dim item As New RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Send Enrollment Email 2"
            item.ImageUrl = "~/images/black-email-templates-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildEnrollmentEmail3MenuItem() As RadMenuItem
            Dim item As New RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.FocusedCssClass = "BaseColor"
            item.Text = "Send Enrollment Email 3"
            item.ImageUrl = "~/images/black-email-templates-16.png"
            CType(item, IAttributeAccessor).SetAttribute("style", "cursor: pointer;")
            Return item
        End Function

        Private Function BuildActionsRootMenuItem() As RadMenuItem
            Dim item As New RadMenuItem()
            item.ApplyStyleSheetSkin(Me)
            item.GroupSettings.OffsetY = 2
            item.GroupSettings.OffsetX = 1
            item.PostBack = False
            item.Value = "RootMenu"
            CType(item, IAttributeAccessor).SetAttribute("style", "height:18px; margin-top: -2px; cursor: pointer;")
            item.ImageUrl = "~/images/action3.png"
            item.HoveredImageUrl = "~/images/action3_hover.png"
            item.ExpandedImageUrl = "~/images/action3_expanded.png"
            item.Items.Add(BuildApplyPolicyMenuItem())
            item.Items.Add(BuildEnrollmentEmail1MenuItem())
            item.Items.Add(BuildEnrollmentEmail2MenuItem())
            item.Items.Add(BuildEnrollmentEmail3MenuItem())
            Return item
        End Function

        Private Function BuildRadMenu1() As RadMenu
            Dim menu As New RadMenu()
            menu.TemplateControl = Me
            menu.ApplyStyleSheetSkin(Me)
            menu.ID = "RadMenu1"
            menu.Skin = "Metro"
            CType(menu, IAttributeAccessor).SetAttribute("style", "padding-left: 15px; z-index: 10;")
            menu.OnClientItemClicking = "onGridMenuClicked"
            menu.BorderColor = System.Drawing.Color.Transparent
            menu.BackColor = System.Drawing.Color.Transparent
            menu.ForeColor = System.Drawing.Color.Transparent
            menu.ClickToOpen = True
            menu.ExpandAnimation.Duration = 1
            menu.CollapseAnimation.Duration = 1
            menu.Items.Add(BuildActionsRootMenuItem())
            AddHandler menu.ItemClick, AddressOf RadMenu1_ItemClick
            Return menu
        End Function

        Private Sub BuildActionsTemplate(container As Control)
            Dim openingLiteral As New LiteralControl(vbCrLf & "        ")
            openingLiteral.TemplateControl = Me
            Dim closingLiteral As New LiteralControl(vbCrLf & "                    ")
            closingLiteral.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(openingLiteral)
            parser.AddParsedSubObject(BuildRadMenu1())
            parser.AddParsedSubObject(closingLiteral)
        End Sub

        Private Function BuildActionsColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActionsTemplate), Nothing)
            column.UniqueName = "ActionsColumn"
            column.HeaderText = "Actions"
            column.AllowFiltering = False
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            column.HeaderStyle.Width = WebControls.Unit.Pixel(60)
            column.ItemStyle.Width = WebControls.Unit.Pixel(60)
            Return column
        End Function

        Private Sub BuildPolicyIdTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf PolicyIdLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub PolicyIdLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Me.Eval("VerificationPolicyID"), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildPolicyIdColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPolicyIdTemplate), Nothing)
            column.DataField = "VerificationPolicyID"
            column.UniqueName = "VerificationPolicyID"
            column.SortExpression = "VerificationPolicyID"
            column.HeaderText = "VerificationPolicyID"
            column.DataType = GetType(Integer)
            column.Visible = False
            Return column
        End Function

        Private Function BuildPolicyNameLink() As LinkButton
            Dim link As New LinkButton()
            link.TemplateControl = Me
            link.ApplyStyleSheetSkin(Me)
            link.ID = "LinkButton1"
            link.CssClass = "GridHyperlink"
            link.CommandName = "EditPolicy"
            Dim nameLiteral As New DataBoundLiteralControl(1, 1)
            AddHandler nameLiteral.DataBinding, AddressOf PolicyNameLiteral_DataBinding
            Dim parser As IParserAccessor = link
            parser.AddParsedSubObject(nameLiteral)
            AddHandler link.DataBinding, AddressOf PolicyNameLink_DataBinding
            Return link
        End Function

        Public Sub PolicyNameLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("PolicyName")), CultureInfo.CurrentCulture))
        End Sub

        Public Sub PolicyNameLink_DataBinding(sender As Object, e As EventArgs)
            Dim link As LinkButton = CType(sender, LinkButton)
            link.CommandArgument = Convert.ToString(Me.Eval("VerificationPolicyID"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildPolicyNameTemplate(container As Control)
            Dim openingLiteral As New LiteralControl(vbCrLf & "            ")
            openingLiteral.TemplateControl = Me
            Dim closingLiteral As New LiteralControl(vbCrLf & "            ")
            closingLiteral.TemplateControl = Me
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(openingLiteral)
            parser.AddParsedSubObject(BuildPolicyNameLink())
            parser.AddParsedSubObject(closingLiteral)
        End Sub

        Private Function BuildPolicyNameColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPolicyNameTemplate), Nothing)
            column.UniqueName = "PolicyName"
            column.DataField = "PolicyName"
            column.SortExpression = "PolicyName"
            column.HeaderText = "Policy Name"
            column.FilterControlWidth = WebControls.Unit.Pixel(200)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Left
            Return column
        End Function

        Private Sub BuildPolicyDescriptionTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf PolicyDescriptionLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub PolicyDescriptionLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("PolicyDescription").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildPolicyDescriptionColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPolicyDescriptionTemplate), Nothing)
            column.DataField = "PolicyDescription"
            column.UniqueName = "PolicyDescription"
            column.SortExpression = "PolicyDescription"
            column.HeaderText = "Policy Description"
            column.FilterControlWidth = WebControls.Unit.Pixel(200)
            column.DataType = GetType(String)
            Return column
        End Function

        Private Sub BuildTotalUsersTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf TotalUsersLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub TotalUsersLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("TotalUsers").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildTotalUsersColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildTotalUsersTemplate), Nothing)
            column.DataField = "TotalUsers"
            column.UniqueName = "TotalUsers"
            column.SortExpression = "TotalUsers"
            column.HeaderText = "Total Users"
            column.AllowFiltering = False
            column.HeaderStyle.Width = WebControls.Unit.Pixel(100)
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            Return column
        End Function

        Private Sub BuildEnrolledUsersTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf EnrolledUsersLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub EnrolledUsersLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("EnrolledUsers").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildEnrolledUsersColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEnrolledUsersTemplate), Nothing)
            column.DataField = "EnrolledUsers"
            column.UniqueName = "EnrolledUsers"
            column.SortExpression = "EnrolledUsers"
            column.HeaderText = "Enrolled Users"
            column.AllowFiltering = False
            column.HeaderStyle.Width = WebControls.Unit.Pixel(100)
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            Return column
        End Function

        Private Sub BuildEmail1SentTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf Email1SentLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub Email1SentLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("Email1Sent").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildEmail1SentColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEmail1SentTemplate), Nothing)
            column.DataField = "Email1Sent"
            column.UniqueName = "Email1Sent"
            column.SortExpression = "Email1Sent"
            column.HeaderText = "Email 1 Sent"
            column.AllowFiltering = False
            column.HeaderStyle.Width = WebControls.Unit.Pixel(100)
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            Return column
        End Function

        Private Sub BuildEmail2SentTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf Email2SentLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub Email2SentLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("Email2Sent").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildEmail2SentColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEmail2SentTemplate), Nothing)
            column.DataField = "Email2Sent"
            column.UniqueName = "Email2Sent"
            column.SortExpression = "Email2Sent"
            column.HeaderText = "Email 2 Sent"
            column.AllowFiltering = False
            column.HeaderStyle.Width = WebControls.Unit.Pixel(100)
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            Return column
        End Function

        Private Sub BuildEmail3SentTemplate(container As Control)
            Dim literal As New DataBoundLiteralControl(1, 1)
            literal.TemplateControl = Me
            AddHandler literal.DataBinding, AddressOf Email3SentLiteral_DataBinding
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(literal)
        End Sub

        Public Sub Email3SentLiteral_DataBinding(sender As Object, e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(HttpUtility.HtmlEncode(Me.Eval("Email3Sent").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildEmail3SentColumn() As GridTemplateColumn
            Dim column As New GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildEmail3SentTemplate), Nothing)
            column.DataField = "Email3Sent"
            column.UniqueName = "Email3Sent"
            column.SortExpression = "Email3Sent"
            column.HeaderText = "Email 3 Sent"
            column.AllowFiltering = False
            column.HeaderStyle.Width = WebControls.Unit.Pixel(100)
            column.DataType = GetType(String)
            column.HeaderStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            column.ItemStyle.HorizontalAlign = WebControls.HorizontalAlign.Center
            Return column
        End Function

        Private Sub BuildColumns(columns As GridColumnCollection)
            columns.Add(BuildActionsColumn())
            columns.Add(BuildPolicyIdColumn())
            columns.Add(BuildPolicyNameColumn())
            columns.Add(BuildPolicyDescriptionColumn())
            columns.Add(BuildTotalUsersColumn())
            columns.Add(BuildEnrolledUsersColumn())
            columns.Add(BuildEmail1SentColumn())
            columns.Add(BuildEmail2SentColumn())
            columns.Add(BuildEmail3SentColumn())
        End Sub

        Private Sub BuildNestedViewSettings(settings As GridNestedViewSettings)
            settings.DataSourceID = "SqlDataSource2"
            Dim relationFields As New GridRelationFields()
            relationFields.DetailKeyField = "VerificationPolicyID"
            relationFields.MasterKeyField = "VerificationPolicyID"
            settings.ParentTableRelation.Add(relationFields)
        End Sub

        Private Sub BuildMasterTableView(tableView As GridTableView)
            tableView.NestedViewTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildNestedViewTemplate), New ExtractTemplateValuesMethod(AddressOf ExtractNestedViewValues))
            tableView.DataKeyNames = New String() {"VerificationPolicyID", "PolicyName", "TotalUsers"}
            tableView.ClientDataKeyNames = New String() {"VerificationPolicyID", "PolicyName"}
            tableView.PagerStyle.Mode = GridPagerMode.Advanced
            tableView.HierarchyLoadMode = GridChildLoadMode.ServerBind
            BuildColumns(tableView.Columns)
            BuildNestedViewSettings(tableView.NestedViewSettings)
        End Sub

        Private Sub BuildClientSettings(settings As GridClientSettings)
            settings.AllowColumnsReorder = True
            settings.ReorderColumnsOnClient = False
            settings.ColumnsReorderMethod = GridClientSettings.GridColumnsReorderMethod.Reorder
            settings.EnableRowHoverStyle = True
            settings.Selecting.AllowRowSelect = False
            settings.Resizing.AllowResizeToFit = True
            settings.Resizing.AllowColumnResize = True
            settings.Resizing.AllowRowResize = False
            settings.Resizing.ResizeGridOnColumnResize = False
            settings.Resizing.ClipCellContentOnResize = False
            settings.Resizing.EnableRealTimeResize = False
        End Sub

        Private Sub BuildFilterMenu(filterMenu As GridFilterMenu)
            filterMenu.Skin = "Metro"
            filterMenu.EnableTheming = True
            filterMenu.CollapseAnimation.Type = AnimationType.OutQuint
            filterMenu.CollapseAnimation.Duration = 200
        End Sub

        Private Function BuildRadGrid1() As RadGrid
            Dim grid As New RadGrid()
            RadGrid1 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid1"
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.ShowStatusBar = True
            grid.Skin = "Metro"
            grid.AutoGenerateColumns = False
            grid.AllowFilteringByColumn = True
            CType(grid, IAttributeAccessor).SetAttribute("AllowColumnResize", "True")
            grid.PageSize = 10
            grid.EnableLinqExpressions = False
            BuildMasterTableView(grid.MasterTableView)
            grid.GroupingSettings.CaseSensitive = False
            BuildClientSettings(grid.ClientSettings)
            BuildFilterMenu(grid.FilterMenu)
            Return grid
        End Function

        Private Function BuildSqlDataSource2() As SqlDataSource
            Dim dataSource As New SqlDataSource()
            SqlDataSource2 = dataSource
            dataSource.ID = "SqlDataSource2"
            dataSource.ProviderName = "System.Data.SqlClient"
            dataSource.SelectCommand = "SELECT PR_VerificationPolicies.VerificationPolicyID, PR_UserAccounts.UserID, COALESCE(PR_UserAccounts.FirstName, '') + ' ' + COALESCE(PR_UserAccounts.Surname, '') AS Name FROM [PR_UserAccounts] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPoliciesACL.UserID = PR_UserAccounts.UserID INNER JOIN [PR_VerificationPolicies] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID WHERE PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID UNION SELECT PR_VerificationPolicies.VerificationPolicyID, '' AS UserID, PR_SecurityGroups.SecurityGroupName As Name FROM [PR_SecurityGroups] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPoliciesACL.SecurityGroupID = PR_SecurityGroups.SecurityGroupID INNER JOIN [PR_VerificationPolicies] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID WHERE PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID UNION SELECT PR_VerificationPolicies.VerificationPolicyID, '0' AS UserID, 'All Users & Security Groups' As Name FROM [PR_VerificationPolicies] INNER JOIN [PR_VerificationPoliciesACL] ON PR_VerificationPolicies.VerificationPolicyID = PR_VerificationPoliciesACL.VerificationPolicyID  WHERE PR_VerificationPoliciesACL.UserID = '0' AND PR_VerificationPoliciesACL.SecurityGroupID = 0 AND PR_VerificationPolicies.VerificationPolicyID = @VerificationPolicyID ORDER BY Name"
            Dim policyIdParameter As New WebControls.Parameter()
            policyIdParameter.Name = "VerificationPolicyID"
            dataSource.SelectParameters.Add(policyIdParameter)
            dataSource.ConnectionString = Convert.ToString(ConnectionStringsExpressionBuilder.GetConnectionString("PasswordstateConnectionString"), CultureInfo.CurrentCulture)
            Return dataSource
        End Function

        Private Function BuildCheckForConflicstButton() As LinkButton
            Dim button As New LinkButton()
            CheckForConflicstButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "CheckForConflicstButton"
            button.CssClass = "stLink"
            button.OnClientClick = "showLoadingAnimation();"
            button.CausesValidation = False
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Users In Multiple Policies"))
            Return button
        End Function

        Private Function BuildNoPoliciesButton() As LinkButton
            Dim button As New LinkButton()
            NoPoliciesButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "NoPoliciesButton"
            button.CssClass = "stLink"
            button.OnClientClick = "showLoadingAnimation();"
            button.CausesValidation = False
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(New LiteralControl("Users With No Policy"))
            Return button
        End Function

        Private Function BuildComboBoxItem(text As String, value As String, imageUrl As String) As RadComboBoxItem
            Dim item As New RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = text
            item.Value = value
            item.ImageUrl = imageUrl
            Return item
        End Function

        Private Function BuildGridActionsComboBox() As RadComboBox
            Dim comboBox As New RadComboBox()
            GridActionsComboBox = comboBox
            comboBox.ApplyStyleSheetSkin(Me)
            comboBox.ID = "GridActionsComboBox"
            comboBox.Skin = "Metro"
            comboBox.Width = WebControls.Unit.Pixel(160)
            comboBox.AutoPostBack = True
            comboBox.OnClientSelectedIndexChanging = "GridActionsIndexChanging"
            Dim promptItem As New RadComboBoxItem()
            promptItem.ApplyStyleSheetSkin(Me)
            promptItem.Text = "Grid Layout Actions..."
            promptItem.Font.Italic = True
            comboBox.Items.Add(promptItem)
            comboBox.Items.Add(BuildComboBoxItem("Save Grid Layout", "Save", "/images/black-save-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to 10 Records", "10", "/images/black-bars-10-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to 20 Records", "20", "/images/black-bars-20-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to 30 Records", "30", "/images/black-bars-30-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to 40 Records", "40", "/images/black-bars-40-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to 50 Records", "50", "/images/black-bars-50-16.png"))
            comboBox.Items.Add(BuildComboBoxItem("Reset to All Records", "0", "/images/black-bars-all-16.png"))
            Return comboBox
        End Function

        Private Function BuildLoadingAnimation() As Global.System.Web.UI.WebControls.Image
            Dim animation As New Global.System.Web.UI.WebControls.Image()
            LoadingAnimation = animation
            animation.ApplyStyleSheetSkin(Me)
            animation.ID = "LoadingAnimation"
            animation.BorderStyle = WebControls.BorderStyle.None
            animation.BorderWidth = WebControls.Unit.Pixel(0)
            animation.ImageUrl = "~/images/loading.gif"
            animation.ImageAlign = WebControls.ImageAlign.AbsMiddle
            CType(animation, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; display: none;")
            Return animation
        End Function

        Private Function BuildGridActions() As HtmlGenericControl
            Dim actionsDiv As New HtmlGenericControl("div")
            GridActions = actionsDiv
            actionsDiv.ID = "GridActions"
            CType(actionsDiv, IAttributeAccessor).SetAttribute("style", "display:inline;")
            Dim parser As IParserAccessor = actionsDiv
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildGridActionsComboBox())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildLoadingAnimation())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return actionsDiv
        End Function

        Private Function BuildMainPanel() As RadAjaxPanel
            Dim panel As New RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.Width = WebControls.Unit.Percentage(100)
            panel.Height = WebControls.Unit.Percentage(100)
            panel.CssClass = "mainPanel"
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "        <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "     <div class=""title"">"))
            parser.AddParsedSubObject(BuildImage2())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;Verification Policies</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 240px;""></div> " & vbCrLf &
                "    Verification Policies are used to correctly identify the user when they need to reset or unlock their domain account through the Password Reset Portal. To use one ore more Verification Policies, you need to:<br /><br />" & vbCrLf &
                "    1. Configure settings as appropriate for the Verification Method<br />" & vbCrLf &
                "    2. Customize each of the Enrollment emails<br />" & vbCrLf &
                "    3. Apply the policy to the intended users or security groups." & vbCrLf &
                "    <br /><br />" & vbCrLf & vbCrLf &
                "    <!-- HierarchyLoadMode is required as part of MasterTableView so the expand/collapse images show for the Email Notification Groups rows -->" & vbCrLf &
                "     "))
            parser.AddParsedSubObject(BuildRadGrid1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildSqlDataSource2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div style=""margin-top: 8px;"">" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildCheckForConflicstButton())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildNoPoliciesButton())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;|&nbsp;" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildGridActions())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    </div>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            Return panel
        End Function

        Private Function BuildForm() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "     "))
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    " & vbCrLf & "    "))
            Return form
        End Function

        Private Sub BuildControlTree(pageControl As admin_passwordresetportal_verificationpolicies_default_aspx)
            pageControl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim parser As IParserAccessor = pageControl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildForm())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>"))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            Request.ValidateInput()
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 617588427
        End Function

        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
