' Adds a user's own named sequence pair to the misecuencia table through a form. On load the whole
' table is read into odt_secuencia through a data adapter. On Accept, both text boxes are checked
' by two matching validators, and the one row is appended and written back through the same
' adapter and shared connection. The owning form is then asked to refresh for the same user.
' identidadusuario should be called before Accept, or the row is stored with user 0.
' renombreObjetosIdioma relabels the controls from a language table.
Imports System.Data.SQLite

Public Class secuenciasPropias
    Inherits StudioForm
    Dim identidad_usuario As Integer 'almacena la identidad del usuario
    ''' <summary>
    ''' Built in Load over the select below; reused by btnAceptar_Click so that Update writes the
    ''' new row into the same table the schema came from.
    ''' </summary>
    Dim oda_secuencias As SQLiteDataAdapter
    ''' <summary>
    ''' Derives the insert command that oda_secuencias.Update needs from the adapter's select, so it
    ''' must stay alive as long as the adapter is used.
    ''' </summary>
    Dim odc_secuencias As SQLiteCommandBuilder
    Dim miconexion As String
    ''' <summary>
    ''' One connection shared by Load and Accept; each use opens it just before the adapter call and
    ''' closes it straight after.
    ''' </summary>
    Dim oConexion As New SQLiteConnection
    Dim pathaplicacion As String
    Dim sql As String = "Select * from misecuencia"
    ''' <summary>
    ''' Holds every existing row plus the schema; btnAceptar_Click relies on this schema to address
    ''' the new row's columns by position 1 to 5.
    ''' </summary>
    Dim odt_secuencia As New DataTable
    ''' <summary>
    ''' Must be called by the opener before the user presses Accept, since the stored id is written
    ''' into column 1 of the new row.
    ''' </summary>
    Public Sub identidadusuario(ByVal id As Integer)
        identidad_usuario = id
    End Sub
    Private Sub secuenciasPropias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Appends the current short date to whatever title the form has at load time.
            Me.Text = Me.Text + "-" + Now().ToShortDateString
            pathaplicacion = LegacyEnvironment.DatabasePath
            miconexion = LegacySqlite.ConnectionString(pathaplicacion, False, True)
            oConexion.ConnectionString = miconexion
            oda_secuencias = New SQLiteDataAdapter(sql, oConexion)
            odc_secuencias = New SQLiteCommandBuilder(oda_secuencias)
            ' Opening explicitly and closing after Fill keeps the connection closed while the form
            ' sits idle.
            oConexion.Open()
            oda_secuencias.Fill(odt_secuencia)
            oConexion.Close()

        Catch ex As Exception
            ' Closes the connection in case the failure came after Open; the form stays open with
            ' whatever the table holds, possibly nothing.
            oConexion.Close()
            MessageBox.Show("Ha ocurrido un error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub btnVolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVolver.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Validates txtDem (the δ field) and returns its cleaned text through deltam. Text is
    ''' uppercased and written back to the box, cut at the first space, then split on "+". Every
    ''' part must be non-empty, start with P or D, and have only characters passing IsNumeric after
    ''' it. For example, "p107+d11 " becomes "P107+D11" with parts "P107" and "D11", so the result
    ''' is True. A bare "P" also passes, because the digit loop runs zero times.
    ''' </summary>
    Private Function comprobarsecuenciaDeltami(ByRef deltam As String) As Boolean
        Dim complete As Boolean = False
        Dim sepdeltam() As String
        txtDem.Text = txtDem.Text.ToUpper
        ' Split always returns at least one element, so the Else branch below always has exactly
        ' one element; an empty box gives [""] and fails the length check.
        sepdeltam = txtDem.Text.Split(" ")
        If sepdeltam.Length >= 2 Then 'Contiene espacios
            ' Accepted only when the first space is followed by another space or by the end of the
            ' text. "P1 " gives ["P1",""] and passes, but "P1 D2" and " P1" give a non-empty
            ' second element and fail, leaving deltam unset.
            If sepdeltam(1) = "" Then
                Dim delm As String 'a partir de aqui eliminamos los espacios del final por seguridad
                delm = sepdeltam(0)

                sepdeltam = delm.Split("+")
                ' deltam is filled before validation, so the caller receives the text even when
                ' the result is False; btnAceptar_Click only stores it when the result is True.
                deltam = delm
                ' With several parts, any bad part ends the loop with complete False. "P1+" fails
                ' on its empty second part.
                If sepdeltam.Length > 1 Then  'secuencia completa P 107+ D 1 1
                    For i As Integer = 0 To sepdeltam.Length - 1

                        If sepdeltam(i).Length >= 1 Then 'coge cada valor de pi y Dj
                            If sepdeltam(i)(0) = "P" Or sepdeltam(i)(0) = "D" Then 'comprueba que comienza por PØ DØ
                                complete = True

                                For j As Integer = 1 To sepdeltam(i).Length - 1 'comprueba que sea todo numeros
                                    If Not IsNumeric(sepdeltam(i)(j)) Then
                                        complete = False
                                        Exit For
                                    End If
                                Next
                                If complete = False Then
                                    Exit For
                                End If
                            Else
                                complete = False
                                Exit For
                            End If
                        Else
                            complete = False
                            Exit For
                        End If
                    Next
                Else
                    ' A single part with no "+" follows the same rule, but without Exit For; any
                    ' non-numeric character still leaves complete False.
                    If sepdeltam(0).Length >= 1 Then 'coge cada valor de pi y Dj
                        If sepdeltam(0)(0) = "P" Or sepdeltam(0)(0) = "D" Then 'comprueba que comienza por PØ DØ
                            complete = True

                            For j As Integer = 1 To sepdeltam(0).Length - 1 'comprueba que sea todo numeros
                                If Not IsNumeric(sepdeltam(0)(j)) Then
                                    complete = False
                                End If
                            Next

                        Else
                            complete = False
                        End If
                    Else
                        complete = False
                    End If
                End If

            Else
                complete = False

            End If


        Else

            ' No space in the text: the whole uppercased text is validated in the same way as the
            ' trimmed token above.
            If sepdeltam.Length = 1 Then

                sepdeltam = txtDem.Text.Split("+")
                deltam = txtDem.Text
                If sepdeltam.Length > 1 Then  'secuencia completa P 107+ D 1 1

                    For i As Integer = 0 To sepdeltam.Length - 1
                        If sepdeltam(i).Length >= 1 Then 'coge cada valor de pi y Dj
                            If sepdeltam(i)(0) = "P" Or sepdeltam(i)(0) = "D" Then 'comprueba que comienza por PØ DØ
                                complete = True
                                For j As Integer = 1 To sepdeltam(i).Length - 1 'comprueba que sea todo numeros
                                    If Not IsNumeric(sepdeltam(i)(j)) Then
                                        complete = False
                                        Exit For
                                    End If
                                Next
                                If complete = False Then
                                    Exit For
                                End If
                            Else
                                complete = False
                                Exit For
                            End If
                        Else
                            complete = False
                            Exit For
                        End If
                    Next

                Else 'secuencia incompleta P 107+ D 11 o "" Dx, encimas de si se usan mas encimas el valor mayor que tenga sera "" Dx-x
                    If sepdeltam(0).Length >= 1 Then 'coge cada valor de pi y Dj
                        If sepdeltam(0)(0) = "P" Or sepdeltam(0)(0) = "D" Then 'comprueba que comienza por PØ DØ
                            complete = True

                            For j As Integer = 1 To sepdeltam(0).Length - 1 'comprueba que sea todo numeros
                                If Not IsNumeric(sepdeltam(0)(j)) Then
                                    complete = False
                                End If
                            Next

                        Else
                            complete = False
                        End If
                    Else
                        complete = False
                    End If

                End If

            End If

            End If

        ' Returns the flag built above; False on every rejected path.
        If complete = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Same validation as comprobarsecuenciaDeltami, applied to txtDe (the ∆ field) and returned
    ''' through deltaM. The only difference is that in the no-space branch deltaM is assigned before
    ''' splitting rather than after.
    ''' </summary>
    Private Function comprobarsecuenciaDeltaM(ByRef deltaM As String) As Boolean
        Dim complete As Boolean = False
        Dim sepdeltam() As String
        txtDe.Text = txtDe.Text.ToUpper
        sepdeltam = txtDe.Text.Split(" ")
        If sepdeltam.Length >= 2 Then 'Contiene espacios
            If sepdeltam(1) = "" Then
                Dim delm As String 'a partir de aqui eliminamos los espacios del final por seguridad
                delm = sepdeltam(0)

                sepdeltam = delm.Split("+")
                deltaM = delm
                If sepdeltam.Length > 1 Then  'secuencia completa P 107+ D 1 1
                    For i As Integer = 0 To sepdeltam.Length - 1

                        If sepdeltam(i).Length >= 1 Then 'coge cada valor de pi y Dj
                            If sepdeltam(i)(0) = "P" Or sepdeltam(i)(0) = "D" Then 'comprueba que comienza por PØ DØ
                                complete = True

                                For j As Integer = 1 To sepdeltam(i).Length - 1 'comprueba que sea todo numeros
                                    If Not IsNumeric(sepdeltam(i)(j)) Then
                                        complete = False
                                        Exit For
                                    End If
                                Next
                                If complete = False Then
                                    Exit For
                                End If
                            Else
                                complete = False
                                Exit For
                            End If
                        Else
                            complete = False
                            Exit For
                        End If
                    Next

                Else
                    If sepdeltam(0).Length >= 1 Then 'coge cada valor de pi y Dj
                        If sepdeltam(0)(0) = "P" Or sepdeltam(0)(0) = "D" Then 'comprueba que comienza por PØ DØ
                            complete = True

                            For j As Integer = 1 To sepdeltam(0).Length - 1 'comprueba que sea todo numeros
                                If Not IsNumeric(sepdeltam(0)(j)) Then
                                    complete = False
                                End If
                            Next

                        Else
                            complete = False
                        End If
                    Else
                        complete = False
                    End If
                End If

            Else
                complete = False

            End If
        Else
            If sepdeltam.Length = 1 Then
                deltaM = txtDe.Text
                sepdeltam = txtDe.Text.Split("+")

                If sepdeltam.Length > 1 Then  'secuencia completa P 107+ D 1 1
                    For i As Integer = 0 To sepdeltam.Length - 1
                        If sepdeltam(i).Length >= 1 Then 'coge cada valor de pi y Dj
                            If sepdeltam(i)(0) = "P" Or sepdeltam(i)(0) = "D" Then 'comprueba que comienza por PØ DØ
                                complete = True
                                For j As Integer = 1 To sepdeltam(i).Length - 1 'comprueba que sea todo numeros
                                    If Not IsNumeric(sepdeltam(i)(j)) Then
                                        complete = False
                                        Exit For
                                    End If
                                Next
                                If complete = False Then
                                    Exit For
                                End If
                            Else
                                complete = False
                                Exit For
                            End If
                        Else
                            complete = False
                            Exit For
                        End If
                    Next
                Else 'secuencia incompleta P 107+ D 11 o "" Dx, encimas de si se usan mas encimas el valor mayor que tenga sera "" Dx-x
                    If sepdeltam(0).Length >= 1 Then 'coge cada valor de pi y Dj
                        If sepdeltam(0)(0) = "P" Or sepdeltam(0)(0) = "D" Then 'comprueba que comienza por PØ DØ
                            complete = True
                            For j As Integer = 1 To sepdeltam(0).Length - 1 'comprueba que sea todo numeros
                                If Not IsNumeric(sepdeltam(0)(j)) Then
                                    complete = False
                                End If
                            Next

                        Else
                            complete = False
                        End If
                    Else
                        complete = False
                    End If

                End If

            End If

            End If
        If complete = True Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Validates both fields, reports failures, and only then checks the name. If all pass, it
    ''' inserts one row and closes. Any exception, including a failed database write, ends in the
    ''' error box with the form still open.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            Dim result1, result2 As Boolean
            Dim result As Boolean = True
            Dim deltamincorrecto As Boolean = False
            Dim deltaM As String = Nothing
            Dim deltami As String = Nothing
            result1 = comprobarsecuenciaDeltaM(deltaM)
            result2 = comprobarsecuenciaDeltami(deltami)
            ' deltamincorrecto stops the two single-field messages below from repeating the
            ' combined one when both fields fail.
            If result1 = False And result2 = False Then
                MessageBox.Show("Escriba las secuencias correctas para los valores ∆ y δ", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                result = False
                deltamincorrecto = True
            End If
            If result1 = False And deltamincorrecto = False Then
                MessageBox.Show("Escriba la secuencia correcta para el valor de ∆", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                result = False
            End If

            If result2 = False And deltamincorrecto = False Then
                MessageBox.Show("Escriba la secuencia correcta para el valor de δ", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                result = False
            End If

            If result = True Then
                ' An empty name shows a message and saves nothing, leaving the form open for
                ' correction.
                If txtNombre.Text <> "" Then
                    Dim nuevafila As DataRow
                    ' Column 0 is left unset; columns 1 to 5 are filled by position, so the
                    ' table's column order must match this layout.
                    nuevafila = odt_secuencia.NewRow
                    nuevafila(1) = identidad_usuario
                    ' Both the name and the sequence texts are stored in upper case, since the
                    ' validators already uppercased the boxes.
                    nuevafila(2) = txtNombre.Text.ToUpper
                    nuevafila(3) = deltaM
                    nuevafila(4) = deltami
                    nuevafila(5) = Now()
                    odt_secuencia.Rows.Add(nuevafila)
                    Try
                        oConexion.Open()
                        oda_secuencias.Update(odt_secuencia)
                    Catch
                        ' Removes the just-added unsaved row so a later Accept does not try to
                        ' insert it twice, then rethrows so the outer handler reports the error.
                        odt_secuencia.RejectChanges()
                        Throw
                    Finally
                        oConexion.Close()
                    End Try
                    Try
                        ' Tells the owning list form to reload for this user. If the owner is
                        ' missing or of another type, the exception is swallowed, because the row
                        ' is already saved and the form should still close.
                        CType(Me.Owner, _Missecuencias).usuario(identidad_usuario)
                    Catch ex As Exception

                    End Try
                    Me.Close()
                Else
                    MessageBox.Show("El campo nombre debe estar rellenado", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("Ha ocurrido un error: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads translated texts for this form and the given language. Any row whose column 3 matches
    ''' a control name sets that control's text from column 5.
    ''' </summary>
    Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
        Dim dtIdioma As New DataTable
        dtIdioma = moduloBBDD.Cargar_Lengua_seleccionado(Idioma, Me.Name)
        For Each row As DataRow In dtIdioma.Rows

            If Label1.Name = Trim(row(3)) Then
                Dim TextoCambiado As String = Trim(row(5))
                Label1.Text = TextoCambiado
            End If

            If btnVolver.Name = Trim(row(3)) Then
                Dim TextoCambiado As String = Trim(row(5))
                btnVolver.Text = TextoCambiado
            End If

            If btnAceptar.Name = Trim(row(3)) Then
                Dim TextoCambiado As String = Trim(row(5))
                btnAceptar.Text = TextoCambiado
            End If

            ' The "me" key sets the window title. Called after Load, this replaces the title and
            ' drops the date suffix added there.
            If "me" = Trim(row(3)) Then
                Dim TextoCambiado As String = Trim(row(5))
                Me.Text = TextoCambiado
            End If

        Next

    End Sub
End Class
