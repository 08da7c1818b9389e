' Stands in for the commercial ASP.NET AJAX grid control (namespace Telerik.Web.UI): a server-side data grid with
' paging, sorting, a filter row and a nested view under each row, rendered as a plain HTML table; full postbacks only.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    ''' <summary>
    ''' Only data rows and nested views are items here, so GetItems finds no header, footer, pager,
    ''' filter or edit items, unlike the real grid, whose item types include those.
    ''' </summary>
    Public Enum GridItemType
        Item
        AlternatingItem
        NestedView
    End Enum

    Public Enum GridPagerMode
        NextPrev
        NumericPages
        NextPrevAndNumeric
    End Enum

    ''' <summary>
    ''' Held only: every nested view is built and bound with its master row and then shown or hidden
    ''' in the browser, unlike the real grid, where ServerOnDemand and Client load and expand rows
    ''' in other ways.
    ''' </summary>
    Public Enum GridChildLoadMode
        ServerBind
        ServerOnDemand
        Client
    End Enum

    Public Enum GridKnownFunction
        NoFilter
        Contains
        DoesNotContain
        StartsWith
        EndsWith
        EqualTo
        NotEqualTo
        GreaterThan
        LessThan
        GreaterThanOrEqualTo
        LessThanOrEqualTo
        Between
        NotBetween
        IsEmpty
        NotIsEmpty
        IsNull
        NotIsNull
        Custom
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode = GridPagerMode.NextPrevAndNumeric
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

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

    ' Held only: there is no client-side grid.
    Public Class GridClientSettings
        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting
        Public ReadOnly Property Resizing As New GridResizing
    End Class

    Public Class GridRelationFields
        Public Property MasterKeyField As String
        Public Property DetailKeyField As String
    End Class

    Public Class GridTableViewRelation
        Inherits List(Of GridRelationFields)
    End Class

    Public Class GridNestedViewSettings
        Public Property DataSourceID As String = ""
        Public ReadOnly Property ParentTableRelation As New GridTableViewRelation
    End Class

    ' Its items are the filter functions offered in the filter row, by name.
    Public Class GridFilterMenu
        Inherits RadMenu
    End Class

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

    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property DataField As String = ""
        Public Property SortExpression As String = ""
        Public Property HeaderText As String = ""
        Public Property DataType As Type = GetType(String)
        Public Property Visible As Boolean = True
        Public Property AllowFiltering As Boolean = True
        Public Property AutoPostBackOnFilter As Boolean
        Public Property FilterControlWidth As Unit
        Public Property CurrentFilterFunction As GridKnownFunction
        Public Property CurrentFilterValue As String = ""
        Public ReadOnly Property HeaderStyle As New TableItemStyle
        Public ReadOnly Property ItemStyle As New TableItemStyle

        Friend Overridable Sub InitializeCell(cell As TableCell)
        End Sub

        Friend Overridable Sub BindCell(cell As TableCell, dataItem As Object)
        End Sub
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        Public Property ItemTemplate As ITemplate

        Friend Overrides Sub InitializeCell(cell As TableCell)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    Public Class GridBoundColumn
        Inherits GridColumn

        Public Property DataFormatString As String = "{0}"

        ''' <summary>
        ''' The value is always HTML-encoded, whereas the real column encodes it only when its
        ''' HtmlEncode property is set, and that property is off by default.
        ''' </summary>
        Friend Overrides Sub BindCell(cell As TableCell, dataItem As Object)
            Dim value = DataBinder.Eval(dataItem, DataField)
            cell.Text = If(IsDBNull(value), "&nbsp;", HttpUtility.HtmlEncode(String.Format(DataFormatString, value)))
        End Sub
    End Class

    ''' <summary>
    ''' Behaves exactly as a bound column: values go through DataFormatString, and the filter field
    ''' is a text box where the real column offers a date picker.
    ''' </summary>
    Public Class GridDateTimeColumn
        Inherits GridBoundColumn
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridColumn)

        Public Function FindByUniqueName(uniqueName As String) As GridColumn
            Return Find(Function(c) c.UniqueName = uniqueName)
        End Function
    End Class

    ' A row: the naming and binding container of the templates in its cells.
    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Friend Sub New(owner As GridTableView, index As Integer, type As GridItemType, id As String)
            OwnerTableView = owner
            ItemIndex = index
            ItemType = type
            Me.ID = id
        End Sub

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemIndex As Integer
        Public ReadOnly Property ItemType As GridItemType
        Public Property DataItem As Object Implements IDataItemContainer.DataItem

        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property

        ' A command from a control in the row (e.g. a LinkButton) reaches the grid as its ItemCommand.
        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            If TypeOf args Is GridCommandEventArgs OrElse Not TypeOf args Is CommandEventArgs Then Return False
            RaiseBubbleEvent(Me, New GridCommandEventArgs(args))
            Return True
        End Function
    End Class

    ' Cell 0 is the expand column, then one cell per column.
    Public Class GridDataItem
        Inherits GridItem

        Friend Sub New(owner As GridTableView, index As Integer)
            MyBase.New(owner, index, If(index Mod 2 = 0, GridItemType.Item, GridItemType.AlternatingItem), "i" & index)
        End Sub

        Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
            Get
                Return Cells(If(columnUniqueName = "ExpandColumn", 0, OwnerTableView.Columns.IndexOf(OwnerTableView.GetColumn(columnUniqueName)) + 1))
            End Get
        End Property

        Public Function GetDataKeyValue(keyName As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
        End Function
    End Class

    Public Class GridNestedViewItem
        Inherits GridItem

        Friend Sub New(parent As GridDataItem)
            MyBase.New(parent.OwnerTableView, parent.ItemIndex, GridItemType.NestedView, "n" & parent.ItemIndex)
            ParentItem = parent
        End Sub

        Public ReadOnly Property ParentItem As GridDataItem
    End Class

    ' Holds the columns and the rows of the current page.
    Public Class GridTableView
        Inherits Control

        ''' <summary>
        ''' Expanding only shows or hides the nested row in the browser: there is no ExpandCollapse
        ''' command, postback or server-side Expanded state as in the real grid.
        ''' </summary>
        Private Const ExpandButton As String = "<input type=""button"" value=""+"" title=""Expand"" onclick=""var r=this.parentNode.parentNode.nextElementSibling,o=r.style.display=='none';r.style.display=o?'':'none';this.value=o?'-':'+'"" />"

        Friend Sub New(grid As RadGrid)
            OwnerGrid = grid
        End Sub

        Public ReadOnly Property OwnerGrid As RadGrid
        Public ReadOnly Property Columns As New GridColumnCollection
        Public Property DataKeyNames As String() = {}
        ''' <summary>
        ''' Held only: with no client-side grid, these keys are never sent to the browser.
        ''' </summary>
        Public Property ClientDataKeyNames As String() = {}
        Public Property HierarchyLoadMode As GridChildLoadMode
        Public Property NestedViewTemplate As ITemplate
        Public ReadOnly Property NestedViewSettings As New GridNestedViewSettings
        Public ReadOnly Property DataKeyValues As New List(Of Hashtable)
        Private _detailRow As DataRowView

        Public Function GetColumn(uniqueName As String) As GridColumn
            Return Columns.FindByUniqueName(uniqueName)
        End Function

        Public Function GetItems(ParamArray itemTypes As GridItemType()) As GridItem()
            Return Controls.OfType(Of GridItem)().Where(Function(i) itemTypes.Contains(i.ItemType)).ToArray()
        End Function

        ' On a postback the rows come back from view state: the same controls with the same IDs, whose own state follows.
        Protected Overrides Function SaveViewState() As Object
            Return New Pair(MyBase.SaveViewState(), New ArrayList(DataKeyValues))
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim p = CType(savedState, Pair)
            MyBase.LoadViewState(p.First)
            DataKeyValues.AddRange(CType(p.Second, ArrayList).Cast(Of Hashtable))
            CreateItems(Nothing)
        End Sub

        ' Builds one row (and its nested view) per data key; with rows given, binds them too.
        Friend Sub CreateItems(rows As IList(Of DataRowView))
            Controls.Clear()
            For index = 0 To DataKeyValues.Count - 1
                Dim item As New GridDataItem(Me, index), cell As New TableCell, nested As GridNestedViewItem = Nothing
                If NestedViewTemplate IsNot Nothing Then cell.Controls.Add(New LiteralControl(ExpandButton))
                item.Cells.Add(cell)
                For Each column In Columns
                    cell = New TableCell
                    cell.ApplyStyle(column.ItemStyle)
                    column.InitializeCell(cell)
                    item.Cells.Add(cell)
                Next
                Controls.Add(item)
                If NestedViewTemplate IsNot Nothing Then
                    nested = New GridNestedViewItem(item)
                    nested.Cells.Add(New TableCell)
                    NestedViewTemplate.InstantiateIn(nested.Cells(0))
                    Controls.Add(nested)
                End If
                If rows Is Nothing Then Continue For
                item.DataItem = rows(index)
                item.DataBind()
                For n = 0 To Columns.Count - 1
                    Columns(n).BindCell(item.Cells(n + 1), rows(index))
                Next
                OwnerGrid.OnItemDataBound(item)
                If nested Is Nothing Then Continue For
                SetDetailKeys(rows(index))
                nested.DataItem = rows(index)
                nested.DataBind()
                OwnerGrid.OnItemDataBound(nested)
            Next
        End Sub

        ' A nested view's select command takes the master row's values for its parameters named by DetailKeyField.
        ' (Setting the data source's parameters instead would make every nested view bound before bind again with the
        ' last row's values.)
        Private Sub SetDetailKeys(row As DataRowView)
            If _detailRow Is Nothing Then
                Dim container As Control = OwnerGrid, source As SqlDataSource = Nothing
                Do While source Is Nothing AndAlso container IsNot Page
                    container = container.NamingContainer
                    source = container.FindControl(NestedViewSettings.DataSourceID)
                Loop
                AddHandler source.Selecting, AddressOf OnDetailSelecting
            End If
            _detailRow = row
        End Sub

        Private Sub OnDetailSelecting(sender As Object, e As SqlDataSourceSelectingEventArgs)
            For Each relation In NestedViewSettings.ParentTableRelation
                e.Command.Parameters("@" & relation.DetailKeyField).Value = _detailRow(relation.MasterKeyField)
            Next
        End Sub
    End Class

    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Private _rebind As Boolean

        Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
        Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
        Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

        ''' <summary>
        ''' BindGrid casts this to DataTable, so any other source fails there, while the real grid
        ''' also binds data sets, views and other enumerables.
        ''' </summary>
        Public Property DataSource As Object
        Public Property Skin As String
        ''' <summary>
        ''' Held only, and false by default: columns come only from Columns, whereas the real grid
        ''' defaults this to true and then generates a column for each data field.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean
        ''' <summary>
        ''' Held only, as is EnableLinqExpressions: no status bar is rendered.
        ''' </summary>
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean
        Public ReadOnly Property PagerStyle As New GridPagerStyle
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings
        Public ReadOnly Property ClientSettings As New GridClientSettings
        Public ReadOnly Property FilterMenu As New GridFilterMenu
        Public ReadOnly Property MasterTableView As GridTableView

        ' The filter menu starts with every known function, so that the page's Init handler can cut it down.
        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            CssClass = "RadGrid"
            MasterTableView = New GridTableView(Me)
            Controls.Add(MasterTableView)
            For Each name In [Enum].GetNames(GetType(GridKnownFunction))
                FilterMenu.Items.Add(New RadMenuItem With {.Text = name, .Value = name})
            Next
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return MasterTableView.Columns
            End Get
        End Property

        Public Property AllowPaging As Boolean
            Get
                Return If(ViewState("AllowPaging"), False)
            End Get
            Set(value As Boolean)
                SetPaging("AllowPaging", value, AllowPaging)
            End Set
        End Property

        Public Property PageSize As Integer
            Get
                Return If(ViewState("PageSize"), 10)
            End Get
            Set(value As Integer)
                SetPaging("PageSize", value, PageSize)
            End Set
        End Property

        Public Property CurrentPageIndex As Integer
            Get
                Return If(ViewState("CurrentPageIndex"), 0)
            End Get
            Set(value As Integer)
                SetPaging("CurrentPageIndex", value, CurrentPageIndex)
            End Set
        End Property

        ' A paging change made after the page started tracking state binds the grid again.
        Private Sub SetPaging(key As String, value As Object, current As Object)
            If IsTrackingViewState AndAlso Not value.Equals(current) Then _rebind = True
            ViewState(key) = value
        End Sub

        Private ReadOnly Property SortExpression As String
            Get
                Return If(ViewState("SortExpression"), "")
            End Get
        End Property

        Private ReadOnly Property SortDescending As Boolean
            Get
                Return If(ViewState("SortDescending"), False)
            End Get
        End Property

        Private ReadOnly Property Paged As Boolean
            Get
                Return AllowPaging AndAlso PageSize > 0
            End Get
        End Property

        Private Function FilterColumns() As IEnumerable(Of GridColumn)
            Return Columns.Where(Function(c) c.AllowFiltering AndAlso c.DataField <> "")
        End Function

        Public Sub Rebind()
            _rebind = True
        End Sub

        Friend Sub OnItemDataBound(item As GridItem)
            RaiseEvent ItemDataBound(Me, New GridItemEventArgs(item))
        End Sub

        ''' <summary>
        ''' Raising ItemCommand is the only effect: no command name (Edit, Delete, ExpandCollapse
        ''' and so on) makes the grid act, as the real grid's built-in commands do.
        ''' </summary>
        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            If Not TypeOf args Is GridCommandEventArgs Then Return False
            RaiseEvent ItemCommand(Me, args)
            Return True
        End Function

        ' The filter row's fields come with every postback; a change filters again from the first page.
        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            If Not Page.IsPostBack Then Return
            Dim changed = False
            For Each column In FilterColumns()
                Dim u = column.UniqueName
                If ViewState("ff" & u) IsNot Nothing Then
                    column.CurrentFilterValue = ViewState("fv" & u)
                    column.CurrentFilterFunction = ViewState("ff" & u)
                End If
                Dim value = Page.Request.Form(UniqueID & "$FilterTextBox_" & u), name = Page.Request.Form(UniqueID & "$FilterFunction_" & u)
                If value IsNot Nothing AndAlso value <> column.CurrentFilterValue Then
                    column.CurrentFilterValue = value
                    changed = True
                End If
                If name IsNot Nothing AndAlso name <> column.CurrentFilterFunction.ToString() AndAlso FilterMenu.FindItemByText(name) IsNot Nothing Then
                    column.CurrentFilterFunction = [Enum].Parse(GetType(GridKnownFunction), name)
                    changed = True
                End If
            Next
            If Not changed Then Return
            ViewState("CurrentPageIndex") = 0
            _rebind = True
        End Sub

        ' Arguments: "Sort$<SortExpression>" (ascending, then descending on the next click), "Page$Next", "Page$Prev",
        ' "Page$<number from 1>", "Filter".
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim parts = eventArgument.Split("$"c)
            If parts(0) = "Sort" Then
                ' A third click sorts ascending again, whereas the real grid by default returns to
                ' the unsorted order; it can also sort by several columns, while this keeps only
                ' one.
                ViewState("SortDescending") = parts(1) = SortExpression AndAlso Not SortDescending
                ViewState("SortExpression") = parts(1)
            ElseIf parts(0) = "Page" Then
                CurrentPageIndex = If(parts(1) = "Next", CurrentPageIndex + 1, If(parts(1) = "Prev", CurrentPageIndex - 1, CInt(parts(1)) - 1))
            End If
            _rebind = True
        End Sub

        ' Binds on the first load, and after Rebind or a paging, sorting or filter change.
        Protected Overrides Sub OnPreRender(e As EventArgs)
            If _rebind OrElse Not Page.IsPostBack Then BindGrid()
            Page.ClientScript.GetPostBackEventReference(Me, "")
            MyBase.OnPreRender(e)
        End Sub

        Private Sub BindGrid()
            _rebind = False
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            Dim view As New DataView(CType(DataSource, DataTable))
            If SortExpression <> "" Then view.Sort = "[" & SortExpression & "]" & If(SortDescending, " DESC", "")
            Dim rows = view.Cast(Of DataRowView)().Where(AddressOf Matches).ToList()
            ViewState("Count") = rows.Count
            If Paged Then
                ViewState("CurrentPageIndex") = Math.Max(0, Math.Min(CurrentPageIndex, (rows.Count - 1) \ PageSize))
                rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList()
            End If
            For Each column In FilterColumns()
                ViewState("fv" & column.UniqueName) = column.CurrentFilterValue
                ViewState("ff" & column.UniqueName) = CInt(column.CurrentFilterFunction)
            Next
            MasterTableView.DataKeyValues.Clear()
            For Each row In rows
                Dim keys As New Hashtable
                For Each name In MasterTableView.DataKeyNames
                    keys(name) = row(name)
                Next
                MasterTableView.DataKeyValues.Add(keys)
            Next
            MasterTableView.CreateItems(rows)
        End Sub

        Private Function Matches(row As DataRowView) As Boolean
            Dim comparison = If(GroupingSettings.CaseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)
            For Each column In FilterColumns()
                Dim filter = column.CurrentFilterValue, value = row(column.DataField), text = Convert.ToString(value), order As Integer
                If filter = "" Then Continue For
                Try
                    order = If(TypeOf value Is String OrElse IsDBNull(value), String.Compare(text, filter, comparison), Comparer.Default.Compare(value, Convert.ChangeType(filter, value.GetType())))
                Catch
                    order = String.Compare(text, filter, comparison)
                End Try
                Dim match As Boolean
                Select Case column.CurrentFilterFunction
                    Case GridKnownFunction.Contains : match = text.IndexOf(filter, comparison) >= 0
                    Case GridKnownFunction.DoesNotContain : match = text.IndexOf(filter, comparison) < 0
                    Case GridKnownFunction.StartsWith : match = text.StartsWith(filter, comparison)
                    Case GridKnownFunction.EndsWith : match = text.EndsWith(filter, comparison)
                    Case GridKnownFunction.EqualTo : match = order = 0
                    Case GridKnownFunction.NotEqualTo : match = order <> 0
                    Case GridKnownFunction.GreaterThan : match = order > 0
                    Case GridKnownFunction.LessThan : match = order < 0
                    Case GridKnownFunction.GreaterThanOrEqualTo : match = order >= 0
                    Case GridKnownFunction.LessThanOrEqualTo : match = order <= 0
                    ' Between, NotBetween, IsEmpty, NotIsEmpty, IsNull, NotIsNull and Custom keep
                    ' every row, and a column whose filter value is empty is skipped at the check
                    ' above, while the real grid applies these functions.
                    Case Else : match = True
                End Select
                If Not match Then Return False
            Next
            Return True
        End Function

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim columns = Me.Columns.Where(Function(c) c.Visible).ToList(), span = columns.Count + 1
            writer.Write("<table class=""rgMasterTable"" style=""width:100%;border-collapse:collapse""><thead><tr><th></th>")
            For Each column In columns
                column.HeaderStyle.AddAttributesToRender(writer)
                writer.RenderBeginTag(HtmlTextWriterTag.Th)
                Dim header = HttpUtility.HtmlEncode(column.HeaderText) & If(column.SortExpression <> "" AndAlso column.SortExpression = SortExpression, If(SortDescending, " &#9660;", " &#9650;"), "")
                PostBackLink(writer, "Sort$" & column.SortExpression, header, AllowSorting AndAlso column.SortExpression <> "")
                writer.RenderEndTag()
            Next
            writer.Write("</tr>")
            If AllowFilteringByColumn Then
                writer.Write("<tr class=""rgFilterRow""><td></td>")
                For Each column In columns
                    writer.Write("<td>")
                    If column.AllowFiltering AndAlso column.DataField <> "" Then RenderFilter(writer, column)
                    writer.Write("</td>")
                Next
                writer.Write("</tr>")
            End If
            writer.Write("</thead><tbody>")
            For Each item In MasterTableView.Controls.OfType(Of GridItem)()
                If TypeOf item Is GridNestedViewItem Then
                    writer.Write("<tr class=""rgNestedRow"" style=""display:none"">")
                    item.Cells(0).ColumnSpan = span
                    item.Cells(0).RenderControl(writer)
                Else
                    writer.Write(If(item.ItemType = GridItemType.Item, "<tr class=""rgRow"">", "<tr class=""rgAltRow"">"))
                    item.Cells(0).RenderControl(writer)
                    For n = 0 To Me.Columns.Count - 1
                        If Me.Columns(n).Visible Then item.Cells(n + 1).RenderControl(writer)
                    Next
                End If
                writer.Write("</tr>")
            Next
            If MasterTableView.DataKeyValues.Count = 0 Then writer.Write("<tr><td colspan=""" & span & """>No records to display.</td></tr>")
            writer.Write("</tbody>")
            If Paged Then RenderPager(writer, span)
            writer.Write("</table>")
        End Sub

        Private Sub RenderFilter(writer As HtmlTextWriter, column As GridColumn)
            Dim name = UniqueID & "$FilterTextBox_" & column.UniqueName, postBack = RadMenu.Attr(Page.ClientScript.GetPostBackEventReference(Me, "Filter"))
            writer.Write(String.Format("<input type=""text"" name=""{0}"" value=""{1}"" style=""{2}""{3} /> ", name, RadMenu.Attr(column.CurrentFilterValue),
                If(column.FilterControlWidth.IsEmpty, "", "width:" & column.FilterControlWidth.ToString()), If(column.AutoPostBackOnFilter, " onchange=""" & postBack & """", "")))
            writer.Write("<select name=""" & UniqueID & "$FilterFunction_" & column.UniqueName & """ onchange=""" & postBack & """>")
            For Each item In FilterMenu.Items
                writer.Write(String.Format("<option value=""{0}""{1}>{0}</option>", item.Text, If(item.Text = column.CurrentFilterFunction.ToString(), " selected=""selected""", "")))
            Next
            writer.Write("</select>")
        End Sub

        Private Sub RenderPager(writer As HtmlTextWriter, span As Integer)
            Dim count As Integer = If(ViewState("Count"), 0), pages = Math.Max(1, (count + PageSize - 1) \ PageSize), page = CurrentPageIndex
            writer.Write("<tfoot><tr class=""rgPager""><td colspan=""" & span & """>")
            If PagerStyle.Mode <> GridPagerMode.NumericPages Then PostBackLink(writer, "Page$Prev", "&lt; Prev", page > 0)
            If PagerStyle.Mode <> GridPagerMode.NextPrev Then
                For n = 1 To pages
                    PostBackLink(writer, "Page$" & n, n.ToString(), n <> page + 1)
                Next
            End If
            If PagerStyle.Mode <> GridPagerMode.NumericPages Then PostBackLink(writer, "Page$Next", "Next &gt;", page < pages - 1)
            writer.Write(String.Format(" Page {0} of {1}, items {2} to {3} of {4}</td></tr></tfoot>", page + 1, pages, Math.Min(count, page * PageSize + 1), Math.Min(count, (page + 1) * PageSize), count))
        End Sub

        Private Sub PostBackLink(writer As HtmlTextWriter, argument As String, html As String, enabled As Boolean)
            If enabled Then
                writer.Write("<a href=""javascript:" & RadMenu.Attr(Page.ClientScript.GetPostBackEventReference(Me, argument)) & """>" & html & "</a> ")
            Else
                writer.Write("<span>" & html & "</span> ")
            End If
        End Sub
    End Class

End Namespace
