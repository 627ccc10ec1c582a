<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gestionProyectos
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblEspectro = New System.Windows.Forms.Label()
        Me.btnAbrirAnalisis = New System.Windows.Forms.Button()
        Me.zgcEspectro = New ModernPlotControl()
        Me.ArchivedSpectrumNotice = New System.Windows.Forms.Label()
        Me.lblRectas = New System.Windows.Forms.Label()
        Me.dgvRectas = New System.Windows.Forms.DataGridView()
        Me.Mostrar = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Tipo = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.ColorRecta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.zgcRectas = New ModernPlotControl()
        Me.SavedReportPlotNotice = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.dgvRectas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblEspectro, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnAbrirAnalisis, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.zgcEspectro, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblRectas, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.dgvRectas, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.zgcRectas, 1, 3)
        Me.TableLayoutPanel1.SetColumnSpan(Me.zgcEspectro, 2)
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblRectas, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'lblEspectro
        '
        Me.lblEspectro.AutoSize = True
        Me.lblEspectro.Name = "lblEspectro"
        Me.lblEspectro.Text = "Espectro"
        '
        'btnAbrirAnalisis
        '
        Me.btnAbrirAnalisis.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnAbrirAnalisis.AutoSize = True
        Me.btnAbrirAnalisis.Name = "btnAbrirAnalisis"
        Me.btnAbrirAnalisis.Text = "Abrir análisis"
        '
        'zgcEspectro
        '
        Me.zgcEspectro.Controls.Add(Me.ArchivedSpectrumNotice)
        Me.zgcEspectro.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcEspectro.Name = "zgcEspectro"
        '
        'ArchivedSpectrumNotice
        '
        Me.ArchivedSpectrumNotice.Dock = System.Windows.Forms.DockStyle.Top
        Me.ArchivedSpectrumNotice.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.ArchivedSpectrumNotice.BackColor = System.Drawing.Color.LightYellow
        Me.ArchivedSpectrumNotice.Height = 60
        Me.ArchivedSpectrumNotice.Name = "ArchivedSpectrumNotice"
        Me.ArchivedSpectrumNotice.Visible = False
        '
        'lblRectas
        '
        Me.lblRectas.AutoSize = True
        Me.lblRectas.Name = "lblRectas"
        Me.lblRectas.Text = "Rectas de atenuación"
        '
        'dgvRectas
        '
        Me.dgvRectas.AllowUserToAddRows = False
        Me.dgvRectas.AllowUserToDeleteRows = False
        Me.dgvRectas.BackgroundColor = System.Drawing.Color.White
        Me.dgvRectas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Mostrar, Me.Tipo, Me.ColorRecta})
        Me.dgvRectas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRectas.Name = "dgvRectas"
        '
        'Mostrar
        '
        Me.Mostrar.HeaderText = "Mostrar"
        Me.Mostrar.Name = "Mostrar"
        '
        'Tipo
        '
        Me.Tipo.HeaderText = "Tipo"
        Me.Tipo.Items.AddRange(New Object() {"Lineal", "Exponencial", "Ambos"})
        Me.Tipo.Name = "Tipo"
        '
        'ColorRecta
        '
        Me.ColorRecta.HeaderText = "Color"
        Me.ColorRecta.Name = "ColorRecta"
        Me.ColorRecta.ReadOnly = True
        '
        'zgcRectas
        '
        Me.zgcRectas.Controls.Add(Me.SavedReportPlotNotice)
        Me.zgcRectas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcRectas.Name = "zgcRectas"
        '
        'SavedReportPlotNotice
        '
        Me.SavedReportPlotNotice.Dock = System.Windows.Forms.DockStyle.Top
        Me.SavedReportPlotNotice.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.SavedReportPlotNotice.BackColor = System.Drawing.Color.LightYellow
        Me.SavedReportPlotNotice.Height = 60
        Me.SavedReportPlotNotice.Name = "SavedReportPlotNotice"
        Me.SavedReportPlotNotice.Visible = False
        '
        'gestionProyectos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 640)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "gestionProyectos"
        Me.Text = "Experimento"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.dgvRectas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblEspectro As System.Windows.Forms.Label
    Friend WithEvents btnAbrirAnalisis As System.Windows.Forms.Button
    Friend WithEvents zgcEspectro As ModernPlotControl
    Friend WithEvents ArchivedSpectrumNotice As System.Windows.Forms.Label
    Friend WithEvents lblRectas As System.Windows.Forms.Label
    Friend WithEvents dgvRectas As System.Windows.Forms.DataGridView
    Friend WithEvents Mostrar As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Tipo As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColorRecta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents zgcRectas As ModernPlotControl
    Friend WithEvents SavedReportPlotNotice As System.Windows.Forms.Label
End Class
