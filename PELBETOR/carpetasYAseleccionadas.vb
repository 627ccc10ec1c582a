''' <summary>
''' Holds one string and one Boolean, each kept in a private field and exposed through a read-write
''' property. Both start as Nothing and False until set, and neither setter checks its value.
''' </summary>
Public Class carpetasYAseleccionadas
    Private nombreCarpeta As String
    Private selec As Boolean


    Public Property Carpeta() As String
        Get
            Carpeta = nombreCarpeta
        End Get
        Set(ByVal Value As String)
            nombreCarpeta = Value
        End Set
    End Property
    Public Property Seleccionada() As Boolean
        Get
            Seleccionada = selec
        End Get
        Set(ByVal Value As Boolean)
            selec = Value
        End Set
    End Property


End Class
