' Stand-in for DevExpress built on plain Windows Forms: the grid control. It hosts a real
' DataGridView bound to DataSource, its own horizontal and vertical scroll bars, the group panel at
' the top, the footer with the column totals, the filter panel, an optional record navigator at the
' bottom and, while a cell is edited, the in-place editor. The main view (a GridView component)
' decides which columns the DataGridView shows and how.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base

Namespace DevExpress.XtraGrid.Scrolling

    ''' <summary>Horizontal scroll bar of a grid; Value is the scroll offset in pixels.</summary>
    Public Class HCrkScrollBar
        Inherits HScrollBar

        Public Sub New()
            TabStop = False
        End Sub

        ''' <summary>Values outside Minimum..Maximum are brought within the range.</summary>
        Public Shadows Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(value As Integer)
                MyBase.Value = Math.Max(Minimum, Math.Min(value, Maximum))
            End Set
        End Property
    End Class

    ''' <summary>Vertical scroll bar of a grid; Value is the index of the top row.</summary>
    Public Class VCrkScrollBar
        Inherits VScrollBar

        Public Sub New()
            TabStop = False
        End Sub

        ''' <summary>Values outside Minimum..Maximum are brought within the range.</summary>
        Public Shadows Property Value As Integer
            Get
                Return MyBase.Value
            End Get
            Set(value As Integer)
                MyBase.Value = Math.Max(Minimum, Math.Min(value, Maximum))
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid

    ''' <summary>The DataGridView inside a GridControl; Enter goes to the view first.</summary>
    Friend Class GridDataGridView
        Inherits DataGridView

        Friend Owner As GridControl

        Public Sub New()
            DoubleBuffered = True
        End Sub

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            If (keyData And Keys.KeyCode) = Keys.Enter Then
                OnKeyDown(New KeyEventArgs(keyData))
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        ' The new-item row stays empty until a value is stored in it (the view adds the record
        ' then): entering it does not add a record to the data source.
        Protected Overrides Sub OnUserAddedRow(e As DataGridViewRowEventArgs)
        End Sub

        Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
            If e.KeyCode = Keys.Enter Then
                Owner?.DefaultView?.OnGridEnterKey(e)
                Return True
            End If
            Return MyBase.ProcessDataGridViewKey(e)
        End Function
    End Class

    Public Class NavigatorButton
        Friend Event Changed As EventHandler
        Private _visible As Boolean = True

        Friend Sub New(caption As String, hint As String)
            Me.Caption = caption
            Me.Hint = hint
        End Sub

        Friend ReadOnly Property Caption As String
        Friend ReadOnly Property Hint As String

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class NavigatorButtons
        Friend Sub New()
        End Sub

        Public ReadOnly Property First As New NavigatorButton("|◀", "First")
        Public ReadOnly Property PrevPage As New NavigatorButton("◀◀", "Previous page")
        Public ReadOnly Property Prev As New NavigatorButton("◀", "Previous")
        Public ReadOnly Property [Next] As New NavigatorButton("▶", "Next")
        Public ReadOnly Property NextPage As New NavigatorButton("▶▶", "Next page")
        Public ReadOnly Property Last As New NavigatorButton("▶|", "Last")
        Public ReadOnly Property Append As New NavigatorButton("+", "Append")
        Public ReadOnly Property Remove As New NavigatorButton("−", "Delete")
        Public ReadOnly Property Edit As New NavigatorButton("✎", "Edit")
        Public ReadOnly Property EndEdit As New NavigatorButton("✓", "End edit")
        Public ReadOnly Property CancelEdit As New NavigatorButton("✗", "Cancel edit")

        Friend ReadOnly Property All As NavigatorButton()
            Get
                Return {First, PrevPage, Prev, [Next], NextPage, Last, Append, Remove, Edit, EndEdit, CancelEdit}
            End Get
        End Property
    End Class

    ''' <summary>Record navigator shown at the bottom of the grid when UseEmbeddedNavigator.</summary>
    Public Class ControlNavigator
        Inherits Control

        Private ReadOnly _grid As GridControl
        Private ReadOnly _buttons As New NavigatorButtons
        Private ReadOnly _panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .Margin = Padding.Empty, .Padding = Padding.Empty}
        Private ReadOnly _label As New Label With {.AutoSize = True, .Margin = New Padding(4, 4, 4, 0), .UseMnemonic = False}
        Private _format As String = "Record {0} of {1}"

        Friend Sub New(grid As GridControl)
            _grid = grid
            Controls.Add(_panel)
            For Each b In _buttons.All
                AddHandler b.Changed, Sub() RebuildButtons()
            Next
            RebuildButtons()
        End Sub

        Public ReadOnly Property Buttons As NavigatorButtons
            Get
                Return _buttons
            End Get
        End Property

        ''' <summary>Text beside the buttons: {0} is the focused record, {1} the record count.</summary>
        Public Property TextStringFormat As String
            Get
                Return _format
            End Get
            Set(value As String)
                _format = If(value, "")
                UpdateText()
            End Set
        End Property

        Friend ReadOnly Property PreferredHeight As Integer
            Get
                Return Font.Height + 10
            End Get
        End Property

        Private Sub RebuildButtons()
            _panel.SuspendLayout()
            _panel.Controls.Clear()
            For Each b In _buttons.All
                If Not b.Visible Then Continue For
                Dim source = b
                Dim btn As New Button With {.Text = b.Caption, .FlatStyle = FlatStyle.Flat, .TabStop = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Margin = New Padding(1)}
                btn.FlatAppearance.BorderSize = 0
                AddHandler btn.Click, Sub() _grid.DefaultView?.OnNavigatorButton(source, _buttons)
                _panel.Controls.Add(btn)
            Next
            _panel.Controls.Add(_label)
            _panel.ResumeLayout()
            UpdateText()
        End Sub

        Friend Sub UpdateText()
            Dim v = _grid.DefaultView
            Dim count = If(v Is Nothing, 0, v.RowCount)
            Dim current = If(v Is Nothing, 0, Math.Max(0, v.FocusedRowHandle) + 1)
            If count = 0 Then current = 0
            Try
                _label.Text = String.Format(_format, current, count)
            Catch ex As FormatException
                _label.Text = _format
            End Try
        End Sub
    End Class

    Public Class ViewCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseView)

        Protected Overrides Sub InsertItem(index As Integer, item As BaseView)
            If Not Contains(item) Then MyBase.InsertItem(index, item)
        End Sub

        Public Sub AddRange(views As BaseView())
            For Each v In views
                If Not Contains(v) Then Add(v)
            Next
        End Sub
    End Class

    Public Class GridControl
        Inherits UserControl
        Implements ISupportInitialize

        ''' <summary>Row handle of the new-item row at the bottom of the grid.</summary>
        Friend Const NewItemRowHandle As Integer = -2147483647
        Friend Const InvalidRowHandle As Integer = -2147483648

        Friend ReadOnly Grid As New GridDataGridView
        Friend ReadOnly HBar As New Scrolling.HCrkScrollBar
        Friend ReadOnly VBar As New Scrolling.VCrkScrollBar
        Private ReadOnly _navigator As ControlNavigator
        Friend ReadOnly GroupPanel As New GroupPanelControl(Me)
        Friend ReadOnly Footer As New FooterControl(Me)
        Friend ReadOnly FilterPanel As New FilterPanelControl(Me)
        Private ReadOnly _views As New ViewCollection
        Private _dataSource As Object
        Private _mainView As BaseView
        Private _useNavigator As Boolean
        Private _initCount As Integer
        Private _syncingBars As Boolean

        Public Sub New()
            Grid.Owner = Me
            _navigator = New ControlNavigator(Me) With {.Visible = False}
            Controls.Add(Grid)
            Controls.Add(VBar)
            Controls.Add(HBar)
            Controls.Add(_navigator)
            Controls.Add(GroupPanel)
            Controls.Add(Footer)
            Controls.Add(FilterPanel)
            Grid.ScrollBars = ScrollBars.None
            AddHandler Grid.Scroll, Sub() SyncScrollBars()
            AddHandler Grid.RowsAdded, Sub() PerformLayout()
            AddHandler Grid.RowsRemoved, Sub() PerformLayout()
            AddHandler Grid.DataBindingComplete, Sub() PerformLayout()
            AddHandler Grid.ColumnWidthChanged, Sub() PerformLayout()
            AddHandler Grid.RowHeightChanged, Sub() PerformLayout()
            AddHandler Grid.ColumnAdded, Sub() PerformLayout()
            AddHandler Grid.ColumnRemoved, Sub() PerformLayout()
            AddHandler Grid.MouseWheel, AddressOf GridMouseWheel
            AddHandler VBar.ValueChanged, AddressOf VScrollChanged
            AddHandler HBar.ValueChanged, AddressOf HScrollChanged
            ' Mouse, click and drag on the inner grid are the GridControl's own.
            AddHandler Grid.MouseDown, Sub(s, e) OnMouseDown(Translate(e))
            AddHandler Grid.MouseUp, Sub(s, e) OnMouseUp(Translate(e))
            AddHandler Grid.MouseMove, Sub(s, e) OnMouseMove(Translate(e))
            AddHandler Grid.Click, Sub(s, e) OnClick(e)
            AddHandler Grid.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler Grid.DragEnter, Sub(s, e) If AllowDrop Then OnDragEnter(e)
            AddHandler Grid.DragOver, Sub(s, e) If AllowDrop Then OnDragOver(e)
            AddHandler Grid.DragDrop, Sub(s, e) If AllowDrop Then OnDragDrop(e)
            Grid.AllowDrop = True
        End Sub

        Protected Overrides Function CreateControlsInstance() As ControlCollection
            Return New GridControls(Me)
        End Function

        ''' <summary>
        ''' The grid's Controls, enumerated as a real grid's, which draws its rows and panels
        ''' itself: without the parts that the stand-in draws them with (what the program puts on
        ''' the grid stays; the index and Count still reach every part), so that a search of the
        ''' controls under a point (GetChildAtPoint) finds the grid itself over its rows.
        ''' </summary>
        Private Class GridControls
            Inherits ControlCollection

            Private ReadOnly _owner As GridControl

            Public Sub New(owner As GridControl)
                MyBase.New(owner)
                _owner = owner
            End Sub

            Public Overrides Function GetEnumerator() As IEnumerator
                Dim lst As New List(Of Control)
                For i = 0 To Count - 1
                    If Not _owner.IsOwnPart(Me(i)) Then lst.Add(Me(i))
                Next
                Return lst.GetEnumerator()
            End Function
        End Class

        Private Function Translate(e As MouseEventArgs) As MouseEventArgs
            Return New MouseEventArgs(e.Button, e.Clicks, e.X + Grid.Left, e.Y + Grid.Top, e.Delta)
        End Function

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                DefaultView?.OnDataSourceChanged()
                PerformLayout()
            End Set
        End Property

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                If _mainView Is value Then Return
                _mainView = value
                If value IsNot Nothing Then
                    If Not _views.Contains(value) Then _views.Add(value)
                    value.GridControl = Me
                End If
            End Set
        End Property

        ''' <summary>The view shown by the grid (the main view).</summary>
        Public ReadOnly Property DefaultView As ColumnView
            Get
                Return TryCast(_mainView, ColumnView)
            End Get
        End Property

        Public ReadOnly Property Views As ViewCollection
            Get
                Return _views
            End Get
        End Property

        Public ReadOnly Property ViewCollection As ViewCollection
            Get
                Return _views
            End Get
        End Property

        Public Property UseEmbeddedNavigator As Boolean
            Get
                Return _useNavigator
            End Get
            Set(value As Boolean)
                _useNavigator = value
                _navigator.Visible = value
                PerformLayout()
            End Set
        End Property

        Public ReadOnly Property EmbeddedNavigator As ControlNavigator
            Get
                Return _navigator
            End Get
        End Property

        ''' <summary>Printing goes through System.Drawing.Printing, always at hand.</summary>
        Public ReadOnly Property IsPrintingAvailable As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>One of the controls the stand-in draws the grid with (rows, bars, panels, navigator).</summary>
        Private Function IsOwnPart(c As Control) As Boolean
            Return c Is Grid OrElse c Is VBar OrElse c Is HBar OrElse c Is _navigator OrElse c Is GroupPanel OrElse c Is Footer OrElse c Is FilterPanel
        End Function

        ' Controls that the application puts on the grid (a side menu ...) stay above the rows.
        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If Not IsOwnPart(e.Control) Then e.Control.BringToFront()
        End Sub

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            If _initCount = 0 Then DefaultView?.RefreshColumns()
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            DefaultView?.CloseEditor()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not Grid.ContainsFocus Then Grid.Focus()
        End Sub

        ''' <summary>The grid has the focus while its rows (or the cell being edited) have it: the
        ''' real control is one window, and its parts here are the stand-in's own.</summary>
        Public Overrides ReadOnly Property Focused As Boolean
            Get
                Return MyBase.Focused OrElse Grid.ContainsFocus
            End Get
        End Property

        Friend Sub UpdateNavigator()
            If _useNavigator Then _navigator.UpdateText()
        End Sub

        ' Places the grid, the scroll bars and the navigator, and shows the bars only when needed.
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If Grid Is Nothing Then Return
            Dim w = ClientSize.Width
            Dim h = ClientSize.Height
            Dim navH = If(_useNavigator, _navigator.PreferredHeight, 0)
            Dim view = DefaultView
            Dim groupH = If(view IsNot Nothing AndAlso view.OptionsView.ShowGroupPanel, GroupPanel.PreferredHeight, 0)
            Dim footH = If(view IsNot Nothing AndAlso view.OptionsView.ShowFooter, Footer.PreferredHeight, 0)
            Dim filterH = If(view IsNot Nothing AndAlso view.IsFilterPanelShown, FilterPanel.PreferredHeight, 0)
            GroupPanel.Visible = groupH > 0
            Footer.Visible = footH > 0
            FilterPanel.Visible = filterH > 0
            h -= groupH + footH + filterH
            Dim vw = SystemInformation.VerticalScrollBarWidth
            Dim hh = SystemInformation.HorizontalScrollBarHeight
            Dim hMode = If(view Is Nothing, ScrollVisibility.Auto, view.HorzScrollVisibility)
            Dim rowsHeight = Grid.Rows.GetRowsHeight(DataGridViewElementStates.Visible) + If(Grid.ColumnHeadersVisible, Grid.ColumnHeadersHeight, 0)
            Dim colsWidth = Grid.Columns.GetColumnsWidth(DataGridViewElementStates.Visible) + If(Grid.RowHeadersVisible, Grid.RowHeadersWidth, 0)
            Dim needV = False, needH = False
            For pass = 1 To 2
                Dim availH = h - navH - If(needH, hh, 0)
                Dim availW = w - If(needV, vw, 0)
                needV = rowsHeight > availH
                needH = hMode = ScrollVisibility.Always OrElse (hMode = ScrollVisibility.Auto AndAlso Grid.AutoSizeColumnsMode <> DataGridViewAutoSizeColumnsMode.Fill AndAlso colsWidth > availW)
            Next
            Dim gw = Math.Max(0, w - If(needV, vw, 0))
            Dim gh = Math.Max(0, h - navH - If(needH, hh, 0))
            Grid.SetBounds(0, groupH, gw, gh)
            VBar.Visible = needV
            HBar.Visible = needH
            If needV Then VBar.SetBounds(gw, groupH, vw, gh)
            If groupH > 0 Then GroupPanel.SetBounds(0, 0, w, groupH)
            If footH > 0 Then Footer.SetBounds(0, groupH + gh, gw, footH)
            If needH Then HBar.SetBounds(0, groupH + gh + footH, gw, hh)
            If filterH > 0 Then FilterPanel.SetBounds(0, groupH + gh + footH + If(needH, hh, 0), w, filterH)
            If _useNavigator Then _navigator.SetBounds(0, h + groupH + footH + filterH - navH, w, navH)
            SyncScrollBars()
        End Sub

        ''' <summary>Brings the scroll bars in line with the grid's scroll position.</summary>
        Friend Sub SyncScrollBars()
            If _syncingBars Then Return
            _syncingBars = True
            Try
                Dim rows = Grid.Rows.GetRowCount(DataGridViewElementStates.Visible)
                Dim shown = Math.Max(1, Grid.DisplayedRowCount(False))
                VBar.Minimum = 0
                VBar.LargeChange = shown
                VBar.SmallChange = 1
                VBar.Maximum = Math.Max(0, rows - 1)
                Dim top = Math.Max(0, Grid.FirstDisplayedScrollingRowIndex)
                VBar.Value = Math.Min(top, Math.Max(0, VBar.Maximum))
                Dim cols = Grid.Columns.GetColumnsWidth(DataGridViewElementStates.Visible)
                Dim dataWidth = Math.Max(1, Grid.ClientSize.Width - If(Grid.RowHeadersVisible, Grid.RowHeadersWidth, 0))
                HBar.Minimum = 0
                HBar.LargeChange = dataWidth
                HBar.SmallChange = Math.Max(1, If(DefaultView Is Nothing, 1, DefaultView.HorzScrollStep) * 8)
                HBar.Maximum = Math.Max(0, cols - 1)
                HBar.Value = Math.Min(Math.Max(0, Grid.HorizontalScrollingOffset), HBar.Maximum)
            Catch ex As InvalidOperationException
            Catch ex As ArgumentException
            Finally
                _syncingBars = False
            End Try
        End Sub

        Private Sub VScrollChanged(sender As Object, e As EventArgs)
            If _syncingBars Then Return
            Dim rows = Grid.Rows.Count
            If rows = 0 Then Return
            Try
                Grid.FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(VBar.Value, rows - 1))
            Catch ex As InvalidOperationException
            Catch ex As ArgumentException
            End Try
        End Sub

        Private Sub HScrollChanged(sender As Object, e As EventArgs)
            If _syncingBars Then Return
            Try
                Dim dataWidth = Grid.ClientSize.Width - If(Grid.RowHeadersVisible, Grid.RowHeadersWidth, 0)
                Dim maxOffset = Math.Max(0, Grid.Columns.GetColumnsWidth(DataGridViewElementStates.Visible) - dataWidth)
                Grid.HorizontalScrollingOffset = Math.Max(0, Math.Min(HBar.Value, maxOffset))
            Catch ex As InvalidOperationException
            Catch ex As ArgumentException
            End Try
        End Sub

        Private Sub GridMouseWheel(sender As Object, e As MouseEventArgs)
            If Not VBar.Visible Then Return
            Dim lines = Math.Max(1, SystemInformation.MouseWheelScrollLines)
            Dim target = VBar.Value - Math.Sign(e.Delta) * lines
            Dim maxTop = Math.Max(0, VBar.Maximum - VBar.LargeChange + 1)
            VBar.Value = Math.Max(0, Math.Min(target, maxTop))
            Dim hme = TryCast(e, HandledMouseEventArgs)
            If hme IsNot Nothing Then hme.Handled = True
        End Sub
    End Class

End Namespace
