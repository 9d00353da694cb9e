' Subclasses of Windows Forms and DevExpress controls that add settings and behaviour to the
' application's screens: a grid column with extra type and edit settings, an owner-drawn tree
' view, a picture editor that doubles as a freehand drawing pad, a restyled alert popup, a
' touch-keyboard helper and some thin wrappers. The tree view and picture box close the touch
' keyboard through SoftKeyboard.hideKeyBoard and send a Ctrl+Shift click (without Alt) to
' frmMain.CtrlShiftClick on their form. In the picture box, drawing runs in a fixed order: setting
' SOLNONEXEdit builds a white bitmap with its graphics and pen, MouseDown records the start point,
' MouseMove with the left button draws each segment, and MouseUp adds a short stroke when the
' pointer has not moved.
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit.Services
Imports DevExpress.Utils
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors.Repository

Public Class ZALLAVEXGridColumn
	Inherits GridColumn
    Private _SOLNONEXTipoColonna As String = SOLNONEX_TEXT
    ''' <summary>
    ''' The default is "DT". Both type properties store whatever text they are given, with no check.
    ''' </summary>
    Private _SOLNONEXTipoColonnaDateTime As String = "DT"
    Public strZoomTable As String = ""
    Public SOLNONEXSmartArt As Integer = -1

    ''' <summary>
    ''' All five flags default to True, and nothing in this class reads them. The same holds for
    ''' nMaxLen and bSelAll below.
    ''' </summary>
    Public SOLNONEXSmartArt_New As Boolean = True
    Public SOLNONEXSmartArt_Open As Boolean = True
    Public SOLNONEXSmartArt_Zoom As Boolean = True
    Public SOLNONEXSmartArt_Recent As Boolean = True
    Public SOLNONEXSmartArt_Menu As Boolean = True

    Public nMaxLen As Integer = 0

    Public bSelAll As Boolean = False
    '-------------------------------------------------------------------------------
    Public Property SOLNONEXTipoColonna() As String
		Get
			Return _SOLNONEXTipoColonna
		End Get
		Set(ByVal value As String)
			_SOLNONEXTipoColonna = value
		End Set
	End Property
    '-------------------------------------------------------------------------------
    Public Property SOLNONEXTipoColonnaDateTime() As String
        Get
            Return _SOLNONEXTipoColonnaDateTime
        End Get
        Set(ByVal value As String)
            _SOLNONEXTipoColonnaDateTime = value
        End Set
    End Property
    '-------------------------------------------------------------------------------
    Public Property Enabled() As Boolean
		Get
			' Only ReadOnly is read here. If AllowEdit is changed on its own elsewhere, this
			' getter still reports True while ReadOnly is False.
			Return OptionsColumn.ReadOnly = False
		End Get
		Set(ByVal stato As Boolean)
            ' The setter always keeps AllowEdit and ReadOnly opposite to each other.
            OptionsColumn.AllowEdit = stato
            OptionsColumn.ReadOnly = Not stato

            If stato Then
                ' Re-enabling copies BackColor2 into BackColor, so the colour shown after enabling
                ' is whatever BackColor2 holds at that moment.
                AppearanceCell.BackColor = AppearanceCell.BackColor2
            Else ' false
                AppearanceCell.BackColor = Color.LightGray
            End If
		End Set
	End Property
    '-------------------------------------------------------------------------------
    Public Overrides Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal stato As Boolean)
            'I parametri hanno senso ... lo imposto anche se mi genera eccezione
            Dim iIndex As Integer = 0
            Dim iNext As Integer = 1
            Dim bSegnalato As Boolean = False
            ' The state is read before the base setter runs, so the code can tell a
            ' hidden-to-shown change from a column that was already visible.
            Dim bVisiblePre As Boolean = Me.Visible
            Try
                Try
                    MyBase.Visible = stato
                Catch exp As Exception
                    Dim strEccezione As String = ""
                End Try
                '-La colonna non viene resa visibile perchè il datasource è nulla.
                '-Nel momento in cui datasource diventa visibile va riportata ad essere visibile.
                If stato = True And bVisiblePre = False Then
                    ' The loop stops once AbsoluteIndex - iNext falls below zero, meaning no
                    ' earlier column was found visible.
                    While (Me.AbsoluteIndex - iNext) > -1
                        For iIndex = 0 To View.Columns.Count - 1
                            If View.Columns(iIndex).AbsoluteIndex = (Me.AbsoluteIndex - iNext) Then
                                If View.Columns(iIndex).Visible = True Then
                                    If Not VisibleIndex = View.Columns(iIndex).VisibleIndex + 1 Then
                                        If Not VisibleIndex = View.Columns(iIndex).VisibleIndex + 1 Then
                                            VisibleIndex = View.Columns(iIndex).VisibleIndex + 1
                                        End If
                                    End If
                                    bSegnalato = True
                                    Exit For
                                Else
                                    iNext = iNext + 1
                                    Continue While
                                End If
                            End If
                        Next
                        ' This is reached after a visible match (Exit For), or when no column has
                        ' the wanted absolute index. In the second case bSegnalato stays False.
                        Exit While
                    End While
                    If bSegnalato = False Then
                        ' With no visible column before it, the column is moved to the first
                        ' position.
                        VisibleIndex = 0
                    End If
                End If
            Catch exp As Exception
                ' Errors from the repositioning are also swallowed, so the setter never throws.
                Dim strEccezione As String = ""
            End Try

        End Set
    End Property
End Class
'-------------------------------------------------------------------------------
Public Class ZALLAVEXTreeView
	Inherits TreeView
	'-------------------------------------------------------------------------------
    Public Sub New()
        ' Each tree gets its own 16x16 list with 8-bit colour.
        ImageList = New ImageList
        ImageList.ColorDepth = ColorDepth.Depth8Bit
        ImageList.ImageSize = New Size(16, 16)
        ImageList.TransparentColor = Color.Transparent
        ' With OwnerDrawText the DrawNode handler below paints every node's text.
        DrawMode = TreeViewDrawMode.OwnerDrawText
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ZALLAVEXTreeView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Enter
        ''Codice previsto per migliorare gestione tastiere
        SoftKeyboard.hideKeyBoard()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ZALLAVEXTreeView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' All three tests must hold: Ctrl and Shift held and Alt not held. The form is cast to
        ' frmMain to reach CtrlShiftClick.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Not (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ZALLAVEXTreeView_DrawNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles Me.DrawNode
        If e.Node.IsSelected Then
            ' The highlight fills e.Bounds, but the text is clipped to the node's own bounds.
            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
        End If
        ' The text keeps the node's ForeColor even when the node is selected. It is drawn with the
        ' tree's font, not the node's font.
        TextRenderer.DrawText(e.Graphics, e.Node.Text, e.Node.TreeView.Font, e.Node.Bounds, e.Node.ForeColor)
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class FormOpen
    ''' <summary>
    ''' Pairs a form with an ordering number. Nothing in this class reads either field.
    ''' </summary>
    Public Form As NTSUIFORM
    Public order As Integer
