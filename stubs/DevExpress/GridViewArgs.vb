' Stand-in for DevExpress built on plain Windows Forms: enums, options and event arguments of the
' grid views, hit information and the grid's localized strings.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ScrollVisibility
        Never = 0
        Auto = 1
        Always = 2
    End Enum

    Public Enum ShowFilterPanelMode
        [Default] = 0
        ShowAlways = 1
        Never = 2
    End Enum

    Public Class ColumnEventArgs
        Inherits EventArgs

        Public Sub New(column As GridColumn)
            Me.Column = column
        End Sub

        Public ReadOnly Property Column As GridColumn
    End Class

    Public Class CellValueChangedEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, column As GridColumn, value As Object)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Value = value
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Class FocusedColumnChangedEventArgs
        Inherits EventArgs

        Public Sub New(focusedColumn As GridColumn)
            Me.FocusedColumn = focusedColumn
        End Sub

        Public ReadOnly Property FocusedColumn As GridColumn
    End Class

    Public Class RowAllowEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, allow As Boolean)
            Me.RowHandle = rowHandle
            Me.Allow = allow
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public Property Allow As Boolean
    End Class

    Public Class FilterPopupCheckedListBoxEventArgs
        Inherits EventArgs

        Public Sub New(checkedComboBox As RepositoryItemCheckedComboBoxEdit)
            Me.CheckedComboBox = checkedComboBox
        End Sub

        Public ReadOnly Property CheckedComboBox As RepositoryItemCheckedComboBoxEdit
    End Class

    Public Class CustomFilterDialogEventArgs
        Inherits EventArgs
    End Class

    Public Class ColumnViewOptionsBehavior
        Friend Owner As ColumnView
        Private _editable As Boolean = True

        Public Property Editable As Boolean
            Get
                Return _editable
            End Get
            Set(value As Boolean)
                _editable = value
                If Not value Then Owner?.CloseEditor()
                Owner?.ApplyOptions()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum NewItemRowPosition
        None = 0
        Top = 1
        Bottom = 2
    End Enum

    Public Enum GroupFooterShowMode
        Hidden = 0
        VisibleIfExpanded = 1
        VisibleAlways = 2
    End Enum

    Public Enum GridMenuType
        User = 0
        Summary = 1
        Column = 2
        Group = 3
        Row = 4
    End Enum

    ''' <summary>Base of the option groups: a change re-applies the options to the grid.</summary>
    Public MustInherit Class ViewOptionsBase
        Friend Owner As Views.Base.ColumnView

        Protected Sub Changed()
            Owner?.ApplyOptions()
        End Sub
    End Class

    Public Class GridOptionsView
        Inherits ViewOptionsBase

        Private _showColumnHeaders As Boolean = True
        Private _showIndicator As Boolean = True
        Private _showHorzLines As Boolean = True
        Private _showVertLines As Boolean = True
        Private _columnAutoWidth As Boolean = True
        Private _evenRow As Boolean
        Private _newItemRow As NewItemRowPosition = NewItemRowPosition.None

        Public Property ShowColumnHeaders As Boolean
            Get
                Return _showColumnHeaders
            End Get
            Set(value As Boolean)
                _showColumnHeaders = value
                Changed()
            End Set
        End Property

        Public Property ShowIndicator As Boolean
            Get
                Return _showIndicator
            End Get
            Set(value As Boolean)
                _showIndicator = value
                Changed()
            End Set
        End Property

        Public Property ShowHorzLines As Boolean
            Get
                Return _showHorzLines
            End Get
            Set(value As Boolean)
                _showHorzLines = value
                Changed()
            End Set
        End Property

        Public Property ShowVertLines As Boolean
            Get
                Return _showVertLines
            End Get
            Set(value As Boolean)
                _showVertLines = value
                Changed()
            End Set
        End Property

        Public Property ShowHorizontalLines As DefaultBoolean
            Get
                Return If(_showHorzLines, DefaultBoolean.True, DefaultBoolean.False)
            End Get
            Set(value As DefaultBoolean)
                ShowHorzLines = (value <> DefaultBoolean.False)
            End Set
        End Property

        ''' <summary>True: the columns share the grid width; False: each keeps its Width.</summary>
        Public Property ColumnAutoWidth As Boolean
            Get
                Return _columnAutoWidth
            End Get
            Set(value As Boolean)
                _columnAutoWidth = value
                Changed()
            End Set
        End Property

        Public Property EnableAppearanceEvenRow As Boolean
            Get
                Return _evenRow
            End Get
            Set(value As Boolean)
                _evenRow = value
                Changed()
            End Set
        End Property

        Public Property NewItemRowPosition As NewItemRowPosition
            Get
                Return _newItemRow
            End Get
            Set(value As NewItemRowPosition)
                _newItemRow = value
                Changed()
            End Set
        End Property

        Private _showGroupPanel As Boolean = True
        Private _showAutoFilterRow As Boolean
        Private _filterPanelMode As Views.Base.ShowFilterPanelMode = Views.Base.ShowFilterPanelMode.Default
        Private _showFooter As Boolean

        ''' <summary>The panel above the headers onto which a header is dragged to group by it.</summary>
        Public Property ShowGroupPanel As Boolean
            Get
                Return _showGroupPanel
            End Get
            Set(value As Boolean)
                _showGroupPanel = value
                Changed()
            End Set
        End Property

        ''' <summary>The row of text boxes under the headers that filters each column.</summary>
        Public Property ShowAutoFilterRow As Boolean
            Get
                Return _showAutoFilterRow
            End Get
            Set(value As Boolean)
                _showAutoFilterRow = value
                Changed()
            End Set
        End Property

        ''' <summary>Default shows the filter panel at the bottom while a filter is set.</summary>
        Public Property ShowFilterPanelMode As Views.Base.ShowFilterPanelMode
            Get
                Return _filterPanelMode
            End Get
            Set(value As Views.Base.ShowFilterPanelMode)
                _filterPanelMode = value
                Changed()
            End Set
        End Property

        ''' <summary>The footer under the rows with the column totals (GridColumn.SummaryItem).</summary>
        Public Property ShowFooter As Boolean
            Get
                Return _showFooter
            End Get
            Set(value As Boolean)
                _showFooter = value
                Changed()
            End Set
        End Property

        ''' <summary>Group footers: the stand-in shows none.</summary>
        Public Property GroupFooterShowMode As GroupFooterShowMode = GroupFooterShowMode.VisibleIfExpanded
    End Class

    Public Class GridOptionsCustomization
        Inherits ViewOptionsBase

        Private _columnMoving As Boolean = True
        Private _columnResizing As Boolean = True
        Private _rowSizing As Boolean

        Public Property AllowColumnMoving As Boolean
            Get
                Return _columnMoving
            End Get
            Set(value As Boolean)
                _columnMoving = value
                Changed()
            End Set
        End Property

        Public Property AllowColumnResizing As Boolean
            Get
                Return _columnResizing
            End Get
            Set(value As Boolean)
                _columnResizing = value
                Changed()
            End Set
        End Property

        Public Property AllowRowSizing As Boolean
            Get
                Return _rowSizing
            End Get
            Set(value As Boolean)
                _rowSizing = value
                Changed()
            End Set
        End Property

        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
    End Class

    ''' <summary>Master-detail options; the stand-in shows no detail views.</summary>
    Public Class GridOptionsDetail
        Public Property AllowZoomDetail As Boolean = True
        Public Property EnableMasterViewMode As Boolean = True
        Public Property ShowDetailTabs As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Inherits ViewOptionsBase

        Private _focusedCell As Boolean = True
        Private _focusedRow As Boolean = True

        Public Property EnableAppearanceFocusedCell As Boolean
            Get
                Return _focusedCell
            End Get
            Set(value As Boolean)
                _focusedCell = value
                Changed()
            End Set
        End Property

        Public Property EnableAppearanceFocusedRow As Boolean
            Get
                Return _focusedRow
            End Get
            Set(value As Boolean)
                _focusedRow = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridOptionsNavigation
        Inherits ViewOptionsBase

        Private _useTab As Boolean = True

        ''' <summary>Enter moves to the next column instead of closing the editor.</summary>
        Public Property EnterMoveNextColumn As Boolean

        Public Property UseTabKey As Boolean
            Get
                Return _useTab
            End Get
            Set(value As Boolean)
                _useTab = value
                Changed()
            End Set
        End Property
    End Class

    Public Class GridOptionsPrint
        Public Property AutoWidth As Boolean = True
        Public Property UsePrintStyles As Boolean
        Public Property EnableAppearanceEvenRow As Boolean
    End Class

    Public Class GridViewAppearances
        Inherits ViewOptionsBase

        Public Sub New()
            For Each a In {Row, FocusedRow, EvenRow}
                AddHandler a.Changed, Sub() Changed()
            Next
        End Sub

        Public ReadOnly Property Row As New AppearanceObject
        Public ReadOnly Property FocusedRow As New AppearanceObject
        Public ReadOnly Property EvenRow As New AppearanceObject
    End Class

    Public Class GridViewPrintAppearances
        Public ReadOnly Property EvenRow As New AppearanceObject
    End Class

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs

        Public Sub New(menuType As GridMenuType, menu As DXPopupMenu)
            Me.MenuType = menuType
            Me.Menu = menu
        End Sub

        Public ReadOnly Property MenuType As GridMenuType
        Public Property Menu As DXPopupMenu
    End Class

    Public Class GridMenuEventArgs
        Inherits EventArgs

        Public Sub New(menu As DXPopupMenu)
            Me.Menu = menu
        End Sub

        Public Property Menu As DXPopupMenu
    End Class

    Public Class FooterCellInfoArgs
        Inherits GraphicsInfoArgs

        Public Property Value As Object
        Public Property DisplayText As String = ""
    End Class

    Public Class FooterCellCustomDrawEventArgs
        Inherits EventArgs

        Public Sub New(column As GridColumn, info As FooterCellInfoArgs)
            Me.Column = column
            Me.Info = info
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Info As FooterCellInfoArgs
    End Class

    ''' <summary>Drawing arguments of a column header; InnerElements lists its glyphs.</summary>
    Public Class HeaderObjectInfoArgs
        Inherits GraphicsInfoArgs

        Friend Cell As DataGridViewCellPaintingEventArgs
        ''' <summary>Where the caption goes when the header also holds the auto-filter box; else empty.</summary>
        Friend TextBounds As Rectangle

        Public ReadOnly Property InnerElements As New List(Of DrawElementInfo)
    End Class

    ''' <summary>Paints a header the standard DataGridView way.</summary>
    Friend Class HeaderPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(info As GraphicsInfoArgs)
            Dim h = TryCast(info, HeaderObjectInfoArgs)
            If h?.Cell Is Nothing Then Return
            If h.TextBounds.IsEmpty Then
                h.Cell.Paint(h.Cell.ClipBounds, DataGridViewPaintParts.All)
            Else
                h.Cell.Paint(h.Cell.ClipBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
                TextRenderer.DrawText(h.Cell.Graphics, Convert.ToString(h.Cell.FormattedValue), h.Cell.CellStyle.Font, h.TextBounds, h.Cell.CellStyle.ForeColor,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            End If
        End Sub
    End Class

    Public Class ColumnHeaderCustomDrawEventArgs
        Inherits EventArgs

        Public Sub New(column As GridColumn, graphics As Graphics, bounds As Rectangle, painter As ObjectPainter, info As HeaderObjectInfoArgs)
            Me.Column = column
            Me.Graphics = graphics
            Me.Bounds = bounds
            Me.Painter = painter
            Me.Info = info
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Painter As ObjectPainter
        Public ReadOnly Property Info As HeaderObjectInfoArgs
        Public Property Handled As Boolean
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer, column As GridColumn, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Appearance = appearance
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Appearance As AppearanceObject
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    ''' <summary>What lies under a point of the grid.</summary>
    Public Class GridHitInfo
        Public Property RowHandle As Integer = GridControl.InvalidRowHandle
        Public Property Column As GridColumn
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Localization

    Public Enum GridStringId
        MenuColumnBestFit = 0
        MenuColumnBestFitAllColumns = 1
        MenuColumnSortAscending = 2
        MenuColumnSortDescending = 3
        MenuColumnClearSorting = 4
        MenuColumnGroup = 5
        MenuColumnUnGroup = 6
        MenuColumnShowGroupPanel = 7
        MenuColumnHideGroupPanel = 8
        MenuGroupPanelClearGrouping = 9
        GridGroupPanelText = 10
        PopupFilterAll = 11
        PopupFilterBlanks = 12
    End Enum

    Public Class GridLocalizer
        Private Shared ReadOnly _active As New GridLocalizer

        Public Shared ReadOnly Property Active As GridLocalizer
            Get
                Return _active
            End Get
        End Property

        Public Overridable Function GetLocalizedString(id As GridStringId) As String
            Select Case id
                Case GridStringId.MenuColumnBestFit : Return "Best Fit"
                Case GridStringId.MenuColumnBestFitAllColumns : Return "Best Fit (all columns)"
                Case GridStringId.MenuColumnSortAscending : Return "Sort Ascending"
                Case GridStringId.MenuColumnSortDescending : Return "Sort Descending"
                Case GridStringId.MenuColumnClearSorting : Return "Clear Sorting"
                Case GridStringId.MenuColumnGroup : Return "Group By This Column"
                Case GridStringId.MenuColumnUnGroup : Return "UnGroup"
                Case GridStringId.MenuColumnShowGroupPanel : Return "Show Group By Box"
                Case GridStringId.MenuColumnHideGroupPanel : Return "Hide Group By Box"
                Case GridStringId.MenuGroupPanelClearGrouping : Return "Clear Grouping"
                Case GridStringId.GridGroupPanelText : Return "Drag a column header here to group by that column"
                Case GridStringId.PopupFilterAll : Return "(Select All)"
                Case GridStringId.PopupFilterBlanks : Return "(Blanks)"
                Case Else : Return id.ToString()
            End Select
        End Function
    End Class

End Namespace
