<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class nuevoPatron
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(nuevoPatron))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.txtm = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDe = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDem = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtD1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbxNucleos = New System.Windows.Forms.ComboBox()
        Me.btnNnucleo = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnVolver = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtr = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbDTSE = New System.Windows.Forms.RadioButton()
        Me.rbDTSEBPP = New System.Windows.Forms.RadioButton()
        Me.rbSTEBPP = New System.Windows.Forms.RadioButton()
        Me.rbPGSE = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbSeno = New System.Windows.Forms.RadioButton()
        Me.rbRectangular = New System.Windows.Forms.RadioButton()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.txtTemp_patron = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.ToolTipProximaVersion = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtDminBPP = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(80, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(18, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "D:"
        '
        'txtD
        '
        Me.txtD.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtD.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtD.Location = New System.Drawing.Point(104, 29)
        Me.txtD.Name = "txtD"
        Me.txtD.Size = New System.Drawing.Size(95, 16)
        Me.txtD.TabIndex = 1
        '
        'txtm
        '
        Me.txtm.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtm.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtm.Location = New System.Drawing.Point(407, 29)
        Me.txtm.Name = "txtm"
        Me.txtm.Size = New System.Drawing.Size(95, 16)
        Me.txtm.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(380, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "m:"
        '
        'txtDe
        '
        Me.txtDe.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDe.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDe.Location = New System.Drawing.Point(104, 54)
        Me.txtDe.Name = "txtDe"
        Me.txtDe.Size = New System.Drawing.Size(95, 16)
        Me.txtDe.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(80, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(18, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "∆:"
        '
        'txtDem
        '
        Me.txtDem.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDem.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDem.Location = New System.Drawing.Point(407, 54)
        Me.txtDem.Name = "txtDem"
        Me.txtDem.Size = New System.Drawing.Size(95, 16)
        Me.txtDem.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(384, 55)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "δ:"
        '
        'txtD1
        '
        Me.txtD1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtD1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtD1.Location = New System.Drawing.Point(104, 104)
        Me.txtD1.Name = "txtD1"
        Me.txtD1.Size = New System.Drawing.Size(95, 16)
        Me.txtD1.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(61, 105)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 15)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "D1(s):"
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(353, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 15)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Núcleo:"
        '
        'cbxNucleos
        '
        Me.cbxNucleos.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxNucleos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbxNucleos.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxNucleos.FormattingEnabled = True
        Me.cbxNucleos.Location = New System.Drawing.Point(407, 78)
        Me.cbxNucleos.Name = "cbxNucleos"
        Me.cbxNucleos.Size = New System.Drawing.Size(95, 23)
        Me.cbxNucleos.TabIndex = 11
        '
        'btnNnucleo
        '
        Me.btnNnucleo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNnucleo.Location = New System.Drawing.Point(306, 253)
        Me.btnNnucleo.Name = "btnNnucleo"
        Me.btnNnucleo.Size = New System.Drawing.Size(94, 39)
        Me.btnNnucleo.TabIndex = 12
        Me.btnNnucleo.Text = "Nuevo núcleo"
        Me.btnNnucleo.UseVisualStyleBackColor = True
        Me.btnNnucleo.Visible = False
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAceptar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(407, 253)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(94, 39)
        Me.btnAceptar.TabIndex = 13
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnVolver
        '
        Me.btnVolver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVolver.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVolver.Location = New System.Drawing.Point(508, 253)
        Me.btnVolver.Name = "btnVolver"
        Me.btnVolver.Size = New System.Drawing.Size(94, 39)
        Me.btnVolver.TabIndex = 14
        Me.btnVolver.Text = "Volver"
        Me.btnVolver.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(84, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(14, 15)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "r:"
        '
        'txtr
        '
        Me.txtr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtr.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtr.Location = New System.Drawing.Point(104, 79)
        Me.txtr.Name = "txtr"
        Me.txtr.Size = New System.Drawing.Size(95, 16)
        Me.txtr.TabIndex = 16
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox1, 2)
        Me.GroupBox1.Controls.Add(Me.rbDTSE)
        Me.GroupBox1.Controls.Add(Me.rbDTSEBPP)
        Me.GroupBox1.Controls.Add(Me.rbSTEBPP)
        Me.GroupBox1.Controls.Add(Me.rbPGSE)
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(104, 167)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(193, 66)
        Me.GroupBox1.TabIndex = 18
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
        'GroupBox2
        '
        Me.GroupBox2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox2, 2)
        Me.GroupBox2.Controls.Add(Me.rbSeno)
        Me.GroupBox2.Controls.Add(Me.rbRectangular)
        Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(306, 167)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(193, 66)
        Me.GroupBox2.TabIndex = 19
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
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(205, 130)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(14, 15)
        Me.Label26.TabIndex = 32
        Me.Label26.Text = "K"
        '
        'txtTemp_patron
        '
        Me.txtTemp_patron.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtTemp_patron.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemp_patron.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTemp_patron.Location = New System.Drawing.Point(104, 129)
        Me.txtTemp_patron.Name = "txtTemp_patron"
        Me.txtTemp_patron.Size = New System.Drawing.Size(80, 16)
        Me.txtTemp_patron.TabIndex = 31
        '
        'Label24
        '
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(20, 130)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(78, 15)
        Me.Label24.TabIndex = 30
        Me.Label24.Text = "Temperatura:"
        '
        'ToolTipProximaVersion
        '
        Me.ToolTipProximaVersion.ShowAlways = True
        Me.ToolTipProximaVersion.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTipProximaVersion.ToolTipTitle = "Hola"
        '
        'txtDminBPP
        '
        Me.txtDminBPP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDminBPP.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDminBPP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDminBPP.Location = New System.Drawing.Point(407, 104)
        Me.txtDminBPP.Name = "txtDminBPP"
        Me.txtDminBPP.Size = New System.Drawing.Size(95, 16)
        Me.txtDminBPP.TabIndex = 35
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(360, 105)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(41, 15)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "δ BPP:"
        '
        'PictureBox5
        '
        Me.PictureBox5.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(508, 103)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 36
        Me.PictureBox5.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(205, 53)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 33
        Me.PictureBox3.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(508, 53)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(27, 19)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 21
        Me.PictureBox4.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(205, 28)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(82, 19)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 19
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(508, 78)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(82, 19)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 17
        Me.PictureBox1.TabStop = False
        '
        'txtNombre
        '
        Me.txtNombre.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNombre.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre.Location = New System.Drawing.Point(104, 4)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(95, 16)
        Me.txtNombre.TabIndex = 66
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(44, 5)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(54, 15)
        Me.Label9.TabIndex = 65
        Me.Label9.Text = "Nombre:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnVolver, 5, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.btnAceptar, 4, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label26, 2, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.btnNnucleo, 3, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox5, 5, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtTemp_patron, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtNombre, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label24, 0, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDminBPP, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtD, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox3, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox2, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtm, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox4, 5, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 5, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtr, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtD1, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDe, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.cbxNucleos, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDem, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 3, 6)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 8
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66666!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(607, 302)
        Me.TableLayoutPanel1.TabIndex = 67
        '
        'nuevoPatron
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(607, 302)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "nuevoPatron"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Nuevo patrón"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents txtD As TextBox
    Friend WithEvents txtm As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtDe As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtDem As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtD1 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents cbxNucleos As ComboBox
    Friend WithEvents btnNnucleo As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnVolver As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents txtr As TextBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents rbDTSE As RadioButton
    Friend WithEvents rbDTSEBPP As RadioButton
    Friend WithEvents rbSTEBPP As RadioButton
    Friend WithEvents rbPGSE As RadioButton
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents rbSeno As RadioButton
    Friend WithEvents rbRectangular As RadioButton
    Friend WithEvents Label26 As Label
    Friend WithEvents txtTemp_patron As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents ToolTipProximaVersion As ToolTip
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents txtDminBPP As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents txtNombre As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
End Class
