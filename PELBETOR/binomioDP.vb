''' <summary>
''' Mutable pair of Double values exposed through the D and P properties, which read and write their
''' fields directly with no validation; both start at zero.
''' </summary>
Public Class binomioDP
    Private dd As Double
    Private pp As Double
    Private direct As String
    Public Sub New()
    End Sub
    Public Property D() As Double
        Get
            Return dd
        End Get
        Set(ByVal value As Double)
            dd = value
        End Set
    End Property
    Public Property P() As Double
        Get
            Return pp
        End Get
        Set(ByVal value As Double)
            pp = value
        End Set
    End Property
End Class
