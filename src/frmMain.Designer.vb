Imports System.ComponentModel
Partial Class frmMain
    Inherits NTSFORM

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice
    Dim components As IContainer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.pnLeft = New System.Windows.Forms.Panel()
        Me.cmdAdm = New System.Windows.Forms.Button()
        Me.cmdLog = New System.Windows.Forms.Button()
        Me.pcWait = New System.Windows.Forms.PictureBox()
        Me.cbProfili = New SytaVan.ZALLAVEXComboBox()
        Me.pnMenu = New System.Windows.Forms.Panel()
        Me.cmdBarLogin = New SytaVan.ZALLAVEXButton()
        Me.cmdLocalFile = New SytaVan.ZALLAVEXButton()
        Me.cbStyle = New SytaVan.ZALLAVEXComboBox()
        Me.liChilds = New System.Windows.Forms.ListBox()
        Me.pcSolnonex = New System.Windows.Forms.PictureBox()
        Me.lbMenu = New System.Windows.Forms.Label()
        Me.lbStato = New System.Windows.Forms.Label()
        Me.cmdConn = New SytaVan.ZALLAVEXButton()
        Me.cmdDisconnetti = New SytaVan.ZALLAVEXButton()
        Me.cmdConfig = New System.Windows.Forms.Button()
        Me.ckReset = New SytaVan.ZALLAVEXCheckBox()
        Me.pnChild = New System.Windows.Forms.Panel()
        Me.pnLogin = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.liConfig = New System.Windows.Forms.ListBox()
        Me.lbConn = New System.Windows.Forms.Label()
        Me.pnMain = New System.Windows.Forms.Panel()
        Me.pnScroll = New System.Windows.Forms.Panel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.pnLeft.SuspendLayout()
        CType(Me.pcWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cbProfili.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnMenu.SuspendLayout()
        CType(Me.cbStyle.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pcSolnonex, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckReset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnChild.SuspendLayout()
        Me.pnLogin.SuspendLayout()
        Me.pnMain.SuspendLayout()
        Me.pnScroll.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnLeft
        '
        Me.pnLeft.Controls.Add(Me.cmdAdm)
        Me.pnLeft.Controls.Add(Me.cmdLog)
        Me.pnLeft.Controls.Add(Me.pcWait)
        Me.pnLeft.Controls.Add(Me.cbProfili)
        Me.pnLeft.Controls.Add(Me.pnMenu)
        Me.pnLeft.Controls.Add(Me.lbStato)
        Me.pnLeft.Controls.Add(Me.cmdConn)
        Me.pnLeft.Controls.Add(Me.cmdDisconnetti)
        Me.pnLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnLeft.Name = "pnLeft"
        Me.pnLeft.Size = New System.Drawing.Size(127, 523)
        Me.pnLeft.TabIndex = 4
        '
        'cmdAdm
        '
        Me.cmdAdm.FlatAppearance.BorderSize = 0
        Me.cmdAdm.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAdm.Font = New System.Drawing.Font("Trebuchet MS", 3.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdm.Location = New System.Drawing.Point(17, 72)
        Me.cmdAdm.Name = "cmdAdm"
        Me.cmdAdm.Size = New System.Drawing.Size(5, 5)
        Me.cmdAdm.TabIndex = 12
        Me.cmdAdm.TabStop = False
        Me.cmdAdm.Text = "."
        Me.cmdAdm.UseVisualStyleBackColor = True
        '
        'cmdLog
        '
        Me.cmdLog.FlatAppearance.BorderSize = 0
        Me.cmdLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLog.Font = New System.Drawing.Font("Trebuchet MS", 3.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLog.Location = New System.Drawing.Point(6, 73)
        Me.cmdLog.Name = "cmdLog"
        Me.cmdLog.Size = New System.Drawing.Size(5, 5)
        Me.cmdLog.TabIndex = 8
        Me.cmdLog.TabStop = False
        Me.cmdLog.Text = "."
        Me.cmdLog.UseVisualStyleBackColor = True
        '
        'pcWait
        '
        Me.pcWait.Image = CType(resources.GetObject("pcWait.Image"), System.Drawing.Image)
        Me.pcWait.Location = New System.Drawing.Point(92, 71)
        Me.pcWait.Name = "pcWait"
        Me.pcWait.Size = New System.Drawing.Size(30, 30)
        Me.pcWait.TabIndex = 10
        Me.pcWait.TabStop = False
        Me.pcWait.Visible = False
        '
        'cbProfili
        '
        Me.cbProfili.Location = New System.Drawing.Point(2, 5)
        Me.cbProfili.Name = "cbProfili"
        Me.cbProfili.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbProfili.Properties.Appearance.Options.UseFont = True
        Me.cbProfili.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbProfili.Properties.DropDownRows = 20
        Me.cbProfili.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbProfili.Size = New System.Drawing.Size(121, 22)
        Me.cbProfili.TabIndex = 10
        Me.cbProfili.TabStop = False
        '
        'pnMenu
        '
        Me.pnMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnMenu.Controls.Add(Me.cmdBarLogin)
        Me.pnMenu.Controls.Add(Me.cmdLocalFile)
        Me.pnMenu.Controls.Add(Me.cbStyle)
        Me.pnMenu.Controls.Add(Me.liChilds)
        Me.pnMenu.Controls.Add(Me.pcSolnonex)
        Me.pnMenu.Controls.Add(Me.lbMenu)
        Me.pnMenu.Location = New System.Drawing.Point(0, 107)
        Me.pnMenu.Name = "pnMenu"
        Me.pnMenu.Size = New System.Drawing.Size(127, 839)
        Me.pnMenu.TabIndex = 0
        '
        'cmdBarLogin
        '
        Me.cmdBarLogin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdBarLogin.Location = New System.Drawing.Point(108, 3)
        Me.cmdBarLogin.Name = "cmdBarLogin"
        Me.cmdBarLogin.Size = New System.Drawing.Size(17, 35)
        Me.cmdBarLogin.TabIndex = 15
        Me.cmdBarLogin.TabStop = False
        Me.cmdBarLogin.Text = "..."
        '
        'cmdLocalFile
        '
        Me.cmdLocalFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdLocalFile.Location = New System.Drawing.Point(3, 337)
        Me.cmdLocalFile.Name = "cmdLocalFile"
        Me.cmdLocalFile.Size = New System.Drawing.Size(121, 20)
        Me.cmdLocalFile.TabIndex = 22
        Me.cmdLocalFile.TabStop = False
        Me.cmdLocalFile.Text = "Comp Locale"
        '
        'cbStyle
        '
        Me.cbStyle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbStyle.Location = New System.Drawing.Point(3, 313)
        Me.cbStyle.Name = "cbStyle"
        Me.cbStyle.Properties.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStyle.Properties.Appearance.Options.UseFont = True
        Me.cbStyle.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cbStyle.Properties.DropDownRows = 20
        Me.cbStyle.Properties.Sorted = True
        Me.cbStyle.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cbStyle.Size = New System.Drawing.Size(121, 20)
        Me.cbStyle.TabIndex = 21
        Me.cbStyle.TabStop = False
        '
        'liChilds
        '
        Me.liChilds.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.liChilds.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.liChilds.FormattingEnabled = True
        Me.liChilds.ItemHeight = 16
        Me.liChilds.Location = New System.Drawing.Point(3, 68)
        Me.liChilds.Name = "liChilds"
        Me.liChilds.Size = New System.Drawing.Size(121, 228)
        Me.liChilds.TabIndex = 20
        '
        'pcSolnonex
        '
        Me.pcSolnonex.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pcSolnonex.Image = CType(resources.GetObject("pcSolnonex.Image"), System.Drawing.Image)
        Me.pcSolnonex.Location = New System.Drawing.Point(0, 358)
        Me.pcSolnonex.Name = "pcSolnonex"
        Me.pcSolnonex.Size = New System.Drawing.Size(128, 58)
        Me.pcSolnonex.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pcSolnonex.TabIndex = 17
        Me.pcSolnonex.TabStop = False
        '
        'lbMenu
        '
        Me.lbMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbMenu.AutoSize = True
        Me.lbMenu.Location = New System.Drawing.Point(3, 52)
        Me.lbMenu.Name = "lbMenu"
        Me.lbMenu.Size = New System.Drawing.Size(88, 13)
        Me.lbMenu.TabIndex = 16
        Me.lbMenu.Text = "Configurazioni"
        '
        'lbStato
        '
        Me.lbStato.AutoSize = True
        Me.lbStato.Location = New System.Drawing.Point(3, 85)
        Me.lbStato.Name = "lbStato"
        Me.lbStato.Size = New System.Drawing.Size(66, 13)
        Me.lbStato.TabIndex = 4
        Me.lbStato.Text = "Connessione"
        '
        'cmdConn
        '
        Me.cmdConn.Location = New System.Drawing.Point(5, 32)
        Me.cmdConn.Name = "cmdConn"
        Me.cmdConn.Size = New System.Drawing.Size(10, 34)
        Me.cmdConn.TabIndex = 0
        Me.cmdConn.TabStop = False
        Me.cmdConn.Text = " "
        Me.cmdConn.Visible = False
        '
        'cmdDisconnetti
        '
        Me.cmdDisconnetti.Enabled = False
        Me.cmdDisconnetti.Location = New System.Drawing.Point(2, 31)
        Me.cmdDisconnetti.Name = "cmdDisconnetti"
        Me.cmdDisconnetti.Size = New System.Drawing.Size(121, 34)
        Me.cmdDisconnetti.TabIndex = 2
        Me.cmdDisconnetti.TabStop = False
        Me.cmdDisconnetti.Text = "Disconnetti"
        '
        'cmdConfig
        '
        Me.cmdConfig.FlatAppearance.BorderSize = 0
        Me.cmdConfig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdConfig.Font = New System.Drawing.Font("Trebuchet MS", 10.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConfig.ForeColor = System.Drawing.Color.Blue
        Me.cmdConfig.Location = New System.Drawing.Point(112, 257)
        Me.cmdConfig.Name = "cmdConfig"
        Me.cmdConfig.Size = New System.Drawing.Size(127, 26)
        Me.cmdConfig.TabIndex = 11
        Me.cmdConfig.TabStop = False
        Me.cmdConfig.Text = "Config Personale"
        Me.cmdConfig.UseVisualStyleBackColor = True
        '
        'ckReset
        '
        Me.ckReset.Location = New System.Drawing.Point(37, 46)
        Me.ckReset.Name = "ckReset"
        Me.ckReset.Properties.Caption = "Reset Config"
        Me.ckReset.Size = New System.Drawing.Size(186, 19)
        Me.ckReset.TabIndex = 3
        Me.ckReset.TabStop = False
        '
        'pnChild
        '
        Me.pnChild.AutoScroll = True
        Me.pnChild.Controls.Add(Me.pnLogin)
        Me.pnChild.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnChild.Location = New System.Drawing.Point(127, 0)
        Me.pnChild.Name = "pnChild"
        Me.pnChild.Size = New System.Drawing.Size(730, 523)
        Me.pnChild.TabIndex = 5
        '
        'pnLogin
        '
        Me.pnLogin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnLogin.Controls.Add(Me.Label1)
        Me.pnLogin.Controls.Add(Me.cmdConfig)
        Me.pnLogin.Controls.Add(Me.liConfig)
        Me.pnLogin.Controls.Add(Me.ckReset)
        Me.pnLogin.Controls.Add(Me.lbConn)
        Me.pnLogin.Location = New System.Drawing.Point(211, 112)
        Me.pnLogin.Name = "pnLogin"
        Me.pnLogin.Size = New System.Drawing.Size(248, 343)
        Me.pnLogin.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 301)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(202, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Acquisti - Gabriele Garvelor - Vér. 2010"
        '
        'liConfig
        '
        Me.liConfig.Font = New System.Drawing.Font("Trebuchet MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.liConfig.FormattingEnabled = True
        Me.liConfig.ItemHeight = 16
        Me.liConfig.Location = New System.Drawing.Point(7, 71)
        Me.liConfig.Name = "liConfig"
        Me.liConfig.Size = New System.Drawing.Size(233, 164)
        Me.liConfig.TabIndex = 21
        '
        'lbConn
        '
        Me.lbConn.AutoSize = True
        Me.lbConn.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbConn.ForeColor = System.Drawing.Color.Blue
        Me.lbConn.Location = New System.Drawing.Point(78, 6)
        Me.lbConn.Name = "lbConn"
        Me.lbConn.Size = New System.Drawing.Size(92, 23)
        Me.lbConn.TabIndex = 5
        Me.lbConn.Text = " "
        '
        'pnMain
        '
        Me.pnMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnMain.AutoScroll = True
        Me.pnMain.Controls.Add(Me.pnScroll)
        Me.pnMain.Location = New System.Drawing.Point(0, 0)
        Me.pnMain.Name = "pnMain"
        Me.pnMain.Size = New System.Drawing.Size(857, 523)
        Me.pnMain.TabIndex = 6
        '
        'pnScroll
        '
        Me.pnScroll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnScroll.AutoScroll = True
        Me.pnScroll.Controls.Add(Me.pnChild)
        Me.pnScroll.Controls.Add(Me.pnLeft)
        Me.pnScroll.Location = New System.Drawing.Point(0, 0)
        Me.pnScroll.Name = "pnScroll"
        Me.pnScroll.Size = New System.Drawing.Size(857, 523)
        Me.pnScroll.TabIndex = 6
        '
        'tmInit
        '
        Me.Timer1.Interval = 5000
        '
        'tmActionWait
        '
        Me.Timer2.Interval = 1
        '
        'tmBlink
        '
        Me.Timer3.Interval = 20
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(857, 422)
        Me.Controls.Add(Me.pnMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Text = "Visore SOLNONEX Informatica"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnLeft.ResumeLayout(False)
        Me.pnLeft.PerformLayout()
        CType(Me.pcWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbProfili.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnMenu.ResumeLayout(False)
        Me.pnMenu.PerformLayout()
        CType(Me.cbStyle.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pcSolnonex, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckReset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnChild.ResumeLayout(False)
        Me.pnLogin.ResumeLayout(False)
        Me.pnLogin.PerformLayout()
        Me.pnMain.ResumeLayout(False)
        Me.pnScroll.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdConn As SytaVan.ZALLAVEXButton
    Friend WithEvents cmdDisconnetti As SytaVan.ZALLAVEXButton
    Friend WithEvents ckReset As SytaVan.ZALLAVEXCheckBox
    Friend WithEvents pnLeft As System.Windows.Forms.Panel
    Friend WithEvents pnChild As System.Windows.Forms.Panel
    Friend WithEvents pnMain As System.Windows.Forms.Panel
    Friend WithEvents pnScroll As System.Windows.Forms.Panel

    Friend WithEvents lbStato As System.Windows.Forms.Label
    Friend WithEvents pnMenu As System.Windows.Forms.Panel
    Friend WithEvents lbMenu As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
