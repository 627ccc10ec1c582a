' Sets up a diffusion-parameter form from a project folder of ACQUS acquisition files. Callers
' pass in the point and data tables and the project identifiers through the small setter methods.
' nombres_proyecto then checks that a subfolder holds an acqus file and reads the global delays
' through lee_deltas. For each point row it finds the matching data row, parses that experiment's
' P and D arrays, and stores them as conjuntoDP sets in _rectaDP. The per-point loop reads
' odt_puntos and odt_datos, which copiar_puntos fills, and lee_deltas reads direccion_acqus, so
' both must be set first.
Imports System.IO
Imports ZedGraph
Imports MySql.Data.MySqlClient
Imports Microsoft.Office.Interop


Partial Public Class parámetrosDifusion
    Inherits StudioForm

    ''' <summary>
    ''' Stores the experiment folder object and the first item index in fields for later use;
    ''' nothing is validated here.
    ''' </summary>
    Sub copiar_carpetasexperimentos(exp As carpetasExperimento, PrimerItem As Integer)
        carpetaexperimetos = exp
        PrimerItem_carpetaexperimentos = PrimerItem
    End Sub
    ''' <summary>
    ''' Returns full paths of the immediate subdirectories only, not nested ones.
    ''' </summary>
    Private Function folderDir(Directorios As String)
        Return Directory.GetDirectories(Directorios)
    End Function

    ''' <summary>
    ''' Stores the project identity, then loads ACQUS data. bl_Guardado is kept as an Integer in
    ''' bl_AjusteGrafica_guardado, which is separate from the Boolean set by guardadoAjustegrafica.
    ''' </summary>
    Sub nombres_proyecto(ByVal n_p As String, ByVal address As String, id_us As Integer, im As Bitmap, idProyecto As Integer, bl_Guardado As Integer, n_real As String)
        idProyecto_guardado = idProyecto

        bl_AjusteGrafica_guardado = bl_Guardado

        rtImgaen = im
        direccion = address
        nombre_proyecto = n_p
        id_usuario = id_us
        nombre_real = n_real
        ' The title is appended to, so repeated calls keep lengthening it.
        Me.Text = Me.Text & direccion & "-" & nombre_proyecto
        Dim carpetas() As String = folderDir(direccion)
        If carpetas.Length > 0 Then
            ' Only one level of subfolders is checked, and the search stops at the first one
            ' holding an acqus file. bl_existeaqus is only ever set to True here, never cleared,
            ' so a True from an earlier call carries over.
            For i As Integer = 0 To carpetas.Length - 1

                If File.Exists(carpetas(i) & "\acqus") Then
                    bl_existeaqus = True
                    Exit For
                End If

            Next

        Else
            MessageBox.Show("Error en lectura del archivo ACQUS, deberá seleccionarlo", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        ' Without an acqus file, lee_deltas and the per-point parsing are skipped entirely,
        ' leaving _rectaDP unchanged.
        If bl_existeaqus = False Then
            MessageBox.Show("Error en lectura del archivo ACQUS, deberá seleccionarlo", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        lee_deltas()


        If odt_puntos.Rows.Count - 1 >= 0 Then
            For item As Integer = 0 To odt_puntos.Rows.Count - 1
                ' Column 0 of a point row must have at least two space-separated tokens. The
                ' second token is split at "@", and its first part is the one-based number of the
                ' data row. For example, a second token of 3@a matches the data row whose column 0
                ' holds 2.
                Dim vs() As String = CStr(odt_puntos.Rows(item)(0)).Split(" ")
                Dim VS_CD() As String = vs(1).Split("@")

                If odt_datos.Rows.Count - 1 >= 0 Then
                    For j As Integer = 0 To odt_datos.Rows.Count - 1
                        ' Column 0 of odt_datos has 1 added before the comparison, so data rows
                        ' count from zero while point numbers start at one.
                        If VS_CD(0) = odt_datos.Rows(j)(0) + 1 Then
                            Dim vs_odt() As String
                            vs_odt = CStr(odt_datos.Rows(j)(10)).Split(" ")
                            ' The acqus path joins column 9 as the base folder with the second
                            ' space-separated token of column 10 as the subfolder.
                            Dim archivo As String = odt_datos.Rows(j)(9).ToString & "\" & vs_odt(1) & "\" & "acqus"
                            Dim valor_P_archivo As String = String.Empty
                            Dim Valor_D As String = String.Empty
                            Dim vect1(), vect2() As String
                            Dim vect4(10), vect3(10) As Double
                            If File.Exists(archivo) = True Then


                                ''P se mide en au
                                ''P25 se mide en segundos

                                Dim miconj As New conjuntoDP(archivo)

                                Dim f_lect As New StreamReader(archivo)
                                Dim linea As String = ""
                                Dim array_lineas As New ArrayList

                                Do
                                    linea = f_lect.ReadLine
                                    If linea IsNot Nothing Then
                                        array_lineas.Add(linea)
                                    End If

                                Loop While linea IsNot Nothing

                                f_lect.Close()
                                If array_lineas.Count > 0 Then
                                    For i As Integer = 0 To array_lineas.Count - 1
                                        linea = array_lineas(i)
                                        ' Every line containing P starts a block that gathers the
                                        ' following lines up to the next line containing "##".
                                        ' Matches accumulate, so several marker lines concatenate
                                        ' their values into one string.
                                        If linea.Contains(P) Then
                                            For j1 As Integer = i + 1 To array_lineas.Count - 1
                                                If CStr(array_lineas(j1)).Contains("##") Then
                                                    Exit For
                                                End If
                                                valor_P_archivo = Trim(valor_P_archivo) & " " & Trim(array_lineas(j1))
                                            Next

                                        End If

                                        If linea.Contains(D) Then
                                            For j1 As Integer = i + 1 To array_lineas.Count - 1
                                                If CStr(array_lineas(j1)).Contains("##") Then
                                                    Exit For
                                                End If
                                                Valor_D = Trim(Valor_D) & " " & Trim(array_lineas(j1))
                                            Next
                                        End If
                                    Next
                                End If
                                ' Throwing here ends the whole method, so points after the failing
                                ' one are not loaded.
                                If String.IsNullOrWhiteSpace(valor_P_archivo) OrElse
                                   String.IsNullOrWhiteSpace(Valor_D) Then

                                    Throw New System.IO.InvalidDataException(
                                        "El archivo ACQUS no contiene los arrays P y D necesarios para esta señal.")
                                End If

                                vect2 = Valor_D.Split(" ")
                                vect1 = valor_P_archivo.Split(" ")
                                ' The arrays are resized to the token counts. Non-numeric tokens,
                                ' including empty ones from doubled spaces, stay 0, so positions
                                ' line up between D and P.
                                ReDim vect3(vect2.Length - 1), vect4(vect1.Length - 1)
                                For punto2 As Integer = 0 To vect2.Length - 1

                                    If IsNumeric(vect2(punto2)) Then

                                        vect3(punto2) = Val(vect2(punto2))

                                    End If

                                Next

                                For punto2 As Integer = 0 To vect1.Length - 1

                                    If IsNumeric(vect1(punto2)) Then

                                        vect4(punto2) = Val(vect1(punto2))

                                    End If

                                Next
                                ' Pairs are only built when both arrays have the same number of
                                ' tokens; otherwise miconj is stored without added pairs.
                                If vect4.Length = vect3.Length Then

                                    For punto2 As Integer = 0 To vect3.Length - 1

                                        Dim pd As New binomioDP

                                        pd.D = vect3(punto2)
                                        pd.P = vect4(punto2)

                                        miconj.añadir(punto2, pd)

                                    Next

                                End If

                                ' The key is the whole second token of the point text, including
                                ' the part after "@".
                                _rectaDP.añadir(vs(1), miconj)


                                ' The accumulators are cleared so the next point starts empty.
                                valor_P_archivo = Nothing
                                Valor_D = Nothing

                            End If
                            ' Only the first matching data row is used, whether or not its acqus
                            ' file exists.
                            Exit For
                        End If

                    Next
                End If
            Next

        End If


    End Sub



    ''' <summary>
    ''' Reads the project-level ACQUS file at direccion_acqus and derives the delays used by the
    ''' form. Unlike the per-point parsing, the P block ends at "##$PACOIL=" and the D block ends at
    ''' "##$DATE=".
    ''' </summary>
    Private Sub lee_deltas()

        ''P se mide en au
        ''P25 se mide en segundos

        Dim f_lect As New StreamReader(direccion_acqus)
        Dim linea As String = ""
        Dim array_lineas As New ArrayList

        Do
            linea = f_lect.ReadLine
            If linea IsNot Nothing Then
                array_lineas.Add(linea)
            End If

        Loop While linea IsNot Nothing

        f_lect.Close()
        If array_lineas.Count > 0 Then
            For i As Integer = 0 To array_lineas.Count - 1
                linea = array_lineas(i)
                If linea.Contains(P) Then
                    For j As Integer = i + 1 To array_lineas.Count - 1
                        If CStr(array_lineas(j)).Contains("##$PACOIL=") Then
                            Exit For
                        End If
                        ' Valor_P and Valor_D are fields that this method appends to without
                        ' clearing, so calling it twice concatenates both reads.
                        Valor_P = Trim(Valor_P) & " " & Trim(array_lineas(j))
                    Next

                End If

                If linea.Contains(D) Then
                    For j As Integer = i + 1 To array_lineas.Count - 1
                        If CStr(array_lineas(j)).Contains("##$DATE=") Then
                            Exit For
                        End If
                        Valor_D = Trim(Valor_D) & " " & Trim(array_lineas(j))
                    Next
                End If
            Next
        End If
        Valor_D_separado = Valor_D.Split(" ")
        Valor_P_separado = Valor_P.Split(" ")
        ' Both numeric arrays are sized to their token counts. Non-numeric tokens stay 0, which
        ' keeps the fixed indices below pointing at the same positions as the file.
        ReDim Valor_D_numerico(Valor_D_separado.Length - 1), Valor_P_numerico(Valor_P_separado.Length - 1)
        For punto As Integer = 0 To Valor_D_separado.Length - 1

            If IsNumeric(Valor_D_separado(punto)) Then

                Valor_D_numerico(punto) = Val(Valor_D_separado(punto))

            End If

        Next

        For punto As Integer = 0 To Valor_P_separado.Length - 1

            If IsNumeric(Valor_P_separado(punto)) Then

                Valor_P_numerico(punto) = Val(Valor_P_separado(punto))

            End If

        Next


        ' The D array needs at least 21 tokens and the P array at least 31, or this indexing
        ' throws. For example, a D value of 0.1 gives 100, and a P value of 2000 gives 2. The
        ' Bruker fields receive the same numbers as the plain ones.
        delta_entre_gradientes = Valor_D_numerico(16) * 1000

        DeltaMayuscula = Valor_D_numerico(20) * 1000
        DeltaMinuscula = Valor_P_numerico(30) / 1000 'P(30)/1000
        DeltaMayusculaBruker = Valor_D_numerico(20) * 1000
        DeltaMinusculaBruker = Valor_P_numerico(30) / 1000 'P(30)/1000

        ' D1 is index 1 and stays in seconds, as in the per-signal rows (Difusi_n2.vb).
        D1muestra = Valor_D_numerico(1)

    End Sub


    ''D1 se mide en segundos.

    Sub copiar_puntos(dt As DataTable, dtd As DataTable)
        ' Copies are taken so that edits made through the grids do not change the caller's tables.
        odt_puntos = dt.Copy
        odt_datos = dtd.Copy

        DataGridView1.DataSource = odt_puntos
        DataGridView2.DataSource = odt_datos
    End Sub
    Sub identidades_proyecto_puntos(idpr As Integer, idpu() As Integer)
        idproyecto = idpr
        ' Only the array reference is stored, so later changes the caller makes to its array are
        ' seen here.
        idpuntos = idpu
    End Sub
    Sub guardadoAjustegrafica(bl As Boolean)
        ' This Boolean is kept separate from the Integer flag stored by nombres_proyecto.
        bl_guardadoAjustegrafica = bl
    End Sub

End Class
