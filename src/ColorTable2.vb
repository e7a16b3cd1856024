''' <summary>
''' Professional colour table whose colours are set by the caller (frmMain.ApplyTheme and
''' ExtendedPropertyGrid.ApplyRenderer); the renderer reads them through the overrides below.
''' </summary>
Public Class ColorTable2
    Inherits ProfessionalColorTable

    ''' <summary>
    ''' Each of these colour properties is a plain auto-property, so until the caller assigns it, it
    ''' holds the default Color.Empty. The matching override below returns it unchanged, so an
    ''' unassigned colour reaches the renderer as Color.Empty rather than as the base table's value.
    ''' </summary>
    Public Property SeparatorDarkColor As Color
    Public Property ImageMarginMiddleColor As Color
    Public Property BorderColor As Color
    Public Property GradientBeginColor As Color
    Public Property GradientMiddleColor As Color
    Public Property GradientEndColor As Color
    Public Property MenuStripEndColor As Color
    Public Property MenuStripBeginColor As Color
    Public Property ImageMarginEndColor As Color
    Public Property ImageMarginBeginColor As Color
    Public Property MenuBorderColor As Color
    Public Property StatusStripBeginColor As Color
    Public Property StatusStripEndColor As Color
    Public Property DropDownBackgroundColor As Color
    Public Property SelectedBorderColor As Color
    Public Property SelectedGradientBeginColor As Color
    Public Property SelectedGradientEndColor As Color
    ''' <summary>
    ''' PressedBorderColor is read by three members: CheckedBorderColor, ButtonPressedBorder and
    ''' ButtonCheckedHighlightBorder. Assigning any one of these through its setter changes all
    ''' three.
    ''' </summary>
    Public Property PressedBorderColor As Color
    Public Property PressedGradientBeginColor As Color
    Public Property PressedGradientMiddleColor As Color
    Public Property PressedGradientEndColor As Color
    Public Property ContentPanelBeginColor As Color
    Public Property ContentPanelEndColor As Color

    ' Checked buttons share the pressed border.
    Public Property CheckedBorderColor() As Color
        Get
            ' Has no storage of its own, so it returns whichever value was last written through
            ' either this property or PressedBorderColor.
            Return PressedBorderColor
        End Get
        Set(ByVal value As Color)
            ' Writing here overwrites the pressed border as well, so setting CheckedBorderColor
            ' after PressedBorderColor discards the earlier pressed value.
            PressedBorderColor = value
        End Set
    End Property

    ''' <summary>
    ''' The renderer only queries the base class's overridable properties, so each override is the
    ''' link between a settable colour and the drawing. Any ProfessionalColorTable member not
    ''' overridden here keeps the base class's own value.
    ''' </summary>
    Public Overrides ReadOnly Property SeparatorDark() As Color
        Get
            Return SeparatorDarkColor
        End Get
    End Property

    ''' <summary>
    ''' The image margin uses three independent stops (begin, middle, end), each set through its own
    ''' property.
    ''' </summary>
    Public Overrides ReadOnly Property ImageMarginGradientMiddle() As Color
        Get
            Return ImageMarginMiddleColor
        End Get
    End Property

    ''' <summary>
    ''' BorderColor feeds only tool strips; menus read MenuBorderColor through MenuBorder instead.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripBorder() As Color
        Get
            Return BorderColor
        End Get
    End Property

    ''' <summary>
    ''' GradientBeginColor, GradientMiddleColor and GradientEndColor form the three stops of the
    ''' tool strip background gradient.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
        Get
            Return GradientBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
        Get
            Return GradientMiddleColor
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
        Get
            Return GradientEndColor
        End Get
    End Property

    ''' <summary>
    ''' The menu strip gradient has only two stops, begin and end, with no middle colour.
    ''' </summary>
    Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
        Get
            Return MenuStripEndColor
        End Get
    End Property

    Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
        Get
            Return MenuStripBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientEnd() As Color
        Get
            Return ImageMarginEndColor
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientBegin() As Color
        Get
            Return ImageMarginBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property MenuBorder() As Color
        Get
            Return MenuBorderColor
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientBegin() As Color
        Get
            Return StatusStripBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientEnd() As Color
        Get
            Return StatusStripEndColor
        End Get
    End Property

    ''' <summary>
    ''' Background of drop-down menus, separate from the image margin colours drawn beside the
    ''' items.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripDropDownBackground() As Color
        Get
            Return DropDownBackgroundColor
        End Get
    End Property

    ''' <summary>
    ''' Selected buttons use a two-stop gradient, while pressed buttons use three stops; the two
    ''' states do not share any colours.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
        Get
            Return SelectedBorderColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
        Get
            Return SelectedGradientBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
        Get
            Return SelectedGradientEndColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedBorder() As Color
        Get
            Return PressedBorderColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
        Get
            Return PressedGradientBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
        Get
            Return PressedGradientMiddleColor
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
        Get
            Return PressedGradientEndColor
        End Get
    End Property

    ''' <summary>
    ''' The content panel gradient is likewise two-stop, read through ContentPanelBeginColor and
    ''' ContentPanelEndColor.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripContentPanelGradientBegin() As Color
        Get
            Return ContentPanelBeginColor
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripContentPanelGradientEnd() As Color
        Get
            Return ContentPanelEndColor
        End Get
    End Property

    ''' <summary>
    ''' The checked highlight border is not a separate setting; it always matches the pressed
    ''' border.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonCheckedHighlightBorder() As Color
        Get
            Return PressedBorderColor
        End Get
    End Property
End Class
