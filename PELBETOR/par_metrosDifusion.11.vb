' Saves a diffusion analysis into the local project store and provides a few helpers for the
' graphic PDF report. A save starts in GuardarToolStripButton_Click, which captures a snapshot of
' the form and validates it (including RequireDiffusionSaveReady). It then opens one save scope.
' On a first save, GuardadoDifusionAjusteGrafica inserts the project, its points and their raw
' data; on later saves the stored project id is reused. GuardadoDifusionYaguardadoAjutegrafica
' then writes the parameters, fitted lines, diffusion values and size rows. The methods share
' idproyecto, idProyecto_guardado, cantidadPuntos, cantidadPuntosIdentificacion and
' bl_AjusteGrafica_guardado, and the click handler puts all of these back if any step throws.
Imports system.Drawing
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp
Imports System.io

Partial Public Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Places the item at row nV, column nH of a grid: X = mH + nH*dH + modo and Y = mV + nV*dV,
    ''' all in integer arithmetic before the values go into the XPoint. For example, mH=50, nH=2,
    ''' dH=100, modo=10 gives X=260, and mV=30, nV=1, dV=200 gives Y=230.
    ''' </summary>
    Private Function calculoPosicion(ByVal mV As Integer, ByVal mH As Integer, ByVal dV As Integer, ByVal dH As Integer, ByVal nV As Integer, ByVal nH As Integer, ByVal modo As Integer) As XPoint

        Dim resultado As New XPoint
        resultado.X = mH + nH * dH
        resultado.Y = mV + nV * dV
        resultado.X = resultado.X + modo

        Return resultado

    End Function

    ''' <summary>
    ''' Opens the PDF report options form without blocking and makes it owned by this form, so
    ''' WinForms minimizes and closes it together with its owner. Any exception during creation is
    ''' shown as an information box rather than propagated.
    ''' </summary>
    Private Sub APDFToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles APDFToolStripMenuItem.Click

        Try

            Dim formI As New opcionesInformeGraficapdf
            formI.StartPosition = FormStartPosition.CenterScreen
            Me.AddOwnedForm(formI)
            formI.Show()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a colour index from 0 to 20 to a fixed known colour. Any other index leaves the Select
    ''' without a Return, so the function yields the default XColor value.
    ''' </summary>
    Public Function selecciona_colorBrush(ByVal colour As Integer) As PdfSharp.Drawing.XColor
        Select Case colour
            Case 0
                Return XColor.FromKnownColor(KnownColor.Black)
            Case 1
                Return XColor.FromKnownColor(KnownColor.DarkBlue)
            Case 2
                Return XColor.FromKnownColor(KnownColor.LightBlue)
            Case 3
                Return XColor.FromKnownColor(KnownColor.Magenta)
            Case 4
                Return XColor.FromKnownColor(KnownColor.Yellow)
            Case 5
                Return XColor.FromKnownColor(KnownColor.Green)
            Case 6
                Return XColor.FromKnownColor(KnownColor.Orange)
            Case 7
                Return XColor.FromKnownColor(KnownColor.Purple)
            Case 8
                Return XColor.FromKnownColor(KnownColor.Brown)
            Case 9
                Return XColor.FromKnownColor(KnownColor.DarkGreen)
            Case 10
                Return XColor.FromKnownColor(KnownColor.Gray)
            Case 11
                Return XColor.FromKnownColor(KnownColor.RosyBrown)
            Case 12
                Return XColor.FromKnownColor(KnownColor.Salmon)
            Case 13
                Return XColor.FromKnownColor(KnownColor.CadetBlue)
            Case 14
                Return XColor.FromKnownColor(KnownColor.SkyBlue)
            Case 15
                Return XColor.FromKnownColor(KnownColor.Aquamarine)
            Case 16
                Return XColor.FromKnownColor(KnownColor.Tan)
            Case 17
                Return XColor.FromKnownColor(KnownColor.Turquoise)
            Case 18
                Return XColor.FromKnownColor(KnownColor.YellowGreen)
            Case 19
                Return XColor.FromKnownColor(KnownColor.Chocolate)
            Case 20
                Return XColor.FromKnownColor(KnownColor.Bisque)
        End Select

    End Function

    ''' <summary>
    ''' Writes the analysis results for idproyecto in stages: one parameter row, one row per fitted
    ''' line in odtPuntoscalculados, one row per value in odtD_calculado, and one size row per entry
    ''' in odtDFormas. A stage runs only if every insert of the previous stage returned True. The
    ''' first failed insert ends its loop, and the method reports the failure with a message box and
    ''' returns normally.
    ''' </summary>
    Private Sub GuardadoDifusionYaguardadoAjutegrafica()

        Dim gu_bl_datos_Drr As Boolean = True
        Dim gu_bl_datos_recta_Drr As Boolean = True

        '''''''''''''''''difusion_parametros
        ' campo / datos / tipo
        ' experimento / parametro  (rb -> PGSE /PGSTE /DTSE /DTSTE)
        Dim gu_d_p_experimento As String
        ' The stored experiment name is the caption of the checked pulse-sequence radio button. If
        ' none is checked the exception aborts the whole save, and the caller's Catch restores the
        ' form state.
        If rbPGSE.Checked Then
            gu_d_p_experimento = rbPGSE.Text
        ElseIf rbSTEBPP.Checked Then
            gu_d_p_experimento = rbSTEBPP.Text
        ElseIf rbDTSE.Checked Then
            gu_d_p_experimento = rbDTSE.Text
        ElseIf rbDTSEBPP.Checked Then
            gu_d_p_experimento = rbDTSEBPP.Text
        Else
            Throw New InvalidOperationException("Selecciona una secuencia de pulsos antes de guardar la difusión.")
        End If
        Dim gu_d_p_gradiente As String
        If rbSeno.Checked Then
            gu_d_p_gradiente = rbSeno.Text
        ElseIf rbRec.Checked Then
            gu_d_p_gradiente = rbRec.Text
        ElseIf rb_smsq.Checked Then
            gu_d_p_gradiente = rb_smsq.Text
        Else
            Throw New InvalidOperationException("Selecciona una forma de gradiente antes de guardar la difusión.")
        End If
        ' The temperature pattern id is taken as already chosen elsewhere on the form; nothing
        ' here validates it.
        Dim gu_d_p_id_temperatura As Integer = id_patron_elegido 'generado por cb_f_temperatura
        Dim gu_d_p_tmuestra As Double
        ' RequireDiffusionSaveReady has already rejected unparsable or non-positive temperatures,
        ' so the 0 fallback only applies if the text changes between validation and this point.
        Try
            gu_d_p_tmuestra = CDbl(txtTemp_muestra.Text)
        Catch ex As Exception
            gu_d_p_tmuestra = 0
        End Try
        Dim gu_d_p_id_visco As Integer
        Try
            gu_d_p_id_visco = id_visco
        Catch ex As Exception
            gu_d_p_id_visco = 0
        End Try
        Dim gu_d_p_viscosidad As Double
        Try
            gu_d_p_viscosidad = CDbl(txtViscosidad.Text)
        Catch ex As Exception
            gu_d_p_viscosidad = 0
        End Try
        '''''''tipo de secuencia
        Dim gu_d_tw_secuencia As String
        ' When the Bruker menu option is checked, the fixed label "Bruker" is stored; otherwise
        ' the text of the custom sequence combo box is stored.
        If SecuenciaBrukerToolStripMenuItem.Checked = True Then
            gu_d_tw_secuencia = "Bruker"
        Else
            gu_d_tw_secuencia = tscbxMisecuencia.Text
        End If
        ' The parameter row gates everything else: if it fails, no lines, diffusion or size rows
        ' are written for this project.
        If guardadoDifusion.insetar_Difusion_parametros(idproyecto, _
                                gu_d_p_experimento, _
                                gu_d_p_gradiente, _
                                gu_d_p_id_temperatura, _
                                gu_d_p_tmuestra, _
                                gu_d_p_id_visco, _
                                gu_d_p_viscosidad, _
                                gu_d_tw_secuencia) = True Then

            ''''''''''''''''''''''''''''''''''''''''''''''' RECTAS
            For Each ddr As DataRow In odtPuntoscalculados.Rows
                ' Columns 0 to 6 and 8 to 9 of each fitted-line row are read by position; column 7
                ' is not stored (see the duty-cycle note below). Each unreadable cell falls back
                ' to an empty string or 0, so one bad cell does not drop the whole row.
                Dim gu_d_o_punto As String
                Try
                    gu_d_o_punto = CStr(ddr.Item(0))
                Catch ex As Exception
                    gu_d_o_punto = ""
                End Try

                Dim gu_d_o_pendiente As Double
                Try
                    gu_d_o_pendiente = CDbl(ddr.Item(1))
                Catch ex As Exception
                    gu_d_o_pendiente = 0
                End Try
                Dim gu_d_o_ordenada As Double
                Try
                    gu_d_o_ordenada = CDbl(ddr.Item(2))
                Catch ex As Exception
                    gu_d_o_ordenada = 0
                End Try
                Dim gu_d_o_constante As String
                Try
                    gu_d_o_constante = CStr(ddr.Item(3))
                Catch ex As Exception
                    gu_d_o_constante = ""
                End Try
                Dim gu_d_o_correlacion As String
                Try
                    gu_d_o_correlacion = CStr(ddr.Item(4))
                Catch ex As Exception
                    gu_d_o_correlacion = ""
                End Try
                Dim gu_d_o_tstudent As String
                Try
                    gu_d_o_tstudent = CStr(ddr.Item(5))
                Catch ex As Exception
                    gu_d_o_tstudent = ""
                End Try
                Dim gu_d_o_error_tstudent As String
                Try
                    gu_d_o_error_tstudent = CStr(ddr.Item(6))
                Catch ex As Exception
                    gu_d_o_error_tstudent = ""
                End Try
                ' No se indica el duty ------------------------------------------------
                ' por defecto el duty cycle esta desactivado

                Dim gu_d_o_delta_difusion As String
                Try
                    gu_d_o_delta_difusion = CStr(ddr.Item(8))
                Catch ex As Exception
                    gu_d_o_delta_difusion = ""
                End Try
                Dim gu_d_o_tipofit As String
                Try
                    gu_d_o_tipofit = CStr(ddr.Item(9))
                Catch ex As Exception
                    gu_d_o_tipofit = ""
                End Try

                ' The result is kept in gu_bl_datos_recta_Drr, which decides after the loop
                ' whether the diffusion stage runs.
                gu_bl_datos_recta_Drr = guardadoDifusion.insetar_Difusion_rectas(idproyecto, _
                                                                gu_d_o_punto, _
                                                                gu_d_o_pendiente, _
                                                                gu_d_o_ordenada, _
                                                                gu_d_o_constante, _
                                                                gu_d_o_correlacion, _
                                                                gu_d_o_tstudent, _
                                                                gu_d_o_error_tstudent, _
                                                                gu_d_o_delta_difusion, _
                                                                gu_d_o_tipofit)

                ' Stops at the first rejected line; the flag stays False and the later stages are
                ' skipped.
                If gu_bl_datos_recta_Drr = False Then
                    Exit For
                End If

            Next


            ' si se han insertado todas las rectas, se pasa a rellenar la difusion_difusion
            If gu_bl_datos_recta_Drr = True Then

                '''''''''''''''''''''''''''''''''''''''''''''''' DIFUSION
                For Each dr_dif As DataRow In odtD_calculado.Rows
                    ' A point label that cannot be read becomes Nothing and is passed on to the
                    ' insert as is.
                    Dim gu_d_d_punto As String
                    Try
                        gu_d_d_punto = CStr(dr_dif.Item(0))
                    Catch ex As Exception
                        gu_d_d_punto = Nothing
                    End Try
                    'Buscar el valor de difusion y su inverso redondeado
                    Dim gu_d_d_D As Double
                    Try
                        ' Format turns the value into text rounded to five decimals, and the
                        ' assignment converts it back to Double. For example, 2.345678 is stored
                        ' as 2.34568.
                        gu_d_d_D = Format(dr_dif.Item(1), "##,#####0.00000")
                    Catch ex As Exception
                        gu_d_d_D = 0
                    End Try
                    Dim gu_d_d_invD As Double
                    Try
                        gu_d_d_invD = Format(dr_dif.Item(2), "##,#####0.00000")
                    Catch ex As Exception
                        gu_d_d_invD = 0
                    End Try
                    Dim gu_d_d_factorC As Double
                    Try


                        ' The shape factor is found by comparing the first two space-separated
                        ' tokens of each odtDFormas label with the diffusion point label; a label
                        ' "A B C" is compared as "A B". When several rows match, the last one
                        ' wins. A label with fewer than two tokens throws, which sets the factor
                        ' to 0 even if an earlier row matched.
                        For Each v_m As DataRow In odtDFormas.Rows
                            Dim punto() As String = CStr(v_m.Item(0)).Split(CChar(" "))
                            If gu_d_d_punto = punto(0) & " " & punto(1) Then
                                Dim resultadoRedondeado As Double = Format(v_m.Item(5), "##,#####0.00000")
                                gu_d_d_factorC = v_m.Item(5)
                            End If
                        Next
                    Catch ex As Exception
                        gu_d_d_factorC = 0
                    End Try

                    ' Inserts one diffusion row; a False result stops the loop and prevents the
                    ' size stage from running.
                    gu_bl_datos_Drr = guardadoDifusion.insetar_Difusion_difusion(idproyecto, _
                                                                gu_d_d_punto, _
                                                                gu_d_d_D, _
                                                                gu_d_d_invD, _
                                                                gu_d_d_factorC)

                    If gu_bl_datos_Drr = False Then
                        Exit For
                    End If
                Next

                'si se han insertado todos los datos de difusion, se pasa a rellenar la tabla tamaño_einstein
                If gu_bl_datos_Drr = True Then
                    ' Builds one size row per shape entry. Column 5 is the friction value fed to
                    ' the Einstein, cylinder and ellipsoid helpers, and column 2 is the Stokes
                    ' value, rounded to two decimals.
                    For Each dr_dif As DataRow In odtDFormas.Rows
                        Dim gu_d_er_punto As String
                        Try
                            gu_d_er_punto = CStr(dr_dif.Item(0))
                        Catch ex As Exception
                            gu_d_er_punto = Nothing
                        End Try
                        Dim gu_d_er_radio_einstein As Double
                        Try
                            ' calcularradioatomico_guardar already returns 0 on its own errors;
                            ' this Catch covers failures in the conversion of the cell or of the
                            ' formatted text.
                            gu_d_er_radio_einstein = Format(calcularradioatomico_guardar(dr_dif.Item(5)), "##,##0.00")
                        Catch
                            gu_d_er_radio_einstein = 0
                        End Try
                        Dim gu_d_er_dstokes As Double
                        Try
                            gu_d_er_dstokes = Format(dr_dif.Item(2), "##,##0.00")
                        Catch
                            gu_d_er_dstokes = 0
                        End Try
                        Dim gu_d_er_r0_cil As Double
                        Dim gu_d_er_r1_cil As Double
                        Dim gu_d_er_p As Double
                        Try
                            ' The helper returns its three results through ByRef arguments, which
                            ' are then rounded to two decimals. It writes them only when
                            ' bl_factorP is set, and it swallows its own exceptions.
                            Call calcularradiocilindro_guardar(dr_dif.Item(5), gu_d_er_r0_cil, gu_d_er_r1_cil, gu_d_er_p)
                            gu_d_er_r0_cil = Format(gu_d_er_r0_cil, "##,##0.00")
                            gu_d_er_r1_cil = Format(gu_d_er_r1_cil, "##,##0.00")
                            gu_d_er_p = Format(gu_d_er_p, "##,##0.00")
                        Catch ex As Exception

                        End Try

                        Dim gu_d_er_a0_elip As Double
                        Dim gu_d_er_a1_elip As Double
                        Dim gu_d_er_a2_elip As Double
                        Try
                            ' Works the same way as the cylinder call: three ByRef results, each
                            ' rounded to two decimals, and a failure leaves the values unrounded
                            ' or unset.
                            Call calcularradioelipsoide_guardar(dr_dif.Item(5), gu_d_er_a0_elip, gu_d_er_a1_elip, gu_d_er_a2_elip)
                            gu_d_er_a0_elip = Format(gu_d_er_a0_elip, "##,##0.00")
                            gu_d_er_a1_elip = Format(gu_d_er_a1_elip, "##,##0.00")
                            gu_d_er_a2_elip = Format(gu_d_er_a2_elip, "##,##0.00")
                        Catch ex As Exception

                        End Try

                        Dim gu_d_er_r0_esf As Double
                        Dim gu_d_er_k0_esf As Double
                        Try
                            ' The text is made comma-decimal and then parsed as es-ES, so both
                            ' "2.5" and "2,5" read as 2.5. The same value from txtP (and from txtQ
                            ' below) is written into every size row.
                            gu_d_er_r0_esf = System.Convert.ToDouble(txtP.Text.Replace(".", ","), _
                                                                        System.Globalization.CultureInfo _
                                                                        .CreateSpecificCulture("es-ES"))

                        Catch ex As Exception
                        End Try
                        Try
                            gu_d_er_k0_esf = System.Convert.ToDouble(txtQ.Text.Replace(".", ","), _
                                                                        System.Globalization.CultureInfo _
                                                                        .CreateSpecificCulture("es-ES"))
                        Catch ex As Exception
                        End Try

                        ' Unlike the earlier stages, a rejected size row ends the loop without
                        ' showing a message.
                        If guardadoDifusion.insetar_Difusion_tamaño_einstein(idproyecto, _
                                                       gu_d_er_punto, _
                                                       gu_d_er_radio_einstein, _
                                                       gu_d_er_r0_cil, _
                                                       gu_d_er_r0_esf, _
                                                       gu_d_er_r1_cil, _
                                                       gu_d_er_p, _
                                                       gu_d_er_a0_elip, _
                                                       gu_d_er_k0_esf, _
                                                       gu_d_er_a1_elip, _
                                                       gu_d_er_a2_elip) = False Then
                            Exit For
                        End If
                    Next
                Else
                    ' Reached when a diffusion row failed to insert.
                    MessageBox.Show("Error con la base de datos local", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                ' Reached when a fitted-line row failed to insert.
                MessageBox.Show("Error con la base de datos local", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            ' Reached when the parameter row failed to insert.
            MessageBox.Show("Error con la base de datos local", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing file instead of throwing, so the caller can check both
    ''' spectrum files before it creates any project row.
    ''' </summary>
    Private Function ReadBinaryFile(ByVal fileName As String) As Byte()

        If Not System.IO.File.Exists(fileName) Then
            Return Nothing
        End If

        Return System.IO.File.ReadAllBytes(fileName)

    End Function

    ''' <summary>
    ''' Creates the project record together with its processed spectrum, then one point row per
    ''' entry in odt_puntos, then the raw data rows used to fit each point. The ids and labels of
    ''' the new points are kept on the form for the rest of the save.
    ''' </summary>
    Private Sub GuardadoDifusionAjusteGrafica()

        If odt_puntos.Rows.Count = 0 Then Throw New InvalidOperationException("No hay rectas ajustadas para guardar.")
        Dim saveScope As LegacyProjectStore.ProjectSaveScope = LegacyProjectStore.ActiveSave
        ' The experiment folder is the second space-separated token of the first folder entry. For
        ' example, "exp 12" gives "12", and the files are then read from direccion\12\pdata\1\1r
        ' and procs.
        Dim experimentoSeleccionado As String = Me.carpetaexperimetos.Item(CStr(PrimerItem_carpetaexperimentos)).Carpeta.Split(" ")(1)
        Dim frf1Ref = ReadBinaryFile(System.IO.Path.Combine(Me.direccion, experimentoSeleccionado, "pdata", "1", "1r"))
        Dim procs = ReadBinaryFile(System.IO.Path.Combine(Me.direccion, experimentoSeleccionado, "pdata", "1", "procs"))
        If frf1Ref Is Nothing OrElse procs Is Nothing Then
            Throw New System.IO.FileNotFoundException("No se encuentran el espectro y sus parámetros originales. El proyecto no se ha guardado parcialmente.")
        End If
        ' Inserted only after both files were read, so a missing spectrum aborts the save before
        ' any project row exists. idProyecto_guardado mirrors the new id so later saves can reuse
        ' it.
        Me.idproyecto = saveScope.InsertProject(Me.nombre_proyecto, Me.direccion, Me.nombre_real, Now, frf1Ref, procs)

        Me.idProyecto_guardado = idproyecto
        ' The two arrays run in parallel, indexed like odt_puntos: the database ids returned by
        ' InsertPoint, and the point labels from column 0.
        Dim ArrayPunto(odt_puntos.Rows.Count - 1) As Integer
        Dim punto(odt_puntos.Rows.Count - 1) As String
        'Se insertan los puntos sobre los que se va a calcular la difusion
        For i As Integer = 0 To odt_puntos.Rows.Count - 1
            Dim datosPuntos As DataRow = odt_puntos.Rows(i)
            ' Copies columns 0 to 8 of the point row. Column 1 is then converted to Double using
            ' es-ES, so a comma-decimal text such as "3,25" is stored as 3.25.
            Dim fila(8) As Object
            For index = 0 To 8
                fila(index) = datosPuntos.Item(index)
            Next
            fila(1) = System.Convert.ToDouble(datosPuntos.Item(1), _
        System.Globalization.CultureInfo _
            .CreateSpecificCulture("es-ES"))
            ArrayPunto(i) = saveScope.InsertPoint(Me.idproyecto, fila)
            punto(i) = Convert.ToString(datosPuntos.Item(0))
            'para cada punto, se guardan los valores experimentales con los que se ha hallado
            'los ajustes gráficos. es decir, los array de con los que se ha calculado la recta
            Dim puntoActual As Integer = Int32.Parse( _
                                           punto( _
                                           i _
                                           ).Split(CChar(" "))(1).Split(CChar("@"))(0), _
                                           System.Globalization.CultureInfo.InvariantCulture _
                                               ) - 1
            For Each dato As DataRow In odt_datos.Rows
                Dim puntoEnTablaDatos As Integer = Convert.ToInt32(dato(0))
                If (puntoEnTablaDatos = puntoActual) Then
                    ' Column 7 works as an include flag: only flagged data rows are stored, with
                    ' columns 1 to 6 and 8 to 10, attached to the new point id.
                    If Convert.ToBoolean(dato(7)) Then
                        saveScope.InsertData(idproyecto, ArrayPunto(i), New Object() {dato(1), dato(2), dato(3), dato(4), dato(5), dato(6), dato(8), dato(9), dato(10)})
                    End If
                End If
            Next
        Next

        ' Pasar los arrays al almacenamiento temporal para ser usados por el resto 
        ' de la funcion de guardado y del mismo guardado en la BD
        Me.cantidadPuntos = ArrayPunto
        ' Kept for the rest of the save; if a later step throws, the click handler puts back the
        ' previous arrays.
        Me.cantidadPuntosIdentificacion = punto
    End Sub

    ''' <summary>
    ''' Runs the whole save as one unit. A flag and the disabled button block re-entry, the chart
    ''' timers are paused, and every form field the save changes is recorded so that a failure
    ''' leaves the form as it was before the click.
    ''' </summary>
    Private Sub GuardarToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GuardarToolStripButton.Click

        If scientificSaveInProgress Then Return

        scientificSaveInProgress = True
        Me.GuardarToolStripButton.Enabled = False

        ' These selections are put back in Finally, whatever the snapshot restores or the save
        ' steps do to them.
        Dim calculateSelection = bl_Calcular_D
        Dim formatSelection = bl_cbxD_formatamaño
        Dim chartOneTimerWasEnabled = Me.Timer1.Enabled
        Dim chartTwoTimerWasEnabled = Me.Timer2.Enabled
        Me.Timer1.Stop()
        Me.Timer2.Stop()

        ' Recorded so the Catch can undo the ids and saved-state flag that
        ' GuardadoDifusionAjusteGrafica overwrites.
        Dim previousProjectId = Me.idproyecto
        Dim previousSavedProjectId = Me.idProyecto_guardado
        Dim previousFitWasSaved = Me.bl_AjusteGrafica_guardado
        Dim previousSavedIds = Me.cantidadPuntos
        Dim previousSavedLabels = Me.cantidadPuntosIdentificacion
        Dim snapshotJson As String = Nothing

        Try
            ' The snapshot is taken before validation and restored right after it, so whatever the
            ' Validating handlers change, the form again matches the captured state that is stored
            ' later.
            snapshotJson = AnalysisSnapshotStore.Capture(Me)
            If Not ValidateChildren() Then Throw New InvalidOperationException("Revisa los valores antes de guardar la difusion.")
            AnalysisSnapshotStore.RestoreCurrent(Me, snapshotJson)
            RequireDiffusionSaveReady()

            ' Every database write of this save goes through this one scope, and Commit is reached
            ' only if all the steps before it succeeded.
            Using saveScope = LegacyProjectStore.BeginSave(id_usuario)
                ' A first save inserts the project and its points. Later saves reuse the stored
                ' project id and require that it belongs to the current user.
                If Not Me.bl_AjusteGrafica_guardado Then
                    GuardadoDifusionAjusteGrafica()
                Else
                    If Me.idproyecto <= 0 Then Me.idproyecto = Me.idProyecto_guardado
                    saveScope.RequireOwnedProject(Me.idproyecto)
                End If

                ' Earlier diffusion results for the project are cleared before being rewritten, so
                ' saving again does not add a second set of rows.
                saveScope.ClearDiffusionResults(Me.idproyecto)
                GuardadoDifusionYaguardadoAjutegrafica()
                ' Restored again after storing the snapshot because the cylinder helper rewrites
                ' txtP.Text during the results stage.
                saveScope.SaveAnalysisSnapshot(Me.idproyecto, snapshotJson)
                AnalysisSnapshotStore.RestoreCurrent(Me, snapshotJson)
                saveScope.Commit()
            End Using

            ' Set only after Commit, so a failed first save inserts the project again on the next
            ' attempt.
            Me.bl_AjusteGrafica_guardado = True
        Catch ex As Exception
            ' Restore errors are only traced, so the original exception is still the one reported.
            If snapshotJson IsNot Nothing Then
                Try
                    AnalysisSnapshotStore.RestoreCurrent(Me, snapshotJson)
                Catch restoreEx As Exception
                    Trace.TraceError(restoreEx.ToString())
                End Try
            End If
            Me.idproyecto = previousProjectId
            Me.idProyecto_guardado = previousSavedProjectId
            Me.bl_AjusteGrafica_guardado = previousFitWasSaved
            Me.cantidadPuntos = previousSavedIds
            Me.cantidadPuntosIdentificacion = previousSavedLabels
            LegacyEnvironment.ReportError(ex)
        Finally
            ' Runs on success and on failure: puts the selections and timer states back, clears
            ' the re-entry flag and re-enables the button.
            Me.bl_Calcular_D = calculateSelection
            Me.bl_cbxD_formatamaño = formatSelection
            Me.Timer1.Enabled = chartOneTimerWasEnabled
            Me.Timer2.Enabled = chartTwoTimerWasEnabled
            Me.scientificSaveInProgress = False
            Me.GuardarToolStripButton.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Throws with a user-facing reason unless there are points and computed diffusion values,
    ''' every point's signal can be fitted, viscosity and temperature parse as positive finite
    ''' numbers, and every diffusion row has positive finite values in columns 1 and 2.
    ''' </summary>
    Friend Sub RequireDiffusionSaveReady()
        If Me.odt_puntos.Rows.Count = 0 OrElse Me.odtD_calculado.Rows.Count = 0 Then
            Throw New InvalidOperationException("Calcula y revisa la difusión antes de guardar.")
        End If

        For Each row As DataRow In Me.odt_puntos.Rows
            Dim pointIndex = Integer.Parse(Convert.ToString(row(0), Globalization.CultureInfo.InvariantCulture).Split(Chr(32))(1).Split(Chr(64))(0), Globalization.CultureInfo.InvariantCulture) - 1
            Dim reason As String = Nothing
            ' The helper fills reason when it refuses, and that text becomes the exception
            ' message.
            If Not LegacyAnalysisSafety.CanFitSignal(odt_datos, pointIndex, reason) Then
                Throw New InvalidOperationException(reason)
            End If
        Next

        ' Both values are parsed in the current culture with thousands separators allowed; zero,
        ' negative, infinite and NaN values are all rejected.
        For Each valueText In {txtViscosidad.Text, txtTemp_muestra.Text}
            Dim value As Double
            If Not Double.TryParse(valueText, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, value) _
                OrElse Not LegacyAnalysisSafety.IsFinite(value) OrElse value <= 0 Then
                Throw New InvalidOperationException("Revisa la viscosidad y la temperatura antes de guardar.")
            End If
        Next

        ' Columns 1 and 2 hold the diffusion value and the second stored value (inverse D or
        ' factor); both must be present, finite and positive.
        For Each row As DataRow In Me.odtD_calculado.Rows
            For valueIndex = 1 To 2
                If row.IsNull(valueIndex) Then Throw New InvalidOperationException("La difusión calculada está incompleta.")
                Dim value = Convert.ToDouble(row(valueIndex), Globalization.CultureInfo.CurrentCulture)
                If Not LegacyAnalysisSafety.IsFinite(value) OrElse value <= 0 Then
                    Throw New InvalidOperationException("La difusión y su factor deben ser positivos y finitos.")
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' radius = friccion / (factorC * PI * viscosity) * 1e10. For example, with factorC 6,
    ''' viscosity 0.001 and friccion 1.885e-12, the denominator is about 0.01885, the quotient is
    ''' 1e-10, and the result is 1.0. Any exception, such as unparsable viscosity text, returns 0.
    ''' </summary>
    Private Function calcularradioatomico_guardar(ByVal friccion As Double) As Double

        Try
            Dim radio As Double = friccion / (factorC * Math.PI * CDbl(txtViscosidad.Text)) * Math.Pow(10, 10)
            Return radio
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Derives cylinder dimensions from the friction value and the axial ratio p in txtP. Results
    ''' go out through Ro, a and b, and only when bl_factorP is set; otherwise the arguments are
    ''' left untouched. Exceptions are swallowed, so the outputs keep whatever had been assigned
    ''' before the error.
    ''' </summary>
    Private Sub calcularradiocilindro_guardar(ByVal friccion As Double, ByRef Ro As Double, ByRef a As Double, ByRef b As Double)
        Try
            'PRECAUCION !!!   Comparar la p obtenida con la medida usando técnicas de imágenes
            'cilindro
            ' -- para evitar problemas de comas y puntos en las cifras decimales, se introduce la coma (,)
            If Me.bl_factorP = True Then
                Dim res_ch As Double
                If IsDBNull(friccion) = True Then
                    friccion = 0
                    Ro = 0
                    a = 0
                    b = 0
                Else
                    ' Normalizes txtP in place: the value is parsed as es-ES and written back as
                    ' text in the current culture, so the CDbl calls below read it consistently.
                    Me.txtP.Text = System.Convert.ToDouble(Me.txtP.Text.Replace(".", ","), _
                                                        System.Globalization.CultureInfo _
                                                            .CreateSpecificCulture("es-ES"))
                    ' Qf2 = 0.312 + 0.565/p + 0.1/p^2 and res_ch = (2p^2/3)^(1/3) / (ln p + Qf2).
                    ' For p = 2, Qf2 = 0.6195, the cube root is 1.3867, ln 2 = 0.6931, and res_ch
                    ' is about 1.0565.
                    Dim Qf2 As Double = 0.312 + 0.565 / CDbl(Me.txtP.Text) + 0.1 / (CDbl(Me.txtP.Text) ^ 2)
                    res_ch = (2 * (CDbl(Me.txtP.Text) ^ 2) / 3) ^ (1 / 3)
                    res_ch = res_ch / (Math.Log(CDbl(Me.txtP.Text)) + Qf2)
                    ' Ro uses the same radius formula as calcularradioatomico_guardar, divided by
                    ' res_ch.
                    Ro = friccion / (res_ch * factorC * Math.PI * CDbl(txtViscosidad.Text)) * Math.Pow(10, 10)
                    ' b = (2*Ro^3/(3p))^(1/3) and a = p*b. For Ro = 1 and p = 2, b is about 0.6934
                    ' and a is about 1.3867.
                    b = (2 * (Ro ^ 3) / (3 * CDbl(txtP.Text))) ^ (1 / 3)
                    a = (CDbl(txtP.Text) * b)

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
