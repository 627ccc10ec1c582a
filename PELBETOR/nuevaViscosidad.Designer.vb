<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class nuevaViscosidad
    Inherits StudioForm

    ' Built in code, without a .resx. The controls carry verViscosidad's names, because
    ' AuxiliaryDialogLayout finds them by name and arranges them when the form loads.
    Private Sub InitializeComponent()
        ComboBox1 = New ComboBox With {.Name = "ComboBox1", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(160, 12), .Width = 160}
        ComboBox1.Items.AddRange(New Object() {"Ecuación 1", "Ecuación 2", "Ecuación 3"})
        Label10 = Caption("Label10", "Seleccione ecuación", 12, 15)
        Label1 = Caption("Label1", "Nombre", 12, 45)
        txtNombre = Box("txtNombre", 160, 42)
        GroupBox3 = New GroupBox With {.Name = "GroupBox3", .Text = "Tipo de base", .Location = New Point(12, 72), .Size = New Size(300, 48)}
        rbtBn = New RadioButton With {.Name = "rbtBn", .Text = "Base neperiana", .Checked = True, .Location = New Point(8, 18), .AutoSize = True}
        rbtBd = New RadioButton With {.Name = "rbtBd", .Text = "Base decimal", .Location = New Point(150, 18), .AutoSize = True}
        GroupBox3.Controls.AddRange(New Control() {rbtBn, rbtBd})
        GroupBox1 = New GroupBox With {.Name = "GroupBox1", .Text = "Constantes", .Location = New Point(12, 126), .Size = New Size(300, 84)}
        Label2 = Caption("Label2", "A..", 8, 24) : txtA = Box("txtA", 36, 21)
        Label3 = Caption("Label3", "B..", 8, 54) : txtB = Box("txtB", 36, 51)
        Label4 = Caption("Label4", "C..", 150, 24) : txtC = Box("txtC", 178, 21)
        Label5 = Caption("Label5", "D..", 150, 54) : txtD = Box("txtD", 178, 51)
        GroupBox1.Controls.AddRange(New Control() {Label2, txtA, Label3, txtB, Label4, txtC, Label5, txtD})
        ' When creating, the layout puts Label6 beside txtT_max and Label7 beside txtT_min.
        GroupBox2 = New GroupBox With {.Name = "GroupBox2", .Text = "Rango de temperaturas", .Location = New Point(320, 126), .Size = New Size(300, 84)}
        Label6 = Caption("Label6", "Temperatura máxima", 8, 24) : txtT_max = Box("txtT_max", 150, 21) : Label9 = Caption("Label9", "K", 260, 24)
        Label7 = Caption("Label7", "Temperatura mínima", 8, 54) : txtT_min = Box("txtT_min", 150, 51) : Label8 = Caption("Label8", "K", 260, 54)
        GroupBox2.Controls.AddRange(New Control() {Label6, txtT_max, Label9, Label7, txtT_min, Label8})
        pcbE1 = Picture("pcbE1", "log η = A · T^B")
        pcbE2 = Picture("pcbE2", "log η = A + B / T")
        pcbE3 = Picture("pcbE3", "log η = A + B / T + C · T + D · T²")
        btnAceptar = New Button With {.Name = "btnAceptar", .Text = "Aceptar", .Location = New Point(420, 220), .Size = New Size(94, 32)}
        btnVolver = New Button With {.Name = "btnVolver", .Text = "Volver", .Location = New Point(526, 220), .Size = New Size(94, 32)}
        Controls.AddRange(New Control() {Label10, ComboBox1, Label1, txtNombre, GroupBox3, GroupBox1, GroupBox2, pcbE1, pcbE2, pcbE3, btnAceptar, btnVolver})
        Name = "nuevaViscosidad"
        Text = "Nueva viscosidad"
        ClientSize = New Size(632, 264)
    End Sub

    Private Shared Function Caption(name As String, text As String, x As Integer, y As Integer) As Label
        Return New Label With {.Name = name, .Text = text, .Location = New Point(x, y), .AutoSize = True}
    End Function

    Private Shared Function Box(name As String, x As Integer, y As Integer) As TextBox
        Return New TextBox With {.Name = name, .Location = New Point(x, y), .Width = 100}
    End Function

    ' The equation pictures are drawn as text, at the same place; only the chosen one is visible.
    Private Shared Function Picture(name As String, formula As String) As PictureBox
        Dim image As New Bitmap(440, 56)
        Using g = Graphics.FromImage(image), f As New Font(FontFamily.GenericSerif, 20.0!, FontStyle.Italic)
            g.Clear(Color.White)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            g.DrawString(formula, f, Brushes.Black, 4, 10)
        End Using
        Return New PictureBox With {.Name = name, .Image = image, .SizeMode = PictureBoxSizeMode.Zoom, .Location = New Point(330, 10), .Size = New Size(290, 110), .Visible = False}
    End Function

    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents txtNombre, txtA, txtB, txtC, txtD, txtT_min, txtT_max As TextBox
    Friend WithEvents Label1, Label2, Label3, Label4, Label5, Label6, Label7, Label8, Label9, Label10 As Label
    Friend WithEvents GroupBox1, GroupBox2, GroupBox3 As GroupBox
    Friend WithEvents rbtBd, rbtBn As RadioButton
    Friend WithEvents pcbE1, pcbE2, pcbE3 As PictureBox
    Friend WithEvents btnAceptar, btnVolver As Button
End Class
