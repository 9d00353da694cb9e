' Extends the DevExpress GridView with column-by-column keyboard movement, a switch between a
' plain list and sort/filter modes (with or without totals), header icons painted to suit the
' screen DPI, an embedded record counter, and routines to export and print the rows.
' DisableColumnSortFilter saves the current sort with MemLastGridSortSend and
' EnableColumnSortFilter applies it again, so the two work as a pair. AbilidaDisabilitaSortFilter
' picks between them from bColumnfilter and bColumnfilterTotal. The constructor blanks the skin's
' filter and sort images so the header drawing handler can paint its own. Many handlers cast the
' columns to ZALLAVEXGridColumn, the control to ZALLAVEXGrid and the host form to frmMain, and
' call back into that form.
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraExport
Imports DevExpress.XtraGrid.Export
Imports DevExpress.XtraPrinting
Imports DevExpress.Skins

''' <summary>
''' Grid view that expects ZALLAVEXGridColumn columns, an ZALLAVEXGrid control and a frmMain host form. It
''' switches sort, filter and totals modes, draws its own header icons by DPI, shows a row counter,
''' and exports and prints the rows.
''' </summary>
Public Class ZALLAVEXGridView
    Inherits DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Caption passed to each message box this view shows.
    ''' </summary>
    Private strMsgTitle As String = "Message di sistema"
    Public SOLNONEXMenuContext As String = ""
    ''' <summary>
    ''' When True, SOLNONEXExport, SOLNONEXPrintPreview and SOLNONEXPrint show a notice and stop.
    ''' The per-format export methods do not check it, so calling them directly still writes the
    ''' file.
    ''' </summary>
    Public bGridDisableExport As Boolean = False
    ''' <summary>
    ''' EnableColumnSortFilter sets this True and DisableColumnSortFilter sets it False.
    ''' AbilidaDisabilitaSortFilter reads it to tell whether a sort/filter mode is on.
    ''' </summary>
    Public bColumnfilter As Boolean = False
    ''' <summary>
    ''' Holds the totals flag of the last EnableColumnSortFilter call (auto filter row, Contains
    ''' matching, sums and footers). DisableColumnSortFilter resets it to False.
    ''' </summary>
    Public bColumnfilterTotal As Boolean = False
    'Salva last sort Utente con MemLastGridSortSend() e ottiene con LastGridSortSend
    Private strLastGridSort As String = ""
    ' False until EnableColumnSortFilter finds the new-item row at the bottom (or a caller sets it).
    Public bAllowInsert As Boolean = False
    Public nRowHeight As Integer = -1
    Private strLastFilter As String = ""
    Public strLastFilterSend As String = ""


    Public bFirstSetData As Boolean = False

    Public ckOn As Image = Nothing
    Public ckOff As Image = Nothing

    ''' <summary>
    ''' Raised after the grid finishes sorting and also after the Best Fit item of a grid menu is
    ''' clicked, so listeners cannot tell the two apart.
    ''' </summary>
    Public Event SOLNONEXEndSorting As EventHandler
    ''' <summary>
    ''' Raised only by DisableColumnSortFilter, when it empties a non-empty ActiveFilterString.
    ''' </summary>
    Public Event SOLNONEXColumnFilterChanged As EventHandler
    ''' <summary>
    ''' Raised when the column-header menu item tagged "SortASC" is clicked, through
    ''' BestFitAllColumnsClickHandler.
    ''' </summary>
    Public Event SOLNONEXEndBestFitAllColumns As EventHandler


    ''' <summary>
    ''' Rebuilds strLastGridSort from SortedColumns, in sort priority order, as Name=order| entries,
    ''' where order is the numeric ColumnSortOrder value. With colA ascending and then colB
    ''' descending, the string becomes "colA=1|colB=2|". With nothing sorted it becomes empty.
    ''' DisableColumnSortFilter calls this before it resets every SortOrder to None, and
    ''' EnableColumnSortFilter parses the string back.
    ''' </summary>
    Public Sub MemLastGridSortSend()
        Dim i As Integer

        strLastGridSort = ""
        For i = 0 To Me.SortedColumns.Count - 1
            strLastGridSort &= Me.SortedColumns(i).Name & "=" & Me.SortedColumns(i).SortOrder & "|"
        Next
    End Sub
    ''' <summary>
    ''' Returns the string as MemLastGridSortSend last built it. It does not read the current sort.
    ''' </summary>
    Public ReadOnly Property LastGridSortSend() As String
        Get
            Return strLastGridSort
        End Get

    End Property


    ''' <summary>
    ''' Makes Enter go to the next column and leaves Tab to move focus on the form, then blanks two
    ''' skin images.
    ''' </summary>
    Sub New()

        Me.OptionsNavigation.EnterMoveNextColumn = True
        Me.OptionsNavigation.UseTabKey = False

        ' The bitmap is solid red and red is also passed as its transparent colour, so the skin's
        ' smart filter button and sort shape paint nothing visible. The icons drawn in
        ' SOLNONEXGridView_CustomDrawColumnHeader take their place.
        Dim bit As Bitmap = New Bitmap(10, 10)
        Dim g As Graphics = Graphics.FromImage(bit)

        g.FillRectangle(Brushes.Red, 0, 0, 10, 10)
        g.Dispose()

        ' The red bitmap replaces the images of the smart filter button and of the sort shape in
        ' the grid skin of the active look and feel.
        Dim skin As DevExpress.Skins.Skin = DevExpress.Skins.GridSkins.GetSkin(Me.LookAndFeel.ActiveLookAndFeel)
        Dim skinElement As DevExpress.Skins.SkinElement
        skinElement = skin.Item(DevExpress.Skins.GridSkins.SkinSmartFilterButton)
        skinElement.Image.SetImage(bit, Color.Red)

        skinElement = skin.Item(DevExpress.Skins.GridSkins.SkinSortShape)
        ' Unlike the filter button, the sort shape is changed only when the skin supplies an image
        ' for it.
        If Not skinElement.Image Is Nothing Then skinElement.Image.SetImage(bit, Color.Red)

    End Sub


    ''' <summary>
    ''' Runs for every grid popup menu but acts only on column-header menus. Items with no Tag are
    ''' skipped, and the rest are compared by the string form of their Tag.
    ''' </summary>
    Private Sub SOLNONEXModiyMenu(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles Me.PopupMenuShowing

        If e.MenuType = DevExpress.XtraGrid.Views.Grid.GridMenuType.Column Then  'Popup menu in column header
            Dim i As Integer
            For i = 0 To DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items.Count - 1
                If DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag Is Nothing Then
                    Continue For
                End If
                If DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "SortASC" Then
                    ' Removing before adding leaves one subscription even if the same item is
                    ' shown again. Clicking the item tagged "SortASC" raises
                    ' SOLNONEXEndBestFitAllColumns.
                    RemoveHandler DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Click, AddressOf BestFitAllColumnsClickHandler
                    AddHandler DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Click, AddressOf BestFitAllColumnsClickHandler
                End If

                'Visual filter
                If DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10002" Or
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10003" Or
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10004" Or
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10005" Or
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10006" Or
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Tag.ToString = "10007" Then
                    ' The check runs every time the menu is shown, so these items are hidden on
                    ' each showing.
                    DirectCast(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items(i).Visible = False
                End If

            Next
        End If
    End Sub

    Protected Friend Sub ZALLAVEXGridView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Every key path below reads FocusedColumn, so nothing is handled when no column has
        ' focus.
        If Me.FocusedColumn Is Nothing Then Exit Sub
        If Me.FocusedColumn.ReadOnly Then
            If Not Me.FocusedColumn Is Nothing Then
                ' On a read-only column, Ctrl+C without Alt or Shift copies the focused cell's
                ' display text and ends the handler. The clipboard is cleared first, so if SetText
                ' fails the clipboard stays empty and the error is swallowed.
                If e.Control And Not e.Alt And Not e.Shift And e.KeyCode = Keys.C Then
                    e.Handled = True
                    Clipboard.Clear()
                    Try
                        Clipboard.SetText(Me.GetFocusedDisplayText)
                    Catch ex As Exception

                    End Try
                    Exit Sub
                End If
            End If
        End If


        ' Enter moves to the next column, wrapping as in SOLNONEXMoveNextColunn, rather than to the
        ' next row. Inside the combo editor type, Ctrl+Enter is consumed without moving.
        If e.KeyCode = Keys.Enter Then
            If Not Me.ActiveEditor Is Nothing Then
                ' SOLNONEX_TEXTCOMBO_CS is compared with the full type name of the active editor.
                If Not Me.ActiveEditor.GetType.ToString = SOLNONEX_TEXTCOMBO_CS Then 'Evita di influenzare le CTRL_ComboBox nelle Celle
                    ' The editor's text is selected only when the editor is really active; focus
                    ' then moves to the next column.
                    If Me.ActiveEditor.IsEditorActive Then
                        Me.ActiveEditor.SelectAll()
                    End If
                    SOLNONEXMoveNextColunn()
                    e.Handled = True
                Else
                    ' For the combo editor type, Enter is always marked handled, so the grid does
                    ' not act on it.
                    If Not e.Control Then
                        SOLNONEXMoveNextColunn()
                    End If
                    e.Handled = True
                End If
            Else
                SOLNONEXMoveNextColunn()
                e.Handled = True
            End If
        End If

        ' Right arrow with no modifiers on the last visible column, and Left arrow on the first,
        ' are consumed, so the key does nothing at the edge. When no column is visible the helper
        ' returns Nothing, Equals gives False and the key passes on.
        If e.KeyCode = Keys.Right And Not e.Alt And Not e.Shift And Not e.Control Then
            If Me.FocusedColumn.Equals(SOLNONEXGetLastVisibleColumn()) Then
                e.Handled = True
            End If
        End If

        If e.KeyCode = Keys.Left And Not e.Alt And Not e.Shift And Not e.Control Then
            If Me.FocusedColumn.Equals(SOLNONEXGetFirstVisibleColumn()) Then
                e.Handled = True
            End If
        End If

        If e.KeyCode = Keys.Down And e.Alt And Not e.Shift And Not e.Control Then
            If Not Me.FocusedColumn Is Nothing Then
                ' Every column must be an ZALLAVEXGridColumn and the host form a frmMain, or these
                ' casts throw. Alt+Down opens the combo editor and asks the form to fill its
                ' items.
                If DirectCast(Me.FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna = SOLNONEX_TEXTCOMBO Then
                    e.Handled = True
                    Me.ShowEditorByMouse()
                    DirectCast(Me.GridControl.FindForm, frmMain).CTRL_ColComboBoxGetItem(Me.ActiveEditor, Nothing)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the visible columns for the highest VisibleIndex. With visible indices 0, 1 and 2 it
    ''' returns the column at 2. The result is Nothing when the scan finds nothing above the
    ''' starting -1.
    ''' </summary>
    Public Overridable Function SOLNONEXGetLastVisibleColumn() As ZALLAVEXGridColumn
        Dim lIndex As Integer = -1
        Dim clm As ZALLAVEXGridColumn = Nothing
        ' The For Each casts every visible column to ZALLAVEXGridColumn. The function returns Nothing
        ' when no column is visible.
        For Each vClm As ZALLAVEXGridColumn In Me.VisibleColumns
            If vClm.VisibleIndex > lIndex Then
                lIndex = vClm.VisibleIndex
                clm = vClm
            End If
        Next
        If lIndex > -1 Then
            Return clm
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same scan for the lowest VisibleIndex, starting from a sentinel of 99999999. It returns
    ''' Nothing when no column is visible, because the sentinel never drops.
    ''' </summary>
    Public Overridable Function SOLNONEXGetFirstVisibleColumn() As ZALLAVEXGridColumn
        Dim lIndex As Integer = 99999999
        Dim clm As ZALLAVEXGridColumn = Nothing
        For Each vClm As ZALLAVEXGridColumn In Me.VisibleColumns
            If vClm.VisibleIndex < lIndex Then
                lIndex = vClm.VisibleIndex
                clm = vClm
            End If
        Next
        If lIndex < 99999999 Then
            Return clm
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Focuses the column whose VisibleIndex is 0. If no column has that index, focus stays where
    ''' it was.
    ''' </summary>
    Public Overridable Sub SOLNONEXMoveFirstColunn()
        Dim i As Integer = 0

        For i = 0 To Me.Columns.Count - 1
            If Me.Columns.Item(i).VisibleIndex = 0 Then
                Me.FocusedColumn = Me.Columns.Item(i)
            End If
        Next
        ' The horizontal scroll bar is found by its type name containing SOLNONEX_SCROLLBAR_CS and
        ' scrolled fully left.
        For i = 0 To Me.GridControl.Controls.Count - 1
            If Me.GridControl.Controls.Item(i).GetType.ToString.IndexOf(SOLNONEX_SCROLLBAR_CS) > -1 Then
                ' The matched control is cast to HCrkScrollBar, so any control whose type name
                ' contains SOLNONEX_SCROLLBAR_CS must be of that type or the cast throws.
                DirectCast(Me.GridControl.Controls.Item(i), DevExpress.XtraGrid.Scrolling.HCrkScrollBar).Value = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks for a visible column one VisibleIndex above the focused one and focuses it. With 4
    ''' visible columns and focus at index 1, focus goes to index 2.
    ''' </summary>
    Public Overridable Sub SOLNONEXMoveNextColunn()
        Dim i As Integer = 0
        Dim lStep As Integer = 1
        If Me.FocusedColumn Is Nothing Then Exit Sub
        Dim lCurrIndex As Integer = Me.FocusedColumn.VisibleIndex
        For i = 0 To Me.Columns.Count - 1
            If Me.Columns.Item(i).VisibleIndex = lCurrIndex + lStep And Me.Columns.Item(i).Visible Then
                Me.FocusedColumn = Me.Columns.Item(i)
                Exit Sub
            End If
        Next
        ' Focus wraps to the first column when the next index passes the last visible index. With 4
        ' visible columns and focus on index 3, 4 > 3, so focus returns to index 0.
        If lCurrIndex + lStep > Me.VisibleColumns.Count - 1 Then
            SOLNONEXMoveFirstColunn()
        Else
            If Me.FocusedColumn.VisibleIndex = lCurrIndex Then lStep = lStep + 1
        End If
    End Sub

    ''' <summary>
    ''' Moves focus to the column one visible index lower. Unlike SOLNONEXMoveNextColunn it does not
    ''' wrap: at index 0, or on a hidden column (index -1), it does nothing.
    ''' </summary>
    Public Overridable Sub SOLNONEXMovePreviousColunn()
        Dim i As Integer = 0
        Dim lStep As Integer = 1
        If Me.FocusedColumn Is Nothing Then Exit Sub
        Dim lCurrIndex As Integer = Me.FocusedColumn.VisibleIndex
        If lCurrIndex < 0 Then
            Exit Sub
        End If
        If lCurrIndex = 0 Then Exit Sub
        For i = 0 To Me.Columns.Count - 1
            If Me.Columns.Item(i).VisibleIndex = lCurrIndex - lStep And Me.Columns.Item(i).Visible Then
                Me.FocusedColumn = Me.Columns.Item(i)
                Exit Sub
            End If
        Next
        ' Reached only when no column sits at the lower index. If that index is 0, the
        ' first-column routine runs, which also scrolls fully left.
        If lCurrIndex - lStep = 0 Then
            SOLNONEXMoveFirstColunn()
        Else
            If Me.FocusedColumn.VisibleIndex = lCurrIndex Then lStep = lStep + 1
        End If

    End Sub

    ''' <summary>
    ''' The drop box and magnet combo types fall into an empty case and open nothing. Every other
    ''' value, the combo types included, opens the focused cell's editor as a mouse click would.
    ''' </summary>
    Public Sub VisualizzaEditor(strEvento As String)
        Select Case strEvento
            Case SOLNONEX_TEXTDROPBOX, SOLNONEX_TEXTDROPBOX_ROW, SOLNONEX_TEXTCRMAGNETCOMBO2, SOLNONEX_TEXTCRMAGNETCOMBO, SOLNONEX_TEXTCRMAGNETCOMBO_ROW
            Case SOLNONEX_TEXTCOMBO, SOLNONEX_TEXTCOMBO_ROW
                ShowEditorByMouse()
            Case Else
                ShowEditorByMouse()
        End Select
    End Sub

    ''' <summary>
    ''' Footer cells of numeric columns are reformatted from the raw summary value with the column's
    ''' own display format string, through Decimal.ToString in the current culture. With value
    ''' 1234.5 and format "N2", an English culture gives "1,234.50". Non-numeric values and other
    ''' column types keep the grid's text. The cast requires an ZALLAVEXGridColumn.
    ''' </summary>
    Private Sub SOLNONEXGridView_CustomDrawFooterCell(sender As Object, e As FooterCellCustomDrawEventArgs) Handles Me.CustomDrawFooterCell
        If DirectCast(e.Column, ZALLAVEXGridColumn).SOLNONEXTipoColonna = NTSCLNField.Field_Number Then
            If IsNumeric(e.Info.Value) Then
                e.Info.DisplayText = CDec(e.Info.Value).ToString(e.Column.DisplayFormat.FormatString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same reformatting, applied to the footer cells drawn under group rows.
    ''' </summary>
    Private Sub SOLNONEXGridView_CustomDrawRowFooterCell(sender As Object, e As FooterCellCustomDrawEventArgs) Handles Me.CustomDrawRowFooterCell
        If DirectCast(e.Column, ZALLAVEXGridColumn).SOLNONEXTipoColonna = NTSCLNField.Field_Number Then
            If IsNumeric(e.Info.Value) Then
                e.Info.DisplayText = CDec(e.Info.Value).ToString(e.Column.DisplayFormat.FormatString)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each horizontal scroll asks the host form to hide frmAuto, the smart art and the combo grid.
    ''' FindForm must return a frmMain or the cast throws.
    ''' </summary>
    Private Sub SOLNONEXGridView_LeftCoordChanged(sender As Object, e As EventArgs) Handles Me.LeftCoordChanged
        'forzo refresh forms corrente
        If Not Me.GridControl.FindForm Is Nothing Then
            DirectCast(Me.GridControl.FindForm, frmMain).frmAuto.Hide()
            DirectCast(Me.GridControl.FindForm, frmMain).NascondSmartArt()
            DirectCast(Me.GridControl.FindForm, frmMain).NascondiComboGrid()
        End If

    End Sub
    ''' <summary>
    ''' Hides the same popups when the top visible row changes during vertical scrolling.
    ''' </summary>
    Private Sub SOLNONEXGridView_TopRowChanged(sender As Object, e As EventArgs) Handles Me.TopRowChanged
        'forzo refresh forms corrente
        If Not Me.GridControl.FindForm Is Nothing Then
            DirectCast(Me.GridControl.FindForm, frmMain).frmAuto.Hide()
            DirectCast(Me.GridControl.FindForm, frmMain).NascondSmartArt()
            DirectCast(Me.GridControl.FindForm, frmMain).NascondiComboGrid()
        End If
    End Sub

    ''' <summary>
    ''' Returns the view to a plain list with no filtering, sorting, grouping, auto filter row,
    ''' filter panel or footers. The sort is saved first because the loop below sets every SortOrder
    ''' to None. Saving afterwards would store an empty string, leaving EnableColumnSortFilter
    ''' nothing to restore.
    ''' </summary>
    Public Sub DisableColumnSortFilter()
        Dim i As Integer = 0
        MemLastGridSortSend()

        For i = 0 To Me.Columns.Count - 1
            Me.Columns.Item(i).OptionsFilter.AllowFilter = False
            Me.Columns.Item(i).OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
            Me.Columns(i).SortOrder = DevExpress.Data.ColumnSortOrder.None
        Next
        bColumnfilter = False
        bColumnfilterTotal = False

        Me.ActiveFilterEnabled = False 'Abilita filtro automatico
        Me.OptionsView.ShowAutoFilterRow = False 'Abilita riga filtro automatico master riga
        Me.ClearGrouping()
        Me.OptionsView.ShowGroupPanel = False 'Abilita grouping
        ' Column filters are cleared only when the filter panel shows some text.
        If Me.FilterPanelText.Trim = "" Then
        Else
            Me.ClearColumnsFilter()
        End If
        Me.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        ' Restores the new-item row that EnableColumnSortFilter removed when it found that row at
        ' the bottom.
        If bAllowInsert Then
            Me.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
        End If
        Me.OptionsView.ShowFooter = False
        Me.OptionsView.GroupFooterShowMode = GroupFooterShowMode.Hidden


        ' Removes the box from both mode labels on the ZALLAVEXGrid's vertical menu.
        ' EnableColumnSortFilter uses that box to mark the active mode.
        If Not Me.GridControl Is Nothing AndAlso Not DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert Is Nothing Then
            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSf.BorderStyle = BorderStyle.None
            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSft.BorderStyle = BorderStyle.None

            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSf.BackColor = DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.BackColor
            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSft.BackColor = DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.BackColor


        End If
        ' SOLNONEXColumnFilterChanged is raised only when a filter string was actually removed.
        If Not Me.ActiveFilterString = "" Then
            Me.ActiveFilterString = ""
            RaiseEvent SOLNONEXColumnFilterChanged(Me, System.EventArgs.Empty)
        End If

    End Sub

    Public Sub EnableColumnSortFilter()
        EnableColumnSortFilter(False)
    End Sub

    ''' <summary>
    ''' Turns on sorting and checked-list filtering for each column. With bVistotali it also shows
    ''' the auto filter row with Contains matching and gives numeric columns a Sum summary. The cast
    ''' in the loop requires every column to be an ZALLAVEXGridColumn.
    ''' </summary>
    Public Sub EnableColumnSortFilter(bVistotali As Boolean)
        Dim i As Integer = 0

        For i = 0 To Me.Columns.Count - 1
            Dim s As String = Me.Columns.Item(i).Name
            Me.Columns.Item(i).OptionsFilter.AllowFilter = True
            Me.Columns.Item(i).OptionsFilter.FilterPopupMode = DevExpress.XtraGrid.Columns.FilterPopupMode.CheckedList
            Me.Columns.Item(i).OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.True

            If bVistotali Then
                Me.OptionsView.ShowAutoFilterRow = True 'Abilita riga filtro automatico master riga
                DirectCast(Me.Columns.Item(i), ZALLAVEXGridColumn).OptionsFilter.AutoFilterCondition = DevExpress.XtraGrid.Columns.AutoFilterCondition.Contains
            End If
            If DirectCast(Me.Columns.Item(i), ZALLAVEXGridColumn).SOLNONEXTipoColonna = NTSCLNField.Field_Number And bVistotali Then
                Me.Columns.Item(i).SummaryItem.DisplayFormat = "Totale = " + Me.Columns.Item(i).DisplayFormat.FormatString + " (Val Count = {2})"
                Me.Columns.Item(i).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Sum
            End If
        Next
        bColumnfilter = True
        bColumnfilterTotal = bVistotali
        Me.GroupPanelText = "drag a column header here to group by that column"
        Me.OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Default


        ' Records whether the new-item row was at the bottom before hiding it, so
        ' DisableColumnSortFilter can restore it. A second call with no disable in between sees
        ' None and sets bAllowInsert False. AbilidaDisabilitaSortFilter saves and restores the
        ' flag around such a call.
        bAllowInsert = False
        If Me.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom Then bAllowInsert = True
        Me.OptionsView.NewItemRowPosition = NewItemRowPosition.None



        ' Footers are turned on only in totals mode. Turning them off is left to
        ' DisableColumnSortFilter.
        If bVistotali Then
            Me.OptionsView.ShowFooter = True
            Me.OptionsView.GroupFooterShowMode = GroupFooterShowMode.VisibleAlways
        End If


        If Not Me.GridControl Is Nothing AndAlso Not DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert Is Nothing Then
            ' The label lbSf gets the box in plain mode and lbSft in totals mode, both on the
            ' menu's background colour.
            If Not bVistotali Then
                DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSf.BorderStyle = BorderStyle.FixedSingle
                DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSft.BorderStyle = BorderStyle.None
            Else
                DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSf.BorderStyle = BorderStyle.None
                DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSft.BorderStyle = BorderStyle.FixedSingle
            End If
            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSf.BackColor = DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.BackColor
            DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.lbSft.BackColor = DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.BackColor
        End If

        ' Applies the sort saved by MemLastGridSortSend again. "colA=1|colB=2|" splits into
        ' "colA=1", "colB=2" and a trailing empty entry. The empty entry splits into a single part
        ' and is skipped.
        If Not strLastGridSort = "" Then
            Try
                Dim arSortEntries() As String = strLastGridSort.Split("|")
                Dim arSortPair() As String = Nothing
                For i = 0 To arSortEntries.Length - 1
                    arSortPair = arSortEntries(i).Split("=")
                    If arSortPair.Length > 1 Then
                        ' Columns are looked up by Name, as MemLastGridSortSend saved them (the
                        ' string indexer would look for a FieldName). Any failure here, such as a
                        ' name no longer in Columns or a non-numeric order, is swallowed by the
                        ' empty Catch and abandons the remaining entries.
                        Me.Columns.ColumnByName(arSortPair(0)).SortOrder = CType(CInt(arSortPair(1)), DevExpress.Data.ColumnSortOrder)
                    End If
                Next
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Hands the grid control to the host form's GriConfig, so the form must be a frmMain.
    ''' </summary>
    Public Overridable Sub VisConfig()
        DirectCast(Me.GridControl.FindForm, frmMain).GriConfig(Me.GridControl)
    End Sub
    ''' <summary>
    ''' Toggles the sort/filter mode. When off, it enables the requested mode, first running
    ''' DisableColumnSortFilter if the totals flag differs from the last one. When on with the same
    ''' flag, it disables. When on with a different flag, it switches: to plain through a disable
    ''' and then an enable, to totals by enabling directly, which applies the sort saved at the last
    ''' disable.
    ''' </summary>
    Public Overridable Sub AbilidaDisabilitaSortFilter(bVisTot As Boolean)
        ' The value 9 marks that no insert flag was saved. CInt(True) is -1 and CInt(False) is 0,
        ' and CBool turns them back, so bAllowInsert is written after the enable only when a value
        ' was saved.
        Dim lAllowInsert As Integer = 9

        Try
            If bColumnfilter = False Then
                If Not bVisTot = bColumnfilterTotal Then
                    DisableColumnSortFilter()
                    EnableColumnSortFilter(bVisTot)
                Else
                    EnableColumnSortFilter(bVisTot)
                End If
            Else


                If Not bVisTot = bColumnfilterTotal Then
                    If bVisTot Then
                        ' Saved because EnableColumnSortFilter, run while the new-item row is
                        ' already hidden, would set bAllowInsert to False.
                        lAllowInsert = CInt(bAllowInsert)
                    Else
                        DisableColumnSortFilter()
                    End If
                    EnableColumnSortFilter(bVisTot)
                    If Not lAllowInsert = 9 Then bAllowInsert = CBool(lAllowInsert)
                Else
                    DisableColumnSortFilter()
                End If
            End If

        Catch ex As Exception
            ' An exception from either routine is reported in a message box instead of being
            ' passed on.
            MessageBox.Show("Error DisableColumnSortFilter : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub


    ''' <summary>
    ''' Cached scroll bars of the grid control, found by matching type names against
    ''' SOLNONEX_SCROLLBAR_CS and SOLNONEX_SCROLLBARV_CS.
    ''' </summary>
    Private mVScrollBar As DevExpress.XtraGrid.Scrolling.VCrkScrollBar = Nothing
    Private mHScrollBar As DevExpress.XtraGrid.Scrolling.HCrkScrollBar = Nothing
    Public ReadOnly Property SOLNONEXHscrollBar As DevExpress.XtraGrid.Scrolling.HCrkScrollBar
        Get
            ' Both getters run the same scan and fill both fields. The scan repeats while no
            ' vertical bar has been found, and the last matching control of each kind wins.
            If mVScrollBar Is Nothing Then
                For i = 0 To Me.GridControl.Controls.Count - 1
                    If Me.GridControl.Controls.Item(i).GetType.ToString.IndexOf(SOLNONEX_SCROLLBAR_CS) > -1 Then
                        mHScrollBar = DirectCast(Me.GridControl.Controls.Item(i), DevExpress.XtraGrid.Scrolling.HCrkScrollBar)
                    End If
                    If Me.GridControl.Controls.Item(i).GetType.ToString.IndexOf(SOLNONEX_SCROLLBARV_CS) > -1 Then
                        mVScrollBar = DirectCast(Me.GridControl.Controls.Item(i), DevExpress.XtraGrid.Scrolling.VCrkScrollBar)
                    End If
                Next
            End If
            Return mHScrollBar
        End Get
    End Property
    Public ReadOnly Property SOLNONEXVscrollBar As DevExpress.XtraGrid.Scrolling.VCrkScrollBar
        Get
            If mVScrollBar Is Nothing Then
                For i = 0 To Me.GridControl.Controls.Count - 1
                    If Me.GridControl.Controls.Item(i).GetType.ToString.IndexOf(SOLNONEX_SCROLLBAR_CS) > -1 Then
                        mHScrollBar = DirectCast(Me.GridControl.Controls.Item(i), DevExpress.XtraGrid.Scrolling.HCrkScrollBar)
                    End If
                    If Me.GridControl.Controls.Item(i).GetType.ToString.IndexOf(SOLNONEX_SCROLLBARV_CS) > -1 Then
                        mVScrollBar = DirectCast(Me.GridControl.Controls.Item(i), DevExpress.XtraGrid.Scrolling.VCrkScrollBar)
                    End If
                Next
            End If
            Return mVScrollBar
        End Get
    End Property
    ''' <summary>
    ''' Starts False. While it is True, the record counter stays hidden whatever the row count.
    ''' </summary>
    Private bHideRecordCount As Boolean = False
    ''' <summary>
    ''' The counter is shown only with more than 10 rows and a grid wider than 200 and taller than
    ''' 100. For example, 11 rows in a 300 x 150 grid show it, while 10 rows or a 180-wide grid hide
    ''' it.
    ''' </summary>
    Public Sub SOLNONEXRecordCountShowHide()
        If Me.RowCount > 10 And Me.GridControl.Width > 200 And Me.GridControl.Height > 100 Then
            If Not bHideRecordCount Then
                SOLNONEXRecordCountShow()
            Else
                SOLNONEXRecordCountHide()
            End If
        Else
            SOLNONEXRecordCountHide()
        End If
    End Sub

    ''' <summary>
    ''' Hiding the counter turns off the whole embedded navigator.
    ''' </summary>
    Public Sub SOLNONEXRecordCountHide()
        Try
            If Me.GridControl.UseEmbeddedNavigator Then
                Me.GridControl.UseEmbeddedNavigator = False
            End If

        Catch ex As Exception
            MessageBox.Show("Error Hide RecordCount : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Public Sub SOLNONEXRecordCountShow()
        Try
            ' Append is visible by default, so this block runs once. It hides the editing and
            ' paging buttons, keeps First and Last, and sets the text, where {0} is the current
            ' record and {1} the count. Afterwards Append is hidden and the block is skipped.
            If Me.GridControl.EmbeddedNavigator.Buttons.Append.Visible Then

                Me.GridControl.EmbeddedNavigator.Buttons.Append.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.CancelEdit.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.Edit.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.EndEdit.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.NextPage.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.PrevPage.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.Remove.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.First.Visible = True
                Me.GridControl.EmbeddedNavigator.Buttons.Prev.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.Next.Visible = False
                Me.GridControl.EmbeddedNavigator.Buttons.Last.Visible = True
                Me.GridControl.EmbeddedNavigator.TextStringFormat = "Riga {0} di {1}"
            End If

            ' bHideRecordCount is checked here as well as in SOLNONEXRecordCountShowHide.
            If Not Me.GridControl.UseEmbeddedNavigator And Not bHideRecordCount Then Me.GridControl.UseEmbeddedNavigator = True
        Catch ex As Exception
            MessageBox.Show("Error Show RecordCount : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try
    End Sub
    ''' <summary>
    ''' Each change in row count checks the counter again. Errors are shown in a message box, not
    ''' thrown.
    ''' </summary>
    Private Sub SOLNONEXGridView_RowCountChanged(sender As Object, e As EventArgs) Handles Me.RowCountChanged
        Try
            SOLNONEXRecordCountShowHide()
        Catch ex As Exception
            MessageBox.Show("Error on RowCountChanged Event : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    ''' <summary>
    ''' Passes the grid's own EndSorting on to SOLNONEXEndSorting listeners.
    ''' </summary>
    Private Sub SOLNONEXGridView_EndSorting(sender As Object, e As EventArgs) Handles Me.EndSorting
        RaiseEvent SOLNONEXEndSorting(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Finds the column Best Fit item in the menu being shown and attaches a click handler that
    ''' removes itself.
    ''' </summary>
    Private Sub SOLNONEXGridView_ShowGridMenu(sender As Object, e As GridMenuEventArgs) Handles Me.ShowGridMenu
        Dim CRS_ColPopMenuBestFit As DevExpress.Utils.Menu.DXMenuItem
        If e.Menu Is Nothing Then Exit Sub

        CRS_ColPopMenuBestFit = GetMenuItemById(e.Menu, DevExpress.XtraGrid.Localization.GridStringId.MenuColumnBestFit)
        If Not CRS_ColPopMenuBestFit Is Nothing Then
            AddHandler CRS_ColPopMenuBestFit.Click, AddressOf CRS_ColPopMenuBestFitClickHandler
        End If

    End Sub
    ''' <summary>
    ''' Matches items by caption against the active localizer's text for the id, so it follows the
    ''' grid's current language. Returns Nothing when no caption matches. The cast requires the menu
    ''' to be a DXSubMenuItem.
    ''' </summary>
    Private Function GetMenuItemById(ByVal popupMenu As DevExpress.Utils.Menu.DXPopupMenu, ByVal id As DevExpress.XtraGrid.Localization.GridStringId) As DevExpress.Utils.Menu.DXMenuItem
        For Each menuItem As DevExpress.Utils.Menu.DXMenuItem In DirectCast(popupMenu, DevExpress.Utils.Menu.DXSubMenuItem).Items
            If menuItem.Caption = DevExpress.XtraGrid.Localization.GridLocalizer.Active.GetLocalizedString(id) Then
                Return menuItem
            End If
        Next
        Return Nothing
    End Function

    Private Sub CRS_ColPopMenuBestFitClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' A best fit is followed by a move to the first row, and listeners receive SOLNONEXEndSorting
        ' rather than a best-fit event.
        Me.MoveFirst()
        ' The handler detaches itself, so one click raises the event once for this attachment.
        RemoveHandler DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem).Click, AddressOf Me.CRS_ColPopMenuBestFitClickHandler
        RaiseEvent SOLNONEXEndSorting(Me, EventArgs.Empty)
    End Sub

    Private Sub BestFitAllColumnsClickHandler(sender As Object, e As EventArgs)
        ' After the click the item has no handler until SOLNONEXModiyMenu adds it again the next
        ' time the menu shows.
        RemoveHandler DirectCast(sender, DevExpress.Utils.Menu.DXMenuItem).Click, AddressOf BestFitAllColumnsClickHandler
        RaiseEvent SOLNONEXEndBestFitAllColumns(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Built on the first header paint and then reused. Index 0 is the filter icon, 1 ascending and
    ''' 2 descending.
    ''' </summary>
    Private imgHeaderIcons As ImageList = Nothing
    ''' <summary>
    ''' Zero until the first header is drawn, then the DPI of that header's Graphics for the rest of
    ''' the view's life. The filter popup handlers read it too and do nothing while it is still 0.
    ''' </summary>
    Private nDpi As Integer = 0
    Private Sub SOLNONEXGridView_CustomDrawColumnHeader(sender As Object, e As DevExpress.XtraGrid.Views.Grid.ColumnHeaderCustomDrawEventArgs) Handles Me.CustomDrawColumnHeader
        If e.Column Is Nothing Then Exit Sub
        If nDpi = 0 Then nDpi = CInt(e.Graphics.DpiX)
        ' The default painter draws the whole header first. The icons are drawn over it, and
        ' e.Handled keeps the grid from painting the header again.
        e.Painter.DrawObject(e.Info)
        'devo disegnare I filter button e order button
        Dim nHeightBtn As Integer = 36
        Dim nWidthBtn As Integer = 20
        Dim nTopBtn As Integer = 10
        Dim nIconSize As Integer = 16


        Dim imgBack As Image = Nothing
        ' The icon size is fixed once, when the list is built. It is 16 by default and for DPIs
        ' not listed, such as 96 and 120, and larger for the listed ones, e.g. 18 x 18 at 144 dpi.
        If imgHeaderIcons Is Nothing Then
            imgHeaderIcons = New ImageList()
            imgHeaderIcons.Images.Clear()

            Select Case nDpi
                Case 144
                    nIconSize = 18
                Case 168
                    nIconSize = 20
                Case 192
                    nIconSize = 22
                Case 216
                    nIconSize = 26
                Case 240
                    nIconSize = 30
                Case 288
                    nIconSize = 40
                Case 336
                    nIconSize = 60
            End Select
            imgHeaderIcons.ImageSize = New Size(nIconSize, nIconSize)
            imgHeaderIcons.Images.Add(My.Resources.BlackChangeConditions)
            imgHeaderIcons.Images.Add(My.Resources.iconfinder_Sort_Ascending_64)
            imgHeaderIcons.Images.Add(My.Resources.iconfinder_Sort_Descending_64)
            imgHeaderIcons.Images.SetKeyName(0, "")
            imgHeaderIcons.Images.SetKeyName(1, "")
            imgHeaderIcons.Images.SetKeyName(2, "")
            imgHeaderIcons.TransparentColor = Color.Red
        End If

        ' Sets button size and top offset by DPI. Unlisted values such as 144, 168 and 192 keep
        ' the defaults: 36 high, 20 wide and 10 from the top.
        Select Case nDpi
            Case 96
                nHeightBtn = 16
                nWidthBtn = 20
                nTopBtn = 3
            Case 120
                nHeightBtn = 16
                nWidthBtn = 20
                nTopBtn = 2
            Case 216
                nHeightBtn = 60
                nWidthBtn = 30
            Case 240
                nHeightBtn = 60
                nWidthBtn = 30
            Case 288
                nHeightBtn = 72
                nWidthBtn = 40
            Case 336
                nHeightBtn = 72
                nWidthBtn = 40
        End Select

        For Each element As DevExpress.Utils.Drawing.DrawElementInfo In e.Info.InnerElements
            If TypeOf element.ElementInfo Is DevExpress.XtraEditors.Drawing.GridFilterButtonInfoArgs Then
                If Not element.Visible Then Continue For
                ' The filter icon sits 40 px left of the header's right edge plus a DPI
                ' correction, with nTopBtn as the top offset. At 96 dpi with bounds X=100 and
                ' Width=120 this gives X = 220 - 40 + 6 = 186, Y = 3, size 20 x 16.
                Dim rect As Rectangle = New Rectangle(e.Bounds.Width + e.Bounds.X - 40, nTopBtn, nWidthBtn, nHeightBtn)

                ' A further DPI correction moves the filter icon left. DPIs not listed use the
                ' same value as 336.
                Select Case nDpi
                    Case 96
                        rect.X = rect.X + 6
                    Case 120
                        rect.X = rect.X - 4
                    Case 144
                        rect.X = rect.X - 12
                    Case 168
                        rect.X = rect.X - 24
                    Case 192
                        rect.X = rect.X - 40
                    Case 216
                        rect.X = rect.X - 40
                    Case 240
                        rect.X = rect.X - 50
                    Case 288
                        rect.X = rect.X - 90
                    Case 336
                        rect.X = rect.X - 110
                    Case Else
                        rect.X = rect.X - 110
                End Select

                ' The element's bounds and graphics are set to the same rectangle. Its own
                ' painter, whose skin image the constructor blanked, then draws where the icon was
                ' placed.
                DirectCast(element.ElementInfo, DevExpress.Utils.Drawing.GraphicsInfoArgs).Bounds = rect
                DirectCast(element.ElementInfo, DevExpress.Utils.Drawing.GraphicsInfoArgs).Graphics = e.Graphics
                e.Graphics.DrawImage(imgHeaderIcons.Images(0), rect.X, rect.Y)
                element.ElementPainter.DrawObject(element.ElementInfo)
            End If
            If TypeOf element.ElementPainter Is DevExpress.Utils.Drawing.SortedShapeObjectPainter Then
                If Not element.Visible Then Continue For
                ' nHeightBtn is passed as the width and nWidthBtn as the height. At 96 dpi with
                ' bounds X=100 and Width=120, the rectangle is X = 220 - 20 - 0 = 200, Y = 3, 16
                ' wide and 20 high.
                Dim rect As Rectangle = New Rectangle(e.Bounds.Width + e.Bounds.X - 20, nTopBtn, nHeightBtn, nWidthBtn)
                Select Case nDpi
                    Case 96
                        rect.X = rect.X - 0
                    Case 120
                        rect.X = rect.X - 4
                    Case 144
                        rect.X = rect.X - 10
                    Case 168
                        rect.X = rect.X - 16
                    Case 192
                        rect.X = rect.X - 20
                    Case 216
                        rect.X = rect.X - 22
                    Case 240
                        rect.X = rect.X - 24
                    Case 288
                        rect.X = rect.X - 38
                    Case 336
                        rect.X = rect.X - 46
                    Case Else
                        rect.X = rect.X - 46
                End Select
                DirectCast(element.ElementInfo, DevExpress.Utils.Drawing.GraphicsInfoArgs).Bounds = rect
                DirectCast(element.ElementInfo, DevExpress.Utils.Drawing.GraphicsInfoArgs).Graphics = e.Graphics
                ' Only ascending and descending draw an image, so a column with SortOrder None
                ' gets none.
                If e.Column.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending Then
                    e.Graphics.DrawImage(imgHeaderIcons.Images(1), rect.X, rect.Y)
                End If
                If e.Column.SortOrder = DevExpress.Data.ColumnSortOrder.Descending Then
                    e.Graphics.DrawImage(imgHeaderIcons.Images(2), rect.X, rect.Y)
                End If
                element.ElementPainter.DrawObject(element.ElementInfo)
            End If
        Next
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Repository item of the filter popup that is open. It is kept so FilterPopup_Closed can
    ''' detach from the same object.
    ''' </summary>
    Private filterCheckedCombo As DevExpress.XtraEditors.Repository.RepositoryItemCheckedComboBoxEdit = Nothing

    Private Sub SOLNONEXGridView_ShowFilterPopupCheckedListBox(sender As Object, e As FilterPopupCheckedListBoxEventArgs) Handles Me.ShowFilterPopupCheckedListBox
        ' At 96 dpi or lower, including 0 before any header has been drawn, the default popup is
        ' left as it is.
        If nDpi <= 96 Then Exit Sub
        filterCheckedCombo = e.CheckedComboBox
        AddHandler filterCheckedCombo.Popup, AddressOf FilterPopup_Popup
        AddHandler filterCheckedCombo.Closed, AddressOf FilterPopup_Closed
    End Sub

    ''' <summary>
    ''' Detaches both handlers and drops the reference, so each later popup starts with one
    ''' subscription of each.
    ''' </summary>
    Private Sub FilterPopup_Closed(sender As Object, e As DevExpress.XtraEditors.Controls.ClosedEventArgs)
        RemoveHandler filterCheckedCombo.Popup, AddressOf FilterPopup_Popup
        RemoveHandler filterCheckedCombo.Closed, AddressOf FilterPopup_Closed
        filterCheckedCombo = Nothing

    End Sub

    ''' <summary>
    ''' Enlarges the checked-list popup for high DPI: width and font grow by 20% and item height
    ''' follows the DPI. A 200 px popup becomes 240 px, a 9 pt font becomes 10.8 pt, and at 144 dpi
    ''' the item height is 30.
    ''' </summary>
    Private Sub FilterPopup_Popup(sender As Object, e As EventArgs)
        If nDpi <= 96 Then Exit Sub
        Dim Popup As DevExpress.Utils.Win.IPopupControl = sender
        Dim forma As Form = Popup.PopupWindow
        forma.Width = forma.Width * 1.2D
        ' Takes the list by position, as the first child of the popup form's fourth control. The
        ' cast below requires it to be a CheckedListBoxControl.
        Dim oCheckedList As Control = forma.Controls(3).Controls(0)
        oCheckedList.Font = New Font(oCheckedList.Font.Name, oCheckedList.Font.Size * 1.2F, FontStyle.Regular)
        DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).ItemHeight = 0.20833333333333334 * nDpi
        ' Between 97 and 143 dpi only size and font change. Above 192 the small check pictures are
        ' used, from 144 to 192 the big ones, and both cases then set Style16.
        If nDpi < 144 Then Exit Sub
        If nDpi > 192 Then
            DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).PictureChecked = My.Resources.CHECK_ICO_SMALL
            DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).PictureUnchecked = My.Resources.quadrato_sq_ms
        ElseIf nDpi >= 144 Then
            DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).PictureChecked = My.Resources.CHECK_ICO_BIG
            DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).PictureUnchecked = My.Resources.quadrato_qd_ms
        End If
        DirectCast(oCheckedList, DevExpress.XtraEditors.CheckedListBoxControl).CheckStyle = CheckStyles.Style16
    End Sub

    ''' <summary>
    ''' Empty here. It handles CustomFilterDialog and is Overridable, so a derived view can override
    ''' it to act on that event.
    ''' </summary>
    Public Overridable Sub SOLNONEXGridView_CustomFilterDialog(sender As Object, e As CustomFilterDialogEventArgs) Handles Me.CustomFilterDialog

    End Sub


    Private Sub SOLNONEXGridView_InvalidValueException(sender As System.Object, e As DevExpress.XtraEditors.Controls.InvalidValueExceptionEventArgs) Handles Me.InvalidValueException
        'Clear Error To Empty : Original "Input must be an integer between -2,147,483,648 and 2,147,483,647 (or null)."
        e.ErrorText = ""
        ' With the text cleared and Ignore mode chosen, the user sees no error message for an
        ' invalid cell value.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.Ignore
    End Sub

    ''' <summary>
    ''' Exports to a file on the desktop, named after the bound DataTable or after the view's Name
    ''' when the table name is blank. Codes: 3 xls, 4 html, 9 rtf, 10 pdf, 12 csv; 11 gets no
    ''' extension and no writer. Table "Ordini" with code 12 gives Desktop\Ordini.csv. Returns True
    ''' after writing; returns False when refused or after an error, which is shown.
    ''' </summary>
    Public Overridable Function SOLNONEXExport(lTipo As Integer) As Boolean

        Dim strFileExport As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) & "\"
        Dim lReturnToBk As Integer = 0
        Dim lSmall As Integer = -1

        Try
            ' Creates the desktop folder if it is missing. CreateDirectory does nothing when the
            ' folder exists.
            System.IO.Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop))

            Select Case lTipo
                Case 3
                    ' The xls row limit is checked before bGridDisableExport, and more than 65530
                    ' rows are refused.
                    If RowCount > 65530 Then
                        MessageBox.Show("Grid superiore alle 65.000 righe !!" & vbCrLf & "Stamp in Excel Impossibile.", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
            End Select
            If Me.bGridDisableExport Then
                MessageBox.Show("Export sulla tabella non abilitato.", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' GridControl.DataSource must be a BindingSource whose DataSource is a DataTable. Any
            ' other binding throws and ends in the Catch.
            If DirectCast(DirectCast(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).TableName.Trim = "" Then
                strFileExport = strFileExport & Name
            Else
                strFileExport = strFileExport & DirectCast(DirectCast(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).TableName
            End If

            Select Case lTipo
                Case 3
                    strFileExport = strFileExport & ".xls"
                Case 4
                    strFileExport = strFileExport & ".html"
                Case 9
                    strFileExport = strFileExport & ".rtf"
                Case 10
                    strFileExport = strFileExport & ".pdf"
                Case 12
                    strFileExport = strFileExport & ".csv"
                Case 11
            End Select

            If lReturnToBk = -1 Then
                Dim saveFileDialog1 As New SaveFileDialog()
                saveFileDialog1.FileName = strFileExport
                If (saveFileDialog1.ShowDialog() = DialogResult.OK) Then
                    strFileExport = saveFileDialog1.FileName

                Else
                    Return False
                End If
            End If
            ' lSmall is -1 here, so each writer gets False and shows no completion message.
            Select Case lTipo
                Case 3
                    SOLNONEXExportXLS(strFileExport,
                        IIf(lSmall = -1, False, True))
                Case 4
                    SOLNONEXExportHTML(strFileExport,
                        IIf(lSmall = -1, False, True))
                Case 9
                    SOLNONEXExportRTF(strFileExport,
                        IIf(lSmall = -1, False, True))
                Case 10
                    SOLNONEXExportPDF(strFileExport, IIf(lSmall = -1, False, True))
                Case 12
                    SOLNONEXExportCSV(strFileExport, IIf(lSmall = -1, False, True))
                Case 11
            End Select
            ' This opens the written file with the application the system associates with its
            ' extension. A failure is caught below.
            If lSmall = -1 Then frmMain.ApriConSistema(strFileExport)
            Return True
        Catch ex As Exception
            MessageBox.Show("Errore in Export ln156 : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Writes a data-aware xls export. A text column 80 wide is exported at 90 and put back to 80
    ''' afterwards.
    ''' </summary>
    Public Overridable Sub SOLNONEXExportXLS(strFileExport As String, bvisMsgEnd As Boolean)

        Dim Link As GridViewExportLink = Nothing
        Dim bShowFooter As Boolean = False
        Try
            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            bShowFooter = Me.OptionsView.ShowFooter
            ' The footer is shown, and text columns are 10 px wider, only while ExportToXls runs.
            ' The Finally below puts both back, also when the export fails.
            Me.OptionsView.ShowFooter = True
            For Each clm As DevExpress.XtraGrid.Columns.GridColumn In Me.Columns
                ' ColumnType.Name is the short name of the column's data type, so only
                ' System.String columns are widened.
                If clm.ColumnType.Name = "String" Then
                    clm.Width = clm.Width + 10
                End If
            Next
            Dim optionXLS As New DevExpress.XtraPrinting.XlsExportOptionsEx()
            optionXLS.ExportType = DevExpress.Export.ExportType.DataAware
            Me.ExportToXls(strFileExport, optionXLS)
            Me.GridControl.FindForm.Cursor = Cursors.Default
            If bvisMsgEnd Then MessageBox.Show("Export completed in folder : " & strFileExport & " .", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' A failure whose text mentions WYSIWYG shows a hint and deletes the partial file.
            ' Exit Sub still runs the Finally, so the footer and the widths are restored.
            If ex.ToString.ToUpper.IndexOf("WYSIWYG") > -1 Then
                Try
                    MessageBox.Show("Impossibile creare file, modificare manualmente le lunghezze dalla griglia visualizzata." & vbCrLf & "successivamente ripetere l'exportXls.", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    System.IO.File.Delete(strFileExport)
                    Exit Sub
                Catch
                End Try
            End If

            MessageBox.Show("Errore in fase di Export ln081 : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.GridControl.FindForm.Cursor = Cursors.Default
            Me.OptionsView.ShowFooter = bShowFooter
            For Each clm As DevExpress.XtraGrid.Columns.GridColumn In Me.Columns
                If clm.ColumnType.Name = "String" Then clm.Width = clm.Width - 10
            Next
        End Try
    End Sub
    ''' <summary>
    ''' Exports through an export link to the given html path, with cells as display text and all
    ''' rows included.
    ''' </summary>
    Public Overridable Sub SOLNONEXExportHTML(strFileExport As String, bvisMsgEnd As Boolean)

        Dim Link As GridViewExportLink = Nothing
        Try
            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            Link = CreateExportLink(New ExportHtmlProvider(strFileExport))
            Link.ExportCellsAsDisplayText = True
            Link.ExportAll = True
            Link.ExportTo(True)
            Me.GridControl.FindForm.Cursor = Cursors.Default
            If bvisMsgEnd Then MessageBox.Show("Export completed in folder : " & strFileExport & " .", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Errore in fase di Export ln168 : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Uses the view's built-in RTF exporter on the given path. Errors go to a message box and the
    ''' cursor is restored.
    ''' </summary>
    Public Overridable Sub SOLNONEXExportRTF(strFileExport As String, bvisMsgEnd As Boolean)
        Try
            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            Me.ExportToRtf(strFileExport)
            Me.GridControl.FindForm.Cursor = Cursors.Default
            If bvisMsgEnd Then MessageBox.Show("Export completed in folder : " & strFileExport & " .", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Errore in fase di Export ln181 : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the RTF export, writing PDF.
    ''' </summary>
    Public Overridable Sub SOLNONEXExportPDF(strFileExport As String, bvisMsgEnd As Boolean)
        Try
            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            Me.ExportToPdf(strFileExport)
            Me.GridControl.FindForm.Cursor = Cursors.Default
            If bvisMsgEnd Then MessageBox.Show("Export completed in folder : " & strFileExport & " .", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Errore in fase di Export ln194 : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Writes the bound DataTable, not the view: every table row in table order and every table
    ''' column, whatever the view's filter, sort or hidden columns. Fields are separated by ";" and
    ''' every line, the header included, ends with one. Values "A;B", DBNull and 5 give the line
    ''' "A,B;;5;".
    ''' </summary>
    Public Overridable Sub SOLNONEXExportCSV(strFileExport As String, bvisMsgEnd As Boolean)
        Dim writer As System.IO.StreamWriter = Nothing
        Try
            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor

            writer = New System.IO.StreamWriter(strFileExport, False)

            Dim myString As String = ""

            'headers 
            For Each column As DataColumn In DirectCast(DirectCast(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).Columns
                myString &= column.ColumnName & ";"
            Next
            ' The file is overwritten, since append is False. The header line lists the ColumnName
            ' values.
            writer.WriteLine(myString)
            'records 
            For Each row As DataRow In DirectCast(DirectCast(Me.GridControl.DataSource, BindingSource).DataSource, DataTable).Rows
                Dim strrow As String = ""
                For Each itm As Object In row.ItemArray
                    If Me.Columns Is Nothing OrElse IsDBNull(itm) Then
                        strrow &= ";"
                    Else
                        ' CStr converts in the current culture, so numbers and dates appear as the
                        ' user's settings format them.
                        strrow &= CStr(itm).Replace(";", ",") & ";"
                    End If
                Next
                ' CR LF pairs, lone CRs and lone LFs are removed so each record stays on one line.
                writer.WriteLine(strrow.Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, ""))
            Next

            writer.Flush()
            writer.Close()
            Me.GridControl.FindForm.Cursor = Cursors.Default
            If bvisMsgEnd Then MessageBox.Show("Export completed in folder : " & strFileExport & " .", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show("Error on ExportCSV : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' A failed export does not leave the file open.
            If Not writer Is Nothing Then writer.Close()

            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Builds a landscape A4 preview of the grid control. The header holds the title, a blank
    ''' centre and today's short date; the footer holds strFooter and a fixed text. The print
    ''' options (no auto width, print styles, white even rows) stay set on the view afterwards.
    ''' </summary>
    Public Overridable Sub SOLNONEXPrintPreview(strHeader As String, strFooter As String)

        Try

            If bGridDisableExport Then
                MessageBox.Show("Export sulla tabella non abilitato.", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If

            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            If GridControl.IsPrintingAvailable = True Then

                Me.OptionsPrint.AutoWidth = False
                Me.OptionsPrint.UsePrintStyles = True
                Me.OptionsPrint.EnableAppearanceEvenRow = True
                Me.AppearancePrint.EvenRow.BackColor = Color.White

                Dim strP As String = ""
                ' With no header given, the user is asked for one. The form caption is passed as
                ' InputBox's title argument, so the input starts empty. A blank answer or Cancel
                ' ends the method, and the Finally restores the cursor.
                If strHeader = "" Then
                    strP = Me.GridControl.FindForm.Text
                    strP = InputBox("Inserisci titolo da utilizzare per la stampa", strP)
                    If strP.Trim = "" Then
                        Exit Sub
                    End If
                Else
                    strP = strHeader
                End If

                ' Create an instance of the printing system.
                Dim printingSystem As PrintingSystem = New PrintingSystem()
                Dim link As PrintableComponentLink = New PrintableComponentLink()
                ' Add the link to the system.
                printingSystem.Links.AddRange(New Object() {link})

                link.Component = Me.GridControl
                link.PageHeaderFooter = New PageHeaderFooter( _
                New PageHeaderArea( _
                    New String() {strP, "", DateTime.Now.ToShortDateString()}, _
                    New Font("Times New Roman", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0)), _
                    BrickAlignment.Near), _
            New PageFooterArea( _
                New String() {strFooter, "", "Example Software"}, _
                    New Font("Times New Roman", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0)), _
                    BrickAlignment.Near))
                ' The margins are given as left, right, top and bottom: 20, 20, 70 and 30.
                link.Margins = New System.Drawing.Printing.Margins(20, 20, 70, 30)
                link.Landscape = True
                link.PaperKind = System.Drawing.Printing.PaperKind.A4
                link.PrintingSystem = printingSystem
                link.CreateDocument()
                ' Show the user preview.
                link.ShowPreview()
            Else
                MessageBox.Show("Printing System not configured", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Error on print preview : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally

            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same document as SOLNONEXPrintPreview, but always asks for the title, leaves the
    ''' footer's first part empty, and prints straight away with no preview.
    ''' </summary>
    Public Overridable Sub SOLNONEXPrint()


        Try
            If bGridDisableExport Then
                MessageBox.Show("Export sulla tabella non abilitato.", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If

            Me.GridControl.FindForm.Cursor = Cursors.WaitCursor
            If GridControl.IsPrintingAvailable = True Then

                Me.OptionsPrint.AutoWidth = False
                Me.OptionsPrint.UsePrintStyles = True
                Me.OptionsPrint.EnableAppearanceEvenRow = True
                Me.AppearancePrint.EvenRow.BackColor = Color.White

                Dim strP As String = ""
                strP = Me.GridControl.FindForm.Text
                strP = InputBox("Inserisci titolo da utilizzare per la stampa", strP)
                If strP.Trim = "" Then
                    Exit Sub
                End If
                ' Create an instance of the printing system.
                Dim printingSystem As PrintingSystem = New PrintingSystem()
                Dim link As PrintableComponentLink = New PrintableComponentLink()
                ' Add the link to the system.
                printingSystem.Links.AddRange(New Object() {link})

                link.Component = Me.GridControl
                link.PageHeaderFooter = New PageHeaderFooter( _
                New PageHeaderArea( _
                    New String() {strP, "", DateTime.Now.ToShortDateString()}, _
                    New Font("Times New Roman", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0)), _
                    BrickAlignment.Near), _
            New PageFooterArea( _
                New String() {"", "", "Example Software"}, _
                    New Font("Times New Roman", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0)), _
                    BrickAlignment.Near))
                link.Margins = New System.Drawing.Printing.Margins(20, 20, 70, 30)
                link.Landscape = True
                link.PaperKind = System.Drawing.Printing.PaperKind.A4
                link.PrintingSystem = printingSystem
                link.CreateDocument()
                ' A new PrintDocument's PrinterSettings name the system's default printer, which
                ' is where the link prints. All three objects are disposed afterwards.
                Dim doc As New System.Drawing.Printing.PrintDocument() 'this creates a default printer 
                link.Print(doc.PrinterSettings.PrinterName)
                doc.Dispose()
                link.Dispose()
                printingSystem.Dispose()
            Else
                MessageBox.Show("Printing System not configured", strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("Error on Print_Click : " & ex.ToString, strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.GridControl.FindForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs before each cell editor opens and never cancels it; it only decides whether the
    ''' on-screen keyboard shows. The casts require ZALLAVEXGridColumn columns.
    ''' </summary>
    Private Sub SOLNONEXGridView_ShowingEditor(sender As Object, e As CancelEventArgs) Handles Me.ShowingEditor
        If Not Me.FocusedColumn Is Nothing AndAlso Not Me.FocusedColumn.ReadOnly AndAlso
            Not DirectCast(Me.FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna = SOLNONEX_TEXT AndAlso
            Not DirectCast(Me.FocusedColumn, ZALLAVEXGridColumn).SOLNONEXTipoColonna = SOLNONEX_TEXT_ROW Then
            ' The on-screen keyboard is shown for editable columns of any type except SOLNONEX_TEXT and
            ' SOLNONEX_TEXT_ROW. Read-only columns and those two types hide it.
            SoftKeyboard.ShowKeyboard()
        Else
            SoftKeyboard.hideKeyBoard()
        End If
    End Sub

    ''' <summary>
    ''' Group panel override. -9 means none, 0 keeps the panel hidden, and -1 keeps it shown even
    ''' with no groups. Other values act only in the setter.
    ''' </summary>
    Private nForceShowGroupPanel As Integer = -9
    Public Property SOLNONEXForceShowGroupPanel As Integer
        Get
            Return nForceShowGroupPanel
        End Get
        Set(ByVal value As Integer)
            ''Qualsiasi abbia -9 non esegue nulla
            nForceShowGroupPanel = value
            ' Any value other than -9 takes effect at once: 0 hides the panel and anything else
            ' shows it.
            If value = -9 Then Exit Property
            If value = 0 Then
                Me.OptionsView.ShowGroupPanel = False
            Else
                Me.OptionsView.ShowGroupPanel = True
            End If

        End Set
    End Property

    Public bInChangeRow As Boolean = False

    ''' <summary>
    ''' Group rows cannot be collapsed. Together with ExpandAllGroups at the end of EndGrouping,
    ''' every group stays open.
    ''' </summary>
    Private Sub SOLNONEXGridView_GroupRowCollapsing(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowAllowEventArgs) Handles Me.GroupRowCollapsing
        e.Allow = False
    End Sub

    ''' <summary>
    ''' After grouping changes, the group panel is shown or hidden and the ZALLAVEXGrid's vertical
    ''' menu is moved below it. The menu's Tag holds its base Top and must convert with CInt.
    ''' </summary>
    Private Sub SOLNONEXGridView_EndGrouping(sender As Object, e As EventArgs) Handles Me.EndGrouping
        ' With no groups the panel is hidden unless SOLNONEXForceShowGroupPanel is -1. With groups it
        ' is shown unless the value is 0. The value -9 means no override in either case.
        If Me.GroupCount = 0 Then
            If Not nForceShowGroupPanel = -9 Then
                If Not nForceShowGroupPanel = -1 Then
                    Me.OptionsView.ShowGroupPanel = False
                End If
            Else
                Me.OptionsView.ShowGroupPanel = False

            End If

            If Not DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert Is Nothing Then

                ' With no groups, the menu goes back to its base Top.
                If Not (DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Top = CInt(DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Tag)) Then
                    DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Top = CInt(DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Tag)
                End If

            End If
        Else
            If Not nForceShowGroupPanel = -9 Then
                If Not nForceShowGroupPanel = 0 Then
                    Me.OptionsView.ShowGroupPanel = True
                End If
            Else
                Me.OptionsView.ShowGroupPanel = True
            End If
            If Not DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert Is Nothing Then
                ' One group puts the menu 21 below its base. With more groups the offset is 12
                ' plus GroupCount * 10.5, rounded by CInt. From base 30, two groups give 30 + 12 +
                ' 21 = 63 and three give 30 + 12 + 32 = 74, because CInt rounds 31.5 to the even
                ' 32.
                If Me.GroupCount = 1 Then
                    DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Top = CInt(DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Tag) + 21
                Else
                    DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Top = CInt(DirectCast(Me.GridControl, ZALLAVEXGrid).oMenuVert.Tag) + 12 + CInt(Me.GroupCount * 10.5)
                End If
            End If

        End If
        ' All groups are expanded after each grouping change.
        Me.ExpandAllGroups()
    End Sub

End Class
