' Supports a diffusion-parameters form by turning a friction value and the shape ratio typed in
' txtQ into an ellipsoid's equivalent radius Ro and semi-axes a and b. It also relabels the form's
' controls from a language table loaded through moduloBBDD, and opens the external wpfPopPup.exe
' near the pointer. The pointer handlers share x_trial and y_trial: each MouseMove stores the
' cursor position relative to the item under it, and the matching Click reads that pair,
' overwrites it with an offset position and passes it to the popup. A click therefore depends on a
' MouseMove having run first. Two read-only properties and a checked tab-selection method give
' other code the workspace panel and the tab control.
Imports System.IO

Partial Public Class parámetrosDifusion
    Inherits PELBETOR.StudioForm

    ''' <summary>
    ''' Both branches compute Ro = friccion / (cf · factorC · π · viscosity) · 10^10; only the shape
    ''' factor cf and the exponent used to derive a depend on Q. If reading txtQ or txtViscosidad
    ''' throws, for example on a non-numeric entry, the Catch swallows it and the ByRef outputs keep
    ''' the values the caller passed in.
    ''' </summary>
    Private Sub calcularradioelipsoide_guardar(ByVal friccion As Double, ByRef Ro As Double, ByRef a As Double, ByRef b As Double)
        Try

            ' When bl_factorQ is False none of Ro, a or b is assigned, so the caller sees its own
            ' values unchanged.
            If bl_factorQ = True Then

                If IsDBNull(friccion) Then

                    friccion = 0
                    Ro = 0
                    a = 0
                    b = 0


                ElseIf CDbl(txtQ.Text) >= 1 Then

                    ' Q >= 1 branch: cf = √(Q²−1) / (Q^(2/3)·atan√(Q²−1)). For Q = 2: √3 ≈ 1.732,
                    ' atan ≈ 1.047 and 2^(2/3) ≈ 1.587, so cf ≈ 1.042. At Q = 1 exactly, cf takes the
                    ' sphere's value 1.
                    Dim cf As Double = ChenIteration.EllipsoidShapeFactor(CDbl(txtQ.Text))


                    ' Divides the friction by cf, factorC, π and the viscosity from txtViscosidad,
                    ' then multiplies by 10^10. A zero viscosity gives an infinite or NaN Ro
                    ' rather than an exception, because the arithmetic is Double.
                    Ro = friccion / (cf * factorC * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10)
                    ' For Q ≥ 1, a = Ro / Q^(1/3) and b = Q·a. With Q = 2, Q^(1/3) ≈ 1.26, so a ≈
                    ' 0.794·Ro and b ≈ 1.587·Ro. At Q = 1 both a and b equal Ro.
                    a = Ro / (CDbl(txtQ.Text) ^ (1 / 3))
                    b = CDbl(txtQ.Text) * a

                Else

                    Dim cf As Double
                    ' Q < 1 branch: cf = √(1−Q²) / (Q^(2/3)·ln((1+√(1−Q²))/Q)). For Q = 0.5: √0.75
                    ' ≈ 0.866, ln(1.866/0.5) = ln 3.732 ≈ 1.317 and 0.5^(2/3) ≈ 0.630, so cf ≈
                    ' 0.866 / 0.830 ≈ 1.043.
                    cf = Math.Sqrt(1 - (CDbl(txtQ.Text) ^ 2))
                    ' Q = 0 makes the logarithm infinite and Q^(2/3) zero, so cf becomes NaN and
                    ' so do Ro, a and b. A negative Q also gives NaN through Math.Pow or
                    ' Math.Sqrt. Neither case raises an exception, so the Catch never sees them.
                    cf = cf / ((CDbl(txtQ.Text) ^ (2 / 3)) * (Math.Log((1 + Math.Sqrt((1 - (CDbl(txtQ.Text) ^ 2)))) / CDbl(txtQ.Text))))


                    Ro = friccion / (cf * factorC * Math.PI * CDbl(txtViscosidad.Text)) * (10 ^ 10)
                    ' Here a = Ro / Q^(2/3) and b = Q·a. With Q = 0.5, a ≈ Ro / 0.630 ≈ 1.587·Ro
                    ' and b ≈ 0.794·Ro, so b is the shorter axis in this branch.
                    a = Ro / (CDbl(txtQ.Text) ^ (2 / 3))
                    b = CDbl(txtQ.Text) * a

                End If

            End If

        Catch ex As Exception

        End Try
    End Sub


