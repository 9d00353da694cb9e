' Stand-in for DevExpress built on plain Windows Forms: shared helper types (appearance, formats,
' look and feel, skins, menus, enums). Every member exists because SytaVan calls it.

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum VertAlignment
        [Default] = 0
        Top = 1
        Center = 2
        Bottom = 3
    End Enum

    Public Enum WordWrap
        [Default] = 0
        Wrap = 1
        NoWrap = 2
    End Enum

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    ''' <summary>Display or edit format: a .NET format string applied to the value.</summary>
    Public Class FormatInfo
        Public Event Changed As EventHandler
        Private _type As FormatType = FormatType.None
        Private _string As String = ""

        Public Property FormatType As FormatType
            Get
                Return _type
            End Get
            Set(value As FormatType)
                _type = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property FormatString As String
            Get
                Return _string
            End Get
            Set(value As String)
                _string = If(value, "")
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Class AppearanceOptions
        Friend Owner As AppearanceObject
        Private _useBackColor, _useForeColor, _useFont, _useTextOptions, _useImage As Boolean

        Public Property UseImage As Boolean
            Get
                Return _useImage
            End Get
            Set(value As Boolean)
                _useImage = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property UseBackColor As Boolean
            Get
                Return _useBackColor
            End Get
            Set(value As Boolean)
                _useBackColor = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property UseFont As Boolean
            Get
                Return _useFont
            End Get
            Set(value As Boolean)
                _useFont = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value
                Owner?.OnChanged()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Friend Owner As AppearanceObject
        Private _h As HorzAlignment = HorzAlignment.Default
        Private _v As VertAlignment = VertAlignment.Default
        Private _wrap As WordWrap = WordWrap.Default

        Public Property HAlignment As HorzAlignment
            Get
                Return _h
            End Get
            Set(value As HorzAlignment)
                _h = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property VAlignment As VertAlignment
            Get
                Return _v
            End Get
            Set(value As VertAlignment)
                _v = value
                Owner?.OnChanged()
            End Set
        End Property

        Public Property WordWrap As WordWrap
            Get
                Return _wrap
            End Get
            Set(value As WordWrap)
                _wrap = value
                Owner?.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>Colours, font and text layout that an owner control applies to itself.</summary>
    Public Class AppearanceObject
        Public Event Changed As EventHandler
        Private _back As Color = Color.Empty
        Private _back2 As Color = Color.Empty
        Private _border As Color = Color.Empty
        Private _fore As Color = Color.Empty
        Private _font As Font
        Private ReadOnly _options As New AppearanceOptions With {.Owner = Me}
        Private ReadOnly _text As New TextOptions With {.Owner = Me}

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value
                _options.UseBackColor = True
                OnChanged()
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return _back2
            End Get
            Set(value As Color)
                _back2 = value
                OnChanged()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(value As Color)
                _fore = value
                _options.UseForeColor = True
                OnChanged()
            End Set
        End Property

        ''' <summary>Never Nothing: an unset font reads as the default control font.</summary>
        Public Property Font As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                _options.UseFont = True
                OnChanged()
            End Set
        End Property

        Friend ReadOnly Property FontIsSet As Boolean
            Get
                Return _font IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return _options
            End Get
        End Property

        Public ReadOnly Property TextOptions As TextOptions
            Get
                Return _text
            End Get
        End Property

        ''' <summary>Applies the set values to a control (used by the editors and panels).</summary>
        ' Whether ApplyTo last gave the control our colours, so that turning a Use flag off
        ' gives the control its own colours back (and never touches colours we did not set).
        Private _appliedBack, _appliedFore As Boolean

        Friend Sub ApplyTo(ctl As Control)
            If ctl Is Nothing Then Return
            If _options.UseBackColor AndAlso Not _back.IsEmpty Then
                Try
                    ctl.BackColor = _back
                    _appliedBack = True
                Catch ex As ArgumentException
                    ' Controls that reject a transparent background keep their own colour.
                End Try
            ElseIf _appliedBack Then
                ctl.ResetBackColor()
                _appliedBack = False
            End If
            If _options.UseForeColor AndAlso Not _fore.IsEmpty Then
                ctl.ForeColor = _fore
                _appliedFore = True
            ElseIf _appliedFore Then
                ctl.ResetForeColor()
                _appliedFore = False
            End If
            If _options.UseFont AndAlso _font IsNot Nothing Then ctl.Font = _font
            Dim btn = TryCast(ctl, ButtonBase)
            ' A flat button's border can't be transparent (Windows Forms throws): it keeps its own.
            If btn IsNot Nothing AndAlso Not _border.IsEmpty AndAlso _border.A = 255 Then btn.FlatAppearance.BorderColor = _border
        End Sub

        Public Property BorderColor As Color
            Get
                Return _border
            End Get
            Set(value As Color)
                _border = value
                OnChanged()
            End Set
        End Property

        Friend Function ContentAlignment() As System.Drawing.ContentAlignment
            Dim h = _text.HAlignment
            Dim v = _text.VAlignment
            If v = VertAlignment.Top Then
                If h = HorzAlignment.Center Then Return System.Drawing.ContentAlignment.TopCenter
                If h = HorzAlignment.Far Then Return System.Drawing.ContentAlignment.TopRight
                Return System.Drawing.ContentAlignment.TopLeft
            ElseIf v = VertAlignment.Bottom Then
                If h = HorzAlignment.Center Then Return System.Drawing.ContentAlignment.BottomCenter
                If h = HorzAlignment.Far Then Return System.Drawing.ContentAlignment.BottomRight
                Return System.Drawing.ContentAlignment.BottomLeft
            End If
            If h = HorzAlignment.Center Then Return System.Drawing.ContentAlignment.MiddleCenter
            If h = HorzAlignment.Far Then Return System.Drawing.ContentAlignment.MiddleRight
            Return System.Drawing.ContentAlignment.MiddleLeft
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Win

    ''' <summary>A control that owns a popup window.</summary>
    Public Interface IPopupControl
        ReadOnly Property PopupWindow As Form
    End Interface

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>Drawing arguments: where and on what surface an element is painted.</summary>
    Public Class GraphicsInfoArgs
        Public Property Bounds As Rectangle
        Public Property Graphics As Graphics
    End Class

    ''' <summary>Paints one element described by a GraphicsInfoArgs.</summary>
    Public Class ObjectPainter
        Public Overridable Sub DrawObject(info As GraphicsInfoArgs)
        End Sub
    End Class

    ''' <summary>Paints the sort glyph of a column header: the skin's SortShape image, or an arrow.</summary>
    Public Class SortedShapeObjectPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(info As GraphicsInfoArgs)
            Dim img = DevExpress.Skins.GridSkins.GetSkin(Nothing).Item(DevExpress.Skins.GridSkins.SkinSortShape).Image
            If img.DrawTo(info.Graphics, info.Bounds) Then Return
            Dim up = TypeOf info Is SortedShapeInfoArgs AndAlso DirectCast(info, SortedShapeInfoArgs).Ascending
            Dim r = info.Bounds
            Dim cx = r.X + r.Width \ 2, cy = r.Y + r.Height \ 2
            Dim pts = If(up, {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)},
                             {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
            info.Graphics.FillPolygon(SystemBrushes.ControlDarkDark, pts)
        End Sub
    End Class

    ''' <summary>Drawing arguments of a sort glyph.</summary>
    Friend Class SortedShapeInfoArgs
        Inherits GraphicsInfoArgs

        Friend Ascending As Boolean
    End Class

    ''' <summary>An inner element of a painted object (filter button, sort glyph ...).</summary>
    Public Class DrawElementInfo
        Public Property ElementInfo As GraphicsInfoArgs
        Public Property ElementPainter As ObjectPainter
        Public Property Visible As Boolean = True
    End Class

End Namespace

Namespace DevExpress.Utils.Menu

    ''' <summary>A menu command shown in a popup menu.</summary>
    Public Class DXMenuItem
        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(caption As String)
            Me.Caption = caption
        End Sub

        Public Property Caption As String = ""
        Public Property Tag As Object
        Public Property Visible As Boolean = True

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class DXMenuItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of DXMenuItem)
    End Class

    Public Class DXSubMenuItem
        Inherits DXMenuItem
        Private ReadOnly _items As New DXMenuItemCollection

        Public ReadOnly Property Items As DXMenuItemCollection
            Get
                Return _items
            End Get
        End Property
    End Class

    ''' <summary>A popup menu; shown as a ContextMenuStrip.</summary>
    Public Class DXPopupMenu
        Inherits DXSubMenuItem

        Friend Sub ShowAt(owner As Control, pt As Point)
            Dim strip As New ContextMenuStrip
            For Each item In Items
                If Not item.Visible Then Continue For
                Dim source = item
                Dim mi As New ToolStripMenuItem(item.Caption)
                AddHandler mi.Click, Sub() source.PerformClick()
                strip.Items.Add(mi)
            Next
            If strip.Items.Count > 0 Then strip.Show(owner, pt)
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Enum LookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
        Skin = 4
    End Enum

    ''' <summary>Look-and-feel settings of a control; WinForms draws the control its own way.</summary>
    Public Class UserLookAndFeel
        Private Shared ReadOnly _default As New UserLookAndFeel

        Public Shared ReadOnly Property [Default] As UserLookAndFeel
            Get
                Return _default
            End Get
        End Property

        Public Property Style As LookAndFeelStyle = LookAndFeelStyle.Skin
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property UseWindowsXPTheme As Boolean
        Public Property SkinName As String = ""

        ''' <summary>The settings in effect: the application default when UseDefaultLookAndFeel.</summary>
        Public ReadOnly Property ActiveLookAndFeel As UserLookAndFeel
            Get
                If UseDefaultLookAndFeel AndAlso Me IsNot _default Then Return _default
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>Component that exposes the application-wide look and feel.</summary>
    Public Class DefaultLookAndFeel
        Inherits System.ComponentModel.Component

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return UserLookAndFeel.Default
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.Skins

    ''' <summary>Image of a skin element; its bitmap is drawn by the controls that use the element.</summary>
    Public Class SkinImage
        Private _image As Image
        Private _transparent As Color = Color.Empty

        Friend Sub New(width As Integer, height As Integer)
            _image = New Bitmap(width, height)
        End Sub

        Public ReadOnly Property Image As Image
            Get
                Return _image
            End Get
        End Property

        ''' <summary>Setting a colour clears the bitmap to that colour.</summary>
        Public Property Clear As Color
            Get
                Return Color.Empty
            End Get
            Set(value As Color)
                Using g = Graphics.FromImage(_image)
                    g.Clear(value)
                End Using
            End Set
        End Property

        Public Sub SetImage(image As Image, transparentColor As Color)
            _image = image
            _transparent = transparentColor
            _custom = True
        End Sub

        Private _custom As Boolean

        ''' <summary>Draws an image given by SetImage (its transparent colour left out); False if none was given.</summary>
        Friend Function DrawTo(g As Graphics, bounds As Rectangle) As Boolean
            If Not _custom OrElse _image Is Nothing Then Return False
            Using attrs As New System.Drawing.Imaging.ImageAttributes
                If Not _transparent.IsEmpty Then attrs.SetColorKey(_transparent, _transparent)
                g.DrawImage(_image, bounds, 0, 0, _image.Width, _image.Height, GraphicsUnit.Pixel, attrs)
            End Using
            Return True
        End Function
    End Class

    Public Class SkinElement
        Friend Sub New(name As String)
            Me.ElementName = name
            Me.Image = New SkinImage(64, 24)
        End Sub

        Friend ReadOnly Property ElementName As String
        Public ReadOnly Property Image As SkinImage
    End Class

    ''' <summary>A named set of skin elements, created on first request.</summary>
    Public Class Skin
        Private ReadOnly _elements As New Dictionary(Of String, SkinElement)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(elementName As String) As SkinElement
            Get
                Dim el As SkinElement = Nothing
                If Not _elements.TryGetValue(elementName, el) Then
                    el = New SkinElement(elementName)
                    _elements(elementName) = el
                End If
                Return el
            End Get
        End Property
    End Class

    Public Class SkinContainer
        Friend Sub New(name As String)
            SkinName = name
        End Sub

        Public ReadOnly Property SkinName As String
    End Class

    Public Class SkinManager
        Private Shared ReadOnly _default As New SkinManager
        Private ReadOnly _skins As New List(Of SkinContainer)

        Public Shared ReadOnly Property [Default] As SkinManager
            Get
                Return _default
            End Get
        End Property

        Public ReadOnly Property Skins As List(Of SkinContainer)
            Get
                Return _skins
            End Get
        End Property

        ''' <summary>Lists the skin assembly under its simple name; WinForms does not draw skins.</summary>
        Public Sub RegisterAssembly(asm As System.Reflection.Assembly)
            If asm Is Nothing Then Return
            Dim name = asm.GetName().Name
            If Not _skins.Any(Function(s) s.SkinName = name) Then _skins.Add(New SkinContainer(name))
        End Sub

        Public Shared Sub DisableFormSkins()
        End Sub
    End Class

    Public NotInheritable Class GridSkins
        Public Const SkinSmartFilterButton As String = "SmartFilterButton"
        Public Const SkinSortShape As String = "SortShape"
        Private Shared ReadOnly _skin As New Skin

        Public Shared Function GetSkin(lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel) As Skin
            Return _skin
        End Function
    End Class

    Public NotInheritable Class BarSkins
        Private Shared ReadOnly _skin As New Skin

        Public Shared Function GetSkin(lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel) As Skin
            Return _skin
        End Function
    End Class

End Namespace

Namespace DevExpress.UserSkins
    Public NotInheritable Class BonusSkins
        Public Shared Sub Register()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Portable
    Public Structure PortablePadding
        Public Sub New(all As Integer)
            Left = all : Top = all : Right = all : Bottom = all
        End Sub

        Public Property Left As Integer
        Public Property Top As Integer
        Public Property Right As Integer
        Public Property Bottom As Integer

        Friend Function ToPadding() As Padding
            Return New Padding(Left, Top, Right, Bottom)
        End Function
    End Structure
End Namespace

Namespace DevExpress.Data
    Public Enum ColumnSortOrder
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    Public Enum SummaryItemType
        None = 0
        Sum = 1
    End Enum
End Namespace

Namespace DevExpress.Export
    Public Enum ExportType
        [Default] = 0
        DataAware = 1
    End Enum
End Namespace
