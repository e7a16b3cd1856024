''' <summary>
''' Window that gets the CS_DROPSHADOW class style, so Windows draws a shadow beneath it, whenever
''' AppSettings2._dropShadowEnabled is true, which holds only on Win32NT platforms. Its background
''' is a vertical gradient from SystemColors.ControlLightLight at the top to SystemColors.Control at
''' the bottom, filling the display rectangle. Painting is skipped when that rectangle has zero
''' width or height, since LinearGradientBrush rejects such a rectangle.
''' </summary>
Public Class GotoLabel

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)> Get
            Dim cmPs As CreateParams = MyBase.CreateParams
            If AppSettings2._dropShadowEnabled Then
                cmPs.ClassStyle = cmPs.ClassStyle Or &H20000   '--- CS_DROPSHADOW
            End If
            Return cmPs
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        'Required by the Windows Form Designer
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        If Me.DisplayRectangle.Height > 0 AndAlso Me.DisplayRectangle.Width > 0 Then
            Dim backgroundBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.DisplayRectangle, SystemColors.ControlLightLight, SystemColors.Control, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            pevent.Graphics.FillRectangle(backgroundBrush, Me.DisplayRectangle)
            backgroundBrush.Dispose()
            backgroundBrush = Nothing
        End If
    End Sub

End Class
