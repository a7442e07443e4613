' Stand-in for Telerik's RadComboBox (Telerik.Web.UI), written from the callers in this site: a drop-down list whose
' change calls the OnClientSelectedIndexChanging function, then posts back and raises SelectedIndexChanged.
Imports System.Collections.Specialized

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Inherits WebControl

        Private ItemValue As String

        Public Property Text As String
        ''' <summary>
        ''' ImageUrl is kept but never rendered, unlike Telerik's item, which shows the image.
        ''' </summary>
        Public Property ImageUrl As String

        ' An item without a value of its own has its text as its value.
        Public Property Value As String
            Get
                Return If(ItemValue, Text)
            End Get
            Set(value As String)
                ItemValue = value
            End Set
        End Property
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits RadDataBoundControl
        Implements IPostBackDataHandler

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

        Public Property AutoPostBack As Boolean
        Public Property OnClientSelectedIndexChanging As String
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)

        Private Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return Items(SelectedIndex).Value
            End Get
            Set(value As String)
                SelectedIndex = Items.FindIndex(Function(item) item.Value = value)
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then
                ' The handler gets the select element and an empty object and cannot cancel.
                ' Telerik passes its client control and arguments whose set_cancel stops the
                ' change.
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, OnClientSelectedIndexChanging & "(this, {}); " & Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For index As Integer = 0 To Items.Count - 1
                Page.ClientScript.RegisterForEventValidation(UniqueID, Items(index).Value)
                writer.Write("<option value=""{0}""{1}>{2}</option>", HttpUtility.HtmlAttributeEncode(Items(index).Value),
                    If(index = SelectedIndex, " selected=""selected""", ""), HttpUtility.HtmlEncode(Items(index).Text))
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Page.ClientScript.ValidateEvent(postDataKey, postCollection(postDataKey))
            Dim previous As Integer = SelectedIndex
            SelectedValue = postCollection(postDataKey)
            Return SelectedIndex <> previous
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub
    End Class

End Namespace
