' Stand-in for Telerik's RadGrid (Telerik.Web.UI), written from the callers in this site: a table of template
' columns bound on every request, with a pager, item commands and a nested view under each row. Sorting, filtering,
' resizing, skins and client settings only keep their values.
Imports System.Collections
Imports System.ComponentModel

Namespace Telerik.Web.UI

    Public Enum GridPagerMode
        NextPrev
        NumericPages
        Advanced
    End Enum

    Public Enum GridChildLoadMode
        ServerBind
        ServerOnDemand
        Client
    End Enum

    Public Enum GridItemType
        Item
        AlternatingItem
        NestedView
    End Enum

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class

    Public Class GridItemEventArgs
        Inherits EventArgs

        Public Sub New(item As GridItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As GridItem
    End Class

    Public Class GridCommandEventArgs
        Inherits CommandEventArgs

        Public Sub New(e As CommandEventArgs)
            MyBase.New(e)
        End Sub
    End Class

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode
    End Class

    Public Class GridRelationFields
        Public Property DetailKeyField As String
        Public Property MasterKeyField As String
    End Class

    Public Class GridNestedViewSettings
        Public Property DataSourceID As String
        Public ReadOnly Property ParentTableRelation As New List(Of GridRelationFields)
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean
    End Class

    Public Class GridClientSettings
        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Class GridSelecting
            Public Property AllowRowSelect As Boolean
        End Class

        Public Class GridResizing
            Public Property AllowResizeToFit As Boolean
            Public Property AllowColumnResize As Boolean
            Public Property AllowRowResize As Boolean
            Public Property ResizeGridOnColumnResize As Boolean
            Public Property ClipCellContentOnResize As Boolean
            Public Property EnableRealTimeResize As Boolean
        End Class

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting
        Public ReadOnly Property Resizing As New GridResizing
    End Class

    Public Class GridFilterMenu
        Inherits RadMenu
    End Class

    Public Class GridTemplateColumn
        Public Property ItemTemplate As ITemplate
        Public Property UniqueName As String
        Public Property HeaderText As String
        Public Property DataField As String
        Public Property SortExpression As String
        Public Property DataType As Type
        Public Property AllowFiltering As Boolean = True
        Public Property Visible As Boolean = True
        Public Property FilterControlWidth As Unit
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridTemplateColumn)
    End Class

    ' A row of the grid; its controls are data-bound to DataItem.
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public Property ItemIndex As Integer
        Public Property ItemType As GridItemType
        Public Property OwnerTableView As GridTableView
        Public Property DataItem As Object Implements IDataItemContainer.DataItem

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem

        Friend ReadOnly CellsByName As New Dictionary(Of String, TableCell)

        Default Public ReadOnly Property Item(uniqueName As String) As TableCell
            Get
                Return CellsByName(uniqueName)
            End Get
        End Property
    End Class

    Public Class GridNestedViewItem
        Inherits GridItem

        Public Property ParentItem As GridDataItem
    End Class

    Public Class GridTableView
        Inherits Table

        Private NestedKey As Object

        Public Property DataKeyNames As String()
        Public Property ClientDataKeyNames As String()
        Public Property HierarchyLoadMode As GridChildLoadMode
        Public Property NestedViewTemplate As ITemplate
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings
        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)

        Public Function GetItems(ParamArray types() As GridItemType) As List(Of GridItem)
            Return Rows.OfType(Of GridItem)().Where(Function(item) types.Contains(item.ItemType)).ToList()
        End Function

        ' Builds the header, one item (and its nested view) per row of the current page, and the pager.
        Friend Sub Bind(grid As RadGrid, data As IList)
            Rows.Clear()
            DataKeyValues.Clear()
            Dim visibleColumns = Columns.Where(Function(column) column.Visible).ToList()
            Dim header As New TableHeaderRow()
            header.Cells.Add(New TableHeaderCell())
            For Each column In visibleColumns
                Dim cell As New TableHeaderCell With {.Text = HttpUtility.HtmlEncode(column.HeaderText)}
                cell.ApplyStyle(column.HeaderStyle)
                header.Cells.Add(cell)
            Next
            Rows.Add(header)

            Dim first As Integer = 0
            Dim count As Integer = data.Count
            Dim pages As Integer = 1
            If grid.AllowPaging Then
                pages = Math.Max(1, (data.Count + grid.PageSize - 1) \ grid.PageSize)
                grid.CurrentPageIndex = Math.Min(grid.CurrentPageIndex, pages - 1)
                first = grid.CurrentPageIndex * grid.PageSize
                count = Math.Min(grid.PageSize, data.Count - first)
            End If

            For index As Integer = 0 To count - 1
                Dim row As Object = data(first + index)
                Dim item As New GridDataItem With {.ID = "i" & index, .ItemIndex = index, .OwnerTableView = Me, .DataItem = row,
                    .ItemType = If(index Mod 2 = 0, GridItemType.Item, GridItemType.AlternatingItem)}
                Dim keys As New Hashtable()
                For Each name In DataKeyNames
                    keys(name) = DataBinder.Eval(row, name)
                Next
                DataKeyValues.Add(keys)
                Dim expandCell As New TableCell()
                item.Cells.Add(expandCell)
                item.CellsByName("ExpandColumn") = expandCell
                For Each column In visibleColumns
                    Dim cell As New TableCell()
                    cell.ApplyStyle(column.ItemStyle)
                    column.ItemTemplate.InstantiateIn(cell)
                    item.Cells.Add(cell)
                    item.CellsByName(column.UniqueName) = cell
                Next
                Rows.Add(item)
                item.DataBind()
                grid.OnItemDataBound(item)
                ' Each row's nested view is bound at once, whatever HierarchyLoadMode says, and is
                ' only hidden on the client. With ServerOnDemand, Telerik binds a nested view only
                ' when it is expanded.
                If NestedViewTemplate IsNot Nothing Then BindNestedView(item, row, header.Cells.Count)
            Next

            If grid.AllowPaging AndAlso pages > 1 Then
                Dim pager As New TableFooterRow()
                Dim cell As New TableCell With {.ColumnSpan = header.Cells.Count}
                ' The pager is always one numbered link per page; PagerStyle.Mode is not read,
                ' while Telerik renders a different pager for each mode.
                For page As Integer = 0 To pages - 1
                    cell.Controls.Add(New LinkButton With {.ID = "page" & page, .Text = (page + 1).ToString(), .CommandName = "Page",
                        .CommandArgument = page.ToString(), .Enabled = page <> grid.CurrentPageIndex})
                    cell.Controls.Add(New LiteralControl(" "))
                Next
                pager.Cells.Add(cell)
                Rows.Add(pager)
            End If
        End Sub

        ' The nested view is bound to the first row that its data source selects for the parent's key (Nothing when
        ' none); an expander in the parent's ExpandColumn cell shows and hides it.
        Private Sub BindNestedView(parent As GridDataItem, row As Object, columnCount As Integer)
            parent("ExpandColumn").Controls.Add(New LiteralControl("<a href=""#"" class=""rgExpand"" onclick=""var s=this.parentNode.parentNode.nextElementSibling.style;s.display=s.display?'':'none';this.innerHTML=s.display?'+':'&minus;';return false"">+</a>"))
            Dim nested As New GridNestedViewItem With {.ID = "n" & parent.ItemIndex, .ItemIndex = parent.ItemIndex, .OwnerTableView = Me,
                .ParentItem = parent, .ItemType = GridItemType.NestedView}
            nested.Style("display") = "none"
            Dim cell As New TableCell With {.ColumnSpan = columnCount}
            NestedViewTemplate.InstantiateIn(cell)
            nested.Cells.Add(cell)
            Rows.Add(nested)

            Dim source As SqlDataSource = NamingContainer.NamingContainer.FindControl(NestedViewSettings.DataSourceID)
            ' Only the first ParentTableRelation is used, where Telerik joins on every relation in
            ' the list.
            NestedKey = DataBinder.Eval(row, NestedViewSettings.ParentTableRelation(0).MasterKeyField)
            SetKeyOnDataBinding(nested, NestedKey)
            RemoveHandler source.Selecting, AddressOf NestedSelecting
            AddHandler source.Selecting, AddressOf NestedSelecting
            CType(source, IDataSource).GetView("").Select(DataSourceSelectArguments.Empty,
                Sub(rows) nested.DataItem = rows.Cast(Of Object)().FirstOrDefault())
            nested.DataBind()
        End Sub

        ' A control of a nested view that binds, now or again at PreRender, selects with its own row's key.
        Private Sub SetKeyOnDataBinding(control As Control, key As Object)
            AddHandler control.DataBinding, Sub() NestedKey = key
            For Each child As Control In control.Controls
                SetKeyOnDataBinding(child, key)
            Next
        End Sub

        ' Every select of the nested view's source is for the row being bound. The key goes into the command, not into
        ' the source's parameter: a changed parameter would make the controls bound earlier rebind with the last key.
        Private Sub NestedSelecting(sender As Object, e As SqlDataSourceSelectingEventArgs)
            e.Command.Parameters("@" & NestedViewSettings.ParentTableRelation(0).DetailKeyField).Value = NestedKey
        End Sub
    End Class

    Public Class RadGrid
        Inherits RadDataBoundControl
        Implements INamingContainer

        Public Event NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemCommand(source As Object, e As GridCommandEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)

        Public Property DataSource As Object
        Public Property AllowSorting As Boolean
        Public Property ShowStatusBar As Boolean
        Public Property AutoGenerateColumns As Boolean
        Public Property AllowFilteringByColumn As Boolean
        Public Property EnableLinqExpressions As Boolean
        Public ReadOnly Property MasterTableView As New GridTableView With {.EnableViewState = False}
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property FilterMenu As New GridFilterMenu

        Public Property AllowPaging As Boolean
            Get
                Return If(ViewState("AllowPaging"), False)
            End Get
            Set(value As Boolean)
                ViewState("AllowPaging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("PageSize"), 10)
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("CurrentPageIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        Public Sub New()
            Controls.Add(MasterTableView)
        End Sub

        ' Bound on every request, before postback events are raised.
        Protected Overrides Sub OnLoad(e As EventArgs)
            ' Telerik raises NeedDataSource only when it needs data, such as on the first load or
            ' after paging, and otherwise restores its items from view state.
            MyBase.OnLoad(e)
            Rebind()
        End Sub

        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            Dim data As Object = DataSource
            If TypeOf data Is IListSource Then data = CType(data, IListSource).GetList()
            MasterTableView.Bind(Me, data)
        End Sub

        Friend Sub OnItemDataBound(item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        ' The pager's links and the commands of controls inside the items end here.
        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command = TryCast(args, CommandEventArgs)
            If command Is Nothing Then Return False
            If command.CommandName = "Page" Then
                ' A Page command only moves the page and rebinds; Telerik also raises ItemCommand
                ' and PageIndexChanged for it.
                CurrentPageIndex = command.CommandArgument
                Rebind()
            Else
                ' These arguments carry only the command name and argument, with no Item, unlike
                ' Telerik's GridCommandEventArgs.
                RaiseEvent ItemCommand(source, New GridCommandEventArgs(command))
            End If
            Return True
        End Function
    End Class

End Namespace
