''' <summary>
''' Maps string keys to string values through DictionaryBase and keeps the nombre and directorio
''' passed to the constructor. añadir throws on a key already present, and the indexer setter
''' inserts or overwrites. The getter returns Nothing for an absent key. borrar removes every entry
''' but leaves both fields unchanged.
''' </summary>
Public Class experimento
    Inherits System.Collections.DictionaryBase
    Public nombre As String
    Public directorio As String

    Public Sub New(ByVal n As String, ByVal d As String)
        MyBase.new()
        nombre = n
        directorio = d
    End Sub

    Public Sub borrar()
        Dictionary.Clear()
    End Sub


    Public Sub añadir(ByVal newKey As String, ByVal newDirectorio As String)
        Dictionary.Add(newKey, newDirectorio)
    End Sub
    Public Default Property item(ByVal key As String) As String
        Get
            Return Dictionary.Item(key)
        End Get
        Set(ByVal Value As String)
            Dictionary.Item(key) = Value
        End Set
    End Property

End Class
