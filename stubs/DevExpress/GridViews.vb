' Stand-in for DevExpress built on plain Windows Forms: grid views. A view is a component that
' describes how its GridControl shows the data (columns, focus, editing, options) and drives the
' GridControl's DataGridView accordingly. Rows are identified by row handles: the index of the row
' in the DataGridView, or GridControl.NewItemRowHandle for the new-item row. Sorting by header,
' filtering, totals, grouping and the column menu are in GridFeatures.vb.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Base

    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _grid As GridControl
        Private ReadOnly _lookAndFeel As New UserLookAndFeel
        Protected _initCount As Integer

        Public Property Name As String = ""

        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                If _grid Is value Then Return
                Dim old = _grid
                _grid = value
                OnGridControlChanged(old, value)
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
            End Set
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Friend Overridable Sub OnGridControlChanged(oldGrid As GridControl, newGrid As GridControl)
        End Sub

        Public Function Focus() As Boolean
            If _grid Is Nothing Then Return False
            Return _grid.Grid.Focus()
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            If _initCount = 0 Then OnEndInit()
        End Sub

        Friend Overridable Sub OnEndInit()
        End Sub
    End Class

    Partial Public Class ColumnView
        Inherits BaseView
        Implements IInplaceEditorHost

        Public Event KeyDown As KeyEventHandler
        Public Event MouseUp As MouseEventHandler
        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event FocusedColumnChanged As EventHandler(Of FocusedColumnChangedEventArgs)
        Public Event CellValueChanged As EventHandler(Of CellValueChangedEventArgs)
        Public Event ColumnWidthChanged As EventHandler(Of ColumnEventArgs)
        Public Event ColumnFilterChanged As EventHandler
        Public Event ShowingEditor As CancelEventHandler
        Public Event InvalidValueException As EventHandler(Of InvalidValueExceptionEventArgs)
        Public Event TopRowChanged As EventHandler
        Public Event LeftCoordChanged As EventHandler
        Public Event RowCountChanged As EventHandler
        Public Event EndSorting As EventHandler
        Public Event RowCellStyle As EventHandler(Of RowCellStyleEventArgs)
        Public Event CustomDrawColumnHeader As EventHandler(Of ColumnHeaderCustomDrawEventArgs)
        Public Event PopupMenuShowing As EventHandler(Of PopupMenuShowingEventArgs)
        Public Event ShowGridMenu As EventHandler(Of GridMenuEventArgs)
        Public Event CustomDrawFooterCell As EventHandler(Of FooterCellCustomDrawEventArgs)
        Public Event CustomDrawRowFooterCell As EventHandler(Of FooterCellCustomDrawEventArgs)
        Public Event ShowFilterPopupCheckedListBox As EventHandler(Of FilterPopupCheckedListBoxEventArgs)
        Public Event CustomFilterDialog As EventHandler(Of CustomFilterDialogEventArgs)
        Public Event GroupRowCollapsing As EventHandler(Of RowAllowEventArgs)
        Public Event EndGrouping As EventHandler

        Private ReadOnly _columns As GridColumnCollection
        Private ReadOnly _visibleOrder As New List(Of GridColumn)
        Private ReadOnly _sortInfo As GridColumnSortInfoCollection
        Private ReadOnly _editors As New Dictionary(Of RepositoryItem, BaseEdit)
        Private ReadOnly _defaultText As New RepositoryItemTextEdit
        Private ReadOnly _defaultCheck As New RepositoryItemCheckEdit

        Private _activeEditor As BaseEdit
        Private _editRow As Integer
        Private _editColumn As GridColumn
        Private _editOriginal As Object
        Private _editCell As DataGridViewCell

        Private _updateCount As Integer
        Private _rebuilding As Boolean
        Private _inCellChange As Boolean
        Private _lastRow As Integer = GridControl.InvalidRowHandle
        Private _lastColumn As GridColumn
        Private _pendingFocusColumn As GridColumn
        Private _lastRowCount As Integer = -1
        Private _rowHeight As Integer = -1
        Private _indicatorWidth As Integer = -1
        Private _columnPanelRowHeight As Integer = -1
        Private _filter As String = ""
        Private _filterEnabled As Boolean = True
        Private _horzScroll As ScrollVisibility = ScrollVisibility.Auto

        Public Sub New()
            _columns = New GridColumnCollection(Me)
            _sortInfo = New GridColumnSortInfoCollection(Me)
            OptionsBehavior.Owner = Me
            OptionsView.Owner = Me
            OptionsCustomization.Owner = Me
            OptionsSelection.Owner = Me
            OptionsNavigation.Owner = Me
            Appearance.Owner = Me
        End Sub

