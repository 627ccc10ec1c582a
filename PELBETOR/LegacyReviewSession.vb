' Builds an isolated visual-review session from generated inputs: it writes eight synthetic
' Bruker-style acquisition folders and two text notes under the output directory, loads
' acquisition 1 into the main window, then opens an attenuation window fed with an eight-point
' series and a diffusion window fed from that window's tables. Non-public members of the legacy
' forms are reached through the reflection helpers Member, TextField, SetPrivate, Invoke and
' StopTimers, which throw when a name is absent. Opened windows are kept in ReviewWindows, which
' Prepare uses as its guard against running twice and ScientificForm reads back.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Establece una revisi&#243;n visual aislada y reproducible a partir de entradas sint&#233;ticas.
''' </summary>
Public Module LegacyReviewSession

    Private ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    ''' <summary>
    ''' Windows opened by Prepare, in opening order; nothing in this module removes entries, so a
    ''' non-empty list also blocks a second Prepare.
    ''' </summary>
    Private ReadOnly ReviewWindows As New List(Of Form)()
    ''' <summary>
    ''' Banner appended to every window title and to the main status bar so the session is visibly
    ''' marked as synthetic.
    ''' </summary>
    Private ReadOnly Caption As String = "DATOS SINT" & ChrW(201) & "TICOS " & ChrW(183) & " Revisi" & ChrW(243) & "n visual"

    ''' <summary>
    ''' Obtiene la ventana cient&#237;fica original, si est&#225; disponible.
    ''' </summary>
    Public ReadOnly Property ScientificForm As parámetrosDifusion
        Get
            ' Returns the first window in the list that is a parámetrosDifusion and not disposed;
            ' Nothing before Prepare has added one or once it has been disposed.
            For Each window As Form In ReviewWindows
                Dim form As parámetrosDifusion = TryCast(window, parámetrosDifusion)
                If form IsNot Nothing AndAlso Not form.IsDisposed Then Return form
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Prepara la sesi&#243;n visual con espectros Bruker positivos exclusivamente sint&#233;ticos.
    ''' </summary>
    Public Sub Prepare(main As Form1, outputDirectory As String)
        If main Is Nothing OrElse main.IsDisposed Then Throw New ArgumentNullException(NameOf(main))

        ' Resolving to a full path first makes the comparison below independent of relative input.
        outputDirectory = Path.GetFullPath(outputDirectory)
        ' Precondition: LegacyEnvironment.DataDirectory must already point at
        ' outputDirectory\data, so the session database stays inside this folder; trailing
        ' separators are trimmed and case is ignored, so C:\Out\data\ and c:\out\DATA match.
        If String.Equals(Path.GetFullPath(Path.Combine(outputDirectory, "data")).TrimEnd(Path.DirectorySeparatorChar),
                         Path.GetFullPath(LegacyEnvironment.DataDirectory).TrimEnd(Path.DirectorySeparatorChar),
                         StringComparison.OrdinalIgnoreCase) = False Then
            Throw New InvalidOperationException("La revisi" & ChrW(243) & "n visual debe utilizar su propia base de datos aislada.")
        End If
        If ReviewWindows.Count > 0 Then Throw New InvalidOperationException("La sesi" & ChrW(243) & "n de revisi" & ChrW(243) & "n ya est" & ChrW(225) & " preparada.")

        Directory.CreateDirectory(outputDirectory)
        Dim rootDirectory As String = Path.Combine(outputDirectory, "synthetic-bruker")
        ' Folders are named 1 to 8; WriteSpectrum scales each one by the same Gaussian decay used
        ' for the attenuation points built below.
        For acquisition As Integer = 1 To 8
            WriteSpectrum(Path.Combine(rootDirectory, acquisition.ToString(CultureInfo.InvariantCulture)), acquisition)
        Next
        File.WriteAllText(Path.Combine(outputDirectory, "LEEME-DATOS-SINTETICOS.txt"),
                          "Revisi" & ChrW(243) & "n visual con entradas sint" & ChrW(233) & "ticas. No es una adquisici" & ChrW(243) & "n experimental ni una validaci" & ChrW(243) & "n cient" & ChrW(237) & "fica." & Environment.NewLine &
                          "La atenuaci" & ChrW(243) & "n es una serie matem" & ChrW(225) & "tica de ocho puntos. Las geometr" & ChrW(237) & "as utilizan fricci" & ChrW(243) & "n manual, viscosidad 0,001 Pa s, T 298,15 K y radio de referencia 10 " & ChrW(197) & "; D no se interpreta como una difusi" & ChrW(243) & "n experimental calibrada." & Environment.NewLine &
                          "Base SQLite y salidas de esta sesi" & ChrW(243) & "n: " & LegacyEnvironment.DataDirectory,
                          New UTF8Encoding(False))

        main.Text = "PelbeTor Legacy " & ChrW(183) & " " & Caption
        main.tsslNotificacion.Text = Caption & " " & ChrW(183) & " Rueda: zoom " & ChrW(183) & " Ctrl + arrastrar: recuadro " & ChrW(183) & " Alt + arrastrar: desplazar"

        StopTimers(main)
        ' Acquisition 1 is read through the main form's own non-public routines, procs before 1r,
        ' each given the folder path as its single argument.
        Invoke(main, "leer_procs", Path.Combine(rootDirectory, "1"))
        Invoke(main, "leer_1r", Path.Combine(rootDirectory, "1"))

        Dim attenuationByAcquisition As New puntosaajustar()
        Dim lines As New rectasaajustar()
        Dim folders As New carpetasExperimento()
        ' Key k gets dimension 0.08·(k+1), the same values WriteSpectrum uses for folders 1 to 8.
        ' Example: key 0 gives 1e6·exp(−2.5·0.0064) ≈ 984 127, key 7 gives 1e6·exp(−1.024) ≈ 359
        ' 200; X is 4.2 for every point.
        For acquisition As Integer = 0 To 7
            Dim dimension As Double = 0.08 * (acquisition + 1)
            Dim intensity As Double = 1000000.0 * Math.Exp(-2.5 * dimension * dimension)
            attenuationByAcquisition.añadir(acquisition.ToString(CultureInfo.InvariantCulture), New puntoajuste With {.X = 4.2, .Y = intensity})
            folders.añadir(acquisition.ToString(CultureInfo.InvariantCulture), New carpetasYAseleccionadas With {.Carpeta = "Experiment " & (acquisition + 1).ToString(CultureInfo.InvariantCulture), .Seleccionada = True})
        Next
        ' All eight points go into a single line keyed "0", matching the one-row and eight-row
        ' counts checked after the window is shown.
        lines.añadir("0", attenuationByAcquisition)

        Dim attenuationWindow As New ajusteGrafica()
        ' Added to the list before any call on the window, so the re-entry guard sees it even if a
        ' later step throws.
        ReviewWindows.Add(attenuationWindow)
        attenuationWindow.directoriodp(rootDirectory, "DATOS SINT" & ChrW(201) & "TICOS " & ChrW(183) & " Atenuaci" & ChrW(243) & "n de ejemplo", "1")
        attenuationWindow.rectas_ajustas(lines)
        ' The range 0 to 7 matches the eight folder keys added above.
        attenuationWindow.copiar_carpetasexperimentos(folders, 0, 7)
        ' Written in the current culture before Show; 0.08 is the first dimension step of the
        ' series.
        DirectCast(Member(attenuationWindow, "tstbStartG2"), ToolStripTextBox).Text = 0.08.ToString(CultureInfo.CurrentCulture)
        attenuationWindow.Show(main)
        ' Pending messages are processed after Show, then any timers the shown window holds are
        ' stopped before the title and theme are set.
        Application.DoEvents()
        StopTimers(attenuationWindow)
        attenuationWindow.Text = "PelbeTor " & ChrW(183) & " Atenuaci" & ChrW(243) & "n " & ChrW(183) & " " & Caption
        LegacyTheme.ApplyTo(attenuationWindow)

        ' These are the window's private tables after it has processed the line and folders given
        ' above.
        Dim points As DataTable = DirectCast(Member(attenuationWindow, "odtPuntos"), DataTable)
        Dim data As DataTable = DirectCast(Member(attenuationWindow, "odtDatos"), DataTable)
        If points.Rows.Count <> 1 OrElse data.Rows.Count <> 8 Then
            Throw New InvalidOperationException("No se ha preparado la atenuaci" & ChrW(243) & "n sint" & ChrW(233) & "tica de revisi" & ChrW(243) & "n.")
        End If

        Dim scientificWindow As New parámetrosDifusion()
        ReviewWindows.Add(scientificWindow)
        ' The diffusion window is fed directly from those two tables, so it must be created only
        ' after the count check has passed.
        scientificWindow.copiar_puntos(points, data)
        scientificWindow.Show(attenuationWindow)
        Application.DoEvents()
        StopTimers(scientificWindow)
        scientificWindow.Text = "PelbeTor " & ChrW(183) & " Difusi" & ChrW(243) & "n, forma y tama" & ChrW(241) & "o " & ChrW(183) & " " & Caption
        LegacyTheme.ApplyTo(scientificWindow)
        ' Fixed model inputs are applied before the first workspace is selected and the window is
        ' brought forward.
        PrepareOriginalModels(scientificWindow)
        scientificWindow.SelectScientificWorkspace(0)
        scientificWindow.BringToFront()
        scientificWindow.Activate()
        ' Written last, so this status file exists only when every earlier step succeeded.
        File.WriteAllText(Path.Combine(outputDirectory, "review-session.txt"),
                          "Estado: preparada para revisi" & ChrW(243) & "n visual" & Environment.NewLine &
                          "Entradas: exclusivamente sint" & ChrW(233) & "ticas" & Environment.NewLine &
                          "Ventanas: espectro, atenuaci" & ChrW(243) & "n, Difusi" & ChrW(243) & "n / Forma y tama" & ChrW(241) & "o / Wirtz y Chen" & Environment.NewLine &
                          "Base de datos aislada: " & LegacyEnvironment.DatabasePath,
                          New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Fills the diffusion window's model inputs with fixed values and runs its own radius and
    ''' sphere-factor routines. The three Boolean fields are set before the text boxes. Friction is
    ''' 6π·0.001·10·1e-10 ≈ 1.885e-11, the Stokes value for the 10 Å reference radius with Å
    ''' converted to metres. Numbers use the "R" format in the current culture so they round-trip
    ''' without loss; P, Q and the four Wirtz/Chen factor fields are all set to 2.
    ''' </summary>
    Private Sub PrepareOriginalModels(form As parámetrosDifusion)
        SetPrivate(form, "bl_txtViscosidadManual", True)
        SetPrivate(form, "bl_factorP", True)
        SetPrivate(form, "bl_factorQ", True)
        Dim viscosity As Double = 0.001
        Const InitialRadius As Double = 10.0
        Dim friction As Double = 6.0 * Math.PI * viscosity * InitialRadius * 1.0E-10
        TextField(form, "txtViscosidad").Text = viscosity.ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtfriccion").Text = friction.ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtTemperatura").Text = (298.15).ToString("R", CultureInfo.CurrentCulture)
        TextField(form, "txtP").Text = "2"
        TextField(form, "txtQ").Text = "2"
        TextField(form, "txtrd").Text = (1.4).ToString("R", CultureInfo.CurrentCulture)
        For Each name As String In {"txtPWirtz", "txtPChen", "txtQWirtz", "txtQChen"}
            TextField(form, name).Text = "2"
        Next
        ' The radius routine runs before the two factor routines; ScientificLayoutChecks calls
        ' them in the same order.
        Invoke(form, "calcularradioatomico")
        For Each name As String In {"CalculofactorWirtzEsfera", "CalculofactorChenEsfera"}
            Invoke(form, name)
        Next
    End Sub

    ''' <summary>
    ''' Writes one acquisition folder: a procs file in pdata/1, an acqus file, a binary 1r of 256
    ''' points and a marker note. The acqus arrays hold 64 entries (0..63), filled with 0.001 and 10
    ''' apart from the three entries overwritten below, which are identical in all eight folders.
    ''' </summary>
    Private Sub WriteSpectrum(folder As String, acquisition As Integer)
        Dim pdata As String = Path.Combine(folder, "pdata", "1")
        Directory.CreateDirectory(pdata)
        ' SI = 256 agrees with the 256 values written to 1r below.
        File.WriteAllLines(Path.Combine(pdata, "procs"), New String() {
            "##TITLE= SYNTHETIC VISUAL REVIEW - NOT EXPERIMENTAL",
            "##$BYTORDP= 0",
            "##$SI= 256",
            "##$SW_p= 5120",
            "##$SF= 400",
            "##$OFFSET= 10",
            "##$NC_proc= 0"
        }, Encoding.ASCII)

        Dim delays(63) As String
        Dim powers(63) As String
        For i As Integer = 0 To 63
            delays(i) = "0.001"
            powers(i) = "10"
        Next
        delays(15) = "0.002"
        delays(19) = "0.05"
        powers(29) = "2000"
        File.WriteAllLines(Path.Combine(folder, "acqus"), New String() {
            "##TITLE= SYNTHETIC VISUAL REVIEW - NOT AN ACQUISITION",
            "##$D= (0..63)",
            String.Join(" ", delays),
            "##$DATE= 0",
            "##$P= (0..63)",
            String.Join(" ", powers),
            "##$PACOIL= 0",
            "##$TE= 298.15",
            "##$NUC1= <1H>",
            "##END="
        }, Encoding.ASCII)

        ' acquisition runs from 1 to 8 here, so dimension spans 0.08 to 0.64 and scale equals the
        ' attenuation intensity divided by 1e6; acquisition 1 gives scale ≈ 0.984.
        Dim dimension As Double = 0.08 * acquisition
        Dim scale As Double = Math.Exp(-2.5 * dimension * dimension)
        ' BinaryWriter writes each value as a 4-byte little-endian Int32. Each point is a baseline
        ' of 20 plus two scaled Gaussians centred at 72 (width 5, height 100 000) and 155 (width
        ' 8, height 60 000); for acquisition 1 at i = 72 the value is CInt(20 + 0.984·100 000) ≈
        ' 98 433.
        Using writer As New BinaryWriter(File.Create(Path.Combine(pdata, "1r")))
            For i As Integer = 0 To 255
                Dim sum As Double = 100000.0 * Math.Exp(-((i - 72) / 5.0) ^ 2.0)
                Dim sharp As Double = 60000.0 * Math.Exp(-((i - 155) / 8.0) ^ 2.0)
                writer.Write(CInt(20.0 + scale * (sum + sharp)))
            Next
        End Using
        File.WriteAllText(Path.Combine(folder, "SYNTHETIC-REVIEW.txt"), "Synthetic positive processed Bruker fixture. Visual review only; no experimental acquisition.", New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Looks up an instance field first, then a property, public or not; static members are not
    ''' matched by Flags. A missing name raises MissingMemberException instead of returning Nothing.
    ''' </summary>
    Private Function Member(instance As Object, name As String) As Object
        Dim field As FieldInfo = instance.GetType().GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(instance)

        Dim [property] As PropertyInfo = instance.GetType().GetProperty(name, Flags)
        If [property] IsNot Nothing Then Return [property].GetValue(instance, Nothing)

        Throw New MissingMemberException(instance.GetType().FullName, name)
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException when the member exists but is not a TextBox.
    ''' </summary>
    Private Function TextField(instance As Object, name As String) As TextBox
        Return DirectCast(Member(instance, name), TextBox)
    End Function

    Private Sub SetPrivate(instance As Object, name As String, value As Object)
        Dim field As FieldInfo = instance.GetType().GetField(name, Flags)
        If field Is Nothing Then Throw New MissingFieldException(instance.GetType().FullName, name)
        field.SetValue(instance, value)
    End Sub

    ''' <summary>
    ''' GetMethod by name alone throws AmbiguousMatchException when the type has overloads of that
    ''' name; with no arguments the empty ParamArray suits a parameterless method.
    ''' </summary>
    Private Sub Invoke(instance As Object, name As String, ParamArray arguments() As Object)
        Dim method As MethodInfo = instance.GetType().GetMethod(name, Flags)
        If method Is Nothing Then Throw New MissingMethodException(instance.GetType().FullName, name)
        method.Invoke(instance, arguments)
    End Sub

    ''' <summary>
    ''' Stops every Timer found in an instance field of the form's runtime type, public or not;
    ''' fields holding Nothing are skipped. Private fields declared on base classes are not returned
    ''' by GetFields, so timers held there are left running.
    ''' </summary>
    Private Sub StopTimers(form As Form)
        For Each field As FieldInfo In form.GetType().GetFields(Flags)
            If GetType(Timer).IsAssignableFrom(field.FieldType) Then
                Dim timer As Timer = TryCast(field.GetValue(form), Timer)
                If timer IsNot Nothing Then timer.Stop()
            End If
        Next
    End Sub

End Module
