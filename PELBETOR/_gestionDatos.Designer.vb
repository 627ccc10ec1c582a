<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class _gestionDatos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(_gestionDatos))
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.NaviBar1 = New Guifreaks.Navisuite.NaviBar(Me.components)
        Me.nbFunciones = New Guifreaks.Navisuite.NaviBand(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tvProyectos = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tvOperaciones = New System.Windows.Forms.TreeView()
        Me.nbDatosSistema = New Guifreaks.Navisuite.NaviBand(Me.components)
        Me.tvDatosSistema = New System.Windows.Forms.TreeView()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.NaviBar1.SuspendLayout()
        Me.nbFunciones.ClientArea.SuspendLayout()
        Me.nbFunciones.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.nbDatosSistema.ClientArea.SuspendLayout()
        Me.nbDatosSistema.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainer1)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(1287, 603)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.Size = New System.Drawing.Size(1287, 628)
        Me.ToolStripContainer1.TabIndex = 0
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.NaviBar1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SplitContainer1.Size = New System.Drawing.Size(1287, 603)
        Me.SplitContainer1.SplitterDistance = 250
        Me.SplitContainer1.TabIndex = 0
        '
        'NaviBar1
        '
        Me.NaviBar1.ActiveBand = Me.nbFunciones
        Me.NaviBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.NaviBar1.Controls.Add(Me.nbDatosSistema)
        Me.NaviBar1.Controls.Add(Me.nbFunciones)
        Me.NaviBar1.Cursor = System.Windows.Forms.Cursors.Default
        Me.NaviBar1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NaviBar1.LayoutStyle = CType(8, Guifreaks.Navisuite.NaviLayoutStyle)
        Me.NaviBar1.Location = New System.Drawing.Point(0, 0)
        Me.NaviBar1.Name = "NaviBar1"
        Me.NaviBar1.Size = New System.Drawing.Size(250, 603)
        Me.NaviBar1.TabIndex = 0
        Me.NaviBar1.Text = "NaviBar1"
        Me.NaviBar1.VisibleLargeButtons = 3
        '
        'nbFunciones
        '
        '
        'nbFunciones.ClientArea
        '
        Me.nbFunciones.ClientArea.Controls.Add(Me.TableLayoutPanel1)
        Me.nbFunciones.ClientArea.LayoutStyle = CType(0, Guifreaks.Navisuite.NaviLayoutStyle)
        Me.nbFunciones.ClientArea.Location = New System.Drawing.Point(0, 0)
        Me.nbFunciones.ClientArea.Name = "ClientArea"
        Me.nbFunciones.ClientArea.Size = New System.Drawing.Size(248, 474)
        Me.nbFunciones.ClientArea.TabIndex = 0
        Me.nbFunciones.LargeImage = My.Resources.Resources.appbar_cell1
        Me.nbFunciones.LargeImageIndex = 0
        Me.nbFunciones.LayoutStyle = CType(0, Guifreaks.Navisuite.NaviLayoutStyle)
        Me.nbFunciones.Location = New System.Drawing.Point(1, 27)
        Me.nbFunciones.Name = "nbFunciones"
        Me.nbFunciones.Size = New System.Drawing.Size(248, 474)
        Me.nbFunciones.SmallImage = My.Resources.Resources.appbar_cell_functionpequeño24
        Me.nbFunciones.SmallImageIndex = 0
        Me.nbFunciones.TabIndex = 17
        Me.nbFunciones.Text = "Operaciones"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox2, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(248, 474)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'GroupBox1
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox1, 2)
        Me.GroupBox1.Controls.Add(Me.tvProyectos)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(242, 325)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Experiment viewer"
        '
        'tvProyectos
        '
        Me.tvProyectos.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tvProyectos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvProyectos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvProyectos.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvProyectos.ImageIndex = 0
        Me.tvProyectos.ImageList = Me.ImageList1
        Me.tvProyectos.Location = New System.Drawing.Point(3, 23)
        Me.tvProyectos.Name = "tvProyectos"
        Me.tvProyectos.SelectedImageIndex = 0
        Me.tvProyectos.Size = New System.Drawing.Size(236, 299)
        Me.tvProyectos.TabIndex = 3
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "test_tube.png")
        Me.ImageList1.Images.SetKeyName(1, "appbar.vector.rectangle.png")
        Me.ImageList1.Images.SetKeyName(2, "appbar.layer.png")
        Me.ImageList1.Images.SetKeyName(3, "appbar.tournament.bracket.png")
        Me.ImageList1.Images.SetKeyName(4, "appbar.nucleo.png")
        Me.ImageList1.Images.SetKeyName(5, "60-signpost.png")
        '
        'GroupBox2
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.GroupBox2, 2)
        Me.GroupBox2.Controls.Add(Me.tvOperaciones)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 334)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(242, 137)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Functions"
        '
        'tvOperaciones
        '
        Me.tvOperaciones.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tvOperaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvOperaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvOperaciones.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvOperaciones.Location = New System.Drawing.Point(3, 23)
        Me.tvOperaciones.Name = "tvOperaciones"
        Me.tvOperaciones.Size = New System.Drawing.Size(236, 111)
        Me.tvOperaciones.TabIndex = 3
        '
        'nbDatosSistema
        '
        '
        'nbDatosSistema.ClientArea
        '
        Me.nbDatosSistema.ClientArea.Controls.Add(Me.tvDatosSistema)
        Me.nbDatosSistema.ClientArea.LayoutStyle = CType(0, Guifreaks.Navisuite.NaviLayoutStyle)
        Me.nbDatosSistema.ClientArea.Location = New System.Drawing.Point(0, 0)
        Me.nbDatosSistema.ClientArea.Name = "ClientArea"
        Me.nbDatosSistema.ClientArea.Size = New System.Drawing.Size(1, 1)
        Me.nbDatosSistema.ClientArea.TabIndex = 0
        Me.nbDatosSistema.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbDatosSistema.LargeImage = My.Resources.Resources.FILE___BATCH_14
        Me.nbDatosSistema.LargeImageIndex = 0
        Me.nbDatosSistema.LayoutStyle = CType(0, Guifreaks.Navisuite.NaviLayoutStyle)
        Me.nbDatosSistema.Location = New System.Drawing.Point(1, 27)
        Me.nbDatosSistema.Name = "nbDatosSistema"
        Me.nbDatosSistema.Size = New System.Drawing.Size(0, 0)
        Me.nbDatosSistema.SmallImage = My.Resources.Resources.FILE___BATCH_14
        Me.nbDatosSistema.SmallImageIndex = 0
        Me.nbDatosSistema.TabIndex = 8
        Me.nbDatosSistema.Text = "Datos del sistema"
        '
        'tvDatosSistema
        '
        Me.tvDatosSistema.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.tvDatosSistema.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvDatosSistema.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvDatosSistema.ImageIndex = 0
        Me.tvDatosSistema.ImageList = Me.ImageList1
        Me.tvDatosSistema.Location = New System.Drawing.Point(0, 0)
        Me.tvDatosSistema.Name = "tvDatosSistema"
        Me.tvDatosSistema.SelectedImageIndex = 0
        Me.tvDatosSistema.Size = New System.Drawing.Size(1, 1)
        Me.tvDatosSistema.TabIndex = 3
        '
        '_gestionDatos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1287, 628)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Name = "_gestionDatos"
        Me.Text = "Gestión de datos del sistema"
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.NaviBar1.ResumeLayout(False)
        Me.nbFunciones.ClientArea.ResumeLayout(False)
        Me.nbFunciones.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.nbDatosSistema.ClientArea.ResumeLayout(False)
        Me.nbDatosSistema.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents NaviBar1 As Guifreaks.Navisuite.NaviBar
    Friend WithEvents nbDatosSistema As Guifreaks.Navisuite.NaviBand
    Friend WithEvents tvDatosSistema As System.Windows.Forms.TreeView
    Friend WithEvents nbFunciones As Guifreaks.Navisuite.NaviBand
    Friend WithEvents tvOperaciones As System.Windows.Forms.TreeView
    Friend WithEvents tvProyectos As System.Windows.Forms.TreeView
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
