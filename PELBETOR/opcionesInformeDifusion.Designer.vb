<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class opcionesInformeDifusion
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAsunto = New System.Windows.Forms.TextBox()
        Me.txtTitulo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtKeywords = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkDatosGrInvestigacion = New System.Windows.Forms.CheckBox()
        Me.chkLogotipo = New System.Windows.Forms.CheckBox()
        Me.chkTelefono = New System.Windows.Forms.CheckBox()
        Me.chkeMail = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkNombre = New System.Windows.Forms.CheckBox()
        Me.btnVolver = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkGRegresion = New System.Windows.Forms.CheckBox()
        Me.chkFTamaño = New System.Windows.Forms.CheckBox()
        Me.chkFViscos = New System.Windows.Forms.CheckBox()
        Me.chkDifusion = New System.Windows.Forms.CheckBox()
        Me.chkPatrón = New System.Windows.Forms.CheckBox()
        Me.chkMuestra = New System.Windows.Forms.CheckBox()
        Me.chkPuntos = New System.Windows.Forms.CheckBox()
        Me.chkCExperimento = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Key words:"
        '
        'txtAsunto
        '
        Me.txtAsunto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAsunto.Location = New System.Drawing.Point(15, 57)
        Me.txtAsunto.Name = "txtAsunto"
        Me.txtAsunto.Size = New System.Drawing.Size(213, 13)
        Me.txtAsunto.TabIndex = 1
        '
        'txtTitulo
        '
        Me.txtTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTitulo.Location = New System.Drawing.Point(15, 25)
        Me.txtTitulo.Name = "txtTitulo"
        Me.txtTitulo.Size = New System.Drawing.Size(213, 13)
        Me.txtTitulo.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Asunto:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Texto:"
        '
        'Timer2
        '
        '
        'Timer1
        '
        '
        'txtKeywords
        '
        Me.txtKeywords.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtKeywords.Location = New System.Drawing.Point(15, 89)
        Me.txtKeywords.Name = "txtKeywords"
        Me.txtKeywords.Size = New System.Drawing.Size(213, 13)
        Me.txtKeywords.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkDatosGrInvestigacion)
        Me.GroupBox1.Controls.Add(Me.chkLogotipo)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 108)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(215, 72)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mostrar datos de la organización"
        '
        'chkDatosGrInvestigacion
        '
        Me.chkDatosGrInvestigacion.AutoSize = True
        Me.chkDatosGrInvestigacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDatosGrInvestigacion.Location = New System.Drawing.Point(6, 19)
        Me.chkDatosGrInvestigacion.Name = "chkDatosGrInvestigacion"
        Me.chkDatosGrInvestigacion.Size = New System.Drawing.Size(140, 17)
        Me.chkDatosGrInvestigacion.TabIndex = 0
        Me.chkDatosGrInvestigacion.Text = "Datos de la organización"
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
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkTelefono)
        Me.GroupBox2.Controls.Add(Me.chkeMail)
        Me.GroupBox2.Controls.Add(Me.chkNombre)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 186)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(215, 89)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mostrar datos del usuario"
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
        'btnVolver
        '
        Me.btnVolver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVolver.Location = New System.Drawing.Point(155, 496)
        Me.btnVolver.Name = "btnVolver"
        Me.btnVolver.Size = New System.Drawing.Size(75, 23)
        Me.btnVolver.TabIndex = 7
        Me.btnVolver.Text = "Volver"
        Me.btnVolver.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAceptar.Location = New System.Drawing.Point(74, 496)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkGRegresion)
        Me.GroupBox3.Controls.Add(Me.chkFTamaño)
        Me.GroupBox3.Controls.Add(Me.chkFViscos)
        Me.GroupBox3.Controls.Add(Me.chkDifusion)
        Me.GroupBox3.Controls.Add(Me.chkPatrón)
        Me.GroupBox3.Controls.Add(Me.chkMuestra)
        Me.GroupBox3.Controls.Add(Me.chkPuntos)
        Me.GroupBox3.Controls.Add(Me.chkCExperimento)
        Me.GroupBox3.Location = New System.Drawing.Point(15, 281)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(213, 209)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Mostar datos del experimento"
        '
        'chkGRegresion
        '
        Me.chkGRegresion.AutoSize = True
        Me.chkGRegresion.Enabled = False
        Me.chkGRegresion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkGRegresion.Location = New System.Drawing.Point(28, 65)
        Me.chkGRegresion.Name = "chkGRegresion"
        Me.chkGRegresion.Size = New System.Drawing.Size(112, 17)
        Me.chkGRegresion.TabIndex = 1
        Me.chkGRegresion.Text = "Grafia de regresión"
        Me.chkGRegresion.UseVisualStyleBackColor = True
        '
        'chkFTamaño
        '
        Me.chkFTamaño.AutoSize = True
        Me.chkFTamaño.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFTamaño.Location = New System.Drawing.Point(6, 180)
        Me.chkFTamaño.Name = "chkFTamaño"
        Me.chkFTamaño.Size = New System.Drawing.Size(146, 17)
        Me.chkFTamaño.TabIndex = 7
        Me.chkFTamaño.Text = "Forma y tamaño molecular"
        Me.chkFTamaño.UseVisualStyleBackColor = True
        '
        'chkFViscos
        '
        Me.chkFViscos.AutoSize = True
        Me.chkFViscos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkFViscos.Location = New System.Drawing.Point(6, 134)
        Me.chkFViscos.Name = "chkFViscos"
        Me.chkFViscos.Size = New System.Drawing.Size(90, 17)
        Me.chkFViscos.TabIndex = 5
        Me.chkFViscos.Text = "Fluido viscoso"
        Me.chkFViscos.UseVisualStyleBackColor = True
        '
        'chkDifusion
        '
        Me.chkDifusion.AutoSize = True
        Me.chkDifusion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDifusion.Location = New System.Drawing.Point(6, 157)
        Me.chkDifusion.Name = "chkDifusion"
        Me.chkDifusion.Size = New System.Drawing.Size(61, 17)
        Me.chkDifusion.TabIndex = 6
        Me.chkDifusion.Text = "Difusión"
        Me.chkDifusion.UseVisualStyleBackColor = True
        '
        'chkPatrón
        '
        Me.chkPatrón.AutoSize = True
        Me.chkPatrón.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPatrón.Location = New System.Drawing.Point(6, 111)
        Me.chkPatrón.Name = "chkPatrón"
        Me.chkPatrón.Size = New System.Drawing.Size(126, 17)
        Me.chkPatrón.TabIndex = 4
        Me.chkPatrón.Text = "Parámetros del patrón"
        Me.chkPatrón.UseVisualStyleBackColor = True
        '
        'chkMuestra
        '
        Me.chkMuestra.AutoSize = True
        Me.chkMuestra.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMuestra.Location = New System.Drawing.Point(6, 88)
        Me.chkMuestra.Name = "chkMuestra"
        Me.chkMuestra.Size = New System.Drawing.Size(142, 17)
        Me.chkMuestra.TabIndex = 3
        Me.chkMuestra.Text = "Parámetros de la muestra"
        Me.chkMuestra.UseVisualStyleBackColor = True
        '
        'chkPuntos
        '
        Me.chkPuntos.AutoSize = True
        Me.chkPuntos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPuntos.Location = New System.Drawing.Point(6, 42)
        Me.chkPuntos.Name = "chkPuntos"
        Me.chkPuntos.Size = New System.Drawing.Size(104, 17)
        Me.chkPuntos.TabIndex = 2
        Me.chkPuntos.Text = "Puntos ajustados"
        Me.chkPuntos.UseVisualStyleBackColor = True
        '
        'chkCExperimento
        '
        Me.chkCExperimento.AutoSize = True
        Me.chkCExperimento.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkCExperimento.Location = New System.Drawing.Point(6, 19)
        Me.chkCExperimento.Name = "chkCExperimento"
        Me.chkCExperimento.Size = New System.Drawing.Size(173, 17)
        Me.chkCExperimento.TabIndex = 0
        Me.chkCExperimento.Text = "Caracterización del experimento"
        Me.chkCExperimento.UseVisualStyleBackColor = True
        '
        'opcionesInformeDifusion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(244, 527)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtAsunto)
        Me.Controls.Add(Me.txtTitulo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtKeywords)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.btnVolver)
        Me.Controls.Add(Me.btnAceptar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "opcionesInformeDifusion"
        Me.Text = "Informe excel difusión"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents txtAsunto As TextBox
    Friend WithEvents txtTitulo As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Timer2 As Timer
    Friend WithEvents Timer1 As Timer
    Friend WithEvents txtKeywords As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents chkDatosGrInvestigacion As CheckBox
    Friend WithEvents chkLogotipo As CheckBox
    Friend WithEvents chkTelefono As CheckBox
    Friend WithEvents chkeMail As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents chkNombre As CheckBox
    Friend WithEvents btnVolver As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents chkCExperimento As CheckBox
    Friend WithEvents chkPuntos As CheckBox
    Friend WithEvents chkPatrón As CheckBox
    Friend WithEvents chkMuestra As CheckBox
    Friend WithEvents chkFViscos As CheckBox
    Friend WithEvents chkDifusion As CheckBox
    Friend WithEvents chkFTamaño As CheckBox
    Friend WithEvents chkGRegresion As CheckBox
End Class
