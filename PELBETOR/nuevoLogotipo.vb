''' <summary>
''' Lets the user choose an image file, previews a copy of it in PictureBox1, and on acceptance
''' passes a further copy to the owning settings window and calls its camImagen(True).
''' </summary>
Public Class nuevoLogotipo

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Using fileDialog As New OpenFileDialog
            fileDialog.Filter = "Imágenes|*.bmp;*.jpg;*.jpeg;*.gif;*.png"
            If fileDialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                ' A copy is kept, because Image.FromFile locks the file while the image lives.
                Using loadedImage As Image = Image.FromFile(fileDialog.FileName)
                    ' The old preview is disposed only after the new copy is assigned, so
                    ' PictureBox1 never holds a disposed image.
                    Dim previousImage = PictureBox1.Image
                    PictureBox1.Image = New Bitmap(loadedImage)
                    If previousImage IsNot Nothing Then previousImage.Dispose()
                End Using
                ' The path is set only after a successful load; if loading fails, the previous
                ' path and preview stay.
                TextBox1.Text = fileDialog.FileName
            Catch ex As Exception
                LegacyEnvironment.ReportError(ex)
            End Try
        End Using
    End Sub

    ' The owner, the settings window, shows the logo and encodes it again when it is accepted.
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim settings = TryCast(Owner, ConfiguracionAplicacion)
        ' Without a settings owner or a chosen image, this button only closes the form.
        If settings IsNot Nothing AndAlso PictureBox1.Image IsNot Nothing Then
            Dim previousImage = settings.pbImagen.Image
            ' The owner gets its own Bitmap instead of sharing this form's preview instance.
            settings.pbImagen.Image = New Bitmap(PictureBox1.Image)
            If previousImage IsNot Nothing Then previousImage.Dispose()
            settings.camImagen(True)
        End If
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Close()
    End Sub
End Class
