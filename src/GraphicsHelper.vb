' Shared drawing helper: the private constructor leaves only shared members, fixed RGB colors, and
' routines that draw onto a caller-supplied Graphics. CreateStringFormat turns a ContentAlignment
' into a StringFormat. DrawRoundedBorder traces a rounded outline with any pen.
' DrawOutlineRectangle and FillWindowEdge create their own pen or brush and dispose it after one
' draw. The routines share no state and can be called in any order.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' Hilfsklasse mit Farben und Zeichenroutinen.
''' </summary>
Friend NotInheritable Class GraphicsHelper

#Region " Konstruktoren"
	''' <summary>
	''' Being private, no instances can be created; callers use the members through the class name.
	''' </summary>
	Private Sub New()
		MyBase.New()
	End Sub
#End Region ' Konstruktoren

	' Farben

#Region " SlateBlueColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property SlateBlueColor() As Color
		Get
			Return Color.FromArgb(127, 157, 185)
		End Get
	End Property
#End Region ' SlateBlueColor

#Region " PaleBeigeColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property PaleBeigeColor() As Color
		Get
			Return Color.FromArgb(201, 199, 186)
		End Get
	End Property
#End Region ' PaleBeigeColor

#Region " DeepBlueColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property DeepBlueColor() As Color
		Get
			Return Color.FromArgb(28, 81, 128)
		End Get
	End Property
#End Region ' DeepBlueColor

#Region " SandColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property SandColor() As Color
		Get
			Return Color.FromArgb(202, 200, 187)
		End Get
	End Property
#End Region ' SandColor

#Region " CreamColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property CreamColor() As Color
		Get
			Return Color.FromArgb(236, 233, 216)
		End Get
	End Property
#End Region ' CreamColor

#Region " GrayColor"
	''' <summary>
	''' Liefert eine feste Farbe.
	''' </summary>
	Public Shared ReadOnly Property GrayColor() As Color
		Get
			Return Color.FromArgb(161, 161, 146)
		End Get
	End Property
#End Region ' GrayColor

	' Zeichnen

#Region " Methoden"

#Region " CreateStringFormat"
	''' <summary>
	''' Liefert ein Objekt der Klasse <c>StringFormat</c> zur angegebenen Ausrichtung.
	''' </summary>
	Public Shared Function CreateStringFormat(alignment As ContentAlignment) As StringFormat
		' ContentAlignment values are single bits (TopLeft 1 up to BottomRight 1024), so a
		' combined value such as TopLeft Or TopCenter = 3 is not defined and is rejected here
		' before any StringFormat exists.
		If Not [Enum].IsDefined(GetType(ContentAlignment), CInt(alignment)) Then
			Throw New InvalidEnumArgumentException("contentAlignment", CInt(alignment), GetType(ContentAlignment))
		End If

		Dim format As New StringFormat()

		' LineAlignment sets the vertical position and Alignment the horizontal one. Near, Center
		' and Far mean top, middle and bottom, or left, centre and right. The nine cases cover
		' every defined value, so no default branch is reached.
		Select Case alignment

			Case ContentAlignment.MiddleLeft
				format.LineAlignment = StringAlignment.Center
				format.Alignment = StringAlignment.Near

			Case ContentAlignment.MiddleCenter
				format.LineAlignment = StringAlignment.Center
				format.Alignment = StringAlignment.Center

			Case ContentAlignment.MiddleRight
				format.LineAlignment = StringAlignment.Center
				format.Alignment = StringAlignment.Far

			Case ContentAlignment.TopCenter
				format.LineAlignment = StringAlignment.Near
				format.Alignment = StringAlignment.Center

			Case ContentAlignment.TopRight
				format.LineAlignment = StringAlignment.Near
				format.Alignment = StringAlignment.Far

			Case ContentAlignment.TopLeft
				format.LineAlignment = StringAlignment.Near
				format.Alignment = StringAlignment.Near

			Case ContentAlignment.BottomCenter
				format.LineAlignment = StringAlignment.Far
				format.Alignment = StringAlignment.Center

			Case ContentAlignment.BottomLeft
				format.LineAlignment = StringAlignment.Far
				format.Alignment = StringAlignment.Near

			Case ContentAlignment.BottomRight
				format.LineAlignment = StringAlignment.Far
				format.Alignment = StringAlignment.Far
				Exit Select

		End Select

		' StringFormat is disposable and the caller owns the returned object.
		Return format
	End Function 'CreateStringFormat
