<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gestionDatos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gestionDatos))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkT_Rectas = New System.Windows.Forms.CheckBox()
        Me.dgvDatos = New System.Windows.Forms.DataGridView()
        Me.BindingNavigator1 = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.BindingNavigatorAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingSourceProyectos = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingNavigatorCountItem = New System.Windows.Forms.ToolStripLabel()
        Me.BindingNavigatorDeleteItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveFirstItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMovePreviousItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorPositionItem = New System.Windows.Forms.ToolStripTextBox()
        Me.BindingNavigatorMoveNextItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorMoveLastItem = New System.Windows.Forms.ToolStripButton()
        Me.BindingNavigatorSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.zgcP_Sistema = New PELBETOR.ModernPlotControl()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dgvPuntos = New System.Windows.Forms.DataGridView()
        Me.dgvProyectos = New System.Windows.Forms.DataGridView()
        Me.txtFecha = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtRuta = New System.Windows.Forms.TextBox()
        Me.txtNombre = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.btnAcutalizarParametros = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dgvMisecuencia = New System.Windows.Forms.DataGridView()
        Me.lbMisecuenciaNombre = New System.Windows.Forms.Label()
        Me.txtMisecuenciaNombre = New System.Windows.Forms.TextBox()
        Me.bnMisecuencia = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton()
        Me.bsMisecuencia = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton10 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripTextBox2 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton11 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton12 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.gbPatrones = New System.Windows.Forms.GroupBox()
        Me.bnPatrontes = New System.Windows.Forms.BindingNavigator(Me.components)
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.bsPatrones = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripTextBox1 = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.dgvPatrones = New System.Windows.Forms.DataGridView()
        Me.txtPendientePatrones = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCoeficienteDifusion = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lbNombrePatron = New System.Windows.Forms.Label()
        Me.txtNombrePatrones = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BindingSourcePuntos = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourceDatos = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourcePpuntos = New System.Windows.Forms.BindingSource(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BindingNavigator1.SuspendLayout()
        CType(Me.BindingSourceProyectos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPuntos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvProyectos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvMisecuencia, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bnMisecuencia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.bnMisecuencia.SuspendLayout()
        CType(Me.bsMisecuencia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPatrones.SuspendLayout()
        CType(Me.bnPatrontes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.bnPatrontes.SuspendLayout()
        CType(Me.bsPatrones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPatrones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourcePuntos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourcePpuntos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1307, 749)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.chkT_Rectas)
        Me.TabPage1.Controls.Add(Me.dgvDatos)
        Me.TabPage1.Controls.Add(Me.BindingNavigator1)
        Me.TabPage1.Controls.Add(Me.zgcP_Sistema)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.dgvPuntos)
        Me.TabPage1.Controls.Add(Me.dgvProyectos)
        Me.TabPage1.Controls.Add(Me.txtFecha)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.txtRuta)
        Me.TabPage1.Controls.Add(Me.txtNombre)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1299, 718)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Proyectos en el sistema"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(327, 381)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(104, 15)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Puntos de la recta:"
        '
        'chkT_Rectas
        '
        Me.chkT_Rectas.AutoSize = True
        Me.chkT_Rectas.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkT_Rectas.Location = New System.Drawing.Point(494, 76)
        Me.chkT_Rectas.Name = "chkT_Rectas"
        Me.chkT_Rectas.Size = New System.Drawing.Size(168, 19)
        Me.chkT_Rectas.TabIndex = 12
        Me.chkT_Rectas.Text = "Representar todas las rectas"
        Me.chkT_Rectas.UseVisualStyleBackColor = True
        '
        'dgvDatos
        '
        Me.dgvDatos.AllowUserToAddRows = False
        Me.dgvDatos.BackgroundColor = System.Drawing.Color.White
        Me.dgvDatos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvDatos.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvDatos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDatos.Location = New System.Drawing.Point(330, 399)
        Me.dgvDatos.Name = "dgvDatos"
        Me.dgvDatos.Size = New System.Drawing.Size(410, 167)
        Me.dgvDatos.TabIndex = 11
        '
        'BindingNavigator1
        '
        Me.BindingNavigator1.AddNewItem = Me.BindingNavigatorAddNewItem
        Me.BindingNavigator1.BindingSource = Me.BindingSourceProyectos
        Me.BindingNavigator1.CountItem = Me.BindingNavigatorCountItem
        Me.BindingNavigator1.DeleteItem = Me.BindingNavigatorDeleteItem
        Me.BindingNavigator1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BindingNavigatorMoveFirstItem, Me.BindingNavigatorMovePreviousItem, Me.BindingNavigatorPositionItem, Me.BindingNavigatorCountItem, Me.BindingNavigatorMoveNextItem, Me.BindingNavigatorMoveLastItem, Me.BindingNavigatorSeparator2, Me.BindingNavigatorAddNewItem, Me.BindingNavigatorDeleteItem})
        Me.BindingNavigator1.Location = New System.Drawing.Point(3, 3)
        Me.BindingNavigator1.MoveFirstItem = Me.BindingNavigatorMoveFirstItem
        Me.BindingNavigator1.MoveLastItem = Me.BindingNavigatorMoveLastItem
        Me.BindingNavigator1.MoveNextItem = Me.BindingNavigatorMoveNextItem
        Me.BindingNavigator1.MovePreviousItem = Me.BindingNavigatorMovePreviousItem
        Me.BindingNavigator1.Name = "BindingNavigator1"
        Me.BindingNavigator1.PositionItem = Me.BindingNavigatorPositionItem
        Me.BindingNavigator1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.BindingNavigator1.Size = New System.Drawing.Size(1293, 25)
        Me.BindingNavigator1.TabIndex = 10
        Me.BindingNavigator1.Text = "BindingNavigator1"
        '
        'BindingNavigatorAddNewItem
        '
        Me.BindingNavigatorAddNewItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorAddNewItem.Image = CType(resources.GetObject("BindingNavigatorAddNewItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorAddNewItem.Name = "BindingNavigatorAddNewItem"
        Me.BindingNavigatorAddNewItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorAddNewItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorAddNewItem.Text = "Agregar nuevo"
        Me.BindingNavigatorAddNewItem.Visible = False
        '
        'BindingNavigatorCountItem
        '
        Me.BindingNavigatorCountItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.BindingNavigatorCountItem.Name = "BindingNavigatorCountItem"
        Me.BindingNavigatorCountItem.Size = New System.Drawing.Size(37, 22)
        Me.BindingNavigatorCountItem.Text = "de {0}"
        Me.BindingNavigatorCountItem.ToolTipText = "Número total de elementos"
        '
        'BindingNavigatorDeleteItem
        '
        Me.BindingNavigatorDeleteItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorDeleteItem.Image = CType(resources.GetObject("BindingNavigatorDeleteItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorDeleteItem.Name = "BindingNavigatorDeleteItem"
        Me.BindingNavigatorDeleteItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorDeleteItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorDeleteItem.Text = "Eliminar"
        '
        'BindingNavigatorMoveFirstItem
        '
        Me.BindingNavigatorMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveFirstItem.Image = CType(resources.GetObject("BindingNavigatorMoveFirstItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveFirstItem.Name = "BindingNavigatorMoveFirstItem"
        Me.BindingNavigatorMoveFirstItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveFirstItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveFirstItem.Text = "Mover primero"
        '
        'BindingNavigatorMovePreviousItem
        '
        Me.BindingNavigatorMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMovePreviousItem.Image = CType(resources.GetObject("BindingNavigatorMovePreviousItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMovePreviousItem.Name = "BindingNavigatorMovePreviousItem"
        Me.BindingNavigatorMovePreviousItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMovePreviousItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMovePreviousItem.Text = "Mover anterior"
        '
        'BindingNavigatorPositionItem
        '
        Me.BindingNavigatorPositionItem.AccessibleName = "Posición"
        Me.BindingNavigatorPositionItem.AutoSize = False
        Me.BindingNavigatorPositionItem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BindingNavigatorPositionItem.Name = "BindingNavigatorPositionItem"
        Me.BindingNavigatorPositionItem.Size = New System.Drawing.Size(50, 16)
        Me.BindingNavigatorPositionItem.Text = "0"
        Me.BindingNavigatorPositionItem.ToolTipText = "Posición actual"
        '
        'BindingNavigatorMoveNextItem
        '
        Me.BindingNavigatorMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveNextItem.Image = CType(resources.GetObject("BindingNavigatorMoveNextItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveNextItem.Name = "BindingNavigatorMoveNextItem"
        Me.BindingNavigatorMoveNextItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveNextItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveNextItem.Text = "Mover siguiente"
        '
        'BindingNavigatorMoveLastItem
        '
        Me.BindingNavigatorMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BindingNavigatorMoveLastItem.Image = CType(resources.GetObject("BindingNavigatorMoveLastItem.Image"), System.Drawing.Image)
        Me.BindingNavigatorMoveLastItem.Name = "BindingNavigatorMoveLastItem"
        Me.BindingNavigatorMoveLastItem.RightToLeftAutoMirrorImage = True
        Me.BindingNavigatorMoveLastItem.Size = New System.Drawing.Size(23, 22)
        Me.BindingNavigatorMoveLastItem.Text = "Mover último"
        '
        'BindingNavigatorSeparator2
        '
        Me.BindingNavigatorSeparator2.Name = "BindingNavigatorSeparator2"
        Me.BindingNavigatorSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'zgcP_Sistema
        '
        Me.zgcP_Sistema.AllowDrop = True
        Me.zgcP_Sistema.Location = New System.Drawing.Point(746, 32)
        Me.zgcP_Sistema.Name = "zgcP_Sistema"
        Me.zgcP_Sistema.ScrollGrace = 0R
        Me.zgcP_Sistema.ScrollMaxX = 0R
        Me.zgcP_Sistema.ScrollMaxY = 0R
        Me.zgcP_Sistema.ScrollMaxY2 = 0R
        Me.zgcP_Sistema.ScrollMinX = 0R
        Me.zgcP_Sistema.ScrollMinY = 0R
        Me.zgcP_Sistema.ScrollMinY2 = 0R
        Me.zgcP_Sistema.Size = New System.Drawing.Size(547, 346)
        Me.zgcP_Sistema.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 381)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 15)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Recta:"
        '
        'dgvPuntos
        '
        Me.dgvPuntos.AllowUserToAddRows = False
        Me.dgvPuntos.BackgroundColor = System.Drawing.Color.White
        Me.dgvPuntos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPuntos.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvPuntos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPuntos.Location = New System.Drawing.Point(11, 399)
        Me.dgvPuntos.Name = "dgvPuntos"
        Me.dgvPuntos.Size = New System.Drawing.Size(313, 167)
        Me.dgvPuntos.TabIndex = 8
        '
        'dgvProyectos
        '
        Me.dgvProyectos.AllowUserToAddRows = False
        Me.dgvProyectos.BackgroundColor = System.Drawing.Color.White
        Me.dgvProyectos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvProyectos.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvProyectos.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvProyectos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProyectos.Location = New System.Drawing.Point(11, 94)
        Me.dgvProyectos.Name = "dgvProyectos"
        Me.dgvProyectos.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvProyectos.Size = New System.Drawing.Size(729, 284)
        Me.dgvProyectos.TabIndex = 0
        '
        'txtFecha
        '
        Me.txtFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFecha.Location = New System.Drawing.Point(156, 53)
        Me.txtFecha.Name = "txtFecha"
        Me.txtFecha.Size = New System.Drawing.Size(150, 16)
        Me.txtFecha.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(146, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Fecha . . . . . . . . . . . . . . . . . ."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nombre del proyecto . . . ."
        '
        'txtRuta
        '
        Me.txtRuta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtRuta.Location = New System.Drawing.Point(156, 76)
        Me.txtRuta.Name = "txtRuta"
        Me.txtRuta.Size = New System.Drawing.Size(332, 16)
        Me.txtRuta.TabIndex = 5
        '
        'txtNombre
        '
        Me.txtNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNombre.Location = New System.Drawing.Point(156, 31)
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(332, 16)
        Me.txtNombre.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(145, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Ruta . . . . . . . . . . . . . . . . . . ."
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.btnAcutalizarParametros)
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Controls.Add(Me.gbPatrones)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1299, 718)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Datos en el sistema"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnAcutalizarParametros
        '
        Me.btnAcutalizarParametros.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAcutalizarParametros.Image = CType(resources.GetObject("btnAcutalizarParametros.Image"), System.Drawing.Image)
        Me.btnAcutalizarParametros.Location = New System.Drawing.Point(8, 673)
        Me.btnAcutalizarParametros.Name = "btnAcutalizarParametros"
        Me.btnAcutalizarParametros.Size = New System.Drawing.Size(94, 39)
        Me.btnAcutalizarParametros.TabIndex = 8
        Me.btnAcutalizarParametros.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dgvMisecuencia)
        Me.GroupBox1.Controls.Add(Me.lbMisecuenciaNombre)
        Me.GroupBox1.Controls.Add(Me.txtMisecuenciaNombre)
        Me.GroupBox1.Controls.Add(Me.bnMisecuencia)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 370)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(542, 297)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mis Secuencias"
        '
        'dgvMisecuencia
        '
        Me.dgvMisecuencia.AllowUserToAddRows = False
        Me.dgvMisecuencia.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvMisecuencia.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvMisecuencia.BackgroundColor = System.Drawing.Color.White
        Me.dgvMisecuencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvMisecuencia.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvMisecuencia.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvMisecuencia.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMisecuencia.Location = New System.Drawing.Point(6, 99)
        Me.dgvMisecuencia.Name = "dgvMisecuencia"
        Me.dgvMisecuencia.ReadOnly = True
        Me.dgvMisecuencia.Size = New System.Drawing.Size(521, 192)
        Me.dgvMisecuencia.TabIndex = 12
        '
        'lbMisecuenciaNombre
        '
        Me.lbMisecuenciaNombre.AutoSize = True
        Me.lbMisecuenciaNombre.Location = New System.Drawing.Point(6, 77)
        Me.lbMisecuenciaNombre.Name = "lbMisecuenciaNombre"
        Me.lbMisecuenciaNombre.Size = New System.Drawing.Size(129, 15)
        Me.lbMisecuenciaNombre.TabIndex = 13
        Me.lbMisecuenciaNombre.Text = "Nombre.........................."
        '
        'txtMisecuenciaNombre
        '
        Me.txtMisecuenciaNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtMisecuenciaNombre.Location = New System.Drawing.Point(141, 77)
        Me.txtMisecuenciaNombre.Name = "txtMisecuenciaNombre"
        Me.txtMisecuenciaNombre.Size = New System.Drawing.Size(182, 16)
        Me.txtMisecuenciaNombre.TabIndex = 12
        '
        'bnMisecuencia
        '
        Me.bnMisecuencia.AddNewItem = Me.ToolStripButton7
        Me.bnMisecuencia.BindingSource = Me.bsMisecuencia
        Me.bnMisecuencia.CountItem = Me.ToolStripLabel2
        Me.bnMisecuencia.DeleteItem = Me.ToolStripButton8
        Me.bnMisecuencia.Dock = System.Windows.Forms.DockStyle.None
        Me.bnMisecuencia.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton9, Me.ToolStripButton10, Me.ToolStripTextBox2, Me.ToolStripLabel2, Me.ToolStripButton11, Me.ToolStripButton12, Me.ToolStripSeparator2, Me.ToolStripButton7, Me.ToolStripButton8})
        Me.bnMisecuencia.Location = New System.Drawing.Point(9, 19)
        Me.bnMisecuencia.MoveFirstItem = Me.ToolStripButton9
        Me.bnMisecuencia.MoveLastItem = Me.ToolStripButton12
        Me.bnMisecuencia.MoveNextItem = Me.ToolStripButton11
        Me.bnMisecuencia.MovePreviousItem = Me.ToolStripButton10
        Me.bnMisecuencia.Name = "bnMisecuencia"
        Me.bnMisecuencia.PositionItem = Me.ToolStripTextBox2
        Me.bnMisecuencia.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.bnMisecuencia.Size = New System.Drawing.Size(367, 55)
        Me.bnMisecuencia.TabIndex = 12
        Me.bnMisecuencia.Text = "BindingNavigator2"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = CType(resources.GetObject("ToolStripButton7.Image"), System.Drawing.Image)
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton7.Size = New System.Drawing.Size(23, 52)
        Me.ToolStripButton7.Text = "Agregar nuevo"
        Me.ToolStripButton7.Visible = False
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(37, 52)
        Me.ToolStripLabel2.Text = "de {0}"
        Me.ToolStripLabel2.ToolTipText = "Número total de elementos"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.ToolStripButton8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton8.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton8.Text = "Eliminar"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton9.Image = CType(resources.GetObject("ToolStripButton9.Image"), System.Drawing.Image)
        Me.ToolStripButton9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripButton9.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton9.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton9.Text = "Mover primero"
        '
        'ToolStripButton10
        '
        Me.ToolStripButton10.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton10.Image = CType(resources.GetObject("ToolStripButton10.Image"), System.Drawing.Image)
        Me.ToolStripButton10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton10.Name = "ToolStripButton10"
        Me.ToolStripButton10.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton10.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton10.Text = "Mover anterior"
        '
        'ToolStripTextBox2
        '
        Me.ToolStripTextBox2.AccessibleName = "Posición"
        Me.ToolStripTextBox2.AutoSize = False
        Me.ToolStripTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolStripTextBox2.Name = "ToolStripTextBox2"
        Me.ToolStripTextBox2.Size = New System.Drawing.Size(50, 16)
        Me.ToolStripTextBox2.Text = "0"
        Me.ToolStripTextBox2.ToolTipText = "Posición actual"
        '
        'ToolStripButton11
        '
        Me.ToolStripButton11.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton11.Image = CType(resources.GetObject("ToolStripButton11.Image"), System.Drawing.Image)
        Me.ToolStripButton11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton11.Name = "ToolStripButton11"
        Me.ToolStripButton11.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton11.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton11.Text = "Mover siguiente"
        '
        'ToolStripButton12
        '
        Me.ToolStripButton12.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton12.Image = CType(resources.GetObject("ToolStripButton12.Image"), System.Drawing.Image)
        Me.ToolStripButton12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton12.Name = "ToolStripButton12"
        Me.ToolStripButton12.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton12.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton12.Text = "Mover último"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 55)
        '
        'gbPatrones
        '
        Me.gbPatrones.Controls.Add(Me.bnPatrontes)
        Me.gbPatrones.Controls.Add(Me.dgvPatrones)
        Me.gbPatrones.Controls.Add(Me.txtPendientePatrones)
        Me.gbPatrones.Controls.Add(Me.Label7)
        Me.gbPatrones.Controls.Add(Me.txtCoeficienteDifusion)
        Me.gbPatrones.Controls.Add(Me.Label6)
        Me.gbPatrones.Controls.Add(Me.lbNombrePatron)
        Me.gbPatrones.Controls.Add(Me.txtNombrePatrones)
        Me.gbPatrones.Location = New System.Drawing.Point(8, 6)
        Me.gbPatrones.Name = "gbPatrones"
        Me.gbPatrones.Size = New System.Drawing.Size(1268, 358)
        Me.gbPatrones.TabIndex = 2
        Me.gbPatrones.TabStop = False
        Me.gbPatrones.Text = "Patrones"
        '
        'bnPatrontes
        '
        Me.bnPatrontes.AddNewItem = Me.ToolStripButton1
        Me.bnPatrontes.BindingSource = Me.bsPatrones
        Me.bnPatrontes.CountItem = Me.ToolStripLabel1
        Me.bnPatrontes.DeleteItem = Me.ToolStripButton2
        Me.bnPatrontes.Dock = System.Windows.Forms.DockStyle.None
        Me.bnPatrontes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton3, Me.ToolStripButton4, Me.ToolStripTextBox1, Me.ToolStripLabel1, Me.ToolStripButton5, Me.ToolStripButton6, Me.ToolStripSeparator1, Me.ToolStripButton1, Me.ToolStripButton2})
        Me.bnPatrontes.Location = New System.Drawing.Point(9, 19)
        Me.bnPatrontes.MoveFirstItem = Me.ToolStripButton3
        Me.bnPatrontes.MoveLastItem = Me.ToolStripButton6
        Me.bnPatrontes.MoveNextItem = Me.ToolStripButton5
        Me.bnPatrontes.MovePreviousItem = Me.ToolStripButton4
        Me.bnPatrontes.Name = "bnPatrontes"
        Me.bnPatrontes.PositionItem = Me.ToolStripTextBox1
        Me.bnPatrontes.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.bnPatrontes.Size = New System.Drawing.Size(367, 55)
        Me.bnPatrontes.TabIndex = 11
        Me.bnPatrontes.Text = "BindingNavigator2"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 52)
        Me.ToolStripButton1.Text = "Agregar nuevo"
        Me.ToolStripButton1.Visible = False
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(37, 52)
        Me.ToolStripLabel1.Text = "de {0}"
        Me.ToolStripLabel1.ToolTipText = "Número total de elementos"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton2.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton2.Text = "Eliminar"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton3.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton3.Text = "Mover primero"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton4.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton4.Text = "Mover anterior"
        '
        'ToolStripTextBox1
        '
        Me.ToolStripTextBox1.AccessibleName = "Posición"
        Me.ToolStripTextBox1.AutoSize = False
        Me.ToolStripTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolStripTextBox1.Name = "ToolStripTextBox1"
        Me.ToolStripTextBox1.Size = New System.Drawing.Size(50, 16)
        Me.ToolStripTextBox1.Text = "0"
        Me.ToolStripTextBox1.ToolTipText = "Posición actual"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton5.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton5.Text = "Mover siguiente"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.RightToLeftAutoMirrorImage = True
        Me.ToolStripButton6.Size = New System.Drawing.Size(52, 52)
        Me.ToolStripButton6.Text = "Mover último"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 55)
        '
        'dgvPatrones
        '
        Me.dgvPatrones.AllowUserToAddRows = False
        Me.dgvPatrones.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPatrones.BackgroundColor = System.Drawing.Color.White
        Me.dgvPatrones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPatrones.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvPatrones.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPatrones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPatrones.Location = New System.Drawing.Point(9, 143)
        Me.dgvPatrones.Name = "dgvPatrones"
        Me.dgvPatrones.ReadOnly = True
        Me.dgvPatrones.Size = New System.Drawing.Size(1247, 202)
        Me.dgvPatrones.TabIndex = 7
        '
        'txtPendientePatrones
        '
        Me.txtPendientePatrones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPendientePatrones.Location = New System.Drawing.Point(141, 99)
        Me.txtPendientePatrones.Name = "txtPendientePatrones"
        Me.txtPendientePatrones.ReadOnly = True
        Me.txtPendientePatrones.Size = New System.Drawing.Size(182, 16)
        Me.txtPendientePatrones.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 100)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(129, 15)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "Pendiente......................."
        '
        'txtCoeficienteDifusion
        '
        Me.txtCoeficienteDifusion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCoeficienteDifusion.Location = New System.Drawing.Point(141, 121)
        Me.txtCoeficienteDifusion.Name = "txtCoeficienteDifusion"
        Me.txtCoeficienteDifusion.ReadOnly = True
        Me.txtCoeficienteDifusion.Size = New System.Drawing.Size(182, 16)
        Me.txtCoeficienteDifusion.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 121)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(129, 15)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Coeficiente Difusión....."
        '
        'lbNombrePatron
        '
        Me.lbNombrePatron.AutoSize = True
        Me.lbNombrePatron.Location = New System.Drawing.Point(6, 77)
        Me.lbNombrePatron.Name = "lbNombrePatron"
        Me.lbNombrePatron.Size = New System.Drawing.Size(129, 15)
        Me.lbNombrePatron.TabIndex = 2
        Me.lbNombrePatron.Text = "Nombre.........................."
        '
        'txtNombrePatrones
        '
        Me.txtNombrePatrones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNombrePatrones.Location = New System.Drawing.Point(141, 77)
        Me.txtNombrePatrones.Name = "txtNombrePatrones"
        Me.txtNombrePatrones.Size = New System.Drawing.Size(182, 16)
        Me.txtNombrePatrones.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1307, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'gestionDatos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1307, 749)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "gestionDatos"
        Me.Text = "DiffAttOnce: Gestión de datos"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.dgvDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingNavigator1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BindingNavigator1.ResumeLayout(False)
        Me.BindingNavigator1.PerformLayout()
        CType(Me.BindingSourceProyectos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPuntos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvProyectos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgvMisecuencia, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bnMisecuencia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.bnMisecuencia.ResumeLayout(False)
        Me.bnMisecuencia.PerformLayout()
        CType(Me.bsMisecuencia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPatrones.ResumeLayout(False)
        Me.gbPatrones.PerformLayout()
        CType(Me.bnPatrontes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.bnPatrontes.ResumeLayout(False)
        Me.bnPatrontes.PerformLayout()
        CType(Me.bsPatrones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPatrones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourcePuntos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourcePpuntos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dgvPuntos As System.Windows.Forms.DataGridView
    Friend WithEvents txtFecha As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtRuta As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents zgcP_Sistema As PELBETOR.ModernPlotControl
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dgvProyectos As System.Windows.Forms.DataGridView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents BindingNavigator1 As System.Windows.Forms.BindingNavigator
    Friend WithEvents BindingNavigatorAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorCountItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents BindingNavigatorDeleteItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveFirstItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMovePreviousItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorPositionItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BindingNavigatorMoveNextItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorMoveLastItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents BindingNavigatorSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BindingSourceProyectos As System.Windows.Forms.BindingSource
    Friend WithEvents BindingSourcePuntos As System.Windows.Forms.BindingSource
    Friend WithEvents dgvDatos As System.Windows.Forms.DataGridView
    Friend WithEvents BindingSourceDatos As System.Windows.Forms.BindingSource
    Friend WithEvents BindingSourcePpuntos As System.Windows.Forms.BindingSource
    Friend WithEvents chkT_Rectas As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents gbPatrones As System.Windows.Forms.GroupBox
    Friend WithEvents dgvPatrones As System.Windows.Forms.DataGridView
    Friend WithEvents txtPendientePatrones As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtCoeficienteDifusion As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbNombrePatron As System.Windows.Forms.Label
    Friend WithEvents txtNombrePatrones As System.Windows.Forms.TextBox
    Friend WithEvents bsPatrones As System.Windows.Forms.BindingSource
    Friend WithEvents bnPatrontes As System.Windows.Forms.BindingNavigator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripTextBox1 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvMisecuencia As System.Windows.Forms.DataGridView
    Friend WithEvents lbMisecuenciaNombre As System.Windows.Forms.Label
    Friend WithEvents txtMisecuenciaNombre As System.Windows.Forms.TextBox
    Friend WithEvents bnMisecuencia As System.Windows.Forms.BindingNavigator
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton10 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripTextBox2 As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripButton11 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton12 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents bsMisecuencia As System.Windows.Forms.BindingSource
    Friend WithEvents btnAcutalizarParametros As System.Windows.Forms.Button
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip

End Class
