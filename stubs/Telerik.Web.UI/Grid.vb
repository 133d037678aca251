' Stand-in for Telerik's RadGrid and its parts, which no registry here serves: a table of
' template columns over a DataTable, with paging, sorting, a filter row, row check boxes and
' commands, in plain HTML and ordinary postbacks. The row keys are kept in view state, so a
' postback rebuilds the same rows without asking for data again.
Imports System.Globalization

Namespace Telerik.Web.UI
    ''' <summary>
    ''' Telerik's GridKnownFunction also has Custom, which this stub lacks.
    ''' </summary>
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
    End Enum

    ''' <summary>
    ''' Telerik also offers Advanced, Slider and NextPrevNumericAndAdvanced pager modes, which this
    ''' stub lacks.
    ''' </summary>
    Public Enum GridPagerMode
        NextPrev
        NumericPages
        NextPrevAndNumeric
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode = GridPagerMode.NextPrevAndNumeric
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridSelecting
        Public Property AllowRowSelect As Boolean
        Public Property UseClientSelectColumnOnly As Boolean
    End Class

    Public Class GridResizing
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean
        Public Property EnableRealTimeResize As Boolean
    End Class

    ''' <summary>
    ''' Nothing in this stub reads these client settings, so hover styles, row selection by click,
    ''' resizing and column reordering do not happen, unlike Telerik, which applies them in the
    ''' browser.
    ''' </summary>
    Public Class GridClientSettings
        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelecting()
        Public ReadOnly Property Resizing As New GridResizing()
    End Class

    ''' <summary>Offers every function the grid knows until a page removes some.</summary>
    Public Class GridFilterMenu
        Inherits RadMenu

        Public Sub New()
            For Each name As String In [Enum].GetNames(GetType(GridKnownFunction))
                Items.Add(New RadMenuItem() With {.Text = name})
            Next
        End Sub
    End Class

    Public MustInherit Class GridColumn
        Public Property UniqueName As String = ""
        Public Property HeaderText As String = ""
        Public Property DataField As String = ""
        Public Property SortExpression As String = ""
        Public Property AllowFiltering As Boolean = True
        Public Property AutoPostBackOnFilter As Boolean
        Public Property CurrentFilterFunction As GridKnownFunction
        Public Property DataType As Type = GetType(String)
        Public ReadOnly Property HeaderStyle As New TableItemStyle()
        Public ReadOnly Property ItemStyle As New TableItemStyle()

        Friend MustOverride Sub InitializeCell(cell As TableCell)
    End Class

    Public Class GridTemplateColumn
        Inherits GridColumn

        Public Property ItemTemplate As ITemplate

        Friend Overrides Sub InitializeCell(cell As TableCell)
            If ItemTemplate IsNot Nothing Then ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    ''' <summary>A check box in each row; the rows checked when the form posts are selected.</summary>
    Public Class GridClientSelectColumn
        Inherits GridColumn

        Public Sub New()
            AllowFiltering = False
        End Sub

        Friend Overrides Sub InitializeCell(cell As TableCell)
            cell.Controls.Add(New CheckBox() With {.ID = "SelectCheckBox"})
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits ObjectModel.Collection(Of GridColumn)
    End Class

    Public Class GridSortExpressionCollection
        Private ReadOnly _owner As RadGrid

        Friend Sub New(owner As RadGrid)
            _owner = owner
        End Sub

        ''' <summary>
        ''' Only drops the one current sort: this stub holds no GridSortExpression items to add or
        ''' read, unlike Telerik's collection.
        ''' </summary>
        Public Sub Clear()
            _owner.SortExpression = ""
        End Sub
    End Class

    ''' <summary>No grouping is offered; the page only clears this.</summary>
    Public Class GridGroupByExpressionCollection
        Inherits ObjectModel.Collection(Of String)
    End Class

    Public Class GridTableView
        Private ReadOnly _owner As RadGrid

        Friend Sub New(owner As RadGrid)
            _owner = owner
            SortExpressions = New GridSortExpressionCollection(owner)
        End Sub

        Public Property DataKeyNames As String() = {}
        Public Property ClientDataKeyNames As String() = {}
        Public ReadOnly Property Columns As New GridColumnCollection()
        Public ReadOnly Property SortExpressions As GridSortExpressionCollection
        Public ReadOnly Property GroupByExpressions As New GridGroupByExpressionCollection()

        Public ReadOnly Property DataKeyValues As GridDataKeyArray
            Get
                Return New GridDataKeyArray(If(_owner.DataKeys, New ArrayList()))
            End Get
        End Property
    End Class

    ''' <summary>The DataKeyNames' values of each item of the current page, by item index, read in place.</summary>
    Public Class GridDataKeyArray
        Private ReadOnly _keys As ArrayList

        Friend Sub New(keys As ArrayList)
            _keys = keys
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Hashtable
            Get
                Return CType(_keys(index), Hashtable)
            End Get
        End Property
    End Class

    Public Class GridItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Friend Sub New(owner As GridTableView, index As Integer)
            OwnerTableView = owner
            ItemIndex = index
        End Sub

        Public ReadOnly Property OwnerTableView As GridTableView
        Public ReadOnly Property ItemIndex As Integer
        Public Property DataItem As Object Implements IDataItemContainer.DataItem

        Private ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex, IDataItemContainer.DisplayIndex
            Get
                Return ItemIndex
            End Get
        End Property

        ''' <summary>Hands a command from a control of the row on to the grid with this item.</summary>
        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As CommandEventArgs = TryCast(args, CommandEventArgs)
            If command Is Nothing OrElse TypeOf args Is GridCommandEventArgs Then Return False
            RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, source, command))
            Return True
        End Function
    End Class

    Public Class GridDataItem
        Inherits GridItem

        Friend Sub New(owner As GridTableView, index As Integer)
            MyBase.New(owner, index)
        End Sub

        Public Function GetDataKeyValue(keyName As String) As Object
            Return OwnerTableView.DataKeyValues(ItemIndex)(keyName)
        End Function

        Friend ReadOnly Property Selected As Boolean
            Get
                Dim box As CheckBox = TryCast(FindControl("SelectCheckBox"), CheckBox)
                Return box IsNot Nothing AndAlso box.Checked
            End Get
        End Property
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

        Public Sub New(item As GridItem, commandSource As Object, originalArgs As CommandEventArgs)
            MyBase.New(originalArgs)
            Me.Item = item
            Me.CommandSource = commandSource
        End Sub

        Public ReadOnly Property Item As GridItem
        Public ReadOnly Property CommandSource As Object
    End Class

    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Private ReadOnly _items As New List(Of GridDataItem)()
        Private ReadOnly _filters As New Dictionary(Of GridColumn, Tuple(Of TextBox, DropDownList))()
        Private _filterChanged As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            MasterTableView = New GridTableView(Me)
        End Sub

        Public ReadOnly Property MasterTableView As GridTableView
        Public ReadOnly Property PagerStyle As New GridPagerStyle()
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings()
        Public ReadOnly Property ClientSettings As New GridClientSettings()
        Public ReadOnly Property FilterMenu As New GridFilterMenu()
        ''' <summary>
        ''' Skin, ShowStatusBar and EnableLinqExpressions are stored but never read in this stub,
        ''' whereas Telerik applies the skin's styles and shows a status bar when asked.
        ''' </summary>
        Public Property Skin As String
        Public Property AllowSorting As Boolean
        Public Property AllowFilteringByColumn As Boolean
        ''' <summary>
        ''' This is never read here, so any number of row check boxes may be checked and all of them
        ''' come back in SelectedItems, whereas Telerik keeps only one selected row when this is
        ''' false.
        ''' </summary>
        Public Property AllowMultiRowSelection As Boolean
        ''' <summary>
        ''' This is never read here, so only the columns in MasterTableView.Columns are shown,
        ''' whereas Telerik, with this true, also makes a column for each field of the data.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean
        Public Property ShowStatusBar As Boolean
        Public Property EnableLinqExpressions As Boolean
        Public Property DataSource As Object

        Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
        Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)
        Public Event ItemCommand As EventHandler(Of GridCommandEventArgs)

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

        ''' <summary>The current sort, as "Field ASC" or "Field DESC", or "" for none.</summary>
        Friend Property SortExpression As String
            Get
                Return If(CStr(ViewState("SortExpression")), "")
            End Get
            Set(value As String)
                ViewState("SortExpression") = value
            End Set
        End Property

        Friend ReadOnly Property DataKeys As ArrayList
            Get
                Return CType(ViewState("DataKeys"), ArrayList)
            End Get
        End Property

        Public ReadOnly Property SelectedItems As List(Of GridDataItem)
            Get
                EnsureChildControls()
                Return _items.Where(Function(item) item.Selected).ToList()
            End Get
        End Property

        ''' <summary>Asks for rows again through NeedDataSource and binds them.</summary>
        Public Sub Rebind()
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
            ' Only a DataTable or a DataView binds in this stub: any other DataSource makes this
            ' cast throw, and Nothing shows no rows, unlike Telerik, which binds any enumerable
            ' source such as a list.
            Dim table As DataTable = If(TypeOf DataSource Is DataView, CType(DataSource, DataView).ToTable(), CType(DataSource, DataTable))
            Dim rows As New List(Of DataRowView)()
            If table IsNot Nothing Then
                table.CaseSensitive = GroupingSettings.CaseSensitive
                Dim filters As List(Of KeyValuePair(Of GridColumn, KeyValuePair(Of GridKnownFunction, String))) =
                    FilterableColumns().Select(Function(column) New KeyValuePair(Of GridColumn, KeyValuePair(Of GridKnownFunction, String))(column, FilterState(column))).ToList()
                For Each row As DataRowView In New DataView(table) With {.Sort = SortExpression}
                    If filters.All(Function(f) Matches(row(f.Key.DataField), f.Value, f.Key.DataType)) Then rows.Add(row)
                Next
            End If
            ViewState("RowCount") = rows.Count
            CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, PageCount() - 1))
            If AllowPaging Then rows = rows.Skip(CurrentPageIndex * PageSize).Take(PageSize).ToList()
            Dim keys As New ArrayList()
            For Each row As DataRowView In rows
                Dim values As New Hashtable()
                For Each name As String In MasterTableView.DataKeyNames
                    values(name) = row(name)
                Next
                keys.Add(values)
            Next
            ViewState("DataKeys") = keys
            Controls.Clear()
            ClearChildViewState()
            CreateRows(rows.Count)
            ChildControlsCreated = True
            For i As Integer = 0 To rows.Count - 1
                _items(i).DataItem = rows(i)
                _items(i).DataBind()
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(_items(i)))
            Next
            _filterChanged = False
        End Sub

        Private Function PageCount() As Integer
            Dim rowCount As Integer = If(ViewState("RowCount"), 0)
            Return If(AllowPaging AndAlso PageSize > 0, Math.Max(1, CInt(Math.Ceiling(rowCount / PageSize))), 1)
        End Function

        Private Function FilterableColumns() As IEnumerable(Of GridColumn)
            Return MasterTableView.Columns.Where(Function(column) AllowFilteringByColumn AndAlso column.AllowFiltering AndAlso column.DataField <> "")
        End Function

        ''' <summary>The column's filter function and text; at first its CurrentFilterFunction.</summary>
        Private Function FilterState(column As GridColumn) As KeyValuePair(Of GridKnownFunction, String)
            Dim saved As String = CStr(ViewState("Filter_" & column.UniqueName))
            If saved Is Nothing Then Return New KeyValuePair(Of GridKnownFunction, String)(column.CurrentFilterFunction, "")
            Dim parts As String() = saved.Split({"|"c}, 2)
            Return New KeyValuePair(Of GridKnownFunction, String)(CType([Enum].Parse(GetType(GridKnownFunction), parts(0)), GridKnownFunction), parts(1))
        End Function

        ''' <summary>Whether a value passes a filter, compared by the column's DataType.</summary>
        Private Function Matches(value As Object, filter As KeyValuePair(Of GridKnownFunction, String), type As Type) As Boolean
            Dim isNull As Boolean = value Is Nothing OrElse IsDBNull(value)
            Dim text As String = If(isNull, "", Convert.ToString(value, CultureInfo.CurrentCulture))
            Dim comparison As StringComparison = If(GroupingSettings.CaseSensitive, StringComparison.CurrentCulture, StringComparison.CurrentCultureIgnoreCase)
            Select Case filter.Key
                Case GridKnownFunction.NoFilter
                    Return True
                Case GridKnownFunction.IsNull, GridKnownFunction.NotIsNull
                    Return isNull = (filter.Key = GridKnownFunction.IsNull)
                Case GridKnownFunction.IsEmpty, GridKnownFunction.NotIsEmpty
                    Return (text = "") = (filter.Key = GridKnownFunction.IsEmpty)
                Case GridKnownFunction.Contains, GridKnownFunction.DoesNotContain
                    Return (text.IndexOf(filter.Value, comparison) >= 0) = (filter.Key = GridKnownFunction.Contains)
                Case GridKnownFunction.StartsWith
                    Return text.StartsWith(filter.Value, comparison)
                Case GridKnownFunction.EndsWith
                    Return text.EndsWith(filter.Value, comparison)
                Case GridKnownFunction.Between, GridKnownFunction.NotBetween
                    Dim bounds As String() = filter.Value.Split({" "c}, 2)
                    If bounds.Length < 2 Then Return False
                    Dim low As Integer? = Compare(value, text, bounds(0), type), high As Integer? = Compare(value, text, bounds(1), type)
                    If Not low.HasValue OrElse Not high.HasValue Then Return False
                    Return (low.Value >= 0 AndAlso high.Value <= 0) = (filter.Key = GridKnownFunction.Between)
            End Select
            Dim order As Integer? = Compare(value, text, filter.Value, type)
            If Not order.HasValue Then Return False
            Select Case filter.Key
                Case GridKnownFunction.EqualTo
                    Return order.Value = 0
                Case GridKnownFunction.NotEqualTo
                    Return order.Value <> 0
                Case GridKnownFunction.GreaterThan
                    Return order.Value > 0
                Case GridKnownFunction.LessThan
                    Return order.Value < 0
                Case GridKnownFunction.GreaterThanOrEqualTo
                    Return order.Value >= 0
                Case Else
                    Return order.Value <= 0
            End Select
        End Function

        ''' <summary>The value's order against the filter text; Nothing where they do not compare.</summary>
        Private Function Compare(value As Object, text As String, filterText As String, type As Type) As Integer?
            If type Is GetType(String) Then Return String.Compare(text, filterText, Not GroupingSettings.CaseSensitive, CultureInfo.CurrentCulture)
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Try
                Return CType(Convert.ChangeType(value, type, CultureInfo.CurrentCulture), IComparable).CompareTo(Convert.ChangeType(filterText, type, CultureInfo.CurrentCulture))
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return Nothing
            End Try
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            MyBase.LoadViewState(savedState)
            ChildControlsCreated = False
        End Sub

        Protected Overrides Sub CreateChildControls()
            Controls.Clear()
            If DataKeys IsNot Nothing Then CreateRows(DataKeys.Count)
        End Sub

        ''' <summary>Builds the filter row's controls and count items, the same on every request.</summary>
        Private Sub CreateRows(count As Integer)
            _items.Clear()
            _filters.Clear()
            For Each column As GridColumn In FilterableColumns()
                Dim state As KeyValuePair(Of GridKnownFunction, String) = FilterState(column)
                Dim text As New TextBox() With {.ID = "FilterText_" & column.UniqueName, .EnableViewState = False, .AutoPostBack = column.AutoPostBackOnFilter, .Text = state.Value}
                ' The filter function is picked from a drop-down list beside the text box instead
                ' of Telerik's pop-up filter menu; unless AutoPostBackOnFilter is set, a change
                ' here takes effect only at the form's next postback.
                Dim functions As New DropDownList() With {.ID = "FilterFunction_" & column.UniqueName, .EnableViewState = False, .AutoPostBack = column.AutoPostBackOnFilter}
                For Each item As RadMenuItem In FilterMenu.Items
                    functions.Items.Add(item.Text)
                Next
                Dim current As ListItem = functions.Items.FindByValue(state.Key.ToString())
                If current IsNot Nothing Then current.Selected = True
                AddHandler text.TextChanged, AddressOf FilterChanged
                AddHandler functions.SelectedIndexChanged, AddressOf FilterChanged
                Controls.Add(text)
                Controls.Add(functions)
                _filters(column) = Tuple.Create(text, functions)
            Next
            For i As Integer = 0 To count - 1
                Dim item As New GridDataItem(MasterTableView, i) With {.ID = "i" & i}
                For Each column As GridColumn In MasterTableView.Columns
                    Dim cell As New TableCell()
                    cell.ApplyStyle(column.ItemStyle)
                    column.InitializeCell(cell)
                    item.Cells.Add(cell)
                Next
                Controls.Add(item)
                _items.Add(item)
            Next
        End Sub

        Private Sub FilterChanged(sender As Object, e As EventArgs)
            For Each filter As KeyValuePair(Of GridColumn, Tuple(Of TextBox, DropDownList)) In _filters
                ViewState("Filter_" & filter.Key.UniqueName) = filter.Value.Item2.SelectedValue & "|" & filter.Value.Item1.Text
            Next
            CurrentPageIndex = 0
            _filterChanged = True
        End Sub

        Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
            Dim command As GridCommandEventArgs = TryCast(args, GridCommandEventArgs)
            If command Is Nothing Then Return False
            RaiseEvent ItemCommand(Me, command)
            Return True
        End Function

        ''' <summary>"Sort$Field" sorts by the field, then reverses; "Page$N", "Page$Prev", "Page$Next" page.</summary>
        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            ' Sorting and paging arrive here directly and never raise ItemCommand, whereas Telerik
            ' also raises ItemCommand for its Sort and Page commands, so a page handler watching
            ' for those commands sees nothing in this stub.
            Dim parts As String() = eventArgument.Split("$"c)
            If parts(0) = "Sort" Then
                SortExpression = parts(1) & If(SortExpression = parts(1) & " ASC", " DESC", " ASC")
            ElseIf parts(1) = "Next" Then
                CurrentPageIndex += 1
            ElseIf parts(1) = "Prev" Then
                CurrentPageIndex -= 1
            Else
                CurrentPageIndex = CInt(parts(1)) - 1
            End If
            Rebind()
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If _filterChanged OrElse DataKeys Is Nothing Then Rebind()
            Page.ClientScript.GetPostBackEventReference(Me, "")
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim columns As GridColumnCollection = MasterTableView.Columns
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgMasterTable")
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            writer.RenderBeginTag(HtmlTextWriterTag.Thead)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For Each column As GridColumn In columns
                column.HeaderStyle.AddAttributesToRender(writer)
                writer.RenderBeginTag(HtmlTextWriterTag.Th)
                If AllowSorting AndAlso column.SortExpression <> "" Then
                    RenderLink(writer, "Sort$" & column.SortExpression, HttpUtility.HtmlEncode(column.HeaderText))
                    If SortExpression.StartsWith(column.SortExpression & " ") Then writer.Write(If(SortExpression.EndsWith(" DESC"), " &#9660;", " &#9650;"))
                Else
                    writer.WriteEncodedText(column.HeaderText)
                End If
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            If _filters.Count > 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgFilterRow")
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                For Each column As GridColumn In columns
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    If _filters.ContainsKey(column) Then
                        _filters(column).Item1.RenderControl(writer)
                        _filters(column).Item2.RenderControl(writer)
                    End If
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            End If
            writer.RenderEndTag()
            writer.RenderBeginTag(HtmlTextWriterTag.Tbody)
            If _items.Count = 0 Then writer.Write("<tr><td colspan=""" & columns.Count & """>No records to display.</td></tr>")
            For Each item As GridDataItem In _items
                item.RenderControl(writer)
            Next
            writer.RenderEndTag()
            If PageCount() > 1 Then RenderPager(writer, columns.Count)
            writer.RenderEndTag()
        End Sub

        Private Sub RenderPager(writer As HtmlTextWriter, columnCount As Integer)
            writer.Write("<tfoot><tr class=""rgPager""><td colspan=""" & columnCount & """>")
            If PagerStyle.Mode <> GridPagerMode.NumericPages AndAlso CurrentPageIndex > 0 Then RenderLink(writer, "Page$Prev", "&lt; Prev")
            If PagerStyle.Mode <> GridPagerMode.NextPrev Then
                For page As Integer = 1 To PageCount()
                    If page - 1 = CurrentPageIndex Then
                        writer.Write(" <span class=""rgCurrentPage"">" & page & "</span> ")
                    Else
                        RenderLink(writer, "Page$" & page, CStr(page))
                    End If
                Next
            End If
            If PagerStyle.Mode <> GridPagerMode.NumericPages AndAlso CurrentPageIndex < PageCount() - 1 Then RenderLink(writer, "Page$Next", "Next &gt;")
            writer.Write("</td></tr></tfoot>")
        End Sub

        Private Sub RenderLink(writer As HtmlTextWriter, argument As String, html As String)
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, argument))
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.Write(html)
            writer.RenderEndTag()
            writer.Write(" ")
        End Sub
    End Class
End Namespace
