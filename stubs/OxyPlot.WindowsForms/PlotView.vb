' Stand-in for OxyPlot.WindowsForms.PlotView, the surface of ModernPlotControl: a small working
' replacement written from the program's callers. The model is laid out and drawn by OxyPlot.Core
' through GraphicsRenderContext; mouse and keys go to the plot controller.
Imports System.Drawing
Imports System.Windows.Forms

Namespace OxyPlot.WindowsForms

    Public Class PlotView
        Inherits Control
        Implements IPlotView

        Private currentModel As PlotModel
        Private modelInvalidated As Boolean
        Private updateDataPending As Boolean
        Private tracker As TrackerHitResult
        Private zoomRectangle As Rectangle?

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property Controller As IPlotController

        Public Property Model As PlotModel
            Get
                Return currentModel
            End Get
            Set(value As PlotModel)
                If value Is currentModel Then Return
                If currentModel IsNot Nothing Then DirectCast(currentModel, IPlotModel).AttachPlotView(Nothing)
                currentModel = value
                If value IsNot Nothing Then DirectCast(value, IPlotModel).AttachPlotView(Me)
                InvalidatePlot(True)
            End Set
        End Property

        Public ReadOnly Property ActualModel As PlotModel Implements IPlotView.ActualModel
            Get
                Return currentModel
            End Get
        End Property

        Private ReadOnly Property ViewModel As Model Implements IView.ActualModel
            Get
                Return currentModel
            End Get
        End Property

        Public ReadOnly Property ActualController As IController Implements IView.ActualController
            Get
                ' The default controller is written into Controller, so after the first read
                ' Controller no longer returns Nothing. OxyPlot keeps its default controller apart
                ' and leaves Controller as the caller set it.
                If Controller Is Nothing Then Controller = New PlotController()
                Return Controller
            End Get
        End Property

        Public ReadOnly Property ClientArea As OxyRect Implements IView.ClientArea
            Get
                Return New OxyRect(0, 0, ClientSize.Width, ClientSize.Height)
            End Get
        End Property

        Public Sub InvalidatePlot(Optional updateData As Boolean = True) Implements IPlotView.InvalidatePlot
            modelInvalidated = True
            updateDataPending = updateDataPending OrElse updateData
            Invalidate()
        End Sub

        Public Sub ShowTracker(trackerHitResult As TrackerHitResult) Implements IPlotView.ShowTracker
            tracker = trackerHitResult
            Invalidate()
        End Sub

        Public Sub HideTracker() Implements IPlotView.HideTracker
            tracker = Nothing
            Invalidate()
        End Sub

        Public Sub ShowZoomRectangle(rectangle As OxyRect) Implements IView.ShowZoomRectangle
            zoomRectangle = New Rectangle(CInt(rectangle.Left), CInt(rectangle.Top), CInt(rectangle.Width), CInt(rectangle.Height))
            Invalidate()
        End Sub

        Public Sub HideZoomRectangle() Implements IView.HideZoomRectangle
            zoomRectangle = Nothing
            Invalidate()
        End Sub

        Public Sub SetCursorType(cursorType As CursorType) Implements IView.SetCursorType
            Select Case cursorType
                Case CursorType.Pan : Cursor = Cursors.Hand
                Case CursorType.ZoomRectangle : Cursor = Cursors.SizeNWSE
                Case CursorType.ZoomHorizontal : Cursor = Cursors.SizeWE
                Case CursorType.ZoomVertical : Cursor = Cursors.SizeNS
                Case Else : Cursor = Cursors.Default
            End Select
        End Sub

        Public Sub SetClipboardText(text As String) Implements IPlotView.SetClipboardText
            Clipboard.SetText(text)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim model As IPlotModel = currentModel
            g.Clear(If(model IsNot Nothing AndAlso model.Background.IsVisible(), GraphicsRenderContext.ToColor(model.Background), BackColor))
            If model IsNot Nothing Then
                If modelInvalidated Then
                    model.Update(updateDataPending)
                    modelInvalidated = False : updateDataPending = False
                End If
                model.Render(New GraphicsRenderContext(g), New OxyRect(0, 0, ClientSize.Width, ClientSize.Height))
                g.ResetClip()
            End If
            If zoomRectangle.HasValue Then
                Using fill As New SolidBrush(Color.FromArgb(40, Color.Black)), pen As New Pen(Color.Black) With {.DashStyle = Drawing2D.DashStyle.Dot}
                    g.FillRectangle(fill, zoomRectangle.Value)
                    g.DrawRectangle(pen, zoomRectangle.Value)
                End Using
            End If
            If tracker IsNot Nothing AndAlso Not String.IsNullOrEmpty(tracker.Text) Then
                Dim size = g.MeasureString(tracker.Text, Font)
                Dim box As New RectangleF(CSng(tracker.Position.X) + 8, CSng(tracker.Position.Y) + 8, size.Width + 6, size.Height + 4)
                If box.Right > ClientSize.Width Then box.X -= box.Width + 16
                If box.Bottom > ClientSize.Height Then box.Y -= box.Height + 16
                g.FillRectangle(Brushes.LightYellow, box)
                g.DrawRectangle(Pens.Black, box.X, box.Y, box.Width, box.Height)
                g.DrawString(tracker.Text, Font, Brushes.Black, box.X + 3, box.Y + 2)
            End If
            MyBase.OnPaint(e)
        End Sub

        Private Shared Function Modifiers() As OxyModifierKeys
            Dim keys = Control.ModifierKeys
            Return If((keys And Keys.Control) <> 0, OxyModifierKeys.Control, OxyModifierKeys.None) Or
                   If((keys And Keys.Alt) <> 0, OxyModifierKeys.Alt, OxyModifierKeys.None) Or
                   If((keys And Keys.Shift) <> 0, OxyModifierKeys.Shift, OxyModifierKeys.None)
        End Function

        Private Shared Function MouseArgs(e As MouseEventArgs) As OxyMouseEventArgs
            Return New OxyMouseEventArgs() With {.Position = New ScreenPoint(e.X, e.Y), .ModifierKeys = Modifiers()}
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            Capture = True
            Dim button = If(e.Button = MouseButtons.Left, OxyMouseButton.Left, If(e.Button = MouseButtons.Right, OxyMouseButton.Right,
                         If(e.Button = MouseButtons.Middle, OxyMouseButton.Middle, OxyMouseButton.None)))
            ActualController.HandleMouseDown(Me, New OxyMouseDownEventArgs() With {
                .ChangedButton = button, .ClickCount = e.Clicks, .Position = New ScreenPoint(e.X, e.Y), .ModifierKeys = Modifiers()})
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            ActualController.HandleMouseMove(Me, MouseArgs(e))
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Capture = False
            ActualController.HandleMouseUp(Me, MouseArgs(e))
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ActualController.HandleMouseWheel(Me, New OxyMouseWheelEventArgs() With {
                .Delta = e.Delta, .Position = New ScreenPoint(e.X, e.Y), .ModifierKeys = Modifiers()})
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            Dim p = PointToClient(Cursor.Position)
            ActualController.HandleMouseEnter(Me, New OxyMouseEventArgs() With {.Position = New ScreenPoint(p.X, p.Y), .ModifierKeys = Modifiers()})
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            ActualController.HandleMouseLeave(Me, New OxyMouseEventArgs() With {.ModifierKeys = Modifiers()})
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Dim key = keyData And Keys.KeyCode
            Return (key >= Keys.Left AndAlso key <= Keys.Down) OrElse MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Dim key As OxyKey
            Select Case e.KeyCode
                Case Keys.Enter : key = OxyKey.Enter
                Case Keys.Back : key = OxyKey.Backspace
                Case Keys.PageUp : key = OxyKey.PageUp
                Case Keys.PageDown : key = OxyKey.PageDown
                Case Else : If Not [Enum].TryParse(e.KeyCode.ToString(), key) Then key = OxyKey.Unknown
            End Select
            ActualController.HandleKeyDown(Me, New OxyKeyEventArgs() With {.Key = key, .ModifierKeys = Modifiers()})
        End Sub
    End Class

End Namespace
