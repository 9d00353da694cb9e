Partial Class FRM__MEMO
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents fmBottom As ZALLAVEXGroupBox
    Public WithEvents pnTop As ZALLAVEXPanel

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdOk As ZALLAVEXButton
    Public WithEvents edMemo As ZALLAVEXTextBox
    Public WithEvents edTmp As SytaVan.ZALLAVEXTextBox
    Public WithEvents ckHtml As ZALLAVEXCheckBox
    Public WithEvents edHtml As ZALLAVEXHtmlTextBox
    Public WithEvents lbNota As ZALLAVEXLabel
    Public WithEvents cmdCancel As ZALLAVEXButton

#Region " Form generated code "
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pnTop = New SytaVan.ZALLAVEXPanel()
        Me.edHtml = New SytaVan.ZALLAVEXHtmlTextBox()
        Me.edTmp = New SytaVan.ZALLAVEXTextBox()
        Me.edMemo = New SytaVan.ZALLAVEXTextBox()
        Me.fmBottom = New SytaVan.ZALLAVEXGroupBox()
        Me.cmdCancel = New SytaVan.ZALLAVEXButton()
        Me.cmdOk = New SytaVan.ZALLAVEXButton()
        Me.lbNota = New SytaVan.ZALLAVEXLabel()
        Me.ckHtml = New SytaVan.ZALLAVEXCheckBox()
        CType(Me.pnTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnTop.SuspendLayout()
        CType(Me.fmBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fmBottom.SuspendLayout()
        CType(Me.ckHtml.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnTop
        '
        Me.pnTop.AllowDrop = True
        Me.pnTop.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.pnTop.Appearance.Options.UseBackColor = True
        Me.pnTop.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnTop.Controls.Add(Me.edHtml)
        Me.pnTop.Controls.Add(Me.edTmp)
        Me.pnTop.Controls.Add(Me.edMemo)
        Me.pnTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnTop.Location = New System.Drawing.Point(0, 0)
        Me.pnTop.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.UltraFlat
        Me.pnTop.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnTop.Name = "pnTop"
        Me.pnTop.Size = New System.Drawing.Size(535, 113)
        Me.pnTop.TabIndex = 1
        '
        'edHtml
        '
        Me.edHtml.ActiveViewType = DevExpress.XtraRichEdit.RichEditViewType.Simple
        Me.edHtml.EnableToolTips = True
        Me.edHtml.Location = New System.Drawing.Point(256, 4)
        Me.edHtml.Name = "edHtml"
        Me.edHtml.Options.Behavior.CreateNew = DevExpress.XtraRichEdit.DocumentCapability.Disabled
        Me.edHtml.Options.CopyPaste.MaintainDocumentSectionSettings = False
        Me.edHtml.Options.Fields.UpdateDocVariablesBeforeCopy = True
        Me.edHtml.Options.Fields.UpdateDocVariablesBeforePrint = True
        Me.edHtml.Options.Fields.UseCurrentCultureDateTimeFormat = False
        Me.edHtml.Options.MailMerge.KeepLastParagraph = False
        Me.edHtml.Size = New System.Drawing.Size(244, 140)
        Me.edHtml.TabIndex = 2
        Me.edHtml.Views.DraftView.Padding = New DevExpress.Portable.PortablePadding(0)
        Me.edHtml.Views.SimpleView.Padding = New DevExpress.Portable.PortablePadding(0)
        Me.edHtml.Visible = False
        '
        'edTmp
        '
        Me.edTmp.Location = New System.Drawing.Point(0, 0)
        Me.edTmp.Name = "edTmp"
        Me.edTmp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edTmp.Size = New System.Drawing.Size(0, 21)
        Me.edTmp.TabIndex = 1
        '
        'edMemo
        '
        Me.edMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.edMemo.Location = New System.Drawing.Point(0, 0)
        Me.edMemo.Multiline = True
        Me.edMemo.Name = "edMemo"
        Me.edMemo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.edMemo.Size = New System.Drawing.Size(535, 113)
        Me.edMemo.TabIndex = 0
        '
        'fmBottom
        '
        Me.fmBottom.AllowDrop = True
        Me.fmBottom.Controls.Add(Me.cmdCancel)
        Me.fmBottom.Controls.Add(Me.cmdOk)
        Me.fmBottom.Controls.Add(Me.lbNota)
        Me.fmBottom.Controls.Add(Me.ckHtml)
        Me.fmBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.fmBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fmBottom.Location = New System.Drawing.Point(0, 113)
        Me.fmBottom.Name = "fmBottom"
        Me.fmBottom.ShowCaption = False
        Me.fmBottom.Size = New System.Drawing.Size(535, 72)
        Me.fmBottom.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cmdCancel.Location = New System.Drawing.Point(376, 36)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 26)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Annulla"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cmdOk.Location = New System.Drawing.Point(456, 36)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(76, 26)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "Conferma"
        '
        'lbNota
        '
        Me.lbNota.BackColor = System.Drawing.Color.Transparent
        Me.lbNota.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbNota.Location = New System.Drawing.Point(4, 28)
        Me.lbNota.Margin = New System.Windows.Forms.Padding(0)
        Me.lbNota.Name = "lbNota"
        Me.lbNota.Size = New System.Drawing.Size(356, 44)
        Me.lbNota.TabIndex = 2
        Me.lbNota.Text = "La formattazione non sarà visibile su tutti i sistemi operativi o dispositivi mob" &
    "ili."
        Me.lbNota.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbNota.UseMnemonic = False
        '
        'ckHtml
        '
        Me.ckHtml.Location = New System.Drawing.Point(4, 4)
        Me.ckHtml.Name = "ckHtml"
        Me.ckHtml.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.ckHtml.Properties.Appearance.Options.UseBackColor = True
        Me.ckHtml.Properties.Appearance.Options.UseTextOptions = True
        Me.ckHtml.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.ckHtml.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ckHtml.Properties.AutoHeight = False
        Me.ckHtml.Properties.Caption = "Standard (Google docs)"
        Me.ckHtml.Properties.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style15
        Me.ckHtml.Properties.PictureChecked = Global.SytaVan.My.Resources.Resources._check_verdeowner
        Me.ckHtml.Properties.PictureUnchecked = Global.SytaVan.My.Resources.Resources._check_neroowner
        Me.ckHtml.Size = New System.Drawing.Size(160, 20)
        Me.ckHtml.TabIndex = 1
        '
        'FRM__MEMO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 185)
        Me.Controls.Add(Me.pnTop)
        Me.Controls.Add(Me.fmBottom)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MinimizeBox = False
        Me.Name = "FRM__MEMO"
        Me.ShowInTaskbar = False
        Me.Text = "CymeNix - Modifica Nota"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.pnTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnTop.ResumeLayout(False)
        Me.pnTop.PerformLayout()
        CType(Me.fmBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fmBottom.ResumeLayout(False)
        CType(Me.ckHtml.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
