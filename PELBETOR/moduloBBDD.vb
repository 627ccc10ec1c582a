' Data-access entry points for the local build. They read language catalogues from the local
' SQLite file and build user and organization tables from either the signed-in cloud session or a
' built-in default profile. Local profile reads and writes share one lock and one XML file in the
' data directory, and a saved file replaces the built-in default row. Work-folder calls are
' forwarded to DeviceWorkspaces, and the remote connection and device-registration calls always
' throw NotSupportedException.
Imports System.Security.Cryptography
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports MySql.Data
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Reflection
Imports System.Security.Principal
Imports PELBETOR.GlobalVariables
Imports System.Data.SQLite
Imports PELBETOR.ModuleTraduccio

Module moduloBBDD
    ''' <summary>
    ''' Serialises access to local-profile.xml between ReadLocalProfileTable and Guardar_PerfilLocal
    ''' within this process.
    ''' </summary>
    Private ReadOnly WorkspaceLock As New Object()

    ''' <summary>
    ''' Filters by parameters rather than string building. Any failure, such as a missing file or
    ''' table, is rethrown as InvalidOperationException with the cause kept as inner exception. No
    ''' matching rows gives an empty table.
    ''' </summary>
    Public Function Cargar_Lengua_seleccionado(ByVal idioma As Int32, ByVal objeto As String) As DataTable
        Dim odtLengua As New DataTable

        Try
            Using connection As New SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, False, True))
                Using command As New SQLiteCommand("SELECT * FROM Lengua WHERE idIdiomas = @idioma AND Objeto = @objeto", connection)
                    command.Parameters.Add("@idioma", DbType.Int32).Value = idioma
                    command.Parameters.Add("@objeto", DbType.String).Value = objeto
                    Using adapter As New SQLiteDataAdapter(command)
                        adapter.Fill(odtLengua)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Throw New InvalidOperationException(
                "No se pudo leer el catálogo local de idiomas. Compruebe el archivo SQLite local y su integridad.",
                ex)
        End Try

        Return odtLengua
    End Function

    ''' <summary>
    ''' Same pattern as above, reading the whole Idiomas table.
    ''' </summary>
    Public Function Cargar_Idiomas() As DataTable
        Dim odtIdiomas As New DataTable

        Try
            Using connection As New SQLiteConnection(LegacySqlite.ConnectionString(LegacyEnvironment.DatabasePath, False, True))
                Using adapter As New SQLiteDataAdapter("SELECT * FROM Idiomas", connection)
                    adapter.Fill(odtIdiomas)
                End Using
            End Using
        Catch ex As Exception
            Throw New InvalidOperationException(
                "No se pudo leer la lista local de idiomas. Compruebe el archivo SQLite local y su integridad.",
                ex)
        End Try

        Return odtIdiomas
    End Function

    ''' <summary>
    ''' In a cloud session only the session's own organization id is accepted, and the session's
    ''' table is returned. Locally, id 1 gets a default row that a saved profile file overrides, and
    ''' any other id gets an empty table with the same columns.
    ''' </summary>
    Public Function Cargar_Organizacion_where_organizacion(ByVal idOrganizacion As Integer) As DataTable
        If LegacyCloud.IsAuthenticated Then
            If idOrganizacion <> LegacyCloud.CurrentOrganizationId Then
                Throw New CloudOperationException("La organización solicitada no pertenece a la sesión actual.")
            End If
            Return LegacyCloud.CurrentOrganizationTable
        End If

        Dim dtLocalOrganizacion As New DataTable("df_organizacion")
        dtLocalOrganizacion.Columns.Add("id_organizacion", GetType(Integer))
        dtLocalOrganizacion.Columns.Add("id_cliente", GetType(Integer))
        ' Column order must line up with the positional values in Rows.Add below and with the
        ' tables written by Guardar_PerfilLocal.
        For Each strColumna As String In {
                "tipo_organizacion",
                "nombre",
                "direccion",
                "codigo_postal",
                "localidad",
                "provincia",
                "comunidad_autonoma",
                "CIFNIF",
                "email",
                "web",
                "telefono",
                "persona_contacto"}
            dtLocalOrganizacion.Columns.Add(strColumna, GetType(String))
        Next
        dtLocalOrganizacion.Columns.Add("logtipo", GetType(Byte()))
        dtLocalOrganizacion.Columns.Add("activado", GetType(String))

        If idOrganizacion <> 1 Then Return dtLocalOrganizacion

        Dim bytLogotipo As Byte()
        Using ms As New IO.MemoryStream
            ' The embedded logo is re-encoded as PNG bytes to fit the Byte() column.
            My.Resources.LogotipoPelbeTorPequeño.Save(ms, Imaging.ImageFormat.Png)
            bytLogotipo = ms.ToArray
        End Using
        dtLocalOrganizacion.Rows.Add(
            1, 1, "Universidad", "Centro de Investigación Ejemplo", "", "", "", "", "", "", "", "", "",
            "Dr. Ing. Juan Pérez Gómez", bytLogotipo, "Si")
        Return ReadLocalProfileTable(dtLocalOrganizacion)
    End Function

    ''' <summary>
    ''' Guardar_PerfilLocal relies on these positions: 3 is the user name, 4 the password, 5 and 6
    ''' the name parts, and 10 the MAC.
    ''' </summary>
    Private Function CreateLocalUserTable() As DataTable
        Dim dt As New DataTable("df_usuarios")
        dt.Columns.Add("id_usuarios", GetType(Integer))
        dt.Columns.Add("id_organizacion", GetType(Integer))
        dt.Columns.Add("id_cliente", GetType(Integer))
        For Each strColumn As String In {"nombre_usuario", "contraseña", "nombre",
                                         "apellidos", "DNI", "email", "telefono",
                                         "MAC", "activado"}
            dt.Columns.Add(strColumn, GetType(String))
        Next
        dt.Columns.Add("fechadeingreso", GetType(Date))
        Return dt
    End Function

    ''' <summary>
    ''' In a cloud session only the current user name, compared case-sensitively, returns data; any
    ''' other name gets an empty table. Locally only "local", in any case, maps to user id 1.
    ''' </summary>
    Public Function Cargar_Usuario_where_nombredeusuario(ByVal nombreusuario As String) As DataTable
        If LegacyCloud.IsAuthenticated Then
            If String.Equals(nombreusuario, LegacyCloud.CurrentUserName, StringComparison.Ordinal) Then Return LegacyCloud.CurrentUserTable
            Return CreateLocalUserTable()
        End If

        If String.Equals(nombreusuario, "local", StringComparison.OrdinalIgnoreCase) Then
            Return Cargar_Usuario_where_id("1")
        End If
        Return CreateLocalUserTable()
    End Function

    ''' <summary>
    ''' In a cloud session the id must parse as an integer and pass LegacyCloud.RequireCurrentUser.
    ''' Locally only the exact string "1" gives the default row dated today, which the saved profile
    ''' may override, so "01" gives an empty table.
    ''' </summary>
    Public Function Cargar_Usuario_where_id(ByVal id As String) As DataTable
        If LegacyCloud.IsAuthenticated Then
            Dim userId As Integer
            If Not Integer.TryParse(id, userId) Then
                Throw New CloudOperationException("El identificador del usuario no es válido.")
            End If
            LegacyCloud.RequireCurrentUser(userId)
            Return LegacyCloud.CurrentUserTable
        End If

        Dim dt As DataTable = CreateLocalUserTable()
        If id <> "1" Then Return dt
        dt.Rows.Add(1, 1, 1, "local", "", "Dr. Ing. Juan", "Pérez Gómez",
                    "", "", "", "", "Si", Date.Today)
        Return ReadLocalProfileTable(dt)
    End Function

    ''' <summary>
    ''' Returns the defaults unchanged when no file exists. Otherwise the file is read into a clone
    ''' of the defaults' schema, ignoring any schema in the file, and the table with the same name
    ''' is picked, so the user and organization tables share one file. It must hold exactly one row
    ''' whose first column is 1. Any failure, including that check, becomes InvalidDataException
    ''' naming the file, which is left untouched.
    ''' </summary>
    Private Function ReadLocalProfileTable(ByVal defaults As DataTable) As DataTable
        SyncLock WorkspaceLock
            Dim strProfile As String = Path.Combine(
                LegacyEnvironment.DataDirectory, "local-profile.xml")
            If Not File.Exists(strProfile) Then Return defaults

            Try
                ' DTDs are refused and no resolver is set, so the file cannot pull in external
                ' entities.
                Dim settings As New XmlReaderSettings() With {
                    .DtdProcessing = DtdProcessing.Prohibit,
                    .XmlResolver = Nothing
                }
                Using reader As XmlReader = XmlReader.Create(strProfile, settings)
                    Using data As New DataSet("PelbeTorLegacyProfile")
                        data.Tables.Add(defaults.Clone)
                        data.ReadXml(reader, XmlReadMode.IgnoreSchema)
                        Dim profile As DataTable = data.Tables(defaults.TableName)
                        If profile.Rows.Count <> 1 OrElse
                                Convert.ToInt32(profile.Rows(0).Item(0)) <> 1 Then
                            Throw New InvalidDataException(
                                "El perfil local debe contener exactamente un registro con identificador 1.")
                        End If
                        ' The copy keeps the result usable after the DataSet is disposed at the
                        ' end of the Using.
                        Return profile.Copy()
                    End Using
                End Using
            Catch ex As Exception
                Throw New InvalidDataException(
                    "No se pudo leer el perfil local: " & strProfile &
                    ". El archivo se ha conservado.", ex)
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks run in this order: a cloud session is refused, then nulls, single rows, id 1 on both
    ''' tables, and a non-blank author. Name and surname are joined for that last check, so a blank
    ''' name with a surname passes.
    ''' </summary>
    Public Sub Guardar_PerfilLocal(ByVal usuario As DataTable,
                                   ByVal organizacion As DataTable)
        If LegacyCloud.IsAuthenticated Then
            Throw New CloudOperationException("El perfil de la cuenta se gestiona en la nube. Esta ventana permite consultar sus datos y guardar tus carpetas de trabajo.")
        End If
        If usuario Is Nothing OrElse organizacion Is Nothing Then
            Throw New ArgumentNullException(NameOf(usuario),
                "Se necesitan los datos del usuario y de la organización.")
        End If
        If usuario.Rows.Count <> 1 OrElse organizacion.Rows.Count <> 1 Then
            Throw New ArgumentException(
                "El perfil debe contener un usuario y una organización.")
        End If
        If Convert.ToInt32(usuario.Rows(0).Item(0)) <> 1 OrElse
                Convert.ToInt32(organizacion.Rows(0).Item(0)) <> 1 Then
            Throw New ArgumentException(
                "El identificador del perfil local debe ser 1.")
        End If

        If String.IsNullOrWhiteSpace(Convert.ToString(usuario.Rows(0).Item(5)) &
                                     Convert.ToString(usuario.Rows(0).Item(6))) Then
            Throw New ArgumentException("Introduzca el nombre del autor.")
        End If

        ' Se valida y se prepara el perfil completo antes de reemplazar el
        ' archivo. Así una organización incompleta no deja el disco a medias.
        SyncLock WorkspaceLock
            Using data As New DataSet("PelbeTorLegacyProfile")
                ' Works on copies, so the forced values below never alter the caller's tables. The
                ' user is always written as "local" with blank password and MAC, which is the name
                ' Cargar_Usuario_where_nombredeusuario looks for.
                Dim user As DataTable = usuario.Copy()
                user.TableName = "df_usuarios"
                user.Rows(0).Item(3) = "local"
                user.Rows(0).Item(4) = ""
                user.Rows(0).Item(10) = ""
                data.Tables.Add(user)

                Dim organization As DataTable = organizacion.Copy()
                organization.TableName = "df_organizacion"
                data.Tables.Add(organization)

                SaveLocalXml(data, Path.Combine(LegacyEnvironment.DataDirectory,
                                                "local-profile.xml"))
            End Using
            ' Changes are accepted only after the file has been written; if writing throws, the
            ' callers' tables keep their pending changes.
            usuario.AcceptChanges()
            organizacion.AcceptChanges()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes a uniquely named temp file beside the target, then swaps it in. File.Replace keeps
    ''' the previous file as .bak, and File.Move is used when there is none. The Finally removes the
    ''' temp file only if the swap did not consume it, such as after a failed write.
    ''' </summary>
    Private Sub SaveLocalXml(ByVal data As DataSet, ByVal filename As String)
        Directory.CreateDirectory(LegacyEnvironment.DataDirectory)
        Dim strTemp As String = filename & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Try
            data.WriteXml(strTemp, XmlWriteMode.WriteSchema)
            If File.Exists(filename) Then
                File.Replace(strTemp, filename, filename & ".bak", True)
            Else
                File.Move(strTemp, filename)
            End If
        Finally
            If File.Exists(strTemp) Then File.Delete(strTemp)
        End Try
    End Sub

    ''' <summary>
    ''' The three work-folder calls forward to DeviceWorkspaces and return or save its table.
    ''' </summary>
    Public Function Cargar_PathTrabajo_where_id(ByVal id As String) As DataTable
        Return DeviceWorkspaces.LoadPaths()
    End Function

    Public Function Insert_PathTrabajo(ByVal id As String, ByVal st As String) As DataTable
        Return DeviceWorkspaces.AddPath(st)
    End Function

    Public Sub Guardar_PathsTrabajo(ByVal table As DataTable)
        DeviceWorkspaces.SavePaths(table)
    End Sub

    ''' <summary>
    ''' Kept with their signatures, these two calls always throw NotSupportedException in the local
    ''' build.
    ''' </summary>
    Public Function Insert_Conexion_Usuario(ByVal id As String, ByVal fecha As Date, ByVal LocalIP As String,
                                    ByVal GlobalIP As String, ByVal myMAC As String) As Boolean
        Throw New NotSupportedException(
            "El registro remoto de conexiones no está disponible en PelbeTor Legacy local.")
    End Function

    Public Function Insert_MAC(ByVal id As String, ByVal st As String) As Boolean
        Throw New NotSupportedException(
            "La administración remota de equipos no está disponible en PelbeTor Legacy local.")
    End Function

End Module
