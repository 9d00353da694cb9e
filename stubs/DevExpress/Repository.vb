' Stand-in for DevExpress built on plain Windows Forms: editor settings ("repository items"), the
' editor enums and event arguments. A repository item holds the settings of an editor and raises the
' editor's events with the editor as sender, so one item can serve every in-place editor of a grid
' column.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Enum ButtonPredefines
        Ellipsis = 0
        Combo = 1
    End Enum

    Public Enum CheckStyles
        Standard = 0
        UserDefined = 1
        Style14 = 14
        Style15 = 15
        Style16 = 16
    End Enum

    Public Enum PictureSizeMode
        Clip = 0
        Stretch = 1
        Zoom = 2
    End Enum

    Public Enum ExceptionMode
        DisplayError = 0
        Ignore = 1
        NoAction = 2
        ThrowException = 3
    End Enum

    ''' <summary>A button shown at the right edge of a ButtonEdit.</summary>
    Public Class EditorButton
        Friend Event Changed As EventHandler
        Private _kind As ButtonPredefines = ButtonPredefines.Ellipsis
        Private _width As Integer = -1
        Private _visible As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(kind As ButtonPredefines)
            _kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
            Get
                Return _kind
            End Get
            Set(value As ButtonPredefines)
                _kind = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Width in pixels; -1 uses the default of 16.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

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

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)
        Friend Event Changed As EventHandler

        ' The button every new editor starts with, and the settings that own the collection.
        Friend DefaultButton As EditorButton
        Friend Owner As Repository.RepositoryItem

        ''' <summary>
        ''' Adds buttons. Buttons added while the settings are being initialised (designer code)
        ''' replace the default button.
        ''' </summary>
        Public Sub AddRange(buttons As EditorButton())
            If Owner IsNot Nothing AndAlso Owner.IsInitializing AndAlso Count = 1 AndAlso Items(0) Is DefaultButton Then RemoveAt(0)
            For Each b In buttons
                Add(b)
            Next
        End Sub

        Private Sub ButtonChanged(sender As Object, e As EventArgs)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As EditorButton)
            MyBase.InsertItem(index, item)
            AddHandler item.Changed, AddressOf ButtonChanged
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            RemoveHandler Items(index).Changed, AddressOf ButtonChanged
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each b In Me
                RemoveHandler b.Changed, AddressOf ButtonChanged
            Next
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>Items of a combo box; also the DataSource of its popup list.</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)
        Friend Event Changed As EventHandler

        Public Sub AddRange(items As Object())
            For Each i In items
                Add(i)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As Object)
            MyBase.SetItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ChangingEventArgs
        Inherits CancelEventArgs

        Public Sub New(oldValue As Object, newValue As Object)
            Me.NewValue = newValue
        End Sub

        Public Property NewValue As Object
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Class ClosedEventArgs
        Inherits EventArgs
    End Class

    Public Class InvalidValueExceptionEventArgs
        Inherits EventArgs

        Public Sub New(errorText As String, value As Object)
            Me.ErrorText = errorText
            Me.Value = value
        End Sub

        Public Property ErrorText As String
        Public ReadOnly Property Value As Object
        Public Property ExceptionMode As ExceptionMode = ExceptionMode.DisplayError
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' Settings and events shared by every editor built from this item. The editors raise these
    ''' events with themselves as sender.
    ''' </summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Event Click As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event Enter As EventHandler
        Public Event MouseUp As MouseEventHandler
        Public Event Validating As CancelEventHandler
        Public Event EditValueChanging As EventHandler(Of ChangingEventArgs)
        Friend Event PropertiesChanged As EventHandler

        Private ReadOnly _appearance As New AppearanceObject
        Private ReadOnly _display As New FormatInfo
        Private ReadOnly _edit As New FormatInfo
        Private _autoHeight As Boolean = True
        Private _initCount As Integer

        Public Sub New()
            AddHandler _appearance.Changed, Sub() OnPropertiesChanged()
            AddHandler _display.Changed, Sub() OnPropertiesChanged()
        End Sub

        ''' <summary>How values are shown (in grid cells).</summary>
        Public ReadOnly Property DisplayFormat As FormatInfo
            Get
                Return _display
            End Get
        End Property

        ''' <summary>How values are written into the editor for editing.</summary>
        Public ReadOnly Property EditFormat As FormatInfo
            Get
                Return _edit
            End Get
        End Property

        Public ReadOnly Property Appearance As AppearanceObject
            Get
                Return _appearance
            End Get
        End Property

        Public Property AutoHeight As Boolean
            Get
                Return _autoHeight
            End Get
            Set(value As Boolean)
                _autoHeight = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ContextMenu As ContextMenu
        Public Property ContextMenuStrip As ContextMenuStrip

        Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Friend Sub OnPropertiesChanged()
            If _initCount = 0 Then RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Creates a new editor that uses this item's settings and events.</summary>
        Friend Overridable Function CreateEditor() As BaseEdit
            Dim ed As New TextEdit
            ed.AssignRepository(Me)
            Return ed
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            OnPropertiesChanged()
        End Sub

        Friend Sub RaiseClick(sender As Object, e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub

        Friend Sub RaiseKeyDown(sender As Object, e As KeyEventArgs)
            RaiseEvent KeyDown(sender, e)
        End Sub

        Friend Sub RaiseKeyPress(sender As Object, e As KeyPressEventArgs)
            RaiseEvent KeyPress(sender, e)
        End Sub

        Friend Sub RaiseKeyUp(sender As Object, e As KeyEventArgs)
            RaiseEvent KeyUp(sender, e)
        End Sub

        Friend Sub RaiseEnter(sender As Object, e As EventArgs)
            RaiseEvent Enter(sender, e)
        End Sub

        Friend Sub RaiseMouseUp(sender As Object, e As MouseEventArgs)
            RaiseEvent MouseUp(sender, e)
        End Sub

        Friend Sub RaiseValidating(sender As Object, e As CancelEventArgs)
            RaiseEvent Validating(sender, e)
        End Sub

        Friend Sub RaiseEditValueChanging(sender As Object, e As ChangingEventArgs)
            RaiseEvent EditValueChanging(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private _maxLength As Integer

        ''' <summary>0 means no limit.</summary>
        Public Property MaxLength As Integer
            Get
                Return _maxLength
            End Get
            Set(value As Integer)
                _maxLength = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public Event ButtonClick As EventHandler(Of ButtonPressedEventArgs)

        Private ReadOnly _buttons As New EditorButtonCollection
        Private _style As TextEditStyles = TextEditStyles.Standard

        Public Sub New()
            _buttons.DefaultButton = New EditorButton(DefaultButtonKind)
            _buttons.Owner = Me
            _buttons.Add(_buttons.DefaultButton)
            AddHandler _buttons.Changed, Sub() OnPropertiesChanged()
        End Sub

        Protected Overridable ReadOnly Property DefaultButtonKind As ButtonPredefines
            Get
                Return ButtonPredefines.Ellipsis
            End Get
        End Property

        Public ReadOnly Property Buttons As EditorButtonCollection
            Get
                Return _buttons
            End Get
        End Property

        Public Property TextEditStyle As TextEditStyles
            Get
                Return _style
            End Get
            Set(value As TextEditStyles)
                _style = value
                OnPropertiesChanged()
            End Set
        End Property

        Friend Sub RaiseButtonClick(sender As Object, e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(sender, e)
        End Sub

        Friend Overrides Function CreateEditor() As BaseEdit
            Dim ed As New ButtonEdit
            ed.AssignRepository(Me)
            Return ed
        End Function
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Friend Overrides Function CreateEditor() As BaseEdit
            Dim ed As New MemoEdit
            ed.AssignRepository(Me)
            Return ed
        End Function
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly _items As New ComboBoxItemCollection
        Private _rows As Integer = 7
        Private _sorted As Boolean

        ''' <summary>Height of the items in the popup list; 0 uses the font height.</summary>
        Public Property DropDownItemHeight As Integer

        Protected Overrides ReadOnly Property DefaultButtonKind As ButtonPredefines
            Get
                Return ButtonPredefines.Combo
            End Get
        End Property

        Public ReadOnly Property Items As ComboBoxItemCollection
            Get
                Return _items
            End Get
        End Property

        Public Property DropDownRows As Integer
            Get
                Return _rows
            End Get
            Set(value As Integer)
                _rows = value
            End Set
        End Property

        ''' <summary>When True the popup lists the items in alphabetical order.</summary>
        Public Property Sorted As Boolean
            Get
                Return _sorted
            End Get
            Set(value As Boolean)
                _sorted = value
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Dim ed As New ComboBoxEdit
            ed.AssignRepository(Me)
            Return ed
        End Function
    End Class

    ''' <summary>Settings of the checked drop-down used by the grid's column filter popup.</summary>
    Public Class RepositoryItemCheckedComboBoxEdit
        Inherits RepositoryItemButtonEdit

        Public Event Popup As EventHandler
        Public Event Closed As EventHandler(Of ClosedEventArgs)

        Friend Sub RaisePopup(sender As Object, e As EventArgs)
            RaiseEvent Popup(sender, e)
        End Sub

        Friend Sub RaiseClosed(sender As Object, e As ClosedEventArgs)
            RaiseEvent Closed(sender, e)
        End Sub
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemTextEdit

        Private ReadOnly _dropDown As New AppearanceObject
        Private ReadOnly _dropDownHeader As New AppearanceObject

        ''' <summary>Appearance of the calendar popup.</summary>
        Public ReadOnly Property AppearanceDropDown As AppearanceObject
            Get
                Return _dropDown
            End Get
        End Property

        Public ReadOnly Property AppearanceDropDownHeader As AppearanceObject
            Get
                Return _dropDownHeader
            End Get
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Dim ed As New DateEdit
            ed.AssignRepository(Me)
            Return ed
        End Function
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""
        Private _style As CheckStyles = CheckStyles.Standard
        Private _checked, _unchecked As Image
        Private _valueChecked As Object = True
        Private _valueUnchecked As Object = False

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property

        Public Property CheckStyle As CheckStyles
            Get
                Return _style
            End Get
            Set(value As CheckStyles)
                _style = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property PictureChecked As Image
            Get
                Return _checked
            End Get
            Set(value As Image)
                _checked = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property PictureUnchecked As Image
            Get
                Return _unchecked
            End Get
            Set(value As Image)
                _unchecked = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>The value an editor stores when checked (a grid cell holds this value).</summary>
        Public Property ValueChecked As Object
            Get
                Return _valueChecked
            End Get
            Set(value As Object)
                _valueChecked = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueUnchecked As Object
            Get
                Return _valueUnchecked
            End Get
            Set(value As Object)
                _valueUnchecked = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>True when a stored value means "checked".</summary>
        Friend Function IsCheckedValue(value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            If Object.Equals(value, _valueChecked) Then Return True
            If _valueChecked IsNot Nothing AndAlso String.Equals(CStr(value.ToString()), _valueChecked.ToString(), StringComparison.OrdinalIgnoreCase) Then Return True
            Return False
        End Function

        Friend Overrides Function CreateEditor() As BaseEdit
            Dim ed As New CheckEdit
            ed.AssignRepository(Me)
            Return ed
        End Function
    End Class

    ''' <summary>
    ''' Base of RepositoryItemPictureEdit. It only holds the AllowScrollViaMouseDrag property,
    ''' because Visual Basic cannot declare that property next to the allowScrollViaMouseDrag field.
    ''' </summary>
    Public MustInherit Class RepositoryItemPictureEditBase
        Inherits RepositoryItem

        ''' <summary>Whether the picture can be dragged with the mouse (the stand-in does not scroll pictures).</summary>
        Public ReadOnly Property AllowScrollViaMouseDrag As Boolean
            Get
                Return GetAllowScrollViaMouseDrag()
            End Get
        End Property

        Friend MustOverride Function GetAllowScrollViaMouseDrag() As Boolean
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItemPictureEditBase

        ' Read and written by reflection in SytaVan (Classi_UI_Default): keep name and type.
        Private Shadows allowScrollViaMouseDrag As Boolean

        Private _border As BorderStyles = BorderStyles.Default
        Private _sizeMode As PictureSizeMode = PictureSizeMode.Clip

        Friend Overrides Function GetAllowScrollViaMouseDrag() As Boolean
            Return allowScrollViaMouseDrag
        End Function

        Public Property BorderStyle As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property SizeMode As PictureSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As PictureSizeMode)
                _sizeMode = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>Whether a right click shows the image menu (the stand-in shows none).</summary>
        Public Property ShowMenu As Boolean = True
        Public Property AllowScrollOnMouseWheel As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowZoomOnMouseWheel As DefaultBoolean = DefaultBoolean.Default
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Drawing
    ''' <summary>Drawing arguments of the filter button in a grid column header.</summary>
    Public Class GridFilterButtonInfoArgs
        Inherits DevExpress.Utils.Drawing.GraphicsInfoArgs
    End Class
End Namespace
