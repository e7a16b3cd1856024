' Draws tab-like boxes. FillShadedRectangle fills the whole rectangle with square corners, then
' calls DrawRoundedOutline to stroke a rounded border in a slightly darker color.
Imports System.Drawing.Drawing2D

''' <summary>
''' Draws a rounded rectangle such as a tab item.
''' </summary>
Friend Module RoundedBoxDrawer
    ''' <summary>
    ''' Fills a rectangle and draws a darker rounded border around it.
    ''' </summary>
    Public Sub FillShadedRectangle(ByVal graphics As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal diameter As Integer, ByVal color As Color)

        Using solidBrush As New SolidBrush(color)
            graphics.FillRectangle(solidBrush, New RectangleF(x, y, width, height))
        End Using

        ' Each channel is reduced by 15 and clamped at 0, so (10, 120, 200) becomes (0, 105, 185).
        DrawRoundedOutline(graphics, x, y, width, height, diameter, Color.FromArgb(Math.Max(color.R - 15, 0), Math.Max(color.G - 15, 0), Math.Max(color.B - 15, 0)))

    End Sub 'FillShadedRectangle

    ''' <summary>
    ''' Draws a rounded rectangle border.
    ''' </summary>
    Public Sub DrawRoundedOutline(ByVal graphics As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal diameter As Integer, ByVal color As Color)
        Using pen As New Pen(color)
            ' High-quality smoothing is set on the caller's Graphics and stays set after return.
            graphics.SmoothingMode = SmoothingMode.HighQuality
            Dim bounds As New RectangleF(x, y, width, height)
            ' A diameter-sized square placed in each corner frames one quarter arc, moving
            ' clockwise from top-left to top-right, bottom-right and bottom-left.
            Dim corner As New RectangleF(bounds.Location, New SizeF(diameter, diameter))
            graphics.DrawArc(pen, corner, 180, 90)
            ' Straight edges join the arc endpoints at half the diameter from each corner; integer
            ' division makes an odd diameter such as 7 offset by 3 while the arc radius is 3.5.
            graphics.DrawLine(pen, x + (diameter \ 2), y, x + width - (diameter \ 2), y)
            corner.X = bounds.Right - diameter
            graphics.DrawArc(pen, corner, 270, 90)
            graphics.DrawLine(pen, x + width, y + (diameter \ 2), x + width, y + height - (diameter \ 2))
            corner.Y = bounds.Bottom - diameter
            graphics.DrawArc(pen, corner, 0, 90)
            graphics.DrawLine(pen, x + (diameter \ 2), y + height, x + width - (diameter \ 2), y + height)
            corner.X = bounds.Left
            graphics.DrawArc(pen, corner, 90, 90)
            graphics.DrawLine(pen, x, y + (diameter \ 2), x, y + height - (diameter \ 2))
        End Using
    End Sub 'DrawRoundedOutline
End Module 'RoundedBoxDrawer