#Region "Options"
        Public ReadOnly Property OptionsBehavior As New ColumnViewOptionsBehavior
        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsDetail As New GridOptionsDetail
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsNavigation As New GridOptionsNavigation
        Public ReadOnly Property OptionsPrint As New GridOptionsPrint
        Public ReadOnly Property Appearance As New GridViewAppearances
        Public ReadOnly Property AppearancePrint As New GridViewPrintAppearances

        Public Property HorzScrollStep As Integer = 3
        Public Property CustomizationFormBounds As Rectangle
        Public Property BestFitMaxRowCount As Integer = -1
        Public Property GroupPanelText As String = ""

        Public Property HorzScrollVisibility As ScrollVisibility
            Get
                Return _horzScroll
            End Get
            Set(value As ScrollVisibility)
                _horzScroll = value
                GridControl?.PerformLayout()
            End Set
        End Property

        ''' <summary>Height of the data rows; -1 uses the font height.</summary>
        Public Property RowHeight As Integer
            Get
                Return _rowHeight
            End Get
            Set(value As Integer)
                _rowHeight = value
                ApplyRowHeight()
            End Set
        End Property

        ''' <summary>Width of the row indicator at the left.</summary>
        Public Property IndicatorWidth As Integer
            Get
                If _indicatorWidth > 0 Then Return _indicatorWidth
                If Grid Is Nothing OrElse Not Grid.RowHeadersVisible Then Return 0
                Return Grid.RowHeadersWidth
            End Get
            Set(value As Integer)
                _indicatorWidth = value
                ApplyOptions()
            End Set
        End Property

        ''' <summary>Height of the column header row.</summary>
        Public Property ColumnPanelRowHeight As Integer
            Get
                If _columnPanelRowHeight > 0 Then Return _columnPanelRowHeight
                If Grid Is Nothing OrElse Not Grid.ColumnHeadersVisible Then Return 0
                Return Grid.ColumnHeadersHeight
            End Get
            Set(value As Integer)
                _columnPanelRowHeight = value
                ApplyOptions()
            End Set
        End Property

        Friend ReadOnly Property Grid As GridDataGridView
            Get
                Return GridControl?.Grid
            End Get
        End Property

        ''' <summary>Applies the options to the DataGridView.</summary>
        Friend Sub ApplyOptions()
            Dim g = Grid
            If g Is Nothing Then Return
            ' Cells are edited by the view's own editors: the DataGridView never edits, its
            ' columns are read-only (the grid itself is not, so that it shows the new-item row).
            g.AutoGenerateColumns = False
            g.ReadOnly = False
            g.EditMode = DataGridViewEditMode.EditProgrammatically
            g.SelectionMode = If(OptionsSelection.EnableAppearanceFocusedCell, DataGridViewSelectionMode.CellSelect, DataGridViewSelectionMode.FullRowSelect)
            g.MultiSelect = False
            g.AllowUserToDeleteRows = False
            g.AllowUserToAddRows = OptionsBehavior.Editable AndAlso OptionsView.NewItemRowPosition <> NewItemRowPosition.None
            g.AllowUserToResizeRows = OptionsCustomization.AllowRowSizing
            g.AllowUserToResizeColumns = OptionsCustomization.AllowColumnResizing
            g.AllowUserToOrderColumns = False
            g.StandardTab = Not OptionsNavigation.UseTabKey
            g.BorderStyle = Windows.Forms.BorderStyle.None
            g.BackgroundColor = SystemColors.Window
            g.ColumnHeadersVisible = OptionsView.ShowColumnHeaders
            If _columnPanelRowHeight >= 4 Then
                g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                g.ColumnHeadersHeight = _columnPanelRowHeight
            End If
            g.RowHeadersVisible = OptionsView.ShowIndicator
            If _indicatorWidth >= 4 Then
                g.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
                g.RowHeadersWidth = _indicatorWidth
            End If
            If OptionsView.ShowHorzLines AndAlso OptionsView.ShowVertLines Then
                g.CellBorderStyle = DataGridViewCellBorderStyle.Single
            ElseIf OptionsView.ShowHorzLines Then
                g.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
            ElseIf OptionsView.ShowVertLines Then
                g.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical
            Else
                g.CellBorderStyle = DataGridViewCellBorderStyle.None
            End If
            g.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
            ApplyStyle(g.DefaultCellStyle, Appearance.Row)
            If OptionsSelection.EnableAppearanceFocusedRow AndAlso Not Appearance.FocusedRow.BackColor.IsEmpty AndAlso Appearance.FocusedRow.Options.UseBackColor Then
                g.DefaultCellStyle.SelectionBackColor = Appearance.FocusedRow.BackColor
            End If
            If OptionsSelection.EnableAppearanceFocusedRow AndAlso Not Appearance.FocusedRow.ForeColor.IsEmpty AndAlso Appearance.FocusedRow.Options.UseForeColor Then
                g.DefaultCellStyle.SelectionForeColor = Appearance.FocusedRow.ForeColor
            End If
            If OptionsView.EnableAppearanceEvenRow AndAlso Not Appearance.EvenRow.BackColor.IsEmpty Then
                g.AlternatingRowsDefaultCellStyle.BackColor = Appearance.EvenRow.BackColor
            Else
                g.AlternatingRowsDefaultCellStyle.BackColor = Color.Empty
            End If
            ApplyRowHeight()
            UpdateAutoFilterRow()
            GridControl.PerformLayout()
            InvalidateParts()
        End Sub

        Private Shared Sub ApplyStyle(style As DataGridViewCellStyle, app As AppearanceObject)
            If app.Options.UseBackColor AndAlso Not app.BackColor.IsEmpty Then style.BackColor = app.BackColor
            If app.Options.UseForeColor AndAlso Not app.ForeColor.IsEmpty Then style.ForeColor = app.ForeColor
            If app.Options.UseFont AndAlso app.FontIsSet Then style.Font = app.Font
            If app.Options.UseTextOptions OrElse app.TextOptions.HAlignment <> HorzAlignment.Default Then
                Select Case app.TextOptions.HAlignment
                    Case HorzAlignment.Near : style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    Case HorzAlignment.Center : style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Case HorzAlignment.Far : style.Alignment = DataGridViewContentAlignment.MiddleRight
                End Select
            End If
            If app.TextOptions.WordWrap = WordWrap.Wrap Then style.WrapMode = DataGridViewTriState.True
            If app.TextOptions.WordWrap = WordWrap.NoWrap Then style.WrapMode = DataGridViewTriState.False
        End Sub

        Private Sub ApplyRowHeight()
            Dim g = Grid
            If g Is Nothing Then Return
            Dim h = If(_rowHeight > 0, _rowHeight, g.DefaultCellStyle.Font?.Height + 7)
            If Not h.HasValue OrElse h.Value < 2 Then Return
            If g.RowTemplate.Height <> h.Value Then g.RowTemplate.Height = h.Value
            For Each r As DataGridViewRow In g.Rows
                If r.Height <> h.Value Then r.Height = h.Value
            Next
            If _grouped.Count > 0 Then UpdateGroupRows()
        End Sub
#End Region

