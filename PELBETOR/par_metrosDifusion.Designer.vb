Partial Class parámetrosDifusion
    Inherits PELBETOR.StudioForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(parámetrosDifusion))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.rbDTSEBPP = New System.Windows.Forms.RadioButton()
        Me.rbDTSE = New System.Windows.Forms.RadioButton()
        Me.rbPGSE = New System.Windows.Forms.RadioButton()
        Me.rbSTEBPP = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtDminBPP = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.cbxDNombre = New System.Windows.Forms.ComboBox()
        Me.txtFgradiente = New System.Windows.Forms.TextBox()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.txtD1 = New System.Windows.Forms.TextBox()
        Me.txtSecuenciaPatron = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.txtTemp_patron = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txtNucleo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxD = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDe = New System.Windows.Forms.TextBox()
        Me.txtr = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtm = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDem = New System.Windows.Forms.TextBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.btnNuevopatron = New System.Windows.Forms.Button()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtD1muestra = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.txtTemp_muestra = New System.Windows.Forms.TextBox()
        Me.PictureBox18 = New System.Windows.Forms.PictureBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPendiente = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.txtdMuestra = New System.Windows.Forms.TextBox()
        Me.txtNucleoMuestra = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtrmuestra = New System.Windows.Forms.TextBox()
        Me.txtDeMuestra = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCte = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cbxNucleo = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtf_correcion = New System.Windows.Forms.TextBox()
        Me.txtD_calculado = New System.Windows.Forms.TextBox()
        Me.dgvD = New System.Windows.Forms.DataGridView()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.dgvPendiente = New System.Windows.Forms.DataGridView()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.rbRec = New System.Windows.Forms.RadioButton()
        Me.rbSeno = New System.Windows.Forms.RadioButton()
        Me.rb_smsq = New System.Windows.Forms.RadioButton()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.GuardarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.SecuenciaBrukerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AgilentSequenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MiSecuenciaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsdbExportar = New System.Windows.Forms.ToolStripDropDownButton()
        Me.APostScriptToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.APDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ALatexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImprimirToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.tscbxMisecuencia = New System.Windows.Forms.ToolStripComboBox()
        Me.NuevoToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.AbrirToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.CortarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.CopiarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PegarToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AyudaToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnEditarM = New System.Windows.Forms.Button()
        Me.chkMismonucleo = New System.Windows.Forms.CheckBox()
        Me.btnSeleccionarM = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.tcParametros = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtCodDpatron = New System.Windows.Forms.TextBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.PictureBox30 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.txtElipsoideb = New System.Windows.Forms.TextBox()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.PictureBox31 = New System.Windows.Forms.PictureBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.txtElipsoidea = New System.Windows.Forms.TextBox()
        Me.txtResfera = New System.Windows.Forms.TextBox()
        Me.PictureBox32 = New System.Windows.Forms.PictureBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.PictureBox22 = New System.Windows.Forms.PictureBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.txtQ = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.txtP = New System.Windows.Forms.TextBox()
        Me.PictureBox25 = New System.Windows.Forms.PictureBox()
        Me.PictureBox23 = New System.Windows.Forms.PictureBox()
        Me.txtCilindroa = New System.Windows.Forms.TextBox()
        Me.PictureBox24 = New System.Windows.Forms.PictureBox()
        Me.txtCilindrob = New System.Windows.Forms.TextBox()
        Me.txtCilindro = New System.Windows.Forms.TextBox()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtElipsoide = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.PictureBox21 = New System.Windows.Forms.PictureBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbxFluido = New System.Windows.Forms.ComboBox()
        Me.txtfriccion = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtTemperatura = New System.Windows.Forms.TextBox()
        Me.cbxD_formatamaño = New System.Windows.Forms.ComboBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.txtViscosidad = New System.Windows.Forms.TextBox()
        Me.PictureBox20 = New System.Windows.Forms.PictureBox()
        Me.txtrd = New System.Windows.Forms.TextBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.PictureBox33 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.gb1 = New System.Windows.Forms.GroupBox()
        Me.zgcIterEsferaWirtz = New ModernPlotControl()
        Me.chkWirtz = New System.Windows.Forms.CheckBox()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.txtFactorWirtzEsfera = New System.Windows.Forms.TextBox()
        Me.PictureBox27 = New System.Windows.Forms.PictureBox()
        Me.txtRwirtz = New System.Windows.Forms.TextBox()
        Me.PictureBox45 = New System.Windows.Forms.PictureBox()
        Me.PictureBox26 = New System.Windows.Forms.PictureBox()
        Me.zgcEsferaWirtz = New ModernPlotControl()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.gb2 = New System.Windows.Forms.GroupBox()
        Me.zgcIterEsferaChen = New ModernPlotControl()
        Me.zgcEsferaChen = New ModernPlotControl()
        Me.chkChen = New System.Windows.Forms.CheckBox()
        Me.txtFactorChenEsfera = New System.Windows.Forms.TextBox()
        Me.txtRChen = New System.Windows.Forms.TextBox()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox46 = New System.Windows.Forms.PictureBox()
        Me.PictureBox29 = New System.Windows.Forms.PictureBox()
        Me.PictureBox28 = New System.Windows.Forms.PictureBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.txtPWirtz = New System.Windows.Forms.TextBox()
        Me.gb3 = New System.Windows.Forms.GroupBox()
        Me.zgcIterCilindroWirtz = New ModernPlotControl()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txtaCilindroWirtz = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.txtbCilindroWirtz = New System.Windows.Forms.TextBox()
        Me.PictureBox51 = New System.Windows.Forms.PictureBox()
        Me.PictureBox52 = New System.Windows.Forms.PictureBox()
        Me.zgcCilindroWirtz = New ModernPlotControl()
        Me.PictureBox34 = New System.Windows.Forms.PictureBox()
        Me.chkWirtzCilindro = New System.Windows.Forms.CheckBox()
        Me.PictureBox40 = New System.Windows.Forms.PictureBox()
        Me.txtFactorWirtzCilindro = New System.Windows.Forms.TextBox()
        Me.txtWirtzCilindro = New System.Windows.Forms.TextBox()
        Me.PictureBox47 = New System.Windows.Forms.PictureBox()
        Me.PictureBox39 = New System.Windows.Forms.PictureBox()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.txtPChen = New System.Windows.Forms.TextBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtaCilindroChen = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.txtbCilindroChen = New System.Windows.Forms.TextBox()
        Me.gb4 = New System.Windows.Forms.GroupBox()
        Me.zgcIterCilindroChen = New ModernPlotControl()
        Me.chkChenCilindro = New System.Windows.Forms.CheckBox()
        Me.zgcCilindroChen = New ModernPlotControl()
        Me.txtFactorChenCilindro = New System.Windows.Forms.TextBox()
        Me.txtChenCilindro = New System.Windows.Forms.TextBox()
        Me.PictureBox53 = New System.Windows.Forms.PictureBox()
        Me.PictureBox54 = New System.Windows.Forms.PictureBox()
        Me.PictureBox38 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox48 = New System.Windows.Forms.PictureBox()
        Me.PictureBox37 = New System.Windows.Forms.PictureBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.txtQWirtz = New System.Windows.Forms.TextBox()
        Me.gb5 = New System.Windows.Forms.GroupBox()
        Me.zgcIterElipsoideWirtz = New ModernPlotControl()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.txtaElipsoideWirtz = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtbElipsoideWirtz = New System.Windows.Forms.TextBox()
        Me.PictureBox55 = New System.Windows.Forms.PictureBox()
        Me.PictureBox56 = New System.Windows.Forms.PictureBox()
        Me.zgcElipsoideWirtz = New ModernPlotControl()
        Me.PictureBox36 = New System.Windows.Forms.PictureBox()
        Me.txtFactorWirtzElipsoide = New System.Windows.Forms.TextBox()
        Me.chkWirtzElipsoide = New System.Windows.Forms.CheckBox()
        Me.PictureBox50 = New System.Windows.Forms.PictureBox()
        Me.PictureBox44 = New System.Windows.Forms.PictureBox()
        Me.txtWirtzElipsoide = New System.Windows.Forms.TextBox()
        Me.PictureBox43 = New System.Windows.Forms.PictureBox()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.txtQChen = New System.Windows.Forms.TextBox()
        Me.gb6 = New System.Windows.Forms.GroupBox()
        Me.zgcIterElipsoideChen = New ModernPlotControl()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txtaElipsoideChen = New System.Windows.Forms.TextBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.txtbElipsoideChen = New System.Windows.Forms.TextBox()
        Me.zgcElipsoideChen = New ModernPlotControl()
        Me.chkChenElipsoide = New System.Windows.Forms.CheckBox()
        Me.txtFactorChenElipsoide = New System.Windows.Forms.TextBox()
        Me.txtChenElipsoide = New System.Windows.Forms.TextBox()
        Me.PictureBox57 = New System.Windows.Forms.PictureBox()
        Me.PictureBox58 = New System.Windows.Forms.PictureBox()
        Me.PictureBox42 = New System.Windows.Forms.PictureBox()
        Me.PictureBox35 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox49 = New System.Windows.Forms.PictureBox()
        Me.PictureBox41 = New System.Windows.Forms.PictureBox()
        Me.ToolTipProximaVersion = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPendiente, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tcParametros.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox7.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.gb1.SuspendLayout()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage8.SuspendLayout()
        Me.gb2.SuspendLayout()
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage4.SuspendLayout()
        Me.TabControl3.SuspendLayout()
        Me.TabPage10.SuspendLayout()
        Me.gb3.SuspendLayout()
        CType(Me.PictureBox51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox39, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage11.SuspendLayout()
        Me.gb4.SuspendLayout()
        CType(Me.PictureBox53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox54, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox37, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        Me.TabControl4.SuspendLayout()
        Me.TabPage13.SuspendLayout()
        Me.gb5.SuspendLayout()
        CType(Me.PictureBox55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox50, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox43, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage14.SuspendLayout()
        Me.gb6.SuspendLayout()
        CType(Me.PictureBox57, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox58, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox41, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TableLayoutPanel4)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 14)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(147, 133)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Secuencia de pulsos"
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.rbDTSEBPP, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.rbDTSE, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.rbPGSE, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.rbSTEBPP, 0, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 4
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(141, 111)
        Me.TableLayoutPanel4.TabIndex = 46
        '
        'rbDTSEBPP
        '
        Me.rbDTSEBPP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbDTSEBPP.AutoSize = True
        Me.rbDTSEBPP.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDTSEBPP.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.rbDTSEBPP.Location = New System.Drawing.Point(3, 86)
        Me.rbDTSEBPP.Name = "rbDTSEBPP"
        Me.rbDTSEBPP.Size = New System.Drawing.Size(83, 20)
        Me.rbDTSEBPP.TabIndex = 3
        Me.rbDTSEBPP.Text = "DTSE-BPP"
        Me.rbDTSEBPP.UseVisualStyleBackColor = True
        '
        'rbDTSE
        '
        Me.rbDTSE.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbDTSE.AutoSize = True
        Me.rbDTSE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbDTSE.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.rbDTSE.Location = New System.Drawing.Point(3, 57)
        Me.rbDTSE.Name = "rbDTSE"
        Me.rbDTSE.Size = New System.Drawing.Size(57, 20)
        Me.rbDTSE.TabIndex = 4
        Me.rbDTSE.Text = "DTSE"
        Me.rbDTSE.UseVisualStyleBackColor = True
        '
        'rbPGSE
        '
        Me.rbPGSE.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbPGSE.AutoSize = True
        Me.rbPGSE.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbPGSE.Location = New System.Drawing.Point(3, 4)
        Me.rbPGSE.Name = "rbPGSE"
        Me.rbPGSE.Size = New System.Drawing.Size(75, 19)
        Me.rbPGSE.TabIndex = 0
        Me.rbPGSE.Text = "SE/PGSTE"
        Me.rbPGSE.UseVisualStyleBackColor = True
        '
        'rbSTEBPP
        '
        Me.rbSTEBPP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbSTEBPP.AutoSize = True
        Me.rbSTEBPP.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbSTEBPP.Location = New System.Drawing.Point(3, 31)
        Me.rbSTEBPP.Name = "rbSTEBPP"
        Me.rbSTEBPP.Size = New System.Drawing.Size(84, 19)
        Me.rbSTEBPP.TabIndex = 2
        Me.rbSTEBPP.Text = "PGSTE-BPP"
        Me.rbSTEBPP.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel3)
        Me.GroupBox2.Controls.Add(Me.btnNuevopatron)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 153)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(429, 208)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Parámetros del patrón"
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.txtDminBPP, 4, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label59, 3, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label60, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cbxDNombre, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtFgradiente, 1, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.PictureBox16, 4, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label27, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.txtD1, 3, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.txtSecuenciaPatron, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label14, 2, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label26, 4, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label23, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.PictureBox13, 4, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.txtTemp_patron, 3, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label24, 2, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.txtNucleo, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.cbxD, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label4, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.txtDe, 3, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.txtr, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label2, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label12, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.txtm, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label5, 2, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.txtDem, 3, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.PictureBox12, 3, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 6
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 16.66667!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(423, 186)
        Me.TableLayoutPanel3.TabIndex = 46
        '
        'txtDminBPP
        '
        Me.txtDminBPP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDminBPP.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDminBPP.Location = New System.Drawing.Point(339, 160)
        Me.txtDminBPP.Name = "txtDminBPP"
        Me.txtDminBPP.ReadOnly = True
        Me.txtDminBPP.Size = New System.Drawing.Size(74, 16)
        Me.txtDminBPP.TabIndex = 35
        '
        'Label59
        '
        Me.Label59.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(293, 160)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(40, 15)
        Me.Label59.TabIndex = 36
        Me.Label59.Text = "τ BBP:"
        '
        'Label60
        '
        Me.Label60.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(27, 7)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(54, 15)
        Me.Label60.TabIndex = 47
        Me.Label60.Text = "Nombre:"
        '
        'cbxDNombre
        '
        Me.cbxDNombre.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel3.SetColumnSpan(Me.cbxDNombre, 2)
        Me.cbxDNombre.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cbxDNombre.FormattingEnabled = True
        Me.cbxDNombre.Location = New System.Drawing.Point(87, 3)
        Me.cbxDNombre.Name = "cbxDNombre"
        Me.cbxDNombre.Size = New System.Drawing.Size(162, 23)
        Me.cbxDNombre.TabIndex = 46
        '
        'txtFgradiente
        '
        Me.txtFgradiente.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtFgradiente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFgradiente.Location = New System.Drawing.Point(87, 160)
        Me.txtFgradiente.Name = "txtFgradiente"
        Me.txtFgradiente.ReadOnly = True
        Me.txtFgradiente.Size = New System.Drawing.Size(78, 16)
        Me.txtFgradiente.TabIndex = 31
        '
        'PictureBox16
        '
        Me.PictureBox16.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox16.Image = CType(resources.GetObject("PictureBox16.Image"), System.Drawing.Image)
        Me.PictureBox16.Location = New System.Drawing.Point(339, 64)
        Me.PictureBox16.Name = "PictureBox16"
        Me.PictureBox16.Size = New System.Drawing.Size(31, 22)
        Me.PictureBox16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox16.TabIndex = 33
        Me.PictureBox16.TabStop = False
        '
        'Label27
        '
        Me.Label27.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(5, 150)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(76, 36)
        Me.Label27.TabIndex = 30
        Me.Label27.Text = "Forma del gradiente del pulso:"
        '
        'txtD1
        '
        Me.txtD1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtD1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD1.Location = New System.Drawing.Point(255, 127)
        Me.txtD1.Name = "txtD1"
        Me.txtD1.ReadOnly = True
        Me.txtD1.Size = New System.Drawing.Size(50, 16)
        Me.txtD1.TabIndex = 16
        '
        'txtSecuenciaPatron
        '
        Me.txtSecuenciaPatron.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtSecuenciaPatron.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSecuenciaPatron.Location = New System.Drawing.Point(87, 127)
        Me.txtSecuenciaPatron.Name = "txtSecuenciaPatron"
        Me.txtSecuenciaPatron.ReadOnly = True
        Me.txtSecuenciaPatron.Size = New System.Drawing.Size(78, 16)
        Me.txtSecuenciaPatron.TabIndex = 19
        '
        'Label14
        '
        Me.Label14.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(174, 127)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(75, 15)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "D1(s) patrón:"
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(339, 97)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(14, 15)
        Me.Label26.TabIndex = 29
        Me.Label26.Text = "K"
        '
        'Label23
        '
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(5, 120)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(76, 30)
        Me.Label23.TabIndex = 20
        Me.Label23.Text = "Secuencia de pulsos:"
        '
        'PictureBox13
        '
        Me.PictureBox13.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox13.Image = CType(resources.GetObject("PictureBox13.Image"), System.Drawing.Image)
        Me.PictureBox13.Location = New System.Drawing.Point(339, 34)
        Me.PictureBox13.Name = "PictureBox13"
        Me.PictureBox13.Size = New System.Drawing.Size(31, 22)
        Me.PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox13.TabIndex = 32
        Me.PictureBox13.TabStop = False
        '
        'txtTemp_patron
        '
        Me.txtTemp_patron.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtTemp_patron.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemp_patron.Location = New System.Drawing.Point(255, 97)
        Me.txtTemp_patron.Name = "txtTemp_patron"
        Me.txtTemp_patron.ReadOnly = True
        Me.txtTemp_patron.Size = New System.Drawing.Size(78, 16)
        Me.txtTemp_patron.TabIndex = 27
        '
        'Label24
        '
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(172, 97)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(77, 15)
        Me.Label24.TabIndex = 26
        Me.Label24.Text = "Temperatura:"
        '
        'txtNucleo
        '
        Me.txtNucleo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtNucleo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNucleo.Location = New System.Drawing.Point(339, 7)
        Me.txtNucleo.Name = "txtNucleo"
        Me.txtNucleo.ReadOnly = True
        Me.txtNucleo.Size = New System.Drawing.Size(59, 16)
        Me.txtNucleo.TabIndex = 18
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(25, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "D patrón:"
        '
        'cbxD
        '
        Me.cbxD.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxD.BackColor = System.Drawing.SystemColors.Control
        Me.cbxD.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cbxD.FormattingEnabled = True
        Me.cbxD.Location = New System.Drawing.Point(87, 34)
        Me.cbxD.Name = "cbxD"
        Me.cbxD.Size = New System.Drawing.Size(78, 23)
        Me.cbxD.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(193, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 15)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Δ patrón:"
        '
        'txtDe
        '
        Me.txtDe.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDe.Location = New System.Drawing.Point(255, 37)
        Me.txtDe.Name = "txtDe"
        Me.txtDe.ReadOnly = True
        Me.txtDe.Size = New System.Drawing.Size(78, 16)
        Me.txtDe.TabIndex = 10
        '
        'txtr
        '
        Me.txtr.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtr.Location = New System.Drawing.Point(87, 97)
        Me.txtr.Name = "txtr"
        Me.txtr.ReadOnly = True
        Me.txtr.Size = New System.Drawing.Size(78, 16)
        Me.txtr.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "m patrón:"
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(29, 97)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(52, 15)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "r patrón:"
        '
        'txtm
        '
        Me.txtm.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtm.Location = New System.Drawing.Point(87, 67)
        Me.txtm.Name = "txtm"
        Me.txtm.ReadOnly = True
        Me.txtm.Size = New System.Drawing.Size(78, 16)
        Me.txtm.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(194, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 15)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "δ patrón:"
        '
        'txtDem
        '
        Me.txtDem.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDem.Location = New System.Drawing.Point(255, 67)
        Me.txtDem.Name = "txtDem"
        Me.txtDem.ReadOnly = True
        Me.txtDem.Size = New System.Drawing.Size(78, 16)
        Me.txtDem.TabIndex = 12
        '
        'PictureBox12
        '
        Me.PictureBox12.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.PictureBox12.Image = CType(resources.GetObject("PictureBox12.Image"), System.Drawing.Image)
        Me.PictureBox12.Location = New System.Drawing.Point(255, 4)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(78, 22)
        Me.PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox12.TabIndex = 28
        Me.PictureBox12.TabStop = False
        '
        'btnNuevopatron
        '
        Me.btnNuevopatron.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnNuevopatron.Location = New System.Drawing.Point(314, 168)
        Me.btnNuevopatron.Name = "btnNuevopatron"
        Me.btnNuevopatron.Size = New System.Drawing.Size(104, 27)
        Me.btnNuevopatron.TabIndex = 3
        Me.btnNuevopatron.Text = "Nuevo patrón"
        Me.btnNuevopatron.UseVisualStyleBackColor = True
        Me.btnNuevopatron.Visible = False
        '
        'DataGridView2
        '
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Location = New System.Drawing.Point(489, 279)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.Size = New System.Drawing.Size(420, 79)
        Me.DataGridView2.TabIndex = 38
        Me.DataGridView2.Visible = False
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(500, 181)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(420, 79)
        Me.DataGridView1.TabIndex = 37
        Me.DataGridView1.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel7)
        Me.GroupBox3.Location = New System.Drawing.Point(313, 14)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(471, 133)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Parámetros de la muestra"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 6
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.txtD1muestra, 1, 3)
        Me.TableLayoutPanel7.Controls.Add(Me.Label25, 5, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.Label8, 0, 3)
        Me.TableLayoutPanel7.Controls.Add(Me.PictureBox17, 2, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.txtTemp_muestra, 4, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.PictureBox18, 4, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.Label22, 3, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.Label9, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.txtPendiente, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Label19, 2, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.txtdMuestra, 1, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.txtNucleoMuestra, 3, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.Label18, 0, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel7.Controls.Add(Me.txtrmuestra, 1, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.txtDeMuestra, 3, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.Label7, 2, 1)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 4
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(465, 111)
        Me.TableLayoutPanel7.TabIndex = 46
        '
        'txtD1muestra
        '
        Me.txtD1muestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtD1muestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD1muestra.Location = New System.Drawing.Point(92, 88)
        Me.txtD1muestra.Name = "txtD1muestra"
        Me.txtD1muestra.ReadOnly = True
        Me.txtD1muestra.Size = New System.Drawing.Size(83, 16)
        Me.txtD1muestra.TabIndex = 14
        '
        'Label25
        '
        Me.Label25.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(448, 60)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(14, 15)
        Me.Label25.TabIndex = 28
        Me.Label25.Text = "K"
        '
        'Label8
        '
        Me.Label8.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(3, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 15)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "D1(s) muestra:"
        '
        'PictureBox17
        '
        Me.PictureBox17.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox17.Image = CType(resources.GetObject("PictureBox17.Image"), System.Drawing.Image)
        Me.PictureBox17.Location = New System.Drawing.Point(181, 57)
        Me.PictureBox17.Name = "PictureBox17"
        Me.PictureBox17.Size = New System.Drawing.Size(31, 20)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox17.TabIndex = 34
        Me.PictureBox17.TabStop = False
        '
        'txtTemp_muestra
        '
        Me.txtTemp_muestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtTemp_muestra.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtTemp_muestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemp_muestra.Location = New System.Drawing.Point(359, 59)
        Me.txtTemp_muestra.Name = "txtTemp_muestra"
        Me.txtTemp_muestra.Size = New System.Drawing.Size(83, 16)
        Me.txtTemp_muestra.TabIndex = 25
        '
        'PictureBox18
        '
        Me.PictureBox18.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox18.Image = CType(resources.GetObject("PictureBox18.Image"), System.Drawing.Image)
        Me.PictureBox18.Location = New System.Drawing.Point(359, 30)
        Me.PictureBox18.Name = "PictureBox18"
        Me.PictureBox18.Size = New System.Drawing.Size(31, 20)
        Me.PictureBox18.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox18.TabIndex = 35
        Me.PictureBox18.TabStop = False
        '
        'Label22
        '
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(276, 60)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(77, 15)
        Me.Label22.TabIndex = 24
        Me.Label22.Text = "Temperatura:"
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(19, 6)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(67, 15)
        Me.Label9.TabIndex = 4
        Me.Label9.Text = "m muestra:"
        '
        'txtPendiente
        '
        Me.txtPendiente.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtPendiente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPendiente.Location = New System.Drawing.Point(92, 5)
        Me.txtPendiente.Name = "txtPendiente"
        Me.txtPendiente.ReadOnly = True
        Me.txtPendiente.Size = New System.Drawing.Size(83, 16)
        Me.txtPendiente.TabIndex = 13
        '
        'Label19
        '
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(216, 6)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 15)
        Me.Label19.TabIndex = 23
        Me.Label19.Text = "Núcleo:"
        '
        'txtdMuestra
        '
        Me.txtdMuestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtdMuestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtdMuestra.Location = New System.Drawing.Point(92, 59)
        Me.txtdMuestra.Name = "txtdMuestra"
        Me.txtdMuestra.ReadOnly = True
        Me.txtdMuestra.Size = New System.Drawing.Size(83, 16)
        Me.txtdMuestra.TabIndex = 16
        '
        'txtNucleoMuestra
        '
        Me.txtNucleoMuestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtNucleoMuestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNucleoMuestra.Location = New System.Drawing.Point(270, 5)
        Me.txtNucleoMuestra.Name = "txtNucleoMuestra"
        Me.txtNucleoMuestra.ReadOnly = True
        Me.txtNucleoMuestra.Size = New System.Drawing.Size(83, 16)
        Me.txtNucleoMuestra.TabIndex = 23
        '
        'Label18
        '
        Me.Label18.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(26, 33)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(60, 15)
        Me.Label18.TabIndex = 22
        Me.Label18.Text = "r muestra:"
        '
        'Label6
        '
        Me.Label6.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(23, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 15)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "δ muestra:"
        '
        'txtrmuestra
        '
        Me.txtrmuestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtrmuestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtrmuestra.Location = New System.Drawing.Point(92, 32)
        Me.txtrmuestra.Name = "txtrmuestra"
        Me.txtrmuestra.ReadOnly = True
        Me.txtrmuestra.Size = New System.Drawing.Size(83, 16)
        Me.txtrmuestra.TabIndex = 21
        '
        'txtDeMuestra
        '
        Me.txtDeMuestra.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtDeMuestra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDeMuestra.Location = New System.Drawing.Point(270, 32)
        Me.txtDeMuestra.Name = "txtDeMuestra"
        Me.txtDeMuestra.ReadOnly = True
        Me.txtDeMuestra.Size = New System.Drawing.Size(83, 16)
        Me.txtDeMuestra.TabIndex = 15
        '
        'Label7
        '
        Me.Label7.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(200, 33)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 15)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Δ muestra:"
        '
        'txtCte
        '
        Me.txtCte.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtCte.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCte.Location = New System.Drawing.Point(177, 10)
        Me.txtCte.Name = "txtCte"
        Me.txtCte.ReadOnly = True
        Me.txtCte.Size = New System.Drawing.Size(53, 16)
        Me.txtCte.TabIndex = 20
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(155, 11)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(16, 15)
        Me.Label17.TabIndex = 19
        Me.Label17.Text = "γ:"
        '
        'cbxNucleo
        '
        Me.cbxNucleo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxNucleo.BackColor = System.Drawing.SystemColors.Control
        Me.cbxNucleo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cbxNucleo.FormattingEnabled = True
        Me.cbxNucleo.Location = New System.Drawing.Point(68, 8)
        Me.cbxNucleo.Name = "cbxNucleo"
        Me.cbxNucleo.Size = New System.Drawing.Size(52, 23)
        Me.cbxNucleo.TabIndex = 18
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(14, 11)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 15)
        Me.Label13.TabIndex = 17
        Me.Label13.Text = "Núcleo:"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Location = New System.Drawing.Point(15, 609)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(94, 39)
        Me.Button4.TabIndex = 7
        Me.Button4.Text = "Cancelar"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox4.Controls.Add(Me.TextBox3)
        Me.GroupBox4.Controls.Add(Me.PictureBox11)
        Me.GroupBox4.Location = New System.Drawing.Point(15, 368)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(391, 242)
        Me.GroupBox4.TabIndex = 5
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Cálculo"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label10, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox15, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label11, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.txtf_correcion, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtD_calculado, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.dgvD, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(385, 220)
        Me.TableLayoutPanel1.TabIndex = 16
        '
        'Label10
        '
        Me.Label10.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(116, 15)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "factor de corrección:"
        '
        'PictureBox15
        '
        Me.PictureBox15.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox15.Image = CType(resources.GetObject("PictureBox15.Image"), System.Drawing.Image)
        Me.PictureBox15.Location = New System.Drawing.Point(259, 31)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(96, 22)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox15.TabIndex = 30
        Me.PictureBox15.TabStop = False
        '
        'Label11
        '
        Me.Label11.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(33, 34)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(92, 15)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "D de la muestra:"
        '
        'txtf_correcion
        '
        Me.txtf_correcion.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.txtf_correcion.BackColor = System.Drawing.SystemColors.Control
        Me.txtf_correcion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtf_correcion.Location = New System.Drawing.Point(136, 6)
        Me.txtf_correcion.Name = "txtf_correcion"
        Me.txtf_correcion.Size = New System.Drawing.Size(117, 16)
        Me.txtf_correcion.TabIndex = 1
        '
        'txtD_calculado
        '
        Me.txtD_calculado.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.txtD_calculado.BackColor = System.Drawing.SystemColors.Control
        Me.txtD_calculado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtD_calculado.Location = New System.Drawing.Point(136, 34)
        Me.txtD_calculado.Name = "txtD_calculado"
        Me.txtD_calculado.Size = New System.Drawing.Size(117, 16)
        Me.txtD_calculado.TabIndex = 3
        '
        'dgvD
        '
        Me.dgvD.AllowUserToAddRows = False
        Me.dgvD.AllowUserToDeleteRows = False
        Me.dgvD.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvD.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvD.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvD.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvD.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvD.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel1.SetColumnSpan(Me.dgvD, 3)
        Me.dgvD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvD.Location = New System.Drawing.Point(3, 59)
        Me.dgvD.Name = "dgvD"
        Me.dgvD.ReadOnly = True
        Me.dgvD.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvD.Size = New System.Drawing.Size(379, 158)
        Me.dgvD.TabIndex = 4
        '
        'TextBox3
        '
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox3.Location = New System.Drawing.Point(64, 92)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(117, 16)
        Me.TextBox3.TabIndex = 15
        Me.TextBox3.Visible = False
        '
        'PictureBox11
        '
        Me.PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        Me.PictureBox11.Location = New System.Drawing.Point(25, 84)
        Me.PictureBox11.Name = "PictureBox11"
        Me.PictureBox11.Size = New System.Drawing.Size(33, 35)
        Me.PictureBox11.TabIndex = 14
        Me.PictureBox11.TabStop = False
        Me.PictureBox11.Visible = False
        '
        'dgvPendiente
        '
        Me.dgvPendiente.AllowUserToAddRows = False
        Me.dgvPendiente.AllowUserToDeleteRows = False
        Me.dgvPendiente.BackgroundColor = System.Drawing.Color.White
        Me.dgvPendiente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPendiente.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvPendiente.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPendiente.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPendiente.Location = New System.Drawing.Point(450, 160)
        Me.dgvPendiente.Name = "dgvPendiente"
        Me.dgvPendiente.ReadOnly = True
        Me.dgvPendiente.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.dgvPendiente.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPendiente.Size = New System.Drawing.Size(582, 201)
        Me.dgvPendiente.TabIndex = 6
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.TableLayoutPanel5)
        Me.GroupBox5.Location = New System.Drawing.Point(169, 14)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(138, 125)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Forma del gradiente del pulso"
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.rbRec, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.rbSeno, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.rb_smsq, 0, 2)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 3
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(132, 103)
        Me.TableLayoutPanel5.TabIndex = 46
        '
        'rbRec
        '
        Me.rbRec.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbRec.AutoSize = True
        Me.rbRec.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbRec.Location = New System.Drawing.Point(3, 41)
        Me.rbRec.Name = "rbRec"
        Me.rbRec.Size = New System.Drawing.Size(119, 19)
        Me.rbRec.TabIndex = 2
        Me.rbRec.Text = "forma rectangular"
        Me.rbRec.UseVisualStyleBackColor = True
        '
        'rbSeno
        '
        Me.rbSeno.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.rbSeno.AutoSize = True
        Me.rbSeno.Checked = True
        Me.rbSeno.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rbSeno.Location = New System.Drawing.Point(3, 7)
        Me.rbSeno.Name = "rbSeno"
        Me.rbSeno.Size = New System.Drawing.Size(84, 19)
        Me.rbSeno.TabIndex = 0
        Me.rbSeno.TabStop = True
        Me.rbSeno.Text = "forma seno"
        Me.rbSeno.UseVisualStyleBackColor = True
        '
        'rb_smsq
        '
        Me.rb_smsq.AutoSize = True
        Me.rb_smsq.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.rb_smsq.Location = New System.Drawing.Point(3, 71)
        Me.rb_smsq.Name = "rb_smsq"
        Me.rb_smsq.Size = New System.Drawing.Size(56, 19)
        Me.rb_smsq.TabIndex = 3
        Me.rb_smsq.TabStop = True
        Me.rb_smsq.Text = "SMSQ"
        Me.rb_smsq.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GuardarToolStripButton, Me.ToolStripDropDownButton1, Me.tsdbExportar, Me.ImprimirToolStripButton, Me.tscbxMisecuencia, Me.NuevoToolStripButton, Me.AbrirToolStripButton, Me.toolStripSeparator, Me.CortarToolStripButton, Me.CopiarToolStripButton, Me.PegarToolStripButton, Me.toolStripSeparator1, Me.AyudaToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1050, 55)
        Me.ToolStrip1.TabIndex = 8
        Me.ToolStrip1.Text = "ToolStrip1"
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
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SecuenciaBrukerToolStripMenuItem, Me.AgilentSequenceToolStripMenuItem, Me.MiSecuenciaToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(61, 52)
        Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
        '
        'SecuenciaBrukerToolStripMenuItem
        '
        Me.SecuenciaBrukerToolStripMenuItem.Checked = True
        Me.SecuenciaBrukerToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SecuenciaBrukerToolStripMenuItem.Name = "SecuenciaBrukerToolStripMenuItem"
        Me.SecuenciaBrukerToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.SecuenciaBrukerToolStripMenuItem.Text = "Secuencia Bruker"
        '
        'AgilentSequenceToolStripMenuItem
        '
        Me.AgilentSequenceToolStripMenuItem.Name = "AgilentSequenceToolStripMenuItem"
        Me.AgilentSequenceToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.AgilentSequenceToolStripMenuItem.Text = "Agilents Sequences"
        '
        'MiSecuenciaToolStripMenuItem
        '
        Me.MiSecuenciaToolStripMenuItem.Name = "MiSecuenciaToolStripMenuItem"
        Me.MiSecuenciaToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.MiSecuenciaToolStripMenuItem.Text = "Mi secuencia"
        '
        'tsdbExportar
        '
        Me.tsdbExportar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsdbExportar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.APostScriptToolStripMenuItem, Me.APDFToolStripMenuItem, Me.ALatexToolStripMenuItem, Me.AExcelToolStripMenuItem})
        Me.tsdbExportar.Image = CType(resources.GetObject("tsdbExportar.Image"), System.Drawing.Image)
        Me.tsdbExportar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsdbExportar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdbExportar.Name = "tsdbExportar"
        Me.tsdbExportar.Size = New System.Drawing.Size(61, 52)
        Me.tsdbExportar.Text = "Exportar"
        '
        'APostScriptToolStripMenuItem
        '
        Me.APostScriptToolStripMenuItem.Image = CType(resources.GetObject("APostScriptToolStripMenuItem.Image"), System.Drawing.Image)
        Me.APostScriptToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.APostScriptToolStripMenuItem.Name = "APostScriptToolStripMenuItem"
        Me.APostScriptToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
        Me.APostScriptToolStripMenuItem.Text = "a PostScript"
        Me.APostScriptToolStripMenuItem.Visible = False
        '
        'APDFToolStripMenuItem
        '
        Me.APDFToolStripMenuItem.Image = CType(resources.GetObject("APDFToolStripMenuItem.Image"), System.Drawing.Image)
        Me.APDFToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.APDFToolStripMenuItem.Name = "APDFToolStripMenuItem"
        Me.APDFToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
        Me.APDFToolStripMenuItem.Text = "a PDF"
        '
        'ALatexToolStripMenuItem
        '
        Me.ALatexToolStripMenuItem.Image = CType(resources.GetObject("ALatexToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ALatexToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ALatexToolStripMenuItem.Name = "ALatexToolStripMenuItem"
        Me.ALatexToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
        Me.ALatexToolStripMenuItem.Text = "a Latex"
        Me.ALatexToolStripMenuItem.Visible = False
        '
        'AExcelToolStripMenuItem
        '
        Me.AExcelToolStripMenuItem.Image = CType(resources.GetObject("AExcelToolStripMenuItem.Image"), System.Drawing.Image)
        Me.AExcelToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AExcelToolStripMenuItem.Name = "AExcelToolStripMenuItem"
        Me.AExcelToolStripMenuItem.Size = New System.Drawing.Size(168, 54)
        Me.AExcelToolStripMenuItem.Text = "a Excel"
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
        'tscbxMisecuencia
        '
        Me.tscbxMisecuencia.BackColor = System.Drawing.SystemColors.Control
        Me.tscbxMisecuencia.ForeColor = System.Drawing.Color.Black
        Me.tscbxMisecuencia.Name = "tscbxMisecuencia"
        Me.tscbxMisecuencia.Size = New System.Drawing.Size(250, 55)
        Me.tscbxMisecuencia.Visible = False
        '
        'NuevoToolStripButton
        '
        Me.NuevoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NuevoToolStripButton.Image = CType(resources.GetObject("NuevoToolStripButton.Image"), System.Drawing.Image)
        Me.NuevoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NuevoToolStripButton.Name = "NuevoToolStripButton"
        Me.NuevoToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.NuevoToolStripButton.Text = "&Nuevo"
        Me.NuevoToolStripButton.Visible = False
        '
        'AbrirToolStripButton
        '
        Me.AbrirToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AbrirToolStripButton.Image = CType(resources.GetObject("AbrirToolStripButton.Image"), System.Drawing.Image)
        Me.AbrirToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AbrirToolStripButton.Name = "AbrirToolStripButton"
        Me.AbrirToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.AbrirToolStripButton.Text = "&Abrir"
        Me.AbrirToolStripButton.Visible = False
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 55)
        Me.toolStripSeparator.Visible = False
        '
        'CortarToolStripButton
        '
        Me.CortarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CortarToolStripButton.Image = CType(resources.GetObject("CortarToolStripButton.Image"), System.Drawing.Image)
        Me.CortarToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CortarToolStripButton.Name = "CortarToolStripButton"
        Me.CortarToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.CortarToolStripButton.Text = "Cort&ar"
        Me.CortarToolStripButton.Visible = False
        '
        'CopiarToolStripButton
        '
        Me.CopiarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopiarToolStripButton.Image = CType(resources.GetObject("CopiarToolStripButton.Image"), System.Drawing.Image)
        Me.CopiarToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopiarToolStripButton.Name = "CopiarToolStripButton"
        Me.CopiarToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.CopiarToolStripButton.Text = "&Copiar"
        Me.CopiarToolStripButton.Visible = False
        '
        'PegarToolStripButton
        '
        Me.PegarToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PegarToolStripButton.Image = CType(resources.GetObject("PegarToolStripButton.Image"), System.Drawing.Image)
        Me.PegarToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PegarToolStripButton.Name = "PegarToolStripButton"
        Me.PegarToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.PegarToolStripButton.Text = "&Pegar"
        Me.PegarToolStripButton.Visible = False
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 55)
        Me.toolStripSeparator1.Visible = False
        '
        'AyudaToolStripButton
        '
        Me.AyudaToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AyudaToolStripButton.Image = CType(resources.GetObject("AyudaToolStripButton.Image"), System.Drawing.Image)
        Me.AyudaToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AyudaToolStripButton.Name = "AyudaToolStripButton"
        Me.AyudaToolStripButton.Size = New System.Drawing.Size(23, 52)
        Me.AyudaToolStripButton.Text = "Ay&uda"
        Me.AyudaToolStripButton.Visible = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.TableLayoutPanel6)
        Me.GroupBox6.Location = New System.Drawing.Point(793, 14)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(239, 133)
        Me.GroupBox6.TabIndex = 4
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Selección de núcleo de la muestra"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 4
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.897!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.32189!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 21.45923!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.btnEditarM, 2, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.chkMismonucleo, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.Label13, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.Label17, 2, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.txtCte, 3, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.btnSeleccionarM, 0, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.cbxNucleo, 1, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 3
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(233, 111)
        Me.TableLayoutPanel6.TabIndex = 46
        '
        'btnEditarM
        '
        Me.TableLayoutPanel6.SetColumnSpan(Me.btnEditarM, 2)
        Me.btnEditarM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnEditarM.Enabled = False
        Me.btnEditarM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditarM.Location = New System.Drawing.Point(127, 77)
        Me.btnEditarM.Name = "btnEditarM"
        Me.btnEditarM.Size = New System.Drawing.Size(103, 31)
        Me.btnEditarM.TabIndex = 22
        Me.btnEditarM.Text = "Editar"
        Me.btnEditarM.UseVisualStyleBackColor = True
        '
        'chkMismonucleo
        '
        Me.chkMismonucleo.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.chkMismonucleo.AutoSize = True
        Me.chkMismonucleo.Checked = True
        Me.chkMismonucleo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMismonucleo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkMismonucleo.Location = New System.Drawing.Point(3, 46)
        Me.chkMismonucleo.Name = "chkMismonucleo"
        Me.chkMismonucleo.Size = New System.Drawing.Size(55, 19)
        Me.chkMismonucleo.TabIndex = 23
        Me.chkMismonucleo.Text = "Todos"
        Me.chkMismonucleo.UseVisualStyleBackColor = True
        Me.chkMismonucleo.Visible = False
        '
        'btnSeleccionarM
        '
        Me.TableLayoutPanel6.SetColumnSpan(Me.btnSeleccionarM, 2)
        Me.btnSeleccionarM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnSeleccionarM.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnSeleccionarM.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btnSeleccionarM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSeleccionarM.Location = New System.Drawing.Point(3, 77)
        Me.btnSeleccionarM.Name = "btnSeleccionarM"
        Me.btnSeleccionarM.Size = New System.Drawing.Size(118, 31)
        Me.btnSeleccionarM.TabIndex = 21
        Me.btnSeleccionarM.Text = "Seleccionar"
        Me.btnSeleccionarM.UseVisualStyleBackColor = True
        '
        'tcParametros
        '
        Me.tcParametros.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.tcParametros.Controls.Add(Me.TabPage1)
        Me.tcParametros.Controls.Add(Me.TabPage2)
        Me.tcParametros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcParametros.Location = New System.Drawing.Point(0, 55)
        Me.tcParametros.Name = "tcParametros"
        Me.tcParametros.SelectedIndex = 0
        Me.tcParametros.Size = New System.Drawing.Size(1050, 697)
        Me.tcParametros.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.tcParametros.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.txtCodDpatron)
        Me.TabPage1.Controls.Add(Me.DataGridView1)
        Me.TabPage1.Controls.Add(Me.DataGridView2)
        Me.TabPage1.Controls.Add(Me.GroupBox8)
        Me.TabPage1.Controls.Add(Me.PictureBox21)
        Me.TabPage1.Controls.Add(Me.Label33)
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.GroupBox6)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.dgvPendiente)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.Label28)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.PictureBox33)
        Me.TabPage1.Controls.Add(Me.PictureBox2)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.GroupBox4)
        Me.TabPage1.Controls.Add(Me.PictureBox1)
        Me.TabPage1.Controls.Add(Me.Label29)
        Me.TabPage1.Controls.Add(Me.PictureBox3)
        Me.TabPage1.Controls.Add(Me.Label30)
        Me.TabPage1.Controls.Add(Me.PictureBox6)
        Me.TabPage1.Location = New System.Drawing.Point(4, 27)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1042, 666)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "DIFUSIÓN"
        '
        'txtCodDpatron
        '
        Me.txtCodDpatron.Location = New System.Drawing.Point(915, 167)
        Me.txtCodDpatron.Name = "txtCodDpatron"
        Me.txtCodDpatron.Size = New System.Drawing.Size(72, 23)
        Me.txtCodDpatron.TabIndex = 45
        Me.txtCodDpatron.Visible = False
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.TableLayoutPanel2)
        Me.GroupBox8.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox8.Location = New System.Drawing.Point(416, 462)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(616, 193)
        Me.GroupBox8.TabIndex = 10
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Einstein-Stokes"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 9
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.11111!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label56, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox30, 8, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Button1, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label54, 6, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.txtElipsoideb, 7, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label55, 6, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox31, 8, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label47, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtElipsoidea, 7, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.txtResfera, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox32, 8, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label51, 6, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label53, 3, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox22, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label52, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label49, 5, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label48, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtQ, 7, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label50, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.txtP, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox25, 5, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox23, 5, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.txtCilindroa, 4, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.PictureBox24, 5, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.txtCilindrob, 4, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.txtCilindro, 4, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label57, 3, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Button2, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.txtElipsoide, 7, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label58, 6, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(610, 171)
        Me.TableLayoutPanel2.TabIndex = 55
        '
        'Label56
        '
        Me.Label56.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(35, 55)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(29, 15)
        Me.Label56.TabIndex = 52
        Me.Label56.Text = "Ro="
        '
        'PictureBox30
        '
        Me.PictureBox30.Image = CType(resources.GetObject("PictureBox30.Image"), System.Drawing.Image)
        Me.PictureBox30.Location = New System.Drawing.Point(539, 129)
        Me.PictureBox30.Name = "PictureBox30"
        Me.PictureBox30.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox30.TabIndex = 35
        Me.PictureBox30.TabStop = False
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(3, 87)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(61, 35)
        Me.Button1.TabIndex = 55
        Me.Button1.Text = "Get it"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Label54
        '
        Me.Label54.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label54.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(444, 141)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(22, 15)
        Me.Label54.TabIndex = 51
        Me.Label54.Text = "b="
        '
        'txtElipsoideb
        '
        Me.txtElipsoideb.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtElipsoideb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtElipsoideb.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElipsoideb.Location = New System.Drawing.Point(472, 140)
        Me.txtElipsoideb.Name = "txtElipsoideb"
        Me.txtElipsoideb.Size = New System.Drawing.Size(61, 16)
        Me.txtElipsoideb.TabIndex = 33
        '
        'Label55
        '
        Me.Label55.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label55.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(445, 97)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(21, 15)
        Me.Label55.TabIndex = 50
        Me.Label55.Text = "a="
        '
        'PictureBox31
        '
        Me.PictureBox31.Image = CType(resources.GetObject("PictureBox31.Image"), System.Drawing.Image)
        Me.PictureBox31.Location = New System.Drawing.Point(539, 87)
        Me.PictureBox31.Name = "PictureBox31"
        Me.PictureBox31.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox31.TabIndex = 34
        Me.PictureBox31.TabStop = False
        '
        'Label47
        '
        Me.Label47.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(3, 13)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(41, 15)
        Me.Label47.TabIndex = 24
        Me.Label47.Text = "Esfera:"
        '
        'txtElipsoidea
        '
        Me.txtElipsoidea.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtElipsoidea.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtElipsoidea.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElipsoidea.Location = New System.Drawing.Point(472, 97)
        Me.txtElipsoidea.Name = "txtElipsoidea"
        Me.txtElipsoidea.Size = New System.Drawing.Size(61, 16)
        Me.txtElipsoidea.TabIndex = 31
        '
        'txtResfera
        '
        Me.txtResfera.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtResfera.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtResfera.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResfera.Location = New System.Drawing.Point(70, 55)
        Me.txtResfera.Name = "txtResfera"
        Me.txtResfera.Size = New System.Drawing.Size(61, 16)
        Me.txtResfera.TabIndex = 12
        '
        'PictureBox32
        '
        Me.PictureBox32.Image = CType(resources.GetObject("PictureBox32.Image"), System.Drawing.Image)
        Me.PictureBox32.Location = New System.Drawing.Point(539, 45)
        Me.PictureBox32.Name = "PictureBox32"
        Me.PictureBox32.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox32.TabIndex = 29
        Me.PictureBox32.TabStop = False
        Me.PictureBox32.Visible = False
        '
        'Label51
        '
        Me.Label51.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(442, 13)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(24, 15)
        Me.Label51.TabIndex = 47
        Me.Label51.Text = "Q="
        '
        'Label53
        '
        Me.Label53.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label53.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(243, 141)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(22, 15)
        Me.Label53.TabIndex = 49
        Me.Label53.Text = "b="
        '
        'PictureBox22
        '
        Me.PictureBox22.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox22.Image = CType(resources.GetObject("PictureBox22.Image"), System.Drawing.Image)
        Me.PictureBox22.Location = New System.Drawing.Point(137, 45)
        Me.PictureBox22.Name = "PictureBox22"
        Me.PictureBox22.Size = New System.Drawing.Size(23, 35)
        Me.PictureBox22.TabIndex = 23
        Me.PictureBox22.TabStop = False
        '
        'Label52
        '
        Me.Label52.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(244, 97)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(21, 15)
        Me.Label52.TabIndex = 48
        Me.Label52.Text = "a="
        '
        'Label49
        '
        Me.Label49.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(338, 13)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(57, 15)
        Me.Label49.TabIndex = 36
        Me.Label49.Text = "Elipsoide:"
        '
        'Label48
        '
        Me.Label48.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(137, 13)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(52, 15)
        Me.Label48.TabIndex = 35
        Me.Label48.Text = "Cilindro:"
        '
        'txtQ
        '
        Me.txtQ.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtQ.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtQ.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQ.Location = New System.Drawing.Point(472, 13)
        Me.txtQ.Name = "txtQ"
        Me.txtQ.Size = New System.Drawing.Size(53, 16)
        Me.txtQ.TabIndex = 45
        Me.txtQ.Text = "2"
        '
        'Label50
        '
        Me.Label50.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(243, 13)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(22, 15)
        Me.Label50.TabIndex = 46
        Me.Label50.Text = "P="
        '
        'txtP
        '
        Me.txtP.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtP.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtP.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtP.Location = New System.Drawing.Point(271, 13)
        Me.txtP.Name = "txtP"
        Me.txtP.Size = New System.Drawing.Size(53, 16)
        Me.txtP.TabIndex = 18
        Me.txtP.Text = "2"
        '
        'PictureBox25
        '
        Me.PictureBox25.Image = CType(resources.GetObject("PictureBox25.Image"), System.Drawing.Image)
        Me.PictureBox25.Location = New System.Drawing.Point(338, 129)
        Me.PictureBox25.Name = "PictureBox25"
        Me.PictureBox25.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox25.TabIndex = 26
        Me.PictureBox25.TabStop = False
        '
        'PictureBox23
        '
        Me.PictureBox23.Image = CType(resources.GetObject("PictureBox23.Image"), System.Drawing.Image)
        Me.PictureBox23.Location = New System.Drawing.Point(338, 45)
        Me.PictureBox23.Name = "PictureBox23"
        Me.PictureBox23.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox23.TabIndex = 20
        Me.PictureBox23.TabStop = False
        Me.PictureBox23.Visible = False
        '
        'txtCilindroa
        '
        Me.txtCilindroa.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtCilindroa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCilindroa.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCilindroa.Location = New System.Drawing.Point(271, 97)
        Me.txtCilindroa.Name = "txtCilindroa"
        Me.txtCilindroa.Size = New System.Drawing.Size(61, 16)
        Me.txtCilindroa.TabIndex = 22
        '
        'PictureBox24
        '
        Me.PictureBox24.Image = CType(resources.GetObject("PictureBox24.Image"), System.Drawing.Image)
        Me.PictureBox24.Location = New System.Drawing.Point(338, 87)
        Me.PictureBox24.Name = "PictureBox24"
        Me.PictureBox24.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox24.TabIndex = 25
        Me.PictureBox24.TabStop = False
        '
        'txtCilindrob
        '
        Me.txtCilindrob.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtCilindrob.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCilindrob.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCilindrob.Location = New System.Drawing.Point(271, 140)
        Me.txtCilindrob.Name = "txtCilindrob"
        Me.txtCilindrob.Size = New System.Drawing.Size(61, 16)
        Me.txtCilindrob.TabIndex = 24
        '
        'txtCilindro
        '
        Me.txtCilindro.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtCilindro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtCilindro.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCilindro.Location = New System.Drawing.Point(271, 55)
        Me.txtCilindro.Name = "txtCilindro"
        Me.txtCilindro.Size = New System.Drawing.Size(61, 16)
        Me.txtCilindro.TabIndex = 12
        '
        'Label57
        '
        Me.Label57.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(236, 55)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(29, 15)
        Me.Label57.TabIndex = 53
        Me.Label57.Text = "Ro="
        '
        'Button2
        '
        Me.TableLayoutPanel2.SetColumnSpan(Me.Button2, 2)
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Location = New System.Drawing.Point(70, 87)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(44, 26)
        Me.Button2.TabIndex = 46
        Me.Button2.Text = "Get it"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'txtElipsoide
        '
        Me.txtElipsoide.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtElipsoide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtElipsoide.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElipsoide.Location = New System.Drawing.Point(472, 55)
        Me.txtElipsoide.Name = "txtElipsoide"
        Me.txtElipsoide.Size = New System.Drawing.Size(61, 16)
        Me.txtElipsoide.TabIndex = 28
        '
        'Label58
        '
        Me.Label58.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(437, 55)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(29, 15)
        Me.Label58.TabIndex = 54
        Me.Label58.Text = "Ro="
        '
        'PictureBox21
        '
        Me.PictureBox21.Image = CType(resources.GetObject("PictureBox21.Image"), System.Drawing.Image)
        Me.PictureBox21.Location = New System.Drawing.Point(330, 588)
        Me.PictureBox21.Name = "PictureBox21"
        Me.PictureBox21.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox21.TabIndex = 20
        Me.PictureBox21.TabStop = False
        Me.PictureBox21.Visible = False
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(285, 610)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(41, 24)
        Me.Label33.TabIndex = 44
        Me.Label33.Text = "Q ="
        Me.Label33.Visible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.TableLayoutPanel8)
        Me.GroupBox7.Controls.Add(Me.PictureBox20)
        Me.GroupBox7.Controls.Add(Me.txtrd)
        Me.GroupBox7.Controls.Add(Me.PictureBox10)
        Me.GroupBox7.Location = New System.Drawing.Point(416, 368)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(616, 88)
        Me.GroupBox7.TabIndex = 8
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Propiedades del fluido"
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 8
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.98901!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.69859!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.69859!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.69859!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.69859!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.69859!))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 10.51805!))
        Me.TableLayoutPanel8.Controls.Add(Me.Label46, 5, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label15, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.cbxFluido, 1, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.txtfriccion, 6, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label16, 2, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.txtTemperatura, 3, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.cbxD_formatamaño, 0, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.PictureBox9, 7, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Label21, 4, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Label20, 5, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.txtViscosidad, 6, 0)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 2
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(610, 66)
        Me.TableLayoutPanel8.TabIndex = 46
        '
        'Label46
        '
        Me.Label46.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(393, 42)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(56, 15)
        Me.Label46.TabIndex = 21
        Me.Label46.Text = "Ffricción:"
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(27, 9)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(34, 15)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Tipo:"
        '
        'cbxFluido
        '
        Me.cbxFluido.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.cbxFluido.BackColor = System.Drawing.Color.White
        Me.cbxFluido.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cbxFluido.FormattingEnabled = True
        Me.cbxFluido.Location = New System.Drawing.Point(67, 6)
        Me.cbxFluido.Name = "cbxFluido"
        Me.cbxFluido.Size = New System.Drawing.Size(86, 23)
        Me.cbxFluido.TabIndex = 1
        '
        'txtfriccion
        '
        Me.txtfriccion.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtfriccion.BackColor = System.Drawing.SystemColors.Control
        Me.txtfriccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtfriccion.Location = New System.Drawing.Point(455, 41)
        Me.txtfriccion.Name = "txtfriccion"
        Me.txtfriccion.Size = New System.Drawing.Size(68, 16)
        Me.txtfriccion.TabIndex = 8
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(168, 9)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(77, 15)
        Me.Label16.TabIndex = 3
        Me.Label16.Text = "Temperatura:"
        '
        'txtTemperatura
        '
        Me.txtTemperatura.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtTemperatura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTemperatura.Location = New System.Drawing.Point(251, 8)
        Me.txtTemperatura.Name = "txtTemperatura"
        Me.txtTemperatura.ReadOnly = True
        Me.txtTemperatura.Size = New System.Drawing.Size(40, 16)
        Me.txtTemperatura.TabIndex = 2
        '
        'cbxD_formatamaño
        '
        Me.cbxD_formatamaño.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel8.SetColumnSpan(Me.cbxD_formatamaño, 5)
        Me.cbxD_formatamaño.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cbxD_formatamaño.FormattingEnabled = True
        Me.cbxD_formatamaño.Location = New System.Drawing.Point(3, 36)
        Me.cbxD_formatamaño.Name = "cbxD_formatamaño"
        Me.cbxD_formatamaño.Size = New System.Drawing.Size(354, 23)
        Me.cbxD_formatamaño.TabIndex = 10
        '
        'PictureBox9
        '
        Me.PictureBox9.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(547, 4)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(45, 25)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox9.TabIndex = 11
        Me.PictureBox9.TabStop = False
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(343, 9)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(14, 15)
        Me.Label21.TabIndex = 6
        Me.Label21.Text = "K"
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(383, 1)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(66, 30)
        Me.Label20.TabIndex = 4
        Me.Label20.Text = "Viscosidad dinámica:"
        '
        'txtViscosidad
        '
        Me.txtViscosidad.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtViscosidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtViscosidad.Location = New System.Drawing.Point(455, 8)
        Me.txtViscosidad.Name = "txtViscosidad"
        Me.txtViscosidad.Size = New System.Drawing.Size(70, 16)
        Me.txtViscosidad.TabIndex = 5
        '
        'PictureBox20
        '
        Me.PictureBox20.Image = CType(resources.GetObject("PictureBox20.Image"), System.Drawing.Image)
        Me.PictureBox20.Location = New System.Drawing.Point(137, 84)
        Me.PictureBox20.Name = "PictureBox20"
        Me.PictureBox20.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox20.TabIndex = 19
        Me.PictureBox20.TabStop = False
        Me.PictureBox20.Visible = False
        '
        'txtrd
        '
        Me.txtrd.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtrd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtrd.Location = New System.Drawing.Point(62, 92)
        Me.txtrd.Name = "txtrd"
        Me.txtrd.Size = New System.Drawing.Size(69, 16)
        Me.txtrd.TabIndex = 13
        Me.txtrd.Visible = False
        '
        'PictureBox10
        '
        Me.PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        Me.PictureBox10.Location = New System.Drawing.Point(9, 84)
        Me.PictureBox10.Name = "PictureBox10"
        Me.PictureBox10.Size = New System.Drawing.Size(45, 35)
        Me.PictureBox10.TabIndex = 12
        Me.PictureBox10.TabStop = False
        Me.PictureBox10.Visible = False
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(288, 579)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(38, 24)
        Me.Label28.TabIndex = 17
        Me.Label28.Text = "P ="
        Me.Label28.Visible = False
        '
        'PictureBox33
        '
        Me.PictureBox33.Image = CType(resources.GetObject("PictureBox33.Image"), System.Drawing.Image)
        Me.PictureBox33.Location = New System.Drawing.Point(313, 629)
        Me.PictureBox33.Name = "PictureBox33"
        Me.PictureBox33.Size = New System.Drawing.Size(78, 48)
        Me.PictureBox33.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox33.TabIndex = 43
        Me.PictureBox33.TabStop = False
        Me.PictureBox33.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(22, 546)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(260, 74)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 9
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(284, 636)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(46, 29)
        Me.Label32.TabIndex = 30
        Me.Label32.Text = "a ="
        Me.Label32.Visible = False
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(329, 636)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(47, 29)
        Me.Label31.TabIndex = 32
        Me.Label31.Text = "b ="
        Me.Label31.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(22, 627)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(260, 43)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(332, 578)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(46, 29)
        Me.Label29.TabIndex = 21
        Me.Label29.Text = "a ="
        Me.Label29.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(252, 579)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(78, 48)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 22
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(329, 607)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(47, 29)
        Me.Label30.TabIndex = 23
        Me.Label30.Text = "b ="
        Me.Label30.Visible = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(229, 633)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(78, 48)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox6.TabIndex = 34
        Me.PictureBox6.TabStop = False
        Me.PictureBox6.Visible = False
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.TabControl1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 27)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1042, 666)
        Me.TabPage2.TabIndex = 1
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 3)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1036, 660)
        Me.TabControl1.TabIndex = 21
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TabControl2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 27)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(1028, 629)
        Me.TabPage3.TabIndex = 0
        Me.TabPage3.Text = "Esfera"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.Location = New System.Drawing.Point(3, 3)
        Me.TabControl2.Multiline = True
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(1022, 623)
        Me.TabControl2.TabIndex = 32
        Me.TabControl2.TabStop = False
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.gb1)
        Me.TabPage7.Controls.Add(Me.chkWirtz)
        Me.TabPage7.Controls.Add(Me.PictureBox14)
        Me.TabPage7.Controls.Add(Me.txtFactorWirtzEsfera)
        Me.TabPage7.Controls.Add(Me.PictureBox27)
        Me.TabPage7.Controls.Add(Me.txtRwirtz)
        Me.TabPage7.Controls.Add(Me.PictureBox45)
        Me.TabPage7.Controls.Add(Me.PictureBox26)
        Me.TabPage7.Controls.Add(Me.zgcEsferaWirtz)
        Me.TabPage7.Location = New System.Drawing.Point(4, 27)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(1014, 592)
        Me.TabPage7.TabIndex = 1
        Me.TabPage7.Text = "Wirtz"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'gb1
        '
        Me.gb1.Controls.Add(Me.zgcIterEsferaWirtz)
        Me.gb1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb1.Location = New System.Drawing.Point(7, 179)
        Me.gb1.Name = "gb1"
        Me.gb1.Size = New System.Drawing.Size(398, 436)
        Me.gb1.TabIndex = 47
        Me.gb1.TabStop = False
        Me.gb1.Text = "El número de iteraciones es: "
        '
        'zgcIterEsferaWirtz
        '
        Me.zgcIterEsferaWirtz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterEsferaWirtz.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterEsferaWirtz.Margin = New System.Windows.Forms.Padding(2)
        Me.zgcIterEsferaWirtz.Name = "zgcIterEsferaWirtz"
        Me.zgcIterEsferaWirtz.ScrollGrace = 0R
        Me.zgcIterEsferaWirtz.ScrollMaxX = 0R
        Me.zgcIterEsferaWirtz.ScrollMaxY = 0R
        Me.zgcIterEsferaWirtz.ScrollMaxY2 = 0R
        Me.zgcIterEsferaWirtz.ScrollMinX = 0R
        Me.zgcIterEsferaWirtz.ScrollMinY = 0R
        Me.zgcIterEsferaWirtz.ScrollMinY2 = 0R
        Me.zgcIterEsferaWirtz.Size = New System.Drawing.Size(392, 411)
        Me.zgcIterEsferaWirtz.TabIndex = 44
        '
        'chkWirtz
        '
        Me.chkWirtz.AutoSize = True
        Me.chkWirtz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkWirtz.Location = New System.Drawing.Point(183, 7)
        Me.chkWirtz.Name = "chkWirtz"
        Me.chkWirtz.Size = New System.Drawing.Size(50, 19)
        Me.chkWirtz.TabIndex = 2
        Me.chkWirtz.Text = "Wirtz"
        Me.chkWirtz.UseVisualStyleBackColor = True
        '
        'PictureBox14
        '
        Me.PictureBox14.Image = CType(resources.GetObject("PictureBox14.Image"), System.Drawing.Image)
        Me.PictureBox14.Location = New System.Drawing.Point(7, 3)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(169, 73)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox14.TabIndex = 0
        Me.PictureBox14.TabStop = False
        '
        'txtFactorWirtzEsfera
        '
        Me.txtFactorWirtzEsfera.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFactorWirtzEsfera.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorWirtzEsfera.Location = New System.Drawing.Point(106, 142)
        Me.txtFactorWirtzEsfera.Name = "txtFactorWirtzEsfera"
        Me.txtFactorWirtzEsfera.Size = New System.Drawing.Size(88, 26)
        Me.txtFactorWirtzEsfera.TabIndex = 30
        '
        'PictureBox27
        '
        Me.PictureBox27.Image = CType(resources.GetObject("PictureBox27.Image"), System.Drawing.Image)
        Me.PictureBox27.Location = New System.Drawing.Point(7, 83)
        Me.PictureBox27.Name = "PictureBox27"
        Me.PictureBox27.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox27.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox27.TabIndex = 22
        Me.PictureBox27.TabStop = False
        '
        'txtRwirtz
        '
        Me.txtRwirtz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRwirtz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRwirtz.Location = New System.Drawing.Point(106, 91)
        Me.txtRwirtz.Name = "txtRwirtz"
        Me.txtRwirtz.Size = New System.Drawing.Size(53, 26)
        Me.txtRwirtz.TabIndex = 23
        '
        'PictureBox45
        '
        Me.PictureBox45.Image = CType(resources.GetObject("PictureBox45.Image"), System.Drawing.Image)
        Me.PictureBox45.Location = New System.Drawing.Point(7, 138)
        Me.PictureBox45.Name = "PictureBox45"
        Me.PictureBox45.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox45.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox45.TabIndex = 28
        Me.PictureBox45.TabStop = False
        '
        'PictureBox26
        '
        Me.PictureBox26.Image = CType(resources.GetObject("PictureBox26.Image"), System.Drawing.Image)
        Me.PictureBox26.Location = New System.Drawing.Point(175, 91)
        Me.PictureBox26.Name = "PictureBox26"
        Me.PictureBox26.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox26.TabIndex = 24
        Me.PictureBox26.TabStop = False
        '
        'zgcEsferaWirtz
        '
        Me.zgcEsferaWirtz.Location = New System.Drawing.Point(412, 7)
        Me.zgcEsferaWirtz.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcEsferaWirtz.Name = "zgcEsferaWirtz"
        Me.zgcEsferaWirtz.ScrollGrace = 0R
        Me.zgcEsferaWirtz.ScrollMaxX = 0R
        Me.zgcEsferaWirtz.ScrollMaxY = 0R
        Me.zgcEsferaWirtz.ScrollMaxY2 = 0R
        Me.zgcEsferaWirtz.ScrollMinX = 0R
        Me.zgcEsferaWirtz.ScrollMinY = 0R
        Me.zgcEsferaWirtz.ScrollMinY2 = 0R
        Me.zgcEsferaWirtz.Size = New System.Drawing.Size(793, 605)
        Me.zgcEsferaWirtz.TabIndex = 14
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.gb2)
        Me.TabPage8.Controls.Add(Me.zgcEsferaChen)
        Me.TabPage8.Controls.Add(Me.chkChen)
        Me.TabPage8.Controls.Add(Me.txtFactorChenEsfera)
        Me.TabPage8.Controls.Add(Me.txtRChen)
        Me.TabPage8.Controls.Add(Me.PictureBox19)
        Me.TabPage8.Controls.Add(Me.PictureBox4)
        Me.TabPage8.Controls.Add(Me.PictureBox46)
        Me.TabPage8.Controls.Add(Me.PictureBox29)
        Me.TabPage8.Controls.Add(Me.PictureBox28)
        Me.TabPage8.Location = New System.Drawing.Point(4, 27)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(1014, 594)
        Me.TabPage8.TabIndex = 2
        Me.TabPage8.Text = "Chen"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'gb2
        '
        Me.gb2.Controls.Add(Me.zgcIterEsferaChen)
        Me.gb2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gb2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb2.Location = New System.Drawing.Point(7, 181)
        Me.gb2.Name = "gb2"
        Me.gb2.Size = New System.Drawing.Size(398, 434)
        Me.gb2.TabIndex = 47
        Me.gb2.TabStop = False
        Me.gb2.Text = "El número de iteraciones es: "
        '
        'zgcIterEsferaChen
        '
        Me.zgcIterEsferaChen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterEsferaChen.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterEsferaChen.Margin = New System.Windows.Forms.Padding(2)
        Me.zgcIterEsferaChen.Name = "zgcIterEsferaChen"
        Me.zgcIterEsferaChen.ScrollGrace = 0R
        Me.zgcIterEsferaChen.ScrollMaxX = 0R
        Me.zgcIterEsferaChen.ScrollMaxY = 0R
        Me.zgcIterEsferaChen.ScrollMaxY2 = 0R
        Me.zgcIterEsferaChen.ScrollMinX = 0R
        Me.zgcIterEsferaChen.ScrollMinY = 0R
        Me.zgcIterEsferaChen.ScrollMinY2 = 0R
        Me.zgcIterEsferaChen.Size = New System.Drawing.Size(392, 409)
        Me.zgcIterEsferaChen.TabIndex = 44
        '
        'zgcEsferaChen
        '
        Me.zgcEsferaChen.Location = New System.Drawing.Point(412, 7)
        Me.zgcEsferaChen.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcEsferaChen.Name = "zgcEsferaChen"
        Me.zgcEsferaChen.ScrollGrace = 0R
        Me.zgcEsferaChen.ScrollMaxX = 0R
        Me.zgcEsferaChen.ScrollMaxY = 0R
        Me.zgcEsferaChen.ScrollMaxY2 = 0R
        Me.zgcEsferaChen.ScrollMinX = 0R
        Me.zgcEsferaChen.ScrollMinY = 0R
        Me.zgcEsferaChen.ScrollMinY2 = 0R
        Me.zgcEsferaChen.Size = New System.Drawing.Size(790, 605)
        Me.zgcEsferaChen.TabIndex = 32
        '
        'chkChen
        '
        Me.chkChen.AutoSize = True
        Me.chkChen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkChen.Location = New System.Drawing.Point(185, 7)
        Me.chkChen.Name = "chkChen"
        Me.chkChen.Size = New System.Drawing.Size(51, 19)
        Me.chkChen.TabIndex = 3
        Me.chkChen.Text = "Chen"
        Me.chkChen.UseVisualStyleBackColor = True
        '
        'txtFactorChenEsfera
        '
        Me.txtFactorChenEsfera.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFactorChenEsfera.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorChenEsfera.Location = New System.Drawing.Point(106, 141)
        Me.txtFactorChenEsfera.Name = "txtFactorChenEsfera"
        Me.txtFactorChenEsfera.Size = New System.Drawing.Size(117, 19)
        Me.txtFactorChenEsfera.TabIndex = 31
        '
        'txtRChen
        '
        Me.txtRChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtRChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRChen.Location = New System.Drawing.Point(106, 99)
        Me.txtRChen.Name = "txtRChen"
        Me.txtRChen.Size = New System.Drawing.Size(64, 19)
        Me.txtRChen.TabIndex = 26
        '
        'PictureBox19
        '
        Me.PictureBox19.Image = CType(resources.GetObject("PictureBox19.Image"), System.Drawing.Image)
        Me.PictureBox19.Location = New System.Drawing.Point(7, 7)
        Me.PictureBox19.Name = "PictureBox19"
        Me.PictureBox19.Size = New System.Drawing.Size(171, 72)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox19.TabIndex = 1
        Me.PictureBox19.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(213, 58)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(66, 66)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 2
        Me.PictureBox4.TabStop = False
        '
        'PictureBox46
        '
        Me.PictureBox46.Image = CType(resources.GetObject("PictureBox46.Image"), System.Drawing.Image)
        Me.PictureBox46.Location = New System.Drawing.Point(7, 141)
        Me.PictureBox46.Name = "PictureBox46"
        Me.PictureBox46.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox46.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox46.TabIndex = 29
        Me.PictureBox46.TabStop = False
        '
        'PictureBox29
        '
        Me.PictureBox29.Image = CType(resources.GetObject("PictureBox29.Image"), System.Drawing.Image)
        Me.PictureBox29.Location = New System.Drawing.Point(7, 85)
        Me.PictureBox29.Name = "PictureBox29"
        Me.PictureBox29.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox29.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox29.TabIndex = 25
        Me.PictureBox29.TabStop = False
        '
        'PictureBox28
        '
        Me.PictureBox28.Image = CType(resources.GetObject("PictureBox28.Image"), System.Drawing.Image)
        Me.PictureBox28.Location = New System.Drawing.Point(177, 99)
        Me.PictureBox28.Name = "PictureBox28"
        Me.PictureBox28.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox28.TabIndex = 27
        Me.PictureBox28.TabStop = False
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TabControl3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 27)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(1028, 629)
        Me.TabPage4.TabIndex = 1
        Me.TabPage4.Text = "Cilindro"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabControl3
        '
        Me.TabControl3.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl3.Controls.Add(Me.TabPage10)
        Me.TabControl3.Controls.Add(Me.TabPage11)
        Me.TabControl3.Location = New System.Drawing.Point(7, 10)
        Me.TabControl3.Multiline = True
        Me.TabControl3.Name = "TabControl3"
        Me.TabControl3.SelectedIndex = 0
        Me.TabControl3.Size = New System.Drawing.Size(1204, 824)
        Me.TabControl3.TabIndex = 39
        '
        'TabPage10
        '
        Me.TabPage10.Controls.Add(Me.Label42)
        Me.TabPage10.Controls.Add(Me.txtPWirtz)
        Me.TabPage10.Controls.Add(Me.gb3)
        Me.TabPage10.Controls.Add(Me.Label34)
        Me.TabPage10.Controls.Add(Me.txtaCilindroWirtz)
        Me.TabPage10.Controls.Add(Me.Label35)
        Me.TabPage10.Controls.Add(Me.txtbCilindroWirtz)
        Me.TabPage10.Controls.Add(Me.PictureBox51)
        Me.TabPage10.Controls.Add(Me.PictureBox52)
        Me.TabPage10.Controls.Add(Me.zgcCilindroWirtz)
        Me.TabPage10.Controls.Add(Me.PictureBox34)
        Me.TabPage10.Controls.Add(Me.chkWirtzCilindro)
        Me.TabPage10.Controls.Add(Me.PictureBox40)
        Me.TabPage10.Controls.Add(Me.txtFactorWirtzCilindro)
        Me.TabPage10.Controls.Add(Me.txtWirtzCilindro)
        Me.TabPage10.Controls.Add(Me.PictureBox47)
        Me.TabPage10.Controls.Add(Me.PictureBox39)
        Me.TabPage10.Location = New System.Drawing.Point(4, 27)
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage10.Size = New System.Drawing.Size(1196, 793)
        Me.TabPage10.TabIndex = 1
        Me.TabPage10.Text = "Wirtz"
        Me.TabPage10.UseVisualStyleBackColor = True
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(406, 3)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(38, 24)
        Me.Label42.TabIndex = 46
        Me.Label42.Text = "P ="
        '
        'txtPWirtz
        '
        Me.txtPWirtz.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPWirtz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPWirtz.Location = New System.Drawing.Point(457, 7)
        Me.txtPWirtz.Name = "txtPWirtz"
        Me.txtPWirtz.Size = New System.Drawing.Size(54, 19)
        Me.txtPWirtz.TabIndex = 47
        Me.txtPWirtz.Text = "2"
        '
        'gb3
        '
        Me.gb3.Controls.Add(Me.zgcIterCilindroWirtz)
        Me.gb3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb3.Location = New System.Drawing.Point(7, 258)
        Me.gb3.Name = "gb3"
        Me.gb3.Size = New System.Drawing.Size(391, 363)
        Me.gb3.TabIndex = 45
        Me.gb3.TabStop = False
        Me.gb3.Text = "El número de iteraciones es: "
        '
        'zgcIterCilindroWirtz
        '
        Me.zgcIterCilindroWirtz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterCilindroWirtz.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterCilindroWirtz.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.zgcIterCilindroWirtz.Name = "zgcIterCilindroWirtz"
        Me.zgcIterCilindroWirtz.ScrollGrace = 0R
        Me.zgcIterCilindroWirtz.ScrollMaxX = 0R
        Me.zgcIterCilindroWirtz.ScrollMaxY = 0R
        Me.zgcIterCilindroWirtz.ScrollMaxY2 = 0R
        Me.zgcIterCilindroWirtz.ScrollMinX = 0R
        Me.zgcIterCilindroWirtz.ScrollMinY = 0R
        Me.zgcIterCilindroWirtz.ScrollMinY2 = 0R
        Me.zgcIterCilindroWirtz.Size = New System.Drawing.Size(385, 338)
        Me.zgcIterCilindroWirtz.TabIndex = 44
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(1, 138)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(46, 29)
        Me.Label34.TabIndex = 38
        Me.Label34.Text = "a ="
        '
        'txtaCilindroWirtz
        '
        Me.txtaCilindroWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtaCilindroWirtz.Location = New System.Drawing.Point(62, 149)
        Me.txtaCilindroWirtz.Name = "txtaCilindroWirtz"
        Me.txtaCilindroWirtz.Size = New System.Drawing.Size(108, 16)
        Me.txtaCilindroWirtz.TabIndex = 39
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(1, 177)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(47, 29)
        Me.Label35.TabIndex = 40
        Me.Label35.Text = "b ="
        '
        'txtbCilindroWirtz
        '
        Me.txtbCilindroWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbCilindroWirtz.Location = New System.Drawing.Point(62, 187)
        Me.txtbCilindroWirtz.Name = "txtbCilindroWirtz"
        Me.txtbCilindroWirtz.Size = New System.Drawing.Size(108, 16)
        Me.txtbCilindroWirtz.TabIndex = 41
        '
        'PictureBox51
        '
        Me.PictureBox51.Image = CType(resources.GetObject("PictureBox51.Image"), System.Drawing.Image)
        Me.PictureBox51.Location = New System.Drawing.Point(177, 138)
        Me.PictureBox51.Name = "PictureBox51"
        Me.PictureBox51.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox51.TabIndex = 42
        Me.PictureBox51.TabStop = False
        '
        'PictureBox52
        '
        Me.PictureBox52.Image = CType(resources.GetObject("PictureBox52.Image"), System.Drawing.Image)
        Me.PictureBox52.Location = New System.Drawing.Point(177, 180)
        Me.PictureBox52.Name = "PictureBox52"
        Me.PictureBox52.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox52.TabIndex = 43
        Me.PictureBox52.TabStop = False
        '
        'zgcCilindroWirtz
        '
        Me.zgcCilindroWirtz.Location = New System.Drawing.Point(405, 35)
        Me.zgcCilindroWirtz.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcCilindroWirtz.Name = "zgcCilindroWirtz"
        Me.zgcCilindroWirtz.ScrollGrace = 0R
        Me.zgcCilindroWirtz.ScrollMaxX = 0R
        Me.zgcCilindroWirtz.ScrollMaxY = 0R
        Me.zgcCilindroWirtz.ScrollMaxY2 = 0R
        Me.zgcCilindroWirtz.ScrollMinX = 0R
        Me.zgcCilindroWirtz.ScrollMinY = 0R
        Me.zgcCilindroWirtz.ScrollMinY2 = 0R
        Me.zgcCilindroWirtz.Size = New System.Drawing.Size(783, 585)
        Me.zgcCilindroWirtz.TabIndex = 37
        '
        'PictureBox34
        '
        Me.PictureBox34.Image = CType(resources.GetObject("PictureBox34.Image"), System.Drawing.Image)
        Me.PictureBox34.Location = New System.Drawing.Point(7, 7)
        Me.PictureBox34.Name = "PictureBox34"
        Me.PictureBox34.Size = New System.Drawing.Size(169, 73)
        Me.PictureBox34.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox34.TabIndex = 0
        Me.PictureBox34.TabStop = False
        '
        'chkWirtzCilindro
        '
        Me.chkWirtzCilindro.AutoSize = True
        Me.chkWirtzCilindro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkWirtzCilindro.Location = New System.Drawing.Point(183, 7)
        Me.chkWirtzCilindro.Name = "chkWirtzCilindro"
        Me.chkWirtzCilindro.Size = New System.Drawing.Size(50, 19)
        Me.chkWirtzCilindro.TabIndex = 2
        Me.chkWirtzCilindro.Text = "Wirtz"
        Me.chkWirtzCilindro.UseVisualStyleBackColor = True
        '
        'PictureBox40
        '
        Me.PictureBox40.Image = CType(resources.GetObject("PictureBox40.Image"), System.Drawing.Image)
        Me.PictureBox40.Location = New System.Drawing.Point(7, 87)
        Me.PictureBox40.Name = "PictureBox40"
        Me.PictureBox40.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox40.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox40.TabIndex = 28
        Me.PictureBox40.TabStop = False
        '
        'txtFactorWirtzCilindro
        '
        Me.txtFactorWirtzCilindro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFactorWirtzCilindro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorWirtzCilindro.Location = New System.Drawing.Point(106, 222)
        Me.txtFactorWirtzCilindro.Name = "txtFactorWirtzCilindro"
        Me.txtFactorWirtzCilindro.Size = New System.Drawing.Size(117, 19)
        Me.txtFactorWirtzCilindro.TabIndex = 36
        '
        'txtWirtzCilindro
        '
        Me.txtWirtzCilindro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWirtzCilindro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWirtzCilindro.Location = New System.Drawing.Point(106, 97)
        Me.txtWirtzCilindro.Name = "txtWirtzCilindro"
        Me.txtWirtzCilindro.Size = New System.Drawing.Size(64, 19)
        Me.txtWirtzCilindro.TabIndex = 29
        '
        'PictureBox47
        '
        Me.PictureBox47.Image = CType(resources.GetObject("PictureBox47.Image"), System.Drawing.Image)
        Me.PictureBox47.Location = New System.Drawing.Point(7, 218)
        Me.PictureBox47.Name = "PictureBox47"
        Me.PictureBox47.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox47.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox47.TabIndex = 35
        Me.PictureBox47.TabStop = False
        '
        'PictureBox39
        '
        Me.PictureBox39.Image = CType(resources.GetObject("PictureBox39.Image"), System.Drawing.Image)
        Me.PictureBox39.Location = New System.Drawing.Point(177, 97)
        Me.PictureBox39.Name = "PictureBox39"
        Me.PictureBox39.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox39.TabIndex = 30
        Me.PictureBox39.TabStop = False
        '
        'TabPage11
        '
        Me.TabPage11.Controls.Add(Me.Label43)
        Me.TabPage11.Controls.Add(Me.txtPChen)
        Me.TabPage11.Controls.Add(Me.Label36)
        Me.TabPage11.Controls.Add(Me.txtaCilindroChen)
        Me.TabPage11.Controls.Add(Me.Label37)
        Me.TabPage11.Controls.Add(Me.txtbCilindroChen)
        Me.TabPage11.Controls.Add(Me.gb4)
        Me.TabPage11.Controls.Add(Me.chkChenCilindro)
        Me.TabPage11.Controls.Add(Me.zgcCilindroChen)
        Me.TabPage11.Controls.Add(Me.txtFactorChenCilindro)
        Me.TabPage11.Controls.Add(Me.txtChenCilindro)
        Me.TabPage11.Controls.Add(Me.PictureBox53)
        Me.TabPage11.Controls.Add(Me.PictureBox54)
        Me.TabPage11.Controls.Add(Me.PictureBox38)
        Me.TabPage11.Controls.Add(Me.PictureBox5)
        Me.TabPage11.Controls.Add(Me.PictureBox8)
        Me.TabPage11.Controls.Add(Me.PictureBox48)
        Me.TabPage11.Controls.Add(Me.PictureBox37)
        Me.TabPage11.Location = New System.Drawing.Point(4, 27)
        Me.TabPage11.Name = "TabPage11"
        Me.TabPage11.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage11.Size = New System.Drawing.Size(1196, 793)
        Me.TabPage11.TabIndex = 2
        Me.TabPage11.Text = "Chen"
        Me.TabPage11.UseVisualStyleBackColor = True
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(406, 3)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(38, 24)
        Me.Label43.TabIndex = 53
        Me.Label43.Text = "P ="
        '
        'txtPChen
        '
        Me.txtPChen.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPChen.Location = New System.Drawing.Point(457, 7)
        Me.txtPChen.Name = "txtPChen"
        Me.txtPChen.Size = New System.Drawing.Size(54, 19)
        Me.txtPChen.TabIndex = 54
        Me.txtPChen.Text = "2"
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(5, 137)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(46, 29)
        Me.Label36.TabIndex = 47
        Me.Label36.Text = "a ="
        '
        'txtaCilindroChen
        '
        Me.txtaCilindroChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtaCilindroChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtaCilindroChen.Location = New System.Drawing.Point(65, 148)
        Me.txtaCilindroChen.Name = "txtaCilindroChen"
        Me.txtaCilindroChen.Size = New System.Drawing.Size(108, 19)
        Me.txtaCilindroChen.TabIndex = 48
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(5, 175)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(47, 29)
        Me.Label37.TabIndex = 49
        Me.Label37.Text = "b ="
        '
        'txtbCilindroChen
        '
        Me.txtbCilindroChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbCilindroChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtbCilindroChen.Location = New System.Drawing.Point(65, 186)
        Me.txtbCilindroChen.Name = "txtbCilindroChen"
        Me.txtbCilindroChen.Size = New System.Drawing.Size(108, 19)
        Me.txtbCilindroChen.TabIndex = 50
        '
        'gb4
        '
        Me.gb4.Controls.Add(Me.zgcIterCilindroChen)
        Me.gb4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb4.Location = New System.Drawing.Point(7, 260)
        Me.gb4.Name = "gb4"
        Me.gb4.Size = New System.Drawing.Size(391, 362)
        Me.gb4.TabIndex = 46
        Me.gb4.TabStop = False
        Me.gb4.Text = "El número de iteraciones es: "
        '
        'zgcIterCilindroChen
        '
        Me.zgcIterCilindroChen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterCilindroChen.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterCilindroChen.Margin = New System.Windows.Forms.Padding(2)
        Me.zgcIterCilindroChen.Name = "zgcIterCilindroChen"
        Me.zgcIterCilindroChen.ScrollGrace = 0R
        Me.zgcIterCilindroChen.ScrollMaxX = 0R
        Me.zgcIterCilindroChen.ScrollMaxY = 0R
        Me.zgcIterCilindroChen.ScrollMaxY2 = 0R
        Me.zgcIterCilindroChen.ScrollMinX = 0R
        Me.zgcIterCilindroChen.ScrollMinY = 0R
        Me.zgcIterCilindroChen.ScrollMinY2 = 0R
        Me.zgcIterCilindroChen.Size = New System.Drawing.Size(385, 337)
        Me.zgcIterCilindroChen.TabIndex = 44
        '
        'chkChenCilindro
        '
        Me.chkChenCilindro.AutoSize = True
        Me.chkChenCilindro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkChenCilindro.Location = New System.Drawing.Point(189, 7)
        Me.chkChenCilindro.Name = "chkChenCilindro"
        Me.chkChenCilindro.Size = New System.Drawing.Size(51, 19)
        Me.chkChenCilindro.TabIndex = 3
        Me.chkChenCilindro.Text = "Chen"
        Me.chkChenCilindro.UseVisualStyleBackColor = True
        '
        'zgcCilindroChen
        '
        Me.zgcCilindroChen.Location = New System.Drawing.Point(405, 35)
        Me.zgcCilindroChen.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcCilindroChen.Name = "zgcCilindroChen"
        Me.zgcCilindroChen.ScrollGrace = 0R
        Me.zgcCilindroChen.ScrollMaxX = 0R
        Me.zgcCilindroChen.ScrollMaxY = 0R
        Me.zgcCilindroChen.ScrollMaxY2 = 0R
        Me.zgcCilindroChen.ScrollMinX = 0R
        Me.zgcCilindroChen.ScrollMinY = 0R
        Me.zgcCilindroChen.ScrollMinY2 = 0R
        Me.zgcCilindroChen.Size = New System.Drawing.Size(783, 585)
        Me.zgcCilindroChen.TabIndex = 17
        '
        'txtFactorChenCilindro
        '
        Me.txtFactorChenCilindro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFactorChenCilindro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorChenCilindro.Location = New System.Drawing.Point(110, 223)
        Me.txtFactorChenCilindro.Name = "txtFactorChenCilindro"
        Me.txtFactorChenCilindro.Size = New System.Drawing.Size(117, 19)
        Me.txtFactorChenCilindro.TabIndex = 38
        '
        'txtChenCilindro
        '
        Me.txtChenCilindro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtChenCilindro.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChenCilindro.Location = New System.Drawing.Point(110, 99)
        Me.txtChenCilindro.Name = "txtChenCilindro"
        Me.txtChenCilindro.Size = New System.Drawing.Size(64, 19)
        Me.txtChenCilindro.TabIndex = 32
        '
        'PictureBox53
        '
        Me.PictureBox53.Image = CType(resources.GetObject("PictureBox53.Image"), System.Drawing.Image)
        Me.PictureBox53.Location = New System.Drawing.Point(181, 137)
        Me.PictureBox53.Name = "PictureBox53"
        Me.PictureBox53.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox53.TabIndex = 51
        Me.PictureBox53.TabStop = False
        '
        'PictureBox54
        '
        Me.PictureBox54.Image = CType(resources.GetObject("PictureBox54.Image"), System.Drawing.Image)
        Me.PictureBox54.Location = New System.Drawing.Point(181, 179)
        Me.PictureBox54.Name = "PictureBox54"
        Me.PictureBox54.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox54.TabIndex = 52
        Me.PictureBox54.TabStop = False
        '
        'PictureBox38
        '
        Me.PictureBox38.Image = CType(resources.GetObject("PictureBox38.Image"), System.Drawing.Image)
        Me.PictureBox38.Location = New System.Drawing.Point(10, 85)
        Me.PictureBox38.Name = "PictureBox38"
        Me.PictureBox38.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox38.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox38.TabIndex = 31
        Me.PictureBox38.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(252, 17)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(33, 64)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 2
        Me.PictureBox5.TabStop = False
        '
        'PictureBox8
        '
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(10, 7)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(171, 72)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox8.TabIndex = 1
        Me.PictureBox8.TabStop = False
        '
        'PictureBox48
        '
        Me.PictureBox48.Image = CType(resources.GetObject("PictureBox48.Image"), System.Drawing.Image)
        Me.PictureBox48.Location = New System.Drawing.Point(10, 223)
        Me.PictureBox48.Name = "PictureBox48"
        Me.PictureBox48.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox48.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox48.TabIndex = 37
        Me.PictureBox48.TabStop = False
        '
        'PictureBox37
        '
        Me.PictureBox37.Image = CType(resources.GetObject("PictureBox37.Image"), System.Drawing.Image)
        Me.PictureBox37.Location = New System.Drawing.Point(181, 99)
        Me.PictureBox37.Name = "PictureBox37"
        Me.PictureBox37.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox37.TabIndex = 33
        Me.PictureBox37.TabStop = False
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.TabControl4)
        Me.TabPage5.Location = New System.Drawing.Point(4, 27)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(1028, 629)
        Me.TabPage5.TabIndex = 2
        Me.TabPage5.Text = "Elipsoide"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'TabControl4
        '
        Me.TabControl4.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl4.Controls.Add(Me.TabPage13)
        Me.TabControl4.Controls.Add(Me.TabPage14)
        Me.TabControl4.Location = New System.Drawing.Point(7, 7)
        Me.TabControl4.Multiline = True
        Me.TabControl4.Name = "TabControl4"
        Me.TabControl4.SelectedIndex = 0
        Me.TabControl4.Size = New System.Drawing.Size(1204, 637)
        Me.TabControl4.TabIndex = 52
        '
        'TabPage13
        '
        Me.TabPage13.Controls.Add(Me.Label44)
        Me.TabPage13.Controls.Add(Me.txtQWirtz)
        Me.TabPage13.Controls.Add(Me.gb5)
        Me.TabPage13.Controls.Add(Me.Label38)
        Me.TabPage13.Controls.Add(Me.txtaElipsoideWirtz)
        Me.TabPage13.Controls.Add(Me.Label39)
        Me.TabPage13.Controls.Add(Me.txtbElipsoideWirtz)
        Me.TabPage13.Controls.Add(Me.PictureBox55)
        Me.TabPage13.Controls.Add(Me.PictureBox56)
        Me.TabPage13.Controls.Add(Me.zgcElipsoideWirtz)
        Me.TabPage13.Controls.Add(Me.PictureBox36)
        Me.TabPage13.Controls.Add(Me.txtFactorWirtzElipsoide)
        Me.TabPage13.Controls.Add(Me.chkWirtzElipsoide)
        Me.TabPage13.Controls.Add(Me.PictureBox50)
        Me.TabPage13.Controls.Add(Me.PictureBox44)
        Me.TabPage13.Controls.Add(Me.txtWirtzElipsoide)
        Me.TabPage13.Controls.Add(Me.PictureBox43)
        Me.TabPage13.Location = New System.Drawing.Point(4, 27)
        Me.TabPage13.Name = "TabPage13"
        Me.TabPage13.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage13.Size = New System.Drawing.Size(1196, 606)
        Me.TabPage13.TabIndex = 1
        Me.TabPage13.Text = "Wirtz"
        Me.TabPage13.UseVisualStyleBackColor = True
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(400, 3)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(41, 24)
        Me.Label44.TabIndex = 62
        Me.Label44.Text = "Q ="
        '
        'txtQWirtz
        '
        Me.txtQWirtz.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtQWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtQWirtz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQWirtz.Location = New System.Drawing.Point(451, 7)
        Me.txtQWirtz.Name = "txtQWirtz"
        Me.txtQWirtz.Size = New System.Drawing.Size(54, 19)
        Me.txtQWirtz.TabIndex = 61
        Me.txtQWirtz.Text = "2"
        '
        'gb5
        '
        Me.gb5.Controls.Add(Me.zgcIterElipsoideWirtz)
        Me.gb5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb5.Location = New System.Drawing.Point(7, 277)
        Me.gb5.Name = "gb5"
        Me.gb5.Size = New System.Drawing.Size(391, 320)
        Me.gb5.TabIndex = 59
        Me.gb5.TabStop = False
        Me.gb5.Text = "El número de iteraciones es: "
        '
        'zgcIterElipsoideWirtz
        '
        Me.zgcIterElipsoideWirtz.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterElipsoideWirtz.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterElipsoideWirtz.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.zgcIterElipsoideWirtz.Name = "zgcIterElipsoideWirtz"
        Me.zgcIterElipsoideWirtz.ScrollGrace = 0R
        Me.zgcIterElipsoideWirtz.ScrollMaxX = 0R
        Me.zgcIterElipsoideWirtz.ScrollMaxY = 0R
        Me.zgcIterElipsoideWirtz.ScrollMaxY2 = 0R
        Me.zgcIterElipsoideWirtz.ScrollMinX = 0R
        Me.zgcIterElipsoideWirtz.ScrollMinY = 0R
        Me.zgcIterElipsoideWirtz.ScrollMinY2 = 0R
        Me.zgcIterElipsoideWirtz.Size = New System.Drawing.Size(385, 295)
        Me.zgcIterElipsoideWirtz.TabIndex = 44
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(15, 153)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(46, 29)
        Me.Label38.TabIndex = 53
        Me.Label38.Text = "a ="
        '
        'txtaElipsoideWirtz
        '
        Me.txtaElipsoideWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtaElipsoideWirtz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtaElipsoideWirtz.Location = New System.Drawing.Point(76, 164)
        Me.txtaElipsoideWirtz.Name = "txtaElipsoideWirtz"
        Me.txtaElipsoideWirtz.Size = New System.Drawing.Size(103, 19)
        Me.txtaElipsoideWirtz.TabIndex = 54
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(14, 196)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(47, 29)
        Me.Label39.TabIndex = 55
        Me.Label39.Text = "b ="
        '
        'txtbElipsoideWirtz
        '
        Me.txtbElipsoideWirtz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbElipsoideWirtz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtbElipsoideWirtz.Location = New System.Drawing.Point(76, 200)
        Me.txtbElipsoideWirtz.Name = "txtbElipsoideWirtz"
        Me.txtbElipsoideWirtz.Size = New System.Drawing.Size(103, 19)
        Me.txtbElipsoideWirtz.TabIndex = 56
        '
        'PictureBox55
        '
        Me.PictureBox55.Image = CType(resources.GetObject("PictureBox55.Image"), System.Drawing.Image)
        Me.PictureBox55.Location = New System.Drawing.Point(191, 157)
        Me.PictureBox55.Name = "PictureBox55"
        Me.PictureBox55.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox55.TabIndex = 57
        Me.PictureBox55.TabStop = False
        '
        'PictureBox56
        '
        Me.PictureBox56.Image = CType(resources.GetObject("PictureBox56.Image"), System.Drawing.Image)
        Me.PictureBox56.Location = New System.Drawing.Point(191, 198)
        Me.PictureBox56.Name = "PictureBox56"
        Me.PictureBox56.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox56.TabIndex = 58
        Me.PictureBox56.TabStop = False
        '
        'zgcElipsoideWirtz
        '
        Me.zgcElipsoideWirtz.Location = New System.Drawing.Point(405, 32)
        Me.zgcElipsoideWirtz.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcElipsoideWirtz.Name = "zgcElipsoideWirtz"
        Me.zgcElipsoideWirtz.ScrollGrace = 0R
        Me.zgcElipsoideWirtz.ScrollMaxX = 0R
        Me.zgcElipsoideWirtz.ScrollMaxY = 0R
        Me.zgcElipsoideWirtz.ScrollMaxY2 = 0R
        Me.zgcElipsoideWirtz.ScrollMinX = 0R
        Me.zgcElipsoideWirtz.ScrollMinY = 0R
        Me.zgcElipsoideWirtz.ScrollMinY2 = 0R
        Me.zgcElipsoideWirtz.Size = New System.Drawing.Size(785, 562)
        Me.zgcElipsoideWirtz.TabIndex = 52
        '
        'PictureBox36
        '
        Me.PictureBox36.Image = CType(resources.GetObject("PictureBox36.Image"), System.Drawing.Image)
        Me.PictureBox36.Location = New System.Drawing.Point(21, 22)
        Me.PictureBox36.Name = "PictureBox36"
        Me.PictureBox36.Size = New System.Drawing.Size(169, 73)
        Me.PictureBox36.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox36.TabIndex = 0
        Me.PictureBox36.TabStop = False
        '
        'txtFactorWirtzElipsoide
        '
        Me.txtFactorWirtzElipsoide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFactorWirtzElipsoide.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorWirtzElipsoide.Location = New System.Drawing.Point(120, 240)
        Me.txtFactorWirtzElipsoide.Name = "txtFactorWirtzElipsoide"
        Me.txtFactorWirtzElipsoide.Size = New System.Drawing.Size(117, 19)
        Me.txtFactorWirtzElipsoide.TabIndex = 51
        '
        'chkWirtzElipsoide
        '
        Me.chkWirtzElipsoide.AutoSize = True
        Me.chkWirtzElipsoide.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkWirtzElipsoide.Location = New System.Drawing.Point(197, 22)
        Me.chkWirtzElipsoide.Name = "chkWirtzElipsoide"
        Me.chkWirtzElipsoide.Size = New System.Drawing.Size(50, 19)
        Me.chkWirtzElipsoide.TabIndex = 2
        Me.chkWirtzElipsoide.Text = "Wirtz"
        Me.chkWirtzElipsoide.UseVisualStyleBackColor = True
        '
        'PictureBox50
        '
        Me.PictureBox50.Image = CType(resources.GetObject("PictureBox50.Image"), System.Drawing.Image)
        Me.PictureBox50.Location = New System.Drawing.Point(21, 237)
        Me.PictureBox50.Name = "PictureBox50"
        Me.PictureBox50.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox50.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox50.TabIndex = 50
        Me.PictureBox50.TabStop = False
        '
        'PictureBox44
        '
        Me.PictureBox44.Image = CType(resources.GetObject("PictureBox44.Image"), System.Drawing.Image)
        Me.PictureBox44.Location = New System.Drawing.Point(21, 102)
        Me.PictureBox44.Name = "PictureBox44"
        Me.PictureBox44.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox44.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox44.TabIndex = 37
        Me.PictureBox44.TabStop = False
        '
        'txtWirtzElipsoide
        '
        Me.txtWirtzElipsoide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtWirtzElipsoide.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWirtzElipsoide.Location = New System.Drawing.Point(120, 115)
        Me.txtWirtzElipsoide.Name = "txtWirtzElipsoide"
        Me.txtWirtzElipsoide.Size = New System.Drawing.Size(64, 19)
        Me.txtWirtzElipsoide.TabIndex = 38
        '
        'PictureBox43
        '
        Me.PictureBox43.Image = CType(resources.GetObject("PictureBox43.Image"), System.Drawing.Image)
        Me.PictureBox43.Location = New System.Drawing.Point(191, 115)
        Me.PictureBox43.Name = "PictureBox43"
        Me.PictureBox43.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox43.TabIndex = 39
        Me.PictureBox43.TabStop = False
        '
        'TabPage14
        '
        Me.TabPage14.Controls.Add(Me.Label45)
        Me.TabPage14.Controls.Add(Me.txtQChen)
        Me.TabPage14.Controls.Add(Me.gb6)
        Me.TabPage14.Controls.Add(Me.Label40)
        Me.TabPage14.Controls.Add(Me.txtaElipsoideChen)
        Me.TabPage14.Controls.Add(Me.Label41)
        Me.TabPage14.Controls.Add(Me.txtbElipsoideChen)
        Me.TabPage14.Controls.Add(Me.zgcElipsoideChen)
        Me.TabPage14.Controls.Add(Me.chkChenElipsoide)
        Me.TabPage14.Controls.Add(Me.txtFactorChenElipsoide)
        Me.TabPage14.Controls.Add(Me.txtChenElipsoide)
        Me.TabPage14.Controls.Add(Me.PictureBox57)
        Me.TabPage14.Controls.Add(Me.PictureBox58)
        Me.TabPage14.Controls.Add(Me.PictureBox42)
        Me.TabPage14.Controls.Add(Me.PictureBox35)
        Me.TabPage14.Controls.Add(Me.PictureBox7)
        Me.TabPage14.Controls.Add(Me.PictureBox49)
        Me.TabPage14.Controls.Add(Me.PictureBox41)
        Me.TabPage14.Location = New System.Drawing.Point(4, 27)
        Me.TabPage14.Name = "TabPage14"
        Me.TabPage14.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage14.Size = New System.Drawing.Size(1196, 606)
        Me.TabPage14.TabIndex = 2
        Me.TabPage14.Text = "Chen"
        Me.TabPage14.UseVisualStyleBackColor = True
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(400, 3)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(41, 24)
        Me.Label45.TabIndex = 67
        Me.Label45.Text = "Q ="
        '
        'txtQChen
        '
        Me.txtQChen.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtQChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtQChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtQChen.Location = New System.Drawing.Point(451, 7)
        Me.txtQChen.Name = "txtQChen"
        Me.txtQChen.Size = New System.Drawing.Size(54, 19)
        Me.txtQChen.TabIndex = 66
        Me.txtQChen.Text = "2"
        '
        'gb6
        '
        Me.gb6.Controls.Add(Me.zgcIterElipsoideChen)
        Me.gb6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gb6.Location = New System.Drawing.Point(7, 276)
        Me.gb6.Name = "gb6"
        Me.gb6.Size = New System.Drawing.Size(391, 327)
        Me.gb6.TabIndex = 65
        Me.gb6.TabStop = False
        Me.gb6.Text = "El número de iteraciones es: "
        '
        'zgcIterElipsoideChen
        '
        Me.zgcIterElipsoideChen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcIterElipsoideChen.Location = New System.Drawing.Point(3, 22)
        Me.zgcIterElipsoideChen.Margin = New System.Windows.Forms.Padding(5, 6, 5, 6)
        Me.zgcIterElipsoideChen.Name = "zgcIterElipsoideChen"
        Me.zgcIterElipsoideChen.ScrollGrace = 0R
        Me.zgcIterElipsoideChen.ScrollMaxX = 0R
        Me.zgcIterElipsoideChen.ScrollMaxY = 0R
        Me.zgcIterElipsoideChen.ScrollMaxY2 = 0R
        Me.zgcIterElipsoideChen.ScrollMinX = 0R
        Me.zgcIterElipsoideChen.ScrollMinY = 0R
        Me.zgcIterElipsoideChen.ScrollMinY2 = 0R
        Me.zgcIterElipsoideChen.Size = New System.Drawing.Size(385, 302)
        Me.zgcIterElipsoideChen.TabIndex = 44
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(15, 152)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(46, 29)
        Me.Label40.TabIndex = 59
        Me.Label40.Text = "a ="
        '
        'txtaElipsoideChen
        '
        Me.txtaElipsoideChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtaElipsoideChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtaElipsoideChen.Location = New System.Drawing.Point(76, 163)
        Me.txtaElipsoideChen.Name = "txtaElipsoideChen"
        Me.txtaElipsoideChen.Size = New System.Drawing.Size(103, 19)
        Me.txtaElipsoideChen.TabIndex = 60
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(14, 195)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(47, 29)
        Me.Label41.TabIndex = 61
        Me.Label41.Text = "b ="
        '
        'txtbElipsoideChen
        '
        Me.txtbElipsoideChen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbElipsoideChen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtbElipsoideChen.Location = New System.Drawing.Point(76, 198)
        Me.txtbElipsoideChen.Name = "txtbElipsoideChen"
        Me.txtbElipsoideChen.Size = New System.Drawing.Size(103, 19)
        Me.txtbElipsoideChen.TabIndex = 62
        '
        'zgcElipsoideChen
        '
        Me.zgcElipsoideChen.Location = New System.Drawing.Point(405, 32)
        Me.zgcElipsoideChen.Margin = New System.Windows.Forms.Padding(4)
        Me.zgcElipsoideChen.Name = "zgcElipsoideChen"
        Me.zgcElipsoideChen.ScrollGrace = 0R
        Me.zgcElipsoideChen.ScrollMaxX = 0R
        Me.zgcElipsoideChen.ScrollMaxY = 0R
        Me.zgcElipsoideChen.ScrollMaxY2 = 0R
        Me.zgcElipsoideChen.ScrollMinX = 0R
        Me.zgcElipsoideChen.ScrollMinY = 0R
        Me.zgcElipsoideChen.ScrollMinY2 = 0R
        Me.zgcElipsoideChen.Size = New System.Drawing.Size(785, 568)
        Me.zgcElipsoideChen.TabIndex = 48
        '
        'chkChenElipsoide
        '
        Me.chkChenElipsoide.AutoSize = True
        Me.chkChenElipsoide.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkChenElipsoide.Location = New System.Drawing.Point(194, 22)
        Me.chkChenElipsoide.Name = "chkChenElipsoide"
        Me.chkChenElipsoide.Size = New System.Drawing.Size(51, 19)
        Me.chkChenElipsoide.TabIndex = 3
        Me.chkChenElipsoide.Text = "Chen"
        Me.chkChenElipsoide.UseVisualStyleBackColor = True
        '
        'txtFactorChenElipsoide
        '
        Me.txtFactorChenElipsoide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFactorChenElipsoide.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFactorChenElipsoide.Location = New System.Drawing.Point(120, 235)
        Me.txtFactorChenElipsoide.Name = "txtFactorChenElipsoide"
        Me.txtFactorChenElipsoide.Size = New System.Drawing.Size(117, 19)
        Me.txtFactorChenElipsoide.TabIndex = 47
        '
        'txtChenElipsoide
        '
        Me.txtChenElipsoide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtChenElipsoide.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChenElipsoide.Location = New System.Drawing.Point(120, 114)
        Me.txtChenElipsoide.Name = "txtChenElipsoide"
        Me.txtChenElipsoide.Size = New System.Drawing.Size(64, 19)
        Me.txtChenElipsoide.TabIndex = 41
        '
        'PictureBox57
        '
        Me.PictureBox57.Image = CType(resources.GetObject("PictureBox57.Image"), System.Drawing.Image)
        Me.PictureBox57.Location = New System.Drawing.Point(191, 152)
        Me.PictureBox57.Name = "PictureBox57"
        Me.PictureBox57.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox57.TabIndex = 63
        Me.PictureBox57.TabStop = False
        '
        'PictureBox58
        '
        Me.PictureBox58.Image = CType(resources.GetObject("PictureBox58.Image"), System.Drawing.Image)
        Me.PictureBox58.Location = New System.Drawing.Point(191, 194)
        Me.PictureBox58.Name = "PictureBox58"
        Me.PictureBox58.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox58.TabIndex = 64
        Me.PictureBox58.TabStop = False
        '
        'PictureBox42
        '
        Me.PictureBox42.Image = CType(resources.GetObject("PictureBox42.Image"), System.Drawing.Image)
        Me.PictureBox42.Location = New System.Drawing.Point(21, 100)
        Me.PictureBox42.Name = "PictureBox42"
        Me.PictureBox42.Size = New System.Drawing.Size(92, 48)
        Me.PictureBox42.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox42.TabIndex = 40
        Me.PictureBox42.TabStop = False
        '
        'PictureBox35
        '
        Me.PictureBox35.Image = CType(resources.GetObject("PictureBox35.Image"), System.Drawing.Image)
        Me.PictureBox35.Location = New System.Drawing.Point(21, 22)
        Me.PictureBox35.Name = "PictureBox35"
        Me.PictureBox35.Size = New System.Drawing.Size(171, 72)
        Me.PictureBox35.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox35.TabIndex = 1
        Me.PictureBox35.TabStop = False
        '
        'PictureBox7
        '
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(108, 48)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(96, 32)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox7.TabIndex = 2
        Me.PictureBox7.TabStop = False
        '
        'PictureBox49
        '
        Me.PictureBox49.Image = CType(resources.GetObject("PictureBox49.Image"), System.Drawing.Image)
        Me.PictureBox49.Location = New System.Drawing.Point(21, 235)
        Me.PictureBox49.Name = "PictureBox49"
        Me.PictureBox49.Size = New System.Drawing.Size(92, 33)
        Me.PictureBox49.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox49.TabIndex = 46
        Me.PictureBox49.TabStop = False
        '
        'PictureBox41
        '
        Me.PictureBox41.Image = CType(resources.GetObject("PictureBox41.Image"), System.Drawing.Image)
        Me.PictureBox41.Location = New System.Drawing.Point(191, 111)
        Me.PictureBox41.Name = "PictureBox41"
        Me.PictureBox41.Size = New System.Drawing.Size(29, 35)
        Me.PictureBox41.TabIndex = 42
        Me.PictureBox41.TabStop = False
        '
        'ToolTipProximaVersion
        '
        Me.ToolTipProximaVersion.BackColor = System.Drawing.SystemColors.Info
        '
        'parámetrosDifusion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1050, 752)
        Me.Controls.Add(Me.tcParametros)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "parámetrosDifusion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " PelbeTor:"
        Me.GroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        CType(Me.PictureBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        CType(Me.PictureBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox18, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPendiente, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.tcParametros.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox21, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.gb1.ResumeLayout(False)
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox26, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.gb2.ResumeLayout(False)
        CType(Me.PictureBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox28, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage4.ResumeLayout(False)
        Me.TabControl3.ResumeLayout(False)
        Me.TabPage10.ResumeLayout(False)
        Me.TabPage10.PerformLayout()
        Me.gb3.ResumeLayout(False)
        CType(Me.PictureBox51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox39, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage11.ResumeLayout(False)
        Me.TabPage11.PerformLayout()
        Me.gb4.ResumeLayout(False)
        CType(Me.PictureBox53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox54, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox37, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        Me.TabControl4.ResumeLayout(False)
        Me.TabPage13.ResumeLayout(False)
        Me.TabPage13.PerformLayout()
        Me.gb5.ResumeLayout(False)
        CType(Me.PictureBox55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox50, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox43, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage14.ResumeLayout(False)
        Me.TabPage14.PerformLayout()
        Me.gb6.ResumeLayout(False)
        CType(Me.PictureBox57, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox58, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox41, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
