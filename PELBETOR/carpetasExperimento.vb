' String-keyed dictionary of carpetasYAseleccionadas built on DictionaryBase, casting on every
' read and write.
Imports System.Collections

Public Class carpetasExperimento : Inherits DictionaryBase

    ''' <summary>
    ''' Adding an existing key throws; the indexer setter overwrites instead, and its getter returns
    ''' Nothing for a missing key.
    ''' </summary>
    Public Sub añadir(newKey As String, newCarpeta As carpetasYAseleccionadas)
        Dictionary.Add(newKey, newCarpeta)
    End Sub

    Public Default Property item(key As String) As carpetasYAseleccionadas
        Get
            Return CType(Dictionary(key), carpetasYAseleccionadas)
        End Get
        Set(value As carpetasYAseleccionadas)
            Dictionary(key) = CType(value, carpetasYAseleccionadas)
        End Set
    End Property

End Class
