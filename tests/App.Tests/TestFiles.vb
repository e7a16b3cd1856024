Imports System.Drawing.Imaging
Imports System.Resources

''' <summary>
''' Files the tests open: images, icons, cursors and resource files of several types.
''' </summary>
Public Module TestFiles
    Public Function Png(ByVal name As String, ByVal color As Color) As String
        Dim file As String = Ui.TempFile(name)
        Using bitmap As Bitmap = Square(color, 24)
            bitmap.Save(file, ImageFormat.Png)
        End Using
        Return file
    End Function

    Public Function Square(ByVal color As Color, ByVal size As Integer) As Bitmap
        Dim bitmap As New Bitmap(size, size, PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(bitmap)
            g.Clear(color)
        End Using
        Return bitmap
    End Function

    ''' <summary>A 16x16 icon (type 1) or cursor (type 2) of one colour.</summary>
    Public Function IconBytes(ByVal color As Color, Optional ByVal type As Short = 1) As Byte()
        Dim stream As New MemoryStream()
        Dim w As New BinaryWriter(stream)
        w.Write(0S) : w.Write(type) : w.Write(1S)
        w.Write(CByte(16)) : w.Write(CByte(16)) : w.Write(CByte(0)) : w.Write(CByte(0))
        w.Write(If(type = 1, 1S, 0S)) : w.Write(If(type = 1, 32S, 0S)) : w.Write(40 + 1024 + 64) : w.Write(22)
        w.Write(40) : w.Write(16) : w.Write(32) : w.Write(1S) : w.Write(32S) : w.Write(0) : w.Write(1024 + 64) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
        For i As Integer = 1 To 256
            w.Write(color.B) : w.Write(color.G) : w.Write(color.R) : w.Write(CByte(255))
        Next
        w.Write(New Byte(63) {})
        Return stream.ToArray()
    End Function

    Public Function IconFile(ByVal name As String, ByVal color As Color, Optional ByVal type As Short = 1) As String
        Dim file As String = Ui.TempFile(name)
        IO.File.WriteAllBytes(file, IconBytes(color, type))
        Return file
    End Function

    ''' <summary>A Bitmap "logo", an Icon "app" and a String "greeting", with comments in .resx.</summary>
    Public Function ResourceFile(ByVal name As String) As String
        Dim file As String = Ui.TempFile(name)
        IO.File.Delete(file)
        Dim icon As New Icon(New MemoryStream(IconBytes(Color.Red)))
        If name.EndsWith(".resx") Then
            Using writer As New ResXResourceWriter(file)
                writer.AddResource(New ResXDataNode("logo", Square(Color.Blue, 32)))
                writer.AddResource(New ResXDataNode("app", icon))
                writer.AddResource(New ResXDataNode("greeting", "Hello world") With {.Comment = "shown at start"})
            End Using
        Else
            Using writer As New ResourceWriter(file)
                writer.AddResource("logo", Square(Color.Blue, 32))
                writer.AddResource("app", icon)
                writer.AddResource("greeting", "Hello world")
            End Using
        End If
        Return file
    End Function
End Module

Public Module ImageFiles
    ''' <summary>Four quadrants: red, green, blue and yellow.</summary>
    Public Function Quadrants(ByVal size As Integer) As Bitmap
        Dim bitmap As New Bitmap(size, size, Imaging.PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(bitmap)
            Dim half As Integer = size \ 2
            g.FillRectangle(Brushes.Red, 0, 0, half, half)
            g.FillRectangle(Brushes.Lime, half, 0, half, half)
            g.FillRectangle(Brushes.Blue, 0, half, half, half)
            g.FillRectangle(Brushes.Yellow, half, half, half, half)
        End Using
        Return bitmap
    End Function

    ''' <summary>
    ''' A .resx holding the image list "ImageList1.ImageStream" (four quadrants, then four blue
    ''' squares: Mono reads back a list of one row of four or fewer as blank) and the bitmap "pic".
    ''' </summary>
    Public Function ImageListFile(ByVal name As String) As String
        Dim list As New ImageList() With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
        list.Images.Add(Quadrants(16))
        For i As Integer = 1 To 4
            list.Images.Add(TestFiles.Square(Color.Blue, 16))
        Next
        Dim streamer As ImageListStreamer = list.ImageStream
        ' Mono's streamer from an ImageList is serialized from these fields, which it leaves empty.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(ImageListStreamer).GetField("images", flags).SetValue(streamer, list.Images.Cast(Of Image).ToArray())
        GetType(ImageListStreamer).GetField("image_size", flags).SetValue(streamer, list.ImageSize)
        Dim file As String = Ui.TempFile(name)
        Using writer As New Resources.ResXResourceWriter(file)
            writer.AddResource("ImageList1.ImageStream", streamer)
            writer.AddResource("pic", Quadrants(32))
        End Using
        Return file
    End Function
End Module
