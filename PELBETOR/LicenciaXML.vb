Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Xml
Imports System.Xml.Serialization

Imports System.Management

''' <summary>
''' Helpers that write and read a License.xml file and check this machine's serial number, host name
''' and MAC against the df_prueba table, using the connection string keyed by servidor.
''' </summary>
Module LicenciaXML


    ''' <summary>
    ''' Fichero de configuración ConexionBD
    ''' </summary>
    ''' <remarks></remarks>
    Private servidor As String = "bbddServerMySQLLocalHost"
    ''' <summary>
    ''' Set to True by Leer_n_serie when its query throws, and read by Comprobar_fecha to return
    ''' "Socket" instead of "False" for an empty result; no code here sets it back to False, so once
    ''' set it stays True for the rest of the process.
    ''' </summary>
    Private error_conexion As Boolean = False


    ''' <summary>
    ''' Builds XML from an XSD tree by recursion. Each xs:element becomes an element named after its
    ''' name attribute, gets fixed text if its name is one of the known fields, is filled with its
    ''' own children by a recursive call, and is then appended to element, or to the document itself
    ''' when element is Nothing. Schema, complexType and sequence nodes are passed through with the
    ''' same parent, and xs:attribute adds an empty attribute to the current parent. Start it with
    ''' the schema node and element = Nothing.
    ''' </summary>
    Public Sub CreateXMLPRUEBA(ByVal xsdNode As XmlNode, ByVal element As XmlElement, ByRef xml As XmlDocument, ByVal dt_expiracion As DateTime, ByVal n_serie As String)

        ' Keeps the MacAddress of the last adapter reporting IPEnabled, so with several active
        ' adapters the enumeration order decides which one is used; mac stays empty if none is
        ' enabled. The query is repeated on every recursive call.
        Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim mac As String = ""

        For Each item As System.Management.ManagementObject In mc.GetInstances()
            If CBool(item("IPEnabled")) Then
                mac = item("MacAddress").ToString()
            End If
        Next

        Dim seguridad As New SecurityManager
        Dim childNodes As XmlNodeList
        If xsdNode.HasChildNodes Then
            childNodes = xsdNode.ChildNodes

            For Each xd As XmlNode In childNodes


                If xd.Name = "xs:element" Then
                    ' An xs:element without a name attribute makes Attributes("name") Nothing, and
                    ' this line then throws NullReferenceException.
                    Dim axy As XmlElement = xml.CreateElement(xd.Attributes("name").Value)

                    ' Each of the following independent checks fills at most one known field; an
                    ' element with any other name gets no text and only receives children from the
                    ' recursion below.
                    If axy.Name = "Nombre" Then
                        axy.InnerText = "Marcel"
                    End If

                    If axy.Name = "NombreEquipo" Then
                        Dim host_name As String = Net.Dns.GetHostName()
                        axy.InnerText = host_name
                    End If

                    If axy.Name = "MAC" Then

                        axy.InnerText = mac
                    End If

                    If axy.Name = "FechaExpiracion" Then

                        ' CStr formats the date with the current culture, so the text written here
                        ' depends on the regional settings of the machine that creates the file;
                        ' Leer_License_xml later hands it back as an unparsed string.
                        axy.InnerText = CStr(dt_expiracion)
                    End If

                    If axy.Name = "NumeroSerie" Then
                        axy.InnerText = n_serie
                    End If


                    If axy.Name = "BBDDLocal" Then

                        axy.InnerText = "PelbeTor.accdb"

                    End If


                    If axy.Name = "Host" Then
                        ' Host, UsuarioHost, BBDDHost and BBDDHostPass are stored in the
                        ' slash-separated form produced by Getnombre_st, not as the plain strings.
                        axy.InnerText = seguridad.Getnombre_st("db.host.example")

                    End If

                    If axy.Name = "UsuarioHost" Then
                        axy.InnerText = seguridad.Getnombre_st("DB_USER_PLACEHOLDER")

                    End If


                    If axy.Name = "BBDDHost" Then
                        axy.InnerText = seguridad.Getnombre_st("DB_NAME_PLACEHOLDER")

                    End If

                    If axy.Name = "BBDDHostPass" Then
                        axy.InnerText = seguridad.Getnombre_st("")

                    End If

                    If axy.Name = "Viscosimetro" Then
                        axy.InnerText = "No"

                    End If

                    If axy.Name = "Microfriccion" Then
                        axy.InnerText = "No"

                    End If

                    If axy.Name = "Errores" Then
                        axy.InnerText = "No"

                    End If


                    If axy.Name = "PesoMolecular" Then
                        axy.InnerText = "No"

                    End If

                    If axy.Name = "SuprimirDisolvente" Then
                        axy.InnerText = "No"

                    End If


                    If axy.Name = "SecCompensaConv" Then
                        axy.InnerText = "No"

                    End If


                    If axy.Name = "Comparacion" Then
                        axy.InnerText = "No"

                    End If


                    ' Recursing before the append lets the new element collect its own child
                    ' elements and attributes first, with axy as their parent.
                    CreateXMLPRUEBA(xd, axy, xml, dt_expiracion, n_serie)

                    ' With no parent the element becomes the document element; XmlDocument accepts
                    ' only one, so a schema with two top-level xs:element nodes makes the second
                    ' AppendChild throw.
                    If IsNothing(element) Then
                        xml.AppendChild(axy)
                    Else
                        element.AppendChild(axy)
                    End If
                End If

                If xd.Name = "xs:attribute" Then
                    ' The attribute goes on the parent element passed in, which must not be
                    ' Nothing at this point.
                    element.SetAttribute(xd.Attributes("name").Value, "")
                End If

                If xd.Name = "xs:complexType" OrElse xd.Name = "xs:sequence" OrElse xd.Name = "xs:schema" Then
                    CreateXMLPRUEBA(xd, element, xml, dt_expiracion, n_serie)
                End If
            Next

        End If

    End Sub


    ''' <summary>
    ''' Adds one df_prueba row for this machine. The SELECT fetches at most the newest row, so that
    ''' Fill gives the table its column layout and the command builder can derive the INSERT that
    ''' Update sends for the added row. Values are set by position, so the column order of df_prueba
    ''' must be: 1 serial, 2 start, 3 end, 4 day count, 5 MAC, 6 host name. Column 0 is not set.
    ''' </summary>
    Public Sub Crear_id_prueba(ByVal n_serie As String, ByVal f_inico As DateTime, ByVal f_fin As DateTime)

        Using connection As New MySql.Data.MySqlClient.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings(servidor).ToString)

            Dim Select_df_prueba As String = "Select * from df_prueba ORDER BY id_prueb DESC LIMIT 0,1"

            Dim table As New DataTable
            Dim adapter_df_prueba As New MySql.Data.MySqlClient.MySqlDataAdapter(Select_df_prueba, connection)
            Dim builder As New MySql.Data.MySqlClient.MySqlCommandBuilder(adapter_df_prueba)
            Try
                With connection
                    If .State = ConnectionState.Open Then .Close()
                    .Open()
                    adapter_df_prueba.Fill(table)
                    .Close()
                End With


                Dim row_df_prueba As DataRow = table.NewRow

                row_df_prueba(1) = n_serie
                row_df_prueba(2) = f_inico
                row_df_prueba(3) = f_fin
                ' Comprobar_fecha adds this column as a number of days to the start date and
                ' requires the end date to be no earlier than the result.
                row_df_prueba(4) = 1

                Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
                Dim mac As String = ""
                Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()

                ' Same last-IP-enabled-adapter rule as CreateXMLPRUEBA, so on an unchanged machine
                ' the stored MAC matches the one written into License.xml.
                For Each item As System.Management.ManagementObject In moc
                    If CBool(item("IPEnabled")) Then
                        mac = item("MacAddress").ToString()
                    End If
                Next
                row_df_prueba(5) = mac.ToString

                Dim host_name As String = Net.Dns.GetHostName()

                row_df_prueba(6) = host_name.ToString

                table.Rows.Add(row_df_prueba)


                With connection
                    If .State = ConnectionState.Open Then .Close()
                    .Open()
                    ' Update runs the builder's INSERT for the row added above; the row fetched by
                    ' Fill is unchanged and is not written back.
                    adapter_df_prueba.Update(table)
                    .Close()
                End With
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Information", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Returns the MAC by the same rule as the other methods here: the last IP-enabled adapter, or
    ''' an empty string when none is enabled.
    ''' </summary>
    Public Function Leer_mi_MAC() As String

        Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim mac As String = ""
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()

        For Each item As System.Management.ManagementObject In moc
            If CBool(item("IPEnabled")) Then
                mac = item("MacAddress").ToString()
            End If
        Next

        Return mac

    End Function

    ''' <summary>
    ''' Returns every df_prueba row whose numero_prueba equals n_s, with Nothing sent as an empty
    ''' string. On a failed query the message is shown, error_conexion is set and the table comes
    ''' back empty, which is how Comprobar_fecha tells "Socket" from "False".
    ''' </summary>
    Public Function Leer_n_serie(ByVal n_s As String) As DataTable

        Dim table As New DataTable()

        Using connection As New MySql.Data.MySqlClient.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings(servidor).ToString)

            Dim Select_df_prueba As String = "Select  * from df_prueba  where numero_prueba = @numero_prueba"

            Dim adapter_df_prueba As New MySql.Data.MySqlClient.MySqlDataAdapter(Select_df_prueba, connection)
            adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@numero_prueba", If(n_s, ""))


            Dim builder As New MySql.Data.MySqlClient.MySqlCommandBuilder(adapter_df_prueba)

            Try
                With connection
                    If .State = ConnectionState.Open Then .Close()
                    .Open()
                    adapter_df_prueba.Fill(table)
                    .Close()
                End With
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Information", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                error_conexion = True
            End Try

        End Using

        Return table
    End Function

    ''' <summary>
    ''' Reports whether this machine is already in df_prueba by host name or MAC. Any failure counts
    ''' as found: the inner Catch covers the query, and the outer one covers building the
    ''' connection, for example a missing connection string entry that makes
    ''' ConnectionStrings(servidor) Nothing.
    ''' </summary>
    Public Function Comprobar_existe_host_name_mac() As Boolean

        Dim host_name As String = Net.Dns.GetHostName()

        Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim mac As String = ""
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
        Dim resul As Boolean = False

        For Each item As System.Management.ManagementObject In moc
            If CBool(item("IPEnabled")) Then
                mac = item("MacAddress").ToString()
            End If
        Next

        Dim table As New DataTable()

        Try
            Using connection As New MySql.Data.MySqlClient.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings(servidor).ToString)

                Dim Select_df_prueba As String = "Select  * from df_prueba  where Host_name = @host_name OR MAC = @mac"

                Dim adapter_df_prueba As New MySql.Data.MySqlClient.MySqlDataAdapter(Select_df_prueba, connection)
                adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@host_name", If(host_name, ""))
                adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@mac", If(mac, ""))


                Dim builder As New MySql.Data.MySqlClient.MySqlCommandBuilder(adapter_df_prueba)

                Try
                    With connection
                        If .State = ConnectionState.Open Then .Close()
                        .Open()
                        adapter_df_prueba.Fill(table)
                        .Close()
                    End With
                Catch ex As Exception
                    System.Windows.MessageBox.Show(ex.Message, "Information", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                    resul = True
                End Try

            End Using

            ' A non-empty result gives True; otherwise resul keeps the value left by the Catch,
            ' which is True after a failed query and False after a successful one.
            If table.Rows.Count > 0 Then
                resul = True
            Else
                If resul = False Then
                    resul = False
                End If
            End If

        Catch ex As Exception
            resul = True
            System.Windows.MessageBox.Show(ex.Message, "Information", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
        End Try


        Return resul


    End Function

    ''' <summary>
    ''' Returns one of three values: a message naming the host when any row matches the serial, the
    ''' host name or the MAC; "No existe" when the query succeeded with no match; and Nothing when
    ''' the query failed, since resul is then never assigned.
    ''' </summary>
    Public Function Comprobar_n_s_prueba(ByVal n_serie As String) As String
        Dim resul As String = Nothing
        Dim host_name As String = Net.Dns.GetHostName()

        Dim mc As System.Management.ManagementClass = New System.Management.ManagementClass("Win32_NetworkAdapterConfiguration")
        Dim mac As String = ""
        Dim moc As System.Management.ManagementObjectCollection = mc.GetInstances()
        Dim error_consulta As Boolean = False

        For Each item As System.Management.ManagementObject In moc
            If CBool(item("IPEnabled")) Then
                mac = item("MacAddress").ToString()
            End If
        Next

        Dim table As New DataTable()

        Using connection As New MySql.Data.MySqlClient.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings(servidor).ToString)

            Dim Select_df_prueba As String = "Select  * from df_prueba  where numero_prueba = @numero_prueba OR Host_name = @host_name OR MAC = @mac"

            Dim adapter_df_prueba As New MySql.Data.MySqlClient.MySqlDataAdapter(Select_df_prueba, connection)
            adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@numero_prueba", If(n_serie, ""))
            adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@host_name", If(host_name, ""))
            adapter_df_prueba.SelectCommand.Parameters.AddWithValue("@mac", If(mac, ""))


            Dim builder As New MySql.Data.MySqlClient.MySqlCommandBuilder(adapter_df_prueba)

            Try
                With connection
                    If .State = ConnectionState.Open Then .Close()
                    .Open()
                    adapter_df_prueba.Fill(table)
                    .Close()
                End With
            Catch ex As Exception
                System.Windows.MessageBox.Show(ex.Message, "Information", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                error_consulta = True
            End Try

        End Using

        If table.Rows.Count > 0 Then
            ' The message names the host even when the match came from the serial number or the
            ' MAC alone.
            resul = "The Host name '" + host_name + "' is still in database, contact to www.pelbetor.com"
        Else
            If error_consulta = False Then
                resul = "No existe"
            End If
        End If

        Return resul
    End Function

    ''' <summary>
    ''' Scans the file with a forward-only reader: a NumeroSerie start tag raises a flag, text read
    ''' while the flag is raised is kept, and the next end tag lowers it. The last such text is
    ''' returned. Nothing comes back for a missing or unreadable file, for a file with no
    ''' NumeroSerie element, or for an empty one, which yields no Text node.
    ''' </summary>
    Public Function Leer_n_serie_xml(ByVal path As String) As String
        Leer_n_serie_xml = Nothing
        Try
            Dim es_si As Boolean = False
            Dim r_n_s As New XmlTextReader(path)
            ' With no resolver, external DTDs and entities named in the file are not fetched.
            r_n_s.XmlResolver = Nothing
            While r_n_s.Read()
                Select Case r_n_s.NodeType
                    Case XmlNodeType.Element
                        If r_n_s.Name = "NumeroSerie" Then
                            es_si = True
                        End If
                    Case XmlNodeType.Text

                        If es_si = True Then
                            Leer_n_serie_xml = r_n_s.Value
                        End If
                    Case XmlNodeType.EndElement
                        If es_si = True Then
                            es_si = False
                        End If
                End Select
            End While
        Catch ex As Exception

            Leer_n_serie_xml = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads several License.xml fields into the ByRef arguments with the flag technique of
    ''' Leer_n_serie_xml: NumeroSerie to si, Nombre to pv, NombreEquipo to cn, MAC to mac, and
    ''' FechaExpiracion to both ep and sed. Arguments whose element is absent keep their values, and
    ''' any exception is swallowed after earlier fields have already been assigned.
    ''' </summary>
    Public Sub Leer_License_xml(ByVal path As String, ByRef pv As String, ByRef cn As String, ByRef si As String, ByRef lt As String, ByRef sed As String, ByRef ep As String, ByRef mac As String)
        Try
            Dim es_si As Boolean = False
            Dim es_pv As Boolean = False
            Dim es_cn As Boolean = False
            Dim es_nombre As Boolean = False
            Dim es_apellido As Boolean = False
            Dim es_ep As Boolean = False
            Dim es_mac As Boolean = False
            Dim r_n_s As New XmlTextReader(path)
            r_n_s.XmlResolver = Nothing
            While r_n_s.Read()
                Select Case r_n_s.NodeType
                    Case XmlNodeType.Element
                        If r_n_s.Name = "NumeroSerie" Then
                            es_si = True
                        End If

                        If r_n_s.Name = "Nombre" Then
                            es_pv = True
                            es_nombre = True
                        End If

                        If r_n_s.Name = "NombreEquipo" Then
                            es_cn = True

                        End If

                        If r_n_s.Name = "MAC" Then
                            es_mac = True

                        End If

                        If r_n_s.Name = "FechaExpiracion" Then
                            es_ep = True

                        End If

                    Case XmlNodeType.Text

                        If es_si = True Then
                            si = r_n_s.Value
                        End If

                        If es_pv = True Then
                            pv = r_n_s.Value

                            ' The value PRUEBA is shown as Evaluation and also copied into lt; for
                            ' any other name lt is left as the caller passed it.
                            If pv = "PRUEBA" Then
                                pv = "Evaluation"
                                lt = pv
                            End If

                        End If

                        If es_cn = True Then
                            cn = r_n_s.Value

                            If cn = "PRUEBA" Then
                                cn = "Evaluation"
                            End If

                        End If

                        If es_mac = True Then
                            mac = r_n_s.Value

                        End If

                        If es_ep = True Then
                            ep = r_n_s.Value
                            sed = r_n_s.Value
                        End If
                    ' Every end tag clears all flags, which works because the fields are sibling
                    ' elements holding only text.
                    Case XmlNodeType.EndElement
                        If es_si = True Then
                            es_si = False
                        End If
                        If es_pv = True Then
                            es_pv = False
                        End If

                        If es_cn = True Then
                            es_cn = False
                        End If

                        If es_nombre = True Then
                            es_nombre = False
                        End If

                        If es_apellido = True Then
                            es_apellido = False
                        End If

                        If es_ep = True Then
                            es_ep = False
                        End If

                        If es_mac = True Then
                            es_mac = False
                        End If

                End Select
            End While
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the first IPv4 address resolved for this host name, skipping IPv6 entries, and
    ''' throws when there is none.
    ''' </summary>
    Public Function GetLocalIP() As String

        Dim host As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())
        For Each ip As IPAddress In host.AddressList
            If ip.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                Return ip.ToString()
            End If
        Next

        Throw New InvalidOperationException("No se encuentra una dirección IPv4 para el equipo local.")

    End Function

    ''' <summary>
    ''' Sends a GET to an external service and returns its whole response body as text without
    ''' checking it; network errors from GetResponse are not caught here.
    ''' </summary>
    Public Function GetGlobalIP() As String

        Dim request = CType(WebRequest.Create(New Uri("http://ipreflect.example/reflect/curip.php")), HttpWebRequest)
        request.Method = "GET"

        Dim response = CType(request.GetResponse(), HttpWebResponse)
        Dim str = New StreamReader(response.GetResponseStream()).ReadToEnd()

        response.Close()
        Return str

    End Function

    ''' <summary>
    ''' Returns the licence state as a string: "License" when no serial can be read from License.xml
    ''' in the startup folder, "Socket" when the serial lookup failed, "False" when the serial is
    ''' not found, when the date window or period check fails, or when any exception occurs, and
    ''' "True" otherwise.
    ''' </summary>
    Public Function Comprobar_fecha() As String

        Try
            'comprobar estado aplicacion  - ok - error socket - caducado
            Dim n_s As String = Leer_n_serie_xml(Application.StartupPath & "\License.xml")
            If IsNothing(n_s) Then
                Return "License"
            End If

            Dim dt_n_s As New DataTable()
            dt_n_s = Leer_n_serie(n_s)
            ' Both checks test for an empty result, and error_conexion decides which of the two
            ' applies. With several matching rows only the first is used.
            If dt_n_s.Rows.Count = 0 And error_conexion = False Then
                Return "False"
            End If

            If dt_n_s.Rows.Count = 0 And error_conexion = True Then
                Return "Socket"
            End If

            ' Columns are read by position, in the layout written by Crear_id_prueba: 2 start, 3
            ' end, 4 day count. A DBNull in any of them throws and ends in "False".
            Dim dr As DataRow = dt_n_s.Rows(0)

            Dim fecha_Inicio_general As Date = dr(2)
            Dim fecha_Fin_general As Date = dr(3)
            Dim fecha_actual As Date = Now()
            Dim f_f_d As Date = dr(2)

            ' Example: with a day count of 30, a row passes only if its end date is at least 30
            ' days after its start; a row written by Crear_id_prueba holds 1, so one day is
            ' enough.
            f_f_d = f_f_d.AddDays(dr(4))
            'comprobar fecha instalacion
            If fecha_actual > fecha_Fin_general Then
                Return "False"
            End If

            ' Together with the check above, the current time must lie between start and end, both
            ' inclusive.
            If fecha_Inicio_general > fecha_actual Then
                Return "False"
            End If
            'comprobar periodo ultilizacion
            If fecha_Fin_general < f_f_d Then
                Return "False"
            End If

            Return "True"
        Catch ex As Exception
            Return "False"

        End Try

    End Function

End Module
