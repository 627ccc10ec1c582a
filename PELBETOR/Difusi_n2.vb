' Builds the diffusion-parameter form when it loads. If a pending snapshot is not restored, it
' sets up twelve ZedGraph panes. It then fills standards, user sequences, nuclei and viscosity
' fluids from SQLite into DataTables and binds text boxes, combos and grids to them. It also
' builds the in-memory tables for shape results, computed diffusion and fitted lines, and seeds
' the line rows from odt_puntos. When _rectaDP holds data, it overwrites the line parameters from
' it and then applies localized grid headers. The cbxD change handler is detached during this
' setup and re-attached near the end, and any failure shows a message chosen by language and
' closes the form.
Imports System.Data.SQLite
Imports System.Data.Common
Imports System.ComponentModel.Design
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Resources
Imports System.Security
Imports System.Security.Permissions
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.CallType
Imports MySql.Data.MySqlClient
Imports MRG.Controls.UI
Imports PelbeTor.SmallMolecules
Imports ZedGraph


Partial Public Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Returns at once when RestorePendingAnalysisSnapshot reports True, so in that case none of
    ''' the panes, tables, bindings, timers or handlers below are set up by this method.
    ''' </summary>
    Private Sub parámetrosDifusion_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If RestorePendingAnalysisSnapshot() Then
            Exit Sub
        End If
        ' Every setup step sits in this Try, so any exception anywhere, for example an empty
        ' standards table at the Rows(0) lookup, ends in the Catch that shows a message and closes
        ' the form.
        Try
            ' Panes 1 to 6 are the iteration plots, with the iteration on X and Ro on Y, one each
            ' for sphere, cylinder and ellipsoid under Wirtz and Chen; all share the same grid and
            ' white fill settings.
            Pane1 = zgcIterEsferaWirtz.GraphPane
            Pane1.Title.Text = ""
            Pane1.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane1.YAxis.Title.Text = "Ro"
            Pane1.XAxis.MajorGrid.IsVisible = True
            Pane1.YAxis.MajorGrid.IsVisible = True
            Pane1.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane2 = zgcIterEsferaChen.GraphPane
            Pane2.Title.Text = ""
            Pane2.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane2.YAxis.Title.Text = "Ro"
            Pane2.XAxis.MajorGrid.IsVisible = True
            Pane2.YAxis.MajorGrid.IsVisible = True
            Pane2.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane3 = zgcIterCilindroWirtz.GraphPane
            Pane3.Title.Text = ""
            Pane3.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane3.YAxis.Title.Text = "Ro"
            Pane3.XAxis.MajorGrid.IsVisible = True
            Pane3.YAxis.MajorGrid.IsVisible = True
            Pane3.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane4 = zgcIterCilindroChen.GraphPane
            Pane4.Title.Text = ""
            Pane4.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane4.YAxis.Title.Text = "Ro"
            Pane4.XAxis.MajorGrid.IsVisible = True
            Pane4.YAxis.MajorGrid.IsVisible = True
            Pane4.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane5 = zgcIterElipsoideWirtz.GraphPane
            Pane5.Title.Text = ""
            Pane5.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane5.YAxis.Title.Text = "Ro"
            Pane5.XAxis.MajorGrid.IsVisible = True
            Pane5.YAxis.MajorGrid.IsVisible = True
            Pane5.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane6 = zgcIterElipsoideChen.GraphPane
            Pane6.Title.Text = ""
            Pane6.XAxis.Title.Text = "Iteración" 'Título escala X
            Pane6.YAxis.Title.Text = "Ro"
            Pane6.XAxis.MajorGrid.IsVisible = True
            Pane6.YAxis.MajorGrid.IsVisible = True
            Pane6.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            ' Panes 7 to 12 cover the same six shape and model pairs but plot rd on X against
            ' Cwirtz or Cchen on Y.
            Pane7 = zgcEsferaWirtz.GraphPane
            Pane7.Title.Text = "" 'Title of graph
            Pane7.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane7.YAxis.Title.Text = "Cwirtz"
            Pane7.XAxis.MajorGrid.IsVisible = True
            Pane7.YAxis.MajorGrid.IsVisible = True
            Pane7.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane8 = zgcEsferaChen.GraphPane
            Pane8.Title.Text = "" 'Title of graph
            Pane8.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane8.YAxis.Title.Text = "Cchen"
            Pane8.XAxis.MajorGrid.IsVisible = True
            Pane8.YAxis.MajorGrid.IsVisible = True
            Pane8.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane9 = zgcCilindroWirtz.GraphPane
            Pane9.Title.Text = "" 'Title of graph
            Pane9.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane9.YAxis.Title.Text = "Cwirtz"
            Pane9.XAxis.MajorGrid.IsVisible = True
            Pane9.YAxis.MajorGrid.IsVisible = True
            Pane9.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane10 = zgcCilindroChen.GraphPane
            Pane10.Title.Text = "" 'Title of graph
            Pane10.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane10.YAxis.Title.Text = "Cchen"
            Pane10.XAxis.MajorGrid.IsVisible = True
            Pane10.YAxis.MajorGrid.IsVisible = True
            Pane10.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane11 = zgcElipsoideWirtz.GraphPane
            Pane11.Title.Text = "" 'Title of graph
            Pane11.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane11.YAxis.Title.Text = "Cwirtz"
            Pane11.XAxis.MajorGrid.IsVisible = True
            Pane11.YAxis.MajorGrid.IsVisible = True
            Pane11.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)

            Pane12 = zgcElipsoideChen.GraphPane
            Pane12.Title.Text = "" 'Title of graph
            Pane12.XAxis.Title.Text = "rd" 'Title of X Axis
            Pane12.YAxis.Title.Text = "Cchen"
            Pane12.XAxis.MajorGrid.IsVisible = True
            Pane12.YAxis.MajorGrid.IsVisible = True
            Pane12.Chart.Fill = New Fill(Color.White, Color.White, 45.0F)
            ' factorC is reset to 6 on every load that is not restored from a snapshot.
            factorC = 6
            '......................................................... [E2] insertado Octubre 2018
            ToolTipProximaVersion.ToolTipIcon = ToolTipIcon.Info
            ' Both DTSE radio buttons get an informational tooltip. The sequence check further
            ' down can still enable or check them.
            ToolTipProximaVersion.ToolTipTitle = "Información"
            ToolTipProximaVersion.SetToolTip(rbDTSEBPP, "Será incluido en la próxima versión")
            ToolTipProximaVersion.SetToolTip(rbDTSE, "Será incluido en la próxima versión")
            '......................................................... [FIN E2]

            delta1_DSTE(0) = "D20"
            ' Each delta1 array holds six pulse-program parameter names as strings. DSTE repeats
            ' D16 at indexes 3 and 5, while both BPP arrays put P2 at index 2 and end with P19.
            ' All three T_ fields are set to D16.
            delta1_DSTE(1) = "P1"
            delta1_DSTE(2) = "P30"
            delta1_DSTE(3) = "D16"
            delta1_DSTE(4) = "P19"
            delta1_DSTE(5) = "D16"

            T_DSTE = "D16"

            delta1_STEBPP(0) = "D20"
            delta1_STEBPP(1) = "P1"
            delta1_STEBPP(2) = "P2"
            delta1_STEBPP(3) = "P30"
            delta1_STEBPP(4) = "D16"
            delta1_STEBPP(5) = "P19"

            T_STEBPP = "D16"
            delta1_DSTEBPP(0) = "D20"
            delta1_DSTEBPP(1) = "P1"
            delta1_DSTEBPP(2) = "P2"
            delta1_DSTEBPP(3) = "P30"
            delta1_DSTEBPP(4) = "D16"
            delta1_DSTEBPP(5) = "P19"

            T_DSTEBPP = "D16"
            ' The handler is detached so that assigning cbxD.DataSource below does not run
            ' cbxD_SelectedIndexChanged while the tables are only partly built; it is re-attached
            ' after the timers start.
            RemoveHandler cbxD.SelectedIndexChanged, AddressOf cbxD_SelectedIndexChanged

            'creamos la tabla  del patrón. Primera conexión a la base de datos
            pathaplicacion = LegacyEnvironment.DatabasePath
            ' The user filter is built by concatenating id_usuario into the SQL text, so only
            ' sequences stored for the current user are read.
            sqlSecuencia = "Select * from misecuencia where ((id_usuario =" & id_usuario & "))"
            miConexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
            oConexion.ConnectionString = miConexion

            'Instancia del objeto oda
            oda_Patrones = New SQLiteDataAdapter(sqlPatron, oConexion)
            oda_Misecuencia = New SQLiteDataAdapter(sqlSecuencia, oConexion)
            oda_Nucleos = New SQLiteDataAdapter(sqlNucleo, oConexion)
            oda_Viscosidad = New SQLiteDataAdapter(sqlViscosidad, oConexion)

            'abrimos la conexión y rellenamos el DataTable
            oConexion.Open()
            ' All four adapters share oConexion, which is opened once; the Finally closes it even
            ' if a Fill throws, and that exception then reaches the outer Catch.
            Try
                oda_Patrones.Fill(odt_Patrones)
                oda_Misecuencia.Fill(odt_secuencia)
                oda_Nucleos.Fill(odt_Nucleo)
                oda_Viscosidad.Fill(odt_Viscosidad)
            Finally
                oConexion.Close()
            End Try

            ' The first column of the first standard row becomes the chosen standard. With no
            ' standards stored, this line throws, and the English error text tells the user to add
            ' standards.
            id_patron_elegido = odt_Patrones.Rows(0).Item(0)

            ' These text boxes, cbxD and cbxDNombre all bind to the same odt_Patrones object on
            ' this form, so they share one currency manager. Picking a standard in either combo
            ' moves every box to that row.
            txtNucleo.DataBindings.Add("Text", odt_Patrones, "Nucleo") 'ctenucleo
            txtm.DataBindings.Add("Text", odt_Patrones, "mpatron")
            txtDe.DataBindings.Add("Text", odt_Patrones, "DeltaMpatron")
            txtDem.DataBindings.Add("Text", odt_Patrones, "Deltamipatron")
            txtr.DataBindings.Add("Text", odt_Patrones, "rpatron")
            txtD1.DataBindings.Add("Text", odt_Patrones, "D1patron")
            txtSecuenciaPatron.DataBindings.Add("Text", odt_Patrones, "Secuenciadepulsos")
            txtTemp_patron.DataBindings.Add("Text", odt_Patrones, "Temperatura")
            txtFgradiente.DataBindings.Add("Text", odt_Patrones, "Formagradientepulso")
            txtDminBPP.DataBindings.Add("Text", odt_Patrones, "DeltamipatronBPP")
            txtCodDpatron.DataBindings.Add("Text", odt_Patrones, "id_patron")

            Dim bnd As New Binding("Text", odt_Patrones, "id_patron")
            cbxD.DataSource() = odt_Patrones
            cbxD.DisplayMember = "Dpatron"                                    'Patrón a calcular difusión seleccionar. Vemos aquí el tipo patrón.

            cbxDNombre.DataSource() = odt_Patrones
            cbxDNombre.DisplayMember = "Nombre"                               'variable que define el nombre del patrón.

            cbxNucleo.DataSource() = odt_Nucleo                'cargamos combo con los núcleos posibles
            cbxNucleo.DisplayMember = "Nombre"
            cbxFluido.DataSource() = odt_Viscosidad
            cbxFluido.DisplayMember = "Nombre"
            ' A SelectedIndex of -1 leaves the fluid combo empty, so no viscosity row is chosen
            ' until the user picks one.
            cbxFluido.SelectedIndex = -1                          'Colocamos el combo vacio

            'comprobación de qué RADIO BUTTON del PATRON debe estar seleccionado
            If txtSecuenciaPatron.Text = "PGSE/PGSTE" Then
                ' The bound sequence text of the current standard decides which radio button
                ' starts checked. Only the STE-BPP case disables rbPGSE. Text matching none of the
                ' four cases leaves every button as the designer set it.
                rbPGSE.Checked = True
                rbSTEBPP.Enabled = True
                rbDTSEBPP.Enabled = True
                rbDTSE.Enabled = True
            ElseIf txtSecuenciaPatron.Text = "STE-BPP" Then 'linea E2 cambiado de PGSTE-BPP a STE-BPP
                rbSTEBPP.Checked = True
                rbPGSE.Enabled = False
                rbDTSEBPP.Enabled = True
                rbDTSE.Enabled = True
            ElseIf txtSecuenciaPatron.Text = "DTSE" Then
                rbDTSE.Checked = True
                rbPGSE.Enabled = True
                rbDTSEBPP.Enabled = True
                rbSTEBPP.Enabled = True
            ElseIf txtSecuenciaPatron.Text = "DTSE-BPP" Then '2016
                rbDTSEBPP.Checked = True
                rbPGSE.Enabled = True
                rbDTSE.Enabled = True
                rbSTEBPP.Enabled = True
            End If
            'llenar el cbx para tener las secuencias del usuario
            If odt_secuencia.Rows.Count <> 0 Then
                ' The third column (index 2) of each user sequence goes into the toolstrip combo;
                ' bl_Misecuencia becomes True only when at least one row exists.
                For i = 0 To odt_secuencia.Rows.Count - 1 Step 1
                    Me.tscbxMisecuencia.Items.Add(odt_secuencia.Rows(i).Item(2))
                Next
                bl_Misecuencia = True
            End If

            'PROCESO PARA CALCULAR DIFUSIÓN---------------------------------------------------------
            'Creamos la tabla DFormas y le añadimos columnas
            Dim a As DataColumn = New DataColumn()
            ' odtDFormas gets one string column and five double columns and starts empty; only its
            ' Fricción column is bound, to txtfriccion, further down.
            Dim b As DataColumn = New DataColumn()
            Dim c As DataColumn = New DataColumn()
            Dim d As DataColumn = New DataColumn()
            Dim n As DataColumn = New DataColumn()
            Dim o As DataColumn = New DataColumn()

            odtDFormas.TableName = "Cálculo de formas"
            a.ColumnName = "Características del punto" : a.DataType = System.Type.GetType("System.String")
            odtDFormas.Columns.Add(a)

            b.ColumnName = "Difusión" : b.DataType = System.Type.GetType("System.Double")
            odtDFormas.Columns.Add(b)

            c.ColumnName = "Factor de corrección" : c.DataType = System.Type.GetType("System.Double")
            odtDFormas.Columns.Add(c)

            d.ColumnName = "Pendiente" : d.DataType = System.Type.GetType("System.Double")
            odtDFormas.Columns.Add(d)

            n.ColumnName = "Regresión" : n.DataType = System.Type.GetType("System.Double")
            odtDFormas.Columns.Add(n)

            o.ColumnName = "Fricción" : o.DataType = System.Type.GetType("System.Double")
            odtDFormas.Columns.Add(o)

            Dim p As DataColumn = New DataColumn() :    Dim q As DataColumn = New DataColumn()
            Dim r As DataColumn = New DataColumn()

            ' In odtD_calculado, the Identidad column is hidden as column 0 of dgvD. The two
            ' double columns feed txtf_correcion and txtD_calculado through the row that is
            ' current in the grid.
            odtD_calculado.TableName = "Cálculo Difusión"
            r.ColumnName = "Identidad" : r.DataType = System.Type.GetType("System.String")
            odtD_calculado.Columns.Add(r)

            p.ColumnName = "factor de corrección" : p.DataType = System.Type.GetType("System.Double")
            odtD_calculado.Columns.Add(p)
            q.ColumnName = "Difusión" : q.DataType = System.Type.GetType("System.Double")
            odtD_calculado.Columns.Add(q)

            dgvD.DataSource() = odtD_calculado
            dgvD.Columns.Item(0).Visible = False
            '...............................................
            txtf_correcion.DataBindings.Add("Text", odtD_calculado, "factor de corrección")
            txtD_calculado.DataBindings.Add("Text", odtD_calculado, "Difusión")

            Dim s As DataColumn = New DataColumn() : Dim t As DataColumn = New DataColumn() : Dim v As DataColumn = New DataColumn() : Dim x As DataColumn = New DataColumn()
            Dim y As DataColumn = New DataColumn() : Dim [as] As DataColumn = New DataColumn() : Dim bl As DataColumn = New DataColumn() : Dim by As DataColumn = New DataColumn()
            Dim ce As DataColumn = New DataColumn() : Dim ch As DataColumn = New DataColumn()


            ' odtPuntoscalculados gets ten columns in a fixed order, and later code writes them by
            ' index: 4 δ, 5 DeltaM, 6 D1, 7 Nucleo seleccionado, 8 Delta_entre_Gradientes, 9
            ' Bruker. Reordering these Add calls would shift those writes and the header and
            ' binding that use index 5.
            odtPuntoscalculados.TableName = "Rectas calculadas"
            s.ColumnName = "Rectas" : s.DataType = System.Type.GetType("System.String")
            odtPuntoscalculados.Columns.Add(s)

            t.ColumnName = "Pendiente" : t.DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add(t)
            v.ColumnName = "Regresión" : v.DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add(v)
            x.ColumnName = "Núcleo" : x.DataType = System.Type.GetType("System.String")
            odtPuntoscalculados.Columns.Add(x)
            y.ColumnName = "δ" : y.DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add(y)
            [as].ColumnName = "DeltaM" : [as].DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add([as])
            bl.ColumnName = "D1" : bl.DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add(bl)
            by.ColumnName = "Nucleo seleccionado" : by.DataType = System.Type.GetType("System.Boolean")
            odtPuntoscalculados.Columns.Add(by)
            '......................................................... [E2] insertado Octubre 2018
            ce.ColumnName = "Delta_entre_Gradientes" : ce.DataType = System.Type.GetType("System.Double")
            odtPuntoscalculados.Columns.Add(ce)
            '......................................................... [FIN E2]

            ch.ColumnName = "Bruker" : ch.DataType = System.Type.GetType("System.String")
            odtPuntoscalculados.Columns.Add(ch)


            ' Each odt_puntos row becomes one line row. Columns 0 and 1 are copied directly and
            ' source column 3 goes to Regresión, while Núcleo and columns 8 and 9 stay empty. δ,
            ' DeltaM and D1 take the same form-wide values for every row. For example, three
            ' source rows give three rows with identical δ and the flag False.
            If odt_puntos.Rows.Count <> 0 Then ' comprobar para evitar que casque
                Dim filPend As DataRow
                For i = 0 To odt_puntos.Rows.Count - 1 '  0 To N
                    filPend = odtPuntoscalculados.NewRow()
                    filPend.Item(0) = odt_puntos.Rows(i).Item(0) 'aquí se rellena la tabla con sus datos
                    filPend.Item(1) = odt_puntos.Rows(i).Item(1)
                    filPend.Item(2) = odt_puntos.Rows(i).Item(3)
                    '...............................extensiones
                    filPend.Item(4) = DeltaMinuscula
                    filPend.Item(5) = DeltaMayuscula
                    filPend.Item(6) = D1muestra
                    filPend.Item(7) = False ' añade el bool y en principio es falso porque no es la seleccionada
                    odtPuntoscalculados.Rows.Add(filPend)
                Next
            End If
            'fin del proceso para calcular difusión

            'creamos el vínculo de las variables con las columnas de la Datatable
            txtfriccion.DataBindings.Add("Text", odtDFormas, "Fricción")

            dgvPendiente.DataSource() = odtPuntoscalculados
            ' Column 5 shows the header Δ although its name is DeltaM. txtDeMuestra reads the name
            ' from the column at index 5, so the binding follows whatever column sits there.
            dgvPendiente.Columns.Item(5).HeaderText = "Δ"
            txtPendiente.DataBindings.Add("Text", odtPuntoscalculados, "Pendiente")
            txtrmuestra.DataBindings.Add("Text", odtPuntoscalculados, "Regresión")
            txtNucleoMuestra.DataBindings.Add("Text", odtPuntoscalculados, "Núcleo")
            txtDeMuestra.DataBindings.Add("Text", odtPuntoscalculados, odtPuntoscalculados.Columns.Item(5).ColumnName)
            txtdMuestra.DataBindings.Add("Text", odtPuntoscalculados, "δ")
            txtD1muestra.DataBindings.Add("Text", odtPuntoscalculados, "D1")

            cbxNucleo.DataSource = odt_Nucleo
            cbxNucleo.DisplayMember = "Nombre"
            ' txtCte shares odt_Nucleo with cbxNucleo, so it shows the gyromagnetic constant of
            ' whichever nucleus the combo has selected.
            txtCte.DataBindings.Add("Text", odt_Nucleo, "Ctegiromagnetica") 'Cte giromagnetica del núcleo elegido por defecto
            ' Both timers are enabled only after every table and binding above exists.
            Timer1.Enabled = True

            Timer2.Enabled = True

            ' From here on, a change of standard in cbxD runs its handler again.
            AddHandler cbxD.SelectedIndexChanged, AddressOf cbxD_SelectedIndexChanged  ' 19/06/2017


            ' Each array gets one first-dimension slot per line row and a 2 by 2 block per slot.
            ' For example, four rows give indexes 0 to 3 by 0 to 1 by 0 to 1, which is 16 entries.
            ' With no rows, the first bound is -1 and the arrays are empty.
            ReDim bl_RectasWirtzChenEsfera(odtPuntoscalculados.Rows.Count - 1, 1, 1)
            ReDim bl_RectasWirtzChenCilindro(odtPuntoscalculados.Rows.Count - 1, 1, 1)
            ReDim bl_RectasWirtzChenElipsoide(odtPuntoscalculados.Rows.Count - 1, 1, 1)
            ' All six Wirtz and Chen checkboxes start checked, for sphere, cylinder and ellipsoid
            ' alike.
            chkChen.Checked = True
            chkWirtz.Checked = True
            chkChenCilindro.Checked = True
            chkChenElipsoide.Checked = True
            chkWirtzCilindro.Checked = True
            chkWirtzElipsoide.Checked = True
            ' The _rectaDP keys are copied into an array in enumeration order so the loop below
            ' can address them by position j.
            If bl_existeaqus = True Then
                Dim m1 As ICollection = _rectaDP.Claves
                Dim clave_rectas(m1.Count - 1) As String
                Dim pos As Integer = 0
                For Each k In m1
                    clave_rectas(pos) = k
                    pos += 1
                Next

                ' For each key, every line row is scanned. The Rectas text is split on spaces and
                ' its second token is compared with the key, so a row reading "x k" matches key
                ' "k". A row whose text has no space makes campos(1) throw, which ends in the
                ' Catch.
                For j As Integer = 0 To _rectaDP.Count - 1 Step 1
                    If odtPuntoscalculados.Rows.Count <> 0 Then
                        Dim campos() As String
                        Dim subcampos() As String
                        For f As Integer = 0 To odtPuntoscalculados.Rows.Count - 1

                            campos = CStr(odtPuntoscalculados.Rows(f).Item(0)).Split(" "c)
                            subcampos = campos(1).Split("@"c)

                            If campos(1) = clave_rectas(j) Then
                                Dim v_rectaDP As conjuntoDP = _rectaDP.Item(clave_rectas(j))
                                'rellenamos la fila 
                                Dim fil As DataRow
                                fil = odtPuntoscalculados.Rows(f)
                                Dim bb As String
                                ' Matching rows are overwritten from the parameter set: δ is P30
                                ' divided by 1000, DeltaM is D20 times 1000, D1 is D1, and
                                ' Delta_entre_Gradientes is D16 times 1000. The Bruker column
                                ' joins DeltaM and δ with "$$". For example, D20 = 0.05 and P30 =
                                ' 1000 give "50$$1".
                                fil.Item(4) = v_rectaDP(30).P / 1000
                                fil.Item(5) = v_rectaDP(20).D * 1000
                                fil.Item(6) = v_rectaDP(1).D
                                bb = (v_rectaDP(20).D * 1000) & "$$"
                                bb = bb & (v_rectaDP(30).P / 1000)
                                fil.Item(9) = bb
                                fil.Item(8) = (v_rectaDP(16).D) * 1000
                            End If

                        Next

                    End If
                Next

            End If

            'CARGAR LENGUA
            Dim dtWC1 As New DataTable
            ' Each translation row carries a control key in column 3 and its text in column 5.
            ' Every Select Case compares a fixed key with that column and, on a match, replaces
            ' one grid header. Rows for other keys fall through the empty Case Else branches
            ' unchanged.
            dtWC1 = Cargar_Lengua_seleccionado(idiomaSeleccionado, Me.Name)

            For Each fila1 As DataRow In dtWC1.Rows
                Dim sTexto As String = Trim(fila1.Item(3))

                Select Case "dgvD.columns(1)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5)) ' FACTOR DE CORRECCION
                        dgvD.Columns(1).HeaderText = stextoCelda
                    Case Else

                End Select
                Select Case "dgvD.columns(2)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5)) 'Difusión(X 10^-10 m2.s-1)
                        dgvD.Columns(2).HeaderText = stextoCelda
                    Case Else

                End Select
                '......................................................
                Select Case "dgvPendiente.columns(0)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5)) ' Rectas
                        dgvPendiente.Columns(0).HeaderText = stextoCelda
                    Case Else
                End Select
                Select Case "dgvPendiente.columns(1)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5)) ' Pendiente
                        dgvPendiente.Columns(1).HeaderText = stextoCelda
                    Case Else
                End Select
                Select Case "dgvPendiente.columns(2)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5)) 'Regresión
                        dgvPendiente.Columns(2).HeaderText = stextoCelda
                    Case Else
                End Select
                Select Case "dgvPendiente.columns(3)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5))
                        dgvPendiente.Columns(3).HeaderText = stextoCelda
                    Case Else
                End Select
                Select Case "dgvPendiente.columns(7)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5))
                        dgvPendiente.Columns(7).HeaderText = stextoCelda
                    Case Else
                End Select
                Select Case "dgvPendiente.columns(8)"
                    Case Trim(fila1.Item(3))
                        Dim stextoCelda As String = Trim(fila1.Item(5))
                        dgvPendiente.Columns(8).HeaderText = stextoCelda
                    Case Else
                End Select
            Next
            ' This layout step runs only when every earlier step has succeeded.
            ConfigureScientificLayout()

        Catch ex As Exception
            ' The message depends on My.Settings.Idioma: Spanish, English with guidance about
            ' missing data, or German with the full exception text. Any other value shows nothing,
            ' but the form still closes.
            If My.Settings.Idioma = 1 Then
                MessageBox.Show("Ha ocurrido un error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf My.Settings.Idioma = 2 Then
                MessageBox.Show("Unexpected error: " & ex.Message & " You need to introduce data like Standards, Viscosity fluids and much more. The calculation will be stopped. Add this data using the buttons located  in the toolbar in main window.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf My.Settings.Idioma = 3 Then
                MessageBox.Show("Unerwartet Fehler: " & ex.ToString, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' The form closes after any failure, even though some bindings and columns may already
            ' have been added.
            Me.Close()
        End Try
    End Sub
End Class
