' Lays out and draws formulas as a tree of nodes, each able to measure its box and draw itself at
' a top-left origin with a given font size and colour. Text is the leaf type. Rows place children
' left to right, fractions stack a numerator over a denominator, index nodes attach a smaller sub-
' or superscript, and bracket nodes wrap a body in delimiters scaled to its height. Each Draw
' re-measures its children, so every size is computed on demand rather than cached.
Imports System.Drawing.Drawing2D

Friend Class FormulaText : Inherits FormulaNode
    Private ReadOnly value As String

    Friend Sub New(text As String)
        value = text
    End Sub

    Friend Overrides Function Measure(graphics As Graphics, size As Single) As SizeF
        ' The shared GenericTypographic format is cloned so that adding flags does not change the
        ' global instance. Measure and Draw use identical flags, so the drawn text fills exactly
        ' the measured box, trailing spaces included.
        Using font = FormulaNode.FontAt(size), format = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            Return graphics.MeasureString(value, font, PointF.Empty, format)
        End Using
    End Function

    Friend Overrides Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)
        Using font = FormulaNode.FontAt(size), brush As New SolidBrush(color), format = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
            format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
            graphics.DrawString(value, font, brush, origin, format)
        End Using
    End Sub
End Class

Friend Class FormulaRow : Inherits FormulaNode
    Private ReadOnly children As FormulaNode()

    Friend Sub New(items As FormulaNode())
        children = items
    End Sub

    ''' <summary>
    ''' Width is the sum of the child widths and height is that of the tallest child.
    ''' </summary>
    Friend Overrides Function Measure(graphics As Graphics, size As Single) As SizeF
        Dim width = 0.0F, height = 0.0F
        For Each child In children
            Dim box = child.Measure(graphics, size)
            width += box.Width
            height = Math.Max(height, box.Height)
        Next
        Return New SizeF(width, height)
    End Function

    Friend Overrides Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)
        Dim outer = Measure(graphics, size), cursor = origin.X
        For Each child In children
            Dim box = child.Measure(graphics, size)
            ' Each child is centred vertically in the row. Example: children 20 and 40 high give
            ' an outer height of 40, so the shorter child is drawn 10 px lower.
            child.Draw(graphics, New PointF(cursor, origin.Y + (outer.Height - box.Height) / 2.0F), size, color)
            cursor += box.Width
        Next
    End Sub
End Class

Friend Class FormulaFraction : Inherits FormulaNode
    Private ReadOnly numerator As FormulaNode, denominator As FormulaNode
    Friend Sub New(top As FormulaNode, bottom As FormulaNode)
        numerator = top : denominator = bottom
    End Sub

    Friend Overrides Function Measure(graphics As Graphics, size As Single) As SizeF
        Dim top = numerator.Measure(graphics, size), bottom = denominator.Measure(graphics, size)
        ' Adds 16 px of width for side margins and 12 px of height for the gap around the fraction
        ' rule.
        Return New SizeF(Math.Max(top.Width, bottom.Width) + 16.0F, top.Height + bottom.Height + 12.0F)
    End Function

    Friend Overrides Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)
        Dim top = numerator.Measure(graphics, size), bottom = denominator.Measure(graphics, size), outer = Measure(graphics, size)
        numerator.Draw(graphics, New PointF(origin.X + (outer.Width - top.Width) / 2.0F, origin.Y), size, color)
        ' Rule thickness is size/32 with a minimum of 1 px, so size 64 gives a 2 px line. The rule
        ' sits 5 px below the numerator and is inset 2 px at each end. The denominator starts 12
        ' px below the numerator.
        Using pen As New Pen(color, Math.Max(1.0F, size / 32.0F))
            graphics.DrawLine(pen, origin.X + 2.0F, origin.Y + top.Height + 5.0F, origin.X + outer.Width - 2.0F, origin.Y + top.Height + 5.0F)
        End Using
        denominator.Draw(graphics, New PointF(origin.X + (outer.Width - bottom.Width) / 2.0F, origin.Y + top.Height + 12.0F), size, color)
    End Sub
End Class
Friend Class FormulaIndex : Inherits FormulaNode
    Private ReadOnly main As FormulaNode, index As FormulaText, superscript As Boolean
    Friend Sub New(body As FormulaNode, value As String, above As Boolean)
        main = body : index = New FormulaText(value) : superscript = above
    End Sub

    Friend Overrides Function Measure(graphics As Graphics, size As Single) As SizeF
        ' The index is set at 58 % of the body size. Its box adds 35 % of the index height below
        ' or above the body.
        Dim primary = main.Measure(graphics, size), secondary = index.Measure(graphics, size * 0.58F)
        Return New SizeF(primary.Width + secondary.Width + 1.0F, primary.Height + secondary.Height * 0.35F)
    End Function

    Friend Overrides Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)
        Dim primary = main.Measure(graphics, size), secondary = index.Measure(graphics, size * 0.58F)
        ' For a superscript the body is pushed down and the index sits at the top. For a subscript
        ' the index top is placed at primary height minus 65 % of its own height. Example: body 40
        ' and index 20 high give a total of 47, and the subscript spans 27 to 47.
        main.Draw(graphics, New PointF(origin.X, origin.Y + If(superscript, secondary.Height * 0.35F, 0.0F)), size, color)
        index.Draw(graphics, New PointF(origin.X + primary.Width + 1.0F, origin.Y + If(superscript, 0.0F, primary.Height - secondary.Height * 0.65F)), size * 0.58F, color)
    End Sub
End Class

Friend Class FormulaBrackets : Inherits FormulaNode
    Private ReadOnly main As FormulaNode, left As String, right As String
    Friend Sub New(body As FormulaNode, opening As String, closing As String)
        main = body : left = opening : right = closing
    End Sub

    Friend Overrides Function Measure(graphics As Graphics, size As Single) As SizeF
        ' The bracket font grows to 92 % of the body height but never drops below the base size.
        ' Example: size 20 and body height 60 give brackets at 55.2.
        Dim inner = main.Measure(graphics, size), bracketSize = Math.Max(size, inner.Height * 0.92F),
            first = New FormulaText(left).Measure(graphics, bracketSize),
            second = New FormulaText(right).Measure(graphics, bracketSize)
        ' Adds 2 px of gap on each side of the body. Height considers only the opening bracket.
        Return New SizeF(inner.Width + first.Width + second.Width + 4.0F, Math.Max(inner.Height, first.Height))
    End Function

    Friend Overrides Sub Draw(graphics As Graphics, origin As PointF, size As Single, color As Color)
        Dim inner = main.Measure(graphics, size), bracketSize = Math.Max(size, inner.Height * 0.92F),
            first = New FormulaText(left),
            second = New FormulaText(right),
            beginning = first.Measure(graphics, bracketSize),
            body = Measure(graphics, size)
        first.Draw(graphics, origin, bracketSize, color)
        ' The body is centred vertically. The brackets are drawn from the top edge.
        main.Draw(graphics, New PointF(origin.X + beginning.Width + 2.0F, origin.Y + (body.Height - inner.Height) / 2.0F), size, color)
        second.Draw(graphics, New PointF(origin.X + beginning.Width + inner.Width + 4.0F, origin.Y), bracketSize, color)
    End Sub
End Class
