Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' Button drawn with a rounded border. ButtonMode On draws the shaded face at all times, Off only
''' while the pointer is over the button or it has focus; ButtonLevel sets how round the corners
''' are. The image from ImageList is placed by ImageAlign and moved by ImageOffset.
''' </summary>
Public Class ImageButton
    Inherits Button

    Private _imageOffset As Point = Point.Empty
    Private _buttonMode As ConstantGroups.Mode = ConstantGroups.Mode.On
    Private _buttonLevel As ConstantGroups.Level = ConstantGroups.Level.Zero
    ''' <summary>
    ''' _hot is True between mouse enter and leave, and together with focus it decides whether the
    ''' face is drawn in Off mode.
    ''' </summary>
    Private _hot As Boolean
    ''' <summary>
    ''' _pressed is set only by the left button and is cleared by mouse up or leave.
    ''' </summary>
    Private _pressed As Boolean

    ''' <summary>
    ''' Each setter repaints at once, so changes show without any other call.
    ''' </summary>
    Public Property ImageOffset() As Point
        Get
            Return _imageOffset
        End Get
        Set(ByVal value As Point)
            _imageOffset = value
            Invalidate()
        End Set
    End Property

    Public Property ButtonMode() As ConstantGroups.Mode
        Get
            Return _buttonMode
        End Get
        Set(ByVal value As ConstantGroups.Mode)
            _buttonMode = value
            Invalidate()
        End Set
    End Property

    Public Property ButtonLevel() As ConstantGroups.Level
        Get
            Return _buttonLevel
        End Get
        Set(ByVal value As ConstantGroups.Level)
            _buttonLevel = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        _hot = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        _hot = False
        ' Also clears pressed, so dragging off the button with the button still held removes the
        ' dark shading.
        _pressed = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal mevent As MouseEventArgs)
        ' Any other mouse button clears _pressed instead of setting it.
        _pressed = (mevent.Button = MouseButtons.Left)
        Invalidate()
        MyBase.OnMouseDown(mevent)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As MouseEventArgs)
        _pressed = False
        Invalidate()
        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overrides Sub OnPaint(ByVal pevent As PaintEventArgs)
        Dim g As Graphics = pevent.Graphics
        ' One pixel smaller than the control, so a one-pixel border along the right and bottom
        ' edges stays inside the client area.
        Dim bounds As New Rectangle(0, 0, Width - 1, Height - 1)
        ' Level Zero gives corners of 2 pixels, Three gives 8.
        Dim corner As New Size(2 + 2 * CInt(_buttonLevel), 2 + 2 * CInt(_buttonLevel))
        ' Keyboard focus counts as hover, so a focused button shows its face and an active border
        ' even in Off mode.
        Dim active As Boolean = _hot OrElse Focused

        ' The whole client area is filled with the parent's colour first, so the pixels outside
        ' the rounded corners blend with the parent. Without a parent, the button's own BackColor
        ' is used.
        Using back As New SolidBrush(If(Parent IsNot Nothing, Parent.BackColor, BackColor))
            g.FillRectangle(back, ClientRectangle)
        End Using
        If _buttonMode = ConstantGroups.Mode.On OrElse active Then
            ' A pressed button is shaded darker at the top.
            Dim top As Color = If(_pressed, GraphicsHelper.SandColor, Color.White)
            ' LinearGradientBrush rejects a rectangle with zero width or height, for example when
            ' the button is 1 pixel wide and bounds.Width is 0.
            If bounds.Width > 0 AndAlso bounds.Height > 0 Then
                Using face As New LinearGradientBrush(bounds, top, GraphicsHelper.CreamColor, LinearGradientMode.Vertical)
                    ' Inset by one pixel so the face stays inside the border drawn next.
                    g.FillRectangle(face, 1, 1, bounds.Width - 1, bounds.Height - 1)
                End Using
            End If
            ' The border is SlateBlue when active; in On mode while inactive it is Gray.
            Using border As New Pen(If(active, GraphicsHelper.SlateBlueColor, GraphicsHelper.GrayColor))
                GraphicsHelper.DrawRoundedBorder(g, border, bounds, corner)
            End Using
        End If

        ' An ImageIndex of -1 or beyond the list's count draws no image, without an exception.
        If ImageList IsNot Nothing AndAlso ImageIndex >= 0 AndAlso ImageIndex < ImageList.Images.Count Then
            Dim image As Image = ImageList.Images(ImageIndex)
            Using format As StringFormat = GraphicsHelper.CreateStringFormat(ImageAlign)
                ' The string format's alignments place the image the way they would place text.
                Dim x As Integer = Padding.Left + 3
                Dim y As Integer = Padding.Top + 3
                ' Example: a 75-pixel-wide button with a 16-pixel image gives x = (75 - 16) \ 2 =
                ' 29. Near alignment keeps x at 3 plus the left padding.
                If format.Alignment = StringAlignment.Center Then x = (Width - image.Width) \ 2
                If format.Alignment = StringAlignment.Far Then x = Width - image.Width - 3 - Padding.Right
                If format.LineAlignment = StringAlignment.Center Then y = (Height - image.Height) \ 2
                If format.LineAlignment = StringAlignment.Far Then y = Height - image.Height - 3 - Padding.Bottom
                If Enabled Then
                    g.DrawImage(image, x + _imageOffset.X, y + _imageOffset.Y, image.Width, image.Height)
                Else
                    ' The disabled image is drawn against the button's own BackColor, not the
                    ' parent colour used for the background.
                    ControlPaint.DrawImageDisabled(g, image, x + _imageOffset.X, y + _imageOffset.Y, BackColor)
                End If
            End Using
        End If

        ' Text is drawn last, over the image, and laid out across the full client rectangle using
        ' TextAlign.
        Using format As StringFormat = GraphicsHelper.CreateStringFormat(TextAlign)
            ' With either setting the & mnemonic marker is not drawn literally; Show underlines
            ' the next character and Hide omits the underline.
            format.HotkeyPrefix = If(ShowKeyboardCues, HotkeyPrefix.Show, HotkeyPrefix.Hide)
            Using brush As New SolidBrush(If(Enabled, ForeColor, SystemColors.GrayText))
                g.DrawString(Text, Font, brush, New RectangleF(0, 0, Width, Height), format)
            End Using
        End Using
    End Sub
End Class
