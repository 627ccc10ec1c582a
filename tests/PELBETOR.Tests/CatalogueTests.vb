Imports System.Data.SQLite
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' The catalogue editors of the data manager, driven in this process through their own buttons;
''' any message box they show is closed and recorded as an error.
''' </summary>
Public Class CatalogueTests
    ''' <summary>
    ''' Captions of the message boxes the watcher closed. xUnit builds a new instance of the class
    ''' for each test, so every test starts with an empty list, and Assert.Empty(boxes) only sees
    ''' boxes raised by that test.
    ''' </summary>
    Private ReadOnly boxes As New List(Of String)

    ''' <summary>Closes every message box that opens while the test pumps, keeping its caption.</summary>
    Private Function WatchMessageBoxes() As Timer
        ' Tick marks this as a Windows Forms timer, so it fires on the UI thread only while
        ' messages are processed. That happens during Pump and also inside the message loop of a
        ' modal box, which is how a box blocking a click still gets closed.
        Dim watch As New Timer With {.Interval = 100}
        AddHandler watch.Tick,
            Sub()
                ' ToList takes a copy because Close removes the form from Application.OpenForms,
                ' which would break the enumeration.
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    ' Any form whose type name contains "MessageBox" counts. Its caption is kept
                    ' before it is closed.
                    If f.GetType().Name.Contains("MessageBox") Then
                        boxes.Add(f.Text)
                        f.Close()
                    End If
                Next
            End Sub
        ' Returned to the caller's Using, whose Dispose stops the ticks when the test ends, even
        ' after a failed assert.
        watch.Start()
        Return watch
    End Function

    ''' <summary>
    ''' Searches the whole control tree. Single throws when no control or more than one has the
    ''' name, and CType throws on a wrong type, so a renamed or duplicated control fails the test at
    ''' once.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(owner As Control, name As String) As T
        Return CType(owner.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub Click(owner As Form, name As String)
        ' VB exposes WithEvents fields as properties, so designer items are reached by name
        ' through GetProperty. An unknown name gives Nothing and ends in a NullReferenceException
        ' on GetValue.
        Dim item = owner.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(owner)
        ' PerformClick is called by reflection so the same helper works for a Button and a
        ' ToolStripItem, which share no interface for it. Pump then lets the click's follow-up
        ' work run.
        item.GetType().GetMethod("PerformClick").Invoke(item, Nothing)
        Pump()
    End Sub

    Private Shared Function Scalar(sql As String) As Object
        ' Each query opens its own connection on the data folder's database, so it reads what the
        ' editor has saved rather than what its grid shows.
        Using conn As New SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, False, True))
            conn.Open()
            Using cmd As New SQLiteCommand(sql, conn)
                ' SQLite returns count(*) as a 64-bit integer, which is why the asserts compare
                ' against 0L.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Private Shared Function Grid(editor As Form, name As String) As DataGridView
        Return Find(Of DataGridView)(editor, name)
    End Function

    <Fact>
    Public Sub NucleusAddedThroughTheDialogAppearsInTheEditorAndIsDeleted()
        NewDataFolder()
        ' Using disposes both the watcher and the editor even when an assert throws.
        Using watch = WatchMessageBoxes(), editor As New _Nucleos
            editor.Show() : Pump()
            Click(editor, "ToolStripButton2")
            ' Exactly one nuevoNucleo must be owned by the editor after the click; Single fails on
            ' none or on a second one.
            Dim dialog = editor.OwnedForms.OfType(Of nuevoNucleo)().Single()
            ' The name is typed in lower case but looked up as "99X", so the test requires the
            ' editor to store it upper-cased. The second value uses a decimal comma.
            Find(Of TextBox)(dialog, "txtNombre").Text = "99x"
            Find(Of TextBox)(dialog, "txtCte").Text = "67,28"
            Click(dialog, "btnAceptar")
            Dim rows = Grid(editor, "dgvNucleos").Rows.Cast(Of DataGridViewRow)()
            ' Cells(1) holds the name in this grid. Equals(Object, Object) compares the cell value
            ' with the string without a cast.
            Dim added = rows.Single(Function(r) Equals(r.Cells(1).Value, "99X"))
            Assert.Empty(boxes)

            ' Making a cell of the added row current picks the row the navigator's delete item
            ' removes. ToolStripButton1 then saves, and the count query proves the deletion
            ' reached the database.
            Grid(editor, "dgvNucleos").CurrentCell = added.Cells(1)
            Click(editor, "BindingNavigatorDeleteItem")
            Click(editor, "ToolStripButton1")
            Assert.Equal(0L, Scalar("select count(*) from Nucleos where Nombre = '99X'"))
            Assert.Empty(boxes)
        End Using
    End Sub

    <Fact>
    Public Sub StandardAddedWithADecimalCommaIsReadBackByTheDiffusionWindowAndIsDeleted()
        NewDataFolder()
        Using watch = WatchMessageBoxes(), editor As New _Patrones
            editor.Show() : Pump()
            Dim dialog As New nuevoPatron
            ' The dialog is made here and owned by the editor, so it sits where the nucleus test
            ' finds the dialog the editor opens itself.
            editor.AddOwnedForm(dialog)
            dialog.Show() : Pump()
            ' Each entry is "control:value", split at the colon, so no value may contain one. Most
            ' values use a decimal comma.
            For Each pair In {"txtD:2,345", "txtm:-1,5", "txtDe:100", "txtDem:1,5", "txtr:0,999", "txtD1:20", "txtTemp_patron:298,15", "txtDminBPP:0", "txtNombre:prueba"}
                Find(Of TextBox)(dialog, pair.Split(":"c)(0)).Text = pair.Split(":"c)(1)
            Next
            Click(dialog, "btnAceptar")
            ' Cells(14) holds the name in this grid, stored upper-cased as "PRUEBA".
            Dim added = Grid(editor, "dgvPatrones").Rows.Cast(Of DataGridViewRow)().Single(Function(r) Equals(r.Cells(14).Value, "PRUEBA"))
            Assert.Empty(boxes)

            ' The diffusion window lists the standards of "Select * from Patrones" by Dpatron and
            ' reads the chosen one as es-ES (par_metrosDifusion.2.vb:84, A_adir_patron.vb).
            Dim list As New DataTable
            ' Read through a data adapter straight from the database, not through the editor's
            ' grid.
            Using reader As New SQLiteDataAdapter("Select * from Patrones", LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, False, True))
                reader.Fill(list)
            End Using
            Dim stored = list.Select("Nombre = 'PRUEBA'").Single()("Dpatron")
            ' With es-ES, "2,345" converts to 2.345. A stored "2.345" would read as 2345, because
            ' es-ES treats the dot as a group separator.
            Assert.Equal(2.345, Convert.ToDouble(stored, CultureInfo.CreateSpecificCulture("es-ES")))

            Grid(editor, "dgvPatrones").CurrentCell = added.Cells(14)
            Click(editor, "BindingNavigatorDeleteItem")
            Click(editor, "ToolStripButton1")
            Assert.Equal(0L, Scalar("select count(*) from Patrones where Nombre = 'PRUEBA'"))
            Assert.Empty(boxes)
        End Using
    End Sub

    <Fact>
    Public Sub ManagerOpensAnEditorInsideItselfOnce()
        NewDataFolder()
        Using watch = WatchMessageBoxes(), manager As New _gestionDatos
            ' User 1 is set before Show, as in the other manager and sequence tests.
            manager._identidad_usuario(1)
            manager.Show() : Pump()
            Dim tree = Find(Of TreeView)(manager, "tvDatosSistema")
            ' The node is accepted under any of its three labels, so the test does not depend on
            ' the interface language.
            Dim node = tree.Nodes.Cast(Of TreeNode)().Single(Function(n) {"Núcleos", "Nucleus", "Kerne"}.Contains(n.Text))
            ' The tree's private click handler is found by reflection and invoked with a built
            ' left-click event. It runs twice, so a second open must reuse the editor instead of
            ' adding another.
            Dim open = manager.GetType().GetMethod("tvDatosSistema_NodeMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            For i = 1 To 2
                open.Invoke(manager, {tree, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 1, 0, 0)})
                Pump()
            Next
            Dim panel = Find(Of SplitContainer)(manager, "SplitContainer1").Panel2
            ' Exactly one _Nucleos may sit in the right panel after both clicks, and it must be
            ' visible.
            Assert.Single(panel.Controls.OfType(Of _Nucleos)())
            Assert.True(panel.Controls.OfType(Of _Nucleos)().Single().Visible)
            Assert.Empty(boxes)
        End Using
    End Sub

    <Fact>
    Public Sub ManagerSidebarButtonShowsItsOwnPage()
        NewDataFolder()
        Using manager As New _gestionDatos
            manager._identidad_usuario(1)
            manager.Show() : Pump()
            ' Button.PerformClick only raises Click when the button can be selected, so this also
            ' needs the sidebar button shown and enabled.
            Find(Of Button)(manager, "ManagerNavButton1").PerformClick()
            Assert.True(Find(Of Panel)(manager, "ManagerNavigationPage1").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OwnSequenceAddedThroughTheDialogIsRenamedAndDeleted()
        NewDataFolder()
        Using watch = WatchMessageBoxes(), editor As New _Missecuencias
            editor.usuario(1)
            editor.Show() : Pump()
            Click(editor, "ToolStripButton2")
            Dim dialog = editor.OwnedForms.OfType(Of secuenciasPropias)().Single()
            For Each pair In {"txtNombre:propia", "txtDe:D20+P30", "txtDem:P30"}
                Find(Of TextBox)(dialog, pair.Split(":"c)(0)).Text = pair.Split(":"c)(1)
            Next
            ' A term left empty between two plus signs is refused, and nothing is stored.
            Find(Of TextBox)(dialog, "txtDem").Text = "P1++D2"
            Click(dialog, "btnAceptar")
            ' Exactly one box, captioned "Información", must have been raised by the refused save.
            Assert.Equal({"Información"}, boxes)
            Assert.Equal(0L, Scalar("select count(*) from misecuencia"))
            ' Cleared so the final Assert.Empty only judges the boxes raised after the refusal.
            boxes.Clear()
            Find(Of TextBox)(dialog, "txtDem").Text = "P30"
            Click(dialog, "btnAceptar")
            ' Cells(2) holds the sequence name, stored upper-cased, and exactly one such row must
            ' exist.
            Assert.Equal(1, Grid(editor, "dgvMisecuencia").Rows.Cast(Of DataGridViewRow)().Count(Function(r) Equals(r.Cells(2).Value, "PROPIA")))

            ' Edited as the user does: typed into the record box, which is left for the next one.
            Find(Of TextBox)(editor, "txtNombre").Focus()
            Find(Of TextBox)(editor, "txtNombre").Text = "RENOMBRADA"
            ' Moving focus to another box is what the user does between records, and Pump lets the
            ' focus change take effect before saving.
            Find(Of TextBox)(editor, "txtFecha").Focus() : Pump()
            Click(editor, "ToolStripButton1")
            ' The data folder holds only this one sequence for user 1, so the scalar reads the
            ' renamed row.
            Assert.Equal("RENOMBRADA", Scalar("select Nombredelasecuencia from misecuencia where id_usuario = 1"))
            ' Typed into the record box and saved at once, without leaving it.
            Find(Of TextBox)(editor, "txtNombre").Focus() : Pump()
            Find(Of TextBox)(editor, "txtNombre").Text = "OTRA"
            Click(editor, "ToolStripButton1")
            Assert.Equal("OTRA", Scalar("select Nombredelasecuencia from misecuencia where id_usuario = 1"))

            ' The only record is current, so the delete removes it. After saving, the table must
            ' be empty.
            Click(editor, "BindingNavigatorDeleteItem")
            Click(editor, "ToolStripButton1")
            Assert.Equal(0L, Scalar("select count(*) from misecuencia"))
            Assert.Empty(boxes)
        End Using
    End Sub
End Class
