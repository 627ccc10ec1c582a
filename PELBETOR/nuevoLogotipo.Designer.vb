<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class nuevoLogotipo
    Inherits StudioForm

    ' Built in code, without a .resx. ExtraDialogLayout arranges these controls when the form loads.
    Private Sub InitializeComponent()
        TextBox1 = New TextBox With {.Name = "TextBox1", .ReadOnly = True, .Location = New Point(12, 14), .Width = 360}
        Button1 = New Button With {.Name = "Button1", .Text = "Examinar…", .Location = New Point(384, 12), .Size = New Size(94, 26)}
        PictureBox1 = New PictureBox With {.Name = "PictureBox1", .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.White, .Location = New Point(12, 48), .Size = New Size(466, 200)}
        Button2 = New Button With {.Name = "Button2", .Text = "Aceptar", .Location = New Point(278, 260), .Size = New Size(94, 30)}
        Button3 = New Button With {.Name = "Button3", .Text = "Volver", .Location = New Point(384, 260), .Size = New Size(94, 30)}
        Controls.AddRange(New Control() {TextBox1, Button1, PictureBox1, Button2, Button3})
        Name = "nuevoLogotipo"
        Text = "Logotipo"
        ClientSize = New Size(490, 302)
    End Sub

    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Button1, Button2, Button3 As Button
    Friend WithEvents PictureBox1 As PictureBox
End Class
