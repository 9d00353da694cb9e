' Stand-in for DevExpress built on plain Windows Forms: what a grid view does with its rows on the
' DataGridView besides showing and editing them: sorting by a header click, the column filter
' popup (a checked list of the column's values), the auto-filter row, the filter panel, the footer
' with the column totals, grouping with its group panel and group bands, and the column header
' menu. Filters are DataView expressions applied through the data source.
Imports System.ComponentModel
Imports System.Globalization
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Localization
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid.Views.Base

    Partial Public Class ColumnView

        Friend Const ColumnDragFormat As String = "DevExpress.XtraGrid.Columns.GridColumn"

        ' Values left checked in each column's filter popup, and the text of each auto-filter box.
        Private ReadOnly _columnFilterValues As New Dictionary(Of GridColumn, List(Of Object))
        Private ReadOnly _autoFilterText As New Dictionary(Of GridColumn, String)
        Private ReadOnly _autoFilterBoxes As New Dictionary(Of GridColumn, TextBox)
        Private ReadOnly _filterButtons As New Dictionary(Of GridColumn, Rectangle)
        Private _settingColumnFilter As Boolean
        Private _autoFilterShown As Boolean
        Private _sortUpdate As Integer
        Private _dragColumn As GridColumn
        Private _dragStart As Point
        Private ReadOnly _grouped As New List(Of GridColumn)
        Private ReadOnly _collapsed As New HashSet(Of String)

        Private Sub AttachFeatures(g As DataGridView)
            AddHandler g.ColumnHeaderMouseClick, AddressOf GridColumnHeaderMouseClick
            AddHandler g.CellMouseDown, AddressOf GridCellMouseDown
            AddHandler g.MouseMove, AddressOf GridMouseMove
            AddHandler g.RowPostPaint, AddressOf GridRowPostPaint
            AddHandler g.ColumnWidthChanged, AddressOf GridColumnLayoutChanged
            AddHandler g.Resize, AddressOf GridColumnLayoutChanged
        End Sub

        Private Sub DetachFeatures(g As DataGridView)
            RemoveHandler g.ColumnHeaderMouseClick, AddressOf GridColumnHeaderMouseClick
            RemoveHandler g.CellMouseDown, AddressOf GridCellMouseDown
            RemoveHandler g.MouseMove, AddressOf GridMouseMove
            RemoveHandler g.RowPostPaint, AddressOf GridRowPostPaint
            RemoveHandler g.ColumnWidthChanged, AddressOf GridColumnLayoutChanged
            RemoveHandler g.Resize, AddressOf GridColumnLayoutChanged
            For Each box In _autoFilterBoxes.Values
                box.Dispose()
            Next
            _autoFilterBoxes.Clear()
        End Sub

        Private Sub GridColumnLayoutChanged(sender As Object, e As EventArgs)
            PositionAutoFilterBoxes()
            GridControl?.Footer.Invalidate()
        End Sub

        ''' <summary>Repaints the footer and the group panel and brings the filter panel up to date.</summary>
        Friend Sub InvalidateParts()
            Dim gc = GridControl
            If gc Is Nothing Then Return
            gc.Footer.Invalidate()
            gc.GroupPanel.Invalidate()
            gc.FilterPanel.UpdateState()
        End Sub

        Friend ReadOnly Property IsFilterPanelShown As Boolean
            Get
                Return OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.ShowAlways OrElse
                       (OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Default AndAlso _filter <> "")
            End Get
        End Property

        Private Function CanSort(col As GridColumn) As Boolean
            Return col.OptionsColumn.AllowSort <> DefaultBoolean.False AndAlso col.FieldName <> ""
        End Function

        Private Function CanFilter(col As GridColumn) As Boolean
            Return col.OptionsFilter.AllowFilter AndAlso OptionsCustomization.AllowFilter AndAlso col.FieldName <> ""
        End Function

        ''' <summary>The text a value shows in the column (its display format applied).</summary>
        Private Shared Function ValueText(col As GridColumn, v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return GridLocalizer.Active.GetLocalizedString(GridStringId.PopupFilterBlanks)
            Dim fmt = col.DisplayFormat.FormatString
            If fmt = "" AndAlso col.ColumnEdit IsNot Nothing Then fmt = col.ColumnEdit.DisplayFormat.FormatString
            If fmt <> "" AndAlso TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(fmt, CultureInfo.CurrentCulture)
            Return v.ToString()
        End Function

#Region "Header painting and clicks"
        ' Paints a header with its inner elements (filter button, sort glyph); CustomDrawColumnHeader
        ' may paint it instead and move the elements.
        Private Sub GridCellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs)
            If e.ColumnIndex < 0 OrElse e.RowIndex < -1 Then Return
            Dim col = TryCast(Grid.Columns(e.ColumnIndex).Tag, GridColumn)
            If col Is Nothing Then Return
            If e.RowIndex >= 0 Then
                PaintCheckCell(col, e)
                If Not e.Handled AndAlso BandTop(e.RowIndex) > 0 Then PaintBandCell(e)
                Return
            End If
            Dim b = e.CellBounds
            Dim top = b.Top + (b.Height - If(_autoFilterShown, AutoFilterHeight, 0) - 16) \ 2
            Dim filterEl As New DrawElementInfo With {.ElementInfo = New GridFilterButtonInfoArgs With {.Bounds = New Rectangle(b.Right - 18, top, 16, 16)},
                                                      .ElementPainter = New FilterButtonPainter, .Visible = CanFilter(col)}
            Dim sortEl As New DrawElementInfo With {.ElementInfo = New SortedShapeInfoArgs With {.Ascending = col.SortOrder = ColumnSortOrder.Ascending, .Bounds = New Rectangle(b.Right - If(filterEl.Visible, 34, 18), top, 16, 16)},
                                                    .ElementPainter = New SortedShapeObjectPainter, .Visible = col.SortOrder <> ColumnSortOrder.None}
            Dim info As New HeaderObjectInfoArgs With {.Cell = e, .Bounds = b, .Graphics = e.Graphics}
            If _autoFilterShown Then info.TextBounds = New Rectangle(b.X + 3, b.Y, b.Width - 6, b.Height - AutoFilterHeight)
            info.InnerElements.Add(filterEl)
            info.InnerElements.Add(sortEl)
            Dim args As New ColumnHeaderCustomDrawEventArgs(col, e.Graphics, b, New HeaderPainter, info)
            Try
                RaiseEvent CustomDrawColumnHeader(Me, args)
            Catch ex As Exception
                ' A failing handler leaves the header to the standard painting.
                args.Handled = False
            End Try
            If Not args.Handled Then
                args.Painter.DrawObject(info)
                For Each el In info.InnerElements
                    If Not el.Visible Then Continue For
                    el.ElementInfo.Graphics = e.Graphics
                    el.ElementPainter.DrawObject(el.ElementInfo)
                Next
            End If
            e.Handled = True
            _filterButtons(col) = If(filterEl.Visible, filterEl.ElementInfo.Bounds, Rectangle.Empty)
        End Sub

        ' A check cell shows the check editor's pictures (when it has them) or a check box, checked
        ' when the value is the editor's ValueChecked.
        Private Sub PaintCheckCell(col As GridColumn, e As DataGridViewCellPaintingEventArgs)
            Dim check = TryCast(col.ColumnEdit, RepositoryItemCheckEdit)
            If check Is Nothing OrElse e.RowIndex = Grid.NewRowIndex Then Return
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
            Dim top = BandTop(e.RowIndex)
            Dim area As New Rectangle(e.CellBounds.X, e.CellBounds.Y + top, e.CellBounds.Width, e.CellBounds.Height - top)
            Dim isChecked = check.IsCheckedValue(e.Value)
            If check.PictureChecked IsNot Nothing AndAlso check.PictureUnchecked IsNot Nothing AndAlso check.CheckStyle <> CheckStyles.Standard Then
                Dim img = If(isChecked, check.PictureChecked, check.PictureUnchecked)
                Dim side = Math.Max(1, Math.Min(Math.Min(img.Width, img.Height), area.Height - 2))
                e.Graphics.DrawImage(img, area.X + (area.Width - side) \ 2, area.Y + (area.Height - side) \ 2, side, side)
            ElseIf area.Height > 4 Then
                ControlPaint.DrawCheckBox(e.Graphics, area.X + (area.Width - 13) \ 2, area.Y + (area.Height - 13) \ 2, 13, 13,
                                          If(isChecked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
            End If
            e.Handled = True
        End Sub

        ' A cell under group bands: its text goes in the part of the row below the bands.
        Private Sub PaintBandCell(e As DataGridViewCellPaintingEventArgs)
            e.Paint(e.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
            Dim top = BandTop(e.RowIndex)
            Dim area As New Rectangle(e.CellBounds.X + 2, e.CellBounds.Y + top, e.CellBounds.Width - 4, e.CellBounds.Height - top)
            Dim flags = TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
            Select Case e.CellStyle.Alignment
                Case DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.BottomCenter : flags = flags Or TextFormatFlags.HorizontalCenter
                Case DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.BottomRight : flags = flags Or TextFormatFlags.Right
            End Select
            Dim selected = (e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected
            TextRenderer.DrawText(e.Graphics, Convert.ToString(e.FormattedValue), e.CellStyle.Font, area, If(selected, e.CellStyle.SelectionForeColor, e.CellStyle.ForeColor), flags)
            e.Handled = True
        End Sub

        Private Sub GridCellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs)
            _dragColumn = Nothing
            If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 AndAlso e.Button = MouseButtons.Left Then
                _dragColumn = TryCast(Grid.Columns(e.ColumnIndex).Tag, GridColumn)
                _dragStart = Control.MousePosition
            ElseIf e.RowIndex >= 0 AndAlso e.Button = MouseButtons.Left Then
                Dim band = GetGroupBand(e.RowIndex)
                If band IsNot Nothing AndAlso e.Y < band.Count * GroupBandHeight Then ToggleGroup(e.RowIndex, band, band.First + e.Y \ GroupBandHeight)
            End If
        End Sub

        ' Dragging a header onto the group panel groups by its column.
        Private Sub GridMouseMove(sender As Object, e As MouseEventArgs)
            If _dragColumn Is Nothing Then Return
            If e.Button <> MouseButtons.Left Then
                _dragColumn = Nothing
                Return
            End If
            Dim p = Control.MousePosition
            If Math.Abs(p.X - _dragStart.X) < SystemInformation.DragSize.Width AndAlso Math.Abs(p.Y - _dragStart.Y) < SystemInformation.DragSize.Height Then Return
            Dim col = _dragColumn
            _dragColumn = Nothing
            If OptionsView.ShowGroupPanel AndAlso OptionsCustomization.AllowGroup Then Grid.DoDragDrop(New DataObject(ColumnDragFormat, col), DragDropEffects.Move)
        End Sub

        Private Sub GridColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs)
            If e.ColumnIndex < 0 Then Return
            Dim col = TryCast(Grid.Columns(e.ColumnIndex).Tag, GridColumn)
            If col Is Nothing Then Return
            Dim cell = Grid.GetCellDisplayRectangle(e.ColumnIndex, -1, False)
            Dim pt As New Point(cell.X + e.X, cell.Y + e.Y)
            If e.Button = MouseButtons.Right Then
                ShowColumnMenu(col, pt)
                Return
            End If
            If e.Button <> MouseButtons.Left Then Return
            Dim fb As Rectangle
            If _filterButtons.TryGetValue(col, fb) AndAlso fb.Contains(pt) Then
                ShowFilterPopup(col)
                Return
            End If
            If Not CanSort(col) Then Return
            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                SortBy(col, ColumnSortOrder.None, True)
            Else
                SortBy(col, If(col.SortOrder = ColumnSortOrder.Ascending, ColumnSortOrder.Descending, ColumnSortOrder.Ascending),
                       (Control.ModifierKeys And Keys.Shift) = Keys.Shift)
            End If
        End Sub

        ''' <summary>Sorts by the column (alone, or added to the other sort columns), then re-sorts once.</summary>
        Private Sub SortBy(col As GridColumn, order As ColumnSortOrder, keepOthers As Boolean)
            CloseEditor()
            _sortUpdate += 1
            Try
                If Not keepOthers Then
                    For Each s In SortInfo.ToList()
                        If s.Column IsNot col AndAlso Not _grouped.Contains(s.Column) Then s.Column.SortOrder = ColumnSortOrder.None
                    Next
                End If
                col.SortOrder = order
            Finally
                _sortUpdate -= 1
            End Try
            ApplySort()
        End Sub

        Private Sub ShowColumnMenu(col As GridColumn, pt As Point)
            CloseEditor()
            Dim menu As New DXPopupMenu
            If CanSort(col) Then
                AddMenuItem(menu, GridStringId.MenuColumnSortAscending, Sub() SortBy(col, ColumnSortOrder.Ascending, False))
                AddMenuItem(menu, GridStringId.MenuColumnSortDescending, Sub() SortBy(col, ColumnSortOrder.Descending, False))
                If col.SortOrder <> ColumnSortOrder.None Then AddMenuItem(menu, GridStringId.MenuColumnClearSorting, Sub() SortBy(col, ColumnSortOrder.None, True))
            End If
            If OptionsCustomization.AllowGroup Then
                If _grouped.Contains(col) Then
                    AddMenuItem(menu, GridStringId.MenuColumnUnGroup, Sub() GroupColumn(col, False))
                Else
                    AddMenuItem(menu, GridStringId.MenuColumnGroup, Sub() GroupColumn(col, True))
                End If
                AddMenuItem(menu, If(OptionsView.ShowGroupPanel, GridStringId.MenuColumnHideGroupPanel, GridStringId.MenuColumnShowGroupPanel),
                            Sub() OptionsView.ShowGroupPanel = Not OptionsView.ShowGroupPanel)
            End If
            AddMenuItem(menu, GridStringId.MenuColumnBestFit, Sub() col.BestFit())
            AddMenuItem(menu, GridStringId.MenuColumnBestFitAllColumns, Sub() BestFitColumns())
            Dim showing As New PopupMenuShowingEventArgs(GridMenuType.Column, menu)
            RaiseEvent PopupMenuShowing(Me, showing)
            Dim gridMenu As New GridMenuEventArgs(showing.Menu)
            RaiseEvent ShowGridMenu(Me, gridMenu)
            gridMenu.Menu?.ShowAt(Grid, pt)
        End Sub

        Friend Shared Sub AddMenuItem(menu As DXPopupMenu, id As GridStringId, action As Action)
            Dim item As New DXMenuItem(GridLocalizer.Active.GetLocalizedString(id)) With {.Tag = id}
            AddHandler item.Click, Sub() action()
            menu.Items.Add(item)
        End Sub
#End Region

#Region "Column filters"
        ''' <summary>The column's distinct values in the whole data source, sorted, blanks first.</summary>
        Private Function GetFilterValues(col As GridColumn) As List(Of Object)
            Dim values As New List(Of Object)
            Dim list = ResolveList()
            If TypeOf list Is BindingSource Then list = DirectCast(list, BindingSource).List
            Dim dv = TryCast(list, DataView)
            If dv IsNot Nothing Then
                If dv.Table.Columns.Contains(col.FieldName) Then
                    For Each row As DataRow In dv.Table.Rows
                        If row.RowState <> DataRowState.Deleted AndAlso row.RowState <> DataRowState.Detached Then values.Add(row(col.FieldName))
                    Next
                End If
            ElseIf list IsNot Nothing Then
                For Each item In list
                    values.Add(TypeDescriptor.GetProperties(item).Find(col.FieldName, True)?.GetValue(item))
                Next
            End If
            Return values.Select(Function(v) If(v Is Nothing, DBNull.Value, v)).Distinct().
                          OrderBy(Function(v) If(IsDBNull(v), 0, 1)).ThenBy(Function(v) If(IsDBNull(v), Nothing, v), Comparer(Of Object).Default).ToList()
        End Function

        ''' <summary>Opens the list of the column's values; OK filters the rows to the checked ones.</summary>
        Private Sub ShowFilterPopup(col As GridColumn)
            CloseEditor()
            Dim values As List(Of Object)
            Try
                values = GetFilterValues(col)
            Catch ex As ArgumentException
                ' Values of mixed types cannot be ordered: keep the data source order.
                values = Nothing
            End Try
            If values Is Nothing Then Return
            Dim kept As List(Of Object) = Nothing
            _columnFilterValues.TryGetValue(col, kept)
            Dim popup As New FilterPopupForm
            popup.AllBox.Text = GridLocalizer.Active.GetLocalizedString(GridStringId.PopupFilterAll)
            popup.List.Font = Grid.Font
            For Each v In values
                popup.List.Items.Add(ValueText(col, v), kept Is Nothing OrElse kept.Contains(v))
            Next
            popup.UpdateAllBox()
            Dim item As New RepositoryItemCheckedComboBoxEdit
            If col.OptionsFilter.FilterPopupMode = FilterPopupMode.CheckedList Then
                RaiseEvent ShowFilterPopupCheckedListBox(Me, New FilterPopupCheckedListBoxEventArgs(item))
            End If
            AddHandler popup.OkButton.Click, Sub()
                                                 Dim chosen = Enumerable.Range(0, values.Count).Where(Function(i) popup.List.GetItemChecked(i)).Select(Function(i) values(i)).ToList()
                                                 popup.Close()
                                                 If chosen.Count = values.Count Then _columnFilterValues.Remove(col) Else _columnFilterValues(col) = chosen
                                                 ApplyColumnFilters()
                                             End Sub
            AddHandler popup.FormClosed, Sub() item.RaiseClosed(popup, New ClosedEventArgs)
            Dim cell = Grid.GetCellDisplayRectangle(GridColumnIndex(col), -1, False)
            popup.Bounds = New Rectangle(Grid.PointToScreen(New Point(cell.Left, cell.Bottom)),
                                         New Size(Math.Max(200, cell.Width), Math.Min(400, 90 + Math.Max(values.Count, 3) * (Grid.Font.Height + 4))))
            popup.Show(Grid.FindForm())
            item.RaisePopup(popup, EventArgs.Empty)
        End Sub

        Private Shared Function FieldRef(col As GridColumn) As String
            Return "[" & col.FieldName.Replace("\", "\\").Replace("]", "\]") & "]"
        End Function

        Private Shared Function FilterLiteral(v As Object) As String
            If TypeOf v Is Date Then Return "#" & DirectCast(v, Date).ToString("MM/dd/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "#"
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "TRUE", "FALSE")
            If TypeOf v Is String OrElse Not TypeOf v Is IFormattable Then Return "'" & v.ToString().Replace("'", "''") & "'"
            Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The row filter: every column filter and every auto-filter text, all to be met.</summary>
        Private Sub ApplyColumnFilters()
            Dim parts As New List(Of String)
            For Each kv In _columnFilterValues
                Dim lits = kv.Value.Where(Function(v) Not IsDBNull(v)).Select(AddressOf FilterLiteral).ToList()
                Dim cond = If(lits.Count > 0, FieldRef(kv.Key) & " IN (" & String.Join(", ", lits) & ")", "")
                If kv.Value.Any(Function(v) IsDBNull(v)) Then cond = If(cond = "", "", cond & " OR ") & FieldRef(kv.Key) & " IS NULL"
                parts.Add(If(cond = "", "1 = 0", cond))
            Next
            For Each kv In _autoFilterText
                If kv.Value = "" Then Continue For
                Dim text = "Convert(" & FieldRef(kv.Key) & ", 'System.String')"
                Dim pattern = String.Concat(kv.Value.Select(Function(c) If("[]*%".Contains(c), "[" & c & "]", If(c = "'"c, "''", CStr(c)))))
                Select Case kv.Key.OptionsFilter.AutoFilterCondition
                    Case AutoFilterCondition.Equals : parts.Add(text & " = '" & kv.Value.Replace("'", "''") & "'")
                    Case AutoFilterCondition.Contains : parts.Add(text & " LIKE '%" & pattern & "%'")
                    Case Else : parts.Add(text & " LIKE '" & pattern & "%'")
                End Select
            Next
            Dim filter = String.Join(" AND ", parts.Select(Function(p) If(parts.Count > 1, "(" & p & ")", p)))
            _settingColumnFilter = True
            Try
                ' A filter chosen in the grid is in force at once.
                Dim wasEnabled = _filterEnabled
                _filterEnabled = True
                If filter = _filter Then
                    If Not wasEnabled Then ApplyFilter(True)
                Else
                    ActiveFilterString = filter
                End If
            Finally
                _settingColumnFilter = False
            End Try
        End Sub

        Private Sub ClearColumnFilterState()
            _columnFilterValues.Clear()
            _autoFilterText.Clear()
            _settingColumnFilter = True
            Try
                For Each box In _autoFilterBoxes.Values
                    box.Text = ""
                Next
            Finally
                _settingColumnFilter = False
            End Try
        End Sub
#End Region

#Region "Auto-filter row"
        Friend ReadOnly Property AutoFilterHeight As Integer
            Get
                Return If(Grid Is Nothing, 20, Grid.Font.Height + 8)
            End Get
        End Property

        ''' <summary>Shows a text box under each header (the header grows to hold it), or removes them.</summary>
        Friend Sub UpdateAutoFilterRow()
            Dim g = Grid
            If g Is Nothing Then Return
            Dim show = OptionsView.ShowAutoFilterRow
            For Each col In _autoFilterBoxes.Keys.ToList()
                If show AndAlso _visibleOrder.Contains(col) Then Continue For
                _autoFilterBoxes(col).Dispose()
                _autoFilterBoxes.Remove(col)
            Next
            If show Then
                For Each col In _visibleOrder
                    If _autoFilterBoxes.ContainsKey(col) Then Continue For
                    Dim box As New TextBox With {.BorderStyle = Windows.Forms.BorderStyle.FixedSingle, .AutoSize = False, .Visible = False}
                    Dim text As String = Nothing
                    If _autoFilterText.TryGetValue(col, text) Then box.Text = text
                    Dim c = col
                    AddHandler box.TextChanged, Sub()
                                                    If _settingColumnFilter Then Return
                                                    _autoFilterText(c) = box.Text
                                                    ApplyColumnFilters()
                                                End Sub
                    _autoFilterBoxes(col) = box
                    g.Controls.Add(box)
                Next
            End If
            If show OrElse _autoFilterShown Then
                Dim baseHeight = If(_columnPanelRowHeight >= 4, _columnPanelRowHeight, g.Font.Height + 10)
                g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                g.ColumnHeadersHeight = baseHeight + If(show, AutoFilterHeight, 0)
                g.ColumnHeadersDefaultCellStyle.Padding = If(show, New Padding(0, 0, 0, AutoFilterHeight), Padding.Empty)
            End If
            _autoFilterShown = show
            PositionAutoFilterBoxes()
        End Sub

        Private Sub PositionAutoFilterBoxes()
            Dim g = Grid
            If g Is Nothing Then Return
            For Each kv In _autoFilterBoxes
                Dim idx = GridColumnIndex(kv.Key)
                Dim r = If(idx >= 0, g.GetCellDisplayRectangle(idx, -1, True), Rectangle.Empty)
                kv.Value.Visible = r.Width > 4
                If kv.Value.Visible Then kv.Value.SetBounds(r.X + 1, r.Bottom - AutoFilterHeight + 1, r.Width - 2, AutoFilterHeight - 3)
            Next
        End Sub
#End Region

#Region "Footer"
        ''' <summary>Sum and count of the column's values in the rows shown.</summary>
        Friend Function ComputeSummary(col As GridColumn) As (Sum As Decimal, Count As Integer)
            Dim sum As Decimal = 0
            Dim count = 0
            Dim g = Grid
            If g IsNot Nothing Then
                For Each r As DataGridViewRow In g.Rows
                    If r.IsNewRow Then Continue For
                    Dim v = GetRowCellValue(r.Index, col)
                    If v Is Nothing OrElse IsDBNull(v) Then Continue For
                    count += 1
                    Try
                        sum += Convert.ToDecimal(v, CultureInfo.CurrentCulture)
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                    End Try
                Next
            End If
            Return (sum, count)
        End Function

        ''' <summary>The footer cell of a column: its total, formatted, as CustomDrawFooterCell leaves it.</summary>
        Private Function GetFooterInfo(col As GridColumn, gr As Graphics, bounds As Rectangle) As FooterCellInfoArgs
            Dim total = ComputeSummary(col).Sum
            Dim info As New FooterCellInfoArgs With {.Value = total, .Graphics = gr, .Bounds = bounds}
            Dim fmt = col.SummaryItem.DisplayFormat
            Try
                info.DisplayText = If(fmt = "", total.ToString(CultureInfo.CurrentCulture), String.Format(CultureInfo.CurrentCulture, fmt, total))
            Catch ex As FormatException
                info.DisplayText = total.ToString(CultureInfo.CurrentCulture)
            End Try
            Try
                RaiseEvent CustomDrawFooterCell(Me, New FooterCellCustomDrawEventArgs(col, info))
            Catch ex As Exception
                ' A failing handler leaves the standard text.
            End Try
            Return info
        End Function

        Friend Function GetFooterText(col As GridColumn) As String
            Return GetFooterInfo(col, Nothing, Rectangle.Empty).DisplayText
        End Function

        Friend Sub PaintFooter(gr As Graphics, size As Size)
            gr.Clear(SystemColors.Control)
            gr.DrawLine(SystemPens.ControlDark, 0, 0, size.Width, 0)
            Dim g = Grid
            If g Is Nothing Then Return
            For Each dc As DataGridViewColumn In g.Columns
                Dim col = TryCast(dc.Tag, GridColumn)
                If col Is Nothing OrElse col.SummaryItem.SummaryType = SummaryItemType.None Then Continue For
                Dim r = g.GetColumnDisplayRectangle(dc.Index, False)
                If r.Width <= 2 Then Continue For
                Dim cell As New Rectangle(r.X + 1, 2, r.Width - 2, size.Height - 4)
                Dim info = GetFooterInfo(col, gr, cell)
                ControlPaint.DrawBorder3D(gr, cell, Border3DStyle.SunkenOuter)
                TextRenderer.DrawText(gr, info.DisplayText, g.Font, Rectangle.Inflate(cell, -3, 0), SystemColors.ControlText,
                                      TextFormatFlags.Right Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            Next
        End Sub
#End Region

#Region "Grouping"
        Public ReadOnly Property GroupCount As Integer
            Get
                Return _grouped.Count
            End Get
        End Property

        Public ReadOnly Property GroupedColumns As System.Collections.ObjectModel.ReadOnlyCollection(Of GridColumn)
            Get
                Return _grouped.AsReadOnly()
            End Get
        End Property

        ''' <summary>Groups the rows by the column (after the columns already grouped), or ungroups it.</summary>
        Friend Sub GroupColumn(col As GridColumn, group As Boolean)
            If group Then
                If _grouped.Contains(col) OrElse col.View IsNot Me Then Return
                _grouped.Add(col)
            ElseIf Not _grouped.Remove(col) Then
                Return
            End If
            GroupingChanged()
        End Sub

        Public Sub ClearGrouping()
            If _grouped.Count = 0 Then Return
            _grouped.Clear()
            GroupingChanged()
        End Sub

        Private Sub GroupingChanged()
            CloseEditor()
            _collapsed.Clear()
            ApplySort(False)
            UpdateGroupRows()
            GridControl?.PerformLayout()
            RaiseEvent EndGrouping(Me, EventArgs.Empty)
        End Sub

        Public Sub ExpandAllGroups()
            If _collapsed.Count = 0 Then Return
            _collapsed.Clear()
            UpdateGroupRows()
        End Sub

        Friend ReadOnly Property GroupBandHeight As Integer
            Get
                Return If(Grid Is Nothing, 20, Grid.Font.Height + 8)
            End Get
        End Property

        ''' <summary>The group bands painted above a row that starts one or more groups.</summary>
        Private Class GroupBand
            Friend First As Integer
            Friend Count As Integer
            Friend Keys As String()
        End Class

        Private Function GetGroupBand(rowIndex As Integer) As GroupBand
            If _grouped.Count = 0 OrElse rowIndex < 0 OrElse rowIndex >= Grid.Rows.Count Then Return Nothing
            Return TryCast(Grid.Rows(rowIndex).Tag, GroupBand)
        End Function

        ''' <summary>Height of the group bands above the row's cells (0 for most rows).</summary>
        Friend Function BandTop(rowIndex As Integer) As Integer
            Dim band = GetGroupBand(rowIndex)
            Return If(band Is Nothing, 0, band.Count * GroupBandHeight)
        End Function

        Private Shared Function GroupKey(keys As String(), level As Integer) As String
            Return String.Join(ChrW(1), keys.Take(level + 1))
        End Function

        ''' <summary>
        ''' Gives each row that starts a group (at one level or more) room for the group bands above
        ''' its cells (the bands and the cells are painted here), and hides the rows of collapsed
        ''' groups (their first row shows the bands only).
        ''' </summary>
        Friend Sub UpdateGroupRows()
            Dim g = Grid
            If g Is Nothing Then Return
            Dim baseHeight = If(_rowHeight > 0, _rowHeight, g.DefaultCellStyle.Font.Height + 7)
            Dim bandHeight = GroupBandHeight
            Dim prev As String() = Nothing
            For Each r As DataGridViewRow In g.Rows
                If r.IsNewRow Then Continue For
                Dim band As GroupBand = Nothing
                Dim hidden = False
                Dim height = baseHeight
                If _grouped.Count > 0 Then
                    Dim keys = _grouped.Select(Function(c) ValueText(c, GetRowCellValue(r.Index, c))).ToArray()
                    Dim first = 0
                    If prev IsNot Nothing Then
                        first = keys.Length
                        For i = 0 To keys.Length - 1
                            If keys(i) <> prev(i) Then first = i : Exit For
                        Next
                    End If
                    prev = keys
                    For level = 0 To first - 1
                        If _collapsed.Contains(GroupKey(keys, level)) Then hidden = True
                    Next
                    If first < keys.Length Then
                        band = New GroupBand With {.First = first, .Count = keys.Length - first, .Keys = keys}
                        height += band.Count * bandHeight
                        For level = first To keys.Length - 1
                            If _collapsed.Contains(GroupKey(keys, level)) Then
                                band.Count = level - first + 1
                                height = band.Count * bandHeight
                                Exit For
                            End If
                        Next
                    End If
                End If
                r.Tag = band
                If r.Height <> height Then r.Height = height
                Try
                    If r.Visible = hidden Then r.Visible = Not hidden
                Catch ex As InvalidOperationException
                    ' The current row stays visible.
                End Try
            Next
            g.Invalidate()
        End Sub

        Private Sub ToggleGroup(rowIndex As Integer, band As GroupBand, level As Integer)
            Dim key = GroupKey(band.Keys, level)
            If Not _collapsed.Remove(key) Then
                Dim args As New RowAllowEventArgs(-1 - rowIndex, True)
                RaiseEvent GroupRowCollapsing(Me, args)
                If Not args.Allow Then Return
                _collapsed.Add(key)
                Try
                    If Grid.CurrentCell IsNot Nothing AndAlso Grid.CurrentCell.RowIndex <> rowIndex Then Grid.CurrentCell = Grid.Rows(rowIndex).Cells(Grid.CurrentCell.ColumnIndex)
                Catch ex As InvalidOperationException
                End Try
            End If
            UpdateGroupRows()
        End Sub

        Private Sub GridRowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs)
            Dim band = GetGroupBand(e.RowIndex)
            If band Is Nothing Then Return
            Dim g = Grid
            Dim bandHeight = GroupBandHeight
            Dim x0 = If(g.RowHeadersVisible, g.RowHeadersWidth, 0)
            For i = 0 To band.Count - 1
                Dim level = band.First + i
                Dim rect As New Rectangle(x0, e.RowBounds.Top + i * bandHeight, g.ClientSize.Width - x0, bandHeight)
                e.Graphics.FillRectangle(SystemBrushes.Control, rect)
                e.Graphics.DrawLine(SystemPens.ControlDark, rect.Left, rect.Bottom - 1, rect.Right, rect.Bottom - 1)
                Dim glyph = If(_collapsed.Contains(GroupKey(band.Keys, level)), "+ ", "- ")
                TextRenderer.DrawText(e.Graphics, glyph & _grouped(level).ToString() & ": " & band.Keys(level), g.Font,
                                      New Rectangle(rect.X + 4 + level * 16, rect.Y, Math.Max(0, rect.Width - 4 - level * 16), rect.Height), SystemColors.ControlText,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            Next
        End Sub
#End Region

    End Class

    ''' <summary>Paints a header's filter button: the skin's SmartFilterButton image, or a small arrow.</summary>
    Friend Class FilterButtonPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(info As GraphicsInfoArgs)
            Dim img = DevExpress.Skins.GridSkins.GetSkin(Nothing).Item(DevExpress.Skins.GridSkins.SkinSmartFilterButton).Image
            If img.DrawTo(info.Graphics, info.Bounds) Then Return
            Dim r = info.Bounds
            ControlPaint.DrawBorder(info.Graphics, r, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            Dim cx = r.X + r.Width \ 2, cy = r.Y + r.Height \ 2
            info.Graphics.FillPolygon(SystemBrushes.ControlText, {New Point(cx - 3, cy - 1), New Point(cx + 4, cy - 1), New Point(cx, cy + 3)})
        End Sub
    End Class

    ''' <summary>
    ''' The filter popup of a column: "(Select All)", the checked list of values, OK and Cancel. The
    ''' checked list is Controls(3).Controls(0).
    ''' </summary>
    Friend Class FilterPopupForm
        Inherits Form
        Implements DevExpress.Utils.Win.IPopupControl

        Friend ReadOnly OkButton As New Button With {.Text = "OK"}
        Friend ReadOnly CancelBtn As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Friend ReadOnly AllBox As New CheckBox With {.ThreeState = False}
        Friend ReadOnly List As New CheckedListBoxControl With {.CheckOnClick = True, .IntegralHeight = False, .BorderStyle = Windows.Forms.BorderStyle.None, .Dock = DockStyle.Fill}
        Private ReadOnly _listHost As New Panel With {.BorderStyle = Windows.Forms.BorderStyle.FixedSingle}
        Private _updating As Boolean

        Public Sub New()
            FormBorderStyle = FormBorderStyle.FixedSingle
            ControlBox = False
            Text = ""
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            KeyPreview = True
            Controls.Add(OkButton)
            Controls.Add(CancelBtn)
            Controls.Add(AllBox)
            _listHost.Controls.Add(List)
            Controls.Add(_listHost)
            AcceptButton = OkButton
            CancelButton = CancelBtn
            AddHandler CancelBtn.Click, Sub() Close()
            AddHandler AllBox.CheckedChanged, Sub()
                                                  If _updating Then Return
                                                  _updating = True
                                                  For i = 0 To List.Items.Count - 1
                                                      List.SetItemChecked(i, AllBox.Checked)
                                                  Next
                                                  _updating = False
                                              End Sub
            AddHandler List.ItemCheck, Sub() If IsHandleCreated Then BeginInvoke(New Action(AddressOf UpdateAllBox))
        End Sub

        Friend Sub UpdateAllBox()
            If _updating OrElse IsDisposed Then Return
            _updating = True
            AllBox.Checked = List.CheckedItems.Count = List.Items.Count
            _updating = False
        End Sub

        Public ReadOnly Property PopupWindow As Form Implements DevExpress.Utils.Win.IPopupControl.PopupWindow
            Get
                Return Me
            End Get
        End Property

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _listHost Is Nothing Then Return
            Dim w = ClientSize.Width, h = ClientSize.Height
            Dim bh = Font.Height + 10
            AllBox.SetBounds(6, 4, w - 12, Font.Height + 6)
            _listHost.SetBounds(4, AllBox.Bottom + 2, w - 8, Math.Max(10, h - AllBox.Bottom - bh - 10))
            CancelBtn.SetBounds(w - 4 - 72, h - bh - 4, 72, bh)
            OkButton.SetBounds(CancelBtn.Left - 4 - 72, h - bh - 4, 72, bh)
        End Sub

        ' Like a drop-down, the popup closes when it loses focus.
        Protected Overrides Sub OnDeactivate(e As EventArgs)
            MyBase.OnDeactivate(e)
            If Not IsDisposed Then BeginInvoke(New Action(Sub() If Not IsDisposed AndAlso Not ContainsFocus Then Close()))
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid

    ''' <summary>The panel above the headers: the grouped columns, or a hint to drag a header there.</summary>
    Friend Class GroupPanelControl
        Inherits Control

        Private ReadOnly _grid As GridControl

        Friend Sub New(grid As GridControl)
            _grid = grid
            DoubleBuffered = True
            AllowDrop = True
            Visible = False
            BackColor = SystemColors.ControlDark
        End Sub

        Private ReadOnly Property ChipHeight As Integer
            Get
                Return Font.Height + 6
            End Get
        End Property

        ''' <summary>Each grouped column sits a half chip lower than the one before.</summary>
        Friend ReadOnly Property PreferredHeight As Integer
            Get
                Dim n = If(_grid.DefaultView Is Nothing, 0, _grid.DefaultView.GroupCount)
                Return ChipHeight + 6 + Math.Max(0, n - 1) * (ChipHeight \ 2)
            End Get
        End Property

        Private Function ChipBounds(g As Graphics) As List(Of Rectangle)
            Dim result As New List(Of Rectangle)
            Dim x = 6
            For i = 0 To _grid.DefaultView.GroupCount - 1
                Dim w = TextRenderer.MeasureText(g, _grid.DefaultView.GroupedColumns(i).ToString(), Font).Width + 16
                result.Add(New Rectangle(x, 3 + i * (ChipHeight \ 2), w, ChipHeight))
                x += w + 6
            Next
            Return result
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim view = _grid.DefaultView
            If view Is Nothing Then Return
            If view.GroupCount = 0 Then
                Dim text = If(view.GroupPanelText <> "", view.GroupPanelText, Localization.GridLocalizer.Active.GetLocalizedString(Localization.GridStringId.GridGroupPanelText))
                TextRenderer.DrawText(e.Graphics, text, Font, New Rectangle(6, 0, Width - 12, Height), SystemColors.ControlLightLight,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
                Return
            End If
            Dim chips = ChipBounds(e.Graphics)
            For i = 0 To chips.Count - 1
                e.Graphics.FillRectangle(SystemBrushes.Control, chips(i))
                ControlPaint.DrawBorder3D(e.Graphics, chips(i), Border3DStyle.RaisedInner)
                TextRenderer.DrawText(e.Graphics, view.GroupedColumns(i).ToString(), Font, chips(i), SystemColors.ControlText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            Next
        End Sub

        Protected Overrides Sub OnDragOver(e As DragEventArgs)
            MyBase.OnDragOver(e)
            e.Effect = If(e.Data.GetDataPresent(Views.Base.ColumnView.ColumnDragFormat), DragDropEffects.Move, DragDropEffects.None)
        End Sub

        Protected Overrides Sub OnDragDrop(e As DragEventArgs)
            MyBase.OnDragDrop(e)
            Dim col = TryCast(e.Data.GetData(Views.Base.ColumnView.ColumnDragFormat), Columns.GridColumn)
            If col IsNot Nothing Then _grid.DefaultView?.GroupColumn(col, True)
        End Sub

        ' Right click: ungroup the column under the mouse, or clear the grouping.
        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim view = _grid.DefaultView
            If e.Button <> MouseButtons.Right OrElse view Is Nothing OrElse view.GroupCount = 0 Then Return
            Dim menu As New Utils.Menu.DXPopupMenu
            Using g = CreateGraphics()
                Dim chips = ChipBounds(g)
                For i = 0 To chips.Count - 1
                    Dim col = view.GroupedColumns(i)
                    If chips(i).Contains(e.Location) Then Views.Base.ColumnView.AddMenuItem(menu, Localization.GridStringId.MenuColumnUnGroup, Sub() view.GroupColumn(col, False))
                Next
            End Using
            Views.Base.ColumnView.AddMenuItem(menu, Localization.GridStringId.MenuGroupPanelClearGrouping, Sub() view.ClearGrouping())
            menu.ShowAt(Me, e.Location)
        End Sub
    End Class

    ''' <summary>The footer under the rows: the total of each column that has a summary.</summary>
    Friend Class FooterControl
        Inherits Control

        Private ReadOnly _grid As GridControl

        Friend Sub New(grid As GridControl)
            _grid = grid
            DoubleBuffered = True
            Visible = False
        End Sub

        Friend ReadOnly Property PreferredHeight As Integer
            Get
                Return Font.Height + 12
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            _grid.DefaultView?.PaintFooter(e.Graphics, ClientSize)
        End Sub
    End Class

    ''' <summary>The filter panel at the bottom: clear button, on/off box and the filter in force.</summary>
    Friend Class FilterPanelControl
        Inherits Control

        Private ReadOnly _grid As GridControl
        Private ReadOnly _clear As New Button With {.Text = "×", .FlatStyle = FlatStyle.Flat, .TabStop = False}
        Private ReadOnly _enabled As New CheckBox With {.TabStop = False}
        Private ReadOnly _text As New Label With {.AutoEllipsis = True, .UseMnemonic = False, .TextAlign = ContentAlignment.MiddleLeft}
        Private _updating As Boolean

        Friend Sub New(grid As GridControl)
            _grid = grid
            Visible = False
            BackColor = SystemColors.Control
            _clear.FlatAppearance.BorderSize = 0
            Controls.Add(_clear)
            Controls.Add(_enabled)
            Controls.Add(_text)
            AddHandler _clear.Click, Sub() _grid.DefaultView?.ClearColumnsFilter()
            AddHandler _enabled.CheckedChanged, Sub()
                                                    If Not _updating AndAlso _grid.DefaultView IsNot Nothing Then _grid.DefaultView.ActiveFilterEnabled = _enabled.Checked
                                                End Sub
        End Sub

        Friend ReadOnly Property PreferredHeight As Integer
            Get
                Return Font.Height + 10
            End Get
        End Property

        Friend Sub UpdateState()
            Dim view = _grid.DefaultView
            If view Is Nothing Then Return
            _updating = True
            _enabled.Checked = view.ActiveFilterEnabled
            _updating = False
            _text.Text = view.ActiveFilterString
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _text Is Nothing Then Return
            Dim h = ClientSize.Height
            _clear.SetBounds(2, 1, h - 2, h - 2)
            _enabled.SetBounds(_clear.Right + 2, 1, 18, h - 2)
            _text.SetBounds(_enabled.Right + 2, 0, Math.Max(0, ClientSize.Width - _enabled.Right - 4), h)
        End Sub
    End Class

End Namespace
