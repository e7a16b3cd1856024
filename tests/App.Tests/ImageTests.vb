''' <summary>
''' Checks the main window's image handling from start to end, with each test running on the shared
''' UI thread through Ui.Run. The image-list tests load a .resx made by ImageFiles.ImageListFile,
''' press toolbar or menu items, and let Ui.Answer fill in the dialogs those items open. They then
''' read pixels back from the written files. One test converts bitmaps with GifConverter directly
''' and queries OctreeQuantizer about the palette that conversion built. Another drives the image
''' list editor with a timer, then saves and reloads the file. The last writes a source file beside
''' the .resx and checks the transparent colour read from it.
''' </summary>
Public Class ImageTests
    <Fact>
    Public Sub ExportsSelectedBitmapInEveryFormat()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(ImageFiles.ImageListFile("export.resx"))
                   Grid.Select(main, "ImageListStreamer", "ImageList1.ImageStream")
                   ' "pic" is the 32x32 quadrant bitmap from ImageListFile, and it is the selected
                   ' bitmap that the export below writes out.
                   Grid.Select(main, "Bitmap", "pic")
                   Dim formats As String() = {"bmp", "gif", "jpg", "png", "tif"}
                   ' FilterIndex counts from 1, so index picks both the filter and formats(index -
                   ' 1); the save dialog's filters must list bmp, gif, jpg, png and tif in that
                   ' order.
                   For index As Integer = 1 To 5
                       Dim target As String = Ui.TempFile("export." & formats(index - 1))
                       ' Removing the target first means a file left by an earlier run cannot pass
                       ' the checks.
                       IO.File.Delete(target)
                       main.SaveDialog.FilterIndex = index
                       Ui.Answer(target)
                       ' Ui's timer types the queued path into the save dialog that item 9 opens,
                       ' so the file exists once this click returns.
                       main.ToolbarControl1.Items(9).PerformClick()
                       Using exported As New Bitmap(target)
                           Assert.Equal(32, exported.Width)
                           ' JPEG is lossy; the others keep each quadrant's colour exactly.
                           Dim tolerance As Integer = If(index = 3, 40, 0)
                           ' The image is 32 pixels wide, so each half is 16 pixels and these
                           ' probes sit inside the red, lime, blue and yellow quadrants.
                           For Each probe As Tuple(Of Point, Color) In {Tuple.Create(New Point(4, 4), Color.Red), Tuple.Create(New Point(28, 4), Color.Lime), Tuple.Create(New Point(4, 28), Color.Blue), Tuple.Create(New Point(28, 28), Color.Yellow)}
                               Dim pixel As Color = exported.GetPixel(probe.Item1.X, probe.Item1.Y)
                               ' This sums the absolute channel differences. For example, a JPEG
                               ' pixel of (250,3,2) against red (255,0,0) gives 5+3+2 = 10, which
                               ' passes the limit of 40; every other format needs 0.
                               Assert.InRange(Math.Abs(CInt(pixel.R) - probe.Item2.R) + Math.Abs(CInt(pixel.G) - probe.Item2.G) + Math.Abs(CInt(pixel.B) - probe.Item2.B), 0, tolerance)
                           Next
                       End Using
                   Next
                   ' The Guid check proves the .gif file really holds GIF data, not some other
                   ' format that Bitmap could also read.
                   Assert.Equal(Imaging.ImageFormat.Gif.Guid, Image.FromFile(Ui.TempFile("export.gif")).RawFormat.Guid)
               End Sub)
    End Sub

    <Fact>
    Public Sub GifKeepsEveryRowAndFindsAColourItDidNotSee()
        Ui.Run(Sub()
                   ' The first row's colours are in the palette.
                   Dim picture As New Bitmap(2, 2, Imaging.PixelFormat.Format24bppRgb)
                   ' The second row is never set, and the test expects it to come back black.
                   picture.SetPixel(0, 0, Color.Red) : picture.SetPixel(1, 0, Color.White)
                   ' Kept out of the folder the file dialogs list: Mono's thumbnail thread can deadlock a closing dialog.
                   Dim target As String = IO.Path.Combine(IO.Directory.CreateDirectory(Ui.TempFile("quantized")).FullName, "rows.gif")
                   ' Call is needed in VB to invoke a method directly on a New expression.
                   Call New GifConverter().SaveAsGif(target, picture, 256, False)
                   Using exported As New Bitmap(target)
                       Assert.Equal(Color.Red.ToArgb(), exported.GetPixel(0, 0).ToArgb())
                       Assert.Equal(Color.White.ToArgb(), exported.GetPixel(1, 0).ToArgb())
                       Assert.Equal(Color.Black.ToArgb(), exported.GetPixel(0, 1).ToArgb())
                   End Using
                   ' One row; grey falls back through white's branch at every level below the first.
                   Dim row As New Bitmap(2, 1, Imaging.PixelFormat.Format24bppRgb)
                   ' Pixel (0,0) stays unset, so the row holds black and white.
                   row.SetPixel(1, 0, Color.White)
                   ' The static OctreeQuantizer queries below must answer from the palette this
                   ' conversion built, because their result indexes indexed.Palette.
                   Dim indexed As Bitmap = New GifConverter().ConvertToIndexed(row, 256)
                   Assert.Equal(Color.White.ToArgb(), indexed.Palette.Entries(OctreeQuantizer.FindPaletteIndex(128, 128, 128)).ToArgb())
                   Dim red, green, blue As Byte
                   red = 128 : green = 128 : blue = 128
                   ' The three bytes are updated in place to the matched colour, so grey
                   ' (128,128,128) must become (255,255,255).
                   OctreeQuantizer.FindPaletteColor(red, green, blue)
                   ' The bytes are widened so that both sides compare as Integer arrays.
                   Assert.Equal({255, 255, 255}, {CInt(red), CInt(green), CInt(blue)})
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportsImageListAsGifAndPng()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(ImageFiles.ImageListFile("list.resx"))
                   Dim folder As String = Ui.TempFile("exported-list")
                   IO.Directory.CreateDirectory(folder)
                   ' Presetting SelectedPath means an OK answer accepts this folder.
                   main.FolderDialog.SelectedPath = folder
                   ' There is one OK for each folder dialog that the two menu clicks below open,
                   ' taken in order.
                   Ui.Answer(DialogResult.OK, DialogResult.OK)
                   main.miExportGIF.PerformClick()
                   main.miExportPNG.PerformClick()
                   For Each extension As String In {".gif", ".png"}
                       ' A corner's colour becomes transparent; the right-hand quadrants keep theirs.
                       Using first As New Bitmap(IO.Path.Combine(folder, "ImageList10" & extension))
                           Assert.Equal(Color.Lime.ToArgb(), first.GetPixel(12, 4).ToArgb())
                           Assert.Equal(Color.Yellow.ToArgb(), first.GetPixel(12, 12).ToArgb())
                       End Using
                       ' Index 4 is the fifth and last image in the list, so its file must exist
                       ' as well.
                       Assert.True(IO.File.Exists(IO.Path.Combine(folder, "ImageList14" & extension)))
                   Next
               End Sub)
    End Sub

    <Fact>
    Public Sub EditedImageListReplacesTheResourceAndSaves()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = ImageFiles.ImageListFile("edit-list.resx")
                   main.LoadFile(file)
                   Dim edited As ImageList = Nothing
                   ' Works in the editor as the Images editor would, then closes it.
                   Dim edit As EventHandler = Sub(sender, e)
                                                  ' ToArray copies the forms first, because Close
                                                  ' changes OpenForms while the loop runs.
                                                  For Each editor As frmImageList In Application.OpenForms.OfType(Of frmImageList).ToArray()
                                                      edited = DirectCast(editor.PropertyGrid1.SelectedObject, ImageList)
                                                      ' Removing the quadrants and adding two squares
                                                      ' leaves 5 - 1 + 2 = 6 images, with a blue square
                                                      ' first and yellow last.
                                                      edited.Images.RemoveAt(0)
                                                      edited.Images.Add(TestFiles.Square(Color.Green, 16))
                                                      edited.Images.Add(TestFiles.Square(Color.Yellow, 16))
                                                      editor.Close()
                                                  Next
                                              End Sub
                   ' The timer is started before the double-click so that it can reach the editor
                   ' the handler opens and close it.
                   Dim timer As New Timer() With {.Interval = 50}
                   AddHandler timer.Tick, edit
                   timer.Start()
                   main.lvImageList.Items(0).Selected = True
                   ' The handler is not public, so it is called by name through reflection.
                   Ui.Invoke(main, "lvImageList_DoubleClick", main.lvImageList, EventArgs.Empty)
                   timer.Dispose()
                   ' The list was made through the design host, sited in it.
                   Assert.Equal("ImageList1", edited.Site.Name)
                   main.ToolbarControl1.Items(4).PerformClick()
                   ' Opened and saved once more, the list keeps every image.
                   main.LoadFile(file)
                   Grid.Select(main, "Bitmap", "pic")
                   main.txtData.Text = ""
                   ' Setting the private document's IsDirty makes item 4 write the file a second
                   ' time.
                   DirectCast(Ui.Field(main, "_document"), ResourceDocument).IsDirty = True
                   main.ToolbarControl1.Items(4).PerformClick()
                   main.LoadFile(file)
                   ' The reloaded stream is put into TempImages so that its images can be counted
                   ' and read.
                   main.TempImages.ImageStream = DirectCast(main.lvImageList.Items(0).Tag, ImageListStreamer)
                   Assert.Equal(6, main.TempImages.Images.Count)
                   ' (8,8) is the centre of the 16x16 image.
                   Assert.Equal(Color.Blue.ToArgb(), DirectCast(main.TempImages.Images(0), Bitmap).GetPixel(8, 8).ToArgb())
                   Assert.Equal(Color.Yellow.ToArgb(), DirectCast(main.TempImages.Images(5), Bitmap).GetPixel(8, 8).ToArgb())
               End Sub)
    End Sub

    <Fact>
    Public Sub ReadsTransparentColourFromTheSourceBesideTheFile()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim cases As New Dictionary(Of String, Tuple(Of String, Color)) From {
                       {".Designer.vb", Tuple.Create("Me.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(255, Byte), Integer))", Color.FromArgb(255, 0, 255))},
                       {".vb", Tuple.Create("Me.ImageList1.TransparentColor = System.Drawing.Color.Magenta", Color.Magenta)},
                       {".Designer.cs", Tuple.Create("this.ImageList1.TransparentColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(128)))), ((int)(((byte)(0)))));", Color.FromArgb(0, 128, 0))},
                       {".cs", Tuple.Create("this.ImageList1.TransparentColor = System.Drawing.Color.Teal;", Color.Teal)}}
                   For Each item As KeyValuePair(Of String, Tuple(Of String, Color)) In cases
                       ' Removing the dots gives each case its own base name, for example
                       ' formDesignervb, so no case finds another case's source file.
                       Dim name As String = "form" & item.Key.Replace(".", "")
                       ' The source file holds a lone quote line and then the assignment, each
                       ' indented eight spaces and ended with CRLF.
                       IO.File.WriteAllText(Ui.TempFile(name & item.Key), "        '" & vbCrLf & "        " & item.Value.Item1 & vbCrLf)
                       main.LoadFile(ImageFiles.ImageListFile(name & ".resx"))
                       main.lvImageList.Items(0).Selected = True
                       Ui.Invoke(main, "lvImageList_Click", main.lvImageList, EventArgs.Empty)
                       ' ToArgb is compared because Color equality also checks the name, so
                       ' Color.Magenta would not equal FromArgb(255,0,255).
                       Assert.Equal(item.Value.Item2.ToArgb(), main.TempImages.TransparentColor.ToArgb())
                   Next
               End Sub)
    End Sub
End Class
