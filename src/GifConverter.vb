Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Holds the converted indexed bitmap and the pinned pixel array behind it. The array's handle
''' stays allocated after conversion because the returned Bitmap reads its pixels directly from that
''' memory.
''' </summary>
Friend Class GifConverter
    ''' <summary>
    ''' Set by SaveAsGif only for the duration of one save, then disposed and reset to Nothing.
    ''' </summary>
    Public _convertedBitmap As Bitmap
    ''' <summary>
    ''' _paletteSize receives the colour value that ConvertToIndexed hands back. _transparentIndex
    ''' selects the palette entry whose alpha is cleared when a transparent GIF is requested.
    ''' </summary>
    Private _paletteSize, _transparentIndex As Byte
    Private _indexedPixels() As Byte
    ''' <summary>
    ''' Pins _indexedPixels so that the Bitmap built over _pixelPointer stays valid. It is freed
    ''' only at the start of the next conversion.
    ''' </summary>
    Private _pixelHandle As GCHandle
    Private _pixelPointer As IntPtr

    ''' <summary>
    ''' With ImageLockMode.UserInputBuffer, GDI+ writes the pixels in the requested format into the
    ''' buffer given as Scan0, which here is managed memory.
    ''' </summary>
    Private Declare Function GdipBitmapLockBits Lib "gdiplus.dll" (ByVal bitmap As IntPtr, ByRef GpRect As GdipRect, ByVal lFlags As ImageLockMode, ByVal lFormat As PixelFormat, ByRef lockedBitmapData As BitmapLockData) As Integer
    Private Declare Function GdipBitmapUnlockBits Lib "gdiplus.dll" (ByVal bitmap As IntPtr, ByRef lockedBitmapData As BitmapLockData) As Integer

    ''' <summary>
    ''' Mirrors the GDI+ BitmapData layout field by field, so the member order and types must not
    ''' change.
    ''' </summary>
    Public Structure BitmapLockData
        Public Width As Integer
        Public Height As Integer
        Public Stride As Integer
        Public PixelFormat As Integer
        Public Scan0 As IntPtr
        Public Reserved As Integer
    End Structure

    ''' <summary>
    ''' Integer rectangle passed by reference to the lock call. X and Y are left at 0, so the lock
    ''' covers the whole image.
    ''' </summary>
    Public Structure GdipRect
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure

    ''' <summary>
    ''' When ConvertToIndexed returns Nothing because the format is unsupported or the size is zero,
    ''' the source bitmap is saved as GIF unchanged. Otherwise the quantized bitmap is saved and
    ''' then released.
    ''' </summary>
    Public Sub SaveAsGif(ByVal fileName As String, ByVal sourceBitmap As Bitmap, ByVal colorCount As Integer, ByVal transparent As Boolean)
        Cursor.Current = Cursors.WaitCursor
        _convertedBitmap = ConvertToIndexed(sourceBitmap, colorCount)
        If _convertedBitmap Is Nothing Then
            sourceBitmap.Save(fileName, ImageFormat.Gif)
        Else
            ' ConvertToIndexed takes colorCount ByRef and overwrites it with the highest palette
            ' index, so _paletteSize gets that index rather than the requested count.
            _paletteSize = CByte(colorCount)
            If transparent Then
                ' Palette returns a copy, so the entry is edited on the copy and assigned back.
                ' Without the assignment back, the change would be lost.
                Dim palette As ColorPalette = _convertedBitmap.Palette
                palette.Entries(_transparentIndex) = Color.FromArgb(0, palette.Entries(_transparentIndex))
                _convertedBitmap.Palette = palette
            End If

            _convertedBitmap.Save(fileName, ImageFormat.Gif)
            ' Disposing the bitmap leaves _pixelHandle pinned; the array is released on the next
            ' ConvertToIndexed call.
            _convertedBitmap.Dispose()
            _convertedBitmap = Nothing
        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Works only for 24bpp RGB or 32bpp ARGB images of non-zero size. It locks the pixels as 24bpp
    ''' into a pinned buffer, lets OctreeQuantizer build a palette, maps every pixel to a palette
    ''' index, and wraps the indices in an 8bpp indexed Bitmap.
    ''' </summary>
    Public Function ConvertToIndexed(ByRef source As Bitmap, ByRef colorCount As Integer) As Bitmap
        Dim indexedBitmap As Bitmap = Nothing
        If source.PixelFormat = PixelFormat.Format24bppRgb OrElse source.PixelFormat = PixelFormat.Format32bppArgb Then
            Dim lockData As BitmapLockData
            Dim red, green, blue As Byte
            Dim height As Integer = source.Height
            If height <> 0 AndAlso source.Width <> 0 Then
                Dim width, sourceOffset, targetIndex, index As Integer
                Dim stride As Integer = source.Width
                width = stride
                ' Each 24bpp row is rounded up to a multiple of 4 bytes. For width 5, the 15 bytes
                ' become stride 16 with padding 1.
                stride = stride * 3
                Dim padding As Integer = stride
                stride = (stride + 3) And -4
                padding = stride - padding
                Dim rgbBuffer As Byte() = New Byte(stride * height - 1) {}

                Dim lockRect As New GdipRect
                lockRect.Width = width
                lockRect.Height = height
                lockData.Height = height
                lockData.Width = width
                lockData.Stride = stride
                lockData.PixelFormat = PixelFormat.Format24bppRgb

                Dim nativeImageField As System.Reflection.FieldInfo = GetType(Bitmap).GetField("nativeImage", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
                ' Mono keeps the handle in Image's internal field nativeObject.
                If nativeImageField Is Nothing Then nativeImageField = GetType(Image).GetField("nativeObject", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
                Dim nativeImage As IntPtr = CType(nativeImageField.GetValue(source), IntPtr)
                ' The buffer is pinned so its address can be given to GDI+ as Scan0 and stays
                ' fixed until the unlock and Free.
                Dim bufferHandle As GCHandle = GCHandle.Alloc(rgbBuffer, GCHandleType.Pinned)
                Dim bufferPointer As IntPtr = bufferHandle.AddrOfPinnedObject()
                lockData.Scan0 = bufferPointer
                GdipBitmapLockBits(nativeImage, lockRect, ImageLockMode.UserInputBuffer Or ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb, lockData)
                ' Runs while the lock is held, receiving the stride, the row count and the padding
                ' so it can walk the padded buffer.
                OctreeQuantizer.Quantize(stride, height, padding, rgbBuffer, colorCount, 8)
                GdipBitmapUnlockBits(nativeImage, lockData)
                bufferHandle.Free()

                ' Indexed rows use one byte per pixel, also padded to 4. Width 5 gives
                ' indexedPadding 3 and rows of 8 bytes.
                Dim indexedPadding As Integer = ((width + 3) And -4) - width
                If Me._pixelHandle.IsAllocated Then Me._pixelHandle.Free()
                Me._indexedPixels = New Byte((width + indexedPadding) * height - 1) {}
                ' sourceOffset points one byte before the start of the last row, so
                ' index+sourceOffset addresses the last of a pixel's three bytes. With stride 16
                ' and padding 1, index runs 15, 12, 9, 6, 3, and the first pixel read is bytes 12
                ' to 14 of the row.
                sourceOffset = stride * (height - 1) - 1
                ' Starts at the last pixel of the last indexed row, skipping its padding. For
                ' width 5 and height 2 this is 8*2-1-3 = 12, which is row 1, pixel 4.
                targetIndex = (width + indexedPadding) * height - 1 - indexedPadding
                ' The first row has sourceOffset -1, so the >= -1 test includes it, and the loop
                ' ends once the offset drops below that.
                Do While sourceOffset >= -1
                    For index = stride - padding To 1 Step -3
                        Me._indexedPixels(targetIndex) = OctreeQuantizer.FindPaletteIndex(rgbBuffer(index + sourceOffset - 2), _
                        rgbBuffer(index + sourceOffset - 1), rgbBuffer(index + sourceOffset))
                        targetIndex -= 1
                    Next
                    ' Jumps over the previous row's padding so that targetIndex lands on that
                    ' row's last pixel.
                    targetIndex -= indexedPadding
                    sourceOffset -= stride
                Loop

                ' The Bitmap constructor that takes a scan0 pointer uses this memory directly, so
                ' the array must stay pinned for as long as the Bitmap is alive.
                Me._pixelHandle = GCHandle.Alloc(Me._indexedPixels, GCHandleType.Pinned)
                Me._pixelPointer = Me._pixelHandle.AddrOfPinnedObject()
                indexedBitmap = New Bitmap(width, height, _
                (width + 3) And -4, PixelFormat.Format8bppIndexed, _
                Me._pixelPointer)
                Dim palette As ColorPalette = indexedBitmap.Palette
                ' colorCount is reused as the last palette index, so entries 0 through
                ' HighestPaletteIndex inclusive are filled; later entries keep the new bitmap's
                ' defaults.
                colorCount = OctreeQuantizer.HighestPaletteIndex
                For index = 0 To colorCount
                    OctreeQuantizer.GetPaletteColor(index, blue, green, red)
                    ' Each entry is written fully opaque (alpha 255); transparency is applied
                    ' afterwards in SaveAsGif.
                    palette.Entries(index) = Color.FromArgb(255, red, green, blue)
                Next
                indexedBitmap.Palette = palette
                Return indexedBitmap
            End If
        End If
        Return Nothing
    End Function
End Class
