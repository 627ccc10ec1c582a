''' <summary>
''' Lets the user pick a consecutive range of numbered experiment folders and hands the chosen
''' folders back to the owning Form1. procesadoexperimento must run first, because it fills the
''' checked list and binds both combo boxes to the folder numbers. The combo box handlers store a
''' list index in int_de or int_hasta, either from a pick in the list or, on validation, by matching
''' typed text to a folder number. Button1 checks the items from int_de to int_hasta, collects the
''' checked items into a carpetasExperimento and passes it to Form1. Button2 closes without a
''' selection and resets the owner's controls.
''' </summary>
Public Class seleccionarCarpetas
   Private proc_experimento As experimento
   ''' <summary>
   ''' Sized to 101 here; procesadoexperimento resizes these arrays to the folder count.
   ''' </summary>
   Private keyItemexperimento(100) As String
   ''' <summary>
   ''' Both arrays get identical numbers, so each combo box has its own list. Two boxes bound to one
   ''' array through the form's BindingContext would move together.
   ''' </summary>
   Private numero_carpeta_de(100) As Integer
   Private numero_carpeta_hasta(100) As Integer
   ''' <summary>
   ''' List indices into numero_carpeta_de, not folder numbers. Both start at 0, so before any
   ''' choice they name the same folder and the range test refuses them.
   ''' </summary>
   Private int_de As Integer
   Private int_hasta As Integer
   ''' <summary>
   ''' Set when a pick in the list changed the index, so the next validation skips the typed-text
   ''' lookup.
   ''' </summary>
   Private cambio_indice_de As Boolean = False
   Private cambio_indice_hasta As Boolean = False

   Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
      ' CType throws unless Owner is a Form1, so this form must be shown with a Form1 owner.
      CType(Me.Owner, Form1).tsbAñadirPuntos.Enabled = True
      CType(Me.Owner, Form1).CalcularCoeficienteDeDifusiónToolStripMenuItem.Enabled = True
      CType(Me.Owner, Form1).NuevaSelecciónDePuntosToolStripMenuItem.Enabled = False
      CType(Me.Owner, Form1).tsbSeleccionarNuevosPuntos.Enabled = False
      CType(Me.Owner, Form1).bl_YahepasadoAgregarExperimento = False
      CType(Me.Owner, Form1).bl_CalcularCDifusion = False
      MyBase.Dispose()
      Me.Close()
   End Sub

   Private Sub seleccionarCarpetas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

   End Sub

   ''' <summary>
   ''' Returns True once the list and boxes are filled. Any failure returns False, and only IO
   ''' exceptions show a message.
   ''' </summary>
   Public Function procesadoexperimento(ByVal exp As experimento, ByVal kIe() As String) As Boolean
      Try
         proc_experimento = exp
         ' The loop reads key i for i from 0 to Count - 1, so kIe needs at least Count entries.
         ' Fewer ends in the general Catch.
         ReDim keyItemexperimento(kIe.Length - 1)
         keyItemexperimento = kIe
         Dim carpeta_proc() As String 'General, debe ir uno por uno
         Dim conte_carpeta As Integer = proc_experimento.Count
         ReDim numero_carpeta_de(conte_carpeta - 1)
         ReDim numero_carpeta_hasta(conte_carpeta - 1)
         For i As Integer = 0 To conte_carpeta - 1
            ' The item's text is split on both kinds of slash and its last segment is used. For a
            ' path ending in "\7", the list shows "Experimento 7" and stores 7.
            carpeta_proc = proc_experimento.Item(keyItemexperimento(i)).ToString.Split("\"c, "/"c)
            chklbCarpetas.Items.Add("Experimento " & carpeta_proc(carpeta_proc.Length - 1), False)
            ' CInt needs a numeric last segment; a non-numeric name reaches the general Catch and
            ' returns False.
            numero_carpeta_de(i) = CInt(carpeta_proc(carpeta_proc.Length - 1))
            numero_carpeta_hasta(i) = CInt(carpeta_proc(carpeta_proc.Length - 1))
         Next

         ' Setting DataSource selects the first item and raises SelectedIndexChanged. With the
         ' handlers detached, that automatic selection does not set int_de, int_hasta or the
         ' change flags.
         RemoveHandler cbxDe.SelectedIndexChanged, AddressOf cbxDe_SelectedIndexChanged
         RemoveHandler cbxHasta.SelectedIndexChanged, AddressOf cbxHasta_SelectedIndexChanged
         cbxDe.DataSource = numero_carpeta_de
         cbxHasta.DataSource = numero_carpeta_hasta
         cbxDe.Text = ""
         cbxHasta.Text = ""
         ' Mono keeps the first item selected after Text = "", so choosing that item raised no
         ' change and left the box blank.
         If RunsOnMono Then
            cbxDe.SelectedIndex = -1
            cbxHasta.SelectedIndex = -1
         End If
         AddHandler cbxDe.SelectedIndexChanged, AddressOf cbxDe_SelectedIndexChanged
         AddHandler cbxHasta.SelectedIndexChanged, AddressOf cbxHasta_SelectedIndexChanged
         Return True
      Catch ex As IO.DirectoryNotFoundException
         MessageBox.Show(ex.Message, "Directory not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return False
      Catch ex As IO.FileNotFoundException
         MessageBox.Show(ex.Message, "File not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return False
      Catch ex As IO.IOException
         MessageBox.Show(ex.Message, "IO exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
         Return False
      Catch ex As Exception
         Return False
      End Try
   End Function

   Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
      Dim i As Integer
      ' Only a strictly increasing range is accepted, and equal numbers are rejected. With folders
      ' 3, 5, 8, choosing 3 and 8 checks indices 0 to 2 inclusive. A box cleared after a refusal
      ' holds index -1 and is refused the same way.
      If int_de >= 0 AndAlso int_hasta >= 0 AndAlso numero_carpeta_de(int_de) < numero_carpeta_de(int_hasta) Then

         'Marca desde el numero int_de hasta el numero int_hasta
         For i = 0 To chklbCarpetas.Items.Count - 1 Step 1
            If i >= int_de Then
               If i <= int_hasta Then
                  chklbCarpetas.SetItemChecked(i, True)
               End If
            End If
         Next
         ' Locking both boxes keeps the checked range from being edited once it is applied.
         cbxDe.Enabled = False
         cbxHasta.Enabled = False
         Button1.Enabled = True
         'Marcar las carpetas seleccionadas en el checklistbox
         Dim carpeta As Object
         Dim c_experimento As New carpetasExperimento
         Dim opcion_carpeta As carpetasYAseleccionadas
         Dim j As Integer = 0
         ' j numbers the folders 0, 1, 2 in list order.
         For Each carpeta In chklbCarpetas.CheckedItems
            opcion_carpeta = New carpetasYAseleccionadas
            opcion_carpeta.Carpeta = carpeta.ToString
            opcion_carpeta.Seleccionada = chklbCarpetas.GetItemChecked(chklbCarpetas.Items.IndexOf(carpeta))
            c_experimento.añadir(j, opcion_carpeta)
            j += 1

         Next

         ' The owner gets the collection before this form closes.
         CType(Me.Owner, Form1).carpetasSeleccionadas(c_experimento)
         Me.Close()
      Else
         If My.Settings.Idioma = 1 Then
            MessageBox.Show("El número inicial tiene que ser menor que el final, pruebe de nuevo", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
         ElseIf My.Settings.Idioma = 2 Then
            MessageBox.Show("Initial number must be lower than final number, try again", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
         ElseIf My.Settings.Idioma = 3 Then
            MessageBox.Show("Die erste Zahl muss kleiner als die letzte Zahl sein, versuchen Sie es noch ein mal", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information)
         End If
         ' Clearing the text lets the user choose again. The previous indices stay in int_de and
         ' int_hasta until a new pick or a matched number replaces them.
         cbxDe.Text = ""
         cbxHasta.Text = ""
      End If

   End Sub

   Private Sub chkStodo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStodo.CheckedChanged
      ' Checks or unchecks every folder and ignores the range boxes.
      If chkStodo.Checked = True Then
         For i As Integer = 0 To chklbCarpetas.Items.Count - 1 Step 1
            chklbCarpetas.SetItemChecked(i, True)
         Next
      Else
         For i As Integer = 0 To chklbCarpetas.Items.Count - 1 Step 1
            chklbCarpetas.SetItemChecked(i, False)
         Next

      End If
   End Sub

   ''' <summary>
   ''' Applies the same range check and marking as Button1, but builds no collection and leaves the
   ''' form open.
   ''' </summary>
   Private Sub btnAgregar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregar.Click
      Dim i As Integer
      If int_de >= 0 AndAlso int_hasta >= 0 AndAlso numero_carpeta_de(int_de) < numero_carpeta_de(int_hasta) Then
         'Marca desde el numero int_de hasta el numero int_hasta
         For i = 0 To chklbCarpetas.Items.Count - 1 Step 1
            If i >= int_de Then
               If i <= int_hasta Then
                  chklbCarpetas.SetItemChecked(i, True)
               End If
            End If
         Next
         cbxDe.Enabled = False
         cbxHasta.Enabled = False
         Button1.Enabled = True
      Else
         MessageBox.Show("El número inicial tiene que ser menor que el final, pruebe de nuevo", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
         cbxDe.Text = ""
         cbxHasta.Text = ""
      End If

   End Sub

   Private Sub cbxDe_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxDe.SelectedIndexChanged
      int_de = cbxDe.SelectedIndex
      cambio_indice_de = True
      ' Comparing with Nothing is true for an empty string. A cleared box therefore leaves the
      ' flag False, and Validated still looks up any typed text.
      If cbxDe.Text = Nothing Then
         cambio_indice_de = False
      End If
   End Sub

   Private Sub cbxHasta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxHasta.SelectedIndexChanged
      int_hasta = cbxHasta.SelectedIndex
      cambio_indice_hasta = True
      If cbxHasta.Text = Nothing Then
         cambio_indice_hasta = False
      End If
   End Sub

   ''' <summary>
   ''' Column 3 of each row names a control and column 5 gives its text. Rows naming other controls
   ''' are ignored, and a later row for the same control replaces an earlier one.
   ''' </summary>
   Public Sub renombreObjetosIdioma(ByVal Idioma As Integer)
      Dim Tabla As New DataTable
      Tabla = Cargar_Lengua_seleccionado(Idioma, Me.Name)
      Dim rows As DataRow
      For Each rows In Tabla.Rows
         If Label3.Name = Trim(rows(3)) Then
            Dim TituloLabel3 As String = Trim(rows(5))
            Label3.Text = TituloLabel3

         End If
         If Label1.Name = Trim(rows(3)) Then
            Dim TituloLabel1 As String = Trim(rows(5))
            Label1.Text = TituloLabel1
         End If
         If Label2.Name = Trim(rows(3)) Then
            Dim TituloLabel2 As String = Trim(rows(5))
            Label2.Text = TituloLabel2
         End If
         If Button1.Name = Trim(rows(3)) Then
            Dim TituloButon1 As String = Trim(rows(5))
            Button1.Text = TituloButon1
         End If
         If Button2.Name = Trim(rows(3)) Then
            Dim TituloButon2 As String = Trim(rows(5))
            Button2.Text = TituloButon2
         End If
      Next
   End Sub

   ''' <summary>
   ''' A typed number is looked up among the folder numbers. If nothing matches, int_de keeps its
   ''' previous index. The text is compared as a Double, so a fractional value matches nothing.
   ''' </summary>
   Private Sub cbxDe_Validated(sender As Object, e As EventArgs) Handles cbxDe.Validated
      Dim i As Integer
      If cambio_indice_de = False Then
         If IsNumeric(cbxDe.Text) Then
            ' The first matching folder number wins, so a duplicate number resolves to its lowest
            ' index.
            For i = 0 To numero_carpeta_de.Length - 1 Step 1
               If numero_carpeta_de(i) = CDbl(cbxDe.Text) Then
                  int_de = i
                  Exit For
               End If
            Next
         End If
      End If
      ' Reset after every validation so that the next typed entry is looked up again.
      cambio_indice_de = False
   End Sub

   ''' <summary>
   ''' Runs on Validating rather than Validated and never sets e.Cancel, so focus is never held in
   ''' the box. It searches numero_carpeta_de, which holds the same numbers as numero_carpeta_hasta.
   ''' </summary>
   Private Sub cbxHasta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxHasta.Validating
      Dim i As Integer
      If cambio_indice_hasta = False Then
         If IsNumeric(cbxHasta.Text) Then
            For i = 0 To numero_carpeta_de.Length - 1 Step 1
               If numero_carpeta_de(i) = CDbl(cbxHasta.Text) Then
                  int_hasta = i
                  Exit For
               End If
            Next
         End If
      End If
      ' Cleared as in cbxDe_Validated, so later typed text is matched again.
      cambio_indice_hasta = False
   End Sub
End Class
