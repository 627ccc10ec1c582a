''' <summary>
''' Dialog that gathers options for a PDF report of a graph and hands them to the owning form's
''' Imprimir_PFD: with an ajusteGrafica owner it passes the header flags plus title, subject and
''' keywords, and with any other owner it casts to parámetrosDifusion and adds eight flags choosing
''' which plot elements to include. CheckedChanged handlers keep dependent options consistent:
''' identification data gates the logo, the name gates phone and email, and points gate the
''' regression line. Accept calls the owner directly and closes. Timer2_Tick is a fade-out path
''' that, on reaching zero opacity, either just closes when volver is set or prints first.
''' </summary>
Public Class opcionesInformeGraficapdf
    ''' <summary>
    ''' Set only by the back button; Timer2_Tick reads it to decide whether to close without
    ''' producing the report.
    ''' </summary>
    Dim volver As Boolean = False
    Dim aceptar As Boolean = False
    Dim datosIdentificacionOrganziacion As Boolean
    Dim logotipo As Boolean
    Dim NombreUsuario As Boolean
    Dim email As Boolean
    Dim telefono As Boolean

    Private Sub btnVolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVolver.Click
        volver = True
        Me.Close()
    End Sub

    Private Sub opcionesInformaGrafica_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both fade timers are stopped and opacity forced to 1, so the dialog appears fully
        ' visible at once.
        Timer1.Stop()
        Timer2.Stop()
        Me.Opacity = 1
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Windows Forms clamps Opacity to 0..1, so from 0 the steps are 0.4, 0.8, then 1.2 clamped
        ' to exactly 1, and the equality test succeeds on the third tick.
        Me.Opacity += 0.4
        If Me.Opacity = 1 Then
            Timer1.Enabled = False
            Timer1.Stop()
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Likewise from 1 the steps are 0.6, about 0.2, then a negative value clamped to exactly
        ' 0, so the test succeeds on the third tick.
        Me.Opacity -= 0.4
        If Me.Opacity = 0 Then
            Timer2.Enabled = False
            Timer2.Stop()
            If volver Then
                Me.Close()
            Else
                ' The owner is the fit window (ajusteGrafica) or a parámetrosDifusion. Arguments
                ' must follow each Imprimir_PFD's parameter order.
                If TypeOf Me.Owner Is ajusteGrafica Then
                    ' Arguments, in order: identification data, logo, name, phone, email, title,
                    ' subject, keywords.
                    DirectCast(Me.Owner, ajusteGrafica).Imprimir_PFD(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text)
                Else
                ' Same eight leading arguments, then the plot-element flags in the order this
                ' Imprimir_PFD expects.
                DirectCast(Me.Owner, parámetrosDifusion).Imprimir_PFD(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, _
                                                          chkNombre.Checked, chkTelefono.Checked, _
                                                          chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text, _
                                                          chkCExperimento.Checked, chkGRegresion.Checked, chkPuntos.Checked, _
                                                          chkMuestra.Checked, chkPatrón.Checked, chkFViscos.Checked, _
                                                          chkDifusion.Checked, chkFTamaño.Checked)
                End If
                Me.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The logo option only applies with identification data. Disabling also clears it, so it is
    ''' not passed on.
    ''' </summary>
    Private Sub chkDatosGrInvestigacion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDatosGrInvestigacion.CheckedChanged
        If chkDatosGrInvestigacion.Checked Then
            chkLogotipo.Enabled = True
        Else
            chkLogotipo.Enabled = False
            chkLogotipo.Checked = False
        End If
    End Sub

    Private Sub chkNombre_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNombre.CheckedChanged
        ' Phone and email only make sense with the name; clearing them here keeps them from being
        ' passed as True while disabled.
        If chkNombre.Checked Then
            chkTelefono.Enabled = True
            chkeMail.Enabled = True
        Else
            chkTelefono.Enabled = False
            chkeMail.Enabled = False
            chkTelefono.Checked = False
            chkeMail.Checked = False
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Same owners. The report is produced before the dialog closes.
        If TypeOf Me.Owner Is ajusteGrafica Then
            DirectCast(Me.Owner, ajusteGrafica).Imprimir_PFD(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text)
        Else
        DirectCast(Me.Owner, parámetrosDifusion).Imprimir_PFD(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, _
                                                          chkNombre.Checked, chkTelefono.Checked, _
                                                          chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text, _
                                                          chkCExperimento.Checked, chkGRegresion.Checked, chkPuntos.Checked, _
                                                          chkMuestra.Checked, chkPatrón.Checked, chkFViscos.Checked, _
                                                          chkDifusion.Checked, chkFTamaño.Checked)
        End If
        Me.Close()
    End Sub

    Private Sub chkPuntos_CheckedChanged(sender As Object, e As EventArgs) Handles chkPuntos.CheckedChanged
        ' Unlike the other handlers, disabling leaves chkGRegresion's checked state as it is, and
        ' that state is still what Imprimir_PFD receives.
        If chkPuntos.Checked Then
            chkGRegresion.Enabled = True
        Else
            chkGRegresion.Enabled = False
        End If
    End Sub
End Class
