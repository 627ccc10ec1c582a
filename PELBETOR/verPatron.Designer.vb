<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class verPatron
    Inherits StudioForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(verPatron))
        Me.txtDminBPP = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtTemp_patron = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbSeno = New System.Windows.Forms.RadioButton()
        Me.rbRectangular = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbDTSE = New System.Windows.Forms.RadioButton()
        Me.rbDTSEBPP = New System.Windows.Forms.RadioButton()
        Me.rbSTEBPP = New System.Windows.Forms.RadioButton()
        Me.rbPGSE = New System.Windows.Forms.RadioButton()
        Me.txtr = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbxNucleos = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtD1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDem = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDe = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtm = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtGiro = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtDminBPP
        '
        Me.txtDminBPP.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDminBPP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDminBPP.Location = New System.Drawing.Point(291, 150)
        Me.txtDminBPP.Name = "txtDminBPP"
        Me.txtDminBPP.ReadOnly = True
        Me.txtDminBPP.Size = New System.Drawing.Size(100, 16)
        Me.txtDminBPP.TabIndex = 61
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(244, 150)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(41, 15)
        Me.Label8.TabIndex = 60
        Me.Label8.Text = "δ BPP:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(176, 152)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(14, 15)
        Me.Label26.TabIndex = 58
        Me.Label26.Text = "K"
        '
        'txtTemp_patron
        '
        Me.txtTemp_patron.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemp_patron.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTemp_patron.Location = New System.Drawing.Point(90, 151)
        Me.txtTemp_patron.Name = "txtTemp_patron"
        Me.txtTemp_patron.ReadOnly = True
        Me.txtTemp_patron.Size = New System.Drawing.Size(80, 16)
        Me.txtTemp_patron.TabIndex = 57
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(6, 151)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(78, 15)
        Me.Label24.TabIndex = 56
        Me.Label24.Text = "Temperatura:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbSeno)
        Me.GroupBox2.Controls.Add(Me.rbRectangular)
        Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(214, 176)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(193, 66)
        Me.GroupBox2.TabIndex = 54
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Forma del gradiente del pulso"
        '
        'rbSeno
        '
        Me.rbSeno.AutoSize = True
        Me.rbSeno.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbSeno.Location = New System.Drawing.Point(6, 42)
        Me.rbSeno.Name = "rbSeno"
        Me.rbSeno.Size = New System.Drawing.Size(84, 19)
        Me.rbSeno.TabIndex = 4
        Me.rbSeno.Text = "forma seno"
        Me.rbSeno.UseVisualStyleBackColor = True
        '
        'rbRectangular
        '
        Me.rbRectangular.AutoSize = True
        Me.rbRectangular.Checked = True
        Me.rbRectangular.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbRectangular.Location = New System.Drawing.Point(6, 19)
        Me.rbRectangular.Name = "rbRectangular"
        Me.rbRectangular.Size = New System.Drawing.Size(119, 19)
        Me.rbRectangular.TabIndex = 0
        Me.rbRectangular.TabStop = True
        Me.rbRectangular.Text = "forma rectangular"
        Me.rbRectangular.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbDTSE)
        Me.GroupBox1.Controls.Add(Me.rbDTSEBPP)
        Me.GroupBox1.Controls.Add(Me.rbSTEBPP)
        Me.GroupBox1.Controls.Add(Me.rbPGSE)
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(15, 176)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(193, 66)
        Me.GroupBox1.TabIndex = 52
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Secuencia de pulsos"
        '
        'rbDTSE
        '
        Me.rbDTSE.AutoSize = True
        Me.rbDTSE.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbDTSE.Location = New System.Drawing.Point(107, 19)
        Me.rbDTSE.Name = "rbDTSE"
        Me.rbDTSE.Size = New System.Drawing.Size(51, 19)
        Me.rbDTSE.TabIndex = 4
        Me.rbDTSE.Text = "DTSE"
        Me.rbDTSE.UseVisualStyleBackColor = True
        '
        'rbDTSEBPP
        '
        Me.rbDTSEBPP.AutoSize = True
        Me.rbDTSEBPP.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbDTSEBPP.Location = New System.Drawing.Point(107, 42)
        Me.rbDTSEBPP.Name = "rbDTSEBPP"
        Me.rbDTSEBPP.Size = New System.Drawing.Size(77, 19)
        Me.rbDTSEBPP.TabIndex = 3
        Me.rbDTSEBPP.Text = "DTSE-BPP"
        Me.rbDTSEBPP.UseVisualStyleBackColor = True
        '
        'rbSTEBPP
        '
        Me.rbSTEBPP.AutoSize = True
        Me.rbSTEBPP.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbSTEBPP.Location = New System.Drawing.Point(6, 42)
        Me.rbSTEBPP.Name = "rbSTEBPP"
        Me.rbSTEBPP.Size = New System.Drawing.Size(69, 19)
        Me.rbSTEBPP.TabIndex = 2
        Me.rbSTEBPP.Text = "STE-BPP"
        Me.rbSTEBPP.UseVisualStyleBackColor = True
        '
        'rbPGSE
        '
        Me.rbPGSE.AutoSize = True
        Me.rbPGSE.Checked = True
        Me.rbPGSE.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbPGSE.Location = New System.Drawing.Point(6, 19)
        Me.rbPGSE.Name = "rbPGSE"
        Me.rbPGSE.Size = New System.Drawing.Size(90, 19)
        Me.rbPGSE.TabIndex = 0
        Me.rbPGSE.TabStop = True
        Me.rbPGSE.Text = "PGSE/PGSTE"
        Me.rbPGSE.UseVisualStyleBackColor = True
        '
        'txtr
        '
        Me.txtr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtr.Location = New System.Drawing.Point(70, 92)
        Me.txtr.Name = "txtr"
        Me.txtr.ReadOnly = True
        Me.txtr.Size = New System.Drawing.Size(100, 16)
        Me.txtr.TabIndex = 50
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(50, 92)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 15)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = "r:"
        '
        'cbxNucleos
        '
        Me.cbxNucleos.Enabled = False
        Me.cbxNucleos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbxNucleos.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxNucleos.FormattingEnabled = True
        Me.cbxNucleos.Location = New System.Drawing.Point(291, 86)
        Me.cbxNucleos.Name = "cbxNucleos"
        Me.cbxNucleos.Size = New System.Drawing.Size(100, 23)
        Me.cbxNucleos.TabIndex = 48
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(237, 89)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 15)
        Me.Label6.TabIndex = 47
        Me.Label6.Text = "Núcleo:"
        '
        'txtD1
        '
        Me.txtD1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtD1.Location = New System.Drawing.Point(70, 121)
        Me.txtD1.Name = "txtD1"
        Me.txtD1.ReadOnly = True
        Me.txtD1.Size = New System.Drawing.Size(100, 16)
        Me.txtD1.TabIndex = 46
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(27, 121)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 15)
        Me.Label5.TabIndex = 45
        Me.Label5.Text = "D1(s):"
        '
        'txtDem
        '
        Me.txtDem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDem.Location = New System.Drawing.Point(291, 63)
        Me.txtDem.Name = "txtDem"
        Me.txtDem.ReadOnly = True
        Me.txtDem.Size = New System.Drawing.Size(100, 16)
        Me.txtDem.TabIndex = 44
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(268, 63)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 15)
        Me.Label4.TabIndex = 43
        Me.Label4.Text = "δ:"
        '
        'txtDe
        '
        Me.txtDe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDe.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDe.Location = New System.Drawing.Point(70, 63)
        Me.txtDe.Name = "txtDe"
        Me.txtDe.ReadOnly = True
        Me.txtDe.Size = New System.Drawing.Size(100, 16)
        Me.txtDe.TabIndex = 42
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(46, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(18, 15)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "∆:"
        '
        'txtm
        '
        Me.txtm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtm.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtm.Location = New System.Drawing.Point(291, 31)
        Me.txtm.Name = "txtm"
        Me.txtm.ReadOnly = True
        Me.txtm.Size = New System.Drawing.Size(100, 16)
        Me.txtm.TabIndex = 40
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(264, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 15)
        Me.Label2.TabIndex = 39
        Me.Label2.Text = "m:"
        '
        'txtD
        '
        Me.txtD.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtD.Location = New System.Drawing.Point(70, 34)
        Me.txtD.Name = "txtD"
        Me.txtD.ReadOnly = True
        Me.txtD.Size = New System.Drawing.Size(100, 16)
        Me.txtD.TabIndex = 38
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(46, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 15)
        Me.Label1.TabIndex = 37
        Me.Label1.Text = "D:"
        '
        'txtNombre
        '
        Me.txtNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNombre.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre.Location = New System.Drawing.Point(70, 12)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.ReadOnly = True
        Me.txtNombre.Size = New System.Drawing.Size(100, 16)
        Me.txtNombre.TabIndex = 64
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(10, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(54, 15)
        Me.Label9.TabIndex = 63
        Me.Label9.Text = "Nombre:"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Image = My.Resources.Resources.appbar_close
        Me.Button1.Location = New System.Drawing.Point(452, 205)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(31, 37)
        Me.Button1.TabIndex = 65
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(397, 148)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 62
        Me.PictureBox5.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(176, 59)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 59
        Me.PictureBox3.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(397, 59)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 55
        Me.PictureBox4.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(176, 30)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(82, 19)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 53
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(397, 84)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(82, 22)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 51
        Me.PictureBox1.TabStop = False
        '
        'txtGiro
        '
        Me.txtGiro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtGiro.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGiro.Location = New System.Drawing.Point(291, 122)
        Me.txtGiro.Name = "txtGiro"
        Me.txtGiro.ReadOnly = True
        Me.txtGiro.Size = New System.Drawing.Size(100, 16)
        Me.txtGiro.TabIndex = 67
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(173, 122)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(112, 15)
        Me.Label10.TabIndex = 66
        Me.Label10.Text = "Cte. Giromagnética:"
        '
        'verPatron
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(495, 249)
        Me.Controls.Add(Me.txtGiro)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.PictureBox5)
        Me.Controls.Add(Me.txtDminBPP)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.txtTemp_patron)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.txtr)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.cbxNucleos)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtD1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtDem)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtDe)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtm)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtD)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "verPatron"
        Me.Text = "Patrón"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents txtDminBPP As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents Label26 As Label
    Friend WithEvents txtTemp_patron As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents rbSeno As RadioButton
    Friend WithEvents rbRectangular As RadioButton
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rbDTSE As RadioButton
    Friend WithEvents rbDTSEBPP As RadioButton
    Friend WithEvents rbSTEBPP As RadioButton
    Friend WithEvents rbPGSE As RadioButton
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents txtr As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents cbxNucleos As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtD1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtDem As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtDe As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtm As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtD As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtNombre As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents txtGiro As TextBox
    Friend WithEvents Label10 As Label
End Class
