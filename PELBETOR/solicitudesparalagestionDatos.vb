' Reads tables from the database as DataTables. The Patrones and Viscosidad catalogs are read
' directly through ReadCatalog. The project-bound tables are delegated to LegacyProjectStore,
' which either filters by project id, reads point data by point id, or lists a user's projects in
' "summary" or "list" form. The two Puntos functions make the same call.
Imports System.Data.SQLite
Module solicitudesparalagestionDatos

    Private Function ReadCatalog(ByVal tableName As String,
                                 Optional ByVal idColumn As String = Nothing,
                                 Optional ByVal value As Integer = 0) As DataTable
        Using dbConnection As SQLiteConnection = LegacySqlite.OpenConnection(LegacyEnvironment.DatabasePath, True, True)
            Dim sql As String = "SELECT * FROM " & LegacySqlite.QuoteIdentifier(tableName)
            If idColumn IsNot Nothing Then
                sql &= " WHERE " & LegacySqlite.QuoteIdentifier(idColumn) & "=@id"
            End If

            Using command As New SQLiteCommand(sql, dbConnection)
                Using adapter As New SQLiteDataAdapter(command)
                    If idColumn IsNot Nothing Then
                        ' Adding the parameter after the adapter is built works because the
                        ' adapter runs this same command object when Fill is called.
                        command.Parameters.AddWithValue("@id", value)
                    End If
                    Dim table As New DataTable
                    adapter.Fill(table)
                    ' Leaving the Using blocks disposes the adapter, command and connection. The
                    ' filled DataTable is disconnected and stays usable.
                    Return table
                End Using
            End Using
        End Using
    End Function

    Public Function Cargar_Patrones() As DataTable
        Return ReadCatalog("Patrones")
    End Function

    Public Function Cargar_Proyecto_where_usuario(ByVal idUsuario As Integer) As DataTable
        ' The mode string "summary" selects the project view; Cargar_NombreProyecto_where_usuario
        ' uses "list" instead.
        Return LegacyProjectStore.ReadProjects("summary", idUsuario)
    End Function

    Public Function CargarViscosidad_where_id_viscosidad(ByVal idViscosidad As Integer) As DataTable
        Return ReadCatalog("Viscosidad", "id_viscosidad", idViscosidad)
    End Function

    Public Function CargarPatron_where_id_patron(ByVal idPatron As Integer) As DataTable
        Return ReadCatalog("Patrones", "id_patron", idPatron)
    End Function

    Public Function CargarDifusionTamaño_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Difusion_tamaño_einstein", idProyecto)
    End Function

    Public Function CargarDifusionDifusion_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Difusion_difusion", idProyecto)
    End Function

    Public Function CargarDifusionRectas_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Difusion_rectas", idProyecto)
    End Function

    Public Function CargarDifusionParametros_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Difusion_parametros", idProyecto)
    End Function

    Public Function CargarDatos_where_id_puntos(ByVal idPuntos As Integer) As DataTable
        ' This filters by point-set id, not by project id.
        Return LegacyProjectStore.ReadPointData(idPuntos)
    End Function

    Public Function CargarPuntos_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Puntos", idProyecto)
    End Function

    Public Function CargarProyecto_where_id_proyecto(ByVal idProyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Proyectos", idProyecto)
    End Function

    Public Function Cargar_NombreProyecto_where_usuario(ByVal idUsuario As Integer) As DataTable
        Return LegacyProjectStore.ReadProjects("list", idUsuario)
    End Function

    Public Function Cargar_Puntos_where_id_proyecto(ByVal id_proyecto As Integer) As DataTable
        Return LegacyProjectStore.ReadProjectTable("Puntos", id_proyecto)
    End Function

End Module
