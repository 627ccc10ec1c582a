''' <summary>
''' Maps string keys to puntosaajustar collections, forming a two-level lookup down to single
''' puntoajuste objects. añadir rejects duplicate keys, and the indexer adds or replaces an entry.
''' </summary>
Public Class rectasaajustar
Inherits System.Collections.DictionaryBase

    Public Sub añadir(ByVal newKey As String, ByVal rectas As puntosaajustar)
        Dictionary.Add(newKey, rectas)
    End Sub
    Public Default Property item(ByVal key As String) As puntosaajustar
        Get
            item = Dictionary.Item(key)
        End Get

        Set(ByVal Value As puntosaajustar)
            Dictionary.Item(key) = Value
        End Set
    End Property
End Class
