''' <summary>
''' Collects choices for a diffusion report sent to Excel: which identification data, contact
''' details and charts to include, plus a title, subject and keywords. Some checkboxes enable
''' dependent ones and clear them when turned off, so a disabled option is never passed as checked.
''' Accepting hands every selection to the owning parámetrosDifusion form's Imprimir_EXCEL and
''' closes. Two timers can fade the form in or out, and the field volver tells the fade-out tick
''' whether to close without printing.
''' </summary>
Public Class opcionesInformeDifusion
    Dim volver As Boolean = False
    Dim aceptar As Boolean = False
    Dim datosIdentificacionOrganziacion As Boolean
    Dim logotipo As Boolean
    Dim NombreUsuario As Boolean
    Dim email As Boolean
    Dim telefono As Boolean

    Private Sub btnVolver_Click(sender As Object, e As EventArgs) Handles btnVolver.Click

        volver = True
        Me.Close()

    End Sub

    Private Sub opcionesInformaGrafica_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Fading is disabled at load, so the form appears fully opaque at once.
        Timer1.Stop()
        Timer2.Stop()
        Me.Opacity = 1
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The steps of 0.4 go 0.4, 0.8, 1.2, and the form clamps opacity to 1, so the equality
        ' test is reached.
        Me.Opacity = Me.Opacity + 0.4
        If Me.Opacity = 1 Then
            Timer1.Enabled = False
            Timer1.Stop()
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick

        ' From 1 the steps go 0.6, 0.2, -0.2, which the form clamps to 0.
        Me.Opacity = Me.Opacity - 0.4
        If Me.Opacity = 0 Then
            Timer2.Enabled = False
            Timer2.Stop()
            If volver = True Then
                Me.Close()
                Exit Sub
            End If
            ' Requires the form to have been shown with a parámetrosDifusion as its owner.
            Dim ParentForm As parámetrosDifusion = Me.Owner
            ParentForm.Imprimir_EXCEL(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text, chkCExperimento.Checked, chkGRegresion.Checked, chkPuntos.Checked, chkMuestra.Checked, chkPatrón.Checked, chkFViscos.Checked, chkDifusion.Checked, chkFTamaño.Checked)
            Me.Close()
        End If
    End Sub

    Private Sub chkDatosGrInvestigacion_CheckedChanged(sender As Object, e As EventArgs) Handles chkDatosGrInvestigacion.CheckedChanged

        If chkDatosGrInvestigacion.Checked = True Then
            chkLogotipo.Enabled = True
        Else
            chkLogotipo.Enabled = False
            chkLogotipo.Checked = False
        End If
    End Sub

    Private Sub chkNombre_CheckedChanged(sender As Object, e As EventArgs) Handles chkNombre.CheckedChanged

        If chkNombre.Checked = True Then
            chkTelefono.Enabled = True
            chkeMail.Enabled = True
        Else
            chkTelefono.Enabled = False
            chkeMail.Enabled = False
            chkTelefono.Checked = False
            chkeMail.Checked = False
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim ParentForm As parámetrosDifusion = Me.Owner
        ' Arguments are positional, so their order must match the owner's parameter list.
        ParentForm.Imprimir_EXCEL(chkDatosGrInvestigacion.Checked, chkLogotipo.Checked, chkNombre.Checked, chkTelefono.Checked, chkeMail.Checked, txtTitulo.Text, txtAsunto.Text, txtKeywords.Text, chkCExperimento.Checked, chkGRegresion.Checked, chkPuntos.Checked, chkMuestra.Checked, chkPatrón.Checked, chkFViscos.Checked, chkDifusion.Checked, chkFTamaño.Checked)
        Me.Close()

    End Sub

    Private Sub chkPuntos_CheckedChanged(sender As Object, e As EventArgs) Handles chkPuntos.CheckedChanged

        If chkPuntos.Checked = True Then
            chkGRegresion.Enabled = True
        Else
            ' The regression graph depends on the points graph.
            chkGRegresion.Enabled = False
            chkGRegresion.Checked = False
        End If
    End Sub

End Class
