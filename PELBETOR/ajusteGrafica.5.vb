' Manages the graph window's title, drag-and-drop of measurement data between graph windows, and a
' few toolbar and file helpers. The timer polls the mouse. When both buttons are held after a
' press that began on the graph, it drags a copy of the data table tagged with this window's
' number. The receiving window accepts the drop only when that tag differs from its own number. On
' drop it appends the rows with their group and series indices shifted past the existing ones,
' fits one least-squares line per group into the points table, and replots group 0. A mouse-down
' re-arms DragEnter, and each drop removes it again.
Imports System.IO
Imports Microsoft.Office.Interop
Imports PelbeTor.SmallMolecules.Math
Imports MySqlConnector

Partial Public Class ajusteGrafica
    Inherits StudioForm


    ''' <summary>
    ''' The title is built from the stored name and directory, not from the text box. Settings 1, 2
    ''' and 3 choose Spanish, English or German wording, and any other value leaves the title
    ''' unchanged.
    ''' </summary>
    Private Sub tstb_NombreProyecto_TextChanged(sender As Object, e As EventArgs) Handles tstb_NombreProyecto.TextChanged
        If My.Settings.Idioma = 1 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ") " & "PelbeTor: " & CStr(Me.nombre) & " en la ruta: " & CStr(Me.directorio)
        ElseIf My.Settings.Idioma = 2 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ") " & "PelbeTor: " & CStr(Me.nombre) & " in path: " & CStr(Me.directorio)
        ElseIf My.Settings.Idioma = 3 Then
            Me.Text = "(" & CStr(Me.numero_forms) & ") " & "PelbeTor: " & CStr(Me.nombre) & " aus path: " & CStr(Me.directorio)
        End If
    End Sub

    Friend Sub RequireProjectSaveReady()
        Dim errorMessage As String = Nothing

        ' Turns the failure reported by CanContinueToDiffusion into an InvalidOperationException
        ' that carries its message, so a caller can stop with one call.
        If Not CanContinueToDiffusion(errorMessage) Then
            Throw New InvalidOperationException(errorMessage)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when the file is absent, so callers must check the
    ''' result.
    ''' </summary>
    Private Function ReadBinaryFile(ByVal fileName As String) As Byte()
        If File.Exists(fileName) Then
            Return File.ReadAllBytes(fileName)
        Else
            Return Nothing
        End If
    End Function



    Private Sub ImprimirToolStripButton_Click(sender As Object, e As EventArgs) Handles ImprimirToolStripButton.Click

    End Sub

    ''' <summary>
    ''' Polls the mouse on every tick so that both buttons held together can be detected, which
    ''' single mouse events do not report.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim pulsado1 As Boolean = False
        Dim pulsado2 As Boolean = False

        ScanKeyboard()
        ' GetAsyncKeyState returns nonzero while the button is down, and the If treats that as
        ' True.
        If GetAsyncKeyState(Keys.LButton) Then
            pulsado1 = True
        End If
        If GetAsyncKeyState(Keys.RButton) Then
            pulsado2 = True
        End If

        ' The flag is cleared only once both buttons are up, so a held press starts one drag
        ' instead of one per tick.
        If GetAsyncKeyState(Keys.LButton) = 0 AndAlso GetAsyncKeyState(Keys.RButton) = 0 Then
            he_entrado_dragdrop = False
        End If


        If pulsado2 = True Then
            If pulsado1 = True And he_entrado_dragdrop = False Then
                ' The click that set the flag must have been on the graph, and so must the press now.
                If HoverZGraph = True AndAlso zgcGrafica.ClientRectangle.Contains(zgcGrafica.PointToClient(MousePosition)) Then
                    ' Storing the form number in TableName lets the receiving DragEnter refuse a
                    ' drop back onto the sending window.
                    Me.odtDatos.TableName = CInt(Me.numero_forms)
                    Me.zgcGrafica.DoDragDrop(Me.odtDatos.Copy, DragDropEffects.Copy)
                    he_entrado_dragdrop = True
                    contar = "2 botones mouse"
                    HoverZGraph = False
                End If
            End If
        End If

        teclapulsada = False
    End Sub

    Private Function zgcGrafica_MouseDownEvent(sender As Object, e As MouseEventArgs) As Boolean
        ' Records that the press began on the graph, which the timer requires. Removing before
        ' adding avoids stacking subscriptions on repeated presses and re-arms DragEnter after a
        ' drop has removed it.
        HoverZGraph = True
        RemoveHandler Me.zgcGrafica.DragEnter, AddressOf zgcGrafica_DragEnter
        AddHandler Me.zgcGrafica.DragEnter, AddressOf zgcGrafica_DragEnter
        Return True
    End Function

    Private Sub zgcGrafica_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles zgcGrafica.DragEnter
        Me.contar = "Drag enter"

        ' GetData returns Nothing when the payload holds no DataTable, and the drop is then
        ' refused. The TableName parsed as Double equals numero_forms only for this window's own
        ' data.
        Me.odt_copiar = CType(e.Data.GetData(GetType(DataTable)), DataTable)
        If Me.odt_copiar IsNot Nothing AndAlso Me.numero_forms <> CType(Me.odt_copiar.TableName, Double) Then
            ' Both branches allow copying; the border is highlighted only when a ZedGraph control
            ' is also present in the payload.
            If e.Data.GetDataPresent(GetType(ZedGraph.ZedGraphControl)) Then
                e.Effect = DragDropEffects.Copy
                Me.zgcGrafica.BorderStyle = BorderStyle.FixedSingle
            Else
                e.Effect = DragDropEffects.Copy
                Me.zgcGrafica.BorderStyle = BorderStyle.None
            End If
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub zgcGrafica_DragLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zgcGrafica.DragLeave
        Me.zgcGrafica.BorderStyle = BorderStyle.None
    End Sub
    Sub numeroforms(ByVal a As Integer)
        Me.numero_forms = a
    End Sub

    Private Sub zgcGrafica_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles zgcGrafica.DragDrop

        ' Uses the table captured by DragEnter.
        If Me.numero_forms <> CType(Me.odt_copiar.TableName, Double) Then

            ' Counting starts from the last existing row's series (column 5) and group (column 0),
            ' so the incoming rows continue after them.
            Dim contador As Integer = CInt(Me.odtDatos.Rows(Me.odtDatos.Rows.Count - 1)(5))
            Dim mihorno As Integer = CInt(Me.odtDatos.Rows(Me.odtDatos.Rows.Count - 1)(0))
            For i As Integer = 0 To Me.odt_copiar.Rows.Count - 1
                Try
                    ' For i = 0 the index -1 throws and is swallowed, so the first copied row
                    ' never increments. Later rows increment whenever column 5 changes.
                    If Not (Me.odt_copiar.Rows(i - 1)(5) = Me.odt_copiar.Rows(i)(5)) Then
                        contador = contador + 1
                    End If
                Catch ex As Exception

                End Try
                Dim fila As DataRow = Me.odt_copiar.Rows(i)
                Dim filanueva As DataRow = Me.odtDatos.NewRow
                ' Example: if the last existing row has column 0 = 2 and column 5 = 3, a copied
                ' row with column 0 = 0 becomes group 3 and series 4. A following row with a
                ' different column 5 becomes series 5.
                filanueva(0) = (mihorno + fila(0)) + 1
                filanueva(1) = fila(1)
                filanueva(2) = fila(2)
                filanueva(3) = fila(3)
                filanueva(4) = fila(4)
                filanueva(5) = contador + 1
                filanueva(6) = contador + 1
                filanueva(7) = fila(7)
                filanueva(8) = fila(8)
                filanueva(9) = fila(9)
                filanueva(10) = fila(10)
                Me.odtDatos.Rows.Add(filanueva)
            Next

            Me.DataGridView1.DataSource = Me.odtDatos


            ' Counts changes in column 0 between neighbouring rows; the first comparison throws
            ' and is skipped. With contiguous groups 0, 1, 2 the count ends at 2, the inclusive
            ' bound of the fitting loop.
            Dim hornoacum As Integer = 0
            For i As Integer = 0 To (Me.odtDatos.Rows.Count - 1)
                Try
                    If Not (Me.odtDatos.Rows(i - 1)(0) = Me.odtDatos.Rows(i)(0)) Then
                        hornoacum = hornoacum + 1
                    End If
                Catch ex As Exception

                End Try
            Next

            ' Unbound first: under Mono a bound grid keeps its old rows through Clear and rebinding.
            Me.dgvPuntos.DataSource = Nothing
            Me.odtPuntos.Clear()

            ' Detached while the points grid is rebuilt and its cells are set, then reattached at
            ' the end, so those edits do not fire it.
            RemoveHandler Me.dgvPuntos.CellStateChanged, AddressOf dgvPuntos_CellStateChanged

            Dim funcionactual As Integer = 0
            Dim mihorno_temperatura As Double

            For i As Integer = 0 To hornoacum
                ' Per group, with x in column 1 and y in column 4: sumt = Σx, suma = Σy, sumay =
                ' Σx², sumatiempo = Σy², sumax = Σxy, and n = contar_puntos. Column 8 of the last
                ' matching row gives the label temperature.
                Dim sumt, suma, sumax, sumay As Double
                Dim sumatiempo As Double
                sumt = 0 : suma = 0 : sumax = 0 : sumay = 0 : sumatiempo = 0
                Dim contar_puntos As Integer = 0
                For j As Integer = 0 To Me.odtDatos.Rows.Count - 1
                    Dim fila As DataRow = Me.odtDatos.Rows(j)
                    If fila(0) = i Then

                        mihorno_temperatura = CDbl(fila(8))
                        sumt = sumt + fila(1)
                        suma = suma + fila(4)
                        sumatiempo = sumatiempo + (fila(4) * fila(4))
                        sumax = sumax + (fila(4) * fila(1))
                        sumay = sumay + (fila(1) * fila(1))
                        contar_puntos = contar_puntos + 1
                    End If
                Next


                Dim puntos_y_existentes As Integer = CInt(contar_puntos)
                ' r is the correlation coefficient, and pend and ordenada are the slope and
                ' intercept of y = pend·x + ordenada. Example: for (1,2) and (2,4), n=2, Σx=3,
                ' Σy=6, Σx²=5, Σxy=10, Σy²=20, so pend=(20−18)/(10−9)=2, ordenada=(5·6−3·10)/1=0
                ' and r=2/(1·2)=1. One point, or all-equal x, gives a zero denominator and NaN or
                ' infinity, not an exception.
                Dim r As Double = ((puntos_y_existentes * sumax) - (sumt * suma)) / (Math.Sqrt(puntos_y_existentes * sumay - (sumt * sumt)) * Math.Sqrt(puntos_y_existentes * sumatiempo - (suma * suma)))
                Dim pend As Double = ((puntos_y_existentes * sumax) - (sumt * suma)) / ((puntos_y_existentes * sumay - (sumt * sumt)))
                Dim ordenada As Double = ((sumay * suma) - (sumt * sumax)) / ((puntos_y_existentes * sumay - (sumt * sumt)))
                Dim fila_puntos As DataRow = Me.odtPuntos.NewRow


                ' The label is "Recta", the 1-based line number, "@" and the absolute temperature
                ' with two decimals from the Standard format.
                fila_puntos(0) = "Recta " & CStr(CInt(funcionactual) + 1) & "@" & Convert.ToString(Format(Math.Abs(mihorno_temperatura), "Standard"))

                fila_puntos(1) = pend
                fila_puntos(2) = ordenada
                ' Only the magnitude of r is kept.
                fila_puntos(3) = Math.Abs(r)
                fila_puntos(4) = sumt
                fila_puntos(5) = suma
                fila_puntos(6) = sumay
                fila_puntos(7) = sumatiempo
                fila_puntos(8) = sumax

                Me.odtPuntos.Rows.Add(fila_puntos)
                funcionactual = funcionactual + 1
            Next


            Me.dgvPuntos.DataSource = Me.odtPuntos
            Me.dgvDatos.DataSource = Me.odtDatos
            Me.DataGridView1.DataSource = Me.odtPuntos
            mostrar_datos_actual(0)
            ' Row 0 always exists because the fitting loop adds hornoacum + 1 rows.
            CType(Me.dgvPuntos.Rows(0).Cells(0), DataGridViewCheckBoxCell).Value = True
            For j As Integer = 0 To Me.dgvPuntos.Rows.Count - 1
                CType(Me.dgvPuntos.Rows(j).Cells(1), DataGridViewComboBoxCell).Value = "Lineal"
            Next


            Dim lista As New ZedGraph.PointPairList
            Dim addi As Double = CDbl(Me.odtPuntos.Rows(0)(1))
            Dim addi2 As Double = CDbl(Me.odtPuntos.Rows(0)(2))


            For i As Integer = 0 To Me.odtDatos.Rows.Count - 1
                If Me.odtDatos.Rows(i)(0) = 0 Then
                    lista.Add(CType(Me.odtDatos.Rows(i), DataRow)(1), (((Me.odtDatos.Rows(i)(1) * addi) + addi2)))
                End If
            Next


            ' Each group-0 row becomes its own single-point curve at (column 1, column 4),
            ' coloured by its series in column 5. Symbol indices above 9 fall back to a circle.
            For i As Integer = 0 To Me.odtDatos.Rows.Count - 1
                If Me.odtDatos.Rows(i)(0) = 0 Then
                    Dim myPane As ZedGraph.GraphPane = Me.zgcGrafica.GraphPane

                    Dim miscurvas As ZedGraph.LineItem = Nothing
                    Dim puntos As New ZedGraph.PointPairList

                    puntos.Add(CType(Me.odtDatos.Rows(i), DataRow)(1), CType(Me.odtDatos.Rows(i), DataRow)(4))

                    Dim selecciona_func As Integer = CInt(Me.odtDatos.Rows(i)(5))
                    Dim selecciona_simbolo As Integer = CInt(Me.odtDatos.Rows(i)(6))
                    If selecciona_simbolo > 9 Then
                        miscurvas = myPane.AddCurve("Punto", puntos, selecciona_color(selecciona_func), CType(ZedGraph.SymbolType.Circle, ZedGraph.SymbolType))
                    Else
                        miscurvas = myPane.AddCurve("Punto", puntos, selecciona_color(selecciona_func), CType(selecciona_simbolo, ZedGraph.SymbolType))
                    End If

                    ' Hidden so the legend does not list every point.
                    miscurvas.Label.IsVisible = False

                End If
            Next


            Me.zgcGrafica.Invalidate()
            Me.zgcGrafica.Refresh()
            ' Keeps a snapshot of the merged data after the plot is rebuilt.
            Me.odt_datos_guardado = Me.odtDatos.Copy
            Me.zgcGrafica.BorderStyle = BorderStyle.None
            AddHandler Me.dgvPuntos.CellStateChanged, AddressOf dgvPuntos_CellStateChanged
            ' The graph ignores drags until the next mouse-down on it re-adds this handler.
            RemoveHandler Me.zgcGrafica.DragEnter, AddressOf zgcGrafica_DragEnter
        Else
            e.Effect = DragDropEffects.None
        End If


        ' Runs in both branches, so the received rows do not carry over to a later drop.
        Me.odt_copiar.Clear()

    End Sub
    Private Sub escribirnumeroforms()
        ' Overwrites miforms.nrm in the application folder with the form number. leernumeroforms
        ' reads the whole file back, including the trailing line break written by WriteLine.
        Dim archivo As String = My.Application.Info.DirectoryPath & "\" & "miforms" & ".nrm"
        Dim valor As String = CStr(Me.numero_forms)
        Dim sr As New StreamWriter(archivo)
        sr.WriteLine(valor)
        sr.Close()
    End Sub
    Private Function leernumeroforms()
        Dim archivo As String = My.Application.Info.DirectoryPath & "\" & "miforms" & ".nrm"
        Dim sr2 As New StreamReader(archivo)
        Dim valorleido As String = sr2.ReadToEnd
        sr2.Close()
        Return valorleido
    End Function

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub AExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AExcelToolStripMenuItem.Click

        Dim excelType = ExcelApplicationType()
        ' Stops with a warning when no Excel type is found. Otherwise the options form opens
        ' non-modally and is owned by this window, so it minimises and closes with it.
        If excelType Is Nothing Then
            MessageBox.Show("No se puede mostrar el informe. Por favor, instale Microsoft Excel.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim oInfoGraf = New opcionesInformaGrafica
        oInfoGraf.StartPosition = FormStartPosition.CenterScreen
        Me.AddOwnedForm(oInfoGraf)
        oInfoGraf.Show()

    End Sub
End Class
