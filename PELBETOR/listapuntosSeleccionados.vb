Public Class listapuntosSeleccionados
Inherits System.Collections.DictionaryBase

    ''' <summary>
    ''' The points picked on the spectrum, keyed "0" to Count-1 in the order they were picked.
    ''' </summary>
    Public Sub añadir(ByVal newKey As String, ByVal punto As puntoSeleccioando)
        Dictionary.Add(newKey, punto)
    End Sub

    Public Sub borrar(ByVal key As String)
        Dictionary.Remove(key)
    End Sub

    Public Sub Reinicializar()
        Dictionary.Clear()
    End Sub

    ''' <summary>
    ''' A missing key gives Nothing.
    ''' </summary>
    Public Default Property item(ByVal key As String) As puntoSeleccioando
        Get
            item = Dictionary.Item(key)
        End Get

        Set(ByVal Value As puntoSeleccioando)
            Dictionary.Item(key) = Value
        End Set
    End Property
End Class
