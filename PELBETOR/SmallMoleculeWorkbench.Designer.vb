Imports PelbeTor.[Shared]

Partial Class SmallMoleculeWorkbench
    Private ReadOnly compound As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 260, .DisplayMember = "Name"}
    Private ReadOnly solvent As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 145, .DisplayMember = "Id"}
    Private ReadOnly temperature As New TextBox() With {.Width = 80}
    Private ReadOnly viscosity As New TextBox() With {.Width = 80}
    Private ReadOnly geometric As New CheckBox() With {.AutoSize = True}
    Private ReadOnly bySmiles As New CheckBox() With {.Text = "SMILES", .AutoSize = True}
    Private ReadOnly smilesInput As New TextBox() With {.Width = 175, .MaxLength = 4096, .Enabled = False, .AccessibleName = "SMILES"}
    Private ReadOnly cancelGeometry As New Button() With {.AutoSize = True, .Enabled = False}
    Private ReadOnly predict As New Button() With {.AutoSize = True}
    Private ReadOnly structureTabs As New TabControl() With {.Name = "MoleculeViews", .Dock = DockStyle.Fill}
    Private ReadOnly spatialPage As New TabPage("3D") With {.Name = "Molecule3DTab"}
    Private ReadOnly spatial As New Molecule3DView()
    Private ReadOnly spatialStatus As New Label() With {.Dock = DockStyle.Bottom, .AutoSize = True}
    Private ReadOnly depiction As New PictureBox() With {.Name = "MoleculeDepiction", .BackColor = Color.White, .SizeMode = PictureBoxSizeMode.Zoom, .Dock = DockStyle.Fill}
    Private ReadOnly depictionStatus As New Label() With {.Name = "MoleculeDepictionStatus", .Dock = DockStyle.Bottom, .AutoEllipsis = True, .Height = 22}
    Private ReadOnly result As New TextBox() With {.Dock = DockStyle.Fill, .ReadOnly = True, .Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly spectra As New DataGridView()
    Private ReadOnly references As New DataGridView()
    Private ReadOnly links As New DataGridView()
    Private ReadOnly spectrumDetail As New Button() With {.Dock = DockStyle.Bottom, .Height = 32}
    Private ReadOnly tabs As New TabControl() With {.Dock = DockStyle.Fill}
End Class
