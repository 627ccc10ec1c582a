''' <summary>
''' Maps string keys to binomioDP values through DictionaryBase and keeps the directorio string
''' passed to the constructor. añadir throws on a repeated key, whereas the indexer setter inserts
''' or overwrites.
''' </summary>
Public Class conjuntoDP
Inherits System.Collections.DictionaryBase
Public directorio As String

Public Sub New(ByVal d As String)
    MyBase.New()
    directorio = d
End Sub

Public Sub añadir(ByVal newKey As String, ByVal DP As binomioDP)
    Dictionary.Add(newKey, DP)
End Sub


Public Default Property item(ByVal key As String) As binomioDP
    Get
        item = Dictionary.Item(key)
    End Get

    Set(ByVal Value As binomioDP)
        Dictionary.Item(key) = Value
    End Set
End Property
End Class
