''' <summary>
''' Form whose btncaVolver button closes it.
''' </summary>
Public Class webBrowserPelbeTor
    Private Sub btncaVolver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncaVolver.Click
        Me.Close()

    End Sub

End Class
