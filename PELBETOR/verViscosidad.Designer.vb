<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class verViscosidad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(verViscosidad))
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbtBd = New System.Windows.Forms.RadioButton()
        Me.rbtBn = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtT_max = New System.Windows.Forms.TextBox()
        Me.txtT_min = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtA = New System.Windows.Forms.TextBox()
        Me.txtD = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtC = New System.Windows.Forms.TextBox()
        Me.txtB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pcbE2 = New System.Windows.Forms.PictureBox()
        Me.pcbE1 = New System.Windows.Forms.PictureBox()
        Me.pcbE3 = New System.Windows.Forms.PictureBox()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.pcbE2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pcbE1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pcbE3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbtBd)
        Me.GroupBox3.Controls.Add(Me.rbtBn)
        Me.GroupBox3.Location = New System.Drawing.Point(18, 66)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(203, 41)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Tipo de base"
        '
        'rbtBd
        '
        Me.rbtBd.AutoSize = True
        Me.rbtBd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtBd.Location = New System.Drawing.Point(111, 18)
        Me.rbtBd.Name = "rbtBd"
        Me.rbtBd.Size = New System.Drawing.Size(87, 17)
        Me.rbtBd.TabIndex = 1
        Me.rbtBd.Text = "Base decimal"
        Me.rbtBd.UseVisualStyleBackColor = True
        '
        'rbtBn
        '
        Me.rbtBn.AutoSize = True
        Me.rbtBn.Checked = True
        Me.rbtBn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.rbtBn.Location = New System.Drawing.Point(6, 18)
        Me.rbtBn.Name = "rbtBn"
        Me.rbtBn.Size = New System.Drawing.Size(98, 17)
        Me.rbtBn.TabIndex = 0
        Me.rbtBn.TabStop = True
        Me.rbtBn.Text = "Base neperiana"
        Me.rbtBn.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label10.Location = New System.Drawing.Point(15, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(138, 15)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "Seleccione Ecuación........"
        '
        'ComboBox1
        '
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Equation 1", "Equation 2", "Equation 3"})
        Me.ComboBox1.Location = New System.Drawing.Point(155, 12)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 20
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtT_max)
        Me.GroupBox2.Controls.Add(Me.txtT_min)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(298, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(274, 83)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Rango de temperaturas"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(243, 52)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(14, 15)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "K"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(243, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(14, 15)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "K"
        '
        'txtT_max
        '
        Me.txtT_max.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtT_max.Location = New System.Drawing.Point(137, 23)
        Me.txtT_max.Name = "txtT_max"
        Me.txtT_max.Size = New System.Drawing.Size(100, 16)
        Me.txtT_max.TabIndex = 6
        '
        'txtT_min
        '
        Me.txtT_min.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtT_min.Location = New System.Drawing.Point(137, 52)
        Me.txtT_min.Name = "txtT_min"
        Me.txtT_min.Size = New System.Drawing.Size(100, 16)
        Me.txtT_min.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(1, 23)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(135, 15)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Temperatura máxima....."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 52)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(134, 15)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Temperatura mínima....."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtA)
        Me.GroupBox1.Controls.Add(Me.txtD)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtC)
        Me.GroupBox1.Controls.Add(Me.txtB)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(18, 111)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(274, 83)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Constantes"
        '
        'txtA
        '
        Me.txtA.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtA.Location = New System.Drawing.Point(29, 25)
        Me.txtA.Name = "txtA"
        Me.txtA.Size = New System.Drawing.Size(100, 16)
        Me.txtA.TabIndex = 2
        '
        'txtD
        '
        Me.txtD.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD.Location = New System.Drawing.Point(158, 54)
        Me.txtD.Name = "txtD"
        Me.txtD.Size = New System.Drawing.Size(100, 16)
        Me.txtD.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "A.."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(135, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 15)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "D.."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(20, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "B.."
        '
        'txtC
        '
        Me.txtC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtC.Location = New System.Drawing.Point(158, 25)
        Me.txtC.Name = "txtC"
        Me.txtC.Size = New System.Drawing.Size(100, 16)
        Me.txtC.TabIndex = 4
        '
        'txtB
        '
        Me.txtB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtB.Location = New System.Drawing.Point(28, 54)
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(100, 16)
        Me.txtB.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(135, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 15)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "C.."
        '
        'txtNombre
        '
        Me.txtNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNombre.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNombre.Location = New System.Drawing.Point(155, 44)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(121, 16)
        Me.txtNombre.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(138, 15)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Nombre............................."
        '
        'pcbE2
        '
        Me.pcbE2.Image = CType(resources.GetObject("pcbE2.Image"), System.Drawing.Image)
        Me.pcbE2.Location = New System.Drawing.Point(325, 13)
        Me.pcbE2.Name = "pcbE2"
        Me.pcbE2.Size = New System.Drawing.Size(138, 43)
        Me.pcbE2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pcbE2.TabIndex = 23
        Me.pcbE2.TabStop = False
        '
        'pcbE1
        '
        Me.pcbE1.Image = CType(resources.GetObject("pcbE1.Image"), System.Drawing.Image)
        Me.pcbE1.Location = New System.Drawing.Point(325, 10)
        Me.pcbE1.Name = "pcbE1"
        Me.pcbE1.Size = New System.Drawing.Size(91, 41)
        Me.pcbE1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pcbE1.TabIndex = 22
        Me.pcbE1.TabStop = False
        '
        'pcbE3
        '
        Me.pcbE3.Image = CType(resources.GetObject("pcbE3.Image"), System.Drawing.Image)
        Me.pcbE3.Location = New System.Drawing.Point(325, 12)
        Me.pcbE3.Name = "pcbE3"
        Me.pcbE3.Size = New System.Drawing.Size(200, 47)
        Me.pcbE3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pcbE3.TabIndex = 15
        Me.pcbE3.TabStop = False
        '
        'verViscosidad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 201)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.pcbE2)
        Me.Controls.Add(Me.pcbE1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtNombre)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pcbE3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "verViscosidad"
        Me.Text = "Viscosidad"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.pcbE2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pcbE1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pcbE3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtBd As System.Windows.Forms.RadioButton
    Friend WithEvents rbtBn As System.Windows.Forms.RadioButton
    Friend WithEvents pcbE2 As System.Windows.Forms.PictureBox
    Friend WithEvents pcbE1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtT_max As System.Windows.Forms.TextBox
    Friend WithEvents txtT_min As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtA As System.Windows.Forms.TextBox
    Friend WithEvents txtD As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtC As System.Windows.Forms.TextBox
    Friend WithEvents txtB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pcbE3 As System.Windows.Forms.PictureBox
End Class
