' Holds an X and Y pair of Doubles behind explicit properties, plus an AcquiredReview.Row and a
' second Double kept as auto-implemented properties without checks.
Imports PelbeTor.Focus

Public Class puntoajuste
    Private Xi As Double
    Private Yi As Double

    ''' <summary>
    ''' Defaults to Nothing, so readers must test it before use.
    ''' </summary>
    Public Property SignedWindowReview As AcquiredReview.Row
    Public Property ReviewCenter As Double

    Public Property X() As Double
        Get
            X = Xi
        End Get
        Set(ByVal Value As Double)
            Xi = Value
        End Set
    End Property


    Public Property Y() As Double
        Get
            Y = Yi
        End Get
        Set(ByVal Value As Double)
            Yi = Value
        End Set
    End Property


End Class