#Region "Grid binding"
        Friend Overrides Sub OnGridControlChanged(oldGrid As GridControl, newGrid As GridControl)
            If oldGrid IsNot Nothing Then
                CloseEditor()
                Dim g = oldGrid.Grid
                RemoveHandler g.CurrentCellChanged, AddressOf GridCurrentCellChanged
                RemoveHandler g.KeyDown, AddressOf GridKeyDown
                RemoveHandler g.KeyPress, AddressOf GridKeyPress
                RemoveHandler g.MouseUp, AddressOf GridMouseUp
                RemoveHandler g.CellMouseClick, AddressOf GridCellMouseClick
                RemoveHandler g.ColumnWidthChanged, AddressOf GridColumnWidthChanged
                RemoveHandler g.Scroll, AddressOf GridScroll
                RemoveHandler g.CellFormatting, AddressOf GridCellFormatting
                RemoveHandler g.CellPainting, AddressOf GridCellPainting
                RemoveHandler g.RowsAdded, AddressOf GridRowsChanged
                RemoveHandler g.RowsRemoved, AddressOf GridRowsChanged
                RemoveHandler g.DataBindingComplete, AddressOf GridRowsChanged
                RemoveHandler g.DataError, AddressOf GridDataError
                DetachFeatures(g)
                For Each ed In _editors.Values
                    oldGrid.Controls.Remove(DirectCast(ed, Control))
                Next
            End If
            If newGrid IsNot Nothing Then
                Dim g = newGrid.Grid
                AddHandler g.CurrentCellChanged, AddressOf GridCurrentCellChanged
                AddHandler g.KeyDown, AddressOf GridKeyDown
                AddHandler g.KeyPress, AddressOf GridKeyPress
                AddHandler g.MouseUp, AddressOf GridMouseUp
                AddHandler g.CellMouseClick, AddressOf GridCellMouseClick
                AddHandler g.ColumnWidthChanged, AddressOf GridColumnWidthChanged
                AddHandler g.Scroll, AddressOf GridScroll
                AddHandler g.CellFormatting, AddressOf GridCellFormatting
                AddHandler g.CellPainting, AddressOf GridCellPainting
                AddHandler g.RowsAdded, AddressOf GridRowsChanged
                AddHandler g.RowsRemoved, AddressOf GridRowsChanged
                AddHandler g.DataBindingComplete, AddressOf GridRowsChanged
                AddHandler g.DataError, AddressOf GridDataError
                AttachFeatures(g)
                For Each ed In _editors.Values
                    newGrid.Controls.Add(DirectCast(ed, Control))
                Next
                ApplyOptions()
                OnDataSourceChanged()
            End If
        End Sub

        ''' <summary>The grid's data source (a BindingSource, DataTable ...).</summary>
        Public ReadOnly Property DataSource As Object
            Get
                Return GridControl?.DataSource
            End Get
        End Property

        Private _boundList As IBindingList

        Friend Sub OnDataSourceChanged()
            Dim g = Grid
            If g Is Nothing Then Return
            CloseEditor()
            If _boundList IsNot Nothing Then RemoveHandler _boundList.ListChanged, AddressOf BoundListChanged
            _boundList = TryCast(ResolveList(), IBindingList)
            If _boundList IsNot Nothing Then AddHandler _boundList.ListChanged, AddressOf BoundListChanged
            _rebuilding = True
            Try
                g.DataSource = GridControl.DataSource
            Finally
                _rebuilding = False
            End Try
            RefreshColumns()
            ApplySort(False)
            ApplyFilter(False)
        End Sub

        ' Fields added to or removed from the data source: bind the columns again. Records added,
        ' removed or changed: once the DataGridView has its rows, count them again (the
        ' DataGridView does not always raise RowsAdded for them) and lay the grid out.
        Private Sub BoundListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.PropertyDescriptorAdded, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorChanged
                    If _visibleOrder.Count > 0 Then RefreshColumns()
                Case Else
                    Dim g = Grid
                    If g Is Nothing OrElse _rowsChangedPending Then Return
                    If Not g.IsHandleCreated Then
                        GridRowsChanged(g, EventArgs.Empty)
                        Return
                    End If
                    _rowsChangedPending = True
                    g.BeginInvoke(New Action(Sub()
                                                 _rowsChangedPending = False
                                                 If Grid Is g Then GridRowsChanged(g, EventArgs.Empty)
                                             End Sub))
            End Select
        End Sub

        Private _rowsChangedPending As Boolean

        ''' <summary>The list the DataGridView shows (BindingSource or DataView).</summary>
        Private Function ResolveList() As IList
            Dim ds = GridControl?.DataSource
            If ds Is Nothing Then Return Nothing
            If TypeOf ds Is IListSource Then Return DirectCast(ds, IListSource).GetList()
            Return TryCast(ds, IList)
        End Function

        Friend Function GetFieldType(fieldName As String) As Type
            If String.IsNullOrEmpty(fieldName) Then Return Nothing
            Dim list = ResolveList()
            If list Is Nothing Then Return Nothing
            Try
                Dim props = ListBindingHelper.GetListItemProperties(list)
                Dim p = props.Find(fieldName, True)
                Return p?.PropertyType
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Friend Sub BeginUpdate()
            _updateCount += 1
        End Sub

        Friend Sub EndUpdate()
            If _updateCount > 0 Then _updateCount -= 1
            If _updateCount = 0 Then RefreshColumns()
        End Sub

        Friend Overrides Sub OnEndInit()
            RefreshColumns()
        End Sub

        Private ReadOnly Property CanRebuild As Boolean
            Get
                Return Grid IsNot Nothing AndAlso _updateCount = 0 AndAlso _initCount = 0 AndAlso Not GridControl.IsInitializing
            End Get
        End Property

        ''' <summary>Rebuilds the DataGridView columns from the visible columns.</summary>
        Friend Sub RefreshColumns()
            If Not CanRebuild Then Return
            Dim g = Grid
            CloseEditor()
            Dim focusRow = FocusedRowHandle
            Dim focusCol = FocusedColumn
            _rebuilding = True
            Try
                g.Columns.Clear()
                For Each col In _visibleOrder
                    Dim check = TryCast(col.ColumnEdit, RepositoryItemCheckEdit)
                    Dim dc As DataGridViewColumn
                    If check IsNot Nothing Then
                        dc = New DataGridViewCheckBoxColumn With {.TrueValue = check.ValueChecked, .FalseValue = check.ValueUnchecked, .ThreeState = False}
                    Else
                        dc = New DataGridViewTextBoxColumn
                    End If
                    dc.Name = If(col.Name <> "", col.Name, col.FieldName)
                    dc.DataPropertyName = col.FieldName
                    dc.HeaderText = col.Caption
                    dc.Tag = col
                    dc.SortMode = DataGridViewColumnSortMode.NotSortable
                    dc.ReadOnly = True
                    dc.MinimumWidth = 2
                    If OptionsView.ColumnAutoWidth Then
                        dc.FillWeight = Math.Max(1, col.Width)
                    Else
                        dc.Width = Math.Max(2, col.Width)
                    End If
                    ApplyStyle(dc.DefaultCellStyle, col.AppearanceCell)
                    Dim fmt = col.DisplayFormat.FormatString
                    If fmt = "" AndAlso col.ColumnEdit IsNot Nothing Then fmt = col.ColumnEdit.DisplayFormat.FormatString
                    If fmt <> "" Then dc.DefaultCellStyle.Format = fmt
                    If TypeOf col.ColumnEdit Is RepositoryItemMemoEdit Then dc.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                    g.Columns.Add(dc)
                Next
            Finally
                _rebuilding = False
            End Try
            ApplyRowHeight()
            RestoreFocus(focusRow, focusCol)
            UpdateAutoFilterRow()
            GridControl.PerformLayout()
        End Sub

        Private Sub RestoreFocus(row As Integer, col As GridColumn)
            Dim g = Grid
            Dim colIdx = GridColumnIndex(col)
            If colIdx < 0 AndAlso g.Columns.Count > 0 Then colIdx = g.Columns(0).Index
            Dim rowIdx = RowHandleToIndex(row)
            If rowIdx < 0 AndAlso RowCount > 0 Then rowIdx = 0
            _rebuilding = True
            Try
                If colIdx >= 0 AndAlso rowIdx >= 0 AndAlso rowIdx < g.Rows.Count Then g.CurrentCell = g.Rows(rowIdx).Cells(colIdx)
            Catch ex As InvalidOperationException
            Finally
                _rebuilding = False
            End Try
            RaiseFocusChanges()
        End Sub

        Private Function GridColumnIndex(col As GridColumn) As Integer
            Dim g = Grid
            If g Is Nothing OrElse col Is Nothing Then Return -1
            For Each dc As DataGridViewColumn In g.Columns
                If dc.Tag Is col Then Return dc.Index
            Next
            Return -1
        End Function

        Private Function GridColumnOf(col As GridColumn) As DataGridViewColumn
            Dim idx = GridColumnIndex(col)
            Return If(idx >= 0, Grid.Columns(idx), Nothing)
        End Function
#End Region

#Region "Columns"
        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return _columns
            End Get
        End Property

        ''' <summary>The visible columns in display order.</summary>
        Public ReadOnly Property VisibleColumns As System.Collections.ObjectModel.ReadOnlyCollection(Of GridColumn)
            Get
                Return _visibleOrder.AsReadOnly()
            End Get
        End Property

        ''' <summary>The sorted columns in sort priority order.</summary>
        Public ReadOnly Property SortedColumns As System.Collections.ObjectModel.ReadOnlyCollection(Of GridColumn)
            Get
                Return _sortInfo.Select(Function(s) s.Column).ToList().AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property SortInfo As GridColumnSortInfoCollection
            Get
                Return _sortInfo
            End Get
        End Property

        Friend Sub OnColumnAdded(col As GridColumn)
            If col._pendingVisibleIndex >= 0 Then
                _visibleOrder.Insert(Math.Min(col._pendingVisibleIndex, _visibleOrder.Count), col)
            End If
            col._pendingVisibleIndex = -1
            If col._pendingSort <> ColumnSortOrder.None Then
                Dim order = col._pendingSort
                col._pendingSort = ColumnSortOrder.None
                _sortInfo.Add(New GridColumnSortInfo(col, order))
            End If
            RefreshColumns()
        End Sub

        Friend Sub OnColumnRemoved(col As GridColumn)
            Dim wasVisible = _visibleOrder.Remove(col)
            _sortInfo.RemoveColumn(col, False)
            _grouped.Remove(col)
            _columnFilterValues.Remove(col)
            _autoFilterText.Remove(col)
            If _editColumn Is col Then CloseEditor()
            If _lastColumn Is col Then _lastColumn = Nothing
            If wasVisible Then RefreshColumns()
        End Sub

        Friend Sub OnColumnChanged(col As GridColumn)
            If _visibleOrder.Contains(col) Then RefreshColumns()
        End Sub

        Friend Sub OnColumnWidthSet(col As GridColumn)
            Dim dc = GridColumnOf(col)
            If dc Is Nothing Then Return
            If OptionsView.ColumnAutoWidth Then
                dc.FillWeight = Math.Max(1, col.Width)
            Else
                dc.Width = Math.Max(2, col.Width)
            End If
        End Sub

        Friend Function GetColumnVisibleIndex(col As GridColumn) As Integer
            Return _visibleOrder.IndexOf(col)
        End Function

        Friend Sub SetColumnVisibleIndex(col As GridColumn, index As Integer)
            Dim current = _visibleOrder.IndexOf(col)
            If index < 0 Then
                If current < 0 Then Return
                _visibleOrder.RemoveAt(current)
            Else
                If current >= 0 Then
                    If current = Math.Min(index, _visibleOrder.Count - 1) Then Return
                    _visibleOrder.RemoveAt(current)
                End If
                _visibleOrder.Insert(Math.Min(index, _visibleOrder.Count), col)
            End If
            RefreshColumns()
        End Sub

        Friend Function GetColumnBestWidth(col As GridColumn) As Integer
            Dim dc = GridColumnOf(col)
            If dc Is Nothing Then Return col.Width
            Try
                Return dc.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
            Catch ex As InvalidOperationException
                Return col.Width
            End Try
        End Function

        Public Sub BestFitColumns()
            For Each col In _visibleOrder.ToList()
                col.Width = col.GetBestWidth()
            Next
        End Sub

        Private Sub GridColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs)
            If _rebuilding OrElse OptionsView.ColumnAutoWidth Then Return
            Dim col = TryCast(e.Column.Tag, GridColumn)
            If col Is Nothing Then Return
            col.SetWidthFromGrid(e.Column.Width)
            CloseEditor()
            RaiseEvent ColumnWidthChanged(Me, New ColumnEventArgs(col))
        End Sub
#End Region

#Region "Sorting and filtering"
        Friend Function GetColumnSortIndex(col As GridColumn) As Integer
            For i = 0 To _sortInfo.Count - 1
                If _sortInfo(i).Column Is col Then Return i
            Next
            Return -1
        End Function

        Friend Function GetColumnSortOrder(col As GridColumn) As ColumnSortOrder
            For Each s In _sortInfo
                If s.Column Is col Then Return s.SortOrder
            Next
            Return ColumnSortOrder.None
        End Function

        Friend Sub SetColumnSortOrder(col As GridColumn, order As ColumnSortOrder)
            Dim idx = -1
            For i = 0 To _sortInfo.Count - 1
                If _sortInfo(i).Column Is col Then idx = i
            Next
            If order = ColumnSortOrder.None Then
                If idx >= 0 Then _sortInfo.RemoveAt(idx)
            ElseIf idx >= 0 Then
                _sortInfo(idx) = New GridColumnSortInfo(col, order)
            Else
                _sortInfo.Add(New GridColumnSortInfo(col, order))
            End If
        End Sub

        ''' <summary>Orders the rows of the data source by the sort columns.</summary>
        Friend Sub ApplySort(Optional raiseEndSorting As Boolean = True)
            If _sortUpdate > 0 Then Return
            Dim list = ResolveList()
            ' BindingSource takes plain property names; DataView also takes [bracketed] names.
            Dim quote = Not TypeOf list Is BindingSource
            ' Grouped columns come first (ascending unless sorted otherwise), then the sort columns.
            Dim entries = _grouped.Select(Function(c) New GridColumnSortInfo(c, If(GetColumnSortOrder(c) = ColumnSortOrder.Descending, ColumnSortOrder.Descending, ColumnSortOrder.Ascending))).
                                   Concat(_sortInfo.Where(Function(s) Not _grouped.Contains(s.Column)))
            Dim parts = entries.Where(Function(s) s.Column.FieldName <> "" AndAlso s.SortOrder <> ColumnSortOrder.None).
                                  Select(Function(s) If(quote, "[" & s.Column.FieldName & "]", s.Column.FieldName) & If(s.SortOrder = ColumnSortOrder.Descending, " DESC", " ASC"))
            Dim sortText = String.Join(", ", parts)
            Try
                If TypeOf list Is BindingSource Then
                    Dim bs = DirectCast(list, BindingSource)
                    If bs.SupportsSorting AndAlso If(bs.Sort, "") <> sortText Then bs.Sort = If(sortText = "", Nothing, sortText)
                ElseIf TypeOf list Is DataView Then
                    Dim dv = DirectCast(list, DataView)
                    If dv.Sort <> sortText Then dv.Sort = sortText
                End If
            Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is NotSupportedException
                ' A field missing from the data source leaves the rows unsorted.
            End Try
            Grid?.Invalidate()
            If _grouped.Count > 0 Then UpdateGroupRows()
            InvalidateParts()
            If raiseEndSorting Then RaiseEvent EndSorting(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Row filter in DataView expression syntax ("[Field] = 'x'").</summary>
        Public Property ActiveFilterString As String
            Get
                Return _filter
            End Get
            Set(value As String)
                value = If(value, "")
                If value = _filter Then Return
                ' A filter set as a whole replaces the filters chosen in the columns.
                If Not _settingColumnFilter Then ClearColumnFilterState()
                _filter = value
                ApplyFilter(True)
            End Set
        End Property

        Public Property ActiveFilterEnabled As Boolean
            Get
                Return _filterEnabled
            End Get
            Set(value As Boolean)
                If value = _filterEnabled Then Return
                _filterEnabled = value
                ApplyFilter(True)
            End Set
        End Property

        Public ReadOnly Property FilterPanelText As String
            Get
                Return _filter
            End Get
        End Property

        Public Sub ClearColumnsFilter()
            ActiveFilterString = ""
        End Sub

        Private Sub ApplyFilter(raise As Boolean)
            Dim text = If(_filterEnabled, _filter, "")
            Dim list = ResolveList()
            Try
                If TypeOf list Is BindingSource Then
                    Dim bs = DirectCast(list, BindingSource)
                    If bs.SupportsFiltering AndAlso If(bs.Filter, "") <> text Then bs.Filter = If(text = "", Nothing, text)
                ElseIf TypeOf list Is DataView Then
                    Dim dv = DirectCast(list, DataView)
                    If dv.RowFilter <> text Then dv.RowFilter = text
                End If
            Catch ex As Exception When TypeOf ex Is EvaluateException OrElse TypeOf ex Is SyntaxErrorException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                ' An expression the data source cannot evaluate shows all rows.
            End Try
            If _grouped.Count > 0 Then UpdateGroupRows()
            InvalidateParts()
            GridControl?.PerformLayout()
            If raise Then RaiseEvent ColumnFilterChanged(Me, EventArgs.Empty)
        End Sub

#End Region

#Region "Rows and values"
        ''' <summary>Number of data rows (the new-item row is not counted).</summary>
        Public ReadOnly Property RowCount As Integer
            Get
                Dim g = Grid
                If g Is Nothing Then Return 0
                Return g.Rows.Count - If(g.NewRowIndex >= 0, 1, 0)
            End Get
        End Property

        Friend Function RowHandleToIndex(rowHandle As Integer) As Integer
            Dim g = Grid
            If g Is Nothing Then Return -1
            If rowHandle = GridControl.NewItemRowHandle Then Return g.NewRowIndex
            If rowHandle < 0 OrElse rowHandle >= g.Rows.Count Then Return -1
            Return rowHandle
        End Function

        Private Function IndexToRowHandle(index As Integer) As Integer
            Dim g = Grid
            If g Is Nothing OrElse index < 0 Then Return GridControl.InvalidRowHandle
            If index = g.NewRowIndex Then Return GridControl.NewItemRowHandle
            Return index
        End Function

        ''' <summary>Row handle of the row at the given position of the data source.</summary>
        Public Function GetRowHandle(dataSourceIndex As Integer) As Integer
            If dataSourceIndex < 0 OrElse dataSourceIndex >= RowCount Then Return GridControl.InvalidRowHandle
            Return dataSourceIndex
        End Function

        Private Function GetRowObject(rowHandle As Integer) As Object
            Dim idx = RowHandleToIndex(rowHandle)
            If idx < 0 Then Return Nothing
            Return Grid.Rows(idx).DataBoundItem
        End Function

        Public Function GetDataRow(rowHandle As Integer) As DataRow
            Return TryCast(GetRowObject(rowHandle), DataRowView)?.Row
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As GridColumn) As Object
            If column Is Nothing Then Return Nothing
            Return GetRowCellValue(rowHandle, column.FieldName)
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, fieldName As String) As Object
            Dim item = GetRowObject(rowHandle)
            If item Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
            Dim drv = TryCast(item, DataRowView)
            If drv IsNot Nothing Then
                If Not drv.Row.Table.Columns.Contains(fieldName) Then Return Nothing
                Return drv(fieldName)
            End If
            Dim p = TypeDescriptor.GetProperties(item).Find(fieldName, True)
            Return p?.GetValue(item)
        End Function

        ''' <summary>Stores a value in a cell, converting it to the field type.</summary>
        Friend Sub SetRowCellValue(rowHandle As Integer, column As GridColumn, value As Object)
            If column Is Nothing OrElse column.FieldName = "" Then Return
            Dim item = GetRowObject(rowHandle)
            If item Is Nothing AndAlso rowHandle = GridControl.NewItemRowHandle Then
                Dim list = TryCast(ResolveList(), IBindingList)
                If list IsNot Nothing AndAlso list.AllowNew Then item = list.AddNew()
            End If
            If item Is Nothing Then Return
            Dim target = If(GetFieldType(column.FieldName), GetType(Object))
            Dim converted As Object
            Try
                converted = ConvertValue(value, target)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Dim args As New InvalidValueExceptionEventArgs(ex.Message, value)
                RaiseEvent InvalidValueException(Me, args)
                If args.ExceptionMode = ExceptionMode.DisplayError AndAlso args.ErrorText <> "" Then
                    MessageBox.Show(args.ErrorText, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ElseIf args.ExceptionMode = ExceptionMode.ThrowException Then
                    Throw
                End If
                Return
            End Try
            Dim drv = TryCast(item, DataRowView)
            If drv IsNot Nothing Then
                If Not drv.Row.Table.Columns.Contains(column.FieldName) Then Return
                drv(column.FieldName) = converted
                drv.EndEdit()
            Else
                Dim p = TypeDescriptor.GetProperties(item).Find(column.FieldName, True)
                If p Is Nothing OrElse p.IsReadOnly Then Return
                p.SetValue(item, If(converted Is DBNull.Value, Nothing, converted))
            End If
            Dim handle = If(rowHandle = GridControl.NewItemRowHandle, FocusedRowHandle, rowHandle)
            RaiseEvent CellValueChanged(Me, New CellValueChangedEventArgs(handle, column, converted))
        End Sub

        Private Shared Function ConvertValue(value As Object, target As Type) As Object
            If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value
            Dim t = If(Nullable.GetUnderlyingType(target), target)
            If t Is GetType(Object) OrElse t.IsInstanceOfType(value) Then Return value
            If TypeOf value Is String Then
                Dim s = DirectCast(value, String)
                If s.Trim() = "" AndAlso t IsNot GetType(String) Then Return DBNull.Value
                If t Is GetType(Boolean) Then
                    Dim b As Boolean
                    If Boolean.TryParse(s, b) Then Return b
                    Return CInt(s) <> 0
                End If
            End If
            Return Convert.ChangeType(value, t, Globalization.CultureInfo.CurrentCulture)
        End Function

        Public Sub SetFocusedValue(value As Object)
            If _activeEditor IsNot Nothing Then
                _activeEditor.EditValue = value
            Else
                SetRowCellValue(FocusedRowHandle, FocusedColumn, value)
            End If
        End Sub

        ''' <summary>The value being edited in the active editor.</summary>
        Public Property EditingValue As Object
            Get
                If _activeEditor IsNot Nothing Then Return _activeEditor.EditValue
                Return GetRowCellValue(FocusedRowHandle, FocusedColumn)
            End Get
            Set(value As Object)
                SetFocusedValue(value)
            End Set
        End Property

        Public Function GetFocusedDisplayText() As String
            Dim g = Grid
            If g?.CurrentCell Is Nothing Then Return ""
            Return If(g.CurrentCell.FormattedValue?.ToString(), "")
        End Function

        Private Sub GridRowsChanged(sender As Object, e As EventArgs)
            If TypeOf e Is DataGridViewBindingCompleteEventArgs Then ApplyRowHeight()
            Dim count = RowCount
            If count <> _lastRowCount Then
                _lastRowCount = count
                RaiseEvent RowCountChanged(Me, EventArgs.Empty)
            End If
            If _grouped.Count > 0 Then UpdateGroupRows()
            InvalidateParts()
            GridControl?.PerformLayout()
            GridControl?.UpdateNavigator()
        End Sub

        Private Sub GridDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
            e.ThrowException = False
        End Sub
