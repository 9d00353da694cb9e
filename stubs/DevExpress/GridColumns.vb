' Stand-in for DevExpress built on plain Windows Forms: grid columns. A column describes one column
' of a grid view (field, caption, position, width, editor, format); the view turns the visible
' columns into DataGridView columns.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base

Namespace DevExpress.XtraGrid.Columns

    Public Enum FilterPopupMode
        [Default] = 0
        List = 1
        CheckedList = 2
    End Enum

    Public Enum AutoFilterCondition
        [Default] = 0
        [Like] = 1
        Equals = 2
        Contains = 3
    End Enum

    Public Enum ColumnFilterMode
        Value = 0
        DisplayText = 1
    End Enum

    Public Class OptionsColumn
        Friend Owner As GridColumn
        Private _allowEdit As Boolean = True
        Private _readOnly As Boolean

        Public Property AllowEdit As Boolean
            Get
                Return _allowEdit
            End Get
            Set(value As Boolean)
                _allowEdit = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
            End Set
        End Property

        ''' <summary>Whether a click on the header sorts by this column (False: it does not).</summary>
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
    End Class

    Public Class OptionsColumnFilter
        Public Property AllowFilter As Boolean = True
        Public Property FilterPopupMode As FilterPopupMode = FilterPopupMode.Default
        Public Property AutoFilterCondition As AutoFilterCondition = AutoFilterCondition.Default
    End Class

    ''' <summary>Total shown in the footer for this column.</summary>
    Public Class GridSummaryItem
        Public Property DisplayFormat As String = ""
        Public Property SummaryType As SummaryItemType = SummaryItemType.None
    End Class

    Public Class GridColumn
        Inherits Component

        Friend _view As ColumnView
        Private _name As String = ""
        Private _caption As String = ""
        Private _fieldName As String = ""
        Private _width As Integer = 75
        ' Position wanted before the column joins a view; -1 hidden.
        Friend _pendingVisibleIndex As Integer = -1
        Friend _pendingSort As ColumnSortOrder = ColumnSortOrder.None
        Private _columnEdit As RepositoryItem
        Private ReadOnly _options As New OptionsColumn With {.Owner = Me}
        Private ReadOnly _filter As New OptionsColumnFilter
        Private ReadOnly _appearanceCell As New AppearanceObject
        Private ReadOnly _displayFormat As New FormatInfo
        Private ReadOnly _summary As New GridSummaryItem

        Public Sub New()
            AddHandler _appearanceCell.Changed, Sub() Changed()
            AddHandler _displayFormat.Changed, Sub() Changed()
        End Sub

        Private Sub Changed()
            _view?.OnColumnChanged(Me)
        End Sub

        Private Sub EditorChanged(sender As Object, e As EventArgs)
            Changed()
        End Sub

        Public ReadOnly Property View As ColumnView
            Get
                Return _view
            End Get
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                Changed()
            End Set
        End Property

        Public Property FieldName As String
            Get
                Return _fieldName
            End Get
            Set(value As String)
                _fieldName = If(value, "")
                Changed()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = Math.Max(0, value)
                _view?.OnColumnWidthSet(Me)
            End Set
        End Property

        Friend Sub SetWidthFromGrid(value As Integer)
            _width = value
        End Sub

        ''' <summary>Setting True puts the column after the visible ones; False hides it.</summary>
        Public Overridable Property Visible As Boolean
            Get
                Return VisibleIndex >= 0
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                If _view Is Nothing Then
                    _pendingVisibleIndex = If(value, Integer.MaxValue, -1)
                Else
                    _view.SetColumnVisibleIndex(Me, If(value, Integer.MaxValue, -1))
                End If
            End Set
        End Property

        ''' <summary>Position among the visible columns; -1 when hidden.</summary>
        Public Property VisibleIndex As Integer
            Get
                If _view Is Nothing Then Return If(_pendingVisibleIndex = Integer.MaxValue, 0, _pendingVisibleIndex)
                Return _view.GetColumnVisibleIndex(Me)
            End Get
            Set(value As Integer)
                If _view Is Nothing Then
                    _pendingVisibleIndex = If(value < 0, -1, value)
                Else
                    _view.SetColumnVisibleIndex(Me, value)
                End If
            End Set
        End Property

        ''' <summary>Position in the view's Columns collection.</summary>
        Public ReadOnly Property AbsoluteIndex As Integer
            Get
                If _view Is Nothing Then Return -1
                Return _view.Columns.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                Return _options.ReadOnly OrElse Not _options.AllowEdit
            End Get
        End Property

        Public ReadOnly Property OptionsColumn As OptionsColumn
            Get
                Return _options
            End Get
        End Property

        Public ReadOnly Property OptionsFilter As OptionsColumnFilter
            Get
                Return _filter
            End Get
        End Property

        Public ReadOnly Property AppearanceCell As AppearanceObject
            Get
                Return _appearanceCell
            End Get
        End Property

        Public ReadOnly Property DisplayFormat As FormatInfo
            Get
                Return _displayFormat
            End Get
        End Property

        Public ReadOnly Property SummaryItem As GridSummaryItem
            Get
                Return _summary
            End Get
        End Property

        Public Property FilterMode As ColumnFilterMode = ColumnFilterMode.Value

        ''' <summary>Editor used for the cells of this column; Nothing uses a text editor.</summary>
        Public Property ColumnEdit As RepositoryItem
            Get
                Return _columnEdit
            End Get
            Set(value As RepositoryItem)
                If _columnEdit IsNot Nothing Then RemoveHandler _columnEdit.PropertiesChanged, AddressOf EditorChanged
                _columnEdit = value
                If value IsNot Nothing Then AddHandler value.PropertiesChanged, AddressOf EditorChanged
                Changed()
            End Set
        End Property

        Public Property SortOrder As ColumnSortOrder
            Get
                If _view Is Nothing Then Return _pendingSort
                Return _view.GetColumnSortOrder(Me)
            End Get
            Set(value As ColumnSortOrder)
                If _view Is Nothing Then
                    _pendingSort = value
                Else
                    _view.SetColumnSortOrder(Me, value)
                End If
            End Set
        End Property

        ''' <summary>Position of the column among the sort columns; -1 when not sorted.</summary>
        Public ReadOnly Property SortIndex As Integer
            Get
                If _view Is Nothing Then Return -1
                Return _view.GetColumnSortIndex(Me)
            End Get
        End Property

        ''' <summary>Groups the rows by this column, after the columns already grouped.</summary>
        Public Sub Group()
            _view?.GroupColumn(Me, True)
        End Sub

        ''' <summary>Type of the bound field (String when the field is unknown).</summary>
        Public ReadOnly Property ColumnType As Type
            Get
                Dim t As Type = Nothing
                If _view IsNot Nothing Then t = _view.GetFieldType(_fieldName)
                Return If(t, GetType(String))
            End Get
        End Property

        ''' <summary>Width that fits the caption and the displayed values.</summary>
        Public Function GetBestWidth() As Integer
            If _view Is Nothing Then Return _width
            Return _view.GetColumnBestWidth(Me)
        End Function

        Public Sub BestFit()
            Width = GetBestWidth()
        End Sub

        Public Overrides Function ToString() As String
            Return If(_caption <> "", _caption, _fieldName)
        End Function
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Private ReadOnly _view As ColumnView

        Friend Sub New(view As ColumnView)
            _view = view
        End Sub

        ''' <summary>The column bound to the field fieldName, as in DevExpress (ColumnByName finds by Name).</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return ColumnByFieldName(fieldName)
            End Get
        End Property

        Public Function ColumnByName(name As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function ColumnByFieldName(fieldName As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddRange(columns As GridColumn())
            _view.BeginUpdate()
            Try
                For Each c In columns
                    Add(c)
                Next
            Finally
                _view.EndUpdate()
            End Try
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            item._view = _view
            _view.OnColumnAdded(item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item = Items(index)
            MyBase.RemoveItem(index)
            _view.OnColumnRemoved(item)
            item._view = Nothing
        End Sub

        Protected Overrides Sub ClearItems()
            Dim removed = Me.ToList()
            MyBase.ClearItems()
            For Each col In removed
                _view.OnColumnRemoved(col)
                col._view = Nothing
            Next
        End Sub
    End Class

    Public Class GridColumnSortInfo
        Public Sub New(column As GridColumn, sortOrder As ColumnSortOrder)
            Me.Column = column
            Me.SortOrder = sortOrder
        End Sub

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property SortOrder As ColumnSortOrder
    End Class

    ''' <summary>Sort columns in priority order; any change re-sorts the rows.</summary>
    Public Class GridColumnSortInfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumnSortInfo)

        Private ReadOnly _view As ColumnView

        Friend Sub New(view As ColumnView)
            _view = view
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumnSortInfo)
            ' A column appears once: a new entry replaces an older one for the same column.
            For i = Count - 1 To 0 Step -1
                If Items(i).Column Is item.Column Then
                    MyBase.RemoveItem(i)
                    If i < index Then index -= 1
                End If
            Next
            MyBase.InsertItem(index, item)
            _view.ApplySort()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _view.ApplySort()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As GridColumnSortInfo)
            MyBase.SetItem(index, item)
            _view.ApplySort()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _view.ApplySort()
        End Sub

        Friend Sub RemoveColumn(column As GridColumn, applySort As Boolean)
            For i = Count - 1 To 0 Step -1
                If Items(i).Column Is column Then MyBase.RemoveItem(i)
            Next
            If applySort Then _view.ApplySort()
        End Sub
    End Class

End Namespace
