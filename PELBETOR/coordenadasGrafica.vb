''' <summary>
''' Holds an X and a Y coordinate as Doubles in private fields, each read and written through a
''' plain property. Both default to zero.
''' </summary>
Public Class coordenadasGrafica

    Private nX As Double
    Private nY As Double

    Public Property X() As Double
        Get
            X = nX
        End Get
        Set(ByVal Value As Double)
            nX = Value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Y = nY
        End Get
        Set(ByVal Value As Double)
            nY = Value
        End Set
    End Property

End Class
