Partial Public Class PictureBoxEx
    Inherits UserControl

    Public Enum FitMode
        Center = 0
        Stretch = 1
        Fit = 2
    End Enum

    Public Delegate Sub DoubleClickHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' New controls start in Fit mode.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        currentMode = FitMode.Fit
        ' Mono's double buffer leaves a 24-bit image 32 pixels wide or more blank in a box of its own size.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then GetType(Control).GetMethod("SetStyle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Me.pictureBox1, New Object() {ControlStyles.OptimizedDoubleBuffer, False})
    End Sub

    Public Property Image() As System.Drawing.Image
        Get
            Return Me.pictureBox1.Image
        End Get
        Set(ByVal value As System.Drawing.Image)
            Me.pictureBox1.Image = value
            ' Assigning an image re-runs layout with the current mode.
            Me.ApplyFit()
        End Set
    End Property

    Private currentMode As FitMode
    Public Property Mode() As FitMode
        Get
            Return Me.currentMode
        End Get
        Set(ByVal value As FitMode)
            ' Setting Mode alone does not re-run layout; call ApplyFit afterwards.
            Me.currentMode = value
        End Set
    End Property

    Public Sub ApplyFit()
        Me.ApplyLayout(Me.currentMode)
    End Sub

    ''' <summary>
    ''' The mode passed here also becomes the stored Mode.
    ''' </summary>
    Public Sub ApplyFitMode(ByVal newMode As FitMode)
        Me.Mode = newMode
        Me.ApplyLayout(newMode)
    End Sub

    ''' <summary>
    ''' Sizes come from the parent. Nothing happens without a parent or an image. isApplying blocks
    ''' re-entry, and the control stays hidden while it is rearranged.
    ''' </summary>
    Private Sub ApplyLayout(ByVal newMode As FitMode)
        If MyBase.Parent Is Nothing Then
            Return
        End If
        If Me.pictureBox1.Image Is Nothing Then
            Return
        End If
        If Me.isApplying Then
            Return
        End If
        Me.isApplying = True
        Me.Visible = False
        Dim num As Integer = Me.pictureBox1.Image.Width
        Dim num2 As Integer = Me.pictureBox1.Image.Height
        Dim width As Integer = MyBase.Parent.Width
        Dim height As Integer = MyBase.Parent.Height
        Me.Mode = newMode
        Me.AutoScroll = False
        Select Case newMode
            Case FitMode.Center
                Me.AutoScroll = True

                Me.Dock = DockStyle.Fill
                Me.pictureBox1.Dock = DockStyle.None
                Me.pictureBox1.Size = New Size(num, num2)
                Me.pictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
                Me.BackColor = MyBase.Parent.BackColor
                ' With a 400-wide parent and a 300-wide image, Left is 50. Larger images are
                ' pinned at 0 and reached by scrolling.
                Dim num3 As Integer = CInt(Math.Round(CDbl((width - num) / 2)))
                Dim num4 As Integer = CInt(Math.Round(CDbl((height - num2) / 2)))
                If num3 >= 0 Then
                    Me.pictureBox1.Left = num3
                Else
                    Me.pictureBox1.Left = 0
                End If

                If num4 >= 0 Then
                    Me.pictureBox1.Top = num4
                Else
                    Me.pictureBox1.Top = 0
                End If
                Exit Select
            Case FitMode.Stretch
                Me.Dock = DockStyle.Fill
                Me.pictureBox1.Location = New Point(0, 0)
                Me.pictureBox1.Dock = DockStyle.Fill
                Me.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                Exit Select
            ' Fit only shrinks and keeps the aspect ratio. For an 800x600 image in 400x400, the
            ' result is 400x300. For 600x1200, the width step gives 400x800, then the height step
            ' gives 200x400.
            Case FitMode.Fit
                Me.Dock = DockStyle.None
                Me.pictureBox1.Dock = DockStyle.None
                Dim fitSize As New Size(num, num2)
                Dim num5 As Double
                If fitSize.Width > width Then
                    num5 = CDbl(num) / CDbl(width)
                    fitSize = New Size(width, CInt(Math.Round(CDbl(num2) / num5)))
                End If
                If fitSize.Height > height Then
                    ' The ratio uses the original image size, so both steps stay proportional.
                    num5 = CDbl(num2) / CDbl(height)
                    fitSize = New Size(CInt(Math.Round(CDbl(num) / num5)), height)
                End If
                Me.Size = fitSize
                Me.pictureBox1.Size = New Size(Me.Width, Me.Height)
                Me.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                Me.Dock = DockStyle.Fill
                Dim num6 As Integer = CInt(Math.Round(CDbl((width - Me.pictureBox1.Width) / 2)))
                Dim num7 As Integer = CInt(Math.Round(CDbl((height - Me.pictureBox1.Height) / 2)))
                If num6 >= 0 OrElse num7 >= 0 Then
                    Me.BackColor = MyBase.Parent.BackColor
                    If num6 >= 0 Then
                        Me.pictureBox1.Left = num6
                    End If
                    If num7 >= 0 Then
                        Me.pictureBox1.Top = num7
                    End If
                End If
                Exit Select
        End Select
        ' The control is centred in its parent, with the offset clamped at 0.
        Dim num8 As Integer = CInt(Math.Round(CDbl((width - Me.Width) / 2)))
        Dim num9 As Integer = CInt(Math.Round(CDbl((height - Me.Height) / 2)))
        If num8 < 0 Then
            num8 = 0
        End If
        If num9 < 0 Then
            num9 = 0
        End If
        Location = New Point(num8, num9)
        Visible = True
        Me.isApplying = False
    End Sub

    Private isApplying As Boolean = False

    Private Sub PictureBoxEx_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The inner box starts at zero size until the first layout sets it.
        Me.pictureBox1.Width = 0
        Me.pictureBox1.Height = 0
        Me.ApplyFit()
        ' Double-clicks are forwarded only after Load has run.
        AddHandler Me.pictureBox1.DoubleClick, AddressOf Me.PictureBox1_DoubleClick
    End Sub

    Public Event DoubleClicked As DoubleClickHandler

    Private Sub PictureBox1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' sender is the inner PictureBox, not this control.
        RaiseEvent DoubleClicked(sender, New EventArgs())
    End Sub

    Private Sub pictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pictureBox1.Click
        If Parent IsNot Nothing Then
            ' A click passes focus to the parent, because the inner box cannot take focus.
            Parent.[Select]()
        End If
    End Sub
End Class
