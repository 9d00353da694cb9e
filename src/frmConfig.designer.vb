<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.Label1 = New SytaVan.ZALLAVEXLabel()
        Me.Label2 = New SytaVan.ZALLAVEXLabel()
        Me.Label3 = New SytaVan.ZALLAVEXLabel()
        Me.Label4 = New SytaVan.ZALLAVEXLabel()
        Me.Label5 = New SytaVan.ZALLAVEXLabel()
        Me.edDescr1 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer1 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser1 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd1 = New SytaVan.ZALLAVEXTextBox()
        Me.edParam1 = New SytaVan.ZALLAVEXTextBox()
        Me.edParam2 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd2 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser2 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer2 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr2 = New SytaVan.ZALLAVEXTextBox()
        Me.edParam3 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd3 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser3 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer3 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr3 = New SytaVan.ZALLAVEXTextBox()
        Me.edParam4 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd4 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser4 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer4 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr4 = New SytaVan.ZALLAVEXTextBox()
        Me.edParam5 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd5 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser5 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer5 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr5 = New SytaVan.ZALLAVEXTextBox()
        Me.cmdOk = New SytaVan.ZALLAVEXButton()
        Me.Label6 = New SytaVan.ZALLAVEXLabel()
        Me.ckTablet1 = New SytaVan.ZALLAVEXCheckBox()
        Me.ckTablet2 = New SytaVan.ZALLAVEXCheckBox()
        Me.ckTablet4 = New SytaVan.ZALLAVEXCheckBox()
        Me.ckTablet3 = New SytaVan.ZALLAVEXCheckBox()
        Me.ckTablet5 = New SytaVan.ZALLAVEXCheckBox()
        Me.ckTablet6 = New SytaVan.ZALLAVEXCheckBox()
        Me.edParam6 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd6 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser6 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer6 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr6 = New SytaVan.ZALLAVEXTextBox()
        Me.ckTablet7 = New SytaVan.ZALLAVEXCheckBox()
        Me.edParam7 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd7 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser7 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer7 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr7 = New SytaVan.ZALLAVEXTextBox()
        Me.ckTablet8 = New SytaVan.ZALLAVEXCheckBox()
        Me.edParam8 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd8 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser8 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer8 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr8 = New SytaVan.ZALLAVEXTextBox()
        Me.ckTablet9 = New SytaVan.ZALLAVEXCheckBox()
        Me.edParam9 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd9 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser9 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer9 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr9 = New SytaVan.ZALLAVEXTextBox()
        Me.ckTablet0 = New SytaVan.ZALLAVEXCheckBox()
        Me.edParam0 = New SytaVan.ZALLAVEXTextBox()
        Me.edPwd0 = New SytaVan.ZALLAVEXTextBox()
        Me.edUser0 = New SytaVan.ZALLAVEXTextBox()
        Me.edServer0 = New SytaVan.ZALLAVEXTextBox()
        Me.edDescr0 = New SytaVan.ZALLAVEXTextBox()
        Me.ZallavexLabel1 = New SytaVan.ZALLAVEXLabel()
        Me.cmdSbsadmin = New SytaVan.ZALLAVEXButton()
        CType(Me.ckTablet1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet2.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet4.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet3.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet5.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet6.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet7.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet8.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet9.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ckTablet0.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Location = New System.Drawing.Point(4, 13)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Descrizione"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Location = New System.Drawing.Point(121, 13)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Server DB"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Location = New System.Drawing.Point(271, 13)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(89, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "User SBS"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label4.Location = New System.Drawing.Point(371, 13)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Pwd SBS"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label5.Location = New System.Drawing.Point(459, 13)
        Me.Label5.Margin = New System.Windows.Forms.Padding(0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(188, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Parametri"
        '
        'edDescr1
        '
        Me.edDescr1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr1.Location = New System.Drawing.Point(3, 55)
        Me.edDescr1.Name = "edDescr1"
        Me.edDescr1.Size = New System.Drawing.Size(112, 21)
        Me.edDescr1.TabIndex = 7
        '
        'edServer1
        '
        Me.edServer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer1.Location = New System.Drawing.Point(120, 55)
        Me.edServer1.Name = "edServer1"
        Me.edServer1.Size = New System.Drawing.Size(147, 21)
        Me.edServer1.TabIndex = 8
        '
        'edUser1
        '
        Me.edUser1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser1.Location = New System.Drawing.Point(273, 55)
        Me.edUser1.Name = "edUser1"
        Me.edUser1.Size = New System.Drawing.Size(87, 21)
        Me.edUser1.TabIndex = 9
        '
        'edPwd1
        '
        Me.edPwd1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd1.Location = New System.Drawing.Point(366, 55)
        Me.edPwd1.Name = "edPwd1"
        Me.edPwd1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd1.Size = New System.Drawing.Size(90, 21)
        Me.edPwd1.TabIndex = 10
        '
        'edParam1
        '
        Me.edParam1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam1.Location = New System.Drawing.Point(462, 55)
        Me.edParam1.Name = "edParam1"
        Me.edParam1.Size = New System.Drawing.Size(276, 21)
        Me.edParam1.TabIndex = 11
        '
        'edParam2
        '
        Me.edParam2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam2.Location = New System.Drawing.Point(462, 81)
        Me.edParam2.Name = "edParam2"
        Me.edParam2.Size = New System.Drawing.Size(276, 21)
        Me.edParam2.TabIndex = 18
        '
        'edPwd2
        '
        Me.edPwd2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd2.Location = New System.Drawing.Point(366, 81)
        Me.edPwd2.Name = "edPwd2"
        Me.edPwd2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd2.Size = New System.Drawing.Size(90, 21)
        Me.edPwd2.TabIndex = 17
        '
        'edUser2
        '
        Me.edUser2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser2.Location = New System.Drawing.Point(273, 81)
        Me.edUser2.Name = "edUser2"
        Me.edUser2.Size = New System.Drawing.Size(87, 21)
        Me.edUser2.TabIndex = 16
        '
        'edServer2
        '
        Me.edServer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer2.Location = New System.Drawing.Point(120, 81)
        Me.edServer2.Name = "edServer2"
        Me.edServer2.Size = New System.Drawing.Size(147, 21)
        Me.edServer2.TabIndex = 15
        '
        'edDescr2
        '
        Me.edDescr2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr2.Location = New System.Drawing.Point(3, 81)
        Me.edDescr2.Name = "edDescr2"
        Me.edDescr2.Size = New System.Drawing.Size(112, 21)
        Me.edDescr2.TabIndex = 14
        '
        'edParam3
        '
        Me.edParam3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam3.Location = New System.Drawing.Point(462, 107)
        Me.edParam3.Name = "edParam3"
        Me.edParam3.Size = New System.Drawing.Size(276, 21)
        Me.edParam3.TabIndex = 25
        '
        'edPwd3
        '
        Me.edPwd3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd3.Location = New System.Drawing.Point(366, 107)
        Me.edPwd3.Name = "edPwd3"
        Me.edPwd3.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd3.Size = New System.Drawing.Size(90, 21)
        Me.edPwd3.TabIndex = 24
        '
        'edUser3
        '
        Me.edUser3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser3.Location = New System.Drawing.Point(273, 107)
        Me.edUser3.Name = "edUser3"
        Me.edUser3.Size = New System.Drawing.Size(87, 21)
        Me.edUser3.TabIndex = 23
        '
        'edServer3
        '
        Me.edServer3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer3.Location = New System.Drawing.Point(120, 107)
        Me.edServer3.Name = "edServer3"
        Me.edServer3.Size = New System.Drawing.Size(147, 21)
        Me.edServer3.TabIndex = 22
        '
        'edDescr3
        '
        Me.edDescr3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr3.Location = New System.Drawing.Point(3, 107)
        Me.edDescr3.Name = "edDescr3"
        Me.edDescr3.Size = New System.Drawing.Size(112, 21)
        Me.edDescr3.TabIndex = 21
        '
        'edParam4
        '
        Me.edParam4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam4.Location = New System.Drawing.Point(462, 133)
        Me.edParam4.Name = "edParam4"
        Me.edParam4.Size = New System.Drawing.Size(276, 21)
        Me.edParam4.TabIndex = 32
        '
        'edPwd4
        '
        Me.edPwd4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd4.Location = New System.Drawing.Point(366, 133)
        Me.edPwd4.Name = "edPwd4"
        Me.edPwd4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd4.Size = New System.Drawing.Size(90, 21)
        Me.edPwd4.TabIndex = 31
        '
        'edUser4
        '
        Me.edUser4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser4.Location = New System.Drawing.Point(273, 133)
        Me.edUser4.Name = "edUser4"
        Me.edUser4.Size = New System.Drawing.Size(87, 21)
        Me.edUser4.TabIndex = 30
        '
        'edServer4
        '
        Me.edServer4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer4.Location = New System.Drawing.Point(120, 133)
        Me.edServer4.Name = "edServer4"
        Me.edServer4.Size = New System.Drawing.Size(147, 21)
        Me.edServer4.TabIndex = 29
        '
        'edDescr4
        '
        Me.edDescr4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr4.Location = New System.Drawing.Point(3, 133)
        Me.edDescr4.Name = "edDescr4"
        Me.edDescr4.Size = New System.Drawing.Size(112, 21)
        Me.edDescr4.TabIndex = 28
        '
        'edParam5
        '
        Me.edParam5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam5.Location = New System.Drawing.Point(462, 159)
        Me.edParam5.Name = "edParam5"
        Me.edParam5.Size = New System.Drawing.Size(276, 21)
        Me.edParam5.TabIndex = 39
        '
        'edPwd5
        '
        Me.edPwd5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd5.Location = New System.Drawing.Point(366, 159)
        Me.edPwd5.Name = "edPwd5"
        Me.edPwd5.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd5.Size = New System.Drawing.Size(90, 21)
        Me.edPwd5.TabIndex = 38
        '
        'edUser5
        '
        Me.edUser5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser5.Location = New System.Drawing.Point(273, 159)
        Me.edUser5.Name = "edUser5"
        Me.edUser5.Size = New System.Drawing.Size(87, 21)
        Me.edUser5.TabIndex = 37
        '
        'edServer5
        '
        Me.edServer5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer5.Location = New System.Drawing.Point(120, 159)
        Me.edServer5.Name = "edServer5"
        Me.edServer5.Size = New System.Drawing.Size(147, 21)
        Me.edServer5.TabIndex = 36
        '
        'edDescr5
        '
        Me.edDescr5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr5.Location = New System.Drawing.Point(3, 159)
        Me.edDescr5.Name = "edDescr5"
        Me.edDescr5.Size = New System.Drawing.Size(112, 21)
        Me.edDescr5.TabIndex = 35
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(694, 334)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(81, 26)
        Me.cmdOk.TabIndex = 70
        Me.cmdOk.Text = "Ok"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label6.Location = New System.Drawing.Point(737, -1)
        Me.Label6.Margin = New System.Windows.Forms.Padding(0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(46, 26)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Apri da tablet"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ckTablet1
        '
        Me.ckTablet1.Location = New System.Drawing.Point(750, 56)
        Me.ckTablet1.Name = "ckTablet1"
        Me.ckTablet1.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet1.TabIndex = 12
        '
        'ckTablet2
        '
        Me.ckTablet2.Location = New System.Drawing.Point(750, 83)
        Me.ckTablet2.Name = "ckTablet2"
        Me.ckTablet2.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet2.TabIndex = 19
        '
        'ckTablet4
        '
        Me.ckTablet4.Location = New System.Drawing.Point(750, 135)
        Me.ckTablet4.Name = "ckTablet4"
        Me.ckTablet4.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet4.TabIndex = 33
        '
        'ckTablet3
        '
        Me.ckTablet3.Location = New System.Drawing.Point(750, 109)
        Me.ckTablet3.Name = "ckTablet3"
        Me.ckTablet3.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet3.TabIndex = 26
        '
        'ckTablet5
        '
        Me.ckTablet5.Location = New System.Drawing.Point(750, 161)
        Me.ckTablet5.Name = "ckTablet5"
        Me.ckTablet5.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet5.TabIndex = 40
        '
        'ckTablet6
        '
        Me.ckTablet6.Location = New System.Drawing.Point(750, 187)
        Me.ckTablet6.Name = "ckTablet6"
        Me.ckTablet6.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet6.TabIndex = 47
        '
        'edParam6
        '
        Me.edParam6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam6.Location = New System.Drawing.Point(462, 185)
        Me.edParam6.Name = "edParam6"
        Me.edParam6.Size = New System.Drawing.Size(276, 21)
        Me.edParam6.TabIndex = 46
        '
        'edPwd6
        '
        Me.edPwd6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd6.Location = New System.Drawing.Point(366, 185)
        Me.edPwd6.Name = "edPwd6"
        Me.edPwd6.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd6.Size = New System.Drawing.Size(90, 21)
        Me.edPwd6.TabIndex = 45
        '
        'edUser6
        '
        Me.edUser6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser6.Location = New System.Drawing.Point(273, 185)
        Me.edUser6.Name = "edUser6"
        Me.edUser6.Size = New System.Drawing.Size(87, 21)
        Me.edUser6.TabIndex = 44
        '
        'edServer6
        '
        Me.edServer6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer6.Location = New System.Drawing.Point(120, 185)
        Me.edServer6.Name = "edServer6"
        Me.edServer6.Size = New System.Drawing.Size(147, 21)
        Me.edServer6.TabIndex = 43
        '
        'edDescr6
        '
        Me.edDescr6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr6.Location = New System.Drawing.Point(3, 185)
        Me.edDescr6.Name = "edDescr6"
        Me.edDescr6.Size = New System.Drawing.Size(112, 21)
        Me.edDescr6.TabIndex = 42
        '
        'ckTablet7
        '
        Me.ckTablet7.Location = New System.Drawing.Point(750, 213)
        Me.ckTablet7.Name = "ckTablet7"
        Me.ckTablet7.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet7.TabIndex = 54
        '
        'edParam7
        '
        Me.edParam7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam7.Location = New System.Drawing.Point(462, 211)
        Me.edParam7.Name = "edParam7"
        Me.edParam7.Size = New System.Drawing.Size(276, 21)
        Me.edParam7.TabIndex = 53
        '
        'edPwd7
        '
        Me.edPwd7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd7.Location = New System.Drawing.Point(366, 211)
        Me.edPwd7.Name = "edPwd7"
        Me.edPwd7.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd7.Size = New System.Drawing.Size(90, 21)
        Me.edPwd7.TabIndex = 52
        '
        'edUser7
        '
        Me.edUser7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser7.Location = New System.Drawing.Point(273, 211)
        Me.edUser7.Name = "edUser7"
        Me.edUser7.Size = New System.Drawing.Size(87, 21)
        Me.edUser7.TabIndex = 51
        '
        'edServer7
        '
        Me.edServer7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer7.Location = New System.Drawing.Point(120, 211)
        Me.edServer7.Name = "edServer7"
        Me.edServer7.Size = New System.Drawing.Size(147, 21)
        Me.edServer7.TabIndex = 50
        '
        'edDescr7
        '
        Me.edDescr7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr7.Location = New System.Drawing.Point(3, 211)
        Me.edDescr7.Name = "edDescr7"
        Me.edDescr7.Size = New System.Drawing.Size(112, 21)
        Me.edDescr7.TabIndex = 49
        '
        'ckTablet8
        '
        Me.ckTablet8.Location = New System.Drawing.Point(750, 239)
        Me.ckTablet8.Name = "ckTablet8"
        Me.ckTablet8.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet8.TabIndex = 61
        '
        'edParam8
        '
        Me.edParam8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam8.Location = New System.Drawing.Point(462, 237)
        Me.edParam8.Name = "edParam8"
        Me.edParam8.Size = New System.Drawing.Size(276, 21)
        Me.edParam8.TabIndex = 60
        '
        'edPwd8
        '
        Me.edPwd8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd8.Location = New System.Drawing.Point(366, 237)
        Me.edPwd8.Name = "edPwd8"
        Me.edPwd8.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd8.Size = New System.Drawing.Size(90, 21)
        Me.edPwd8.TabIndex = 59
        '
        'edUser8
        '
        Me.edUser8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser8.Location = New System.Drawing.Point(273, 237)
        Me.edUser8.Name = "edUser8"
        Me.edUser8.Size = New System.Drawing.Size(87, 21)
        Me.edUser8.TabIndex = 58
        '
        'edServer8
        '
        Me.edServer8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer8.Location = New System.Drawing.Point(120, 237)
        Me.edServer8.Name = "edServer8"
        Me.edServer8.Size = New System.Drawing.Size(147, 21)
        Me.edServer8.TabIndex = 57
        '
        'edDescr8
        '
        Me.edDescr8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr8.Location = New System.Drawing.Point(3, 237)
        Me.edDescr8.Name = "edDescr8"
        Me.edDescr8.Size = New System.Drawing.Size(112, 21)
        Me.edDescr8.TabIndex = 56
        '
        'ckTablet9
        '
        Me.ckTablet9.Location = New System.Drawing.Point(750, 265)
        Me.ckTablet9.Name = "ckTablet9"
        Me.ckTablet9.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet9.TabIndex = 68
        '
        'edParam9
        '
        Me.edParam9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam9.Location = New System.Drawing.Point(462, 263)
        Me.edParam9.Name = "edParam9"
        Me.edParam9.Size = New System.Drawing.Size(275, 21)
        Me.edParam9.TabIndex = 67
        '
        'edPwd9
        '
        Me.edPwd9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd9.Location = New System.Drawing.Point(366, 263)
        Me.edPwd9.Name = "edPwd9"
        Me.edPwd9.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd9.Size = New System.Drawing.Size(90, 21)
        Me.edPwd9.TabIndex = 66
        '
        'edUser9
        '
        Me.edUser9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser9.Location = New System.Drawing.Point(273, 263)
        Me.edUser9.Name = "edUser9"
        Me.edUser9.Size = New System.Drawing.Size(87, 21)
        Me.edUser9.TabIndex = 65
        '
        'edServer9
        '
        Me.edServer9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer9.Location = New System.Drawing.Point(120, 263)
        Me.edServer9.Name = "edServer9"
        Me.edServer9.Size = New System.Drawing.Size(147, 21)
        Me.edServer9.TabIndex = 64
        '
        'edDescr9
        '
        Me.edDescr9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr9.Location = New System.Drawing.Point(3, 263)
        Me.edDescr9.Name = "edDescr9"
        Me.edDescr9.Size = New System.Drawing.Size(112, 21)
        Me.edDescr9.TabIndex = 63
        '
        'ckTablet0
        '
        Me.ckTablet0.Location = New System.Drawing.Point(750, 31)
        Me.ckTablet0.Name = "ckTablet0"
        Me.ckTablet0.Size = New System.Drawing.Size(17, 19)
        Me.ckTablet0.TabIndex = 5
        '
        'edParam0
        '
        Me.edParam0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edParam0.Location = New System.Drawing.Point(462, 29)
        Me.edParam0.Name = "edParam0"
        Me.edParam0.Size = New System.Drawing.Size(276, 21)
        Me.edParam0.TabIndex = 4
        '
        'edPwd0
        '
        Me.edPwd0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edPwd0.Location = New System.Drawing.Point(366, 29)
        Me.edPwd0.Name = "edPwd0"
        Me.edPwd0.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.edPwd0.Size = New System.Drawing.Size(90, 21)
        Me.edPwd0.TabIndex = 3
        '
        'edUser0
        '
        Me.edUser0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edUser0.Location = New System.Drawing.Point(273, 29)
        Me.edUser0.Name = "edUser0"
        Me.edUser0.Size = New System.Drawing.Size(87, 21)
        Me.edUser0.TabIndex = 2
        '
        'edServer0
        '
        Me.edServer0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edServer0.Location = New System.Drawing.Point(120, 29)
        Me.edServer0.Name = "edServer0"
        Me.edServer0.Size = New System.Drawing.Size(147, 21)
        Me.edServer0.TabIndex = 1
        '
        'edDescr0
        '
        Me.edDescr0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.edDescr0.Location = New System.Drawing.Point(3, 29)
        Me.edDescr0.Name = "edDescr0"
        Me.edDescr0.Size = New System.Drawing.Size(112, 21)
        Me.edDescr0.TabIndex = 0
        '
        'ZallavexLabel1
        '
        Me.ZallavexLabel1.AutoSize = True
        Me.ZallavexLabel1.BackColor = System.Drawing.Color.Transparent
        Me.ZallavexLabel1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ZallavexLabel1.Location = New System.Drawing.Point(4, 335)
        Me.ZallavexLabel1.Margin = New System.Windows.Forms.Padding(0)
        Me.ZallavexLabel1.Name = "ZallavexLabel1"
        Me.ZallavexLabel1.Size = New System.Drawing.Size(568, 26)
        Me.ZallavexLabel1.TabIndex = 71
        Me.ZallavexLabel1.Text = "Le configurazioni definite alle daze 1 e 2 sono utilizzate per la stampa presenze" & _
    ", ognuna per la sua azienda"
        '
        'cmdSbsadmin
        '
        Me.cmdSbsadmin.Location = New System.Drawing.Point(4, 289)
        Me.cmdSbsadmin.Name = "cmdSbsadmin"
        Me.cmdSbsadmin.Size = New System.Drawing.Size(112, 26)
        Me.cmdSbsadmin.TabIndex = 72
        Me.cmdSbsadmin.Text = "SBSADMIN.exe"
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 369)
        Me.Controls.Add(Me.cmdSbsadmin)
        Me.Controls.Add(Me.ZallavexLabel1)
        Me.Controls.Add(Me.ckTablet0)
        Me.Controls.Add(Me.edParam0)
        Me.Controls.Add(Me.edPwd0)
        Me.Controls.Add(Me.edUser0)
        Me.Controls.Add(Me.edServer0)
        Me.Controls.Add(Me.edDescr0)
        Me.Controls.Add(Me.ckTablet9)
        Me.Controls.Add(Me.edParam9)
        Me.Controls.Add(Me.edPwd9)
        Me.Controls.Add(Me.edUser9)
        Me.Controls.Add(Me.edServer9)
        Me.Controls.Add(Me.edDescr9)
        Me.Controls.Add(Me.ckTablet8)
        Me.Controls.Add(Me.edParam8)
        Me.Controls.Add(Me.edPwd8)
        Me.Controls.Add(Me.edUser8)
        Me.Controls.Add(Me.edServer8)
        Me.Controls.Add(Me.edDescr8)
        Me.Controls.Add(Me.ckTablet7)
        Me.Controls.Add(Me.edParam7)
        Me.Controls.Add(Me.edPwd7)
        Me.Controls.Add(Me.edUser7)
        Me.Controls.Add(Me.edServer7)
        Me.Controls.Add(Me.edDescr7)
        Me.Controls.Add(Me.ckTablet6)
        Me.Controls.Add(Me.edParam6)
        Me.Controls.Add(Me.edPwd6)
        Me.Controls.Add(Me.edUser6)
        Me.Controls.Add(Me.edServer6)
        Me.Controls.Add(Me.edDescr6)
        Me.Controls.Add(Me.ckTablet5)
        Me.Controls.Add(Me.ckTablet4)
        Me.Controls.Add(Me.ckTablet3)
        Me.Controls.Add(Me.ckTablet2)
        Me.Controls.Add(Me.ckTablet1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.edParam5)
        Me.Controls.Add(Me.edPwd5)
        Me.Controls.Add(Me.edUser5)
        Me.Controls.Add(Me.edServer5)
        Me.Controls.Add(Me.edDescr5)
        Me.Controls.Add(Me.edParam4)
        Me.Controls.Add(Me.edPwd4)
        Me.Controls.Add(Me.edUser4)
        Me.Controls.Add(Me.edServer4)
        Me.Controls.Add(Me.edDescr4)
        Me.Controls.Add(Me.edParam3)
        Me.Controls.Add(Me.edPwd3)
        Me.Controls.Add(Me.edUser3)
        Me.Controls.Add(Me.edServer3)
        Me.Controls.Add(Me.edDescr3)
        Me.Controls.Add(Me.edParam2)
        Me.Controls.Add(Me.edPwd2)
        Me.Controls.Add(Me.edUser2)
        Me.Controls.Add(Me.edServer2)
        Me.Controls.Add(Me.edDescr2)
        Me.Controls.Add(Me.edParam1)
        Me.Controls.Add(Me.edPwd1)
        Me.Controls.Add(Me.edUser1)
        Me.Controls.Add(Me.edServer1)
        Me.Controls.Add(Me.edDescr1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.ShowInTaskbar = False
        Me.Text = "Configurazione"
        CType(Me.ckTablet1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet4.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet3.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet5.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet6.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet7.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet8.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet9.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckTablet0.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents Label1 As SytaVan.ZALLAVEXLabel
    Public WithEvents Label2 As SytaVan.ZALLAVEXLabel
    Public WithEvents Label3 As SytaVan.ZALLAVEXLabel
    Public WithEvents Label4 As SytaVan.ZALLAVEXLabel
    Public WithEvents Label5 As SytaVan.ZALLAVEXLabel
    Public WithEvents edDescr1 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer1 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser1 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd1 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edParam1 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edParam2 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd2 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser2 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer2 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr2 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edParam3 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd3 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser3 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer3 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr3 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edParam4 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd4 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser4 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer4 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr4 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edParam5 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd5 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser5 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer5 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr5 As SytaVan.ZALLAVEXTextBox
    Public WithEvents cmdOk As SytaVan.ZALLAVEXButton
    Public WithEvents Label6 As SytaVan.ZALLAVEXLabel
    Public WithEvents ckTablet1 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents ckTablet2 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents ckTablet4 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents ckTablet3 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents ckTablet5 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents ckTablet6 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents edParam6 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd6 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser6 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer6 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr6 As SytaVan.ZALLAVEXTextBox
    Public WithEvents ckTablet7 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents edParam7 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd7 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser7 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer7 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr7 As SytaVan.ZALLAVEXTextBox
    Public WithEvents ckTablet8 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents edParam8 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd8 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser8 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer8 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr8 As SytaVan.ZALLAVEXTextBox
    Public WithEvents ckTablet9 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents edParam9 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd9 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser9 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer9 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr9 As SytaVan.ZALLAVEXTextBox
    Public WithEvents ckTablet0 As SytaVan.ZALLAVEXCheckBox
    Public WithEvents edParam0 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edPwd0 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edUser0 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edServer0 As SytaVan.ZALLAVEXTextBox
    Public WithEvents edDescr0 As SytaVan.ZALLAVEXTextBox
    Public WithEvents ZallavexLabel1 As SytaVan.ZALLAVEXLabel
    Public WithEvents cmdSbsadmin As SytaVan.ZALLAVEXButton
End Class
