<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class opcionesInformaGrafica
    Inherits StudioForm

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
        Me.components = New System.ComponentModel.Container()
        Me.chkDatosGrInvestigacion = New System.Windows.Forms.CheckBox()
        Me.chkLogotipo = New System.Windows.Forms.CheckBox()
        Me.chkNombre = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkeMail = New System.Windows.Forms.CheckBox()
        Me.chkTelefono = New System.Windows.Forms.CheckBox()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnVolver = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkDatosGrInvestigacion
        '
        Me.chkDatosGrInvestigacion.AutoSize = True
        Me.chkDatosGrInvestigacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDatosGrInvestigacion.Location = New System.Drawing.Point(6, 19)
        Me.chkDatosGrInvestigacion.Name = "chkDatosGrInvestigacion"
        Me.chkDatosGrInvestigacion.Size = New System.Drawing.Size(131, 17)
        Me.chkDatosGrInvestigacion.TabIndex = 0
        Me.chkDatosGrInvestigacion.Text = "Datos de identificación"
        Me.chkDatosGrInvestigacion.UseVisualStyleBackColor = True
        '
        'chkLogotipo
        '
        Me.chkLogotipo.AutoSize = True
        Me.chkLogotipo.Enabled = False
        Me.chkLogotipo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkLogotipo.Location = New System.Drawing.Point(28, 42)
        Me.chkLogotipo.Name = "chkLogotipo"
        Me.chkLogotipo.Size = New System.Drawing.Size(67, 17)
        Me.chkLogotipo.TabIndex = 1
        Me.chkLogotipo.Text = "Logotipo "
        Me.chkLogotipo.UseVisualStyleBackColor = True
        '
        'chkNombre
        '
        Me.chkNombre.AutoSize = True
        Me.chkNombre.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkNombre.Location = New System.Drawing.Point(6, 19)
        Me.chkNombre.Name = "chkNombre"
        Me.chkNombre.Size = New System.Drawing.Size(112, 17)
        Me.chkNombre.TabIndex = 2
        Me.chkNombre.Text = "Nombre y apellidos"
        Me.chkNombre.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkDatosGrInvestigacion)
        Me.GroupBox1.Controls.Add(Me.chkLogotipo)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(215, 72)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mostrar datos del grupo de investigación"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkTelefono)
        Me.GroupBox2.Controls.Add(Me.chkeMail)
        Me.GroupBox2.Controls.Add(Me.chkNombre)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 90)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(215, 89)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mostrar datos del investigador"
        '
        'chkeMail
        '
        Me.chkeMail.AutoSize = True
        Me.chkeMail.Enabled = False
        Me.chkeMail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkeMail.Location = New System.Drawing.Point(28, 65)
        Me.chkeMail.Name = "chkeMail"
        Me.chkeMail.Size = New System.Drawing.Size(48, 17)
        Me.chkeMail.TabIndex = 1
        Me.chkeMail.Text = "eMail"
        Me.chkeMail.UseVisualStyleBackColor = True
        '
        'chkTelefono
        '
        Me.chkTelefono.AutoSize = True
        Me.chkTelefono.Enabled = False
        Me.chkTelefono.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkTelefono.Location = New System.Drawing.Point(28, 42)
        Me.chkTelefono.Name = "chkTelefono"
        Me.chkTelefono.Size = New System.Drawing.Size(65, 17)
        Me.chkTelefono.TabIndex = 3
        Me.chkTelefono.Text = "Teléfono"
        Me.chkTelefono.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Location = New System.Drawing.Point(71, 185)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 5
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnVolver
        '
        Me.btnVolver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVolver.Location = New System.Drawing.Point(152, 185)
        Me.btnVolver.Name = "btnVolver"
        Me.btnVolver.Size = New System.Drawing.Size(75, 23)
        Me.btnVolver.TabIndex = 6
        Me.btnVolver.Text = "Volver"
        Me.btnVolver.UseVisualStyleBackColor = True
        '
        'opcionesInformaGrafica
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(237, 216)
        Me.Controls.Add(Me.btnVolver)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "opcionesInformaGrafica"
        Me.Opacity = 0R
        Me.Text = "Opciones de informe"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents chkDatosGrInvestigacion As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogotipo As System.Windows.Forms.CheckBox
    Friend WithEvents chkNombre As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkTelefono As System.Windows.Forms.CheckBox
    Friend WithEvents chkeMail As System.Windows.Forms.CheckBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnVolver As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
End Class
