<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRM__AUTO
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents grData As DevExpress.XtraGrid.GridControl
    Friend WithEvents grvData As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents tb_cod As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents tb_desc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnResize As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Public Sub InitializeComponent()
        Me.grData = New DevExpress.XtraGrid.GridControl()
        Me.grvData = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.tb_cod = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.tb_desc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnResize = New System.Windows.Forms.Label()
        CType(Me.grData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grvData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grData
        '
        Me.grData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grData.EmbeddedNavigator.Name = ""
        Me.grData.Location = New System.Drawing.Point(1, 1)
        Me.grData.MainView = Me.grvData
        Me.grData.Name = "grData"
        Me.grData.Size = New System.Drawing.Size(579, 367)
        Me.grData.TabIndex = 0
        Me.grData.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.grvData})
        '
        'grvData
        '
        Me.grvData.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.tb_cod, Me.tb_desc})
        Me.grvData.GridControl = Me.grData
        Me.grvData.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Never
        Me.grvData.Name = "grvData"
        Me.grvData.OptionsBehavior.Editable = False
        Me.grvData.OptionsCustomization.AllowColumnMoving = False
        Me.grvData.OptionsCustomization.AllowFilter = False
        Me.grvData.OptionsCustomization.AllowGroup = False
        Me.grvData.OptionsCustomization.AllowRowSizing = True
        Me.grvData.OptionsDetail.AllowZoomDetail = False
        Me.grvData.OptionsDetail.EnableMasterViewMode = False
        Me.grvData.OptionsDetail.ShowDetailTabs = False
        Me.grvData.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.grvData.OptionsView.ShowColumnHeaders = False
        Me.grvData.OptionsView.ShowFilterPanelMode = DevExpress.XtraGrid.Views.Base.ShowFilterPanelMode.Never
        Me.grvData.OptionsView.ShowGroupPanel = False
        Me.grvData.OptionsView.ShowHorizontalLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.grvData.OptionsView.ShowIndicator = False
        '
        'tb_cod
        '
        Me.tb_cod.Caption = "Codice"
        Me.tb_cod.FieldName = "tb_cod"
        Me.tb_cod.Name = "tb_cod"
        Me.tb_cod.Visible = True
        Me.tb_cod.VisibleIndex = 0
        Me.tb_cod.Width = 61
        '
        'tb_desc
        '
        Me.tb_desc.Caption = "Descrizione"
        Me.tb_desc.FieldName = "tb_desc"
        Me.tb_desc.Name = "tb_desc"
        Me.tb_desc.Visible = True
        Me.tb_desc.VisibleIndex = 1
        Me.tb_desc.Width = 174
        '
        'pnResize
        '
        Me.pnResize.AllowDrop = True
        Me.pnResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnResize.AutoSize = False
        Me.pnResize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.pnResize.Cursor = System.Windows.Forms.Cursors.SizeNWSE
        Me.pnResize.Location = New System.Drawing.Point(577, 365)
        Me.pnResize.Name = "pnResize"
        Me.pnResize.Size = New System.Drawing.Size(3, 3)
        Me.pnResize.TabIndex = 1
        Me.pnResize.Text = ""
        Me.pnResize.Visible = False
        '
        'FRM__AUTO
        '
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(581, 369)
        Me.Controls.Add(Me.pnResize)
        Me.Controls.Add(Me.grData)
        Me.DoubleBuffered = True
        Me.MinimumSize = New System.Drawing.Size(60, 20)
        Me.Name = "FRM__AUTO"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.Text = "FRM__AUTO"
        CType(Me.grData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grvData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
