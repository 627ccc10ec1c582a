''' <summary>
''' Wait form showing a loading circle (radii 70 and 50, spokes 10 thick). Timer1 fades it in and
''' Timer2 fades it out in steps of 0.4. Windows Forms clamps Opacity to 0..1, so from 0 it goes
''' 0.4, 0.8, then 1.0, and the timer stops. Timer2 closes and disposes the form at zero, while
''' cerrar closes it at once without fading.
''' </summary>
Public Class waitForm

    Private Sub waitForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadingCircle1.Active = True
        LoadingCircle1.OuterCircleRadius = 70
        LoadingCircle1.InnerCircleRadius = 50
        LoadingCircle1.SpokeThickness = 10
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Opacity += 0.4

        If Me.Opacity = 1.0 Then
            Timer1.Enabled = False
            Timer1.Stop()

        End If
    End Sub

    Public Sub cerrar()

        Me.Close()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Me.Opacity -= 0.4

        If Me.Opacity = 0.0 Then

            Timer2.Enabled = False
            Timer2.Stop()
            Me.Close()
            MyBase.Dispose()

        End If
    End Sub


End Class
