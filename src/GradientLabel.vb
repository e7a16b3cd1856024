' A Label subclass that paints its own background as a two-color linear gradient with a 3D border,
' then draws its text over it in a flat or layered style. Each property setter stores into a
' backing field and then calls Invalidate or Refresh, so the next paint picks up the change.
' OnPaintBackground fills the whole control and draws the border. OnPaint then turns TextAlign
' into a StringFormat and draws the text with either a solid brush or a horizontal gradient brush.
' The constructor turns on user painting and double buffering so that both overrides run during
' WM_PAINT.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class GradientLabel
    Inherits Label

    ''' <summary>
    ''' OnPaintBackground reads these fields directly, so a subclass that assigns them bypasses the
    ''' Invalidate call in the matching property setter.
    ''' </summary>
    Protected StartColorValue As Color = Color.White
    Protected EndColorValue As Color = Color.Blue
    Protected GradientModeValue As LinearGradientMode = LinearGradientMode.ForwardDiagonal
    Protected border3DStyleValue As Border3DStyle = Border3DStyle.Bump

    ''' <summary>
    ''' The DefaultValue has to match the field initializer, White here, so the designer only
    ''' serializes StartColor when it differs from the default.
    ''' </summary>
    <Category("Appearance"), Description("The first gradient color."), DefaultValue(GetType(Color), "White")> _
    Public Property StartColor() As Color
        Get
            Return Me.StartColorValue
        End Get
        Set(ByVal value As Color)
            Me.StartColorValue = value
            ' Invalidate only queues a repaint; the gradient is redrawn on the next paint message.
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("The second gradient color."), DefaultValue(GetType(Color), "Blue")> _
    Public Property EndColor() As Color
        Get
            Return Me.EndColorValue
        End Get
        Set(ByVal value As Color)
            Me.EndColorValue = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Gradient Mode"), DefaultValue(GetType(LinearGradientMode), "ForwardDiagonal")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return Me.GradientModeValue
        End Get
        Set(ByVal value As LinearGradientMode)
            Me.GradientModeValue = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("BorderStyle"), DefaultValue(GetType(Border3DStyle), "Bump")> _
    Public Property BorderStyle3D() As Border3DStyle
        Get
            Return Me.border3DStyleValue
        End Get
        Set(ByVal value As Border3DStyle)
            Me.border3DStyleValue = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' BackColor is hidden from the property grid and from the editor. The getter returns Nothing,
    ''' which is Color.Empty, and the setter discards its value, because OnPaintBackground paints
    ''' the whole background itself.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overrides Property BackColor() As Color
        Get
            Return Nothing
        End Get
        Set(ByVal value As Color)
        End Set
    End Property

    Sub New()
        MyBase.New()
        Me.FlatTextEnabled = True
        ' UserPaint makes the control paint itself, and AllPaintingInWmPaint moves background
        ' painting into WM_PAINT. Together with OptimizedDoubleBuffer, both background and text
        ' are drawn into one buffer before they are shown.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        Dim g As Graphics = pevent.Graphics

        ' This rectangle starts at the origin and covers the full control size; the gradient fill
        ' and the border both use it.
        Dim rect As New Rectangle(0, 0, Me.Width, Me.Height)

        ' LinearGradientBrush throws if the rectangle has zero width or height, so a control
        ' collapsed to 0 pixels paints nothing.
        If rect.Width = 0 OrElse rect.Height = 0 Then Return
        ' The brush blends over the rectangle by mode. For example, ForwardDiagonal runs from
        ' StartColor at the top-left corner to EndColor at the bottom-right corner.
        Dim linearBrush As New LinearGradientBrush(rect, StartColorValue, EndColorValue, GradientModeValue)
        g.FillRectangle(linearBrush, rect)
        linearBrush.Dispose()

        ' The border is drawn after the fill, so it stays visible on top of the gradient.
        ControlPaint.DrawBorder3D(g, rect, border3DStyleValue)
    End Sub
    ''' <summary>
    ''' These fields are read only by OnPaint when FlatText is False, in its layered-text branch.
    ''' </summary>
    Private shadowColorValue As Color = Color.Gray
    Private highlightColorValue As Color = Color.Black
    Private textOffsetValue As Integer = 1

    <Category("Appearance")> _
    <Description("Shadow Color of Text property")> _
    Public Property ShadowColor() As Color
        Get
            Return shadowColorValue
        End Get
        Set(ByVal value As Color)
            shadowColorValue = value
            ' Unlike the Invalidate calls in the gradient setters, Refresh repaints at once.
            Refresh()
        End Set
    End Property


    <Category("Appearance")> _
    <Description("Highlight Color of Text property")> _
    Public Property HighlightColor() As Color
        Get
            Return highlightColorValue
        End Get
        Set(ByVal value As Color)
            highlightColorValue = value
            Refresh()
        End Set
    End Property


    <Category("Appearance")> _
    <Description("Pixels to offset Text property")> _
    Public Property TextOffset() As Integer
        Get
            Return textOffsetValue
        End Get
        Set(ByVal value As Integer)
            textOffsetValue = value
            Refresh()
        End Set
    End Property
    ''' <summary>
    ''' FlatTextEnabled is a public field, so writing it directly skips the Refresh that the
    ''' FlatText setter performs.
    ''' </summary>
    Public FlatTextEnabled As Boolean = True
    Dim gradientTextEnabled As Boolean = False
    Dim antiAliasEnabled As Boolean = False

    <Category("Appearance")> _
    Public Property FlatText() As Boolean
        Get
            Return FlatTextEnabled
        End Get
        Set(ByVal value As Boolean)
            FlatTextEnabled = value
            Refresh()
        End Set
    End Property
    <Category("Appearance")> _
    Public Property GradientText() As Boolean
        Get
            Return gradientTextEnabled
        End Get
        Set(ByVal value As Boolean)
            gradientTextEnabled = value
            Refresh()
        End Set
    End Property
    <Category("Appearance")> _
    Public Property AntiAlias() As Boolean
        Get
            Return antiAliasEnabled
        End Get
        Set(ByVal value As Boolean)
            antiAliasEnabled = value
            Refresh()
        End Set
    End Property

    ''' <summary>
    ''' MyBase.OnPaint is not called, so the Label's own text drawing and the Paint event are both
    ''' skipped; all text comes from this method.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim gfx As Graphics = e.Graphics

        ' Both settings smooth the text: AntiAlias False chooses AntiAliasGridFit, and True
        ' chooses plain AntiAlias.
        If Not AntiAlias Then
            gfx.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
        Else
            gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        End If
        Dim format As New StringFormat
        ' Each case sets Alignment for the horizontal position and LineAlignment for the vertical
        ' one. For example, BottomLeft gives Near horizontally and Far vertically.
        Select Case TextAlign
            Case ContentAlignment.BottomCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Far
                Exit Select

            Case ContentAlignment.BottomLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Far

                Exit Select

            Case ContentAlignment.BottomRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Far

                Exit Select

            Case ContentAlignment.MiddleCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Center

                Exit Select

            Case ContentAlignment.MiddleLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Center

                Exit Select

            Case ContentAlignment.MiddleRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Center

                Exit Select

            Case ContentAlignment.TopCenter
                format.Alignment = StringAlignment.Center
                format.LineAlignment = StringAlignment.Near

                Exit Select

            Case ContentAlignment.TopRight
                format.Alignment = StringAlignment.Far
                format.LineAlignment = StringAlignment.Near

                Exit Select

            Case ContentAlignment.TopLeft
                format.Alignment = StringAlignment.Near
                format.LineAlignment = StringAlignment.Near

                Exit Select

        End Select

        ' In layered mode the text is anchored at a point, not laid out in a rectangle, so the
        ' format aligns the text relative to the client center. MiddleCenter centers the text on
        ' that point, while TopLeft starts the text at it.
        If Not FlatText Then
            If Not gradientTextEnabled Then
                Using highlightBrush As New SolidBrush(HighlightColor), shadowBrush As New SolidBrush(ShadowColor), foreBrush As New SolidBrush(ForeColor)
                    ' For a client area of 100 by 40 with TextOffset 1, the highlight is drawn at
                    ' (50,20), the shadow at (52,22) and the fore text at (51,21). CInt rounds
                    ' halves to even, so a width of 101 also gives 50.
                    gfx.DrawString(Text, Font, highlightBrush, CInt(ClientRectangle.Width / 2), CInt(ClientRectangle.Height / 2), format)

                    ' Layers are drawn back to front. Highlight is at +0, shadow at twice TextOffset,
                    ' and ForeColor is last at TextOffset, so it sits on top between them.
                    gfx.DrawString(Text, Font, shadowBrush, CInt(ClientRectangle.Width / 2) + 2 * TextOffset, CInt(ClientRectangle.Height / 2) + 2 * TextOffset, format)
                    gfx.DrawString(Text, Font, foreBrush, CInt(ClientRectangle.Width / 2) + TextOffset, CInt(ClientRectangle.Height / 2) + TextOffset, format)
                End Using
            Else
                'Den De Linear Gradient Mode
                'Horizontal
                'Setlai De New Rectangle
                Dim textBounds As New RectangleF(ClientRectangle.X, CInt(ClientSize.Height / 2), Math.Max(1, CInt(Len(Text) * Font.Size)), CInt(Font.Size))
                'Tao Ra De New Gradient Brush
                Dim textBrush As New LinearGradientBrush(textBounds, HighlightColor, ForeColor, LinearGradientMode.Horizontal)
                'Draw De Text Len Tren Client Area
                gfx.DrawString(Text, Font, textBrush, ClientRectangle.X, CInt(ClientRectangle.Height / 2), format)
                'Release textBrush
                textBrush.Dispose()
            End If
        Else

            ' The layout rectangle moves right by 1 pixel and loses 2 pixels of height. The text
            ' is wrapped and aligned inside it by the format.
            Dim textBounds As New RectangleF(ClientRectangle.X + 1, ClientRectangle.Y, ClientRectangle.Width, ClientRectangle.Height - 2)

            If Not gradientTextEnabled Then
                Using foreBrush As New SolidBrush(ForeColor)
                    gfx.DrawString(Text, Font, foreBrush, textBounds, format)
                End Using
            Else
                ' The gradient spans the whole layout rectangle, not just the text, so short text
                ' shows only the left part of the blend from HighlightColor to ForeColor.
                Dim textBrush As New LinearGradientBrush(textBounds, HighlightColor, ForeColor, LinearGradientMode.Horizontal)
                gfx.DrawString(Text, Font, textBrush, textBounds, format)
                textBrush.Dispose()
            End If
        End If

        ' The StringFormat is shared by every branch above, so it is disposed only after all
        ' drawing is done.
        format.Dispose()
    End Sub

End Class
