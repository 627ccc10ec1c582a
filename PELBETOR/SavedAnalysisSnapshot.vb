' Saves the state of a Windows Forms analysis window to XML and writes it back. CaptureForm reads
' the form's own fields through reflection and records tables, scalars, scalar arrays, point
' lists, Chen diagnostics, ZedGraph curves, control state, tool strip items and experiment
' folders. Parse checks a stored payload whose root holds a fit element and a scientific element.
' RestoreForm applies a captured element to a form in ordered passes, so tables exist before
' controls are bound to them and bindings exist before control text is set.
' RestoreGridPresentation and PrepareRestoredPresentation reapply grid rows, captions and tab
' selections afterwards, and every restore runs inside SuspendedEvents, which detaches the form's
' own event handlers until it is disposed.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Linq
Imports ZedGraph

Friend Module SavedAnalysisSnapshot
    ''' <summary>
    ''' Limits reflection to fields declared by the concrete form type itself, public or not, so
    ''' inherited Form fields are never captured or restored. SuspendedEvents uses the same set when
    ''' looking for components.
    ''' </summary>
    Private ReadOnly Flags As BindingFlags = BindingFlags.DeclaredOnly Or BindingFlags.Instance Or _
                                        BindingFlags.Public Or BindingFlags.NonPublic
    Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' Field names, matched case-insensitively, that are never captured. Fields filters them out,
    ''' so restoring a snapshot leaves these values as the running form already has them.
    ''' </summary>
    Private ReadOnly Omitted As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "idproyecto", "idProyecto_guardado", "id_usuario", "cantidadPuntos", "cantidadPuntosIdentificacion",
        "bl_AjusteGrafica_guardado", "bl_guardadoAjustegrafica", "bl_Calcular_D", "bl_cbxD_formatamaño"}

    ''' <summary>
    ''' Loads a saved payload and accepts it only when the root is PelbeTorAnalysis with version "1"
    ''' and exactly two children, one named fit and one named scientific. Blank text or any other
    ''' shape throws InvalidDataException, and malformed XML surfaces as the reader's own exception.
    ''' </summary>
    Friend Function Parse(payload As String) As XElement
        If String.IsNullOrWhiteSpace(payload) Then Throw New InvalidDataException("No hay una copia completa del análisis.")
        ' DTDs are refused and no resolver is set, so the payload cannot pull in external
        ' entities. The character cap stops an oversized document while it is being read.
        Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing, .MaxCharactersInDocument = 33554432L}
        Using payloadReader As New StringReader(payload)
            Using reader As XmlReader = XmlReader.Create(payloadReader, settings)
                Dim result As XElement = XElement.Load(reader)
                ' With the count fixed at two, both named checks guarantee one fit and one
                ' scientific element in either order. An extra element, or a repeated one, fails.
                If result.Name <> "PelbeTorAnalysis" OrElse CStr(result.Attribute("version")) <> "1" OrElse result.Elements().Count <> 2 OrElse result.Element("fit") Is Nothing OrElse result.Element("scientific") Is Nothing Then Throw New InvalidDataException("El formato del análisis guardado no es compatible.")

                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Chooses the fields that make up a form's saved state: writable instance fields of the form's
    ''' own type, minus the Omitted names, the listed prefixes and the single excluded name. Ordinal
    ''' ordering by name makes CaptureForm emit elements in a stable order, and RestoreForm gets the
    ''' same set to look names up in.
    ''' </summary>
    Private Function Fields(form As Form) As FieldInfo()
        Return form.GetType().GetFields(Flags).Where(Function(field) Not field.IsInitOnly AndAlso Not field.IsLiteral AndAlso Not Omitted.Contains(field.Name) AndAlso Not field.Name.StartsWith("pendingSaved", StringComparison.Ordinal) AndAlso Not field.Name.StartsWith("fitStudio", StringComparison.Ordinal) AndAlso Not field.Name.StartsWith("scientific", StringComparison.Ordinal) AndAlso field.Name <> "arrangingDiffusion").OrderBy(Function(field) field.Name, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>
    ''' Whitelist of types stored as a single v element. Object is accepted here so that fields and
    ''' arrays declared as Object pass, while Value still rejects a value whose runtime type is
    ''' exactly Object.
    ''' </summary>
    Private Function ScalarType(type As Type) As Boolean
        Return type Is GetType(String) OrElse type Is GetType(Boolean) OrElse type Is GetType(Byte) OrElse type Is GetType(Short) OrElse type Is GetType(Integer) OrElse type Is GetType(Long) OrElse type Is GetType(Single) OrElse type Is GetType(Double) OrElse type Is GetType(Decimal) OrElse type Is GetType(Date) OrElse type Is GetType(Color) OrElse type Is GetType(Byte()) OrElse type Is GetType(Object)
    End Function

    ''' <summary>
    ''' Maps a stored type name back to a Type only through the same whitelist as ScalarType,
    ''' compared by FullName. The XML can therefore never name an arbitrary type to instantiate.
    ''' </summary>
    Private Function TypeNamed(name As String) As Type
        Dim known() As Type = {GetType(String), GetType(Boolean), GetType(Byte), GetType(Short), GetType(Integer),
                GetType(Long), GetType(Single), GetType(Double), GetType(Decimal), GetType(Date),
                GetType(Color), GetType(Byte()), GetType(Object)}
        For Each candidate As Type In known
            If candidate.FullName = name Then Return candidate
        Next

        Throw New InvalidDataException("Tipo no permitido en el análisis: " & name)
    End Function

    ''' <summary>
    ''' Serializes one scalar as a v element whose type attribute carries the runtime type's
    ''' FullName, or the marker null or DBNull, which ReadValue turns back into Nothing and
    ''' DBNull.Value.
    ''' </summary>
    Private Function Value(dataValue As Object) As XElement
        If dataValue Is Nothing Then Return New XElement("v", New XAttribute("type", "null"))
        If Convert.IsDBNull(dataValue) Then Return New XElement("v", New XAttribute("type", "DBNull"))

        Dim valueType As Type = dataValue.GetType()
        If Not ScalarType(valueType) OrElse valueType Is GetType(Object) Then Throw New InvalidDataException("No se puede guardar el tipo de dato " & valueType.FullName)

        Dim result As New XElement("v", New XAttribute("type", valueType.FullName))
        ' Floating values keep their exact IEEE bits in hexadecimal, and ReadValue reads only
        ' those bits back, so NaN payloads and negative zero survive; the R text is only the
        ' readable element value. For example, 1.0 is written with bits 3FF0000000000000 and text
        ' 1.
        If valueType Is GetType(Double) Then
            result.Add(New XAttribute("bits", BitConverter.DoubleToInt64Bits(CDbl(dataValue)).ToString("X16",
                Invariant)))
            result.Value = CDbl(dataValue).ToString("R", Invariant)
        ElseIf valueType Is GetType(Single) Then
            ' Single bits are taken from its four bytes read as an Int32, so 1.0F becomes
            ' 3F800000.
            result.Add(New XAttribute("bits", BitConverter.ToInt32(BitConverter.GetBytes(CSng(dataValue)), 0).ToString(
                "X8", Invariant)))
            result.Value = CSng(dataValue).ToString("R", Invariant)
        ElseIf valueType Is GetType(Color) Then
            ' Colors are stored as their ARGB integer, so a named color comes back as an unnamed
            ' color with the same channels.
            result.Value = CType(dataValue, Color).ToArgb().ToString(Invariant)
        ElseIf valueType Is GetType(Byte()) Then
            result.Value = Convert.ToBase64String(CType(dataValue, Byte()))
        ElseIf valueType Is GetType(Date) Then
            ' ToBinary keeps the DateTime Kind together with the ticks, so Date.FromBinary
            ' restores a value of the same kind.
            result.Value = CType(dataValue, Date).ToBinary().ToString(Invariant)
        Else
            ' The remaining whitelisted types are written as invariant text, the form
            ' Convert.ChangeType parses on reading. A Boolean becomes True or False.
            result.Value = Convert.ToString(dataValue, Invariant)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Inverse of Value. A missing element throws, an unknown type name throws through TypeNamed,
    ''' and for Double and Single only the bits attribute is used, never the text.
    ''' </summary>
    Private Function ReadValue(element As XElement) As Object
        If element Is Nothing Then Throw New InvalidDataException("Falta un valor del análisis.")

        Dim name As String = CStr(element.Attribute("type"))
        If name = "null" Then Return Nothing
        If name = "DBNull" Then Return DBNull.Value

        Dim valueType As Type = TypeNamed(name)
        If valueType Is GetType(Double) Then Return BitConverter.Int64BitsToDouble(Long.Parse(CStr(element.Attribute(
            "bits")), NumberStyles.HexNumber, Invariant))
        If valueType Is GetType(Single) Then Return BitConverter.ToSingle(BitConverter.GetBytes(Integer.Parse(
            CStr(element.Attribute("bits")), NumberStyles.HexNumber, Invariant)), 0)
        If valueType Is GetType(Color) Then Return Color.FromArgb(Integer.Parse(element.Value, Invariant))
        If valueType Is GetType(Byte()) Then Return Convert.FromBase64String(element.Value)
        If valueType Is GetType(Date) Then Return Date.FromBinary(Long.Parse(element.Value, Invariant))

        ' String, Boolean, the integer types and Decimal are parsed here from invariant text.
        ' Malformed text throws the conversion's FormatException, and out-of-range text throws its
        ' OverflowException.
        Return Convert.ChangeType(element.Value, valueType, Invariant)
    End Function

    ''' <summary>
    ''' Writes a DataTable as its column names and types, followed by one row element per row that
    ''' holds one v element per column in column order. Deleted rows are skipped because their
    ''' current values cannot be read, and any non-whitelisted column type stops the capture.
    ''' </summary>
    Private Function Table(sourceTable As DataTable) As XElement
        Dim result As New XElement("table", New XAttribute("tableName", sourceTable.TableName))
        Dim columns As New XElement("columns")
        For Each column As DataColumn In sourceTable.Columns
            If Not ScalarType(column.DataType) Then Throw New InvalidDataException("La tabla contiene un tipo no permitido.")

            columns.Add(New XElement("c", New XAttribute("name", column.ColumnName), New XAttribute("type", column.DataType.FullName)))
        Next

        result.Add(columns)
        For Each sourceRow As DataRow In sourceTable.Rows
            If sourceRow.RowState <> DataRowState.Deleted Then result.Add(New XElement("row", sourceRow.ItemArray.Select(Function(item) Value(item))))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Builds a new DataTable with the saved name and columns, so the restored table replaces the
    ''' form's previous instance instead of filling it.
    ''' </summary>
    Private Function ReadTable(element As XElement) As DataTable
        Dim result As New DataTable(CStr(element.Attribute("tableName")))
        For Each column As XElement In element.Element("columns").Elements("c")
            result.Columns.Add(CStr(column.Attribute("name")), TypeNamed(CStr(column.Attribute("type"))))
        Next

        For Each Rows As XElement In element.Elements("row")
            Dim values() As Object = Rows.Elements("v").Select(Function(item) ReadValue(item)).ToArray()
            ' Each row must carry exactly one value per column; a DBNull value fills a null cell.
            If values.Length <> result.Columns.Count Then Throw New InvalidDataException("Una fila guardada está incompleta.")

            result.Rows.Add(values)
        Next

        ' Marks every restored row Unchanged, so the table starts with no pending additions.
        result.AcceptChanges()
        Return result
    End Function

    ''' <summary>
    ''' Writes each point as three v elements for X, Y and Z, in list order, using the same
    ''' bit-exact Double encoding.
    ''' </summary>
    Private Function Points(sourcePoints As IPointList) As XElement
        Dim result As New XElement("points")
        For index As Integer = 0 To sourcePoints.Count - 1
            result.Add(New XElement("p", Value(sourcePoints(index).X), Value(sourcePoints(index).Y),
                Value(sourcePoints(index).Z)))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Produces a PointPairList whichever IPointList implementation was saved, and requires exactly
    ''' three numeric values per point.
    ''' </summary>
    Private Function ReadPoints(element As XElement) As PointPairList
        Dim result As New PointPairList()
        For Each point_ As XElement In element.Elements("p")
            Dim values() As Double = point_.Elements("v").Select(Function(item) CDbl(ReadValue(item))).ToArray()
            If values.Length <> 3 Then Throw New InvalidDataException("Una coordenada guardada está incompleta.")

            result.Add(values(0), values(1), values(2))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Writes a ChenIterationResult as eight values in a fixed order plus its RadiusPath entries. A
    ''' null result is marked empty, so ReadDiagnostic can return Nothing.
    ''' </summary>
    Private Function Diagnostic(data As ChenIterationResult) As XElement
        Dim result As New XElement("diagnostic")
        If data Is Nothing Then
            result.Add(New XAttribute("empty", True))
        Else
            result.Add(New XElement("values", Value(data.Converged), Value(data.Iterations), Value(data.RadiusAngstrom),
                Value(data.Factor), Value(data.ResidualAngstrom), Value(data.StepAngstrom), Value(data.ToleranceAngstrom),
                Value(data.FailureReason)))

            result.Add(New XElement("path", data.RadiusPath.Select(Function(radius) Value(radius))))
        End If


        Return result
    End Function

    Private Function ReadDiagnostic(element As XElement) As ChenIterationResult
        If element.Attribute("empty") IsNot Nothing Then Return Nothing

        Dim values() As Object = element.Element("values").Elements("v").Select(Function(item) ReadValue(item)).ToArray()
        If values.Length <> 8 Then Throw New InvalidDataException("El diagnóstico de Chen está incompleto.")

        ' Values are read back by position in the order Diagnostic wrote them, so that order and
        ' this constructor call must change together.
        Return New ChenIterationResult(CBool(values(0)), CInt(values(1)), CDbl(values(2)), CDbl(values(3)),
                CDbl(values(4)), CDbl(values(5)), CDbl(values(6)), CStr(values(7)),
                element.Element("path").Elements("v").Select(Function(item) CDbl(ReadValue(item))).ToList())
    End Function

    ''' <summary>
    ''' Captures a ZedGraph pane's titles, its X-axis reversal, and each curve's style and points.
    ''' Only LineItem curves can be saved; any other curve type throws instead of being dropped.
    ''' Widths and symbol sizes use R text for an exact round trip.
    ''' </summary>
    Private Function Curves(plot As ZedGraphControl) As XElement
        Dim graph As GraphPane = plot.GraphPane
        Dim result As New XElement("plot", New XAttribute("title", graph.Title.Text),
                                   New XAttribute("xTitle", graph.XAxis.Title.Text),
                                   New XAttribute("yTitle", graph.YAxis.Title.Text),
                                   New XAttribute("reverse", graph.XAxis.Scale.IsReverse))
        For Each sourceCurve As CurveItem In graph.CurveList
            Dim line As LineItem = TryCast(sourceCurve, LineItem)
            If line Is Nothing Then Throw New InvalidDataException("El gráfico contiene una serie no compatible con la recuperación.")

            result.Add(New XElement("curve", New XAttribute("label", sourceCurve.Label.Text),
                New XAttribute("visible", sourceCurve.IsVisible), New XAttribute("color", sourceCurve.Color.ToArgb()),
                New XAttribute("width", line.Line.Width.ToString("R", Invariant)),
                New XAttribute("line", line.Line.IsVisible), New XAttribute("symbol", CInt(line.Symbol.Type)),
                New XAttribute("size", line.Symbol.Size.ToString("R", Invariant)),
                New XAttribute("symbolVisible", line.Symbol.IsVisible), Points(sourceCurve.Points)))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Replaces every curve on the pane with the saved ones and restores each curve's style, then
    ''' lets ZedGraph recompute the axis ranges before repainting.
    ''' </summary>
    Private Sub RestoreCurves(plot As ZedGraphControl, element As XElement)
        Dim graph As GraphPane = plot.GraphPane
        graph.CurveList.Clear()
        graph.Title.Text = CStr(element.Attribute("title"))
        graph.XAxis.Title.Text = CStr(element.Attribute("xTitle"))
        graph.YAxis.Title.Text = CStr(element.Attribute("yTitle"))
        graph.XAxis.Scale.IsReverse = CBool(element.Attribute("reverse"))
        For Each curve As XElement In element.Elements("curve")
            Dim result As LineItem = graph.AddCurve(CStr(curve.Attribute("label")),
                ReadPoints(curve.Element("points")), Color.FromArgb(CInt(curve.Attribute("color"))),
                CType(CInt(curve.Attribute("symbol")), SymbolType))
            result.IsVisible = CBool(curve.Attribute("visible"))
            ' On every restored curve the legend entry is hidden and the symbols get a white fill,
            ' whatever the saved curve had.
            result.Label.IsVisible = False
            result.Line.Width = Single.Parse(CStr(curve.Attribute("width")), Invariant)
            result.Line.IsVisible = CBool(curve.Attribute("line"))
            result.Symbol.Size = Single.Parse(CStr(curve.Attribute("size")), Invariant)
            result.Symbol.IsVisible = CBool(curve.Attribute("symbolVisible"))
            result.Symbol.Fill = New Fill(Color.White)
        Next

        ' AxisChange runs after all curves are added, so the scale is fitted to the restored
        ' points.
        plot.AxisChange()
        plot.Refresh()
    End Sub

    ''' <summary>
    ''' Builds an element named by the caller, holding one child per captured field tagged with the
    ''' field's name, plus a folders element. How a field is stored depends first on its declared
    ''' type (DataTable, ChenIterationResult, PointPairList, scalar, scalar array) and otherwise on
    ''' its runtime value (graph, control, tool strip item). A field that matches none of these, or
    ''' a null DataTable, PointPairList or array, is left out.
    ''' </summary>
    Friend Function CaptureForm(form As Form, name As String) As XElement
        Dim result As New XElement(name)
        Dim fields_ As FieldInfo() = Fields(form)
        Dim tables As FieldInfo() = fields_.Where(Function(field) field.FieldType Is GetType(DataTable)).ToArray()
        ' Finds which DataTable field currently holds the given object, compared by reference.
        ' Data sources and bindings are therefore saved as a field name, and RestoreForm can point
        ' them at the table it rebuilt for that field. Sources that are not such a field give
        ' Nothing.
        Dim key As Func(Of Object, String) =
            Function(candidate) tables.Where(
            Function(field) ReferenceEquals(field.GetValue(form), candidate)).Select(
            Function(field) field.Name).FirstOrDefault()
        For Each field As FieldInfo In fields_
            Dim fieldValue As Object = field.GetValue(form)
            Dim Data As XElement = Nothing
            If field.FieldType Is GetType(DataTable) AndAlso fieldValue IsNot Nothing Then
                Data = Table(CType(fieldValue, DataTable))
            ElseIf field.FieldType Is GetType(ChenIterationResult) Then
                Data = Diagnostic(CType(fieldValue, ChenIterationResult))
            ElseIf field.FieldType Is GetType(PointPairList) AndAlso fieldValue IsNot Nothing Then
                Data = Points(CType(fieldValue, PointPairList))
            ElseIf ScalarType(field.FieldType) Then
                Data = New XElement("field", Value(fieldValue))
            ElseIf field.FieldType.IsArray AndAlso ScalarType(field.FieldType.GetElementType()) AndAlso fieldValue IsNot Nothing Then
                Dim sourceArray As Array = CType(fieldValue, Array)
                Dim lengths() As String = Enumerable.Range(0, sourceArray.Rank).Select(
                    Function(rank) sourceArray.GetLength(rank).ToString(Invariant)).ToArray()
                Data = New XElement("array", New XAttribute("type", field.FieldType.GetElementType().FullName),
                    New XAttribute("lengths", String.Join(",", lengths)))
                For Each item As Object In sourceArray
                    Data.Add(Value(item))
                Next
            ElseIf TypeOf fieldValue Is ZedGraphControl Then
                Data = Curves(CType(fieldValue, ZedGraphControl))
            ElseIf TypeOf fieldValue Is Control Then
                Dim currentControl As Control = CType(fieldValue, Control)
                Data = New XElement("control")
                ' GroupBox captions are saved along with editable text, so a caption changed at
                ' run time is restored.
                If TypeOf currentControl Is TextBoxBase OrElse TypeOf currentControl Is ComboBox OrElse
                   TypeOf currentControl Is GroupBox Then _
                    Data.Add(New XAttribute("text", currentControl.Text))
                If TypeOf currentControl Is CheckBox Then _
                    Data.Add(New XAttribute("checked", CType(currentControl, CheckBox).Checked))
                If TypeOf currentControl Is RadioButton Then _
                    Data.Add(New XAttribute("checked", CType(currentControl, RadioButton).Checked))
                If TypeOf currentControl Is TabControl Then _
                    Data.Add(New XAttribute("tab", CType(currentControl, TabControl).SelectedIndex))
                ' A combo bound to a DataTable field keeps only the field name as its source; an
                ' unbound combo saves its item list instead.
                If TypeOf currentControl Is ComboBox Then
                    Dim selector As ComboBox = CType(currentControl, ComboBox)
                    Dim source As String = key(selector.DataSource)
                    Data.Add(
                        New XAttribute("index", selector.SelectedIndex),
                        New XAttribute("display", selector.DisplayMember),
                        New XAttribute("valueMember", selector.ValueMember))
                    If source IsNot Nothing Then
                        Data.Add(New XAttribute("source", source))
                    Else
                        Data.Add(New XElement("items", selector.Items.Cast(Of Object).Select(
                                Function(valueItem) Value(valueItem))))
                    End If
                ElseIf TypeOf currentControl Is DataGridView Then
                    Dim grid As DataGridView = CType(currentControl, DataGridView)
                    Dim source As String = key(grid.DataSource)
                    If source IsNot Nothing Then Data.Add(New XAttribute("source", source))

                    ' For each row the grid records its visibility. Only cells of columns without
                    ' a DataPropertyName are saved, because bound cells come back through the
                    ' restored table.
                    For Each Rows As DataGridViewRow In grid.Rows
                        If Not Rows.IsNewRow Then
                            Data.Add(New XElement("rowState",
                                New XAttribute("index", Rows.Index), New XAttribute("visible", Rows.Visible)))
                            For Each cell As DataGridViewCell In Rows.Cells
                                If String.IsNullOrEmpty(grid.Columns(cell.ColumnIndex).DataPropertyName) Then _
                                    Data.Add(New XElement("cell", New XAttribute("row", Rows.Index),
                                        New XAttribute("column", cell.ColumnIndex),
                                        New XAttribute("color", cell.Style.BackColor.ToArgb()), Value(cell.Value)))
                            Next
                        End If
                    Next

                    ' The current cell position is stored as row and column attributes on the
                    ' control element itself.
                    If grid.CurrentCell IsNot Nothing Then _
                        Data.Add(New XAttribute("row", grid.CurrentCell.RowIndex),
                            New XAttribute("column", grid.CurrentCell.ColumnIndex))
                End If

                ' Only bindings whose source is a DataTable field are kept. The update modes are
                ' saved as integers so that RestoreForm can apply them in stages.
                For Each bound As Binding In currentControl.DataBindings
                    Dim source As String = key(bound.DataSource)
                    If source IsNot Nothing Then Data.Add(New XElement("binding", New XAttribute("property", bound.PropertyName),
                        New XAttribute("source", source), New XAttribute("field", bound.BindingMemberInfo.BindingField),
                        New XAttribute("mode", CInt(bound.DataSourceUpdateMode)),
                        New XAttribute("formatting", bound.FormattingEnabled),
                        New XAttribute("format", bound.FormatString),
                        New XAttribute("controlMode", CInt(bound.ControlUpdateMode))))
                Next

                ' A control with no recorded property and no kept binding produces no element.
                If Not Data.HasAttributes AndAlso Not Data.HasElements Then Data = Nothing
            ElseIf TypeOf fieldValue Is ToolStripTextBox Then
                Data = New XElement("toolText", New XAttribute("text", CType(fieldValue, ToolStripTextBox).Text))
            ElseIf TypeOf fieldValue Is ToolStripComboBox Then
                Dim selector As ToolStripComboBox = CType(fieldValue, ToolStripComboBox)
                Data = New XElement("toolCombo", New XAttribute("text", selector.Text),
                    New XAttribute("index", selector.SelectedIndex), New XElement("items",
                        selector.Items.Cast(Of Object).Select(Function(valueItem) Value(valueItem))))
            ElseIf TypeOf fieldValue Is ToolStripMenuItem Then
                Data = New XElement("menu", New XAttribute("checked", CType(fieldValue, ToolStripMenuItem).Checked))
            End If

            If Data IsNot Nothing Then
                Data.Add(New XAttribute("name", field.Name))
                result.Add(Data)
            End If
        Next
        ' Experiment folders are read from a fixed field name and saved as a separate folders
        ' element. Each DictionaryEntry becomes one folder child holding its key, path and
        ' selected flag.
        Dim carpetasexperimentos As carpetasExperimento = TryCast(form.GetType().GetField("carpetaexperimetos", Flags).GetValue(form), carpetasExperimento)
        Dim foldersData As XElement = New XElement("folders")
        For Each entry As DictionaryEntry In carpetasexperimentos
            Dim folder As carpetasYAseleccionadas = CType(entry.Value, carpetasYAseleccionadas)
            foldersData.Add(New XElement("folder",
                New XAttribute("key", CStr(entry.Key)),
                New XAttribute("path", folder.Carpeta),
                New XAttribute("selected", folder.Seleccionada)))
        Next entry

        result.Add(foldersData)

        Return result
    End Function

    ''' <summary>
    ''' Applies a snapshot made by CaptureForm to a form of the same type, with the form's own
    ''' handlers suspended. It works in four passes whose order matters: field values first, then
    ''' folders, data sources and bindings, then visible control state, and finally the saved
    ''' binding update modes.
    ''' </summary>
    Friend Sub RestoreForm(form As Form, stored As XElement)
        If stored Is Nothing Then Throw New InvalidDataException("Falta una ventana del análisis guardado.")
        ' The form's handlers stay detached for the whole restore, so the selection, text and
        ' check changes made here do not run the form's own logic until Dispose reattaches them.
        Using New SuspendedEvents(form)
            Dim fields_ As FieldInfo() = Fields(form)
            Dim byName As Dictionary(Of String, FieldInfo) = fields_.ToDictionary(Function(field) field.Name,
                Function(field) field, StringComparer.Ordinal)
            ' First pass: every saved element except folders must name a field of the form, or
            ' InvalidDataException is thrown. Data-valued elements replace that field's value;
            ' control, plot, tool and menu elements only pass the name check here and are applied
            ' later.
            For Each item As XElement In stored.Elements().Where(Function(element) element.Name <> "folders")
                Dim name As String = CStr(item.Attribute("name"))
                If name Is Nothing OrElse Not byName.ContainsKey(name) Then _
                    Throw New InvalidDataException("La ventana no reconoce el campo guardado " & name)
                Dim field_ As FieldInfo = byName(name)
                Select Case item.Name.LocalName
                    Case "table"
                        field_.SetValue(form, ReadTable(item))
                    Case "field"
                        field_.SetValue(form, ReadValue(item.Element("v")))
                    Case "points"
                        field_.SetValue(form, ReadPoints(item))
                    Case "diagnostic"
                        field_.SetValue(form, ReadDiagnostic(item))
                    Case "array"
                        ' Lengths are comma-separated, one per rank. At most three ranks are
                        ' allowed, each from 0 to 1,000,000.
                        Dim lengths As Integer() = CStr(item.Attribute("lengths")).Split(","c).Select(Function(text) Integer.Parse(
                            text, Invariant)).ToArray()
                        If lengths.Length > 3 OrElse lengths.Any(Function(length) length < 0 OrElse
                                                     length > 1000000) Then _
                            Throw New InvalidDataException("Dimensiones no válidas en el análisis.")
                        Dim values() As XElement = item.Elements("v").ToArray()
                        ' The product is built in a Long and checked after each factor, so it
                        ' cannot overflow and never exceeds 1,000,000 elements. For lengths 2 and
                        ' 3 the count is 6.
                        Dim count As Long = 1
                        For Each length As Integer In lengths
                            count *= length
                            If count > 1000000L Then _
                                Throw New InvalidDataException("La matriz guardada es demasiado grande.")
                        Next
                        Dim elementType As Type = TypeNamed(CStr(item.Attribute("type")))
                        ' The saved array must match the field's rank and element type exactly and
                        ' supply one v element per slot.
                        If Not field_.FieldType.IsArray OrElse field_.FieldType.GetArrayRank() <> lengths.Length OrElse
                           field_.FieldType.GetElementType() IsNot elementType OrElse count <> values.Length _
                            Then Throw New InvalidDataException(
                                "La matriz guardada está incompleta o tiene otro tipo.")
                        Dim restoredArray As Array = Array.CreateInstance(elementType, lengths)
                        ' Each flat index is split into per-rank indices with the last rank
                        ' varying fastest, matching CaptureForm's order. For lengths 2 and 3,
                        ' index 4 gives 4 mod 3 = 1 for the second rank, then 4 \ 3 = 1 and 1 mod
                        ' 2 = 1 for the first rank, so the value goes to slot (1, 1).
                        For index As Integer = 0 To restoredArray.Length - 1
                            Dim position As Integer = index
                            Dim indices(lengths.Length - 1) As Integer
                            For rank As Integer = lengths.Length - 1 To 0 Step -1
                                indices(rank) = position Mod lengths(rank)
                                position \= lengths(rank)
                            Next

                            restoredArray.SetValue(ReadValue(values(index)), indices)
                        Next

                        field_.SetValue(form, restoredArray)

                End Select
            Next

            ' The folder collection is rebuilt from scratch and replaces the form's previous
            ' instance.
            Dim folders = New carpetasExperimento()
            For Each folderType As XElement In stored.Element("folders").Elements("folder")
                folders.añadir(CStr(folderType.Attribute("key")), New carpetasYAseleccionadas() With {
                    .Carpeta = CStr(folderType.Attribute("path")),
                    .Seleccionada = CBool(folderType.Attribute("selected"))
            })
            Next
            form.GetType().GetField("carpetaexperimetos", Flags).SetValue(form, folders)
            ' Second pass: reconnect data sources and bindings to the table instances set in the
            ' first pass. Existing bindings are dropped first, since they still refer to the
            ' tables that were replaced.
            For Each controlData As XElement In stored.Elements("control")
                Dim currentControl As Control = CType(byName(CStr(controlData.Attribute("name"))).GetValue(form), Control)
                currentControl.DataBindings.Clear()
                ' A grid with a saved source is pointed at the DataTable that is now in that
                ' field.
                If TypeOf currentControl Is DataGridView AndAlso controlData.Attribute("source") IsNot Nothing Then _
                    CType(currentControl, DataGridView).DataSource = byName(CStr(controlData.Attribute(
                        "source"))).GetValue(form)
                If TypeOf currentControl Is ComboBox Then
                    Dim selector As ComboBox = CType(currentControl, ComboBox)
                    ' DataSource is cleared before Items is modified, and the members are set
                    ' before the new source is assigned, so the combo uses them when it binds.
                    selector.DataSource = Nothing
                    selector.Items.Clear()
                    selector.DisplayMember = CStr(controlData.Attribute("display"))
                    selector.ValueMember = CStr(controlData.Attribute("valueMember"))
                    If controlData.Attribute("source") IsNot Nothing Then
                        selector.DataSource = byName(CStr(controlData.Attribute("source"))).GetValue(form)

                    Else

                        For Each valueItem As XElement In controlData.Element("items").Elements("v")
                            selector.Items.Add(ReadValue(valueItem))

                        Next

                    End If

                    ' An index outside -1 to Count - 1 is ignored rather than applied, leaving the
                    ' combo's current selection.
                    Dim index As Integer = CInt(controlData.Attribute("index"))
                    If index >= -1 AndAlso index < selector.Items.Count Then selector.SelectedIndex = index
                End If

                For Each item As XElement In controlData.Elements("binding")
                    Dim formatting As Boolean = item.Attribute("formatting") IsNot Nothing AndAlso
                        CBool(item.Attribute("formatting"))
                    ' Bindings are created with update mode Never, so values written to controls
                    ' in the next pass do not flow back into the restored tables; the saved mode
                    ' is applied in the last pass. An element without formatting, format or
                    ' controlMode attributes falls back to defaults.
                    Dim bound As Binding = New Binding(CStr(item.Attribute("property")),
                        byName(CStr(item.Attribute("source"))).GetValue(form), CStr(item.Attribute("field")), formatting,
                        DataSourceUpdateMode.Never)
                    If item.Attribute("format") IsNot Nothing Then bound.FormatString = CStr(item.Attribute("format"))

                    If item.Attribute("controlMode") IsNot Nothing Then
                        bound.ControlUpdateMode = CType(CInt(item.Attribute("controlMode")),
                                                ControlUpdateMode)
                    End If

                    currentControl.DataBindings.Add(bound)
                Next
            Next

            ' Third pass: visible state for controls, tool strip items, menus and graphs. Elements
            ' of other kinds carry no such state and are ignored here.
            For Each Data As XElement In stored.Elements()
                Dim name As String = CStr(Data.Attribute("name"))
                Select Case Data.Name.LocalName
                    Case "control"
                        Dim currentControl As Control = CType(byName(name).GetValue(form), Control)
                        ' For a ComboBox, the text is set after its item list and index were
                        ' restored in the second pass.
                        If Data.Attribute("text") IsNot Nothing Then currentControl.Text = CStr(Data.Attribute("text"))
                        If TypeOf currentControl Is CheckBox Then CType(currentControl, CheckBox).Checked = CBool(
                            Data.Attribute("checked"))
                        If TypeOf currentControl Is RadioButton Then CType(currentControl, RadioButton).Checked = CBool(
                            Data.Attribute("checked"))
                        If TypeOf currentControl Is TabControl Then
                            Dim tabs As TabControl = CType(currentControl, TabControl)
                            Dim index As Integer = CInt(Data.Attribute("tab"))
                            If index >= -1 AndAlso index < tabs.TabPages.Count Then tabs.SelectedIndex = index
                        End If

                        If TypeOf currentControl Is DataGridView Then
                            Dim grid As DataGridView = CType(currentControl, DataGridView)

                            ' The bound position is moved to a row that stays visible, the saved
                            ' current row if visible, else the first visible row, since the grid
                            ' will not hide the row at the currency manager's position.
                            Dim visibleRows() As Integer = Data.Elements("rowState").Where(
                                Function(state) CBool(state.Attribute("visible"))).Select(
                                Function(state) CInt(state.Attribute("index"))).ToArray()
                            Dim savedRow As Integer = If(Data.Attribute("row") Is Nothing, -1, CInt(Data.Attribute("row")))
                            Dim position As Integer = If(visibleRows.Contains(savedRow), savedRow,
                                If(visibleRows.Length = 0, -1, visibleRows(0)))
                            If grid.DataSource IsNot Nothing AndAlso position >= 0 Then
                                Dim manager As CurrencyManager = TryCast(grid.BindingContext(
                                    grid.DataSource, grid.DataMember), CurrencyManager)
                                If manager IsNot Nothing AndAlso position < manager.Count Then manager.Position = position
                            End If

                            ' The current cell is cleared before rows are hidden, because a grid
                            ' refuses to hide the row that holds its current cell.
                            grid.CurrentCell = Nothing
                            For Each cell As XElement In Data.Elements("cell")
                                Dim row As Integer = CInt(cell.Attribute("row"))
                                Dim column As Integer = CInt(cell.Attribute("column"))
                                ' Positions are row and column indexes, so they land on the right
                                ' cells only when the restored source produces rows in the saved
                                ' order. A position beyond the grid throws.
                                If row >= grid.Rows.Count OrElse column >= grid.Columns.Count Then _
                                    Throw New InvalidDataException("No se puede recuperar una celda del ajuste.")

                                grid.Rows(row).Cells(column).Value = ReadValue(cell.Element("v"))
                                grid.Rows(row).Cells(column).Style.BackColor =
                                    Color.FromArgb(CInt(cell.Attribute("color")))
                            Next

                            For Each rowState As XElement In Data.Elements("rowState")
                                Dim row As Integer = CInt(rowState.Attribute("index"))
                                If row < 0 OrElse row >= grid.Rows.Count Then _
                                    Throw New InvalidDataException(
                                        "La fila guardada no está disponible.")

                                grid.Rows(row).Visible = CBool(rowState.Attribute("visible"))
                            Next

                            ' The saved current cell is reapplied only when its row index still
                            ' exists in the grid.
                            If Data.Attribute("row") IsNot Nothing AndAlso grid.Rows.Count > CInt(
                                Data.Attribute("row")) Then grid.CurrentCell =
                                grid.Rows(CInt(Data.Attribute("row"))).Cells(
                                CInt(Data.Attribute("column")))
                        End If

                    Case "toolText"
                        CType(byName(name).GetValue(form), ToolStripTextBox).Text =
                            CStr(Data.Attribute("text"))
                    ' The tool strip combo's items are replaced first, then the saved index and
                    ' text are applied, in that order.
                    Case "toolCombo"
                        Dim selector As ToolStripComboBox = CType(byName(name).GetValue(form), ToolStripComboBox)
                        selector.Items.Clear()
                        For Each valueItem As XElement In Data.Element("items").Elements("v")
                            selector.Items.Add(ReadValue(valueItem))

                        Next

                        selector.SelectedIndex = CInt(Data.Attribute("index"))
                        selector.Text = CStr(Data.Attribute("text"))
                    Case "menu"
                        CType(byName(name).GetValue(form), ToolStripMenuItem).Checked =
                            CBool(Data.Attribute("checked"))

                    Case "plot"
                        RestoreCurves(CType(byName(name).GetValue(form), ZedGraphControl), Data)
                End Select
            Next

            ' Last pass: with all values in place, each binding gets its saved
            ' DataSourceUpdateMode back, looked up by property name in the control's DataBindings
            ' collection.
            For Each controlData As XElement In stored.Elements("control")
                Dim currentControl As Control = CType(byName(CStr(controlData.Attribute("name"))).GetValue(form), Control)

                For Each item As XElement In controlData.Elements("binding")
                    currentControl.DataBindings(CStr(item.Attribute("property"))).DataSourceUpdateMode =
                        CType(CInt(item.Attribute("mode")), DataSourceUpdateMode)
                Next

            Next
        End Using
    End Sub

    ''' <summary>
    ''' Reapplies only row visibility, the currency position and the current cell for grids whose
    ''' saved element has rowState children, with the form's handlers suspended. Every saved row
    ''' index is checked before any row is touched, so a bad index throws without a partial change.
    ''' </summary>
    Friend Sub RestoreGridPresentation(form As Form, stored As XElement)
        Using New SuspendedEvents(form)
            For Each item As XElement In stored.Elements("control").Where(Function(element) element.Elements(
                    "rowState").Any())
                Dim field_ As FieldInfo = form.GetType().GetField(CStr(item.Attribute("name")), Flags)
                If field_ Is Nothing Then _
                    Throw New InvalidDataException("La tabla guardada no está disponible.")

                Dim grid As DataGridView = TryCast(field_.GetValue(form), DataGridView)
                If grid Is Nothing Then _
                    Throw New InvalidDataException("El control guardado no es una tabla.")

                Dim states() As XElement = item.Elements("rowState").ToArray()
                For Each state As XElement In states
                    Dim row As Integer = CInt(state.Attribute("index"))
                    If row < 0 OrElse row >= grid.Rows.Count _
                        Then Throw New InvalidDataException("La fila guardada no está disponible.")
                Next
                Dim selected As Integer =
                    If(item.Attribute("row") Is Nothing, -1, CInt(item.Attribute(
                    "row")))
                Dim column As Integer =
                    If(item.Attribute("column") Is Nothing, -1, CInt(
                    item.Attribute("column")))
                Dim visibleRows() As Integer =
                    states.Where(Function(state) CBool(state.Attribute(
                    "visible"))).Select(
                    Function(state) CInt(state.Attribute(
                    "index"))).ToArray()
                ' The bound position follows the same rule as RestoreForm: the saved row if it is
                ' visible, otherwise the first visible row, otherwise none. With visible rows 2
                ' and 5 and saved row 0, the position becomes 2.
                Dim position As Integer = If(visibleRows.Contains(
                    selected), selected,
                    If(visibleRows.Length = 0, -1, visibleRows(
                    0)))
                If grid.DataSource IsNot Nothing AndAlso position >= 0 Then
                    Dim manager As CurrencyManager = TryCast(grid.BindingContext(
                        grid.DataSource, grid.DataMember), CurrencyManager)
                    If manager IsNot Nothing AndAlso position <
                        manager.Count Then manager.Position = position
                End If

                ' Clearing the current cell first lets any row, including the previously current
                ' one, be hidden.
                grid.CurrentCell = Nothing
                For Each state As XElement In states
                    grid.Rows(CInt(state.Attribute("index"))).Visible =
                        CBool(
                        state.Attribute("visible"))
                Next

                ' The current cell is set only on a visible row and a visible column that are both
                ' in range; otherwise the grid is left with no current cell.
                If selected >= 0 AndAlso selected < grid.Rows.Count AndAlso
                       column >= 0 AndAlso column < grid.Columns.Count AndAlso
                       grid.Rows(selected).Visible AndAlso grid.Columns(column).Visible Then _
                    grid.CurrentCell = grid.Rows(selected).Cells(column)
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Runs the caller's preparation with events suspended, then reapplies the saved GroupBox
    ''' captions and tab selections, which that preparation may have changed. Only GroupBox fields
    ''' take text here, and out-of-range tab indexes are ignored.
    ''' </summary>
    Friend Sub PrepareRestoredPresentation(form As Form, stored As XElement, prepare As Action)
        Using New SuspendedEvents(form)
            prepare.Invoke()
            For Each item As XElement In stored.Elements("control").Where(
                    Function(element) element.Attribute("text") IsNot Nothing)
                Dim group As GroupBox = TryCast(
                    form.GetType().GetField(
                    CStr(item.Attribute("name")), Flags).GetValue(form), GroupBox)
                If group IsNot Nothing Then _
                    group.Text = CStr(item.Attribute("text"))
            Next

            For Each item As XElement In stored.Elements("control").Where(
                Function(element) element.Attribute("tab") IsNot Nothing)
                Dim tabs As TabControl = TryCast(
                    form.GetType().GetField(
                    CStr(item.Attribute("name")), Flags).GetValue(form), TabControl)
                Dim index As Integer = CInt(
                    item.Attribute("tab"))
                If tabs IsNot Nothing AndAlso index >= -1 AndAlso index <
                   tabs.TabPages.Count Then _
                    tabs.SelectedIndex = index
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Disposable scope that silences a form's own event handlers. On construction it swaps each
    ''' covered component's event list for a new list without those handlers, and Dispose puts them
    ''' back. Handlers whose target is any other object stay attached throughout.
    ''' </summary>
    Private NotInheritable Class SuspendedEvents
        Implements IDisposable
        ''' <summary>
        ''' Each covered component paired with its original event list. The list prevents covering a
        ''' component twice and names the lists to dispose at the end.
        ''' </summary>
        Private ReadOnly saved As List(Of KeyValuePair(Of Component, EventHandlerList)) = New List(Of KeyValuePair(Of Component, EventHandlerList))()
        ''' <summary>
        ''' Handlers taken out, stored as the component, the event key and a single delegate, and
        ''' reattached one by one on Dispose.
        ''' </summary>
        Private ReadOnly suspended As List(Of Tuple(Of Component, Object, [Delegate])) = New List(Of Tuple(Of Component, Object, [Delegate]))()
        Private ReadOnly owner As Form
        ''' <summary>
        ''' The private field on Component that holds its EventHandlerList, found as the only
        ''' non-public instance field of that type.
        ''' </summary>
        Private Shared ReadOnly EventsField As FieldInfo = GetType(Component).GetFields(
            BindingFlags.Instance Or BindingFlags.NonPublic).Single(
            Function(field) field.FieldType Is GetType(EventHandlerList))

        ''' <summary>
        ''' Covers the form and, through Suspend's recursion, every control in its Controls tree. It
        ''' then covers each non-control component stored in the form's own fields, such as tool
        ''' strip items.
        ''' </summary>
        Friend Sub New(form As Form)
            owner = form
            Suspend(form)
            For Each field_ As FieldInfo In form.GetType().GetFields(Flags)
                Dim child As Component = TryCast(field_.GetValue(form), Component)
                If child IsNot Nothing AndAlso Not TypeOf child Is Control Then Suspend(child)
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds one component's event list. It walks the original list's linked entries through
        ''' reflection, sends delegates whose target is the owner form to suspended, and copies all
        ''' others into a fresh list that then replaces the original. It recurses into child
        ''' controls and skips a component already covered.
        ''' </summary>
        Private Sub Suspend(target As Component)
            If Not saved.Any(Function(pair) ReferenceEquals(pair.Key, target)) Then
                Dim existing As EventHandlerList = TryCast(EventsField.GetValue(target), EventHandlerList)
                Dim empty As EventHandlerList = New EventHandlerList()
                saved.Add(New KeyValuePair(Of Component, EventHandlerList)(target, existing))
                If existing IsNot Nothing Then
                    ' The head entry is found as the list's only instance field whose type is
                    ' nested in EventHandlerList. Each entry has an Object key, a delegate and a
                    ' link to the next entry of its own type, and the Single calls below pick
                    ' these out by field type.
                    Dim bucketField As FieldInfo = GetType(EventHandlerList).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Single(
                        Function(field) field.FieldType.DeclaringType Is GetType(EventHandlerList))
                    Dim bucket As Object = bucketField.GetValue(existing)
                    While bucket IsNot Nothing

                        Dim candidates() As FieldInfo = bucket.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                        Dim key As Object = candidates.Single(
                            Function(field) field.FieldType Is GetType(Object)).GetValue(bucket)
                        Dim handler As [Delegate] = TryCast(candidates.Single(
                            Function(field) GetType([Delegate]).IsAssignableFrom(field.FieldType)).GetValue(bucket), [Delegate])
                        If handler IsNot Nothing Then
                            ' A multicast delegate is split, so only the form's own handlers are
                            ' held back while other handlers on the same event keep running.
                            For Each invoked As [Delegate] In handler.GetInvocationList()
                                If ReferenceEquals(invoked.Target, owner) Then
                                    suspended.Add(Tuple.Create(target, key, invoked))
                                Else
                                    empty.AddHandler(key, invoked)
                                End If
                            Next
                        End If

                        bucket = candidates.Single(
                            Function(field) field.FieldType Is bucket.GetType()).GetValue(bucket)
                    End While
                End If

                ' The new list is installed even when the component had none, so every covered
                ' component has a list for Dispose to add handlers to.
                EventsField.SetValue(target, empty)
                Dim currentControl As Control = TryCast(target, Control)
                If currentControl IsNot Nothing Then
                    For Each child As Control In currentControl.Controls
                        Suspend(child)
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds each suspended handler back to the list currently installed on its component, the
        ''' one Suspend created, then disposes the original lists, which no component refers to any
        ''' longer.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each entry As Tuple(Of Component, Object, [Delegate]) In suspended
                CType(EventsField.GetValue(entry.Item1), EventHandlerList).AddHandler(entry.Item2, entry.Item3)
            Next

            ' Original lists are disposed only after all handlers are reattached. A component that
            ' had no list has Nothing saved and is skipped.
            For Each pair In saved
                If pair.Value IsNot Nothing Then pair.Value.Dispose()
            Next
        End Sub
    End Class
End Module
