<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class visorPDF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(visorPDF))
        Me.HeadingLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.ReportPathTextBox = New System.Windows.Forms.TextBox()
        Me.OpenPdfButton = New System.Windows.Forms.Button()
        Me.SaveCopyButton = New System.Windows.Forms.Button()
        Me.OpenFolderButton = New System.Windows.Forms.Button()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'HeadingLabel
        '
        Me.HeadingLabel.AutoSize = True
        Me.HeadingLabel.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold)
        Me.HeadingLabel.Location = New System.Drawing.Point(24, 24)
        Me.HeadingLabel.Name = "HeadingLabel"
        Me.HeadingLabel.Text = "Informe PDF"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.Location = New System.Drawing.Point(26, 76)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(624, 58)
        Me.DescriptionLabel.Text = "Abre el informe generado con tu lector PDF habitual o guarda una copia."
        '
        'ReportPathTextBox
        '
        Me.ReportPathTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportPathTextBox.Location = New System.Drawing.Point(28, 140)
        Me.ReportPathTextBox.Name = "ReportPathTextBox"
        Me.ReportPathTextBox.Size = New System.Drawing.Size(624, 23)
        Me.ReportPathTextBox.ReadOnly = True
        Me.ReportPathTextBox.TabIndex = 0
        '
        'OpenPdfButton
        '
        Me.OpenPdfButton.Location = New System.Drawing.Point(28, 194)
        Me.OpenPdfButton.Name = "OpenPdfButton"
        Me.OpenPdfButton.Size = New System.Drawing.Size(142, 34)
        Me.OpenPdfButton.TabIndex = 1
        Me.OpenPdfButton.Text = "Abrir PDF"
        Me.OpenPdfButton.UseVisualStyleBackColor = True
        '
        'SaveCopyButton
        '
        Me.SaveCopyButton.Location = New System.Drawing.Point(182, 194)
        Me.SaveCopyButton.Name = "SaveCopyButton"
        Me.SaveCopyButton.Size = New System.Drawing.Size(156, 34)
        Me.SaveCopyButton.TabIndex = 2
        Me.SaveCopyButton.Text = "Guardar copia…"
        Me.SaveCopyButton.UseVisualStyleBackColor = True
        '
        'OpenFolderButton
        '
        Me.OpenFolderButton.Location = New System.Drawing.Point(350, 194)
        Me.OpenFolderButton.Name = "OpenFolderButton"
        Me.OpenFolderButton.Size = New System.Drawing.Size(150, 34)
        Me.OpenFolderButton.TabIndex = 3
        Me.OpenFolderButton.Text = "Abrir carpeta"
        Me.OpenFolderButton.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(510, 256)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(142, 34)
        Me.CloseButton.TabIndex = 4
        Me.CloseButton.Text = "Cerrar"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'visorPDF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 314)
        Me.MinimumSize = New System.Drawing.Size(696, 353)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Controls.Add(Me.HeadingLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ReportPathTextBox)
        Me.Controls.Add(Me.OpenPdfButton)
        Me.Controls.Add(Me.SaveCopyButton)
        Me.Controls.Add(Me.OpenFolderButton)
        Me.Controls.Add(Me.CloseButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "visorPDF"
        Me.Text = "PelbeTor: informe PDF"
        Me.AcceptButton = Me.OpenPdfButton
        Me.CancelButton = Me.CloseButton
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents HeadingLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ReportPathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenPdfButton As System.Windows.Forms.Button
    Friend WithEvents SaveCopyButton As System.Windows.Forms.Button
    Friend WithEvents OpenFolderButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button

End Class
