Partial Class SOLNONEXGrMenuVert
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Public WithEvents lbVc As ZALLAVEXLabel
    Public WithEvents lbSf As ZALLAVEXLabel
    Public WithEvents lbSft As ZALLAVEXLabel
    Public WithEvents lbEx As ZALLAVEXLabel
    Public WithEvents lbEh As ZALLAVEXLabel
    Public WithEvents lbEc As ZALLAVEXLabel
    Public WithEvents lbSv As ZALLAVEXLabel
    Public WithEvents lbSc As ZALLAVEXLabel
    Public WithEvents lbMn As ZALLAVEXLabel

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    Public Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SOLNONEXGrMenuVert))
        Me.lbSc = New SytaVan.ZALLAVEXLabel()
        Me.lbSv = New SytaVan.ZALLAVEXLabel()
        Me.lbEc = New SytaVan.ZALLAVEXLabel()
        Me.lbEh = New SytaVan.ZALLAVEXLabel()
        Me.lbEx = New SytaVan.ZALLAVEXLabel()
        Me.lbSft = New SytaVan.ZALLAVEXLabel()
        Me.lbSf = New SytaVan.ZALLAVEXLabel()
        Me.lbVc = New SytaVan.ZALLAVEXLabel()
        Me.lbMn = New SytaVan.ZALLAVEXLabel()
        Me.SuspendLayout()
        '
        'lbMn
        '
        Me.lbMn.BackColor = System.Drawing.Color.Transparent
        Me.lbMn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbMn.ForeColor = System.Drawing.Color.Blue
        Me.lbMn.Image = CType(resources.GetObject("lbMn.Image"), System.Drawing.Image)
        Me.lbMn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMn.Location = New System.Drawing.Point(-3, 0)
        Me.lbMn.Margin = New System.Windows.Forms.Padding(0)
        Me.lbMn.Name = "lbMn"
        Me.lbMn.Size = New System.Drawing.Size(21, 18)
        Me.lbMn.TabIndex = 14
        Me.lbMn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbMn.UseMnemonic = False
        '
        'lbSc
        '
        Me.lbSc.BackColor = System.Drawing.Color.Transparent
        Me.lbSc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbSc.ForeColor = System.Drawing.Color.Blue
        Me.lbSc.Image = CType(resources.GetObject("lbSc.Image"), System.Drawing.Image)
        Me.lbSc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSc.Location = New System.Drawing.Point(-3, 140)
        Me.lbSc.Margin = New System.Windows.Forms.Padding(0)
        Me.lbSc.Name = "lbSc"
        Me.lbSc.Size = New System.Drawing.Size(21, 18)
        Me.lbSc.TabIndex = 13
        Me.lbSc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSc.UseMnemonic = False
        '
        'lbSv
        '
        Me.lbSv.BackColor = System.Drawing.Color.Transparent
        Me.lbSv.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbSv.ForeColor = System.Drawing.Color.Blue
        Me.lbSv.Image = CType(resources.GetObject("lbSv.Image"), System.Drawing.Image)
        Me.lbSv.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSv.Location = New System.Drawing.Point(-3, 120)
        Me.lbSv.Margin = New System.Windows.Forms.Padding(0)
        Me.lbSv.Name = "lbSv"
        Me.lbSv.Size = New System.Drawing.Size(21, 18)
        Me.lbSv.TabIndex = 12
        Me.lbSv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSv.UseMnemonic = False
        '
        'lbEc
        '
        Me.lbEc.BackColor = System.Drawing.Color.Transparent
        Me.lbEc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbEc.Image = CType(resources.GetObject("lbEc.Image"), System.Drawing.Image)
        Me.lbEc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEc.Location = New System.Drawing.Point(-3, 100)
        Me.lbEc.Margin = New System.Windows.Forms.Padding(0)
        Me.lbEc.Name = "lbEc"
        Me.lbEc.Size = New System.Drawing.Size(21, 18)
        Me.lbEc.TabIndex = 11
        Me.lbEc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEc.UseMnemonic = False
        '
        'lbEh
        '
        Me.lbEh.BackColor = System.Drawing.Color.Transparent
        Me.lbEh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbEh.Image = CType(resources.GetObject("lbEh.Image"), System.Drawing.Image)
        Me.lbEh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEh.Location = New System.Drawing.Point(-3, 80)
        Me.lbEh.Margin = New System.Windows.Forms.Padding(0)
        Me.lbEh.Name = "lbEh"
        Me.lbEh.Size = New System.Drawing.Size(21, 18)
        Me.lbEh.TabIndex = 10
        Me.lbEh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEh.UseMnemonic = False
        '
        'lbEx
        '
        Me.lbEx.BackColor = System.Drawing.Color.Transparent
        Me.lbEx.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbEx.Image = CType(resources.GetObject("lbEx.Image"), System.Drawing.Image)
        Me.lbEx.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEx.Location = New System.Drawing.Point(-3, 60)
        Me.lbEx.Margin = New System.Windows.Forms.Padding(0)
        Me.lbEx.Name = "lbEx"
        Me.lbEx.Size = New System.Drawing.Size(21, 18)
        Me.lbEx.TabIndex = 9
        Me.lbEx.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbEx.UseMnemonic = False
        '
        'lbSft
        '
        Me.lbSft.BackColor = System.Drawing.Color.Transparent
        Me.lbSft.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbSft.ForeColor = System.Drawing.Color.Blue
        Me.lbSft.Image = CType(resources.GetObject("lbSft.Image"), System.Drawing.Image)
        Me.lbSft.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSft.Location = New System.Drawing.Point(-3, 40)
        Me.lbSft.Margin = New System.Windows.Forms.Padding(0)
        Me.lbSft.Name = "lbSft"
        Me.lbSft.Size = New System.Drawing.Size(21, 18)
        Me.lbSft.TabIndex = 5
        Me.lbSft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSft.UseMnemonic = False
        '
        'lbSf
        '
        Me.lbSf.BackColor = System.Drawing.Color.Transparent
        Me.lbSf.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbSf.ForeColor = System.Drawing.Color.Blue
        Me.lbSf.Image = CType(resources.GetObject("lbSf.Image"), System.Drawing.Image)
        Me.lbSf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSf.Location = New System.Drawing.Point(-3, 20)
        Me.lbSf.Margin = New System.Windows.Forms.Padding(0)
        Me.lbSf.Name = "lbSf"
        Me.lbSf.Size = New System.Drawing.Size(21, 18)
        Me.lbSf.TabIndex = 4
        Me.lbSf.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbSf.UseMnemonic = False
        '
        'lbVc
        '
        Me.lbVc.BackColor = System.Drawing.Color.Transparent
        Me.lbVc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbVc.Image = CType(resources.GetObject("lbVc.Image"), System.Drawing.Image)
        Me.lbVc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVc.Location = New System.Drawing.Point(-3, 160)
        Me.lbVc.Margin = New System.Windows.Forms.Padding(0)
        Me.lbVc.Name = "lbVc"
        Me.lbVc.Size = New System.Drawing.Size(21, 18)
        Me.lbVc.TabIndex = 2
        Me.lbVc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbVc.UseMnemonic = False
        Me.lbVc.Visible = False
        '
        'SOLNONEXGrMenuVert
        '
        Me.Controls.Add(Me.lbMn)
        Me.Controls.Add(Me.lbSc)
        Me.Controls.Add(Me.lbSv)
        Me.Controls.Add(Me.lbEc)
        Me.Controls.Add(Me.lbEh)
        Me.Controls.Add(Me.lbEx)
        Me.Controls.Add(Me.lbSft)
        Me.Controls.Add(Me.lbSf)
        Me.Controls.Add(Me.lbVc)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "SOLNONEXGrMenuVert"
        Me.Size = New System.Drawing.Size(20, 471)
        Me.ResumeLayout(False)

    End Sub

End Class
