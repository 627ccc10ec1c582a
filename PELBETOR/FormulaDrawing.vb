' Maps picture names to formula kinds, then builds each formula as a tree of text, row, fraction,
' index and bracket nodes and paints it scaled into a rectangle. The kind string is the shared
' key: KindForPicture produces it, and Title, Description, NaturalSize and Build each switch on
' it, with their own fallback for an unknown or Nothing kind. Draw rebuilds the tree on every
' call, measures it at a 42-pixel reference size, and then draws it at that same size under a
' scale transform so the measured box matches what is painted.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' Selects the hand-authored mathematical rendering for known formulae.
''' </summary>
Friend Module AppliedFormula
    ''' <summary>
    ''' Returns the semantic formula identifier associated with a PictureBox name.
    ''' </summary>
    Friend Function KindForPicture(name As String) As String
        ' Several picture names share one kind. Any other name gives Nothing, which makes Title
        ' and Description return their generic text and Build return Nothing, so Draw paints
        ' nothing.
        Select Case name
            Case "PictureBox1" : Return "friction"
            Case "PictureBox2" : Return "diffusion"
            Case "PictureBox14", "PictureBox34", "PictureBox36" : Return "wirtz"
            Case "PictureBox19", "PictureBox8", "PictureBox35" : Return "chen"
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Provides the display title for a formula.
    ''' </summary>
    Friend Function Title(kind As String) As String
        Select Case kind
            Case "friction" : Return "Relación de fricción"
            Case "diffusion" : Return "Relación de difusión"
            Case "wirtz" : Return "Factor de Wirtz"
            Case "chen" : Return "Factor de Chen"
            Case Else : Return "Fórmula original"
        End Select
    End Function

    ''' <summary>
    ''' Linear plain-text form of the same formula that Build lays out graphically. Unknown kinds
    ''' get a generic caption.
    ''' </summary>
    Friend Function Description(kind As String) As String
        Select Case kind
            Case "friction" : Return "f = c(r_d,r) f_s(a,b) π η R_0"
            Case "diffusion" : Return "D = k_B T / [c(r_d,r) f_s(a,b) π η R_0]"
            Case "wirtz" : Return "c = 6 [3 r_d / (2 r) + 1 / (1 + r_d / r)]^(-1)"
            Case "chen" : Return "c = 6 [1 + 0.695 (r_d / r)^2.234]^(-1)"
            Case Else : Return "Imagen original conservada"
        End Select
    End Function

    ''' <summary>
    ''' Provides the design size for a formula.
    ''' </summary>
    Friend Function NaturalSize(kind As String) As Size
        ' Unknown kinds fall back to 600 by 160.
        Select Case kind
            Case "friction" : Return New Size(820, 150)
            Case "diffusion" : Return New Size(850, 230)
            Case "wirtz" : Return New Size(880, 260)
            Case "chen" : Return New Size(850, 220)
            Case Else : Return New Size(600, 160)
        End Select
    End Function

    ''' <summary>
    ''' Draws a formula scaled and centered in the allocated region.
    ''' </summary>
    Friend Sub Draw(kind As String, graphics As Graphics, bounds As Rectangle, color As Color)
        Dim formula = Build(kind)
        ' Bounds under 4 pixels on either side are skipped. Scale can still be zero or negative
        ' for small bounds, because 20 and 12 pixels are reserved below.
        If formula Is Nothing OrElse bounds.Width < 4 OrElse bounds.Height < 4 Then Return
        graphics.SmoothingMode = SmoothingMode.AntiAlias
        graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
        ' The tree is measured at the same 42-pixel size that is passed to Draw further down. This
        ' keeps the scale factor consistent with the drawn output.
        Dim size = formula.Measure(graphics, 42.0F)
        ' Fits the formula inside the bounds minus 20 px of width and 12 px of height, keeping the
        ' aspect ratio. For example, bounds 440x140 and a measured size of 800x100 give
        ' min(420/800, 128/100) = 0.525.
        Dim scale = Math.Min((bounds.Width - 20) / size.Width, (bounds.Height - 12) / size.Height)
        ' Also catches bounds such as 10 px wide, where 10 - 20 is negative.
        If scale <= 0 Then Return
        ' The state is saved after the antialiasing settings were applied, so Restore undoes only
        ' the transforms and those settings stay on the caller's Graphics.
        Dim previous = graphics.Save()
        Try
            ' Centers the scaled box. Continuing the 440x140 example, 800x100 becomes 420x52.5, so
            ' the offset is (10, 43.75) from the bounds' top-left corner.
            graphics.TranslateTransform(bounds.Left + (bounds.Width - size.Width * scale) / 2.0F, bounds.Top + (bounds.Height - size.Height * scale) / 2.0F)
            graphics.ScaleTransform(scale, scale)
            ' The origin is empty because the translate transform has already moved drawing to the
            ' centered corner.
            formula.Draw(graphics, PointF.Empty, 42.0F, color)
        Finally
            graphics.Restore(previous)
        End Try
    End Sub

    ''' <summary>
    ''' Constructs the structured formula representation for a kind.
    ''' </summary>
    Private Function Build(kind As String) As FormulaNode
        ' Each case assembles the nodes that the matching Description line writes out as text. The
        ' exponent uses the Unicode minus sign rather than a hyphen.
        Select Case kind
            Case "friction"
                Return Row(T("f = "), FrictionTerms())
            Case "diffusion"
                Return Row(T("D = "), Fraction(Row(Subscript("k", "B"), T(" T")), FrictionTerms()))
            Case "wirtz"
                Dim first = Fraction(Row(T("3 "), Subscript("r", "d")), T("2 r"))
                Dim second = Fraction(T("1"), Row(T("1 + "), Fraction(Subscript("r", "d"), T("r"))))
                Return Row(T("c = 6 "), Power(Brackets(Row(first, T(" + "), second), "[", "]"), "−1"))
            Case "chen"
                Dim ratio As FormulaNode = Power(Brackets(Fraction(Subscript("r", "d"), T("r")), "(", ")"), "2.234")
                Return Row(T("c = 6 "), Power(Brackets(Row(T("1 + 0.695 "), ratio), "[", "]"), "−1"))
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Shared by friction and diffusion: it is the whole right side for friction and the
    ''' denominator for diffusion.
    ''' </summary>
    Private Function FrictionTerms() As FormulaNode
        Return Row(T("c("), Subscript("r", "d"), T(", r) "), Subscript("f", "s"), T("(a, b) π η "), Subscript("R", "0"))
    End Function

    Private Function T(value As String) As FormulaNode
        Return New FormulaText(value)
    End Function

    Private Function Row(ParamArray children As FormulaNode()) As FormulaNode
        Return New FormulaRow(children)
    End Function

    Private Function Fraction(top As FormulaNode, bottom As FormulaNode) As FormulaNode
        Return New FormulaFraction(top, bottom)
    End Function

    ''' <summary>
    ''' Only wraps plain text, whereas Power accepts any node. The two differ only in the final
    ''' Boolean passed to FormulaIndex: False here, True in Power.
    ''' </summary>
    Private Function Subscript(main As String, index As String) As FormulaNode
        Return New FormulaIndex(New FormulaText(main), index, False)
    End Function

    Private Function Power(main As FormulaNode, exponent As String) As FormulaNode
        Return New FormulaIndex(main, exponent, True)
    End Function

    Private Function Brackets(main As FormulaNode, left As String, right As String) As FormulaNode
        Return New FormulaBrackets(main, left, right)
    End Function
End Module

''' <summary>
''' Base node of the semantic formula renderer.
''' </summary>
Friend MustInherit Class FormulaNode
    ''' <summary>
    ''' Returns the size occupied by the node.
    ''' </summary>
    Friend MustOverride Function Measure(graphics As Graphics, size As Single) As SizeF
    ''' <summary>
    ''' Draws the node at the given origin.
    ''' </summary>
    Friend MustOverride Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)

    ''' <summary>
    ''' Creates the formula font at a pixel size.
    ''' </summary>
    Protected Shared Function FontAt(size As Single) As Font
        ' Uses GraphicsUnit.Pixel so that the size argument is read as pixels, matching the
        ' 42-pixel reference size. A new Font is returned on each call, so the caller owns it.
        Return New Font("Cambria Math", size, FontStyle.Regular, GraphicsUnit.Pixel)
    End Function
End Class