End Class
Public Class ZALLAVEXWebBrowser
	Inherits System.Windows.Forms.WebBrowser
    '-------------------------------------------------------------------------------
    Public Sub New()
        ' Script error dialogs from loaded pages are not shown.
        ScriptErrorsSuppressed = True
        AllowNavigation = True
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class ZALLAVEXPictureBox
	Inherits PictureEdit
    '-------------------------------------------------------------------------------
    Public dtMouseDown As Date = Nothing
    '-------------------------------------------------------------------------------
    Public bSubmenu As Boolean = False
    '-------------------------------------------------------------------------------
    Private graph As System.Drawing.Graphics
    ''' <summary>
    ''' graph draws into immagine, which after CreaImmagineBase is the same bitmap as Image. objPen
    ''' is rebuilt each time with width iGrossezzaPen.
    ''' </summary>
    Private objPen As System.Drawing.Pen
    Private immagine As System.Drawing.Image
    Private ptCorrente As System.Drawing.Point
    ''' <summary>
    ''' The pen width. MouseUp also uses it as the length of the stroke it adds for a click.
    ''' </summary>
    Private iGrossezzaPen As Integer = 4
    Private _SOLNONEXEdit As Boolean = False
    ''' <summary>
    ''' Set to True by the first drawn segment. This class never sets it back to False.
    ''' </summary>
    Public bEditImageChanged As Boolean = False
    '-------------------------------------------------------------------------------
    Public Sub New()
        BackColor = Color.Transparent
        Properties.BorderStyle() = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Properties.SizeMode() = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch
        Properties.ShowMenu() = False
        Image = Nothing
        ' Wheel scrolling and zooming are turned off so that the stretched image stays fixed.
        Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.False
        Properties.AllowZoomOnMouseWheel = DevExpress.Utils.DefaultBoolean.False
        Dim ty As Type = GetType(RepositoryItemPictureEdit)
        ' A private field of RepositoryItemPictureEdit is found by reflection. If no such field
        ' exists, GetField returns Nothing and SetValue throws, which makes the constructor fail.
        Dim f As System.Reflection.FieldInfo = ty.GetField("allowScrollViaMouseDrag", System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        ' The field is set to the opposite of the current AllowScrollViaMouseDrag value.
        f.SetValue(Properties, Not Properties.AllowScrollViaMouseDrag)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub ZALLAVEXPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ''Codice previsto per migliorare gestione tastiere
        SoftKeyboard.hideKeyBoard()
        Me.dtMouseDown = Date.Now
        ' The start point is recorded before the Ctrl+Shift check, so a stroke can begin on the
        ' same click.
        SOLNONEXEdit_MouseDown(e)
        If (Control.ModifierKeys And Keys.Control) = Keys.Control AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso Not (Control.ModifierKeys And Keys.Alt) = Keys.Alt Then
            CType(Me.FindForm(), frmMain).CtrlShiftClick(Me)
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub ZALLAVEXPictureBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        SOLNONEXEdit_MouseUp(e)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub ZALLAVEXPictureBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        SOLNONEXEdit_MouseMove(e)
    End Sub
    '-------------------------------------------------------------------------------
    Public Sub ZALLAVEXPictureBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' A resize in edit mode recreates the bitmap at the new size, which discards what was
        ' drawn. A size of zero (no bitmap can have it) keeps the old one until the box has a size
        ' again.
        If SOLNONEXEdit = True AndAlso Me.Width > 0 AndAlso Me.Height > 0 Then
            SOLNONEXEdit_Reset()
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose releases the GDI+ objects. The finalizer path goes straight to
        ' the base class.
        If disposing Then
            If Not Image Is Nothing Then
                Image.Dispose()
                Me.Image = Nothing
            End If
            If Not graph Is Nothing Then
                graph.Dispose()
                graph = Nothing
            End If
            If Not objPen Is Nothing Then
                objPen.Dispose()
                objPen = Nothing
            End If
            If Not immagine Is Nothing Then
                immagine.Dispose()
                immagine = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    '-------------------------------------------------------------------------------
    Public Property SOLNONEXEdit() As Boolean
        Get
            Return Me._SOLNONEXEdit
        End Get
        Set(ByVal value As Boolean)
            Me._SOLNONEXEdit = value
            ' Setting SOLNONEXEdit to either True or False rebuilds the base image. Any drawing is
            ' cleared to white.
            SOLNONEXEdit_CreaImmagineBase()
        End Set
    End Property
    '-------------------------------------------------------------------------------
    Public Sub SOLNONEXEdit_CreaImmagineBase()
        Try
            ' New Bitmap throws ArgumentException for a zero width or height, so this needs a
            ' control with a size. The error is rethrown to the caller, including the SOLNONEXEdit
            ' setter.
            Me.Image = New Bitmap(Me.Width, Me.Height) ' Create bitmap same size as PictureBox
            ' The previous call's bitmap, graphics and pen are released before they are replaced.
            If Not Me.immagine Is Nothing Then Me.immagine.Dispose()
            If Not Me.graph Is Nothing Then Me.graph.Dispose()
            If Not Me.objPen Is Nothing Then Me.objPen.Dispose()
            Me.immagine = Me.Image
            Me.graph = Me.CreateGraphics()
            Me.graph.Dispose()
            'Imposto lo sfondo bianco
            Me.graph = Graphics.FromImage(Me.immagine)
            Me.graph.Clear(Color.White)
            Me.graph.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High
            Me.graph.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality
            Me.graph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            ' A new black pen is made with the current width, so a changed iGrossezzaPen takes
            ' effect at the next rebuild.
            Me.objPen = New Pen(Color.Black, Me.iGrossezzaPen)
        Catch exp As Exception
            Throw exp
        End Try


    End Sub
    '-------------------------------------------------------------------------------
    Public Sub SOLNONEXEdit_Reset()

        Try

            SOLNONEXEdit_CreaImmagineBase()

        Catch exp As Exception
            Throw exp
        End Try


    End Sub
    '-------------------------------------------------------------------------------
    Public Sub SOLNONEXEdit_MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Outside edit mode, mouse movement does not draw.
        If Me._SOLNONEXEdit = False Then
            Exit Sub
        End If

        Try

            ' A segment is drawn only while the left button is held. Each segment runs from the
            ' last point to the current one, and then that point becomes the new start.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Me.bEditImageChanged = True
                Me.graph.DrawLine(Me.objPen, Me.ptCorrente, New Point(e.X, e.Y))
                Me.ptCorrente = New Point(e.X, e.Y)
                Me.Image = Me.immagine
            End If

        Catch exp As Exception
            Throw exp
        End Try


    End Sub
    '-------------------------------------------------------------------------------
    Private Sub SOLNONEXEdit_MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me._SOLNONEXEdit = False Then
            Exit Sub
        End If

        ' A release at the last recorded point adds a horizontal dash the length of the pen width.
        ' Example: down and up at (10,10) draws (10,10)-(14,10). The same happens when a drag ends
        ' where its last move ended. The dash is drawn only for the left button, because of the
        ' check in MouseMove.
        If Me.ptCorrente = New System.Drawing.Point(e.X, e.Y) Then
            'Simulo un movimento se il left button non c'è
            SOLNONEXEdit_MouseMove(New MouseEventArgs(e.Button, e.Clicks, e.X + Me.iGrossezzaPen, e.Y, e.Delta))
        End If

    End Sub
    '-------------------------------------------------------------------------------
    Private Sub SOLNONEXEdit_MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me._SOLNONEXEdit = False Then
            Exit Sub
        End If
        ' Each press starts a new stroke, so separate strokes are never joined.
        Me.ptCorrente = New Point(e.X, e.Y)
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class ZALLAVEXAlertPopUp

	Inherits AlertControl
    '-------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ZALLAVEXAlertPopUp_GetDesiredAlertFormWidth(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Alerter.AlertFormWidthEventArgs) Handles MyBase.GetDesiredAlertFormWidth
        ' Every alert form gets a fixed width of 350, whatever its content.
        e.Width = 350
    End Sub
    '-------------------------------------------------------------------------------
    Private Sub ZALLAVEXAlertPopUp_BeforeFormShow(ByVal sender As Object, ByVal e As DevExpress.XtraBars.Alerter.AlertFormEventArgs) Handles MyBase.BeforeFormShow
        e.AlertForm.OpacityLevel = 0.9
        '-
        Dim skin As Object = DevExpress.Skins.BarSkins.GetSkin(e.AlertForm.LookAndFeel)
        ' oHeaderElement is declared Object, so these member accesses are late-bound and compile
        ' only with Option Strict Off.
        Dim oHeaderElement As Object = skin("SkinAlertWindowHeader")
        oHeaderElement.Image.Clear = Color.White
        '-
        Dim g As Graphics = Graphics.FromImage(oHeaderElement.Image.Image)
        Dim rect As Rectangle = New Rectangle(0, 0, oHeaderElement.Image.Image.Width, oHeaderElement.Image.Image.Height)
        Dim gradBrush As LinearGradientBrush = _
            New LinearGradientBrush( _
                rect, _
                Color.FromArgb(&H0, &H0, &H0), _
                Color.FromArgb(&H40, &H40, &H40), _
                LinearGradientMode.BackwardDiagonal)
        '-
        g.FillRectangle( _
            gradBrush, _
            rect)
        '-
        gradBrush.Dispose()
        g.Dispose()
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class SoftKeyboard
    <DllImport("user32.dll", EntryPoint:="FindWindow")> _
    Public Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Public Shared Function SendMessage(ByVal hWnd As Integer, ByVal Msg As UInteger, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="GetSystemMetrics", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function GetSystemMetrics(ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Standard user32 values. hideKeyBoard sends SC_CLOSE through WM_SYSCOMMAND.
    ''' </summary>
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const SC_CLOSE As Integer = &HF060

    ''' <summary>
    ''' Nothing until the first call to either method. After that it caches whether
    ''' GetSystemMetrics(SM_TABLETPC) returned a nonzero value, so the check runs once per process.
    ''' </summary>
    Shared bIsTabletPC As Boolean?

    '-------------------------------------------------------------------------------
    Public Shared Sub ShowKeyboard()
        If bIsTabletPC Is Nothing Then
            Dim SM_TABLETPC As Integer = 86
            bIsTabletPC = GetSystemMetrics(SM_TABLETPC) <> 0
        End If

        ' On a machine that is not a tablet both methods do nothing.
        If bIsTabletPC Then
            Try
                ' With no TabTip process running, it is started.
                If Process.GetProcessesByName("TabTip").Length = 0 Then
                    'Parte
                    Process.Start("TabTip")
                Else 'Come controllo ulteriore se esiste la finestra prendo l'handle
                    Dim hwnd As Integer = FindWindow("IPTip_Main_Window", "")
                    ' When TabTip is already running, it is started again only if a window of
                    ' class IPTip_Main_Window is found. Otherwise nothing happens. Any failure to
                    ' start it is swallowed.
                    If (hwnd = 0) Then
                    Else
                        Process.Start("TabTip")
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Public Shared Sub hideKeyBoard()
        'Gestione Keyboard
        If bIsTabletPC Is Nothing Then
            Dim SM_TABLETPC As Integer = 86
            bIsTabletPC = GetSystemMetrics(SM_TABLETPC) <> 0
        End If
        If bIsTabletPC Then
            Dim hwnd As Integer = FindWindow("IPTip_Main_Window", "")
            ' The keyboard is closed by sending SC_CLOSE to its window. If no such window is
            ' found, no message is sent.
            If hwnd > 0 Then
                SendMessage(hwnd, CUInt(WM_SYSCOMMAND), SC_CLOSE, 0)
            End If
        End If
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class ZALLAVEXColorDialog
    Inherits System.Windows.Forms.ColorDialog
    '-------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    '-------------------------------------------------------------------------------
End Class
Public Class ZALLAVEXFontDialog
    Inherits System.Windows.Forms.FontDialog
    '-------------------------------------------------------------------------------
    Public Sub New()
    End Sub
    '-------------------------------------------------------------------------------
End Class
