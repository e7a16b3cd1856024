''' <summary>
''' Wraps Windows native calls and adds small path and color helpers. The dwmapi imports query and
''' extend desktop composition into a window's client area, and kernel32's GetShortPathName backs
''' ToShortPath and CreateShortPath. Both path helpers create the folder before asking for its short
''' name, because GetShortPathName resolves only paths that exist. BlendColors is separate from
''' these and mixes two colors by weight.
''' </summary>
Public Class NativeHelpers
    ''' <summary>
    ''' Passed by reference to DwmExtendFrameIntoClientArea as four integers in declaration order.
    ''' </summary>
    Public Structure Margins
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Public Structure HandleInfo
        Public Handle As IntPtr
        Public First As Integer
        Public Second As Integer
    End Structure

    <System.Runtime.InteropServices.DllImport("dwmapi.dll")> _
    Public Shared Function DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef pMarinset As Margins) As Integer
    End Function

    ''' <summary>
    ''' With PreserveSig off, a failing HRESULT is thrown as an exception and the Boolean is read
    ''' from the native out parameter.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Function DwmIsCompositionEnabled() As Boolean
    End Function

    ''' <summary>
    ''' Returns the file name with its folder replaced by the short form; the file itself need not
    ''' exist, only its folder.
    ''' </summary>
    Friend Shared Function ToShortPath(ByVal fileName As String) As String
        If fileName = "" Then
            Return ""
        End If
        Dim buffer As New System.Text.StringBuilder(260)
        ' Drops everything from the first "?" on, so "C:\d\a.txt?x=1" becomes "C:\d\a.txt"; a "?"
        ' at index 0 or 1 is left in place.
        If fileName.IndexOf("?"c) > 1 Then
            fileName = fileName.Substring(0, fileName.IndexOf("?"c))
        End If
        Dim str As String = System.IO.Path.GetDirectoryName(fileName)
        ' Creation errors are swallowed here, and the short-name lookup that follows then leaves
        ' the buffer empty.
        Try
            If Not String.IsNullOrEmpty(str) AndAlso Not System.IO.Directory.Exists(str) Then
                System.IO.Directory.CreateDirectory(str)
            End If
        Catch
        End Try
        ' On failure the buffer stays empty, and the original name is returned below; off Windows
        ' there is no short name to ask for.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then NativeHelpers.GetShortPathName(str, buffer, buffer.Capacity)
        If buffer.ToString() <> "" Then
            ' Combine adds a separator only when the short folder does not end in one, so "C:\"
            ' and "a.txt" give "C:\a.txt", and a share's leading "\\" stays.
            Return System.IO.Path.Combine(buffer.ToString, System.IO.Path.GetFileName(fileName))
        End If
        Return fileName
    End Function

    ''' <summary>
    ''' Creates the folder if needed and returns its short form, or "" when the lookup writes
    ''' nothing; unlike ToShortPath, creation errors propagate and there is no platform check.
    ''' </summary>
    Friend Shared Function CreateShortPath(ByVal directoryPath As String) As String
        If directoryPath = "" Then
            Return ""
        End If
        Dim buffer As New System.Text.StringBuilder(260)
        If Not System.IO.Directory.Exists(directoryPath) Then
            System.IO.Directory.CreateDirectory(directoryPath)
        End If
        NativeHelpers.GetShortPathName(directoryPath, buffer, buffer.Capacity)
        Return buffer.ToString
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Public Shared Function GetShortPathName(<System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpszLongPath As String, ByVal lpszShortPath As System.Text.StringBuilder, ByVal ccBuffer As Integer) As Integer
    End Function

    ''' <summary>
    ''' The amount is the weight of firstColor out of 255: 255 gives firstColor, 0 gives
    ''' secondColor. For example, reds 200 and 100 with amount 51 give 200*51/255 + 100*204/255 = 40
    ''' + 80 = 120.
    ''' </summary>
    Friend Shared Function BlendColors(ByVal firstColor As Color, ByVal secondColor As Color, ByVal amount As Integer) As Color
        ' Both inputs are forced opaque, so alpha never takes part and the result is always
        ' opaque.
        Dim opaqueFirst As Color = Color.FromArgb(&HFF, firstColor)
        Dim opaqueSecond As Color = Color.FromArgb(&HFF, secondColor)
        Dim red1 As Single = opaqueFirst.R
        Dim green1 As Single = opaqueFirst.G
        Dim blue1 As Single = opaqueFirst.B
        Dim red2 As Single = opaqueSecond.R
        Dim green2 As Single = opaqueSecond.G
        Dim blue2 As Single = opaqueSecond.B
        ' With an amount outside 0 to 255 a channel can leave the Byte range, and the CByte below
        ' then throws OverflowException.
        Dim redValue As Single = (red1 * amount) / 255.0! + (red2 * CSng((255 - amount) / 255))
        Dim red As Byte = CByte(Math.Round(redValue))
        Dim greenValue As Single = (green1 * amount) / 255.0! + (green2 * CSng((255 - amount) / 255))
        Dim green As Byte = CByte(Math.Round(greenValue))
        Dim blueValue As Single = (blue1 * amount) / 255.0! + (blue2 * CSng((255 - amount) / 255))
        Dim blue As Byte = CByte(Math.Round(blueValue))
        Return Color.FromArgb(&HFF, red, green, blue)
    End Function

End Class
