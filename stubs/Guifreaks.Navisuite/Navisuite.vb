' Stand-in for Guifreaks.Navisuite (NaviBar, NaviBand, NaviLayoutStyle), the navigation bar of
' the data manager window _gestionDatos: a small working replacement written from the program's
' callers.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Guifreaks.Navisuite

    ' The callers only store these values; the stand-in draws every style alike.
    Public Enum NaviLayoutStyle
        Standard = 0
    End Enum

    ''' <summary>
    ''' A header with the active band's title and a collapse button, the active band's client area,
    ''' and one button per band at the bottom. Bands are the NaviBands added to Controls.
    ''' </summary>
    Public Class NaviBar
        Inherits Control

        Private Const CollapsedWidth As Integer = 50
        Private ReadOnly header As New Label With {.Dock = DockStyle.Top, .Height = 27, .TextAlign = ContentAlignment.MiddleLeft,
                                                    .BackColor = SystemColors.ControlDark, .ForeColor = Color.White}
        Private ReadOnly collapseButton As New Button With {.Dock = DockStyle.Right, .Width = 27, .FlatStyle = FlatStyle.Flat}
        Private ReadOnly buttons As New Dictionary(Of NaviBand, Button)
        Private activeBandValue As NaviBand
        Private collapsed As Boolean
        Private expandedWidth As Integer

        Public Event CollapsedChanged As EventHandler

        Public Property LayoutStyle As NaviLayoutStyle
        Public Property VisibleLargeButtons As Integer

        ' The container is not needed: the bar is disposed with the window that holds it.
        Public Sub New(container As IContainer)
            header.Controls.Add(collapseButton)
            AddHandler collapseButton.Click, AddressOf ToggleCollapsed
            Controls.Add(header)
            UpdateView()
        End Sub

        Public Property ActiveBand As NaviBand
            Get
                Return activeBandValue
            End Get
            Set(value As NaviBand)
                activeBandValue = value
                UpdateView()
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim band = TryCast(e.Control, NaviBand)
            If band Is Nothing Then Return
            Dim button As New Button With {.Dock = DockStyle.Bottom, .Height = 34, .FlatStyle = FlatStyle.Flat,
                                           .ImageAlign = ContentAlignment.MiddleLeft, .TextImageRelation = TextImageRelation.ImageBeforeText}
            AddHandler button.Click, Sub() ActiveBand = band
            buttons.Add(band, button)
            Controls.Add(button)
            band.Dock = DockStyle.Fill
            If activeBandValue Is Nothing Then activeBandValue = band
            UpdateView()
        End Sub

        Private Sub ToggleCollapsed(sender As Object, e As EventArgs)
            collapsed = Not collapsed
            If collapsed Then expandedWidth = Width : Width = CollapsedWidth Else Width = expandedWidth
            UpdateView()
            RaiseEvent CollapsedChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Shows only the active band (none while collapsed) and refreshes the buttons.</summary>
        Friend Sub UpdateView()
            For Each pair In buttons
                pair.Key.Visible = pair.Key Is activeBandValue AndAlso Not collapsed
                pair.Value.Image = pair.Key.SmallImage
                pair.Value.Text = If(collapsed, "", pair.Key.Text)
                pair.Value.BackColor = If(pair.Key Is activeBandValue, SystemColors.ControlLight, SystemColors.Control)
            Next
            If activeBandValue IsNot Nothing AndAlso activeBandValue.Parent Is Me Then activeBandValue.BringToFront()
            header.Text = If(collapsed OrElse activeBandValue Is Nothing, "", activeBandValue.Text)
            collapseButton.Text = If(collapsed, "»", "«")
        End Sub
    End Class

    ''' <summary>One page of the bar; its controls go in ClientArea.</summary>
    Public Class NaviBand
        Inherits Control

        Private smallImageValue As Image

        Public ReadOnly Property ClientArea As New NaviBandClientArea With {.Dock = DockStyle.Fill}
        Public Property LargeImage As Image
        Public Property LargeImageIndex As Integer
        Public Property SmallImageIndex As Integer
        Public Property LayoutStyle As NaviLayoutStyle

        Public Sub New(container As IContainer)
            Controls.Add(ClientArea)
        End Sub

        Public Property SmallImage As Image
            Get
                Return smallImageValue
            End Get
            Set(value As Image)
                smallImageValue = value
                TryCast(Parent, NaviBar)?.UpdateView()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            TryCast(Parent, NaviBar)?.UpdateView()
        End Sub
    End Class

    Public Class NaviBandClientArea
        Inherits Panel

        Public Property LayoutStyle As NaviLayoutStyle
    End Class
End Namespace