#End Region

#Region "Focus"
        Public Property FocusedRowHandle As Integer
            Get
                Dim g = Grid
                If g?.CurrentCell Is Nothing Then Return GridControl.InvalidRowHandle
                Return IndexToRowHandle(g.CurrentCell.RowIndex)
            End Get
            Set(value As Integer)
                Dim g = Grid
                If g Is Nothing Then Return
                If _inCellChange Then
                    ' The DataGridView does not allow moving the current cell from its own event.
                    If g.IsHandleCreated Then g.BeginInvoke(New Action(Sub() FocusedRowHandle = value))
                    Return
                End If
                Dim idx = RowHandleToIndex(value)
                If idx < 0 OrElse g.Columns.Count = 0 Then Return
                CloseEditor()
                Dim colIdx = If(g.CurrentCell IsNot Nothing, g.CurrentCell.ColumnIndex, GridColumnIndex(If(_pendingFocusColumn, _visibleOrder.FirstOrDefault())))
                If colIdx < 0 Then colIdx = 0
                Try
                    g.CurrentCell = g.Rows(idx).Cells(colIdx)
                Catch ex As InvalidOperationException
                End Try
            End Set
        End Property

        Public Property FocusedColumn As GridColumn
            Get
                Dim g = Grid
                ' The focused column outlives the rows: with no current cell (no rows) it is the last one.
                If g?.CurrentCell IsNot Nothing Then _pendingFocusColumn = TryCast(g.CurrentCell.OwningColumn.Tag, GridColumn)
                Return _pendingFocusColumn
            End Get
            Set(value As GridColumn)
                Dim g = Grid
                If g Is Nothing Then Return
                If _inCellChange Then
                    If g.IsHandleCreated Then g.BeginInvoke(New Action(Sub() FocusedColumn = value))
                    Return
                End If
                CloseEditor()
                Dim colIdx = GridColumnIndex(value)
                If g.CurrentCell IsNot Nothing AndAlso colIdx >= 0 Then
                    Try
                        g.CurrentCell = g.Rows(g.CurrentCell.RowIndex).Cells(colIdx)
                    Catch ex As InvalidOperationException
                    End Try
                Else
                    _pendingFocusColumn = value
                    RaiseFocusChanges()
                End If
            End Set
        End Property

        ''' <summary>Whether cells can be edited.</summary>
        Public ReadOnly Property Editable As Boolean
            Get
                Return OptionsBehavior.Editable
            End Get
        End Property

        ''' <summary>Row handle of the first row shown at the top.</summary>
        Public Property TopRowIndex As Integer
            Get
                Dim g = Grid
                If g Is Nothing OrElse g.FirstDisplayedScrollingRowIndex < 0 Then Return 0
                Return IndexToRowHandle(g.FirstDisplayedScrollingRowIndex)
            End Get
            Set(value As Integer)
                Dim g = Grid
                Dim idx = RowHandleToIndex(value)
                If g Is Nothing OrElse idx < 0 Then Return
                Try
                    g.FirstDisplayedScrollingRowIndex = idx
                Catch ex As InvalidOperationException
                End Try
                GridControl.SyncScrollBars()
            End Set
        End Property

        ''' <summary>Horizontal scroll position in pixels.</summary>
        Public Property LeftCoord As Integer
            Get
                Return If(Grid Is Nothing, 0, Grid.HorizontalScrollingOffset)
            End Get
            Set(value As Integer)
                If GridControl Is Nothing Then Return
                Dim bar = GridControl.HBar
                bar.Value = Math.Max(bar.Minimum, Math.Min(value, bar.Maximum))
            End Set
        End Property

        Public Sub MoveFirst()
            If RowCount > 0 Then FocusedRowHandle = 0
        End Sub

        Private Sub GridCurrentCellChanged(sender As Object, e As EventArgs)
            If _rebuilding Then Return
            ' While the DataGridView rebinds its rows it briefly has no current cell.
            If Grid.CurrentCell Is Nothing AndAlso RowCount > 0 Then Return
            _inCellChange = True
            Try
                If _activeEditor IsNot Nothing AndAlso (FocusedRowHandle <> _editRow OrElse FocusedColumn IsNot _editColumn) Then CloseEditor()
                RaiseFocusChanges()
            Finally
                _inCellChange = False
            End Try
        End Sub

        Private Sub RaiseFocusChanges()
            Dim col = FocusedColumn
            Dim row = FocusedRowHandle
            If col IsNot _lastColumn Then
                _lastColumn = col
                RaiseEvent FocusedColumnChanged(Me, New FocusedColumnChangedEventArgs(col))
            End If
            If row <> _lastRow Then
                Dim prev = _lastRow
                _lastRow = row
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(prev, row))
            End If
            GridControl?.UpdateNavigator()
        End Sub

        Friend Sub OnNavigatorButton(button As NavigatorButton, buttons As NavigatorButtons)
            Dim count = RowCount
            Dim current = Math.Max(0, FocusedRowHandle)
            Dim page = Math.Max(1, Grid.DisplayedRowCount(False))
            If button Is buttons.First Then
                If count > 0 Then FocusedRowHandle = 0
            ElseIf button Is buttons.Last Then
                If count > 0 Then FocusedRowHandle = count - 1
            ElseIf button Is buttons.Prev Then
                If count > 0 Then FocusedRowHandle = Math.Max(0, current - 1)
            ElseIf button Is buttons.Next Then
                If count > 0 Then FocusedRowHandle = Math.Min(count - 1, current + 1)
            ElseIf button Is buttons.PrevPage Then
                If count > 0 Then FocusedRowHandle = Math.Max(0, current - page)
            ElseIf button Is buttons.NextPage Then
                If count > 0 Then FocusedRowHandle = Math.Min(count - 1, current + page)
            ElseIf button Is buttons.Append Then
                Dim list = TryCast(ResolveList(), IBindingList)
                If list IsNot Nothing AndAlso list.AllowNew Then
                    list.AddNew()
                    If TypeOf list Is BindingSource Then DirectCast(list, BindingSource).EndEdit()
                    FocusedRowHandle = RowCount - 1
                End If
            ElseIf button Is buttons.Remove Then
                Dim list = ResolveList()
                Dim idx = RowHandleToIndex(FocusedRowHandle)
                If list IsNot Nothing AndAlso idx >= 0 AndAlso idx < list.Count AndAlso Not list.IsReadOnly Then
                    CloseEditor()
                    list.RemoveAt(idx)
                End If
            ElseIf button Is buttons.Edit Then
                ShowEditor()
            ElseIf button Is buttons.EndEdit Then
                CloseEditor()
            ElseIf button Is buttons.CancelEdit Then
                HideEditor()
            End If
        End Sub
#End Region

#Region "Keyboard, mouse and painting"
        Private Sub GridKeyDown(sender As Object, e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
            If e.Handled Then Return
            If e.KeyCode = Keys.F2 AndAlso e.Modifiers = Keys.None Then
                ShowEditor()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Space AndAlso e.Modifiers = Keys.None AndAlso TypeOf FocusedColumn?.ColumnEdit Is RepositoryItemCheckEdit Then
                ShowEditor()
                ToggleActiveCheck()
                e.Handled = True
            End If
        End Sub

        ''' <summary>Enter on the grid: the view's KeyDown first, then move to the next column or edit.</summary>
        Friend Sub OnGridEnterKey(e As KeyEventArgs)
            If e.Handled Then Return
            If OptionsNavigation.EnterMoveNextColumn Then
                MoveToNextColumn()
            Else
                ShowEditor()
            End If
        End Sub

        Private Sub MoveToNextColumn()
            Dim col = FocusedColumn
            Dim i = If(col Is Nothing, -1, _visibleOrder.IndexOf(col))
            If i >= 0 AndAlso i < _visibleOrder.Count - 1 Then
                FocusedColumn = _visibleOrder(i + 1)
            ElseIf _visibleOrder.Count > 0 Then
                Dim row = FocusedRowHandle
                FocusedColumn = _visibleOrder(0)
                If row >= 0 AndAlso row < RowCount - 1 Then FocusedRowHandle = row + 1
            End If
        End Sub

        Private Sub GridKeyPress(sender As Object, e As KeyPressEventArgs)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            ShowEditor()
            Dim te = TryCast(_activeEditor, TextEdit)
            If te IsNot Nothing AndAlso Not te.ReadOnly Then
                te.Text = e.KeyChar.ToString()
                te.SelectionStart = te.Text.Length
                e.Handled = True
            End If
        End Sub

        Private Sub GridMouseUp(sender As Object, e As MouseEventArgs)
            RaiseEvent MouseUp(Me, e)
        End Sub

        Private Sub GridCellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If e.Y < BandTop(e.RowIndex) Then Return
            ShowEditorByMouse()
            If TypeOf _activeEditor Is CheckEdit Then ToggleActiveCheck()
        End Sub

        Private Sub ToggleActiveCheck()
            Dim ce = TryCast(_activeEditor, CheckEdit)
            If ce Is Nothing Then Return
            ce.Checked = Not ce.Checked
            CloseEditor()
        End Sub

        Private Sub GridScroll(sender As Object, e As ScrollEventArgs)
            CloseEditor()
            PositionAutoFilterBoxes()
            GridControl?.Footer.Invalidate()
            If e.ScrollOrientation = Windows.Forms.ScrollOrientation.HorizontalScroll Then
                RaiseEvent LeftCoordChanged(Me, EventArgs.Empty)
            Else
                RaiseEvent TopRowChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub GridCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim col = TryCast(Grid.Columns(e.ColumnIndex).Tag, GridColumn)
            Dim app As New AppearanceObject
            Dim args As New RowCellStyleEventArgs(IndexToRowHandle(e.RowIndex), col, app)
            Try
                RaiseEvent RowCellStyle(Me, args)
            Catch ex As Exception
                ' A failing handler leaves the cell with its normal style.
                Return
            End Try
            If app.Options.UseBackColor AndAlso Not app.BackColor.IsEmpty Then e.CellStyle.BackColor = app.BackColor
            If app.Options.UseForeColor AndAlso Not app.ForeColor.IsEmpty Then e.CellStyle.ForeColor = app.ForeColor
            If app.FontIsSet Then e.CellStyle.Font = app.Font
        End Sub

        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim hi As New GridHitInfo
            Dim g = Grid
            If g Is Nothing Then Return hi
            Dim ht = g.HitTest(pt.X - g.Left, pt.Y - g.Top)
            If ht.ColumnIndex >= 0 Then hi.Column = TryCast(g.Columns(ht.ColumnIndex).Tag, GridColumn)
            If ht.RowIndex >= 0 Then hi.RowHandle = IndexToRowHandle(ht.RowIndex)
            Return hi
        End Function
