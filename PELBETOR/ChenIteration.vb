Imports System.Collections.Generic

''' <summary>
''' Rutinas que calculan el radio hidrodinámico corregido mediante la ecuación
''' de Chen, resuelta por bisección. El módulo también calcula los factores de
''' forma de cilindro y de elipsoide. El resultado incluye el radio corregido,
''' el residuo, el factor asociado y la traza de radios. Este módulo no
''' interactúa con la interfaz gráfica ni emite mensajes al operador.
''' </summary>
Module ChenIteration

    Private Const ChenCoefficient As Double = 0.695
    Private Const ChenExponent As Double = 2.234
    ''' <summary>
    ''' The tolerance is relative to the uncorrected radius but never below 1e-12 absolute. An
    ''' uncorrected radius of 50 gives 5e-11.
    ''' </summary>
    Private Const RelativeTolerance As Double = 0.000000000001
    Private Const MaximumIterations As Integer = 1000

    ''' <summary>
    ''' Calcula el factor de forma del cilindro asociado a una relación de proporción P.
    ''' Se exige que el factor resultante sea finito y positivo.
    ''' </summary>
    Friend Function CylinderShapeFactor(ByVal p As Double) As Double
        RequirePositive(p, "P")
        ' P below one makes the logarithm negative. If the denominator reaches zero or below, the
        ' check after the formula rejects the factor.
        Dim logarithmicTerm As Double = 0.312 + 0.565 / p + 0.1 / (p ^ 2)
        Dim factor As Double = ((2 * p ^ 2 / 3) ^ (1 / 3)) / (Math.Log(p) + logarithmicTerm)
        RequirePositive(factor, "factor de forma del cilindro")
        Return factor
    End Function

    ''' <summary>
    ''' Calcula el factor de forma del elipsoide a partir de la relación de anisometría.
    ''' Q es la relación entre el eje longitudinal y uno de los ejes transversales del elipsoide.
    ''' Para Q igual a uno se recupera la esfera exacta y se evita el empleo de límites numéricos.
    ''' </summary>
    Friend Function EllipsoidShapeFactor(ByVal q As Double) As Double
        RequirePositive(q, "Q")
        ' At Q equal to one, either formula below would divide zero by zero.
        If q = 1 Then Return 1
        Dim factor As Double
        ' Each branch takes the square root of a non-negative value. The branch is chosen by
        ' whether Q is above or below one.
        If q > 1 Then
            Dim eccentricity As Double = Math.Sqrt(q ^ 2 - 1)
            factor = eccentricity / (q ^ (2 / 3) * Math.Atan(eccentricity))
        Else
            Dim eccentricity As Double = Math.Sqrt(1 - q ^ 2)
            factor = eccentricity / (q ^ (2 / 3) * Math.Log((1 + eccentricity) / q))
        End If
        RequirePositive(factor, "factor de forma del elipsoide")
        Return factor
    End Function

    ''' <summary>
    ''' Resuelve por bisección la ecuación de Chen. Busca el radio positivo que anula el residuo.
    ''' El cálculo converge cuando el residuo no supera la tolerancia. Falla tras 1000 iteraciones
    ''' sin alcanzarla. Devuelve siempre un resultado con estado de éxito o fallo y su mensaje.
    ''' </summary>
    Friend Function Solve(ByVal friction As Double, ByVal viscosity As Double, ByVal shapeFactor As Double,
                          ByVal solventRadius As Double, ByVal initialRadius As Double) As ChenIterationResult
        ' The list is created outside Try, so a caught failure still returns the radii gathered so
        ' far.
        Dim radii As New List(Of Double)()
        Try
            RequirePositive(friction, "fricción")
            RequirePositive(viscosity, "viscosidad")
            RequirePositive(shapeFactor, "factor de forma")
            RequirePositive(initialRadius, "radio inicial")
            ' A solvent radius of zero is allowed. The residual then vanishes at the uncorrected
            ' radius itself.
            If Not IsFinite(solventRadius) OrElse solventRadius < 0 Then Throw New ArgumentException("El radio del disolvente debe ser finito y no negativo.")

            Dim uncorrectedRadius As Double = friction * 10 ^ 10 / (6 * shapeFactor * Math.PI * viscosity)
            RequirePositive(uncorrectedRadius, "radio sin corrección")
            Dim tolerance As Double = RelativeTolerance * Math.Max(1, uncorrectedRadius)
            ' The initial radius only starts the path and the first step size. It does not seed
            ' the bisection.
            radii.Add(initialRadius)

            ' The residual at the uncorrected radius is never positive, so the root is never below
            ' it. For example, an uncorrected radius of 10 with no solvent gives an upper bound of
            ' 20, where the residual is +10.
            Dim lower As Double = uncorrectedRadius
            Dim upper As Double = Math.Max(2 * lower, solventRadius)
            RequirePositive(upper, "límite superior")
            Dim expansions As Integer = 0
            Do While Residual(upper, uncorrectedRadius, solventRadius) < 0
                upper *= 2
                expansions += 1
                If Not IsFinite(upper) OrElse expansions >= MaximumIterations Then Return Failure("No se pudo acotar una raíz positiva.", radii)
            Loop

            Dim previousRadius As Double = initialRadius
            For iteration As Integer = 1 To MaximumIterations
                ' Adding half the width to the lower bound avoids overflowing lower plus upper.
                Dim candidate As Double = lower + (upper - lower) / 2
                Dim currentResidual As Double = Residual(candidate, uncorrectedRadius, solventRadius)
                If Not IsFinite(currentResidual) Then Return Failure("El residuo de Chen no es finito.", radii)
                radii.Add(candidate)
                Dim correction As Double = Math.Abs(candidate - previousRadius)
                ' Convergence is judged on the residual alone. The step is only reported.
                If Math.Abs(currentResidual) <= tolerance Then
                    Return New ChenIterationResult(True, iteration, candidate, Factor(candidate, solventRadius), currentResidual, correction, tolerance, "", radii)
                End If
                ' This keeps a non-positive residual at lower and a positive one at upper.
                If currentResidual > 0 Then upper = candidate Else lower = candidate
                ' A collapsed interval or a repeated midpoint means double precision cannot narrow
                ' the bracket further.
                If upper = lower OrElse (iteration > 1 AndAlso candidate = previousRadius) Then Return Failure("La precisión numérica no permite reducir el residuo.", radii)
                previousRadius = candidate
            Next

            ' The message states 1000. Keep it in line with MaximumIterations.
            Return Failure("No convergió tras 1000 iteraciones.", radii)
        Catch ex As ArgumentException
            Return Failure(ex.Message, radii)
        End Try
    End Function

    Friend Function Failure(ByVal message As String, Optional ByVal radii As List(Of Double) = Nothing) As ChenIterationResult
        ' The first path entry is the initial radius, so Iterations counts the entries after it.
        ' All numeric fields are NaN.
        Return New ChenIterationResult(False, If(radii Is Nothing, 0, Math.Max(0, radii.Count - 1)), Double.NaN, Double.NaN, Double.NaN, _
                                       Double.NaN, Double.NaN, message, If(radii Is Nothing, New List(Of Double)(), radii))
    End Function

    Private Function Residual(ByVal radius As Double, ByVal uncorrected As Double, ByVal solventRadius As Double) As Double
        Return radius - uncorrected * (1 + ChenCoefficient * (solventRadius / radius) ^ ChenExponent)
    End Function

    Private Function Factor(ByVal radius As Double, ByVal solventRadius As Double) As Double
        ' The factor equals 6 with no solvent and falls below 6 as the solvent radius grows
        ' relative to the radius.
        Return 6 / (1 + ChenCoefficient * (solventRadius / radius) ^ ChenExponent)
    End Function

    Private Function IsFinite(ByVal value As Double) As Boolean
        Return Not Double.IsNaN(value) AndAlso Not Double.IsInfinity(value)
    End Function

    Private Sub RequirePositive(ByVal value As Double, ByVal name As String)
        If Not IsFinite(value) OrElse value <= 0 Then Throw New ArgumentException("El valor de " & name & " debe ser finito y positivo.")
    End Sub
End Module

''' <summary>
''' Resultado inmutable del cálculo de Chen. Contiene el estado, el radio final, el factor,
''' el residuo, el último paso, la tolerancia y la traza completa de radios.
''' </summary>
Friend NotInheritable Class ChenIterationResult
    Public ReadOnly Property Converged As Boolean
    Public ReadOnly Property Iterations As Integer
    Public ReadOnly Property RadiusAngstrom As Double
    Public ReadOnly Property Factor As Double
    Public ReadOnly Property ResidualAngstrom As Double
    Public ReadOnly Property StepAngstrom As Double
    Public ReadOnly Property ToleranceAngstrom As Double
    Public ReadOnly Property FailureReason As String
    Public ReadOnly Property RadiusPath As List(Of Double)

    Friend Sub New(ByVal success As Boolean, ByVal count As Integer, ByVal radius As Double, ByVal factorValue As Double, _
                   ByVal residualValue As Double, ByVal stepValue As Double, ByVal tolerance As Double, ByVal failure As String, _
                   ByVal path As List(Of Double))
        Converged = success
        Iterations = count
        RadiusAngstrom = radius
        Factor = factorValue
        ResidualAngstrom = residualValue
        StepAngstrom = stepValue
        ToleranceAngstrom = tolerance
        FailureReason = failure
        RadiusPath = path
    End Sub
End Class
