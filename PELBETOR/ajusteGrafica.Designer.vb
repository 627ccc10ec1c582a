Partial Class ajusteGrafica
    Inherits StudioForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents tsdbInforme As System.Windows.Forms.ToolStripDropDownButton

    Friend WithEvents APDFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ALatexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents APostScriptToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AImgenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sfdExcel As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Mostrar As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Tipo As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents ColorRecta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tstbStartG2 As System.Windows.Forms.ToolStripTextBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ajusteGrafica))
		Me.dgvPuntos = New System.Windows.Forms.DataGridView()
		Me.Mostrar = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.Tipo = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.ColorRecta = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.dgvDatos = New System.Windows.Forms.DataGridView()
		Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
		Me.tsb_parametros = New System.Windows.Forms.ToolStripButton()
		Me.GuardarToolStripButton = New System.Windows.Forms.ToolStripButton()
		Me.ImprimirToolStripButton = New System.Windows.Forms.ToolStripButton()
		Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
		Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
		Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
		Me.APostScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AImgenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.tstb_NombreProyecto = New System.Windows.Forms.ToolStripTextBox()
		Me.AyudaToolStripButton = New System.Windows.Forms.ToolStripButton()
		Me.tsdbInforme = New System.Windows.Forms.ToolStripDropDownButton()
		Me.APDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ALatexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
		Me.tstbStartG2 = New System.Windows.Forms.ToolStripTextBox()
		Me.zgcGrafica = New ModernPlotControl()
		Me.DataGridView1 = New System.Windows.Forms.DataGridView()
		Me.DataGridView2 = New System.Windows.Forms.DataGridView()
		Me.DataGridView3 = New System.Windows.Forms.DataGridView()
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.btnCancelar = New System.Windows.Forms.Button()
		Me.sfdExcel = New System.Windows.Forms.SaveFileDialog()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		CType(Me.dgvPuntos, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ToolStrip1.SuspendLayout()
		CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.SuspendLayout()
		'
		'dgvPuntos
		'
		Me.dgvPuntos.AllowDrop = True
		Me.dgvPuntos.AllowUserToAddRows = False
		Me.dgvPuntos.AllowUserToDeleteRows = False
		Me.dgvPuntos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.dgvPuntos.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		Me.dgvPuntos.BackgroundColor = System.Drawing.Color.White
		Me.dgvPuntos.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.dgvPuntos.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
		Me.dgvPuntos.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
		Me.dgvPuntos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvPuntos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Mostrar, Me.Tipo, Me.ColorRecta})
		Me.dgvPuntos.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dgvPuntos.Location = New System.Drawing.Point(3, 419)
		Me.dgvPuntos.Name = "dgvPuntos"
		Me.dgvPuntos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
		Me.dgvPuntos.Size = New System.Drawing.Size(436, 127)
		Me.dgvPuntos.TabIndex = 1
		'
		'Mostrar
		'
		Me.Mostrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Mostrar.HeaderText = "Mostrar"
		Me.Mostrar.Name = "Mostrar"
		'
		'Tipo
		'
		Me.Tipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
		Me.Tipo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Tipo.HeaderText = "Tipo"
		Me.Tipo.Items.AddRange(New Object() {"Lineal", "Exponencial", "Ambos"})
		Me.Tipo.Name = "Tipo"
		Me.Tipo.Width = 36
		'
		'ColorRecta
		'
		Me.ColorRecta.HeaderText = "Color"
		Me.ColorRecta.Name = "ColorRecta"
		Me.ColorRecta.ReadOnly = True
		'
		'dgvDatos
		'
		Me.dgvDatos.AllowDrop = True
		Me.dgvDatos.AllowUserToAddRows = False
		Me.dgvDatos.AllowUserToDeleteRows = False
		Me.dgvDatos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
		Me.dgvDatos.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
		Me.dgvDatos.BackgroundColor = System.Drawing.Color.White
		Me.dgvDatos.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.dgvDatos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvDatos.Dock = System.Windows.Forms.DockStyle.Fill
		Me.dgvDatos.Location = New System.Drawing.Point(445, 419)
		Me.dgvDatos.Name = "dgvDatos"
		Me.dgvDatos.Size = New System.Drawing.Size(436, 127)
		Me.dgvDatos.TabIndex = 2
		'
		'ToolStrip1
		'
		Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
		Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(25, 25)
		Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsb_parametros, Me.GuardarToolStripButton, Me.ImprimirToolStripButton, Me.toolStripSeparator, Me.ToolStripLabel1, Me.ToolStripDropDownButton1, Me.tstb_NombreProyecto, Me.AyudaToolStripButton, Me.tsdbInforme, Me.ToolStripLabel2, Me.tstbStartG2})
		Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
		Me.ToolStrip1.Name = "ToolStrip1"
		Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
		Me.ToolStrip1.Size = New System.Drawing.Size(884, 55)
		Me.ToolStrip1.TabIndex = 3
		Me.ToolStrip1.Text = "ToolStrip1"
		'
		'tsb_parametros
		'
		Me.tsb_parametros.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsb_parametros.Image = CType(resources.GetObject("tsb_parametros.Image"), System.Drawing.Image)
		Me.tsb_parametros.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.tsb_parametros.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsb_parametros.Name = "tsb_parametros"
		Me.tsb_parametros.Size = New System.Drawing.Size(52, 52)
		Me.tsb_parametros.Text = "Difusión"
		'
		'GuardarToolStripButton
		'
		Me.GuardarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.GuardarToolStripButton.Image = CType(resources.GetObject("GuardarToolStripButton.Image"), System.Drawing.Image)
		Me.GuardarToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.GuardarToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.GuardarToolStripButton.Name = "GuardarToolStripButton"
		Me.GuardarToolStripButton.Size = New System.Drawing.Size(52, 52)
		Me.GuardarToolStripButton.Text = "&Guardar"
		'
		'ImprimirToolStripButton
		'
		Me.ImprimirToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ImprimirToolStripButton.Image = CType(resources.GetObject("ImprimirToolStripButton.Image"), System.Drawing.Image)
		Me.ImprimirToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ImprimirToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ImprimirToolStripButton.Name = "ImprimirToolStripButton"
		Me.ImprimirToolStripButton.Size = New System.Drawing.Size(52, 52)
		Me.ImprimirToolStripButton.Text = "&Imprimir"
		Me.ImprimirToolStripButton.Visible = False
		'
		'toolStripSeparator
		'
		Me.toolStripSeparator.Name = "toolStripSeparator"
		Me.toolStripSeparator.Size = New System.Drawing.Size(6, 55)
		'
		'ToolStripLabel1
		'
		Me.ToolStripLabel1.Name = "ToolStripLabel1"
		Me.ToolStripLabel1.Size = New System.Drawing.Size(123, 52)
		Me.ToolStripLabel1.Text = "Nombre del proyecto:"
		'
		'ToolStripDropDownButton1
		'
		Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.APostScriptToolStripMenuItem, Me.AImgenToolStripMenuItem})
		Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
		Me.ToolStripDropDownButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
		Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(61, 52)
		Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
		'
		'APostScriptToolStripMenuItem
		'
		Me.APostScriptToolStripMenuItem.Image = CType(resources.GetObject("APostScriptToolStripMenuItem.Image"), System.Drawing.Image)
		Me.APostScriptToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.APostScriptToolStripMenuItem.Name = "APostScriptToolStripMenuItem"
		Me.APostScriptToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
		Me.APostScriptToolStripMenuItem.Text = "a PostScript"
		'
		'AImgenToolStripMenuItem
		'
		Me.AImgenToolStripMenuItem.Image = My.Resources.Resources.appbar_adobe_acrobat
		Me.AImgenToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.AImgenToolStripMenuItem.Name = "AImgenToolStripMenuItem"
		Me.AImgenToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
		Me.AImgenToolStripMenuItem.Text = "a PDF"
		'
		'tstb_NombreProyecto
		'
		Me.tstb_NombreProyecto.BackColor = System.Drawing.SystemColors.Control
		Me.tstb_NombreProyecto.Font = New System.Drawing.Font("Segoe UI", 9.0!)
		Me.tstb_NombreProyecto.ForeColor = System.Drawing.Color.Black
		Me.tstb_NombreProyecto.Name = "tstb_NombreProyecto"
		Me.tstb_NombreProyecto.Size = New System.Drawing.Size(174, 55)
		'
		'AyudaToolStripButton
		'
		Me.AyudaToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.AyudaToolStripButton.Image = CType(resources.GetObject("AyudaToolStripButton.Image"), System.Drawing.Image)
		Me.AyudaToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.AyudaToolStripButton.Name = "AyudaToolStripButton"
		Me.AyudaToolStripButton.Size = New System.Drawing.Size(29, 52)
		Me.AyudaToolStripButton.Text = "Ay&uda"
		Me.AyudaToolStripButton.Visible = False
		'
		'tsdbInforme
		'
		Me.tsdbInforme.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
		Me.tsdbInforme.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.APDFToolStripMenuItem, Me.ALatexToolStripMenuItem, Me.AExcelToolStripMenuItem})
		Me.tsdbInforme.Image = CType(resources.GetObject("tsdbInforme.Image"), System.Drawing.Image)
		Me.tsdbInforme.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.tsdbInforme.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.tsdbInforme.Name = "tsdbInforme"
		Me.tsdbInforme.Size = New System.Drawing.Size(61, 52)
		Me.tsdbInforme.Text = "Exportar"
		Me.tsdbInforme.Visible = False
		'
		'APDFToolStripMenuItem
		'
		Me.APDFToolStripMenuItem.Image = CType(resources.GetObject("APDFToolStripMenuItem.Image"), System.Drawing.Image)
		Me.APDFToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.APDFToolStripMenuItem.Name = "APDFToolStripMenuItem"
		Me.APDFToolStripMenuItem.Size = New System.Drawing.Size(143, 54)
		Me.APDFToolStripMenuItem.Text = "a PDF"
		'
		'ALatexToolStripMenuItem
		'
		Me.ALatexToolStripMenuItem.Image = CType(resources.GetObject("ALatexToolStripMenuItem.Image"), System.Drawing.Image)
		Me.ALatexToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.ALatexToolStripMenuItem.Name = "ALatexToolStripMenuItem"
		Me.ALatexToolStripMenuItem.Size = New System.Drawing.Size(143, 54)
		Me.ALatexToolStripMenuItem.Text = "a Latex"
		'
		'AExcelToolStripMenuItem
		'
		Me.AExcelToolStripMenuItem.Image = CType(resources.GetObject("AExcelToolStripMenuItem.Image"), System.Drawing.Image)
		Me.AExcelToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.AExcelToolStripMenuItem.Name = "AExcelToolStripMenuItem"
		Me.AExcelToolStripMenuItem.Size = New System.Drawing.Size(143, 54)
		Me.AExcelToolStripMenuItem.Text = "a Excel"
		'
		'ToolStripLabel2
		'
		Me.ToolStripLabel2.Name = "ToolStripLabel2"
		Me.ToolStripLabel2.Size = New System.Drawing.Size(69, 52)
		Me.ToolStripLabel2.Text = "Starts G2 at:"
		'
		'tstbStartG2
		'
		Me.tstbStartG2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
		Me.tstbStartG2.Name = "tstbStartG2"
		Me.tstbStartG2.Size = New System.Drawing.Size(100, 55)
		Me.tstbStartG2.Text = "0.08"
		'
		'zgcGrafica
		'
		Me.zgcGrafica.AllowDrop = True
		Me.TableLayoutPanel1.SetColumnSpan(Me.zgcGrafica, 2)
		Me.zgcGrafica.Dock = System.Windows.Forms.DockStyle.Fill
		Me.zgcGrafica.Location = New System.Drawing.Point(3, 3)
		Me.zgcGrafica.Name = "zgcGrafica"
		Me.zgcGrafica.ScrollGrace = 0R
		Me.zgcGrafica.ScrollMaxX = 0R
		Me.zgcGrafica.ScrollMaxY = 0R
		Me.zgcGrafica.ScrollMaxY2 = 0R
		Me.zgcGrafica.ScrollMinX = 0R
		Me.zgcGrafica.ScrollMinY = 0R
		Me.zgcGrafica.ScrollMinY2 = 0R
		Me.zgcGrafica.Size = New System.Drawing.Size(878, 410)
		Me.zgcGrafica.TabIndex = 4
		'
		'DataGridView1
		'
		Me.DataGridView1.AllowUserToAddRows = False
		Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.DataGridView1.Location = New System.Drawing.Point(282, 314)
		Me.DataGridView1.Name = "DataGridView1"
		Me.DataGridView1.Size = New System.Drawing.Size(811, 173)
		Me.DataGridView1.TabIndex = 5
		Me.DataGridView1.Visible = False
		'
		'DataGridView2
		'
		Me.DataGridView2.AllowUserToAddRows = False
		Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.DataGridView2.Location = New System.Drawing.Point(282, 134)
		Me.DataGridView2.Name = "DataGridView2"
		Me.DataGridView2.Size = New System.Drawing.Size(280, 173)
		Me.DataGridView2.TabIndex = 6
		Me.DataGridView2.Visible = False
		'
		'DataGridView3
		'
		Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.DataGridView3.Location = New System.Drawing.Point(569, 134)
		Me.DataGridView3.Name = "DataGridView3"
		Me.DataGridView3.Size = New System.Drawing.Size(280, 173)
		Me.DataGridView3.TabIndex = 7
		Me.DataGridView3.Visible = False
		'
		'Timer1
		'
		Me.Timer1.Interval = 500
		'
		'btnCancelar
		'
		Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnCancelar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.btnCancelar.Location = New System.Drawing.Point(3, 564)
		Me.btnCancelar.Name = "btnCancelar"
		Me.btnCancelar.Size = New System.Drawing.Size(94, 39)
		Me.btnCancelar.TabIndex = 8
		Me.btnCancelar.Text = "Cancelar"
		Me.btnCancelar.UseVisualStyleBackColor = True
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.ColumnCount = 2
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.dgvDatos, 1, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.btnCancelar, 0, 2)
		Me.TableLayoutPanel1.Controls.Add(Me.dgvPuntos, 0, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.zgcGrafica, 0, 0)
		Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 55)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 3
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 75.67567!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.32432!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(884, 606)
		Me.TableLayoutPanel1.TabIndex = 9
		'
		'ajusteGrafica
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(884, 661)
		Me.Controls.Add(Me.TableLayoutPanel1)
		Me.Controls.Add(Me.DataGridView3)
		Me.Controls.Add(Me.DataGridView2)
		Me.Controls.Add(Me.DataGridView1)
		Me.Controls.Add(Me.ToolStrip1)
		Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "ajusteGrafica"
		Me.Text = "PelbeTor: "
		CType(Me.dgvPuntos, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ToolStrip1.ResumeLayout(False)
		Me.ToolStrip1.PerformLayout()
		CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents dgvPuntos As System.Windows.Forms.DataGridView
    Friend WithEvents dgvDatos As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents GuardarToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImprimirToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AyudaToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents zgcGrafica As ModernPlotControl
    Friend WithEvents tsb_parametros As System.Windows.Forms.ToolStripButton
    Friend WithEvents tstb_NombreProyecto As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView2 As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView3 As System.Windows.Forms.DataGridView

End Class
