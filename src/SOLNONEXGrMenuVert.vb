' Provides a vertical strip of icon labels that sits in a ZALLAVEXGridView's indicator column and
' forwards clicks to that grid for configuration, sort and filter panels, Excel, HTML and CSV
' export, print preview and printing. The constructor attaches hover and click handlers to every
' direct child control and assigns the tooltips. RiposizionaControlli must run after grvParent and
' nDpi are set, because it sizes the labels from the grid's IndicatorWidth, stacks them and scales
' the icons. ClickMenuVert picks the grid action from the clicked label's Name.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid

Public Class SOLNONEXGrMenuVert
    Inherits XtraUserControl
    ''' <summary>
    ''' RiposizionaControlli reads IndicatorWidth from this grid, so it must be assigned first;
    ''' while it is Nothing, clicks are ignored.
    ''' </summary>
    Public grvParent As ZALLAVEXGridView = Nothing
    Public bVisibile As Boolean = True

    ''' <summary>
    ''' Caption used for the message box shown when the Excel export is refused.
    ''' </summary>
    Dim sTitle As String = "Sb Climber"
    ''' <summary>
    ''' Only values above 96 make RiposizionaControlli resize the icons, so set this before calling
    ''' it.
    ''' </summary>
    Public nDpi As Integer = 96

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.TabStop = False
        ' Add any initialization after the InitializeComponent() call.
        For Each ctl As Control In Me.Controls
            AddHandler ctl.MouseEnter, AddressOf MouseEnterMenuVert
            AddHandler ctl.MouseLeave, AddressOf MouseLeaveMenuVert
            AddHandler ctl.Click, AddressOf ClickMenuVert
        Next
        Dim toolTip1 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip1.SetToolTip(Me.lbMn, Messaggi.NTSGRV_MENUVERT_VISCONFIG)

        Dim toolTip2 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip2.SetToolTip(Me.lbVc, Messaggi.NTSGRV_MENUVERT_ABILITAFILTRO)

        Dim toolTip3 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip3.SetToolTip(Me.lbSf, Messaggi.NTSGRV_MENUVERT_APRIFILTRO)

        Dim toolTip4 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip4.SetToolTip(Me.lbSft, Messaggi.NTSGRV_MENUVERT_APRIORDINAMENTO)

        Dim toolTip5 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip5.SetToolTip(Me.lbEx, Messaggi.NTSGRV_MENUVERT_ESPORTAEXCEL2003)

        Dim toolTip6 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip6.SetToolTip(Me.lbEh, Messaggi.NTSGRV_MENUVERT_ESPORTAHTML)

        Dim toolTip7 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip7.SetToolTip(Me.lbEc, Messaggi.NTSGRV_MENUVERT_ESPORTACSV)

        Dim toolTip8 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip8.SetToolTip(Me.lbSv, Messaggi.NTSGRV_MENUVERT_ANTEPRIMAGS)

        Dim toolTip9 As System.Windows.Forms.ToolTip = New System.Windows.Forms.ToolTip()

        ' Set up the ToolTip text for the object.
        toolTip9.SetToolTip(Me.lbSc, Messaggi.NTSGRV_MENUVERT_STAMPA)

    End Sub

    ''' <summary>
    ''' Stacks the visible labels into one column, each nHeight tall and one pixel narrower than the
    ''' indicator column. With nHeight 24, the tops run 0, 24, 48 and so on up to 168 for lbSc.
    ''' </summary>
    Public Sub RiposizionaControlli(nHeight As Integer)
        ' Tag keeps the menu's base Top, from which EndGrouping moves it below the group panel.
        Me.Tag = Me.Top
        lbMn.Left = 1
        lbVc.Left = 1
        lbSf.Left = 1
        lbSft.Left = 1
        lbEx.Left = 1
        lbEh.Left = 1
        lbEc.Left = 1
        lbSv.Left = 1
        lbSc.Left = 1

        ' lbVc is shrunk to zero size and hidden, and it is left out of the Top chain below, so it
        ' takes no room in the column.
        lbVc.Width = 0
        lbMn.Width = grvParent.IndicatorWidth - 1
        lbSf.Width = grvParent.IndicatorWidth - 1
        lbSft.Width = grvParent.IndicatorWidth - 1
        lbEx.Width = grvParent.IndicatorWidth - 1
        lbEh.Width = grvParent.IndicatorWidth - 1
        lbEc.Width = grvParent.IndicatorWidth - 1
        lbSv.Width = grvParent.IndicatorWidth - 1
        lbSc.Width = grvParent.IndicatorWidth - 1

        lbVc.Height = 0
        lbMn.Height = nHeight
        lbSf.Height = nHeight
        lbSft.Height = nHeight
        lbEx.Height = nHeight
        lbEh.Height = nHeight
        lbEc.Height = nHeight
        lbSv.Height = nHeight
        lbSc.Height = nHeight
        lbVc.Visible = False

        ' Each Top is built from the label above it, so this order sets the visual order of the
        ' icons.
        lbMn.Top = 0
        lbSf.Top = lbMn.Top + lbMn.Height
        lbSft.Top = lbSf.Top + lbSf.Height

        lbEx.Top = lbSft.Top + lbSft.Height

        lbEh.Top = lbEx.Top + lbEx.Height

        lbEc.Top = lbEh.Top + lbEh.Height

        lbSv.Top = lbEc.Top + lbEc.Height
        lbSc.Top = lbSv.Top + lbSv.Height

        '*** Gestione DPI
        If nDpi > 96 Then
            ' The side is nDpi divided by 6, converted to Integer. At 144 dpi this gives 24, and
            ' at 120 dpi it gives 20. Each icon is redrawn as a square bitmap of that size.
            Dim nDimImg As Integer = 1 / 6 * nDpi
            lbMn.Image = New System.Drawing.Bitmap(lbMn.Image, New Size(nDimImg, nDimImg))
            lbSf.Image = New System.Drawing.Bitmap(lbSf.Image, New Size(nDimImg, nDimImg))
            lbSft.Image = New System.Drawing.Bitmap(lbSft.Image, New Size(nDimImg, nDimImg))
            lbEx.Image = New System.Drawing.Bitmap(lbEx.Image, New Size(nDimImg, nDimImg))
            lbEh.Image = New System.Drawing.Bitmap(lbEh.Image, New Size(nDimImg, nDimImg))
            lbEc.Image = New System.Drawing.Bitmap(lbEc.Image, New Size(nDimImg, nDimImg))
            lbSv.Image = New System.Drawing.Bitmap(lbSv.Image, New Size(nDimImg, nDimImg))
            lbSc.Image = New System.Drawing.Bitmap(lbSc.Image, New Size(nDimImg, nDimImg))
        End If

        lbMn.ImageAlign = ContentAlignment.MiddleCenter
        lbSf.ImageAlign = ContentAlignment.MiddleCenter
        lbSft.ImageAlign = ContentAlignment.MiddleCenter
        lbEx.ImageAlign = ContentAlignment.MiddleCenter
        lbEh.ImageAlign = ContentAlignment.MiddleCenter
        lbEc.ImageAlign = ContentAlignment.MiddleCenter
        lbSv.ImageAlign = ContentAlignment.MiddleCenter
        lbSc.ImageAlign = ContentAlignment.MiddleCenter
    End Sub
    Private Sub MouseEnterMenuVert(ByVal sender As Object, ByVal e As EventArgs)
        ' A blue tint at alpha 25 marks the hovered label without hiding its icon.
        CType(sender, Control).BackColor = Color.FromArgb(25, Color.Blue)
    End Sub
    Private Sub MouseLeaveMenuVert(ByVal sender As Object, ByVal e As EventArgs)
        ' Puts back the menu's own background, which undoes the hover tint.
        CType(sender, Control).BackColor = Me.BackColor
    End Sub
    Private Sub ClickMenuVert(ByVal sender As Object, ByVal e As EventArgs)
        ' Clicks before a grid is attached do nothing.
        If grvParent Is Nothing Then Exit Sub

        Dim sControlName As String = CType(sender, Label).Name
        Select Case sControlName
            Case "lbMn"
                grvParent.VisConfig()
            Case "lbSf"
                ' The sort-filter toggle receives False from lbSf and True from lbSft.
                grvParent.AbilidaDisabilitaSortFilter(False)
            Case "lbSft"
                grvParent.AbilidaDisabilitaSortFilter(True)
            Case "lbEx"
                ' Expects the grid's DataSource to be a BindingSource over a DataTable. With more
                ' than 65530 rows, the Excel export is refused and a message is shown.
                If CType(CType(grvParent.GridControl.DataSource, BindingSource).DataSource, DataTable).Rows.Count > 65530 Then
                    MessageBox.Show(Messaggi.NTSGRV_XLSMODEERROR, sTitle, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Else
                    grvParent.SOLNONEXExport(3)
                End If
            Case "lbEh"
                grvParent.SOLNONEXExport(4)
            Case "lbEc"
                grvParent.SOLNONEXExport(12)
            Case "lbSv"
                grvParent.SOLNONEXPrintPreview("", "")
            Case "lbSc"
                grvParent.SOLNONEXPrint()
        End Select
    End Sub
End Class