#End Region

#Region "In-place editing"
        ''' <summary>The editor open in the focused cell, or Nothing.</summary>
        Public ReadOnly Property ActiveEditor As BaseEdit
            Get
                If _activeEditor IsNot Nothing AndAlso DirectCast(_activeEditor, Control).IsDisposed Then _activeEditor = Nothing
                Return _activeEditor
            End Get
        End Property

        Public Sub ShowEditorByMouse()
            ShowEditor()
        End Sub

        ''' <summary>Opens the editor of the focused cell, if the view and the column allow editing.</summary>
        Friend Sub ShowEditor()
            If ActiveEditor IsNot Nothing Then Return
            Dim g = Grid
            Dim col = FocusedColumn
            If g?.CurrentCell Is Nothing OrElse col Is Nothing Then Return
            If Not OptionsBehavior.Editable OrElse col.ReadOnly Then Return
            Dim cancel As New CancelEventArgs
            RaiseEvent ShowingEditor(Me, cancel)
            If cancel.Cancel Then Return
            Dim item = col.ColumnEdit
            If item Is Nothing Then item = If(col.ColumnType Is GetType(Boolean), DirectCast(_defaultCheck, RepositoryItem), _defaultText)
            Dim editor = GetEditor(item)
            Dim ctl = DirectCast(editor, Control)
            Dim rect = g.GetCellDisplayRectangle(g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex, False)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            rect.Offset(g.Left, g.Top)
            ' Below a group band the cell starts lower.
            Dim band = BandTop(g.CurrentCell.RowIndex)
            rect = New Rectangle(rect.X, rect.Y + band, rect.Width, rect.Height - band)
            Dim value = GetRowCellValue(FocusedRowHandle, col)
            Dim te = TryCast(editor, TextEdit)
            If te IsNot Nothing Then
                te.BeginInplaceEdit(value)
            Else
                editor.EditValue = value
            End If
            _editOriginal = editor.EditValue
            _editRow = FocusedRowHandle
            _editColumn = col
            ctl.Font = g.DefaultCellStyle.Font
            ctl.Bounds = rect
            ' A single-line text box may keep its own height: centre it in the cell, and give the
            ' cell the editor's colour so that no selection colour shows around it.
            If ctl.Height < rect.Height Then ctl.Top = rect.Top + (rect.Height - ctl.Height) \ 2
            _editCell = g.CurrentCell
            _editCell.Style.SelectionBackColor = ctl.BackColor
            _editCell.Style.SelectionForeColor = ctl.BackColor
            ctl.Visible = True
            ctl.BringToFront()
            _activeEditor = editor
            ctl.Focus()
            te?.SelectAll()
        End Sub

        Private Function GetEditor(item As RepositoryItem) As BaseEdit
            Dim editor As BaseEdit = Nothing
            If _editors.TryGetValue(item, editor) AndAlso Not DirectCast(editor, Control).IsDisposed Then Return editor
            editor = item.CreateEditor()
            Dim ctl = DirectCast(editor, Control)
            ctl.Visible = False
            Dim te = TryCast(editor, TextEdit)
            If te IsNot Nothing Then
                te.Host = Me
                te.BorderStyle = Windows.Forms.BorderStyle.None
                te.AutoSize = False
            End If
            Dim ce = TryCast(editor, CheckEdit)
            If ce IsNot Nothing Then
                ce.Host = Me
                ce.CheckAlign = ContentAlignment.MiddleCenter
                ce.BackColor = SystemColors.Window
            End If
            AddHandler ctl.Disposed, Sub()
                                         If _activeEditor Is editor Then _activeEditor = Nothing
                                         _editors.Remove(item)
                                     End Sub
            _editors(item) = editor
            GridControl.Controls.Add(ctl)
            Return editor
        End Function

        ''' <summary>Stores the editor's value in the cell and closes the editor.</summary>
        Public Sub CloseEditor()
            CloseEditorCore(True)
        End Sub

        ''' <summary>Closes the editor without storing its value.</summary>
        Public Sub HideEditor()
            CloseEditorCore(False)
        End Sub

        Private Sub CloseEditorCore(post As Boolean)
            Dim editor = ActiveEditor
            If editor Is Nothing Then Return
            _activeEditor = Nothing
            Dim ctl = DirectCast(editor, Control)
            Try
                If post Then
                    Dim value = editor.EditValue
                    If Not Object.Equals(value, _editOriginal) Then SetRowCellValue(_editRow, _editColumn, value)
                End If
            Finally
                If _editCell IsNot Nothing AndAlso _editCell.DataGridView IsNot Nothing Then
                    _editCell.Style.SelectionBackColor = Color.Empty
                    _editCell.Style.SelectionForeColor = Color.Empty
                End If
                _editCell = Nothing
                If Not ctl.IsDisposed Then
                    If ctl.ContainsFocus AndAlso Grid IsNot Nothing AndAlso GridControl.ContainsFocus Then Grid.Focus()
                    ctl.Visible = False
                End If
                _editColumn = Nothing
            End Try
        End Sub

        Private Sub OnEditorKeyDown(editor As BaseEdit, e As KeyEventArgs) Implements IInplaceEditorHost.OnEditorKeyDown
            If editor IsNot _activeEditor Then Return
            RaiseEvent KeyDown(Me, e)
            If e.Handled Then Return
            Select Case e.KeyCode
                Case Keys.Escape
                    HideEditor()
                    e.Handled = True
                Case Keys.Enter
                    If TypeOf editor Is MemoEdit AndAlso Not e.Control Then Return
                    CloseEditor()
                    If OptionsNavigation.EnterMoveNextColumn Then MoveToNextColumn()
                    e.Handled = True
                Case Keys.Up, Keys.Down
                    If TypeOf editor Is MemoEdit OrElse TypeOf editor Is ComboBoxEdit OrElse e.Alt Then Return
                    Dim row = FocusedRowHandle
                    CloseEditor()
                    Dim target = If(e.KeyCode = Keys.Up, row - 1, row + 1)
                    If target >= 0 AndAlso target < RowCount Then FocusedRowHandle = target
                    e.Handled = True
            End Select
        End Sub

        Private Sub OnEditorLeave(editor As BaseEdit) Implements IInplaceEditorHost.OnEditorLeave
            If editor Is _activeEditor Then CloseEditor()
        End Sub
