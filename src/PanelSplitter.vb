''' <summary>
''' Splitter that hides and shows ControlToHide when it is clicked, drawn in SplitterColor.
''' </summary>
Public Class PanelSplitter
    Inherits Splitter

    Private _controlToHide As Control
    Private _splitterColor As Color = SystemColors.Control
    Private _downAt As Point
    Private _sizeAtDown As Size

    Public UseAnimations As Boolean
    Public ExpandParentForm As Boolean
    Public ParentFormToExpand As Form

    Public Property ControlToHide() As Control
        Get
            Return _controlToHide
        End Get
        Set(ByVal value As Control)
            _controlToHide = value
        End Set
    End Property

    Public Property SplitterColor() As Color
        Get
            Return _splitterColor
        End Get
        Set(ByVal value As Color)
            _splitterColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        _downAt = e.Location
        If _controlToHide IsNot Nothing Then _sizeAtDown = _controlToHide.Size
        MyBase.OnMouseDown(e)
    End Sub

    ' A click that did not drag the splitter collapses or restores the control.
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button = MouseButtons.Left AndAlso Math.Abs(e.X - _downAt.X) + Math.Abs(e.Y - _downAt.Y) <= 2 AndAlso _controlToHide IsNot Nothing Then
            ' Mono's splitter sizes a hidden control to nothing on a click; it keeps its size.
            _controlToHide.Size = _sizeAtDown
            _controlToHide.Visible = Not _controlToHide.Visible
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Using brush As New SolidBrush(_splitterColor)
            e.Graphics.FillRectangle(brush, ClientRectangle)
        End Using
        ' A row of dots in the middle marks the grip.
        Dim middle As Integer = Width \ 2
        For x As Integer = middle - 12 To middle + 12 Step 4
            e.Graphics.FillRectangle(SystemBrushes.ControlDark, x, (Height - 2) \ 2, 2, 2)
        Next
    End Sub
End Class
