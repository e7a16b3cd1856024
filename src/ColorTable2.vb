''' <summary>
''' Professional colour table whose colours are set by the caller. frmMain.ApplyTheme sets them by
''' name and ExtendedPropertyGrid.ApplyRenderer by number; both names reach the same field, and
''' the renderer reads them through the overrides below.
''' </summary>
Public Class ColorTable2
    Inherits ProfessionalColorTable

    Public color_0, color_1, color_2, color_3, color_4, color_5, color_6, color_7, color_8, color_9, color_10, color_11, color_12, color_13, color_14, color_15, color_16, color_17, color_18, color_19, color_20, color_21, color_22 As Color

    Public Property SeparatorDarkColor() As Color
        Get
            Return color_0
        End Get
        Set(ByVal value As Color)
            color_0 = value
        End Set
    End Property

    Public Property ImageMarginMiddleColor() As Color
        Get
            Return color_1
        End Get
        Set(ByVal value As Color)
            color_1 = value
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return color_2
        End Get
        Set(ByVal value As Color)
            color_2 = value
        End Set
    End Property

    Public Property GradientBeginColor() As Color
        Get
            Return color_3
        End Get
        Set(ByVal value As Color)
            color_3 = value
        End Set
    End Property

    Public Property GradientMiddleColor() As Color
        Get
            Return color_4
        End Get
        Set(ByVal value As Color)
            color_4 = value
        End Set
    End Property

    Public Property GradientEndColor() As Color
        Get
            Return color_5
        End Get
        Set(ByVal value As Color)
            color_5 = value
        End Set
    End Property

    Public Property MenuStripEndColor() As Color
        Get
            Return color_6
        End Get
        Set(ByVal value As Color)
            color_6 = value
        End Set
    End Property

    Public Property MenuStripBeginColor() As Color
        Get
            Return color_7
        End Get
        Set(ByVal value As Color)
            color_7 = value
        End Set
    End Property

    Public Property ImageMarginEndColor() As Color
        Get
            Return color_8
        End Get
        Set(ByVal value As Color)
            color_8 = value
        End Set
    End Property

    Public Property ImageMarginBeginColor() As Color
        Get
            Return color_9
        End Get
        Set(ByVal value As Color)
            color_9 = value
        End Set
    End Property

    Public Property MenuBorderColor() As Color
        Get
            Return color_10
        End Get
        Set(ByVal value As Color)
            color_10 = value
        End Set
    End Property

    Public Property StatusStripBeginColor() As Color
        Get
            Return color_11
        End Get
        Set(ByVal value As Color)
            color_11 = value
        End Set
    End Property

    Public Property StatusStripEndColor() As Color
        Get
            Return color_12
        End Get
        Set(ByVal value As Color)
            color_12 = value
        End Set
    End Property

    Public Property DropDownBackgroundColor() As Color
        Get
            Return color_13
        End Get
        Set(ByVal value As Color)
            color_13 = value
        End Set
    End Property

    Public Property SelectedBorderColor() As Color
        Get
            Return color_14
        End Get
        Set(ByVal value As Color)
            color_14 = value
        End Set
    End Property

    Public Property SelectedGradientBeginColor() As Color
        Get
            Return color_15
        End Get
        Set(ByVal value As Color)
            color_15 = value
        End Set
    End Property

    Public Property SelectedGradientEndColor() As Color
        Get
            Return color_16
        End Get
        Set(ByVal value As Color)
            color_16 = value
        End Set
    End Property

    Public Property PressedBorderColor() As Color
        Get
            Return color_17
        End Get
        Set(ByVal value As Color)
            color_17 = value
        End Set
    End Property

    Public Property PressedGradientBeginColor() As Color
        Get
            Return color_18
        End Get
        Set(ByVal value As Color)
            color_18 = value
        End Set
    End Property

    Public Property PressedGradientMiddleColor() As Color
        Get
            Return color_19
        End Get
        Set(ByVal value As Color)
            color_19 = value
        End Set
    End Property

    Public Property PressedGradientEndColor() As Color
        Get
            Return color_20
        End Get
        Set(ByVal value As Color)
            color_20 = value
        End Set
    End Property

    Public Property ContentPanelBeginColor() As Color
        Get
            Return color_21
        End Get
        Set(ByVal value As Color)
            color_21 = value
        End Set
    End Property

    Public Property ContentPanelEndColor() As Color
        Get
            Return color_22
        End Get
        Set(ByVal value As Color)
            color_22 = value
        End Set
    End Property

    ' Checked buttons share the pressed border.
    Public Property CheckedBorderColor() As Color
        Get
            Return color_17
        End Get
        Set(ByVal value As Color)
            color_17 = value
        End Set
    End Property

    Public Overrides ReadOnly Property SeparatorDark() As Color
        Get
            Return color_0
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientMiddle() As Color
        Get
            Return color_1
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripBorder() As Color
        Get
            Return color_2
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
        Get
            Return color_3
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
        Get
            Return color_4
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
        Get
            Return color_5
        End Get
    End Property

    Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
        Get
            Return color_6
        End Get
    End Property

    Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
        Get
            Return color_7
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientEnd() As Color
        Get
            Return color_8
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientBegin() As Color
        Get
            Return color_9
        End Get
    End Property

    Public Overrides ReadOnly Property MenuBorder() As Color
        Get
            Return color_10
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientBegin() As Color
        Get
            Return color_11
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientEnd() As Color
        Get
            Return color_12
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripDropDownBackground() As Color
        Get
            Return color_13
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedBorder() As Color
        Get
            Return color_14
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
        Get
            Return color_15
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
        Get
            Return color_16
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedBorder() As Color
        Get
            Return color_17
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
        Get
            Return color_18
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
        Get
            Return color_19
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
        Get
            Return color_20
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripContentPanelGradientBegin() As Color
        Get
            Return color_21
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripContentPanelGradientEnd() As Color
        Get
            Return color_22
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedHighlightBorder() As Color
        Get
            Return color_17
        End Get
    End Property
End Class
