' Stand-in for DevExpress built on plain Windows Forms: the alert component, which shows a small
' borderless form with a caption and a text in the bottom-right corner of the screen.
Imports DevExpress.Utils
Imports DevExpress.LookAndFeel

Namespace DevExpress.XtraBars.Alerter

    Public Class AlertInfo
        Public Sub New(caption As String, text As String)
            Me.Caption = caption
            Me.Text = text
        End Sub

        Public Property Caption As String
        Public Property Text As String
    End Class

    Public Class AlertFormWidthEventArgs
        Inherits EventArgs

        Public Sub New(width As Integer)
            Me.Width = width
        End Sub

        Public Property Width As Integer
    End Class

    Public Class AlertFormEventArgs
        Inherits EventArgs

        Public Sub New(form As AlertForm)
            AlertForm = form
        End Sub

        Public ReadOnly Property AlertForm As AlertForm
    End Class

    ''' <summary>The small window of one alert.</summary>
    Public Class AlertForm
        Inherits Form

        Private ReadOnly _lookAndFeel As New UserLookAndFeel
        Private ReadOnly _caption As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Padding = New Padding(6, 0, 44, 0), .TextAlign = ContentAlignment.MiddleLeft, .ForeColor = Color.White, .BackColor = Color.DimGray}
        Private ReadOnly _text As New Label With {.Dock = DockStyle.Fill, .AutoSize = False, .Padding = New Padding(6), .UseMnemonic = False}
        Private ReadOnly _buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .BackColor = Color.Transparent, .Anchor = AnchorStyles.Top Or AnchorStyles.Right, .WrapContents = False, .Margin = Padding.Empty}
        Private _pinned As Boolean
        Private _autoClose As Boolean
        Private ReadOnly _timer As New Timer

        Friend Sub New(owner As AlertControl, info As AlertInfo, width As Integer)
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            TopMost = True
            StartPosition = FormStartPosition.Manual
            BackColor = SystemColors.Window
            _caption.Font = owner.AppearanceCaption.Font
            _caption.Text = info.Caption
            _caption.Height = _caption.Font.Height + 10
            _text.Font = owner.AppearanceText.Font
            _text.Text = info.Text
            Controls.Add(_text)
            Controls.Add(_caption)
            If owner.ShowCloseButton Then _buttons.Controls.Add(MakeButton("×", Sub() Close()))
            If owner.ShowPinButton Then _buttons.Controls.Add(MakeButton("•", Sub() _pinned = Not _pinned))
            _caption.Controls.Add(_buttons)
            _buttons.Location = New Point(width - _buttons.PreferredSize.Width - 2, 0)
            Dim height = 120
            If owner.AutoHeight Then
                Dim sz = TextRenderer.MeasureText(info.Text, _text.Font, New Size(width - 12, 0), TextFormatFlags.WordBreak)
                height = _caption.Height + sz.Height + 16
            End If
            Size = New Size(width, height)
            Dim area = Screen.PrimaryScreen.WorkingArea
            Location = New Point(area.Right - width - 8, area.Bottom - height - 8)
            If owner.AutoFormDelay > 0 Then
                _autoClose = True
                _timer.Interval = owner.AutoFormDelay
                AddHandler _timer.Tick, Sub()
                                            If Not _pinned Then _timer.Stop() : Close()
                                        End Sub
            End If
        End Sub

        Private Shared Function MakeButton(caption As String, action As Action) As Button
            Dim b As New Button With {.Text = caption, .FlatStyle = FlatStyle.Flat, .Size = New Size(20, 20), .ForeColor = Color.White, .TabStop = False, .Margin = New Padding(1)}
            b.FlatAppearance.BorderSize = 0
            AddHandler b.Click, Sub() action()
            Return b
        End Function

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        ''' <summary>Opacity between 0 and 1.</summary>
        Public Property OpacityLevel As Double
            Get
                Return Opacity
            End Get
            Set(value As Double)
                Opacity = value
            End Set
        End Property

        Friend Sub SetCaptionImage(img As Image)
            If img IsNot Nothing Then
                _caption.BackgroundImage = img
                _caption.BackgroundImageLayout = ImageLayout.Stretch
            End If
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnShown(e As EventArgs)
            MyBase.OnShown(e)
            If _autoClose Then _timer.Start()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Class AlertControl
        Inherits System.ComponentModel.Component

        Public Event GetDesiredAlertFormWidth As EventHandler(Of AlertFormWidthEventArgs)
        Public Event BeforeFormShow As EventHandler(Of AlertFormEventArgs)

        Public Property ShowPinButton As Boolean = True
        Public Property ShowToolTips As Boolean = True
        Public Property ShowCloseButton As Boolean = True
        Public Property AutoHeight As Boolean
        Public Property AllowHtmlText As Boolean
        ''' <summary>Milliseconds the alert stays on screen.</summary>
        Public Property AutoFormDelay As Integer = 7000
        Public ReadOnly Property AppearanceCaption As New AppearanceObject
        Public ReadOnly Property AppearanceText As New AppearanceObject

        Public Sub Show(owner As Form, info As AlertInfo)
            Dim widthArgs As New AlertFormWidthEventArgs(250)
            RaiseEvent GetDesiredAlertFormWidth(Me, widthArgs)
            Dim frm As New AlertForm(Me, info, Math.Max(80, widthArgs.Width))
            RaiseEvent BeforeFormShow(Me, New AlertFormEventArgs(frm))
            frm.SetCaptionImage(DevExpress.Skins.BarSkins.GetSkin(frm.LookAndFeel)("SkinAlertWindowHeader").Image.Image)
            If owner IsNot Nothing Then frm.Show(owner) Else frm.Show()
        End Sub
    End Class

End Namespace
