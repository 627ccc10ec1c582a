''' <summary>
''' Maps string keys to conjuntoDP sets through DictionaryBase. Claves returns the dictionary's live
''' key collection, añadir rejects duplicate keys, and the indexer setter adds or replaces an entry.
''' </summary>
Public Class rectaDP
Inherits System.Collections.DictionaryBase


    Public Function Claves() As System.Collections.ICollection
        Return (Dictionary.Keys)
    End Function


    Public Sub añadir(ByVal newKey As String, ByVal cDP As conjuntoDP)
        Dictionary.Add(newKey, cDP)
    End Sub


    Public Default Property item(ByVal key As String) As conjuntoDP
        Get
            item = Dictionary.Item(key)
        End Get

        Set(ByVal Value As conjuntoDP)
            Dictionary.Item(key) = Value
        End Set
    End Property
End Class
