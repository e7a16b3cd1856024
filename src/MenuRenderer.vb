Public Class MenuRenderer
    Inherits ToolStripProfessionalRenderer

    Sub New(ByVal pct As ProfessionalColorTable)
        MyBase.New(pct)
    End Sub

    ' Shade menu item with a gradient highlight and a rounded border
    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
        If e.Item.Enabled Then

            Dim rectangle1 As System.Drawing.Rectangle
            Dim linearGradientBrush1 As System.Drawing.Drawing2D.LinearGradientBrush = Nothing
            If Not e.Item.IsOnDropDown Then
                If CType(e.Item, ToolStripMenuItem).DropDown.Visible Then
                    rectangle1 = New Rectangle(1 + 1, 1 + 1, e.Item.Width - 2 - 1 - 1, e.Item.Height - 2 - 1 - 1)
                    linearGradientBrush1 = New System.Drawing.Drawing2D.LinearGradientBrush(rectangle1, Me.ColorTable.MenuItemPressedGradientBegin, Me.ColorTable.MenuItemPressedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(linearGradientBrush1, rectangle1)
                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle1.Left - 1, rectangle1.Top - 1, rectangle1.Width + 1, rectangle1.Height + 1, 2 * 2, Me.ColorTable.MenuItemBorder)
                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle1.Left - 2, rectangle1.Top - 2, rectangle1.Width + 3, rectangle1.Height + 3, 2 * 2, Color.White)
                Else
                    If e.Item.Selected Then
                        rectangle1 = New Rectangle(0 + 1 + 1, 0 + 1 + 1, e.Item.Width - 0 - 1 - 1 - 1 - 1, e.Item.Height - 0 - 1 - 1 - 1 - 1)
                        linearGradientBrush1 = New System.Drawing.Drawing2D.LinearGradientBrush(rectangle1, Me.ColorTable.MenuItemSelectedGradientBegin, Me.ColorTable.MenuItemSelectedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                        e.Graphics.FillRectangle(linearGradientBrush1, rectangle1)

                        RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle1.Left - 1, rectangle1.Top - 1, rectangle1.Width + 1, rectangle1.Height + 1, 2 * 2, Me.ColorTable.MenuItemBorder)
                        RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle1.Left - 2, rectangle1.Top - 2, rectangle1.Width + 3, rectangle1.Height + 3, 2 * 2, Color.White)
                    End If
                End If
            Else
                If e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                    Dim rectangle As New System.Drawing.Rectangle(1 + 1 + 1 + 1, 0 + 1 + 1, e.Item.Width - 4 - 1 - 1 - 1, e.Item.Height - 1 - 1 - 1)
                    linearGradientBrush1 = New System.Drawing.Drawing2D.LinearGradientBrush(rectangle, Me.ColorTable.MenuItemSelectedGradientBegin, Me.ColorTable.MenuItemSelectedGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(linearGradientBrush1, rectangle)

                    RoundedBoxDrawer.DrawRoundedOutline(e.Graphics, rectangle.Left - 1, rectangle.Top - 1, rectangle.Width + 1, rectangle.Height + 1, 2 * 3, Me.ColorTable.MenuItemBorder)
                End If
            End If

            If linearGradientBrush1 IsNot Nothing Then
                linearGradientBrush1.Dispose()
            End If
        End If
    End Sub
End Class
