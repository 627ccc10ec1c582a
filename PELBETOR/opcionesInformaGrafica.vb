''' <summary>
''' Dialog where the user picks which identifying details go into an Excel export of the owning
''' ajusteGrafica form. Accept passes the five checkbox states to the owner's imprimir_Excel and
''' then closes. Back closes without exporting. Two checkboxes only apply when a parent box is
''' checked, and unchecking the parent clears them. Two timers fade the form in and out, and a
''' finished fade-out either closes or exports, depending on the volver flag.
''' </summary>
Public Class opcionesInformaGrafica

    ''' <summary>
    ''' Set only by Back, so that the end of a fade-out closes the form instead of exporting.
    ''' </summary>
    Dim volver As Boolean = False
    Dim aceptar As Boolean = False
    Dim datosIdentificacionOrganziacion As Boolean
    Dim logotipo As Boolean
    Dim NombreUsuario As Boolean
    Dim email As Boolean
    Dim telefono As Boolean

    Private Sub btnVolver_Click(sender As System.Object, e As System.EventArgs) Handles btnVolver.Click
        volver = True
        Me.Close()
    End Sub

    Private Sub opcionesInformaGrafica_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Timer1.Stop()
        Timer2.Stop()
        Me.Opacity = 1
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' From 0, steps of 0.4 give 0.4, then 0.8, then a value above 1 that Opacity holds at 1,
        ' which ends the fade-in.
        Me.Opacity = Me.Opacity + 0.4
        If Me.Opacity = 1 Then
            Timer1.Enabled = False
            Timer1.Stop()
        End If
    End Sub

    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick

        Me.Opacity = Me.Opacity - 0.4
        If Me.Opacity = 0 Then
            Timer2.Enabled = False
            Timer2.Stop()


            If volver Then
                Me.Close()
            Else

                ' Owner must be an ajusteGrafica, or DirectCast throws.
                Dim principal As ajusteGrafica = DirectCast(Me.Owner, ajusteGrafica)


                ' The telephone flag comes before the email flag, unlike the checkbox layout.
                principal.imprimir_Excel(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked)

                Me.Close()

            End If


        End If
    End Sub


    ''' <summary>
    ''' The logo option depends on the organisation data, so unchecking that box also clears the
    ''' logo.
    ''' </summary>
    Private Sub chkDatosGrInvestigacion_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDatosGrInvestigacion.CheckedChanged
        If chkDatosGrInvestigacion.Checked Then
            Me.chkLogotipo.Enabled = True
        Else
            Me.chkLogotipo.Enabled = False
            Me.chkLogotipo.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Disabling these boxes also clears them, so their Checked state does not reach the report.
    ''' </summary>
    Private Sub chkNombre_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNombre.CheckedChanged
        If Me.chkNombre.Checked Then
            Me.chkTelefono.Enabled = True
            Me.chkeMail.Enabled = True
        Else
            Me.chkTelefono.Enabled = False
            Me.chkeMail.Enabled = False
            Me.chkTelefono.Checked = False
            Me.chkeMail.Checked = False
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As System.Object, e As System.EventArgs) Handles btnAceptar.Click

        ' Exports straight away with no fade, using the same argument order as the fade-out path.
        Dim principal As ajusteGrafica = DirectCast(Me.Owner, ajusteGrafica)

        principal.imprimir_Excel(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked)

        Me.Close()
    End Sub

End Class
