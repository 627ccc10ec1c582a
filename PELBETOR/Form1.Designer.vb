Partial Class Form1
    Inherits PELBETOR.StudioForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelUsuario = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsL_Usuario = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelPerfil = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssl_Perfil = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslNotificacion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsBarraprogreso = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gpbExperimentos = New System.Windows.Forms.GroupBox()
        Me.PanelCargar = New System.Windows.Forms.Panel()
        Me.LoadingCircle1 = New MRG.Controls.UI.LoadingCircle()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.TreeNodeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.FillWithStrings = New System.Windows.Forms.CheckBox()
        Me.ZedGraphControl1 = New PELBETOR.ModernPlotControl()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ArchivoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InicioSesiónToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevoToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AbrirToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.GuardarToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GuardarcomoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImprimirToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VistapreviadeimpresiónToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SalirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HerramientasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PersonalizarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpcionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfiguraciónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DaoNUBEToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CalcularCoeficienteDeDifusiónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevaSelecciónDePuntosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevoPatrónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevoNúcleoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViscosidadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SecuenciasPropiasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GestiónDeDatosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AyudaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContenidoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ÍndiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BuscarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdatePELBETORToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AcercadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeshacerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RehacerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CortarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopiarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PegarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SeleccionartodoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.NuevoToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbAñadirPuntos = New System.Windows.Forms.ToolStripButton()
        Me.tsbCalcular = New System.Windows.Forms.ToolStripButton()
        Me.AbrirToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.tsbSeleccionarNuevosPuntos = New System.Windows.Forms.ToolStripButton()
        Me.ImprimirToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.AyudaToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.GuardarToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.CortarToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.CopiarToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.PegarToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButtonPatron = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonNucleo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonViscosidad = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonSecueciaPropia = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonGestBBDD = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbMaxpoint = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabelDirectorio = New System.Windows.Forms.ToolStripLabel()
        Me.tsCDirectorioProyectos = New System.Windows.Forms.ToolStripComboBox()
        Me.ofd_ne = New System.Windows.Forms.OpenFileDialog()
        Me.OpenFileDialog2 = New System.Windows.Forms.OpenFileDialog()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.fbd_ne = New System.Windows.Forms.FolderBrowserDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.InicioSesiónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AbrirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GuardarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImprimirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VistapreviadeimpresiónToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NuevoToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.AbrirToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.GuardarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ImprimirToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CortarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CopiarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PegarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.AyudaToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.NuevoToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.AbrirToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.GuardarToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ImprimirToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.CortarToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.CopiarToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.PegarToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.AyudaToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gpbExperimentos.SuspendLayout()
        Me.PanelCargar.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.BottomToolStripPanel
        '
        Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(Me.StatusStrip1)
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainer1)
        resources.ApplyResources(Me.ToolStripContainer1.ContentPanel, "ToolStripContainer1.ContentPanel")
        resources.ApplyResources(Me.ToolStripContainer1, "ToolStripContainer1")
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        '
        'ToolStripContainer1.TopToolStripPanel
        '
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.MenuStrip1)
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.ToolStrip1)
        '
        'StatusStrip1
        '
        resources.ApplyResources(Me.StatusStrip1, "StatusStrip1")
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelUsuario, Me.tsL_Usuario, Me.ToolStripStatusLabelPerfil, Me.tssl_Perfil, Me.tsslNotificacion, Me.tsBarraprogreso, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'ToolStripStatusLabelUsuario
        '
        resources.ApplyResources(Me.ToolStripStatusLabelUsuario, "ToolStripStatusLabelUsuario")
        Me.ToolStripStatusLabelUsuario.Name = "ToolStripStatusLabelUsuario"
        '
        'tsL_Usuario
        '
        Me.tsL_Usuario.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsL_Usuario.Name = "tsL_Usuario"
        resources.ApplyResources(Me.tsL_Usuario, "tsL_Usuario")
        '
        'ToolStripStatusLabelPerfil
        '
        resources.ApplyResources(Me.ToolStripStatusLabelPerfil, "ToolStripStatusLabelPerfil")
        Me.ToolStripStatusLabelPerfil.Name = "ToolStripStatusLabelPerfil"
        '
        'tssl_Perfil
        '
        Me.tssl_Perfil.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tssl_Perfil.Name = "tssl_Perfil"
        resources.ApplyResources(Me.tssl_Perfil, "tssl_Perfil")
        '
        'tsslNotificacion
        '
        Me.tsslNotificacion.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        resources.ApplyResources(Me.tsslNotificacion, "tsslNotificacion")
        Me.tsslNotificacion.Name = "tsslNotificacion"
        '
        'tsBarraprogreso
        '
        Me.tsBarraprogreso.Name = "tsBarraprogreso"
        resources.ApplyResources(Me.tsBarraprogreso, "tsBarraprogreso")
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripStatusLabel3.Image = My.Resources.Resources.appbar_disconnect
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        resources.ApplyResources(Me.ToolStripStatusLabel3, "ToolStripStatusLabel3")
        '
        'SplitContainer1
        '
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gpbExperimentos)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.FillWithStrings)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ZedGraphControl1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBox1)
        '
        'gpbExperimentos
        '
        Me.gpbExperimentos.Controls.Add(Me.PanelCargar)
        Me.gpbExperimentos.Controls.Add(Me.TreeView1)
        resources.ApplyResources(Me.gpbExperimentos, "gpbExperimentos")
        Me.gpbExperimentos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gpbExperimentos.Name = "gpbExperimentos"
        Me.gpbExperimentos.TabStop = False
        '
        'PanelCargar
        '
        resources.ApplyResources(Me.PanelCargar, "PanelCargar")
        Me.PanelCargar.Controls.Add(Me.LoadingCircle1)
        Me.PanelCargar.Name = "PanelCargar"
        '
        'LoadingCircle1
        '
        Me.LoadingCircle1.Active = False
        Me.LoadingCircle1.Color = System.Drawing.Color.Black
        resources.ApplyResources(Me.LoadingCircle1, "LoadingCircle1")
        Me.LoadingCircle1.InnerCircleRadius = 5
        Me.LoadingCircle1.Name = "LoadingCircle1"
        Me.LoadingCircle1.NumberSpoke = 12
        Me.LoadingCircle1.OuterCircleRadius = 11
        Me.LoadingCircle1.RotationSpeed = 100
        Me.LoadingCircle1.SpokeThickness = 2
        Me.LoadingCircle1.StylePreset = MRG.Controls.UI.LoadingCircle.StylePresets.MacOSX
        '
        'TreeView1
        '
        Me.TreeView1.BackColor = System.Drawing.Color.Gainsboro
        resources.ApplyResources(Me.TreeView1, "TreeView1")
        Me.TreeView1.ForeColor = System.Drawing.Color.Black
        Me.TreeView1.ImageList = Me.TreeNodeImageList
        Me.TreeView1.Name = "TreeView1"
        '
        'TreeNodeImageList
        '
        Me.TreeNodeImageList.ImageStream = CType(resources.GetObject("TreeNodeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeNodeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.TreeNodeImageList.Images.SetKeyName(0, "appbar.folder.png")
        Me.TreeNodeImageList.Images.SetKeyName(1, "appbar.folder.open.png")
        Me.TreeNodeImageList.Images.SetKeyName(2, "ClosedFolder")
        Me.TreeNodeImageList.Images.SetKeyName(3, "OpenFolder")
        '
        'FillWithStrings
        '
        resources.ApplyResources(Me.FillWithStrings, "FillWithStrings")
        Me.FillWithStrings.Name = "FillWithStrings"
        Me.FillWithStrings.UseVisualStyleBackColor = True
        '
        'ZedGraphControl1
        '
        resources.ApplyResources(Me.ZedGraphControl1, "ZedGraphControl1")
        Me.ZedGraphControl1.EditModifierKeys = System.Windows.Forms.Keys.None
        Me.ZedGraphControl1.Name = "ZedGraphControl1"
        Me.ZedGraphControl1.ScrollGrace = 0R
        Me.ZedGraphControl1.ScrollMaxX = 0R
        Me.ZedGraphControl1.ScrollMaxY = 0R
        Me.ZedGraphControl1.ScrollMaxY2 = 0R
        Me.ZedGraphControl1.ScrollMinX = 0R
        Me.ZedGraphControl1.ScrollMinY = 0R
        Me.ZedGraphControl1.ScrollMinY2 = 0R
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.AppWorkspace
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'MenuStrip1
        '
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArchivoToolStripMenuItem, Me.HerramientasToolStripMenuItem, Me.AyudaToolStripMenuItem, Me.EditarToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'ArchivoToolStripMenuItem
        '
        Me.ArchivoToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InicioSesiónToolStripMenuItem1, Me.NuevoToolStripMenuItem1, Me.AbrirToolStripMenuItem1, Me.toolStripSeparator, Me.GuardarToolStripMenuItem1, Me.GuardarcomoToolStripMenuItem, Me.toolStripSeparator1, Me.ImprimirToolStripMenuItem1, Me.VistapreviadeimpresiónToolStripMenuItem1, Me.toolStripSeparator2, Me.SalirToolStripMenuItem})
        Me.ArchivoToolStripMenuItem.Name = "ArchivoToolStripMenuItem"
        resources.ApplyResources(Me.ArchivoToolStripMenuItem, "ArchivoToolStripMenuItem")
        '
        'InicioSesiónToolStripMenuItem1
        '
        resources.ApplyResources(Me.InicioSesiónToolStripMenuItem1, "InicioSesiónToolStripMenuItem1")
        Me.InicioSesiónToolStripMenuItem1.Name = "InicioSesiónToolStripMenuItem1"
        '
        'NuevoToolStripMenuItem1
        '
        resources.ApplyResources(Me.NuevoToolStripMenuItem1, "NuevoToolStripMenuItem1")
        Me.NuevoToolStripMenuItem1.Name = "NuevoToolStripMenuItem1"
        '
        'AbrirToolStripMenuItem1
        '
        resources.ApplyResources(Me.AbrirToolStripMenuItem1, "AbrirToolStripMenuItem1")
        Me.AbrirToolStripMenuItem1.Name = "AbrirToolStripMenuItem1"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        resources.ApplyResources(Me.toolStripSeparator, "toolStripSeparator")
        '
        'GuardarToolStripMenuItem1
        '
        resources.ApplyResources(Me.GuardarToolStripMenuItem1, "GuardarToolStripMenuItem1")
        Me.GuardarToolStripMenuItem1.Name = "GuardarToolStripMenuItem1"
        '
        'GuardarcomoToolStripMenuItem
        '
        Me.GuardarcomoToolStripMenuItem.Name = "GuardarcomoToolStripMenuItem"
        resources.ApplyResources(Me.GuardarcomoToolStripMenuItem, "GuardarcomoToolStripMenuItem")
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        resources.ApplyResources(Me.toolStripSeparator1, "toolStripSeparator1")
        '
        'ImprimirToolStripMenuItem1
        '
        resources.ApplyResources(Me.ImprimirToolStripMenuItem1, "ImprimirToolStripMenuItem1")
        Me.ImprimirToolStripMenuItem1.Name = "ImprimirToolStripMenuItem1"
        '
        'VistapreviadeimpresiónToolStripMenuItem1
        '
        resources.ApplyResources(Me.VistapreviadeimpresiónToolStripMenuItem1, "VistapreviadeimpresiónToolStripMenuItem1")
        Me.VistapreviadeimpresiónToolStripMenuItem1.Name = "VistapreviadeimpresiónToolStripMenuItem1"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        resources.ApplyResources(Me.toolStripSeparator2, "toolStripSeparator2")
        '
        'SalirToolStripMenuItem
        '
        resources.ApplyResources(Me.SalirToolStripMenuItem, "SalirToolStripMenuItem")
        Me.SalirToolStripMenuItem.Name = "SalirToolStripMenuItem"
        '
        'HerramientasToolStripMenuItem
        '
        Me.HerramientasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PersonalizarToolStripMenuItem, Me.OpcionesToolStripMenuItem, Me.ConfiguraciónToolStripMenuItem, Me.DaoNUBEToolStripMenuItem, Me.CalcularCoeficienteDeDifusiónToolStripMenuItem, Me.NuevaSelecciónDePuntosToolStripMenuItem, Me.NuevoPatrónToolStripMenuItem, Me.NuevoNúcleoToolStripMenuItem, Me.ViscosidadToolStripMenuItem, Me.SecuenciasPropiasToolStripMenuItem, Me.GestiónDeDatosToolStripMenuItem})
        resources.ApplyResources(Me.HerramientasToolStripMenuItem, "HerramientasToolStripMenuItem")
        Me.HerramientasToolStripMenuItem.Name = "HerramientasToolStripMenuItem"
        '
        'PersonalizarToolStripMenuItem
        '
        Me.PersonalizarToolStripMenuItem.Name = "PersonalizarToolStripMenuItem"
        resources.ApplyResources(Me.PersonalizarToolStripMenuItem, "PersonalizarToolStripMenuItem")
        '
        'OpcionesToolStripMenuItem
        '
        Me.OpcionesToolStripMenuItem.Name = "OpcionesToolStripMenuItem"
        resources.ApplyResources(Me.OpcionesToolStripMenuItem, "OpcionesToolStripMenuItem")
        '
        'ConfiguraciónToolStripMenuItem
        '
        resources.ApplyResources(Me.ConfiguraciónToolStripMenuItem, "ConfiguraciónToolStripMenuItem")
        Me.ConfiguraciónToolStripMenuItem.Name = "ConfiguraciónToolStripMenuItem"
        '
        'DaoNUBEToolStripMenuItem
        '
        resources.ApplyResources(Me.DaoNUBEToolStripMenuItem, "DaoNUBEToolStripMenuItem")
        Me.DaoNUBEToolStripMenuItem.Name = "DaoNUBEToolStripMenuItem"
        '
        'CalcularCoeficienteDeDifusiónToolStripMenuItem
        '
        resources.ApplyResources(Me.CalcularCoeficienteDeDifusiónToolStripMenuItem, "CalcularCoeficienteDeDifusiónToolStripMenuItem")
        Me.CalcularCoeficienteDeDifusiónToolStripMenuItem.Name = "CalcularCoeficienteDeDifusiónToolStripMenuItem"
        '
        'NuevaSelecciónDePuntosToolStripMenuItem
        '
        resources.ApplyResources(Me.NuevaSelecciónDePuntosToolStripMenuItem, "NuevaSelecciónDePuntosToolStripMenuItem")
        Me.NuevaSelecciónDePuntosToolStripMenuItem.Name = "NuevaSelecciónDePuntosToolStripMenuItem"
        '
        'NuevoPatrónToolStripMenuItem
        '
        resources.ApplyResources(Me.NuevoPatrónToolStripMenuItem, "NuevoPatrónToolStripMenuItem")
        Me.NuevoPatrónToolStripMenuItem.Name = "NuevoPatrónToolStripMenuItem"
        '
        'NuevoNúcleoToolStripMenuItem
        '
        resources.ApplyResources(Me.NuevoNúcleoToolStripMenuItem, "NuevoNúcleoToolStripMenuItem")
        Me.NuevoNúcleoToolStripMenuItem.Name = "NuevoNúcleoToolStripMenuItem"
        '
        'ViscosidadToolStripMenuItem
        '
        resources.ApplyResources(Me.ViscosidadToolStripMenuItem, "ViscosidadToolStripMenuItem")
        Me.ViscosidadToolStripMenuItem.Name = "ViscosidadToolStripMenuItem"
        '
        'SecuenciasPropiasToolStripMenuItem
        '
        resources.ApplyResources(Me.SecuenciasPropiasToolStripMenuItem, "SecuenciasPropiasToolStripMenuItem")
        Me.SecuenciasPropiasToolStripMenuItem.Name = "SecuenciasPropiasToolStripMenuItem"
        '
        'GestiónDeDatosToolStripMenuItem
        '
        resources.ApplyResources(Me.GestiónDeDatosToolStripMenuItem, "GestiónDeDatosToolStripMenuItem")
        Me.GestiónDeDatosToolStripMenuItem.Name = "GestiónDeDatosToolStripMenuItem"
        '
        'AyudaToolStripMenuItem
        '
        Me.AyudaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContenidoToolStripMenuItem, Me.ÍndiceToolStripMenuItem, Me.BuscarToolStripMenuItem, Me.toolStripSeparator5, Me.UpdatePELBETORToolStripMenuItem, Me.AcercadeToolStripMenuItem})
        Me.AyudaToolStripMenuItem.Name = "AyudaToolStripMenuItem"
        resources.ApplyResources(Me.AyudaToolStripMenuItem, "AyudaToolStripMenuItem")
        '
        'ContenidoToolStripMenuItem
        '
        Me.ContenidoToolStripMenuItem.Name = "ContenidoToolStripMenuItem"
        resources.ApplyResources(Me.ContenidoToolStripMenuItem, "ContenidoToolStripMenuItem")
        '
        'ÍndiceToolStripMenuItem
        '
        Me.ÍndiceToolStripMenuItem.Name = "ÍndiceToolStripMenuItem"
        resources.ApplyResources(Me.ÍndiceToolStripMenuItem, "ÍndiceToolStripMenuItem")
        '
        'BuscarToolStripMenuItem
        '
        Me.BuscarToolStripMenuItem.Name = "BuscarToolStripMenuItem"
        resources.ApplyResources(Me.BuscarToolStripMenuItem, "BuscarToolStripMenuItem")
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        resources.ApplyResources(Me.toolStripSeparator5, "toolStripSeparator5")
        '
        'UpdatePELBETORToolStripMenuItem
        '
        Me.UpdatePELBETORToolStripMenuItem.Name = "UpdatePELBETORToolStripMenuItem"
        resources.ApplyResources(Me.UpdatePELBETORToolStripMenuItem, "UpdatePELBETORToolStripMenuItem")
        '
        'AcercadeToolStripMenuItem
        '
        Me.AcercadeToolStripMenuItem.Name = "AcercadeToolStripMenuItem"
        resources.ApplyResources(Me.AcercadeToolStripMenuItem, "AcercadeToolStripMenuItem")
        '
        'EditarToolStripMenuItem
        '
        Me.EditarToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeshacerToolStripMenuItem, Me.RehacerToolStripMenuItem, Me.toolStripSeparator3, Me.CortarToolStripMenuItem, Me.CopiarToolStripMenuItem, Me.PegarToolStripMenuItem, Me.toolStripSeparator4, Me.SeleccionartodoToolStripMenuItem})
        resources.ApplyResources(Me.EditarToolStripMenuItem, "EditarToolStripMenuItem")
        Me.EditarToolStripMenuItem.Name = "EditarToolStripMenuItem"
        '
        'DeshacerToolStripMenuItem
        '
        Me.DeshacerToolStripMenuItem.Name = "DeshacerToolStripMenuItem"
        resources.ApplyResources(Me.DeshacerToolStripMenuItem, "DeshacerToolStripMenuItem")
        '
        'RehacerToolStripMenuItem
        '
        Me.RehacerToolStripMenuItem.Name = "RehacerToolStripMenuItem"
        resources.ApplyResources(Me.RehacerToolStripMenuItem, "RehacerToolStripMenuItem")
        '
        'toolStripSeparator3
        '
        Me.toolStripSeparator3.Name = "toolStripSeparator3"
        resources.ApplyResources(Me.toolStripSeparator3, "toolStripSeparator3")
        '
        'CortarToolStripMenuItem
        '
        resources.ApplyResources(Me.CortarToolStripMenuItem, "CortarToolStripMenuItem")
        Me.CortarToolStripMenuItem.Name = "CortarToolStripMenuItem"
        '
        'CopiarToolStripMenuItem
        '
        resources.ApplyResources(Me.CopiarToolStripMenuItem, "CopiarToolStripMenuItem")
        Me.CopiarToolStripMenuItem.Name = "CopiarToolStripMenuItem"
        '
        'PegarToolStripMenuItem
        '
        resources.ApplyResources(Me.PegarToolStripMenuItem, "PegarToolStripMenuItem")
        Me.PegarToolStripMenuItem.Name = "PegarToolStripMenuItem"
        '
        'toolStripSeparator4
        '
        Me.toolStripSeparator4.Name = "toolStripSeparator4"
        resources.ApplyResources(Me.toolStripSeparator4, "toolStripSeparator4")
        '
        'SeleccionartodoToolStripMenuItem
        '
        Me.SeleccionartodoToolStripMenuItem.Name = "SeleccionartodoToolStripMenuItem"
        resources.ApplyResources(Me.SeleccionartodoToolStripMenuItem, "SeleccionartodoToolStripMenuItem")
        '
        'ToolStrip1
        '
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(30, 30)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NuevoToolStripButton2, Me.toolStripSeparator7, Me.tsbAñadirPuntos, Me.tsbCalcular, Me.AbrirToolStripButton2, Me.tsbSeleccionarNuevosPuntos, Me.ImprimirToolStripButton2, Me.AyudaToolStripButton2, Me.GuardarToolStripButton2, Me.CortarToolStripButton2, Me.CopiarToolStripButton2, Me.PegarToolStripButton2, Me.ToolStripSeparator9, Me.ToolStripButtonPatron, Me.ToolStripButtonNucleo, Me.ToolStripButtonViscosidad, Me.ToolStripButtonSecueciaPropia, Me.ToolStripButtonGestBBDD, Me.ToolStripSeparator8, Me.tsbMaxpoint, Me.toolStripSeparator6, Me.ToolStripLabelDirectorio, Me.tsCDirectorioProyectos})
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'NuevoToolStripButton2
        '
        Me.NuevoToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.NuevoToolStripButton2, "NuevoToolStripButton2")
        Me.NuevoToolStripButton2.Name = "NuevoToolStripButton2"
        '
        'toolStripSeparator7
        '
        Me.toolStripSeparator7.Name = "toolStripSeparator7"
        resources.ApplyResources(Me.toolStripSeparator7, "toolStripSeparator7")
        '
        'tsbAñadirPuntos
        '
        Me.tsbAñadirPuntos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbAñadirPuntos, "tsbAñadirPuntos")
        Me.tsbAñadirPuntos.Name = "tsbAñadirPuntos"
        '
        'tsbCalcular
        '
        Me.tsbCalcular.CheckOnClick = True
        Me.tsbCalcular.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbCalcular, "tsbCalcular")
        Me.tsbCalcular.Name = "tsbCalcular"
        '
        'AbrirToolStripButton2
        '
        Me.AbrirToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AbrirToolStripButton2, "AbrirToolStripButton2")
        Me.AbrirToolStripButton2.Name = "AbrirToolStripButton2"
        '
        'tsbSeleccionarNuevosPuntos
        '
        Me.tsbSeleccionarNuevosPuntos.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbSeleccionarNuevosPuntos, "tsbSeleccionarNuevosPuntos")
        Me.tsbSeleccionarNuevosPuntos.Name = "tsbSeleccionarNuevosPuntos"
        '
        'ImprimirToolStripButton2
        '
        Me.ImprimirToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ImprimirToolStripButton2, "ImprimirToolStripButton2")
        Me.ImprimirToolStripButton2.Name = "ImprimirToolStripButton2"
        '
        'AyudaToolStripButton2
        '
        Me.AyudaToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AyudaToolStripButton2, "AyudaToolStripButton2")
        Me.AyudaToolStripButton2.Name = "AyudaToolStripButton2"
        '
        'GuardarToolStripButton2
        '
        Me.GuardarToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.GuardarToolStripButton2, "GuardarToolStripButton2")
        Me.GuardarToolStripButton2.Name = "GuardarToolStripButton2"
        '
        'CortarToolStripButton2
        '
        Me.CortarToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CortarToolStripButton2, "CortarToolStripButton2")
        Me.CortarToolStripButton2.Name = "CortarToolStripButton2"
        '
        'CopiarToolStripButton2
        '
        Me.CopiarToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CopiarToolStripButton2, "CopiarToolStripButton2")
        Me.CopiarToolStripButton2.Name = "CopiarToolStripButton2"
        '
        'PegarToolStripButton2
        '
        Me.PegarToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PegarToolStripButton2, "PegarToolStripButton2")
        Me.PegarToolStripButton2.Name = "PegarToolStripButton2"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'ToolStripButtonPatron
        '
        Me.ToolStripButtonPatron.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonPatron, "ToolStripButtonPatron")
        Me.ToolStripButtonPatron.Name = "ToolStripButtonPatron"
        '
        'ToolStripButtonNucleo
        '
        Me.ToolStripButtonNucleo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonNucleo, "ToolStripButtonNucleo")
        Me.ToolStripButtonNucleo.Name = "ToolStripButtonNucleo"
        '
        'ToolStripButtonViscosidad
        '
        Me.ToolStripButtonViscosidad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonViscosidad, "ToolStripButtonViscosidad")
        Me.ToolStripButtonViscosidad.Name = "ToolStripButtonViscosidad"
        '
        'ToolStripButtonSecueciaPropia
        '
        Me.ToolStripButtonSecueciaPropia.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonSecueciaPropia, "ToolStripButtonSecueciaPropia")
        Me.ToolStripButtonSecueciaPropia.Name = "ToolStripButtonSecueciaPropia"
        '
        'ToolStripButtonGestBBDD
        '
        Me.ToolStripButtonGestBBDD.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ToolStripButtonGestBBDD, "ToolStripButtonGestBBDD")
        Me.ToolStripButtonGestBBDD.Name = "ToolStripButtonGestBBDD"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'tsbMaxpoint
        '
        Me.tsbMaxpoint.Checked = True
        Me.tsbMaxpoint.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbMaxpoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tsbMaxpoint, "tsbMaxpoint")
        Me.tsbMaxpoint.Name = "tsbMaxpoint"
        '
        'toolStripSeparator6
        '
        Me.toolStripSeparator6.Name = "toolStripSeparator6"
        resources.ApplyResources(Me.toolStripSeparator6, "toolStripSeparator6")
        '
        'ToolStripLabelDirectorio
        '
        resources.ApplyResources(Me.ToolStripLabelDirectorio, "ToolStripLabelDirectorio")
        Me.ToolStripLabelDirectorio.Name = "ToolStripLabelDirectorio"
        '
        'tsCDirectorioProyectos
        '
        resources.ApplyResources(Me.tsCDirectorioProyectos, "tsCDirectorioProyectos")
        Me.tsCDirectorioProyectos.Name = "tsCDirectorioProyectos"
        '
        'OpenFileDialog2
        '
        Me.OpenFileDialog2.FileName = "OpenFileDialog2"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2, Me.ToolStripMenuItem3})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ToolStripMenuItem1
        '
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'fbd_ne
        '
        Me.fbd_ne.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 500
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        resources.ApplyResources(Me.ImageList1, "ImageList1")
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'InicioSesiónToolStripMenuItem
        '
        Me.InicioSesiónToolStripMenuItem.Image = My.Resources.Resources.iniciosesión1
        Me.InicioSesiónToolStripMenuItem.Name = "InicioSesiónToolStripMenuItem"
        resources.ApplyResources(Me.InicioSesiónToolStripMenuItem, "InicioSesiónToolStripMenuItem")
        '
        'NuevoToolStripMenuItem
        '
        resources.ApplyResources(Me.NuevoToolStripMenuItem, "NuevoToolStripMenuItem")
        Me.NuevoToolStripMenuItem.Name = "NuevoToolStripMenuItem"
        '
        'AbrirToolStripMenuItem
        '
        resources.ApplyResources(Me.AbrirToolStripMenuItem, "AbrirToolStripMenuItem")
        Me.AbrirToolStripMenuItem.Name = "AbrirToolStripMenuItem"
        '
        'GuardarToolStripMenuItem
        '
        resources.ApplyResources(Me.GuardarToolStripMenuItem, "GuardarToolStripMenuItem")
        Me.GuardarToolStripMenuItem.Name = "GuardarToolStripMenuItem"
        '
        'ImprimirToolStripMenuItem
        '
        resources.ApplyResources(Me.ImprimirToolStripMenuItem, "ImprimirToolStripMenuItem")
        Me.ImprimirToolStripMenuItem.Name = "ImprimirToolStripMenuItem"
        '
        'VistapreviadeimpresiónToolStripMenuItem
        '
        resources.ApplyResources(Me.VistapreviadeimpresiónToolStripMenuItem, "VistapreviadeimpresiónToolStripMenuItem")
        Me.VistapreviadeimpresiónToolStripMenuItem.Name = "VistapreviadeimpresiónToolStripMenuItem"
        '
        'NuevoToolStripButton
        '
        Me.NuevoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.NuevoToolStripButton, "NuevoToolStripButton")
        Me.NuevoToolStripButton.Name = "NuevoToolStripButton"
        '
        'AbrirToolStripButton
        '
        Me.AbrirToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AbrirToolStripButton, "AbrirToolStripButton")
        Me.AbrirToolStripButton.Name = "AbrirToolStripButton"
        '
        'GuardarToolStripButton
        '
        Me.GuardarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.GuardarToolStripButton, "GuardarToolStripButton")
        Me.GuardarToolStripButton.Name = "GuardarToolStripButton"
        '
        'ImprimirToolStripButton
        '
        Me.ImprimirToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ImprimirToolStripButton, "ImprimirToolStripButton")
        Me.ImprimirToolStripButton.Name = "ImprimirToolStripButton"
        '
        'CortarToolStripButton
        '
        Me.CortarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CortarToolStripButton, "CortarToolStripButton")
        Me.CortarToolStripButton.Name = "CortarToolStripButton"
        '
        'CopiarToolStripButton
        '
        Me.CopiarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CopiarToolStripButton, "CopiarToolStripButton")
        Me.CopiarToolStripButton.Name = "CopiarToolStripButton"
        '
        'PegarToolStripButton
        '
        Me.PegarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PegarToolStripButton, "PegarToolStripButton")
        Me.PegarToolStripButton.Name = "PegarToolStripButton"
        '
        'AyudaToolStripButton
        '
        Me.AyudaToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AyudaToolStripButton, "AyudaToolStripButton")
        Me.AyudaToolStripButton.Name = "AyudaToolStripButton"
        '
        'NuevoToolStripButton1
        '
        Me.NuevoToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.NuevoToolStripButton1, "NuevoToolStripButton1")
        Me.NuevoToolStripButton1.Name = "NuevoToolStripButton1"
        '
        'AbrirToolStripButton1
        '
        Me.AbrirToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AbrirToolStripButton1, "AbrirToolStripButton1")
        Me.AbrirToolStripButton1.Name = "AbrirToolStripButton1"
        '
        'GuardarToolStripButton1
        '
        Me.GuardarToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.GuardarToolStripButton1, "GuardarToolStripButton1")
        Me.GuardarToolStripButton1.Name = "GuardarToolStripButton1"
        '
        'ImprimirToolStripButton1
        '
        Me.ImprimirToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.ImprimirToolStripButton1, "ImprimirToolStripButton1")
        Me.ImprimirToolStripButton1.Name = "ImprimirToolStripButton1"
        '
        'CortarToolStripButton1
        '
        Me.CortarToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CortarToolStripButton1, "CortarToolStripButton1")
        Me.CortarToolStripButton1.Name = "CortarToolStripButton1"
        '
        'CopiarToolStripButton1
        '
        Me.CopiarToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.CopiarToolStripButton1, "CopiarToolStripButton1")
        Me.CopiarToolStripButton1.Name = "CopiarToolStripButton1"
        '
        'PegarToolStripButton1
        '
        Me.PegarToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.PegarToolStripButton1, "PegarToolStripButton1")
        Me.PegarToolStripButton1.Name = "PegarToolStripButton1"
        '
        'AyudaToolStripButton1
        '
        Me.AyudaToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.AyudaToolStripButton1, "AyudaToolStripButton1")
        Me.AyudaToolStripButton1.Name = "AyudaToolStripButton1"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.BottomToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gpbExperimentos.ResumeLayout(False)
        Me.PanelCargar.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
