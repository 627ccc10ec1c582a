' Builds a bilingual window that predicts a small molecule's diffusion coefficient, either for a
' catalogue compound or for a typed SMILES string, and shows the local evidence stored for it.
' Changing the compound, the SMILES text or the mode goes through RefreshEvidence, which clears
' the result, requeries the read-only SQLite library for ¹H records, published diffusion values
' and source links, and restarts the 2D drawing. The 2D drawing also drives the 3D conformer when
' the 3D tab is active. Background work is tracked by three CancellationTokenSource fields that
' act as identity tokens: each finisher runs on the UI thread through BeginInvoke and applies a
' reply only if its token is still the current one. A separate tab loads a JSON index of other
' reference databases, checks it, and filters it as the user types.
Imports System.Globalization
Imports System.Data.SQLite
Imports System.IO
Imports PelbeTor.Core
Imports PelbeTor.[Shared]

Partial Public NotInheritable Class SmallMoleculeWorkbench
    Inherits Form

    ''' <summary>
    ''' Shapes deserialized from reference-index.json by JavaScriptSerializer, which matches JSON
    ''' keys to these property names.
    ''' </summary>
    Public Class SourceRec
        Public Property id As String
        Public Property title As String
        Public Property url As String
        Public Property locator As String
    End Class

    Public Class ReferenceRec
        Public Property dataset As String
        Public Property id As String
        Public Property labelEs As String
        Public Property labelEn As String
        Public Property conditionsEs As String
        Public Property conditionsEn As String
        Public Property sources As SourceRec()
    End Class

    Public Class FamilyRec
        Public Property id As String
        Public Property titleEs As String
        Public Property titleEn As String
        Public Property count As Integer
    End Class

    ''' <summary>
    ''' Root of reference-index.json. AddBibliography accepts it only when schemaVersion is 1, both
    ''' arrays are present, and each dataset's count equals the number of records carrying its id.
    ''' </summary>
    Public Class LibraryIndex
        Public Property schemaVersion As Integer
        Public Property datasets As FamilyRec()
        Public Property records As ReferenceRec()
    End Class

    Private ReadOnly spanish As Boolean
    ''' <summary>
    ''' Picks the Spanish or English text from the flag fixed in the constructor, so every label
    ''' follows one language for the life of the window.
    ''' </summary>
    Private Function L(es As String, en As String) As String
        If Not spanish Then Return en
        Return es
    End Function

    Private ReadOnly baseDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmallMoleculeDiffusion", "data")
    Private ReadOnly catalog As SmallMoleculeDiffusionCatalog
    ''' <summary>
    ''' Each of these three sources marks the operation that is current for its feature. A finisher
    ''' compares its own source with the field by reference to decide whether its reply is stale.
    ''' spatialInput and drawnInput hold the last text sent for each view, so an unchanged structure
    ''' is not recomputed.
    ''' </summary>
    Private spatialRequest As Threading.CancellationTokenSource
    Private spatialInput As String = ""
    Private drawing As Threading.CancellationTokenSource
    Private drawnInput As String = ""
    Private pending As Threading.CancellationTokenSource

    Public Sub New(isSpanish As Boolean)
        spanish = isSpanish
        Dim applicationCatalogPath = SmallMoleculeDiffusionCatalog.ApplicationCatalogPath(Path.Combine(baseDir, "catalog.json"))
        catalog = SmallMoleculeDiffusionCatalog.Load(FrameworkMoleculePath.Extended(applicationCatalogPath))
        Text = L("Moléculas pequeñas y bases de referencia", "Small molecules and reference databases")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(930, 690)
        MinimumSize = New Size(620, 485)
        Font = New Font("Segoe UI", 10)

        Dim mainLayout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 5, .Padding = New Padding(10)}
        ' Row 3 holds the prediction text and the structure tabs at a fixed 141 px. Switching to
        ' the 3D tab enlarges it, and row 4 takes the remaining height for the data tabs.
        For Each rowStyle As RowStyle In {New RowStyle(SizeType.AutoSize), New RowStyle(SizeType.AutoSize), New RowStyle(SizeType.AutoSize), New RowStyle(SizeType.Absolute, 141), New RowStyle(SizeType.Percent, 100)}
            mainLayout.RowStyles.Add(rowStyle)
        Next
        Controls.Add(mainLayout)

        Dim note As New Label() With {.AutoSize = True, .MaximumSize = New Size(830, 0), .Text = L("Consulta local · D predicha para una estructura y condiciones dadas, no una identificación, medición ni masa de polímero. No se aplican cambios a los proyectos.", "Local lookup · Predicted D for a structure and conditions, not an identification, measurement or polymer mass. Projects are not changed.")}
        mainLayout.Controls.Add(note, 0, 0)

        Dim strip As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoSize = True}
        mainLayout.Controls.Add(strip, 0, 1)
        Dim polymerStandards = New Button() With {.Name = "OpenPolymerStandards", .AutoSize = True, .Text = L("Polímeros · patrones y concentración ↗", "Polymers · standards and concentration ↗")}
        AddHandler polymerStandards.Click,
            Sub()
                Try
                    PolymerTools.PolymerWorkbenchLauncher.Open(spanish)
                Catch ex As Exception
                    MessageBox.Show(Me, ex.Message, L("Herramienta local de polímeros", "Local polymer workbench"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End Sub
        strip.Controls.Add(polymerStandards)
        AddInput(strip, L("Compuesto", "Compound"), compound)
        AddInput(strip, L("Disolvente", "Solvent"), solvent)
        strip.Controls.Add(bySmiles)
        strip.Controls.Add(smilesInput)
        ' In SMILES mode the catalogue picker is disabled and RefreshEvidence(Nothing) runs, so
        ' the evidence grids stay empty until a resolved catalogue compound is passed in by
        ' RunSelected.
        AddHandler bySmiles.CheckedChanged,
            Sub()
                compound.Enabled = Not bySmiles.Checked
                smilesInput.Enabled = bySmiles.Checked
                RefreshEvidence(Nothing)
            End Sub
        AddHandler smilesInput.TextChanged, Sub() RefreshEvidence(Nothing)

        Dim calculation As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .AutoSize = True}
        mainLayout.Controls.Add(calculation, 0, 2)
        AddInput(calculation, "T (K)", temperature)
        AddInput(calculation, L("η opcional (mPa·s)", "Optional η (mPa·s)"), viscosity)
        geometric.Text = L("Solo geometría", "Geometry only")
        calculation.Controls.Add(geometric)
        predict.Text = L("Predecir D", "Predict D")
        calculation.Controls.Add(predict)
        cancelGeometry.Text = L("Cancelar", "Cancel")
        calculation.Controls.Add(cancelGeometry)
        AddHandler cancelGeometry.Click,
            Sub()
                If pending IsNot Nothing Then pending.Cancel()
            End Sub
        ' Cancels every outstanding background operation so late replies are not applied, and
        ' frees the current bitmap. Finishers that still arrive see the form disposed or their
        ' token replaced and only dispose their source.
        AddHandler FormClosing,
            Sub()
                If pending IsNot Nothing Then pending.Cancel()
                If drawing IsNot Nothing Then drawing.Cancel()
                If spatialRequest IsNot Nothing Then spatialRequest.Cancel()
                ClearDepiction()
            End Sub
        AddHandler predict.Click, Async Sub() Await RunSelected()

        Dim prediction As New TableLayoutPanel() With {.Name = "MoleculePredictionPanel", .Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1}
        prediction.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 62))
        prediction.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 38))
        prediction.Controls.Add(result, 0, 0)
        Dim depictionFrame = New Panel() With {.Dock = DockStyle.Fill}
        depictionFrame.Controls.Add(depiction)
        depictionFrame.Controls.Add(depictionStatus)
        depiction.AccessibleName = L("Estructura molecular 2D", "2D molecular structure")
        Dim twoDdepiction = New TabPage("2D") With {.Name = "Molecule2DTab"}
        twoDdepiction.Controls.Add(depictionFrame)
        spatial.SetLanguage(spanish)
        Dim threeDhost = New Integration.ElementHost() With {.Name = "Molecule3DHost", .Dock = DockStyle.Fill, .Child = spatial}
        spatialPage.Controls.Add(threeDhost)
        spatialPage.Controls.Add(spatialStatus)
        structureTabs.TabPages.Add(twoDdepiction)
        structureTabs.TabPages.Add(spatialPage)
        AddHandler structureTabs.SelectedIndexChanged,
            Sub()
                ' On the 3D tab the row height is 45% of the client height, kept between 253 and
                ' 310. For example, a 600 px client area gives 270 px, and a 900 px one gives 405,
                ' which is capped at 310. On any other tab the row returns to 141.
                mainLayout.RowStyles(3).Height = If(structureTabs.SelectedTab Is spatialPage, Math.Min(310, Math.Max(253, ClientSize.Height * 0.45F)), 141)
                RefreshSpatial()
            End Sub
        structureTabs.SelectedTab = spatialPage
        prediction.Controls.Add(structureTabs, 1, 0)
        mainLayout.Controls.Add(prediction, 0, 3)
        mainLayout.Controls.Add(tabs, 0, 4)

        InitGrid(spectra)
        InitGrid(references)
        Dim tab1H = New TabPage(L("Registros ¹H", "¹H records"))
        tabs.TabPages.Add(tab1H)
        tab1H.Controls.Add(spectra)
        spectrumDetail.Text = L("Ver puntos del registro seleccionado", "View selected record points")
        tab1H.Controls.Add(spectrumDetail)
        AddHandler spectrumDetail.Click, Sub() ShowRecord()
        Dim tabBibliography = New TabPage(L("Difusión publicada", "Published diffusion"))
        tabs.TabPages.Add(tabBibliography)
        tabBibliography.Controls.Add(references)
        InitGrid(links)
        Dim tabLinks = New TabPage(L("Enlaces sin datos numéricos", "Links without numerical data"))
        tabs.TabPages.Add(tabLinks)
        tabLinks.Controls.Add(links)
        AddBibliography()

        ' Setting the data sources can raise the selection handlers, so the handlers are attached
        ' afterwards. The first evidence load and temperature default then run once, explicitly.
        compound.DataSource = catalog.Molecules.OrderBy(Function(c) c.Name).ToArray()
        solvent.DataSource = catalog.Solvents.OrderBy(Function(s) s.Id).ToArray()
        AddHandler compound.SelectedIndexChanged, Sub() RefreshEvidence(Nothing)
        AddHandler solvent.SelectedIndexChanged, Sub() SetReferenceTemperature()
        AddHandler temperature.TextChanged, Sub() result.Text = ""
        AddHandler viscosity.TextChanged, Sub() result.Text = ""
        AddHandler geometric.CheckedChanged, Sub() result.Text = ""
        SetReferenceTemperature()
        RefreshEvidence(Nothing)
        ' RefreshEvidence skips drawing until the window handle exists, because the finishers need
        ' BeginInvoke. The first depiction is therefore started once the form is shown.
        AddHandler Shown, Sub() RefreshDepiction()
    End Sub

    ''' <summary>
    ''' Places a caption label before the control and reuses the caption as the control's accessible
    ''' name.
    ''' </summary>
    Private Sub AddInput(strip As FlowLayoutPanel, title As String, control As Control)
        strip.Controls.Add(New Label() With {.Text = title, .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        control.AccessibleName = title
        strip.Controls.Add(control)
    End Sub

    Private Shared Sub InitGrid(grid As DataGridView)
        grid.Dock = DockStyle.Fill
        grid.ReadOnly = True
        grid.AllowUserToAddRows = False
        grid.AllowUserToDeleteRows = False
        grid.MultiSelect = False
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        grid.RowHeadersVisible = False
    End Sub

    ''' <summary>
    ''' Choosing a solvent replaces T with that solvent's reference temperature, written in the
    ''' current culture with G8. It also empties η, so the catalogue viscosity is used unless the
    ''' user types one again.
    ''' </summary>
    Private Sub SetReferenceTemperature()
        Dim s = TryCast(solvent.SelectedItem, DiffusionSolvent)
        If s Is Nothing Then Return
        temperature.Text = s.ReferenceTemperatureK.ToString("G8", CultureInfo.CurrentCulture)
        viscosity.Clear()
        result.Text = ""
    End Sub

    Private Sub Calculate()
        CalculateCompound(DirectCast(compound.SelectedItem, DiffusionCompound))
    End Sub

    ''' <summary>
    ''' Parses the inputs, asks the catalogue for a prediction and writes a multi-line summary
    ''' including the catalogue hash. Any failure, including a parse failure, becomes a "No
    ''' prediction" message instead of an exception.
    ''' </summary>
    Private Sub CalculateCompound(c As DiffusionCompound)
        Try
            Dim t = 0.0R, viscosityValue = 0.0R, viscosityMpaS As Double? = Nothing
            ' A comma is turned into a period before parsing with the invariant culture, so
            ' "298,15" and "298.15" both give 298.15. The exception message is the field label,
            ' and that label is what the user sees.
            If Not Double.TryParse(temperature.Text.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, t) Then Throw New FormatException("T (K)")
            ' A blank η means none given and is passed as Nothing. Text that is present but
            ' unparsable stops the calculation with the η label.
            If Not String.IsNullOrWhiteSpace(viscosity.Text) AndAlso Not Double.TryParse(viscosity.Text.Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, viscosityValue) Then Throw New FormatException("η (mPa·s)")
            If Not String.IsNullOrWhiteSpace(viscosity.Text) Then viscosityMpaS = viscosityValue
            Dim s = DirectCast(solvent.SelectedItem, DiffusionSolvent)
            ' Mode "geometry" is sent when "Geometry only" is checked; otherwise "auto" is sent.
            Dim row = catalog.Predict(c, s, t, viscosityMpaS, If(geometric.Checked, "geometry", "auto"))
            result.Text = L("Predicción: ", "Prediction: ") & row.DM2S.ToString("G7") & " m²/s · η = " & row.ViscosityMpaS.ToString("G6") & " mPa·s (" & row.ViscositySource & ") · " & s.Id & " · " & t.ToString("G") & " K · " & row.Mode & Environment.NewLine & "Vhull = " & row.HullVolumeA3.ToString("G6") & " Å³ · Fₚ = " & row.PerrinFactor.ToString("G6") & " · nHBD = " & row.DonorCount.ToString() & Environment.NewLine & c.Smiles & " · " & c.Source & Environment.NewLine & L("Catálogo (SHA-256) ", "Catalogue (SHA-256) ") & catalog.CatalogSha256
        Catch ex As Exception
            result.Text = L("Sin predicción: ", "No prediction: ") & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The image is detached before it is disposed, so the PictureBox never holds a disposed
    ''' bitmap.
    ''' </summary>
    Private Sub ClearDepiction()
        Dim oldImage = depiction.Image
        depiction.Image = Nothing
        If oldImage IsNot Nothing Then oldImage.Dispose()
        depiction.AccessibleDescription = ""
        depictionStatus.Text = ""
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. A reply is applied only if the form is alive and this source is still
    ''' spatialRequest. A cancelled source that passes that check is reported as the two-minute
    ''' timeout. Missing atoms or bonds, including a null reply from a failed fetch, end in the
    ''' "unavailable" message.
    ''' </summary>
    Private Sub FinishSpatial(operation As Threading.CancellationTokenSource, reply As FrameworkGeometry.Wire)
        Try
            If IsDisposed OrElse Disposing OrElse Not Object.ReferenceEquals(spatialRequest, operation) Then Return
            If operation.IsCancellationRequested Then
                spatialStatus.Text = L("Se ha agotado el tiempo del visor 3D.", "The 3D viewer timed out.")
                Return
            End If
            If reply Is Nothing OrElse reply.atoms Is Nothing OrElse reply.bonds Is Nothing Then Throw New InvalidDataException()
            Dim atoms = reply.atoms.Select(Function(a) New Molecule3DAtom(a.element, a.x, a.y, a.z, a.charge, a.isotope)).ToArray()
            Dim bonds = reply.bonds.Select(Function(b) New Molecule3DBond(b.a, b.b, b.order)).ToArray()
            spatial.SetModel(reply.smiles, reply.method, atoms, bonds)
            spatialStatus.Text = ""
        Catch ex As Exception
            spatial.Clear()
            spatialStatus.Text = L("La geometría 3D no está disponible para esta estructura.", "3D geometry is unavailable for this structure.")
        Finally
            ' The field is cleared only if no newer request has replaced it. The source is
            ' disposed here on every path, since this method owns it once queued.
            If Object.ReferenceEquals(spatialRequest, operation) Then spatialRequest = Nothing
            operation.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors FinishSpatial for the 2D image, except that cancellation is silent. A null reply or
    ''' empty SMILES or PNG data is shown as a drawing failure.
    ''' </summary>
    Private Sub FinishDepiction(operation As Threading.CancellationTokenSource, reply As FrameworkGeometry.Wire)
        Try
            If IsDisposed OrElse Disposing OrElse Not Object.ReferenceEquals(drawing, operation) Then Return
            If operation.IsCancellationRequested Then Return
            If reply Is Nothing OrElse String.IsNullOrEmpty(reply.smiles) OrElse String.IsNullOrEmpty(reply.pngBase64) Then Throw New InvalidDataException()
            ' Image.FromStream needs its stream for the image's lifetime, so the decoded image is
            ' copied into a new Bitmap, which lets both the stream and the decoded image be
            ' disposed.
            Using stream As New MemoryStream(Convert.FromBase64String(reply.pngBase64)), decoded As Image = Image.FromStream(stream)
                depiction.Image = New Bitmap(decoded)
            End Using
            depiction.AccessibleDescription = reply.smiles
            depictionStatus.Text = L("Estructura 2D", "2D structure") & " · " & reply.smiles
        Catch ex As Exception
            ClearDepiction()
            depictionStatus.Text = L("No se ha podido dibujar esta estructura.", "This structure could not be drawn.")
        Finally
            If Object.ReferenceEquals(drawing, operation) Then drawing = Nothing
            operation.Dispose()
        End Try
    End Sub

    Private Function Query(sql As String, value As Object) As DataTable
        Dim output As New DataTable()
        Dim databasePath = FrameworkMoleculePath.ReadOnlyUri(Path.Combine(baseDir, "compound_spectra.public.sqlite3"))
        Dim b As New SQLiteConnectionStringBuilder() With {.FullUri = databasePath, .ReadOnly = True, .FailIfMissing = True, .Pooling = False}
        Using conn As New SQLiteConnection(b.ConnectionString), cmd As New SQLiteCommand(sql, conn)
            conn.Open()
            cmd.Parameters.AddWithValue("@key", value)
            Using adapter As New SQLiteDataAdapter(cmd)
                adapter.Fill(output)
            End Using
        End Using
        Return output
    End Function

    ''' <summary>
    ''' Resets the result, the grids and the tab counts before querying, so a missing selection or a
    ''' query failure leaves nothing from the previous compound. In SMILES mode only a compound
    ''' passed in is used.
    ''' </summary>
    Private Sub RefreshEvidence(Optional measuredCompound As DiffusionCompound = Nothing)
        If IsHandleCreated Then RefreshDepiction()
        result.Text = ""
        spectra.DataSource = Nothing
        references.DataSource = Nothing
        links.DataSource = Nothing
        spectrumDetail.Enabled = False
        Dim selected As DiffusionCompound = If(bySmiles.Checked, measuredCompound, TryCast(compound.SelectedItem, DiffusionCompound))
        tabs.TabPages(0).Text = L("Registros ¹H", "¹H records")
        tabs.TabPages(1).Text = L("Difusión publicada", "Published diffusion")
        If selected Is Nothing Then Return
        Try
            ' All three queries match the compound by exact SMILES, using binary collation, so
            ' only a byte-identical string finds rows. For example, a SMILES that differs from the
            ' stored one only by letter case returns empty grids.
            Dim spectrum = Query("SELECT s.id,s.kind,s.solvent,s.temperature_k,s.frequency_mhz,s.point_count,s.source_name,s.source_id,s.source_url,s.license,s.source_sha256,s.metadata_json FROM spectra s JOIN compounds c ON c.id=s.compound_id WHERE c.smiles=@key COLLATE BINARY AND s.nucleus='1H' ORDER BY s.kind,s.id", selected.Smiles)
            Dim diffusion = Query("SELECT d.source_table,d.source_row,d.reference_kind,d.solvent,d.temperature_k,d.d_reference_m2_s,d.d_theory_printed_m2_s,d.model_variant,d.source_doi FROM diffusion_reference d JOIN compounds c ON c.id=d.compound_id WHERE c.smiles=@key COLLATE BINARY ORDER BY d.source_table,d.source_row", selected.Smiles)
            Dim sourceLinks = Query("SELECT l.kind,l.source_name,l.source_id,l.source_url,l.license FROM source_links l JOIN compounds c ON c.id=l.compound_id WHERE c.smiles=@key COLLATE BINARY ORDER BY l.id", selected.Smiles)
            spectra.DataSource = spectrum : references.DataSource = diffusion : links.DataSource = sourceLinks
            spectrumDetail.Enabled = spectrum.Rows.Count > 0
            tabs.TabPages(0).Text = L("Registros ¹H", "¹H records") & " (" & spectrum.Rows.Count.ToString() & ")"
            tabs.TabPages(1).Text = L("Difusión publicada", "Published diffusion") & " (" & diffusion.Rows.Count.ToString() & ")"
        Catch ex As Exception
            ' A library failure is reported in the result box. Any grids already filled stay empty
            ' because their data sources are set only after all three queries succeed.
            result.Text = L("Biblioteca no disponible: ", "Library unavailable: ") & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Opens a modal table for the selected ¹H record. A "trace" record reads two blobs of doubles.
    ''' Any other kind lists its signals, whose count must equal point_count.
    ''' </summary>
    Private Sub ShowRecord()
        Dim selected = spectra.CurrentRow
        If selected Is Nothing Then Return
        Try
            Dim row = DirectCast(selected.DataBoundItem, DataRowView)
            Dim pointCount = Convert.ToInt32(row("point_count"))
            Using dialog As New Form() With {.Text = CStr(row("source_name")) & " · " & CStr(row("source_id")), .Size = New Size(710, 520), .StartPosition = FormStartPosition.CenterParent}
                Dim grid As New DataGridView()
                InitGrid(grid)
                dialog.Controls.Add(grid)
                If CStr(row("kind")) = "trace" Then
                    Dim traceData = Query("SELECT ppm_f64,intensity_f64 FROM traces WHERE spectrum_id=@key", row("id"))
                    If traceData.Rows.Count <> 1 Then Throw New InvalidDataException("Missing trace")
                    Dim ppm = DirectCast(traceData.Rows(0)(0), Byte())
                    Dim intensity = DirectCast(traceData.Rows(0)(1), Byte())
                    ' Each axis must be exactly 8 bytes per point and both axes must have the same
                    ' length. For example, 3 points need 24-byte blobs. The byte-order check makes
                    ' sure BitConverter reads the stored bytes as little-endian.
                    If Not BitConverter.IsLittleEndian OrElse pointCount <= 0 OrElse ppm.Length <> 8L * pointCount OrElse intensity.Length <> ppm.Length Then Throw New InvalidDataException("Invalid trace axes")
                    ' Virtual mode converts a value only when a cell is shown. Row 2, for example,
                    ' reads the double at byte offset 16 of the chosen axis.
                    grid.VirtualMode = True
                    grid.Columns.Add("ppm", "δ (ppm)")
                    grid.Columns.Add("intensity", L("Intensidad original", "Original intensity"))
                    grid.RowCount = pointCount
                    AddHandler grid.CellValueNeeded, Sub(sender, e) e.Value = BitConverter.ToDouble(If(e.ColumnIndex = 0, ppm, intensity), 8 * e.RowIndex)
                Else
                    Dim signals = Query("SELECT ppm,ppm_min,ppm_max,atom,multiplicity,integral,amplitude FROM signals WHERE spectrum_id=@key ORDER BY ordinal", row("id"))
                    If pointCount <> signals.Rows.Count Then Throw New InvalidDataException("Invalid signal count")
                    grid.DataSource = signals
                End If
                dialog.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the "other reference databases" tab. A database picker and a search box filter the
    ''' index records into a list, and the selected record's conditions and sources appear below.
    ''' Any load or validation error is shown in the detail box.
    ''' </summary>
    Private Sub AddBibliography()
        Dim conversation = New TabPage(L("Otras bases de referencia", "Other reference databases"))
        tabs.TabPages.Add(conversation)
        Dim bibliographyLayout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .RowCount = 3, .ColumnCount = 1}
        bibliographyLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        bibliographyLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 60))
        bibliographyLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 40))
        conversation.Controls.Add(bibliographyLayout)
        Dim strip As New FlowLayoutPanel() With {.AutoSize = True, .Dock = DockStyle.Fill}
        Dim families As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
        Dim search As New TextBox() With {.Width = 165}
        AddInput(strip, L("Base", "Database"), families)
        AddInput(strip, L("Buscar", "Search"), search)
        bibliographyLayout.Controls.Add(strip, 0, 0)
        Dim entries As New ListBox() With {.Dock = DockStyle.Fill}
        Dim detail As New TextBox() With {.ReadOnly = True, .Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical}
        bibliographyLayout.Controls.Add(entries, 0, 1)
        bibliographyLayout.Controls.Add(detail, 0, 2)
        Try
            Dim serializer As New Web.Script.Serialization.JavaScriptSerializer() With {.MaxJsonLength = 16777216}
            Dim index = serializer.Deserialize(Of LibraryIndex)(File.ReadAllText(FrameworkMoleculePath.Extended(Path.Combine(baseDir, "reference-index.json"))))
            ' For example, a dataset entry with count 3 passes only if exactly three records carry
            ' its id.
            If index.schemaVersion <> 1 OrElse index.datasets Is Nothing OrElse index.records Is Nothing OrElse index.datasets.Any(Function(d) index.records.Count(Function(r) r.dataset = d.id) <> d.count) Then Throw New InvalidDataException("Invalid reference index")
            families.DisplayMember = If(spanish, "titleEs", "titleEn")
            families.DataSource = index.datasets
            entries.DisplayMember = If(spanish, "labelEs", "labelEn")
            ' Keeps the records of the chosen dataset whose joined labels, conditions, id and
            ' source fields contain the trimmed search text, ignoring case. An empty search
            ' matches every record of the dataset, because IndexOf of an empty string returns 0.
            Dim refreshEntries As Action =
                Sub()
                    Dim d = TryCast(families.SelectedItem, FamilyRec)
                    If d Is Nothing Then Return
                    Dim filter As String = search.Text.Trim()
                    detail.Clear()
                    entries.DataSource = index.records.Where(Function(r) r.dataset = d.id AndAlso
                        (r.labelEs & " " & r.labelEn & " " & r.conditionsEs & " " & r.conditionsEn & " " & r.id & " " & String.Join(" ", r.sources.Select(Function(s) s.id & " " & s.title & " " & s.url & " " & s.locator))).IndexOf(filter, StringComparison.OrdinalIgnoreCase) >= 0).ToArray()
                End Sub
            AddHandler entries.SelectedIndexChanged,
                Sub()
                    Dim e = TryCast(entries.SelectedItem, ReferenceRec)
                    If e Is Nothing Then
                        detail.Clear()
                    Else
                        ' Shows conditions in the window's language, then one line per source as
                        ' title, locator and URL.
                        detail.Text = L(e.conditionsEs, e.conditionsEn) & Environment.NewLine & String.Join(Environment.NewLine, e.sources.Select(Function(s) s.title & " · " & s.locator & " " & s.url))
                    End If
                End Sub
            AddHandler families.SelectedIndexChanged, Sub() refreshEntries()
            AddHandler search.TextChanged, Sub() refreshEntries()
            refreshEntries()
        Catch ex As Exception
            detail.Text = L("Base no disponible: ", "Database unavailable: ") & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns at once while a SMILES resolution is running, so repeated clicks cannot start a
    ''' second one. Catalogue mode is calculated synchronously without disabling anything.
    ''' </summary>
    Private Async Function RunSelected() As Task
        If pending IsNot Nothing Then Return
        If Not bySmiles.Checked Then
            Calculate()
            Return
        End If
        Dim operation As New Threading.CancellationTokenSource()
        pending = operation
        ' The inputs stay disabled until the Finally block, and Cancel is enabled only during this
        ' period. The compound picker is left out because SMILES mode has already disabled it.
        Dim inputs = New Control() {bySmiles, smilesInput, solvent, temperature, viscosity, geometric, predict}
        For Each control As Control In inputs
            control.Enabled = False
        Next
        cancelGeometry.Enabled = True
        result.Text = L("Calculando la geometría local…", "Calculating local geometry…")
        Try
            Dim resolved = Await FrameworkGeometry.ResolveAsync(catalog, smilesInput.Text, Directory.GetParent(baseDir).FullName, operation.Token)
            If IsDisposed Then Return
            ' A resolution that completed after Cancel was pressed is still treated as cancelled.
            operation.Token.ThrowIfCancellationRequested()
            ' Evidence is shown only for a compound the resolver reports as coming from the
            ' archive. Otherwise the grids are cleared.
            RefreshEvidence(If(resolved.FromArchive, resolved.Compound, Nothing))
            CalculateCompound(resolved.Compound)
            If resolved.Warnings.Length > 0 Then result.Text &= Environment.NewLine & String.Join(" · ", resolved.Warnings)
        Catch cancelled As OperationCanceledException
            If Not IsDisposed Then result.Text = L("Cancelado; sin predicción.", "Cancelled; no prediction.")
        Catch ex As Exception
            If Not IsDisposed Then
                Dim engine = TryCast(ex, StructureDiffusionException)
                Dim message = ex.Message
                ' The engine's missing_dependencies code is replaced by a repair message. Any
                ' other error shows its own message.
                If engine IsNot Nothing AndAlso engine.Code = "missing_dependencies" Then message = L("El motor de geometría RDKit incluido no pudo iniciarse. Repara el programa con el instalador de Legacy Original.", "The bundled RDKit geometry engine could not start. Repair the application using the Legacy Original installer.")
                result.Text = L("Sin predicción: ", "No prediction: ") & message
            End If
        Finally
            ' pending is cleared before controls are re-enabled, so the next click can start a new
            ' run. Controls are touched only if the form still exists.
            pending = Nothing
            operation.Dispose()
            If Not IsDisposed Then
                For Each control As Control In inputs
                    control.Enabled = True
                Next
                cancelGeometry.Enabled = False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Shows the current drawn structure in 3D only while the 3D tab is selected. Leaving the tab
    ''' sets the requested text to empty, which cancels and clears the viewer. Returning to the tab
    ''' with the same structure therefore recomputes the conformer.
    ''' </summary>
    Private Async Sub RefreshSpatial()
        Dim drawnText = If(structureTabs.SelectedTab Is spatialPage, drawnInput, "")
        If IsDisposed OrElse drawnText = spatialInput Then Return
        spatialInput = drawnText
        If spatialRequest IsNot Nothing Then spatialRequest.Cancel()
        spatialRequest = Nothing
        spatial.Clear()
        spatialStatus.Text = ""
        If drawnText.Length = 0 Then Return
        spatialStatus.Text = L("Calculando el confórmero…", "Calculating the conformer…")
        Dim operation As New Threading.CancellationTokenSource(TimeSpan.FromMinutes(2))
        spatialRequest = operation
        Dim reply As FrameworkGeometry.Wire = Nothing
        Try
            ' The 220 ms wait happens under the request's token. When a newer structure arrives
            ' within that time, this request is cancelled before the conformer call is made. Any
            ' failure leaves reply as Nothing for FinishSpatial to report.
            Await Threading.Tasks.Task.Delay(220, operation.Token).ConfigureAwait(False)
            reply = Await FrameworkGeometry.View3DAsync(drawnText, Directory.GetParent(baseDir).FullName, operation.Token).ConfigureAwait(False)
        Catch
        End Try
        Try
            ' ConfigureAwait(False) may leave this code off the UI thread, so the result is
            ' marshalled back. If the handle is gone, BeginInvoke throws and the source is
            ' disposed here instead.
            BeginInvoke(Sub() FinishSpatial(operation, reply))
        Catch ex As InvalidOperationException
            operation.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the trimmed SMILES text or the selected compound's SMILES and does nothing if it
    ''' equals the last drawn text. The spatial view is refreshed first, since it reads drawnInput.
    ''' </summary>
    Private Async Sub RefreshDepiction()
        Dim selected = TryCast(compound.SelectedItem, DiffusionCompound)
        Dim drawnText = If(bySmiles.Checked, smilesInput.Text.Trim(), If(selected Is Nothing, "", selected.Smiles))
        If drawnText = drawnInput OrElse IsDisposed Then Return
        drawnInput = drawnText
        RefreshSpatial()
        If drawing IsNot Nothing Then drawing.Cancel()
        drawing = Nothing
        ClearDepiction()
        If drawnText.Length = 0 Then Return
        ' The 30-second timeout and the 220 ms wait bound the drawing work. While the user types,
        ' earlier requests are cancelled and never reach the drawing call.
        Dim operation As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(30))
        drawing = operation
        Dim reply As FrameworkGeometry.Wire = Nothing
        Try
            Await Threading.Tasks.Task.Delay(220, operation.Token).ConfigureAwait(False)
            reply = Await FrameworkGeometry.DepictAsync(drawnText, Directory.GetParent(baseDir).FullName, operation.Token).ConfigureAwait(False)
        Catch
        End Try
        Try
            ' As in RefreshSpatial, FinishDepiction takes ownership of the source. Otherwise the
            ' source is disposed when the window handle no longer exists.
            BeginInvoke(Sub() FinishDepiction(operation, reply))
        Catch ex As InvalidOperationException
            operation.Dispose()
        End Try
    End Sub
End Class
