' Hosts an inner PictureBox and lays its image out inside this control's parent in one of three
' modes. Setting Image, ApplyFit and ApplyFitMode all run ApplyLayout. ApplyLayout reads the image
' and parent sizes, sets docking, size mode and position on both controls, then centers this
' control in the parent. Layout needs a parent and an image, and the isApplying flag blocks nested
' runs. Load zeroes the inner box and tries a first layout. Double clicks on the image are
' re-raised as DoubleClicked, and single clicks move focus to the parent.
Partial Public Class PictureBoxEx
    Inherits UserControl

    Public Enum FitMode
        Center = 0
        Stretch = 1
        Fit = 2
    End Enum

    Public Delegate Sub DoubleClickHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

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
            ' A new image is laid out at once with the stored mode.
            Me.ApplyFit()
        End Set
    End Property

    Private currentMode As FitMode
    Public Property Mode() As FitMode
        Get
            Return Me.currentMode
        End Get
        Set(ByVal value As FitMode)
            ' Only stores the mode; nothing moves until ApplyFit or the next Image assignment.
            Me.currentMode = value
        End Set
    End Property

    Public Sub ApplyFit()
        Me.ApplyLayout(Me.currentMode)
    End Sub

    Public Sub ApplyFitMode(ByVal newMode As FitMode)
        ' The mode is stored first, so it is kept even when ApplyLayout returns early for want of
        ' a parent or image.
        Me.Mode = newMode
        Me.ApplyLayout(newMode)
    End Sub

    Private Sub ApplyLayout(ByVal newMode As FitMode)
        If MyBase.Parent Is Nothing Then
            Return
        End If
        If Me.pictureBox1.Image Is Nothing Then
            Return
        End If
        ' Skips a call made while a layout is already running, such as one raised by the dock,
        ' size or visibility changes below.
        If Me.isApplying Then
            Return
        End If
        Me.isApplying = True
        ' Hidden while dock, size and position change, and shown again at the end.
        Me.Visible = False
        Dim imageWidth As Integer = Me.pictureBox1.Image.Width
        Dim imageHeight As Integer = Me.pictureBox1.Image.Height
        Dim width As Integer = MyBase.Parent.Width
        Dim height As Integer = MyBase.Parent.Height
        Me.Mode = newMode
        Me.AutoScroll = False
        Select Case newMode
            Case FitMode.Center
                Me.AutoScroll = True

                Me.Dock = DockStyle.Fill
                Me.pictureBox1.Dock = DockStyle.None
                Me.pictureBox1.Size = New Size(imageWidth, imageHeight)
                Me.pictureBox1.SizeMode = PictureBoxSizeMode.CenterImage
                Me.BackColor = MyBase.Parent.BackColor
                ' A negative offset is clamped to 0. For example, an image 1000 wide in a parent
                ' 800 wide gives -100, so it starts at the left edge and AutoScroll supplies
                ' scroll bars.
                Dim imageLeft As Integer = CInt(Math.Round((width - imageWidth) / 2))
                Dim imageTop As Integer = CInt(Math.Round((height - imageHeight) / 2))
                If imageLeft >= 0 Then
                    Me.pictureBox1.Left = imageLeft
                Else
                    Me.pictureBox1.Left = 0
                End If

                If imageTop >= 0 Then
                    Me.pictureBox1.Top = imageTop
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
            Case FitMode.Fit
                Me.Dock = DockStyle.None
                Me.pictureBox1.Dock = DockStyle.None
                ' An image smaller than the parent keeps its natural size and is never enlarged.
                Dim fitSize As New Size(imageWidth, imageHeight)
                Dim ratio As Double
                ' Each step divides by a ratio taken from the original image sides, so the aspect
                ' is kept. An image of 1600x900 in an 800x600 parent gets ratio 2 and becomes
                ' 800x450; 600x1200 skips this step and becomes 300x600 below.
                If fitSize.Width > width Then
                    ratio = imageWidth / width
                    fitSize = New Size(width, CInt(Math.Round(imageHeight / ratio)))
                End If
                If fitSize.Height > height Then
                    ratio = imageHeight / height
                    fitSize = New Size(CInt(Math.Round(imageWidth / ratio)), height)
                End If
                Me.Size = fitSize
                ' The inner box takes the fitted size, and StretchImage then fills it exactly.
                Me.pictureBox1.Size = New Size(Me.Width, Me.Height)
                Me.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                Me.Dock = DockStyle.Fill
                ' Offsets use the inner box's own size. For example, 800x450 in 800x600 gives left
                ' 0 and top 75.
                Dim fitLeft As Integer = CInt(Math.Round((width - Me.pictureBox1.Width) / 2))
                Dim fitTop As Integer = CInt(Math.Round((height - Me.pictureBox1.Height) / 2))
                If fitLeft >= 0 OrElse fitTop >= 0 Then
                    Me.BackColor = MyBase.Parent.BackColor
                    If fitLeft >= 0 Then
                        Me.pictureBox1.Left = fitLeft
                    End If
                    If fitTop >= 0 Then
                        Me.pictureBox1.Top = fitTop
                    End If
                End If
                Exit Select
        End Select
        ' Centers this control in the parent, clamped to 0 so a control larger than the parent
        ' starts at the top-left corner.
        Dim boxLeft As Integer = CInt(Math.Round((width - Me.Width) / 2))
        Dim boxTop As Integer = CInt(Math.Round((height - Me.Height) / 2))
        If boxLeft < 0 Then
            boxLeft = 0
        End If
        If boxTop < 0 Then
            boxTop = 0
        End If
        Location = New Point(boxLeft, boxTop)
        Visible = True
        Me.isApplying = False
    End Sub

    ''' <summary>
    ''' Set only for the span of one ApplyLayout run.
    ''' </summary>
    Private isApplying As Boolean = False

    Private Sub PictureBoxEx_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The inner box stays empty until a layout sizes it; with no image yet, ApplyFit does
        ' nothing and the Image setter lays out later.
        Me.pictureBox1.Width = 0
        Me.pictureBox1.Height = 0
        Me.ApplyFit()
        ' Attached at Load, so DoubleClicked fires only after the control has loaded.
        AddHandler Me.pictureBox1.DoubleClick, AddressOf Me.PictureBox1_DoubleClick
    End Sub

    Public Event DoubleClicked As DoubleClickHandler

    Private Sub PictureBox1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender passed on is the inner PictureBox, not this control.
        RaiseEvent DoubleClicked(sender, New EventArgs())
    End Sub

    Private Sub pictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pictureBox1.Click
        ' Clicking the image moves focus to the parent, if there is one.
        If Parent IsNot Nothing Then
            Parent.[Select]()
        End If
    End Sub
End Class