#Region "'---PREFERENCIAS IDIOMAS---'"
    ''' <summary>
    ''' Relabels controls for the chosen language by matching each table row's column 3 against
    ''' control names and copying column 5 into Text, both trimmed. Every row is checked against
    ''' every listed control, so a control named by several rows ends with the last row's text. A
    ''' control with no row keeps its current text. CStr on a DBNull cell throws
    ''' InvalidCastException, which is not caught here.
    ''' </summary>
    Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim Lengua_seleccionado As New DataTable

        ' Assigned before the table is loaded, so idiomaSeleccionado already holds the new
        ' language even if the loading or the loop below throws.
        idiomaSeleccionado = Idioma

        Lengua_seleccionado = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each row As DataRow In Lengua_seleccionado.Rows
            If GuardarToolStripButton.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GuardarToolStripButton.Text = texto
            End If
            If ToolStripDropDownButton1.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                ToolStripDropDownButton1.Text = texto
            End If

            If SecuenciaBrukerToolStripMenuItem.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                SecuenciaBrukerToolStripMenuItem.Text = texto

            End If
            If MiSecuenciaToolStripMenuItem.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                MiSecuenciaToolStripMenuItem.Text = texto

            End If

            If tsdbExportar.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                tsdbExportar.Text = texto
            End If


            If GroupBox1.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox1.Text = texto

            End If

            If GroupBox5.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox5.Text = texto

            End If


            If rbSeno.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                rbSeno.Text = texto

            End If

            If rbRec.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                rbRec.Text = texto

            End If

            If GroupBox3.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox3.Text = texto

            End If
            If Label9.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label9.Text = texto

            End If
            If Label18.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label18.Text = texto

            End If

            If Label6.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label6.Text = texto

            End If
            If Label8.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label8.Text = texto

            End If
            If Label19.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label19.Text = texto

            End If
            If Label7.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label7.Text = texto

            End If
            If Label22.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label22.Text = texto

            End If
            If GroupBox6.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox6.Text = texto

            End If


            If Label13.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label13.Text = texto

            End If
            If btnSeleccionarM.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                btnSeleccionarM.Text = texto

            End If

            If btnEditarM.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                btnEditarM.Text = texto

            End If

            If chkMismonucleo.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                chkMismonucleo.Text = texto

            End If

            If GroupBox4.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox4.Text = texto

            End If

            If Label10.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label10.Text = texto

            End If
            If Label11.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label11.Text = texto

            End If

            If GroupBox7.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox7.Text = texto

            End If

            If Label15.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label15.Text = texto

            End If

            If Label16.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label16.Text = texto

            End If

            If Label20.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label20.Text = texto

            End If

            If GroupBox8.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox8.Text = texto

            End If

            If Label47.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label47.Text = texto

            End If
            If Label48.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label48.Text = texto

            End If

            If Label49.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label49.Text = texto

            End If

            If Button4.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Button4.Text = texto

            End If

            If GroupBox2.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                GroupBox2.Text = texto

            End If
            If Label60.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label60.Text = texto

            End If
            If Label1.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label1.Text = texto

            End If


            If Label4.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label4.Text = texto

            End If


            If Label2.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label2.Text = texto

            End If
            If Label5.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label5.Text = texto

            End If
            If Label12.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label12.Text = texto

            End If
            If Label24.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label24.Text = texto

            End If

            If Label23.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label23.Text = texto

            End If

            If Label14.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label14.Text = texto

            End If
            If Label27.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label27.Text = texto

            End If

            If Label59.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                Label59.Text = texto

            End If

            ' Only this tab page's caption is upper-cased; every other control takes the trimmed
            ' text as it is.
            If TabPage1.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                TabPage1.Text = texto.ToUpper

            End If

            If APostScriptToolStripMenuItem.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                APostScriptToolStripMenuItem.Text = texto

            End If
            If APDFToolStripMenuItem.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                APDFToolStripMenuItem.Text = texto

            End If
            If AExcelToolStripMenuItem.Name = Trim(CStr(row(3))) Then
                Dim texto As String
                texto = Trim(CStr(row(5)))
                AExcelToolStripMenuItem.Text = texto

            End If

        Next
    End Sub

    Private Sub APostScriptToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles APostScriptToolStripMenuItem.Click

    End Sub

#End Region


    ''' <summary>
    ''' Each MouseMove handler stores the cursor position relative to the item it is attached to.
    ''' The next Click handler turns that position into popup coordinates.
    ''' </summary>
    Private Sub APDFToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles APDFToolStripMenuItem.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    Private Sub AExcelToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles AExcelToolStripMenuItem.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    ''' <summary>
    ''' Launches wpfPopPup.exe from the application's startup folder and passes the position as one
    ''' argument string, with y before x.
    ''' </summary>
    Private Sub AgilentSequenceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AgilentSequenceToolStripMenuItem.Click
        ' Adds the form's Location and a fixed offset to the last stored pointer position.
        ' Example: a form at (100, 200) with the pointer at (5, 8) gives x = 155 and y = 98, so
        ' the argument is "98 155". Because x_trial and y_trial are overwritten here, a second
        ' click with no MouseMove in between adds the offsets again.
        x_trial = Me.Location.X + x_trial + 50
        y_trial = Me.Location.Y + y_trial - 110

        Dim cadena As String = y_trial & " " & x_trial
        Dim appPath = System.IO.Path.Combine(Application.StartupPath, "wpfPopPup.exe")

        ' Process.Start throws if the executable is not in the startup folder, and nothing here
        ' catches that exception.
        Process.Start(appPath, cadena)


    End Sub

    Private Sub AgilentSequenceToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles AgilentSequenceToolStripMenuItem.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    Private Sub MiSecuenciaToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs) Handles MiSecuenciaToolStripMenuItem.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    ''' <summary>
    ''' Launches the same popup as the menu item. The position also adds the Location of GroupBox8,
    ''' TableLayoutPanel2 and the button itself, each relative to its own parent, plus 10
    ''' horizontally and minus 38 vertically.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        x_trial = Me.Location.X + GroupBox8.Location.X + TableLayoutPanel2.Location.X + Button1.Location.X + x_trial + 10
        y_trial = Me.Location.Y + GroupBox8.Location.Y + TableLayoutPanel2.Location.Y + Button1.Location.Y + y_trial - 38
        Dim cadena As String = y_trial & " " & x_trial
        Dim appPath = System.IO.Path.Combine(Application.StartupPath, "wpfPopPup.exe")

        Process.Start(appPath, cadena)


    End Sub

    Private Sub Button1_MouseMove(sender As Object, e As MouseEventArgs) Handles Button1.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    ''' <summary>
    ''' Matches Button1_Click except that Button2's Location is used. Both buttons read and
    ''' overwrite the same x_trial and y_trial.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        x_trial = Me.Location.X + GroupBox8.Location.X + TableLayoutPanel2.Location.X + Button2.Location.X + x_trial + 10
        y_trial = Me.Location.Y + GroupBox8.Location.Y + TableLayoutPanel2.Location.Y + Button2.Location.Y + y_trial - 38

        Dim cadena As String = y_trial & " " & x_trial
        Dim appPath = System.IO.Path.Combine(Application.StartupPath, "wpfPopPup.exe")

        Process.Start(appPath, cadena)


    End Sub

    Private Sub Button2_MouseMove(sender As Object, e As MouseEventArgs) Handles Button2.MouseMove
        x_trial = e.X
        y_trial = e.Y
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when the option is checked and when it is unchecked, so either
    ''' change sets bl_Calcular_D to True.
    ''' </summary>
    Private Sub rb_smsq_CheckedChanged(sender As Object, e As EventArgs) Handles rb_smsq.CheckedChanged
        bl_Calcular_D = True
    End Sub

    Private Sub txtViscosidad_TextChanged(sender As Object, e As EventArgs) Handles txtViscosidad.TextChanged

    End Sub

    Private Sub tscbxMisecuencia_Click(sender As Object, e As EventArgs) Handles tscbxMisecuencia.Click


    End Sub

    ''' <summary>
    ''' Returns the diffusionWorkspace panel object itself, so any changes other code makes to it
    ''' appear on this form.
    ''' </summary>
    Friend ReadOnly Property DiffusionWorkspacePanel() As TableLayoutPanel
        Get
            Return Me.diffusionWorkspace
        End Get
    End Property

    ''' <summary>
    ''' Returns the form's tcParametros tab control; SelectScientificWorkspace is the range-checked
    ''' way to change its page.
    ''' </summary>
    Friend ReadOnly Property ScientificWorkspaceTabs() As TabControl
        Get
            Return Me.tcParametros
        End Get
    End Property

    ''' <summary>
    ''' Accepts only indexes 0 through TabCount − 1, and with no tabs every index throws. Setting
    ''' SelectedIndex can raise the TabControl's SelectedIndexChanged event, as a user's choice
    ''' would.
    ''' </summary>
    Friend Sub SelectScientificWorkspace(ByVal index As Integer)
        If index < 0 OrElse index >= Me.tcParametros.TabCount Then
            Throw New ArgumentOutOfRangeException(NameOf(index))
        End If

        Me.tcParametros.SelectedIndex = index
    End Sub

End Class
