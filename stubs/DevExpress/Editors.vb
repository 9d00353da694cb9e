' Stand-in for DevExpress built on plain Windows Forms: forms, panels, buttons and data editors.
' Each type derives from the Windows Forms control it stands for.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Enum ScrollOrientation
        HorizontalScroll = 0
        VerticalScroll = 1
    End Enum

    Public Class XtraScrollEventArgs
        Inherits EventArgs

        Public Sub New(type As ScrollEventType, oldValue As Integer, newValue As Integer, scrollOrientation As ScrollOrientation)
            Me.NewValue = newValue
            Me.ScrollOrientation = scrollOrientation
        End Sub

        Public ReadOnly Property NewValue As Integer
        Public ReadOnly Property ScrollOrientation As ScrollOrientation
    End Class

    ''' <summary>
    ''' What every data editor offers (TextEdit and its descendants, CheckEdit); the grid's
    ''' ActiveEditor has this type.
    ''' </summary>
    Public Interface BaseEdit
        Inherits IDisposable
        Property EditValue As Object
        Property Text As String
        ReadOnly Property IsEditorActive As Boolean
        Sub SelectAll()
        Function Focus() As Boolean
    End Interface

    ''' <summary>Implemented by the grid view that hosts an in-place editor.</summary>
    Friend Interface IInplaceEditorHost
        Sub OnEditorKeyDown(editor As BaseEdit, e As KeyEventArgs)
        Sub OnEditorLeave(editor As BaseEdit)
    End Interface

    Public Class FormIconOptions
        Private ReadOnly _form As Form

        Friend Sub New(form As Form)
            _form = form
        End Sub

        Public Property Icon As Icon
            Get
                Return _form.Icon
            End Get
            Set(value As Icon)
                _form.Icon = value
            End Set
        End Property
    End Class

    Public Class XtraForm
        Inherits Form

        Private ReadOnly _icon As FormIconOptions

        Public Sub New()
            _icon = New FormIconOptions(Me)
        End Sub

        Public ReadOnly Property IconOptions As FormIconOptions
            Get
                Return _icon
            End Get
        End Property
    End Class

    Public Class XtraUserControl
        Inherits UserControl
    End Class

    ''' <summary>Panel with a DevExpress-style border setting and an appearance.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Shadows Event Scroll As EventHandler(Of XtraScrollEventArgs)

        Private _border As BorderStyles = BorderStyles.Default
        Private ReadOnly _appearance As New AppearanceObject
        Private ReadOnly _lookAndFeel As New UserLookAndFeel

        Public Sub New()
            MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            AddHandler _appearance.Changed, Sub() _appearance.ApplyTo(Me)
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value
                MyBase.BorderStyle = If(value = BorderStyles.NoBorder, Windows.Forms.BorderStyle.None,
                                        If(value = BorderStyles.Style3D, Windows.Forms.BorderStyle.Fixed3D, Windows.Forms.BorderStyle.FixedSingle))
            End Set
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            Dim orientation = If(se.ScrollOrientation = Windows.Forms.ScrollOrientation.HorizontalScroll,
                                 ScrollOrientation.HorizontalScroll, ScrollOrientation.VerticalScroll)
            RaiseEvent Scroll(Me, New XtraScrollEventArgs(se.Type, se.OldValue, se.NewValue, orientation))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>Panel with a caption bar at the top; children are laid out below the caption.</summary>
    Public Class GroupControl
        Inherits PanelControl

        Private _showCaption As Boolean = True

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property ShowCaption As Boolean
            Get
                Return _showCaption
            End Get
            Set(value As Boolean)
                _showCaption = value
                PerformLayout()
                Invalidate()
            End Set
        End Property

        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return If(_showCaption, Font.Height + 6, 0)
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r = MyBase.DisplayRectangle
                Dim h = CaptionHeight
                Return New Rectangle(r.X, r.Y + h, r.Width, Math.Max(0, r.Height - h))
            End Get
        End Property

        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not _showCaption Then Return
            Dim r As New Rectangle(0, 0, ClientSize.Width, CaptionHeight)
            Using b As New SolidBrush(ControlPaint.Dark(SystemColors.Control, 0.05F))
                e.Graphics.FillRectangle(b, r)
            End Using
            TextRenderer.DrawText(e.Graphics, Text, Font, New Rectangle(4, 0, r.Width - 8, r.Height), ForeColor,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Sub
    End Class

    Public Enum ImageLocation
        [Default] = 0
        MiddleLeft = 1
        MiddleCenter = 2
        MiddleRight = 3
        TopCenter = 4
        BottomCenter = 5
    End Enum

    ''' <summary>Push button; usable as a form's AcceptButton or CancelButton.</summary>
    Public Class SimpleButton
        Inherits Button

        Private ReadOnly _appearance As New AppearanceObject
        Private ReadOnly _lookAndFeel As New UserLookAndFeel
        Private _border As BorderStyles = BorderStyles.Default
        Private _imageLocation As ImageLocation = ImageLocation.Default

        Public Sub New()
            AddHandler _appearance.Changed, Sub() _appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Public Property BorderStyle As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value
                FlatStyle = If(value = BorderStyles.NoBorder OrElse value = BorderStyles.Flat OrElse value = BorderStyles.UltraFlat OrElse value = BorderStyles.HotFlat,
                               FlatStyle.Flat, FlatStyle.Standard)
                If value = BorderStyles.NoBorder Then FlatAppearance.BorderSize = 0
            End Set
        End Property

        Public Property ButtonStyle As BorderStyles
            Get
                Return BorderStyle
            End Get
            Set(value As BorderStyles)
                BorderStyle = value
            End Set
        End Property

        Public Property ImageLocation As ImageLocation
            Get
                Return _imageLocation
            End Get
            Set(value As ImageLocation)
                _imageLocation = value
                Select Case value
                    Case ImageLocation.TopCenter
                        ImageAlign = ContentAlignment.TopCenter
                        TextImageRelation = TextImageRelation.ImageAboveText
                    Case ImageLocation.BottomCenter
                        ImageAlign = ContentAlignment.BottomCenter
                        TextImageRelation = TextImageRelation.TextAboveImage
                    Case ImageLocation.MiddleRight
                        ImageAlign = ContentAlignment.MiddleRight
                        TextImageRelation = TextImageRelation.TextBeforeImage
                    Case ImageLocation.MiddleCenter
                        ImageAlign = ContentAlignment.MiddleCenter
                        TextImageRelation = TextImageRelation.Overlay
                    Case Else
                        ImageAlign = ContentAlignment.MiddleLeft
                        TextImageRelation = TextImageRelation.ImageBeforeText
                End Select
            End Set
        End Property
    End Class

    ''' <summary>Single-line text editor.</summary>
    Public Class TextEdit
        Inherits TextBox
        Implements BaseEdit

        Friend _props As RepositoryItemTextEdit
        Friend Host As IInplaceEditorHost
        Private _oldEditValue As Object
        Private _lastText As String = ""
        Private _inTextChange As Boolean

        Public Sub New()
            AssignRepository(CreateRepositoryItem())
        End Sub

        Friend Overridable Function CreateRepositoryItem() As RepositoryItemTextEdit
            Return New RepositoryItemTextEdit
        End Function

        ''' <summary>Makes the editor use (and raise the events of) the given settings.</summary>
        Friend Sub AssignRepository(item As RepositoryItem)
            If _props IsNot Nothing Then RemoveHandler _props.PropertiesChanged, AddressOf PropertiesChanged
            _props = DirectCast(item, RepositoryItemTextEdit)
            AddHandler _props.PropertiesChanged, AddressOf PropertiesChanged
            ApplyProperties()
        End Sub

        Private Sub PropertiesChanged(sender As Object, e As EventArgs)
            ApplyProperties()
        End Sub

        Friend Overridable Sub ApplyProperties()
            MaxLength = If(_props.MaxLength > 0, _props.MaxLength, 32767)
            If Not _props.AutoHeight Then AutoSize = False
            _props.Appearance.ApplyTo(Me)
            Select Case _props.Appearance.TextOptions.HAlignment
                Case HorzAlignment.Center : TextAlign = HorizontalAlignment.Center
                Case HorzAlignment.Far : TextAlign = HorizontalAlignment.Right
                Case HorzAlignment.Near : TextAlign = HorizontalAlignment.Left
            End Select
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _props
            End Get
        End Property

        Public Overridable Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return Text
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Text = ""
                ElseIf TypeOf value Is IFormattable AndAlso _props.EditFormat.FormatString <> "" Then
                    Text = DirectCast(value, IFormattable).ToString(_props.EditFormat.FormatString, Nothing)
                Else
                    Text = value.ToString()
                End If
            End Set
        End Property

        ''' <summary>The value the editor held when editing started.</summary>
        Public ReadOnly Property OldEditValue As Object
            Get
                Return _oldEditValue
            End Get
        End Property

        Friend Sub BeginInplaceEdit(value As Object)
            EditValue = value
            _oldEditValue = EditValue
            _lastText = Text
        End Sub

        Public ReadOnly Property IsEditorActive As Boolean Implements BaseEdit.IsEditorActive
            Get
                Return ContainsFocus
            End Get
        End Property

        Private Property BaseEdit_Text As String Implements BaseEdit.Text
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Private Sub BaseEdit_SelectAll() Implements BaseEdit.SelectAll
            SelectAll()
        End Sub

        Private Function BaseEdit_Focus() As Boolean Implements BaseEdit.Focus
            Return Focus()
        End Function

        ' Inside a grid, Enter, Escape and the vertical arrows go to the grid view.
        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            If Host IsNot Nothing Then
                Select Case keyData And Keys.KeyCode
                    Case Keys.Enter, Keys.Escape, Keys.Up, Keys.Down
                        Return True
                End Select
            End If
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If Not _inTextChange Then
                Dim args As New ChangingEventArgs(_lastText, Text)
                _props.RaiseEditValueChanging(Me, args)
                If args.Cancel Then
                    _inTextChange = True
                    Text = _lastText
                    _inTextChange = False
                    Return
                End If
            End If
            _lastText = Text
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled Then _props.RaiseKeyDown(Me, e)
            If Not e.Handled AndAlso Host IsNot Nothing Then Host.OnEditorKeyDown(Me, e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled Then _props.RaiseKeyPress(Me, e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If Not e.Handled Then _props.RaiseKeyUp(Me, e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            _props.RaiseClick(Me, e)
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            MyBase.OnEnter(e)
            _props.RaiseEnter(Me, e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _props.RaiseMouseUp(Me, e)
        End Sub

        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            MyBase.OnValidating(e)
            _props.RaiseValidating(Me, e)
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            If Host IsNot Nothing Then Host.OnEditorLeave(Me)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Right AndAlso _props.ContextMenuStrip IsNot Nothing Then
                _props.ContextMenuStrip.Show(Me, e.Location)
            ElseIf e.Button = MouseButtons.Right AndAlso _props.ContextMenu IsNot Nothing AndAlso _props.ContextMenu.MenuItems.Count > 0 Then
                _props.ContextMenu.Show(Me, e.Location)
            End If
        End Sub
    End Class

    ''' <summary>Text editor with buttons at its right edge.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        ' Created on first use: the base constructor applies the properties before this class's
        ' fields are initialised.
        Private _buttonHost As List(Of Button)

        Friend Overrides Function CreateRepositoryItem() As RepositoryItemTextEdit
            Return New RepositoryItemButtonEdit
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(_props, RepositoryItemButtonEdit)
            End Get
        End Property

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            Dim p = TryCast(_props, RepositoryItemButtonEdit)
            If p Is Nothing Then Return
            Me.ReadOnly = (p.TextEditStyle <> TextEditStyles.Standard)
            If Me.ReadOnly Then BackColor = If(p.Appearance.BackColor.IsEmpty, SystemColors.Window, p.Appearance.BackColor)
            If _buttonHost Is Nothing Then _buttonHost = New List(Of Button)
            For Each b In _buttonHost
                Controls.Remove(b)
                b.Dispose()
            Next
            _buttonHost.Clear()
            For i = p.Buttons.Count - 1 To 0 Step -1
                Dim eb = p.Buttons(i)
                If Not eb.Visible Then Continue For
                Dim btn As New EditorButtonControl With {
                    .Dock = DockStyle.Right,
                    .Width = If(eb.Width > 0, eb.Width, 16),
                    .TabStop = False,
                    .Cursor = Cursors.Default,
                    .Tag = eb}
                AddHandler btn.Click, AddressOf EditorButtonClick
                _buttonHost.Add(btn)
                Controls.Add(btn)
            Next
        End Sub

        Private Sub EditorButtonClick(sender As Object, e As EventArgs)
            Dim eb = DirectCast(DirectCast(sender, Button).Tag, EditorButton)
            OnEditorButtonClick(eb)
        End Sub

        Friend Overridable Sub OnEditorButtonClick(button As EditorButton)
            Focus()
            Properties.RaiseButtonClick(Me, New ButtonPressedEventArgs(button))
        End Sub
    End Class

    ''' <summary>A button of a ButtonEdit, drawn as a combo arrow or as "...".</summary>
    Friend Class EditorButtonControl
        Inherits Button

        Private _pressed As Boolean

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            _pressed = True
            Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            _pressed = False
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim state = If(_pressed, ButtonState.Pushed, ButtonState.Normal)
            Dim eb = TryCast(Tag, EditorButton)
            If eb IsNot Nothing AndAlso eb.Kind = ButtonPredefines.Combo Then
                ControlPaint.DrawComboButton(e.Graphics, ClientRectangle, state)
            Else
                ControlPaint.DrawButton(e.Graphics, ClientRectangle, state)
                TextRenderer.DrawText(e.Graphics, "...", Font, ClientRectangle, SystemColors.ControlText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            End If
        End Sub
    End Class

    ''' <summary>Multi-line text editor.</summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            WordWrap = True
            ScrollBars = Windows.Forms.ScrollBars.Vertical
        End Sub

        Friend Overrides Function CreateRepositoryItem() As RepositoryItemTextEdit
            Return New RepositoryItemMemoEdit
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(_props, RepositoryItemMemoEdit)
            End Get
        End Property
    End Class

    ''' <summary>Date editor: a text box holding a date, with a calendar popup.</summary>
    Public Class DateEdit
        Inherits TextEdit

        Public Event DateTimeChanged As EventHandler

        Private _lastDate As Date?
        Private _popup As ToolStripDropDown

        Friend Overrides Function CreateRepositoryItem() As RepositoryItemTextEdit
            Return New RepositoryItemDateEdit
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemDateEdit
            Get
                Return DirectCast(_props, RepositoryItemDateEdit)
            End Get
        End Property

        ''' <summary>The date shown; DateTime.MinValue when the text is not a date.</summary>
        Public Property DateTime As Date
            Get
                Dim d As Date
                If Date.TryParse(Text, d) Then Return d
                Return Date.MinValue
            End Get
            Set(value As Date)
                Text = If(_props.DisplayFormat.FormatString <> "", value.ToString(_props.DisplayFormat.FormatString), value.ToShortDateString())
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Dim d As Date
                If Date.TryParse(Text, d) Then Return d
                Return Nothing
            End Get
            Set(value As Object)
                If TypeOf value Is Date Then
                    DateTime = DirectCast(value, Date)
                Else
                    MyBase.EditValue = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Dim d As Date
            Dim current As Date? = If(Date.TryParse(Text, d), d, CType(Nothing, Date?))
            If Not Nullable.Equals(current, _lastDate) Then
                _lastDate = current
                RaiseEvent DateTimeChanged(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>Opens the calendar below the editor.</summary>
        Public Sub ShowPopup()
            If _popup IsNot Nothing Then _popup.Close()
            Dim cal As New MonthCalendar With {.MaxSelectionCount = 1}
            If Properties.AppearanceDropDown.FontIsSet Then cal.Font = Properties.AppearanceDropDown.Font
            Dim d As Date
            If Date.TryParse(Text, d) AndAlso d >= cal.MinDate AndAlso d <= cal.MaxDate Then cal.SetDate(d)
            Dim host As New ToolStripControlHost(cal) With {.Margin = Padding.Empty, .Padding = Padding.Empty, .AutoSize = True}
            _popup = New ToolStripDropDown With {.Padding = Padding.Empty}
            _popup.Items.Add(host)
            AddHandler cal.DateSelected, Sub(s, ev)
                                             DateTime = ev.Start
                                             _popup.Close()
                                         End Sub
            _popup.Show(PointToScreen(New Point(0, Height)))
            cal.Focus()
        End Sub
    End Class

    ''' <summary>The drop-down list of a ComboBoxEdit.</summary>
    Public Class PopupListBoxForm
        Inherits ToolStripDropDown

        Private ReadOnly _list As New ListBox With {.BorderStyle = Windows.Forms.BorderStyle.None, .IntegralHeight = False, .DrawMode = DrawMode.OwnerDrawFixed}
        Private ReadOnly _host As ToolStripControlHost

        Friend Sub New()
            AutoSize = False
            Padding = New Padding(1)
            _host = New ToolStripControlHost(_list) With {.AutoSize = False, .Margin = Padding.Empty, .Padding = Padding.Empty}
            Items.Add(_host)
            AddHandler _list.DrawItem, AddressOf DrawListItem
        End Sub

        Public ReadOnly Property ListBox As ListBox
            Get
                Return _list
            End Get
        End Property

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            _host.Size = New Size(Math.Max(0, ClientSize.Width - 2), Math.Max(0, ClientSize.Height - 2))
        End Sub

        Private Sub DrawListItem(sender As Object, e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < _list.Items.Count Then
                TextRenderer.DrawText(e.Graphics, _list.GetItemText(_list.Items(e.Index)), e.Font, e.Bounds, e.ForeColor,
                                      TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            End If
            e.DrawFocusRectangle()
        End Sub
    End Class

    ''' <summary>Combo box: a button editor whose button opens a list of Properties.Items.</summary>
    Public Class ComboBoxEdit
        Inherits ButtonEdit

        Public Event Popup As EventHandler
        Public Event SelectedIndexChanged As EventHandler
        Public Event SelectedValueChanged As EventHandler

        Private _popup As PopupListBoxForm
        Private _selectedIndex As Integer = -1
        Private _settingText As Boolean

        Friend Overrides Function CreateRepositoryItem() As RepositoryItemTextEdit
            Return New RepositoryItemComboBox
        End Function

        Public Shadows ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return DirectCast(_props, RepositoryItemComboBox)
            End Get
        End Property

        Public ReadOnly Property PopupForm As PopupListBoxForm
            Get
                If _popup Is Nothing OrElse _popup.IsDisposed Then
                    _popup = New PopupListBoxForm
                    AddHandler _popup.ListBox.MouseClick, AddressOf PopupListClick
                    AddHandler _popup.ListBox.KeyDown, AddressOf PopupListKeyDown
                End If
                Return _popup
            End Get
        End Property

        Public ReadOnly Property IsPopupOpen As Boolean
            Get
                Return _popup IsNot Nothing AndAlso Not _popup.IsDisposed AndAlso _popup.Visible
            End Get
        End Property

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= Properties.Items.Count Then value = -1
                _settingText = True
                Text = If(value >= 0, If(Properties.Items(value)?.ToString(), ""), "")
                _settingText = False
                SetSelectedIndex(value)
            End Set
        End Property

        Private Sub SetSelectedIndex(value As Integer)
            If value = _selectedIndex Then Return
            _selectedIndex = value
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If _settingText Then Return
            Dim idx = -1
            For i = 0 To Properties.Items.Count - 1
                If String.Equals(If(Properties.Items(i)?.ToString(), ""), Text, StringComparison.CurrentCultureIgnoreCase) Then idx = i : Exit For
            Next
            SetSelectedIndex(idx)
        End Sub

        Friend Overrides Sub OnEditorButtonClick(button As EditorButton)
            MyBase.OnEditorButtonClick(button)
            If button.Kind = ButtonPredefines.Combo Then
                If IsPopupOpen Then ClosePopup() Else ShowPopup()
            End If
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button = MouseButtons.Left AndAlso Me.ReadOnly AndAlso Not IsPopupOpen Then ShowPopup()
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            If (e.KeyCode = Keys.Down AndAlso e.Alt) OrElse e.KeyCode = Keys.F4 Then
                ShowPopup()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Down AndAlso Not e.Alt AndAlso Properties.Items.Count > 0 Then
                SelectedIndex = Math.Min(Properties.Items.Count - 1, _selectedIndex + 1)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Up AndAlso Not e.Alt AndAlso Properties.Items.Count > 0 Then
                SelectedIndex = Math.Max(0, _selectedIndex - 1)
                e.Handled = True
            End If
        End Sub

        ''' <summary>Opens the list under the editor, then raises Popup.</summary>
        Public Sub ShowPopup()
            Dim form = PopupForm
            Dim list = form.ListBox
            list.Font = Font
            list.ItemHeight = If(Properties.DropDownItemHeight > 0, Properties.DropDownItemHeight, list.Font.Height + 2)
            list.DataSource = Nothing
            If Properties.Sorted Then
                Dim sorted = Properties.Items.OrderBy(Function(o) If(o?.ToString(), ""), StringComparer.CurrentCulture).ToList()
                Properties.Items.Clear()
                For Each o In sorted
                    Properties.Items.Add(o)
                Next
            End If
            ' The drop-down has no parent to take a BindingContext from, and a list bound without one
            ' shows no items.
            list.BindingContext = New BindingContext
            list.DataSource = Properties.Items
            If _selectedIndex >= 0 AndAlso _selectedIndex < list.Items.Count Then list.SelectedIndex = _selectedIndex
            Dim rows = Math.Max(1, Math.Min(Math.Max(Properties.DropDownRows, 1), Math.Max(Properties.Items.Count, 1)))
            form.Size = New Size(Width, rows * list.ItemHeight + 4)
            form.Show(PointToScreen(New Point(0, Height)))
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub

        Public Sub ClosePopup()
            If IsPopupOpen Then _popup.Close()
        End Sub

        Private Sub CommitPopupSelection()
            Dim idx = _popup.ListBox.SelectedIndex
            ClosePopup()
            If idx >= 0 Then SelectedIndex = idx
            Focus()
        End Sub

        Private Sub PopupListClick(sender As Object, e As MouseEventArgs)
            CommitPopupSelection()
        End Sub

        Private Sub PopupListKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                CommitPopupSelection()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                ClosePopup()
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _popup IsNot Nothing Then _popup.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Check box; with pictures set (UserDefined/Style14-16) it draws them instead of the box.</summary>
    Public Class CheckEdit
        Inherits CheckBox
        Implements BaseEdit

        Friend _props As RepositoryItemCheckEdit
        Friend Host As IInplaceEditorHost

        Public Sub New()
            AssignRepository(New RepositoryItemCheckEdit)
        End Sub

        Friend Sub AssignRepository(item As RepositoryItem)
            If _props IsNot Nothing Then RemoveHandler _props.PropertiesChanged, AddressOf PropertiesChanged
            _props = DirectCast(item, RepositoryItemCheckEdit)
            AddHandler _props.PropertiesChanged, AddressOf PropertiesChanged
            ApplyProperties()
        End Sub

        Private Sub PropertiesChanged(sender As Object, e As EventArgs)
            ApplyProperties()
        End Sub

        Private Sub ApplyProperties()
            If _props.Caption <> "" Then Text = _props.Caption
            _props.Appearance.ApplyTo(Me)
            If _props.Appearance.Options.UseTextOptions OrElse _props.Appearance.TextOptions.HAlignment <> HorzAlignment.Default Then
                TextAlign = _props.Appearance.ContentAlignment()
            End If
            If Not _props.AutoHeight Then AutoSize = False
            Invalidate()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return _props
            End Get
        End Property

        Private ReadOnly Property UsesPictures As Boolean
            Get
                Return _props.PictureChecked IsNot Nothing AndAlso _props.PictureUnchecked IsNot Nothing AndAlso _props.CheckStyle <> CheckStyles.Standard
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            If Not UsesPictures Then
                MyBase.OnPaint(e)
                Return
            End If
            If BackColor.A < 255 Then
                ButtonRenderer.DrawParentBackground(e.Graphics, ClientRectangle, Me)
            Else
                e.Graphics.Clear(BackColor)
            End If
            Dim img = If(Checked, _props.PictureChecked, _props.PictureUnchecked)
            Dim side = Math.Min(ClientSize.Height - 2, Math.Max(img.Height, 1))
            If side < 1 Then side = ClientSize.Height
            Dim imgRect As New Rectangle(1, (ClientSize.Height - side) \ 2, side, side)
            e.Graphics.DrawImage(img, imgRect)
            Dim textRect As New Rectangle(imgRect.Right + 4, 0, Math.Max(0, ClientSize.Width - imgRect.Right - 4), ClientSize.Height)
            TextRenderer.DrawText(e.Graphics, Text, Font, textRect, If(Enabled, ForeColor, SystemColors.GrayText),
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(e.Graphics, textRect)
        End Sub

        Public Property EditValue As Object Implements BaseEdit.EditValue
            Get
                Return If(Checked, _props.ValueChecked, _props.ValueUnchecked)
            End Get
            Set(value As Object)
                Checked = _props.IsCheckedValue(value)
            End Set
        End Property

        Public ReadOnly Property IsEditorActive As Boolean Implements BaseEdit.IsEditorActive
            Get
                Return ContainsFocus
            End Get
        End Property

        Private Property BaseEdit_Text As String Implements BaseEdit.Text
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property

        Private Sub BaseEdit_SelectAll() Implements BaseEdit.SelectAll
        End Sub

        Private Function BaseEdit_Focus() As Boolean Implements BaseEdit.Focus
            Return Focus()
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Not e.Handled Then _props.RaiseKeyDown(Me, e)
            If Not e.Handled AndAlso Host IsNot Nothing Then Host.OnEditorKeyDown(Me, e)
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled Then _props.RaiseKeyPress(Me, e)
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            _props.RaiseClick(Me, e)
        End Sub

        Protected Overrides Sub OnEnter(e As EventArgs)
            MyBase.OnEnter(e)
            _props.RaiseEnter(Me, e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _props.RaiseMouseUp(Me, e)
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            MyBase.OnLeave(e)
            If Host IsNot Nothing Then Host.OnEditorLeave(Me)
        End Sub
    End Class

    Public Class ListBoxControl
        Inherits ListBox
    End Class

    ''' <summary>Checked list; the picture settings are kept for the grid's filter popup.</summary>
    Public Class CheckedListBoxControl
        Inherits CheckedListBox

        Public Property PictureChecked As Image
        Public Property PictureUnchecked As Image
        Public Property CheckStyle As CheckStyles = CheckStyles.Standard
    End Class

    ''' <summary>Picture box whose sizing and border come from Properties.</summary>
    Public Class PictureEdit
        Inherits PictureBox

        Private ReadOnly _props As New RepositoryItemPictureEdit

        Public Sub New()
            AddHandler _props.PropertiesChanged, AddressOf PropertiesChanged
            PropertiesChanged(Nothing, EventArgs.Empty)
            ' An editor: it takes the focus (a click gives it), so it has Enter and Leave.
            SetStyle(ControlStyles.Selectable, True)
            TabStop = True
        End Sub

        Public ReadOnly Property Properties As RepositoryItemPictureEdit
            Get
                Return _props
            End Get
        End Property

        Private Sub PropertiesChanged(sender As Object, e As EventArgs)
            Select Case _props.SizeMode
                Case PictureSizeMode.Stretch : SizeMode = PictureBoxSizeMode.StretchImage
                Case PictureSizeMode.Zoom : SizeMode = PictureBoxSizeMode.Zoom
                Case Else : SizeMode = PictureBoxSizeMode.Normal
            End Select
            BorderStyle = If(_props.BorderStyle = BorderStyles.NoBorder, Windows.Forms.BorderStyle.None,
                             If(_props.BorderStyle = BorderStyles.Style3D, Windows.Forms.BorderStyle.Fixed3D, Windows.Forms.BorderStyle.FixedSingle))
            _props.Appearance.ApplyTo(Me)
        End Sub
    End Class

End Namespace
