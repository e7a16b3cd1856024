''' <summary>
''' Paints the background of enabled menu items itself, taking all colours from the supplied colour
''' table. Top-level items get a vertical gradient and a two-line rounded outline (table border
''' inside, white outside): pressed colours while their drop-down is open, selected colours while
''' hovered. Items inside a drop-down get the selected gradient and a single, rounder border.
''' Disabled items get no background, because the base painting is never called.
''' </summary>
Public Class MenuRenderer
    Inherits ToolStripProfessionalRenderer

    Sub New(ByVal pct As ProfessionalColorTable)
        MyBase.New(pct)
    End Sub

    ' Shade menu item with a gradient highlight and a rounded border
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
        If e.Item.Enabled Then

            Dim itemBounds As System.Drawing.Rectangle
            Dim gradientBrush As System.Drawing.Drawing2D.LinearGradientBrush = Nothing
            If Not e.Item.IsOnDropDown Then
                If CType(e.Item, ToolStripMenuItem).DropDown.Visible Then
                    ' Inset 2 px on every side. The outlines sit 1 and 2 px outside this
                    ' rectangle, so the outer white line reaches exactly from 0 to Width-1.
                    itemBounds = New Rectangle(2, 2, e.Item.Width - 4, e.Item.Height - 4)
                    gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(itemBounds, Me.ColorTable.MenuItemPressedGradientBegin, Me.ColorTable.MenuItemPressedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(gradientBrush, itemBounds)
                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, itemBounds.Left - 1, itemBounds.Top - 1, itemBounds.Width + 1, itemBounds.Height + 1, 4, Me.ColorTable.MenuItemBorder)
                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, itemBounds.Left - 2, itemBounds.Top - 2, itemBounds.Width + 3, itemBounds.Height + 3, 4, Color.White)
                Else
                    If e.Item.Selected Then
                        itemBounds = New Rectangle(2, 2, e.Item.Width - 4, e.Item.Height - 4)
                        gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(itemBounds, Me.ColorTable.MenuItemSelectedGradientBegin, Me.ColorTable.MenuItemSelectedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                        e.Graphics.FillRectangle(gradientBrush, itemBounds)

                        RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, itemBounds.Left - 1, itemBounds.Top - 1, itemBounds.Width + 1, itemBounds.Height + 1, 4, Me.ColorTable.MenuItemBorder)
                        RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, itemBounds.Left - 2, itemBounds.Top - 2, itemBounds.Width + 3, itemBounds.Height + 3, 4, Color.White)
                    End If
                End If
            Else
                If e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                    ' Starts 4 px from the left and 2 px from the top, and ends 3 px short of the
                    ' right edge and 1 px short of the bottom.
                    Dim rectangle As New System.Drawing.Rectangle(4, 2, e.Item.Width - 7, e.Item.Height - 3)
                    gradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(rectangle, Me.ColorTable.MenuItemSelectedGradientBegin, Me.ColorTable.MenuItemSelectedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(gradientBrush, rectangle)

                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle.Left - 1, rectangle.Top - 1, rectangle.Width + 1, rectangle.Height + 1, 6, Me.ColorTable.MenuItemBorder)
                End If
            End If

            ' Each call creates at most one brush, so a single dispose here covers every path.
            If gradientBrush IsNot Nothing Then
                gradientBrush.Dispose()
            End If
        End If
    End Sub
End Class
