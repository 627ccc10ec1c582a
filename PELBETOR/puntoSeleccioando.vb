''' <summary>
''' Holds a selected point's X and Y coordinates together with whole-number index, color and legend
''' values, each kept in a private field behind a read-write property.
''' </summary>
Public Class puntoSeleccioando
    Private nX As Double
    Private nY As Double
    Private pos As Integer
    Private col As Integer
    Private leye As Integer

    Property X() As Double
        Get
            Return nX
        End Get
        Set(ByVal Value As Double)
            nX = Value
        End Set
    End Property

    Property Y() As Double
        Get
            Return nY
        End Get
        Set(ByVal Value As Double)
            nY = Value
        End Set
    End Property

    Property iPt() As Double
        Get
            Return pos
        End Get
        Set(ByVal Value As Double)
            ' CInt rounds to the nearest integer, with ties going to the even one, so 2.5 is
            ' stored as 2 and 3.5 as 4; the getter returns that whole number as a Double.
            pos = CInt(Value)
        End Set
    End Property

    Property Color() As Integer
        Get
            Return col
        End Get
        Set(ByVal Value As Integer)
            col = Value
        End Set
    End Property

    Property Leyenda() As Integer
        Get
            Return leye
        End Get
        Set(ByVal Value As Integer)
            leye = Value
        End Set
    End Property
End Class
