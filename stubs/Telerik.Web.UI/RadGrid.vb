' Stand-in for the Telerik RadGrid control itself (see Grid.vb for its parts).

Namespace Telerik.Web.UI

    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        ' Postback arguments of the header and pager links rendered by the last binding.
        Private ReadOnly postBackArguments As New List(Of String)

        Public Property Skin As String
        Public Property AllowSorting As Boolean
        Public Property AutoGenerateColumns As Boolean = True
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean = True
        Public Property DataSource As Object
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property FilterMenu As New GridFilterMenu
        Public ReadOnly Property MasterTableView As GridTableView

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)

        Public Sub New()
            MasterTableView = New GridTableView(Me)
        End Sub

        Public Property AllowPaging As Boolean
            Get
                Return CBool(If(ViewState("AllowPaging"), False))
            End Get
            Set(value As Boolean)
                ViewState("AllowPaging") = value
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return CInt(If(ViewState("PageSize"), 10))
            End Get
            Set(value As Integer)
                ViewState("PageSize") = value
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return CInt(If(ViewState("CurrentPageIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("CurrentPageIndex") = value
            End Set
        End Property

        ''' <summary>
        ''' The sort in DataView form, such as "Permissions DESC"; empty for the data source's order.
        ''' </summary>
        Friend Property SortExpression As String
            Get
                Return CStr(If(ViewState("SortExpression"), ""))
            End Get
            Set(value As String)
                ViewState("SortExpression") = value
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        ''' <summary>
        ''' The grid binds on every request, after the page's Load, so its items exist before
        ''' postback events are raised.
        ''' </summary>
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            ' Unlike RadGrid, which raises NeedDataSource only when it has no data to show or
            ' after a rebind, this stub raises it and rebuilds every item on every request.
            Rebind()
        End Sub

        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            ' Only a DataTable works as DataSource here, and any other value fails the cast,
            ' whereas RadGrid also binds lists and other enumerable sources.
            Dim view As New DataView(CType(DataSource, DataTable)) With {.Sort = SortExpression}
            Dim rows As IEnumerable(Of DataRowView) = view.Cast(Of DataRowView)()
            Dim pageCount As Integer = 1
            If AllowPaging Then
                pageCount = Math.Max(1, CInt(Math.Ceiling(view.Count / PageSize)))
                If CurrentPageIndex >= pageCount Then CurrentPageIndex = pageCount - 1
                rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize)
            End If

            Controls.Clear()
            postBackArguments.Clear()
            MasterTableView.Items.Clear()
            MasterTableView.DataKeyValues.Clear()
            Dim table As New Table With {.EnableViewState = False, .CssClass = "rgMasterTable"}
            Controls.Add(table)
            table.Rows.Add(CreateHeader())

            For Each row As DataRowView In rows
                Dim itemIndex As Integer = MasterTableView.DataKeyValues.Count
                Dim item As New GridDataItem(MasterTableView, itemIndex) With {.ID = "i" & itemIndex, .DataItem = row}
                MasterTableView.DataKeyValues.Add(MasterTableView.DataKeyNames.ToDictionary(Function(name) name, Function(name) row(name)))
                Dim expandCell As TableCell = item.AddCell("ExpandColumn")
                ' Only the declared template columns are rendered, and AutoGenerateColumns is
                ' never read, unlike RadGrid, which adds columns for the data's fields when it is
                ' on.
                For Each column As GridTemplateColumn In MasterTableView.Columns
                    Dim cell As TableCell = item.AddCell(column.UniqueName)
                    cell.ApplyStyle(column.ItemStyle)
                    If column.ItemTemplate IsNot Nothing Then column.ItemTemplate.InstantiateIn(cell)
                Next
                table.Rows.Add(item)
                MasterTableView.Items.Add(item)
                item.DataBind()
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))

                If MasterTableView.NestedViewTemplate IsNot Nothing Then
                    expandCell.Controls.Add(New LiteralControl("<a class=""rgExpand"" href=""#"" onclick=""var row = this.parentNode.parentNode.nextElementSibling; row.style.display = row.style.display == 'none' ? '' : 'none'; return false;"">+</a>"))
                    Dim nestedItem As New GridNestedViewItem(item) With {.ID = "n" & item.ItemIndex}
                    If MasterTableView.HierarchyLoadMode = GridChildLoadMode.Client Then nestedItem.Style("display") = "none"
                    Dim nestedCell As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
                    nestedItem.Cells.Add(nestedCell)
                    MasterTableView.NestedViewTemplate.InstantiateIn(nestedCell)
                    table.Rows.Add(nestedItem)
                    MasterTableView.Items.Add(nestedItem)
                    nestedItem.DataBind()
                    RaiseEvent ItemDataBound(Me, New GridItemEventArgs(nestedItem))
                End If
            Next

            If pageCount > 1 Then table.Rows.Add(CreatePager(pageCount))
        End Sub

        ''' <summary>
        ''' The header row: with sorting on, a column with a sort expression gets a link that
        ''' sorts by it, ascending first, then descending.
        ''' </summary>
        Private Function CreateHeader() As TableRow
            Dim header As New TableHeaderRow()
            header.Cells.Add(New TableHeaderCell())
            For Each column As GridTemplateColumn In MasterTableView.Columns
                Dim cell As New TableHeaderCell With {.ToolTip = column.HeaderTooltip}
                cell.ApplyStyle(column.HeaderStyle)
                If AllowSorting AndAlso column.SortExpression <> "" Then
                    cell.Controls.Add(CreatePostBackLink(column.HeaderText, "Sort$" & column.SortExpression))
                Else
                    cell.Text = HttpUtility.HtmlEncode(column.HeaderText)
                End If
                header.Cells.Add(cell)
            Next
            Return header
        End Function

        Private Function CreatePager(pageCount As Integer) As TableRow
            Dim pager As New TableRow With {.CssClass = "rgPager"}
            Dim cell As New TableCell With {.ColumnSpan = MasterTableView.Columns.Count + 1}
            For index As Integer = 0 To pageCount - 1
                If index = CurrentPageIndex Then
                    cell.Controls.Add(New LiteralControl("<span class=""rgCurrentPage"">" & (index + 1) & "</span> "))
                Else
                    cell.Controls.Add(CreatePostBackLink((index + 1).ToString(), "Page$" & index))
                    cell.Controls.Add(New LiteralControl(" "))
                End If
            Next
            pager.Cells.Add(cell)
            Return pager
        End Function

        Private Function CreatePostBackLink(text As String, argument As String) As HyperLink
            postBackArguments.Add(argument)
            Return New HyperLink With {.Text = HttpUtility.HtmlEncode(text), .NavigateUrl = Page.ClientScript.GetPostBackClientHyperlink(Me, argument)}
        End Function

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            For Each argument As String In postBackArguments
                Page.ClientScript.RegisterForEventValidation(UniqueID, argument)
            Next
            MyBase.Render(writer)
        End Sub

        ''' <summary>
        ''' "Sort$expression" sorts by that expression; "Page$index" shows that page.
        ''' </summary>
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Page.ClientScript.ValidateEvent(UniqueID, eventArgument)
            Dim parts As String() = eventArgument.Split("$"c)
            ' Sort and page arguments change state directly and raise no SortCommand or
            ' PageIndexChanged event as RadGrid does; sorting here only toggles between ascending
            ' and descending, while RadGrid by default also returns to unsorted on a third click.
            If parts(0) = "Sort" Then
                SortExpression = parts(1) & If(SortExpression = parts(1) & " ASC", " DESC", " ASC")
            Else
                CurrentPageIndex = CInt(parts(1))
            End If
            Rebind()
        End Sub

    End Class

End Namespace
