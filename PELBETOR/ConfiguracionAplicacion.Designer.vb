Imports System
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfiguracionAplicacion
    Inherits PELBETOR.StudioForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConfiguracionAplicacion))
        Me.tcca = New System.Windows.Forms.TabControl()
        Me.tpcaGeneral = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btncaCargar = New System.Windows.Forms.Button()
        Me.lbcaImagen = New System.Windows.Forms.Label()
        Me.pbImagen = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtBBDDLocal = New System.Windows.Forms.TextBox()
        Me.btnProbarBBDDLocal = New System.Windows.Forms.Button()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lbcaNombre = New System.Windows.Forms.Label()
        Me.txtcaNombre = New System.Windows.Forms.TextBox()
        Me.txtcaWeb = New System.Windows.Forms.TextBox()
        Me.lbcaWeb = New System.Windows.Forms.Label()
        Me.txtcaCIF = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxPoblacion = New System.Windows.Forms.ComboBox()
        Me.cbxcaCP = New System.Windows.Forms.ComboBox()
        Me.txtcaTelefono = New System.Windows.Forms.TextBox()
        Me.txtcaProvincia = New System.Windows.Forms.TextBox()
        Me.txtcaDireccion = New System.Windows.Forms.TextBox()
        Me.lbcaTelefono = New System.Windows.Forms.Label()
        Me.lbcaProvincia = New System.Windows.Forms.Label()
        Me.lbcacppoblacion = New System.Windows.Forms.Label()
        Me.lbcaDireccion = New System.Windows.Forms.Label()
        Me.tpcaPath = New System.Windows.Forms.TabPage()
        Me.dgvPath = New System.Windows.Forms.DataGridView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tpServidor = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtHost = New System.Windows.Forms.TextBox()
        Me.lbUser = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lbContraseña = New System.Windows.Forms.Label()
        Me.txtContraseña = New System.Windows.Forms.TextBox()
        Me.lbBBDD = New System.Windows.Forms.Label()
        Me.txtBBDD = New System.Windows.Forms.TextBox()
        Me.btnPConexion = New System.Windows.Forms.Button()
        Me.tpIdioma = New System.Windows.Forms.TabPage()
        Me.dgvIdiomas = New System.Windows.Forms.DataGridView()
        Me.btncaAceptar = New System.Windows.Forms.Button()
        Me.btncaVolver = New System.Windows.Forms.Button()
        Me.btnCargarIdioma = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.tcca.SuspendLayout()
        Me.tpcaGeneral.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.pbImagen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpcaPath.SuspendLayout()
        CType(Me.dgvPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpServidor.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tpIdioma.SuspendLayout()
        CType(Me.dgvIdiomas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcca
        '
        Me.tcca.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcca.Controls.Add(Me.tpcaGeneral)
        Me.tcca.Controls.Add(Me.tpcaPath)
        Me.tcca.Controls.Add(Me.tpServidor)
        Me.tcca.Controls.Add(Me.tpIdioma)
        Me.tcca.Dock = System.Windows.Forms.DockStyle.Top
        Me.tcca.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tcca.Location = New System.Drawing.Point(0, 0)
        Me.tcca.Name = "tcca"
        Me.tcca.SelectedIndex = 0
        Me.tcca.Size = New System.Drawing.Size(535, 211)
        Me.tcca.TabIndex = 0
        '
        'tpcaGeneral
        '
        Me.tpcaGeneral.Controls.Add(Me.TableLayoutPanel2)
        Me.tpcaGeneral.Controls.Add(Me.txtcaWeb)
        Me.tpcaGeneral.Controls.Add(Me.lbcaWeb)
        Me.tpcaGeneral.Controls.Add(Me.txtcaCIF)
        Me.tpcaGeneral.Controls.Add(Me.Label1)
        Me.tpcaGeneral.Controls.Add(Me.cbxPoblacion)
        Me.tpcaGeneral.Controls.Add(Me.cbxcaCP)
        Me.tpcaGeneral.Controls.Add(Me.txtcaTelefono)
        Me.tpcaGeneral.Controls.Add(Me.txtcaProvincia)
        Me.tpcaGeneral.Controls.Add(Me.txtcaDireccion)
        Me.tpcaGeneral.Controls.Add(Me.lbcaTelefono)
        Me.tpcaGeneral.Controls.Add(Me.lbcaProvincia)
        Me.tpcaGeneral.Controls.Add(Me.lbcacppoblacion)
        Me.tpcaGeneral.Controls.Add(Me.lbcaDireccion)
        Me.tpcaGeneral.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpcaGeneral.Location = New System.Drawing.Point(4, 27)
        Me.tpcaGeneral.Name = "tpcaGeneral"
        Me.tpcaGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tpcaGeneral.Size = New System.Drawing.Size(527, 180)
        Me.tpcaGeneral.TabIndex = 0
        Me.tpcaGeneral.Text = "General"
        Me.tpcaGeneral.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 5
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.btncaCargar, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lbcaImagen, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.pbImagen, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtBBDDLocal, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnProbarBBDDLocal, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.btnBuscar, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lbcaNombre, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.txtcaNombre, 0, 4)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 19.77012!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.22989!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(521, 174)
        Me.TableLayoutPanel2.TabIndex = 19
        '
        'btncaCargar
        '
        Me.btncaCargar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncaCargar.Location = New System.Drawing.Point(419, 3)
        Me.btncaCargar.Name = "btncaCargar"
        Me.btncaCargar.Size = New System.Drawing.Size(75, 28)
        Me.btncaCargar.TabIndex = 18
        Me.btncaCargar.Text = "Cargar"
        Me.btncaCargar.UseVisualStyleBackColor = True
        Me.btncaCargar.Visible = False
        '
        'lbcaImagen
        '
        Me.lbcaImagen.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lbcaImagen.AutoSize = True
        Me.lbcaImagen.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaImagen.Location = New System.Drawing.Point(363, 9)
        Me.lbcaImagen.Name = "lbcaImagen"
        Me.lbcaImagen.Size = New System.Drawing.Size(50, 15)
        Me.lbcaImagen.TabIndex = 17
        Me.lbcaImagen.Text = "Imagen:"
        Me.lbcaImagen.Visible = False
        '
        'pbImagen
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.pbImagen, 3)
        Me.pbImagen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbImagen.Location = New System.Drawing.Point(211, 37)
        Me.pbImagen.Name = "pbImagen"
        Me.TableLayoutPanel2.SetRowSpan(Me.pbImagen, 4)
        Me.pbImagen.Size = New System.Drawing.Size(307, 134)
        Me.pbImagen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbImagen.TabIndex = 16
        Me.pbImagen.TabStop = False
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label4.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label4, 2)
        Me.Label4.Location = New System.Drawing.Point(3, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 15)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Base de datos local:"
        '
        'txtBBDDLocal
        '
        Me.txtBBDDLocal.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtBBDDLocal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtBBDDLocal, 2)
        Me.txtBBDDLocal.Location = New System.Drawing.Point(3, 43)
        Me.txtBBDDLocal.Name = "txtBBDDLocal"
        Me.txtBBDDLocal.Size = New System.Drawing.Size(202, 16)
        Me.txtBBDDLocal.TabIndex = 20
        '
        'btnProbarBBDDLocal
        '
        Me.btnProbarBBDDLocal.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnProbarBBDDLocal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProbarBBDDLocal.Location = New System.Drawing.Point(107, 72)
        Me.btnProbarBBDDLocal.Name = "btnProbarBBDDLocal"
        Me.btnProbarBBDDLocal.Size = New System.Drawing.Size(98, 28)
        Me.btnProbarBBDDLocal.TabIndex = 21
        Me.btnProbarBBDDLocal.Text = "Test DB"
        Me.btnProbarBBDDLocal.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.btnBuscar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBuscar.Location = New System.Drawing.Point(3, 72)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(98, 28)
        Me.btnBuscar.TabIndex = 22
        Me.btnBuscar.Text = "Search DB"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lbcaNombre
        '
        Me.lbcaNombre.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lbcaNombre.AutoSize = True
        Me.lbcaNombre.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaNombre.Location = New System.Drawing.Point(3, 112)
        Me.lbcaNombre.Name = "lbcaNombre"
        Me.lbcaNombre.Size = New System.Drawing.Size(54, 15)
        Me.lbcaNombre.TabIndex = 0
        Me.lbcaNombre.Text = "Nombre:"
        '
        'txtcaNombre
        '
        Me.txtcaNombre.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtcaNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TableLayoutPanel2.SetColumnSpan(Me.txtcaNombre, 2)
        Me.txtcaNombre.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaNombre.Location = New System.Drawing.Point(3, 147)
        Me.txtcaNombre.Name = "txtcaNombre"
        Me.txtcaNombre.Size = New System.Drawing.Size(202, 16)
        Me.txtcaNombre.TabIndex = 5
        '
        'txtcaWeb
        '
        Me.txtcaWeb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtcaWeb.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaWeb.Location = New System.Drawing.Point(100, 154)
        Me.txtcaWeb.Name = "txtcaWeb"
        Me.txtcaWeb.Size = New System.Drawing.Size(213, 16)
        Me.txtcaWeb.TabIndex = 15
        '
        'lbcaWeb
        '
        Me.lbcaWeb.AutoSize = True
        Me.lbcaWeb.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaWeb.Location = New System.Drawing.Point(8, 154)
        Me.lbcaWeb.Name = "lbcaWeb"
        Me.lbcaWeb.Size = New System.Drawing.Size(34, 15)
        Me.lbcaWeb.TabIndex = 14
        Me.lbcaWeb.Text = "Web:"
        '
        'txtcaCIF
        '
        Me.txtcaCIF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtcaCIF.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaCIF.Location = New System.Drawing.Point(100, 132)
        Me.txtcaCIF.Name = "txtcaCIF"
        Me.txtcaCIF.Size = New System.Drawing.Size(105, 16)
        Me.txtcaCIF.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 132)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 15)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "CIF/NIF:"
        '
        'cbxPoblacion
        '
        Me.cbxPoblacion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbxPoblacion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPoblacion.FormattingEnabled = True
        Me.cbxPoblacion.Location = New System.Drawing.Point(193, 59)
        Me.cbxPoblacion.Name = "cbxPoblacion"
        Me.cbxPoblacion.Size = New System.Drawing.Size(120, 23)
        Me.cbxPoblacion.TabIndex = 11
        '
        'cbxcaCP
        '
        Me.cbxcaCP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cbxcaCP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxcaCP.FormattingEnabled = True
        Me.cbxcaCP.Location = New System.Drawing.Point(100, 59)
        Me.cbxcaCP.Name = "cbxcaCP"
        Me.cbxcaCP.Size = New System.Drawing.Size(87, 23)
        Me.cbxcaCP.TabIndex = 10
        '
        'txtcaTelefono
        '
        Me.txtcaTelefono.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtcaTelefono.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaTelefono.Location = New System.Drawing.Point(100, 110)
        Me.txtcaTelefono.Name = "txtcaTelefono"
        Me.txtcaTelefono.Size = New System.Drawing.Size(105, 16)
        Me.txtcaTelefono.TabIndex = 9
        '
        'txtcaProvincia
        '
        Me.txtcaProvincia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtcaProvincia.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaProvincia.Location = New System.Drawing.Point(100, 88)
        Me.txtcaProvincia.Name = "txtcaProvincia"
        Me.txtcaProvincia.Size = New System.Drawing.Size(213, 16)
        Me.txtcaProvincia.TabIndex = 8
        '
        'txtcaDireccion
        '
        Me.txtcaDireccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtcaDireccion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcaDireccion.Location = New System.Drawing.Point(100, 37)
        Me.txtcaDireccion.Name = "txtcaDireccion"
        Me.txtcaDireccion.Size = New System.Drawing.Size(213, 16)
        Me.txtcaDireccion.TabIndex = 6
        '
        'lbcaTelefono
        '
        Me.lbcaTelefono.AutoSize = True
        Me.lbcaTelefono.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaTelefono.Location = New System.Drawing.Point(8, 110)
        Me.lbcaTelefono.Name = "lbcaTelefono"
        Me.lbcaTelefono.Size = New System.Drawing.Size(57, 15)
        Me.lbcaTelefono.TabIndex = 4
        Me.lbcaTelefono.Text = "Teléfono:"
        '
        'lbcaProvincia
        '
        Me.lbcaProvincia.AutoSize = True
        Me.lbcaProvincia.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaProvincia.Location = New System.Drawing.Point(8, 88)
        Me.lbcaProvincia.Name = "lbcaProvincia"
        Me.lbcaProvincia.Size = New System.Drawing.Size(59, 15)
        Me.lbcaProvincia.TabIndex = 3
        Me.lbcaProvincia.Text = "Provincia:"
        '
        'lbcacppoblacion
        '
        Me.lbcacppoblacion.AutoSize = True
        Me.lbcacppoblacion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcacppoblacion.Location = New System.Drawing.Point(8, 62)
        Me.lbcacppoblacion.Name = "lbcacppoblacion"
        Me.lbcacppoblacion.Size = New System.Drawing.Size(89, 15)
        Me.lbcacppoblacion.TabIndex = 2
        Me.lbcacppoblacion.Text = "C.P+Población:"
        '
        'lbcaDireccion
        '
        Me.lbcaDireccion.AutoSize = True
        Me.lbcaDireccion.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbcaDireccion.Location = New System.Drawing.Point(8, 37)
        Me.lbcaDireccion.Name = "lbcaDireccion"
        Me.lbcaDireccion.Size = New System.Drawing.Size(60, 15)
        Me.lbcaDireccion.TabIndex = 1
        Me.lbcaDireccion.Text = "Dirección:"
        '
        'tpcaPath
        '
        Me.tpcaPath.Controls.Add(Me.dgvPath)
        Me.tpcaPath.Controls.Add(Me.Button1)
        Me.tpcaPath.Controls.Add(Me.Label2)
        Me.tpcaPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpcaPath.Location = New System.Drawing.Point(4, 27)
        Me.tpcaPath.Name = "tpcaPath"
        Me.tpcaPath.Padding = New System.Windows.Forms.Padding(3)
        Me.tpcaPath.Size = New System.Drawing.Size(527, 180)
        Me.tpcaPath.TabIndex = 1
        Me.tpcaPath.Text = "Path"
        Me.tpcaPath.UseVisualStyleBackColor = True
        '
        'dgvPath
        '
        Me.dgvPath.AllowUserToAddRows = False
        Me.dgvPath.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvPath.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPath.BackgroundColor = System.Drawing.Color.White
        Me.dgvPath.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPath.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvPath.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPath.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPath.Location = New System.Drawing.Point(11, 21)
        Me.dgvPath.Name = "dgvPath"
        Me.dgvPath.Size = New System.Drawing.Size(508, 117)
        Me.dgvPath.TabIndex = 20
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(419, 144)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 30)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "Agregar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Path de trabajo:"
        '
        'tpServidor
        '
        Me.tpServidor.Controls.Add(Me.TableLayoutPanel1)
        Me.tpServidor.Location = New System.Drawing.Point(4, 27)
        Me.tpServidor.Name = "tpServidor"
        Me.tpServidor.Padding = New System.Windows.Forms.Padding(3)
        Me.tpServidor.Size = New System.Drawing.Size(527, 180)
        Me.tpServidor.TabIndex = 2
        Me.tpServidor.Text = "Servidor"
        Me.tpServidor.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtHost, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lbUser, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtUser, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lbContraseña, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.txtContraseña, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lbBBDD, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.txtBBDD, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.btnPConexion, 2, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(521, 174)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(62, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Host:"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(103, 3)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(204, 23)
        Me.txtHost.TabIndex = 1
        Me.txtHost.Text = "localhost"
        '
        'lbUser
        '
        Me.lbUser.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lbUser.AutoSize = True
        Me.lbUser.Location = New System.Drawing.Point(47, 37)
        Me.lbUser.Name = "lbUser"
        Me.lbUser.Size = New System.Drawing.Size(50, 15)
        Me.lbUser.TabIndex = 2
        Me.lbUser.Text = "Usuario:"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(103, 33)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(204, 23)
        Me.txtUser.TabIndex = 3
        Me.txtUser.Text = "usuario_demo"
        '
        'lbContraseña
        '
        Me.lbContraseña.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lbContraseña.AutoSize = True
        Me.lbContraseña.Location = New System.Drawing.Point(27, 67)
        Me.lbContraseña.Name = "lbContraseña"
        Me.lbContraseña.Size = New System.Drawing.Size(70, 15)
        Me.lbContraseña.TabIndex = 4
        Me.lbContraseña.Text = "Contraseña:"
        '
        'txtContraseña
        '
        Me.txtContraseña.Location = New System.Drawing.Point(103, 63)
        Me.txtContraseña.Name = "txtContraseña"
        Me.txtContraseña.PasswordChar = Global.Microsoft.VisualBasic.ChrW(35)
        Me.txtContraseña.Size = New System.Drawing.Size(204, 23)
        Me.txtContraseña.TabIndex = 5
        Me.txtContraseña.Text = ""
        '
        'lbBBDD
        '
        Me.lbBBDD.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lbBBDD.AutoSize = True
        Me.lbBBDD.Location = New System.Drawing.Point(15, 97)
        Me.lbBBDD.Name = "lbBBDD"
        Me.lbBBDD.Size = New System.Drawing.Size(82, 15)
        Me.lbBBDD.TabIndex = 7
        Me.lbBBDD.Text = "Base de datos:"
        '
        'txtBBDD
        '
        Me.txtBBDD.Location = New System.Drawing.Point(103, 93)
        Me.txtBBDD.Name = "txtBBDD"
        Me.txtBBDD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.txtBBDD.Size = New System.Drawing.Size(204, 23)
        Me.txtBBDD.TabIndex = 8
        Me.txtBBDD.Text = "bd_demo"
        '
        'btnPConexion
        '
        Me.btnPConexion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPConexion.Location = New System.Drawing.Point(313, 93)
        Me.btnPConexion.Name = "btnPConexion"
        Me.btnPConexion.Size = New System.Drawing.Size(119, 23)
        Me.btnPConexion.TabIndex = 6
        Me.btnPConexion.Text = "Probar conexión"
        Me.btnPConexion.UseVisualStyleBackColor = True
        '
        'tpIdioma
        '
        Me.tpIdioma.Controls.Add(Me.dgvIdiomas)
        Me.tpIdioma.Location = New System.Drawing.Point(4, 27)
        Me.tpIdioma.Name = "tpIdioma"
        Me.tpIdioma.Padding = New System.Windows.Forms.Padding(3)
        Me.tpIdioma.Size = New System.Drawing.Size(527, 180)
        Me.tpIdioma.TabIndex = 3
        Me.tpIdioma.Text = "Idioma"
        Me.tpIdioma.UseVisualStyleBackColor = True
        '
        'dgvIdiomas
        '
        Me.dgvIdiomas.AllowUserToAddRows = False
        Me.dgvIdiomas.AllowUserToDeleteRows = False
        Me.dgvIdiomas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvIdiomas.BackgroundColor = System.Drawing.Color.White
        Me.dgvIdiomas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvIdiomas.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.dgvIdiomas.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvIdiomas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvIdiomas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvIdiomas.Location = New System.Drawing.Point(3, 3)
        Me.dgvIdiomas.Name = "dgvIdiomas"
        Me.dgvIdiomas.ReadOnly = True
        Me.dgvIdiomas.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvIdiomas.Size = New System.Drawing.Size(521, 174)
        Me.dgvIdiomas.TabIndex = 5
        '
        'btncaAceptar
        '
        Me.btncaAceptar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncaAceptar.Location = New System.Drawing.Point(367, 217)
        Me.btncaAceptar.Name = "btncaAceptar"
        Me.btncaAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btncaAceptar.TabIndex = 19
        Me.btncaAceptar.Text = "Aceptar"
        Me.btncaAceptar.UseVisualStyleBackColor = True
        '
        'btncaVolver
        '
        Me.btncaVolver.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncaVolver.Location = New System.Drawing.Point(448, 217)
        Me.btncaVolver.Name = "btncaVolver"
        Me.btncaVolver.Size = New System.Drawing.Size(75, 23)
        Me.btncaVolver.TabIndex = 20
        Me.btncaVolver.Text = "Cancelar"
        Me.btncaVolver.UseVisualStyleBackColor = True
        '
        'btnCargarIdioma
        '
        Me.btnCargarIdioma.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCargarIdioma.Location = New System.Drawing.Point(275, 217)
        Me.btnCargarIdioma.Name = "btnCargarIdioma"
        Me.btnCargarIdioma.Size = New System.Drawing.Size(86, 23)
        Me.btnCargarIdioma.TabIndex = 21
        Me.btnCargarIdioma.Text = "Cargar idiomas"
        Me.btnCargarIdioma.UseVisualStyleBackColor = True
        Me.btnCargarIdioma.Visible = False
        '
        'ConfiguracionAplicacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 248)
        Me.Controls.Add(Me.btnCargarIdioma)
        Me.Controls.Add(Me.btncaVolver)
        Me.Controls.Add(Me.btncaAceptar)
        Me.Controls.Add(Me.tcca)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "ConfiguracionAplicacion"
        Me.Text = "PelbeTor: Settings"
        Me.tcca.ResumeLayout(false)
        Me.tpcaGeneral.ResumeLayout(false)
        Me.tpcaGeneral.PerformLayout
        Me.TableLayoutPanel2.ResumeLayout(false)
        Me.TableLayoutPanel2.PerformLayout
        CType(Me.pbImagen,System.ComponentModel.ISupportInitialize).EndInit
        Me.tpcaPath.ResumeLayout(false)
        Me.tpcaPath.PerformLayout
        CType(Me.dgvPath,System.ComponentModel.ISupportInitialize).EndInit
        Me.tpServidor.ResumeLayout(false)
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.TableLayoutPanel1.PerformLayout
        Me.tpIdioma.ResumeLayout(false)
        CType(Me.dgvIdiomas,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents tcca As System.Windows.Forms.TabControl
    Friend WithEvents tpcaGeneral As System.Windows.Forms.TabPage
    Friend WithEvents txtcaWeb As System.Windows.Forms.TextBox
    Friend WithEvents lbcaWeb As System.Windows.Forms.Label
    Friend WithEvents txtcaCIF As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbxPoblacion As System.Windows.Forms.ComboBox
    Friend WithEvents cbxcaCP As System.Windows.Forms.ComboBox
    Friend WithEvents txtcaTelefono As System.Windows.Forms.TextBox
    Friend WithEvents txtcaProvincia As System.Windows.Forms.TextBox
    Friend WithEvents txtcaDireccion As System.Windows.Forms.TextBox
    Friend WithEvents txtcaNombre As System.Windows.Forms.TextBox
    Friend WithEvents lbcaTelefono As System.Windows.Forms.Label
    Friend WithEvents lbcaProvincia As System.Windows.Forms.Label
    Friend WithEvents lbcacppoblacion As System.Windows.Forms.Label
    Friend WithEvents lbcaDireccion As System.Windows.Forms.Label
    Friend WithEvents lbcaNombre As System.Windows.Forms.Label
    Friend WithEvents tpcaPath As System.Windows.Forms.TabPage
    Friend WithEvents btncaCargar As System.Windows.Forms.Button
    Friend WithEvents lbcaImagen As System.Windows.Forms.Label
    Friend WithEvents pbImagen As System.Windows.Forms.PictureBox
    Friend WithEvents btncaAceptar As System.Windows.Forms.Button
    Friend WithEvents btncaVolver As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dgvPath As System.Windows.Forms.DataGridView
    Friend WithEvents tpServidor As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents lbUser As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lbContraseña As System.Windows.Forms.Label
    Friend WithEvents txtContraseña As System.Windows.Forms.TextBox
    Friend WithEvents btnPConexion As System.Windows.Forms.Button
    Friend WithEvents lbBBDD As System.Windows.Forms.Label
    Friend WithEvents txtBBDD As System.Windows.Forms.TextBox
    Friend WithEvents tpIdioma As System.Windows.Forms.TabPage
    Friend WithEvents dgvIdiomas As System.Windows.Forms.DataGridView
    Friend WithEvents btnCargarIdioma As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBBDDLocal As System.Windows.Forms.TextBox
    Friend WithEvents btnProbarBBDDLocal As System.Windows.Forms.Button
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
End Class
