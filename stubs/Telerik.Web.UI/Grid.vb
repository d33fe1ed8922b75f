' Stand-in for the Telerik RadGrid: binds a DataTable, sorts and pages it, and renders a plain
' HTML table whose header and pager links make full postbacks. Nested views are rendered with
' the grid and shown or hidden in the browser. Client-side Ajax, skins and grouping are not
' rebuilt.

Namespace Telerik.Web.UI

    Public Class GridTemplateColumn
        Public Property UniqueName As String
        Public Property DataField As String
        Public Property SortExpression As String = ""
        Public Property HeaderText As String
        Public Property HeaderTooltip As String
        Public Property DataType As Type
        Public Property AllowFiltering As Boolean = True
        Public Property Reorderable As Boolean = True
        Public Property ItemTemplate As ITemplate
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridTemplateColumn)
    End Class

    Public Class GridSortExpressionCollection
        Private ReadOnly grid As RadGrid

        Friend Sub New(grid As RadGrid)
            Me.grid = grid
        End Sub

        Public Sub Clear()
            grid.SortExpression = ""
        End Sub
    End Class

    ''' <summary>
    ''' The grid's table: its columns, keys, nested view and the items of the last binding.
    ''' </summary>
    Public Class GridTableView
        Friend ReadOnly Items As New List(Of GridItem)

        Public Property DataKeyNames As String()
        Public Property ClientDataKeyNames As String()
        Public Property HierarchyLoadMode As GridChildLoadMode
        Public Property NestedViewTemplate As ITemplate
        Public ReadOnly Property Columns As New GridColumnCollection
        Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings
        Public ReadOnly Property DataKeyValues As New List(Of Dictionary(Of String, Object))
        Public ReadOnly Property SortExpressions As GridSortExpressionCollection
        Public ReadOnly Property GroupByExpressions As New ArrayList
        Friend ReadOnly Property OwnerGrid As RadGrid

        Friend Sub New(grid As RadGrid)
            OwnerGrid = grid
            SortExpressions = New GridSortExpressionCollection(grid)
        End Sub

        Public Function GetItems(itemType As GridItemType) As GridItem()
            Return Items.Where(Function(item) item.ItemType = itemType).ToArray()
        End Function
    End Class

    ''' <summary>
    ''' A row of the grid and the naming container of its cells' controls, so the templates'
    ''' Eval and GetDataItem reach its data row.
    ''' </summary>
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemType As GridItemType
        Public ReadOnly Property ItemIndex As Integer
        Public Property DataItem As Object Implements IDataItemContainer.DataItem

        Friend Sub New(ownerTableView As GridTableView, itemType As GridItemType, itemIndex As Integer)
            Me.OwnerTableView = ownerTableView
            Me.ItemType = itemType
            Me.ItemIndex = itemIndex
        End Sub

        Private ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
            Get
                Return ItemIndex
            End Get
        End Property

        Private ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property
    End Class

    Public Class GridDataItem
        Inherits GridItem

        Private ReadOnly namedCells As New Dictionary(Of String, TableCell)

        Friend Sub New(ownerTableView As GridTableView, itemIndex As Integer)
            MyBase.New(ownerTableView, GridItemType.Item, itemIndex)
        End Sub

        ''' <summary>
        ''' The cell of the column with that unique name, or the "ExpandColumn" cell.
        ''' </summary>
        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Return namedCells(columnUniqueName)
            End Get
        End Property

        Friend Function AddCell(columnUniqueName As String) As TableCell
            Dim cell As New TableCell()
            namedCells(columnUniqueName) = cell
            Me.Cells.Add(cell)
            Return cell
        End Function
    End Class

    ''' <summary>
    ''' The row under a data item that holds the nested view template, bound to the same row.
    ''' </summary>
    Public Class GridNestedViewItem
        Inherits GridItem

        Public ReadOnly Property ParentItem As GridDataItem

        Friend Sub New(parentItem As GridDataItem)
            MyBase.New(parentItem.OwnerTableView, GridItemType.NestedView, parentItem.ItemIndex)
            Me.ParentItem = parentItem
            DataItem = parentItem.DataItem
        End Sub

        ''' <summary>
        ''' Sets each detail key parameter of the nested view's data source to this row's
        ''' master key value.
        ''' </summary>
        Private Sub SetDetailKeys()
            Dim settings As GridNestedViewSettings = OwnerTableView.NestedViewSettings
            Dim grid As RadGrid = OwnerTableView.OwnerGrid
            Dim source As SqlDataSource = CType(grid.NamingContainer.FindControl(settings.DataSourceID), SqlDataSource)
            For Each relation As GridRelationFields In settings.ParentTableRelation
                source.SelectParameters(relation.DetailKeyField).DefaultValue = Convert.ToString(DataBinder.Eval(DataItem, relation.MasterKeyField))
            Next
        End Sub

        ''' <summary>
        ''' Every data-bound control on the data source rebinds at once when a parameter changes
        ''' after it pre-rendered, so the last item's key would win; each item sets its own key and
        ''' binds again just before it renders.
        ''' </summary>
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            SetDetailKeys()
            DataBind()
            MyBase.Render(writer)
        End Sub
    End Class

End Namespace