#End Region 'CreateStringFormat

#Region " DrawRoundedBorder"
	''' <summary>
	''' Zeichnet ein abgerundetes Rechteck.
	''' </summary>
	Public Shared Sub DrawRoundedBorder(graphics As Graphics, pen As Pen, bounds As Rectangle, cornerSize As Size)
		' The caller's smoothing mode is saved here and restored at the end, so anti-aliasing
		' affects only this outline.
		Dim previousMode As SmoothingMode = graphics.SmoothingMode
		graphics.SmoothingMode = SmoothingMode.AntiAlias
		' The outline runs clockwise: each straight edge stops half a corner size short of the
		' corners, where a quarter arc takes over. With bounds (0,0,100,50) and corners 10x10, the
		' top edge runs from x=5 to x=95. Halving uses floating division, so CInt rounds half to
		' even: a width of 5 gives 2.
		graphics.DrawLine(pen, CInt((bounds.Left + (cornerSize.Width / 2))), bounds.Top, CInt((bounds.Right - (cornerSize.Width / 2))), bounds.Top)
		' Each arc's box lies flush in its corner. Angles run clockwise from the positive x-axis,
		' so 270 plus 90 covers the top-right quarter.
		graphics.DrawArc(pen, bounds.Right - cornerSize.Width, bounds.Top, cornerSize.Width, cornerSize.Height, 270, 90)
		graphics.DrawLine(pen, bounds.Right, CInt((bounds.Top + (cornerSize.Height / 2))), bounds.Right, CInt((bounds.Bottom - (cornerSize.Height / 2))))
		graphics.DrawArc(pen, bounds.Right - cornerSize.Width, bounds.Bottom - cornerSize.Height, cornerSize.Width, cornerSize.Height, 0, 90)
		graphics.DrawLine(pen, CInt((bounds.Right - (cornerSize.Width / 2))), bounds.Bottom, CInt((bounds.Left + (cornerSize.Width / 2))), bounds.Bottom)
		graphics.DrawArc(pen, bounds.Left, bounds.Bottom - cornerSize.Height, cornerSize.Width, cornerSize.Height, 90, 90)
		graphics.DrawLine(pen, bounds.Left, CInt((bounds.Bottom - (cornerSize.Height / 2))), bounds.Left, CInt((bounds.Top + (cornerSize.Height / 2))))
		graphics.DrawArc(pen, bounds.Left, bounds.Top, cornerSize.Width, cornerSize.Height, 180, 90)
		graphics.SmoothingMode = previousMode
	End Sub 'DrawRoundedBorder
#End Region 'DrawRoundedBorder

#Region " DrawOutlineRectangle"
	''' <summary>
	''' Zeichnet einen Rahmen.
	''' </summary>
	Public Shared Sub DrawOutlineRectangle(graphics As Graphics, x As Integer, y As Integer, width As Integer, height As Integer)
		' A pen width of 0 draws a one-pixel line at any scale. Using disposes the pen after the
		' single draw.
		Using outlinePen As New Pen(GraphicsHelper.SlateBlueColor, 0.0F)
			graphics.DrawRectangle(outlinePen, x, y, width, height)
		End Using
	End Sub 'DrawOutlineRectangle
#End Region 'DrawOutlineRectangle

#Region " FillWindowEdge"
	''' <summary>
	''' Füllt einen schmalen Streifen links neben dem Bereich mit der Fensterfarbe.
	''' </summary>
	Public Shared Sub FillWindowEdge(graphics As Graphics, bounds As Rectangle)
		Using windowBrush As New SolidBrush(SystemColors.Window)
			' The strip covers the two columns at X-2 and X-1. Height+1 reaches the Bottom row.
			' For bounds (10,5,20,30), columns 8–9 are filled from y=5 through y=35.
			graphics.FillRectangle(windowBrush, bounds.X - 2, bounds.Y, 2, bounds.Height + 1)
		End Using
	End Sub 'FillWindowEdge
#End Region 'FillWindowEdge

#End Region ' Methoden

End Class 'GraphicsHelper
