' Stand-in for MRG.Controls.UI.LoadingCircle, the spinning "busy" ring of Form1, InicioMNR and
' waitForm: a small working replacement written from the program's callers.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace MRG.Controls.UI
    Public Class LoadingCircle
        Inherits Control

        ' The callers set every size themselves, so the preset is only kept as a value.
        Public Enum StylePresets
            MacOSX
        End Enum

        Private ReadOnly spinTimer As New Timer With {.Interval = 100}
        Private position As Integer

        Public Property Color As Color = Color.Black
        Public Property InnerCircleRadius As Integer = 5
        Public Property OuterCircleRadius As Integer = 11
        Public Property NumberSpoke As Integer = 12
        Public Property SpokeThickness As Integer = 2
        Public Property StylePreset As StylePresets

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            AddHandler spinTimer.Tick, Sub()
                                           position += 1
                                           Invalidate()
                                       End Sub
        End Sub

        Public Property Active As Boolean
            Get
                Return spinTimer.Enabled
            End Get
            Set(value As Boolean)
                spinTimer.Enabled = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Milliseconds between two steps of the ring.</summary>
        Public Property RotationSpeed As Integer
            Get
                Return spinTimer.Interval
            End Get
            Set(value As Integer)
                If value > 0 Then spinTimer.Interval = value
            End Set
        End Property

        ' The spoke at the current position is drawn in full colour; the ones behind it fade out.
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not Active OrElse NumberSpoke < 1 Then Return
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Dim cx = ClientSize.Width / 2.0F, cy = ClientSize.Height / 2.0F
            For i = 0 To NumberSpoke - 1
                Dim angle = 2 * Math.PI * (position + i) / NumberSpoke
                Dim alpha = 255 * (i + 1) \ NumberSpoke
                Using pen As New Pen(Color.FromArgb(alpha, Color), SpokeThickness)
                    pen.StartCap = LineCap.Round
                    pen.EndCap = LineCap.Round
                    e.Graphics.DrawLine(pen, cx + InnerCircleRadius * CSng(Math.Cos(angle)), cy + InnerCircleRadius * CSng(Math.Sin(angle)),
                                        cx + OuterCircleRadius * CSng(Math.Cos(angle)), cy + OuterCircleRadius * CSng(Math.Sin(angle)))
                End Using
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then spinTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
