<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPwd
    Inherits NTSFORM

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPwd))
        Me.lbPwd = New SytaVan.ZALLAVEXLabel()
        Me.cmdOk = New SytaVan.ZALLAVEXButton()
        Me.edPwd = New SytaVan.ZALLAVEXTextBox()
        Me.cmdCancel = New SytaVan.ZALLAVEXButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cmdLostPwd = New System.Windows.Forms.Button()
        Me.cmdLoginNct = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbPwd
        '
        Me.lbPwd.BackColor = System.Drawing.Color.Transparent
        Me.lbPwd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbPwd.Location = New System.Drawing.Point(74, 6)
        Me.lbPwd.Margin = New System.Windows.Forms.Padding(0)
        Me.lbPwd.Name = "lbPwd"
        Me.lbPwd.Size = New System.Drawing.Size(200, 35)
        Me.lbPwd.TabIndex = 0
        Me.lbPwd.Text = "Inserisci la tua password per collegarti alla tua azienda"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(197, 69)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 26)
        Me.cmdOk.TabIndex = 70
        Me.cmdOk.Text = "OK"
        '
        'edPwd
        '
        Me.edPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd.Location = New System.Drawing.Point(74, 40)
        Me.edPwd.Name = "edPwd"
        Me.edPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd.Size = New System.Drawing.Size(200, 21)
        Me.edPwd.TabIndex = 0
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(73, 69)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 26)
        Me.cmdCancel.TabIndex = 71
        Me.cmdCancel.Text = "Annulla"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(34, 35)
        Me.PictureBox1.TabIndex = 72
        Me.PictureBox1.TabStop = False
        '
        'cmdLostPwd
        '
        Me.cmdLostPwd.FlatAppearance.BorderSize = 0
        Me.cmdLostPwd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLostPwd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLostPwd.Location = New System.Drawing.Point(2, 105)
        Me.cmdLostPwd.Name = "cmdLostPwd"
        Me.cmdLostPwd.Size = New System.Drawing.Size(145, 21)
        Me.cmdLostPwd.TabIndex = 73
        Me.cmdLostPwd.TabStop = False
        Me.cmdLostPwd.Text = "Password Dimenticata?"
        Me.cmdLostPwd.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdLostPwd.UseVisualStyleBackColor = True
        '
        'cmdLoginNct
        '
        Me.cmdLoginNct.FlatAppearance.BorderSize = 0
        Me.cmdLoginNct.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdLoginNct.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLoginNct.Location = New System.Drawing.Point(2, 105)
        Me.cmdLoginNct.Name = "cmdLoginNct"
        Me.cmdLoginNct.Size = New System.Drawing.Size(293, 21)
        Me.cmdLoginNct.TabIndex = 74
        Me.cmdLoginNct.TabStop = False
        Me.cmdLoginNct.Text = "Entra con le credenziali ""NCT DataCenter"""
        Me.cmdLoginNct.UseVisualStyleBackColor = True
        '
        'frmPwd
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(297, 127)
        Me.Controls.Add(Me.cmdLoginNct)
        Me.Controls.Add(Me.edPwd)
        Me.Controls.Add(Me.cmdLostPwd)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lbPwd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Icon = CType(resources.GetObject("frmPwd.IconOptions.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPwd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Autorizzazione all'accesso"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lbPwd As ZALLAVEXLabel
    Public WithEvents cmdOk As ZALLAVEXButton
    Public WithEvents edPwd As ZALLAVEXTextBox

    Public WithEvents cmdCancel As ZALLAVEXButton
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents cmdLostPwd As Button
    Friend WithEvents cmdLoginNct As Button

End Class
