' Wrappers that take integer ids and forward them to the moduloBBDD lookups, plus a helper that
' returns the current date.
Imports PELBETOR.moduloBBDD

Module solicitudesBBDD

    Public Function Cargar_Usuario_where_idUsuario(ByVal idUsuario As Integer) As DataTable
        Dim datos As DataTable

        ' The invariant culture keeps the id text the same on every machine, whatever its regional
        ' settings.
        datos = Cargar_Usuario_where_id(idUsuario.ToString(Globalization.CultureInfo.InvariantCulture))

        Return datos
    End Function

    Public Function Cargar_Organziaion_where_idOrganziacion(ByVal idOrganizacion As Integer) As DataTable
        Dim datos As DataTable

        datos = Cargar_Organizacion_where_organizacion(idOrganizacion)

        Return datos

    End Function

    Public Function Obtener_date() As Date
        ' Date.Today carries a time of midnight, so it compares as a date only.
        Return Date.Today
    End Function

End Module
