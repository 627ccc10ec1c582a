''' <summary>
''' Maps string keys to puntoajuste objects through DictionaryBase. añadir throws if the key already
''' exists, while the indexer setter adds or replaces the entry.
''' </summary>
Public Class puntosaajustar
Inherits System.Collections.DictionaryBase

    Public Sub añadir(ByVal newKey As String, ByVal puntos As puntoajuste)
        Dictionary.Add(newKey, puntos)
    End Sub
    Public Default Property item(ByVal key As String) As puntoajuste
        Get
            item = Dictionary.Item(key)
        End Get

        Set(ByVal Value As puntoajuste)
            Dictionary.Item(key) = Value
        End Set
    End Property
End Class
