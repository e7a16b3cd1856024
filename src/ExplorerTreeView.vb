Imports System.Runtime.InteropServices

''' <summary>
''' Tree view subclass that sets up buffering and Explorer-style drawing when its handle is created.
''' On Windows Vista or later, it ORs a style bit into CreateParams, then reads the extended style,
''' adds the track-select, single-expand and explorer flags, and applies the "explorer" theme. On
''' earlier systems it sets TreeView's non-public DoubleBuffered property by reflection instead.
''' Message &amp;H203 is dropped while check boxes are shown.
''' </summary>
Public Class ExplorerTreeView

    Inherits TreeView

    ''' <summary>
    ''' Like TrackSelect, this is read only inside OnHandleCreated, so a later change takes effect
    ''' only if the handle is recreated.
    ''' </summary>
    Public SingleExpand As Boolean = False
    Public _skipDoubleBuffer As Boolean = False
    Public TrackSelect As Boolean = True

    ''' <summary>
    ''' Does nothing once disposed, so a late handle request creates no window for a disposed tree.
    ''' </summary>
    Protected Overrides Sub CreateHandle()
        If Not IsDisposed Then
            MyBase.CreateHandle()
        End If
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim params As CreateParams = MyBase.CreateParams
            ' CreateParams is read when the handle is created, so _skipDoubleBuffer must be set
            ' before that.
            If Not _skipDoubleBuffer Then
                If AppSettings2._isWindowsVistaOrLater Then
                    params.Style = params.Style Or NativeMethods.DoubleBufferStyle
                End If
            End If
            Return params
        End Get
    End Property

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' This runs on every handle creation, so a recreated handle gets the same setup again.
        If Not AppSettings2._isWindowsVistaOrLater Then
            Dim aType As Type = GetType(TreeView)
            ' Before Vista, buffering comes from TreeView's non-public DoubleBuffered property
            ' instead.
            Dim prop As System.Reflection.PropertyInfo = aType.GetProperty("DoubleBuffered", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
            prop.SetValue(Me, True, Nothing)
        Else
            ShowLines = False
            ' Read-modify-write of the extended style. TrackSelect and SingleExpand are read only
            ' here, so set them before the handle exists.
            Dim style As Int32 = NativeMethods.SendMessage(Handle, NativeMethods.GetExtendedStyleMessage, 0, 0)
            If (TrackSelect) Then
                style = style Or NativeMethods.TrackSelectFlag
            End If
            If (SingleExpand) Then
                style = style Or NativeMethods.SingleExpandFlag
            End If
            style = style Or NativeMethods.ExplorerStyleFlag
            NativeMethods.SendMessage(Handle, NativeMethods.SetExtendedStyleMessage, 0, style)
            NativeMethods.SetWindowTheme(Handle, "explorer", Nothing)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' While check boxes are shown, this message is consumed with a zero result and never
        ' reaches the base TreeView.
        If m.Msg = &H203 AndAlso CheckBoxes Then
            m.Result = IntPtr.Zero
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Public Class NativeMethods

        Public Const TvFirst As Int32 = &H1100
        ''' <summary>
        ''' Message ids are offsets from TvFirst: &amp;H1100 + 44 = &amp;H112C sets the extended
        ''' style and &amp;H1100 + 45 = &amp;H112D gets it.
        ''' </summary>
        Public Const SetExtendedStyleMessage As Int32 = TvFirst + 44
        Public Const GetExtendedStyleMessage As Int32 = TvFirst + 45

        Public Const DoubleBufferStyle As Int32 = &H8000
        Public Const ExplorerStyleFlag As Int32 = 4
        Public Const TrackSelectFlag As Int32 = 1 << 5
        Public Const SingleExpandFlag As Int32 = 1 << 6

        ''' <summary>
        ''' Both imports use Unicode marshaling, so the theme name passed to SetWindowTheme goes out
        ''' as UTF-16.
        ''' </summary>
        <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As UInt32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32
        End Function

        <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)>
        Public Shared Function SetWindowTheme(ByVal hWnd As IntPtr, ByVal pszSubAppName As String, ByVal pszSubIdList As String) As Int32
        End Function

    End Class

End Class 'ExplorerTreeView