#End Region

#Region "Export"
        Public Function CreateExportLink(provider As DevExpress.XtraExport.IExportProvider) As DevExpress.XtraGrid.Export.GridViewExportLink
            Return New DevExpress.XtraGrid.Export.GridViewExportLink(Me, provider)
        End Function

        ''' <summary>Visible columns and the rows as shown (sorted and filtered), for exports and printing.</summary>
        Friend Function GetDisplayTable() As DevExpress.XtraGrid.Export.ExportTable
            Dim t As New DevExpress.XtraGrid.Export.ExportTable
            Dim g = Grid
            Dim cols = _visibleOrder.Where(Function(c) GridColumnIndex(c) >= 0).ToList()
            t.Headers = cols.Select(Function(c) c.ToString()).ToArray()
            t.Widths = cols.Select(Function(c) g.Columns(GridColumnIndex(c)).Width).ToArray()
            For Each r As DataGridViewRow In g.Rows
                If r.IsNewRow Then Continue For
                ' A check column gives whether the box is checked.
                Dim values = cols.Select(Function(c) If(TypeOf c.ColumnEdit Is RepositoryItemCheckEdit,
                                                        DirectCast(c.ColumnEdit, RepositoryItemCheckEdit).IsCheckedValue(GetRowCellValue(r.Index, c)),
                                                        GetRowCellValue(r.Index, c))).ToArray()
                t.Values.Add(values)
                t.Texts.Add(cols.Select(Function(c, i) If(TypeOf values(i) Is Boolean, values(i).ToString(), If(r.Cells(GridColumnIndex(c)).FormattedValue?.ToString(), ""))).ToArray())
            Next
            If OptionsView.ShowFooter AndAlso cols.Any(Function(c) c.SummaryItem.SummaryType <> SummaryItemType.None) Then
                t.FooterTexts = cols.Select(Function(c) If(c.SummaryItem.SummaryType = SummaryItemType.None, "", GetFooterText(c))).ToArray()
                t.FooterValues = cols.Select(Function(c) If(c.SummaryItem.SummaryType = SummaryItemType.None, Nothing, CObj(ComputeSummary(c).Sum))).ToArray()
            End If
            Return t
        End Function

        ''' <summary>Writes the rows as an Excel 97-2003 workbook (.xls).</summary>
        Public Sub ExportToXls(filePath As String, options As DevExpress.XtraPrinting.XlsExportOptionsEx)
            DevExpress.XtraGrid.Export.ExportWriters.WriteXls(GetDisplayTable(), filePath)
        End Sub

        ''' <summary>Writes the rows as a table in a Rich Text Format document.</summary>
        Public Sub ExportToRtf(filePath As String)
            DevExpress.XtraGrid.Export.ExportWriters.WriteRtf(GetDisplayTable(), filePath)
        End Sub

        ''' <summary>Writes the rows as a table in a PDF document.</summary>
        Public Sub ExportToPdf(filePath As String)
            DevExpress.XtraGrid.Export.ExportWriters.WritePdf(GetDisplayTable(), filePath, Grid.Font)
        End Sub
#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                For Each ed In _editors.Values.ToList()
                    ed.Dispose()
                Next
                _editors.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    ''' <summary>The table view of a grid: one row per record, one column per visible column.</summary>
    Public Class GridView
        Inherits Views.Base.ColumnView
    End Class

End Namespace
