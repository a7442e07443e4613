' Stand-in for Telerik's RadMenu (Telerik.Web.UI), written from the callers in this site: each root item shows as its
' image and opens its sub-items on click, and findItemByValue on the client finds a root item by its Value; clicking
' an enabled sub-item calls the OnClientItemClicking function, then posts back and raises ItemClick. Animations, group
' settings and skins only keep their values.
Namespace Telerik.Web.UI

    Public Enum AnimationType
        None
        Linear
        OutQuint
    End Enum

    Public Class AnimationSettings
        Public Property Duration As Integer
        Public Property Type As AnimationType
    End Class

    Public Class MenuItemGroupSettings
        Public Property OffsetX As Integer
        Public Property OffsetY As Integer
    End Class

    Public Class RadMenuItem
        Inherits WebControl

        Public Property Text As String
        Public Property Value As String
        Public Property ImageUrl As String
        Public Property HoveredImageUrl As String
        Public Property ExpandedImageUrl As String
        Public Property FocusedCssClass As String
        ''' <summary>
        ''' PostBack is never read in this stub, so every enabled sub-item posts back; in Telerik,
        ''' an item whose PostBack is False does not post back.
        ''' </summary>
        Public Property PostBack As Boolean = True
        Public ReadOnly Property GroupSettings As New MenuItemGroupSettings
        Public ReadOnly Property Items As New List(Of RadMenuItem)
    End Class

    Public Class RadMenuEventArgs
        Inherits EventArgs

        Public Sub New(item As RadMenuItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As RadMenuItem
    End Class

    Public Class RadMenu
        Inherits RadDataBoundControl
        Implements IPostBackEventHandler

        ' The client-side sender and event arguments that the OnClientItemClicking function is handed.
        Private Const ClickScript As String = "function radMenuItemClicking(link, handler, text, postBack) {
    var cancel = false, menu = link.parentNode.parentNode.parentNode.parentNode;
    var sender = { findItemByValue: function (value) {
        var item = Array.prototype.find.call(menu.children, function (root) { return root.getAttribute('data-value') == value; });
        return item ? { close: function () { item.lastChild.style.display = 'none'; } } : null; } };
    var eventArgs = { get_item: function () { return { get_text: function () { return text; } }; },
        set_cancel: function (value) { cancel = value; } };
    if (handler) window[handler](sender, eventArgs);
    if (!cancel) postBack();
    return false;
}"

        Public Event ItemClick(sender As Object, e As RadMenuEventArgs)

        Public Property OnClientItemClicking As String
        ''' <summary>
        ''' ClickToOpen is ignored here, and a root item always opens on a click of its image;
        ''' Telerik's RadMenu opens on hover while ClickToOpen is False.
        ''' </summary>
        Public Property ClickToOpen As Boolean
        ''' <summary>
        ''' Both animation settings only hold their values, and the sub-list shows and hides at
        ''' once, whereas Telerik animates expanding and collapsing.
        ''' </summary>
        Public ReadOnly Property ExpandAnimation As New AnimationSettings
        Public ReadOnly Property CollapseAnimation As New AnimationSettings
        Public ReadOnly Property Items As New List(Of RadMenuItem)

        Public Function FindItemByText(text As String) As RadMenuItem
            Return FindItemByText(Items, text)
        End Function

        ' Searches every level.
        Private Shared Function FindItemByText(items As List(Of RadMenuItem), text As String) As RadMenuItem
            For Each item In items
                Dim found As RadMenuItem = If(item.Text = text, item, FindItemByText(item.Items, text))
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.RegisterClientScriptBlock(GetType(RadMenu), "ItemClicking", ClickScript, True)
        End Sub

        ''' <summary>
        ''' Only root items and their direct sub-items are drawn, and a root shows only its image;
        ''' Telerik renders every level and each item's text.
        ''' </summary>
        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For root As Integer = 0 To Items.Count - 1
                writer.Write("<span data-value=""{0}""><img src=""{1}"" alt="""" style=""cursor:pointer"" onclick=""var s=this.nextSibling.style;s.display=s.display?'':'none'"" />",
                    HttpUtility.HtmlAttributeEncode(Items(root).Value), ResolveUrl(Items(root).ImageUrl))
                writer.Write("<ul style=""display:none;position:absolute;list-style:none;margin:0;padding:4px;color:#000;background:#fff;border:1px solid #999"">")
                For index As Integer = 0 To Items(root).Items.Count - 1
                    Dim item = Items(root).Items(index)
                    If item.Enabled Then
                        Dim onClick As String = String.Format("return radMenuItemClicking(this, '{0}', '{1}', function () {{ {2}; }})",
                            OnClientItemClicking, HttpUtility.JavaScriptStringEncode(item.Text),
                            Page.ClientScript.GetPostBackEventReference(Me, root & ":" & index, True))
                        writer.Write("<li><a href=""#"" onclick=""{0}"">{1}</a></li>", HttpUtility.HtmlAttributeEncode(onClick), HttpUtility.HtmlEncode(item.Text))
                    Else
                        writer.Write("<li title=""{0}"" style=""color:#999"">{1}</li>", HttpUtility.HtmlAttributeEncode(item.ToolTip), HttpUtility.HtmlEncode(item.Text))
                    End If
                Next
                writer.Write("</ul></span>")
            Next
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Page.ClientScript.ValidateEvent(UniqueID, eventArgument)
            Dim path() As String = eventArgument.Split(":"c)
            RaiseEvent ItemClick(Me, New RadMenuEventArgs(Items(path(0)).Items(path(1))))
        End Sub
    End Class

End Namespace
