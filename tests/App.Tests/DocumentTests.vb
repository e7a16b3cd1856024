''' <summary>
''' Drives the main window through opening, saving, closing, importing and finding resources, each
''' test running its steps in a lambda passed to Ui.Run against a frmMain taken from Ui.Main. The
''' test files are checked through the property grid, whose categories are the names of the value
''' types, and through the preview, data and comment boxes. Toolbar buttons are pressed by their
''' index in ToolbarControl1. Private handlers and fields are named as strings, as "frmMain_Closing"
''' or "_document", so renaming them in frmMain is not caught when compiling.
''' </summary>
Public Class DocumentTests
    <Fact>
    Public Sub OpensResourcesFileGroupedByTypeWithPreview()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = TestFiles.ResourceFile("open.resources")
                   Assert.True(main.LoadFile(file))
                   ' The expected categories are in alphabetical order, one for each value type
                   ' read from the file, since ResourceDocument types each entry by its value.
                   Assert.Equal({"Bitmap", "Icon", "String"}, Grid.Categories(main))
                   Assert.EndsWith("open.resources", main.Text)
                   Assert.Equal(file, main.StatusBarPanel1.Text)
                   Grid.Select(main, "Icon", "app")
                   ' Pixel (3,3) tells the two pictures apart, the icon red and the bitmap blue,
                   ' so the pair of checks proves the preview follows the selection and does not
                   ' keep the earlier image.
                   Assert.Equal(Color.Red.ToArgb(), DirectCast(frmMain.PreviewBox.Image, Bitmap).GetPixel(3, 3).ToArgb())
                   Grid.Select(main, "Bitmap", "logo")
                   Assert.Equal(Color.Blue.ToArgb(), DirectCast(frmMain.PreviewBox.Image, Bitmap).GetPixel(3, 3).ToArgb())
                   ' What the screen shows at the preview's centre.
                   main.Refresh()
                   Using screen As New Bitmap(1, 1)
                       Using g As Graphics = Graphics.FromImage(screen)
                           ' The preview's client centre is turned into screen coordinates and
                           ' that one pixel is copied into the 1×1 bitmap, so the check sees
                           ' painted output and not only the Image property.
                           g.CopyFromScreen(frmMain.PreviewBox.PointToScreen(New Point(frmMain.PreviewBox.Width \ 2, frmMain.PreviewBox.Height \ 2)), Point.Empty, New Size(1, 1))
                       End Using
                       Assert.Equal(Color.Blue.ToArgb(), screen.GetPixel(0, 0).ToArgb())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub OpensResxWithComments()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Assert.True(main.LoadFile(TestFiles.ResourceFile("open.resx")))
                   Grid.Select(main, "Bitmap", "logo")
                   Grid.Select(main, "String", "greeting")
                   Assert.Equal("Hello world", main.txtData.Text)
                   ' ResourceDocument reads comments only from ResXDataNode entries, which a
                   ' ResXResourceReader yields once UseResXDataNodes is set; that is where "shown
                   ' at start" comes from.
                   Assert.True(main.txtComment.Visible)
                   Assert.Equal("shown at start", main.txtComment.Text)
               End Sub)
    End Sub
End Class

Public Class SavingTests
    ''' <summary>
    ''' Both targets are saved from the one loaded document and reopened; for .resx each entry goes
    ''' out as a ResXDataNode carrying its comment, for .resources through AddResource(name, value),
    ''' which takes no comment.
    ''' </summary>
    <Fact>
    Public Sub SaveAsResxAndResourcesKeepsResourcesAndComments()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("save.resx"))
                   ' A plus sign in the name is kept.
                   For Each target As String In {Ui.TempFile("saved+1.resx"), Ui.TempFile("saved+1.resources")}
                       ' Deleting first means the Exists check can only pass if this save wrote
                       ' the file.
                       IO.File.Delete(target)
                       Ui.Answer(target)
                       main.ToolbarControl1.Items(5).PerformClick()
                       Assert.True(IO.File.Exists(target))
                       Assert.True(main.LoadFile(target))
                       Assert.Equal({"Bitmap", "Icon", "String"}, Grid.Categories(main))
                       Assert.EndsWith(IO.Path.GetFileName(target), main.Text)
                       Grid.Select(main, "Bitmap", "logo")
                       Grid.Select(main, "String", "greeting")
                       Assert.Equal("Hello world", main.txtData.Text)
                       ' Only .resx keeps comments.
                       Assert.Equal(If(target.EndsWith(".resx"), "shown at start", ""), main.txtComment.Text)
                   Next
               End Sub)
    End Sub

    ''' <summary>
    ''' Deleting app makes the document dirty, so closing has to ask before anything is lost, and
    ''' the later save must clear IsDirty and write the deletion.
    ''' </summary>
    <Fact>
    Public Sub SaveWritesTheOpenFileAndClosingAsksFirst()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = TestFiles.ResourceFile("dirty.resources")
                   main.LoadFile(file)
                   Grid.Select(main, "Icon", "app")
                   main.ToolbarControl1.Items(8).PerformClick()
                   Dim closing As New ComponentModel.CancelEventArgs()
                   SaveSetting(AppSettings2._resourceName, "设置", "LastFolder", Ui.TempFile(""))
                   Ui.Answer(DialogResult.Cancel)
                   ' The handler is called directly with a CancelEventArgs so its Cancel flag can
                   ' be read afterwards; answering Cancel must keep the window open.
                   Ui.Invoke(main, "frmMain_Closing", main, closing)
                   Assert.Equal("您想要保存当前的更改吗？", Ui.Messages.Single())
                   Assert.True(closing.Cancel)
                   ' The window stays open with its settings.
                   Assert.Equal(Ui.TempFile(""), GetSetting(AppSettings2._resourceName, "设置", "LastFolder", ""))
                   ' Item 4 saves to the opened file; reopening it without an Icon category shows
                   ' the deletion was written.
                   main.ToolbarControl1.Items(4).PerformClick()
                   Assert.False(DirectCast(Ui.Field(main, "_document"), ResourceDocument).IsDirty)
                   main.LoadFile(file)
                   Assert.Equal({"Bitmap", "String"}, Grid.Categories(main))
               End Sub)
    End Sub

    <Fact>
    Public Sub CloseReturnsToTheEmptyWindow()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("close.resx"))
                   ' Item 3 closes the document: _document and the grid's object are cleared,
                   ' GroupBox1 shows again and the " - " part of the title goes.
                   main.ToolbarControl1.Items(3).PerformClick()
                   Assert.Null(Ui.Field(main, "_document"))
                   Assert.Null(main.PropertyGrid1.SelectedObject)
                   Assert.True(main.GroupBox1.Visible)
                   Assert.Equal("", main.StatusBarPanel1.Text)
                   Assert.DoesNotContain(" - ", main.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub ImportsXmlResourceList()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim list As String = Ui.TempFile("import.xml")
                   ' The list has the form ResourceDocument.WriteXml writes: a Resources root
                   ' whose Extension names the type to save as, and a Resource element for each
                   ' entry with Name, Type, Value and FileName.
                   IO.File.WriteAllText(list, "<Resources Extension="".resx"">" &
                       "<Resource Name=""title"" Type=""System.String"" Value=""Imported"" FileName="""" />" &
                       "<Resource Name=""picture"" Type=""System.Drawing.Bitmap"" Value="""" FileName=""" & TestFiles.Png("import.png", Color.Yellow) & """ /></Resources>")
                   Assert.True(main.LoadFile(list))
                   Assert.Equal({"Bitmap", "String"}, Grid.Categories(main))
                   Assert.Equal("Imported", Grid.Root(main).GridItems("String").GridItems("title").Value)
                   ' The string entry takes its Value, and the picture is loaded from FileName, so
                   ' the yellow PNG's pixel comes back in a Bitmap.
                   Dim picture As GridItem = Grid.Root(main).GridItems("Bitmap").GridItems(0)
                   Assert.Equal(Color.Yellow.ToArgb(), DirectCast(picture.Value, Bitmap).GetPixel(1, 1).ToArgb())
                   ' The file name keeps the list's base name with the list's Extension,
                   ' import.xml becoming import.resx; backslashes become slashes so the comparison
                   ' holds with either separator.
                   Assert.Equal(Ui.TempFile("import.resx"), CStr(Ui.Field(main, "_fileName")).Replace("\", "/"))
               End Sub)
    End Sub

    <Fact>
    Public Sub RecentFilesListOpensTheFile()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = TestFiles.ResourceFile("recent.resources")
                   ' AddMRU records the path and LoadMruList rebuilds the Open button's drop-down;
                   ' clicking that entry must open the file and leave it first in the list.
                   Ui.Invoke(main, "AddMRU", file)
                   Ui.Invoke(main, "LoadMruList")
                   Dim openButton As ToolStripSplitButton = DirectCast(Ui.Field(main, "_openButton"), ToolStripSplitButton)
                   Dim item As ToolStripItem = openButton.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = file)
                   item.PerformClick()
                   Assert.EndsWith("recent.resources", main.Text)
                   Assert.Equal(file, openButton.DropDownItems(0).Text)
               End Sub)
    End Sub
End Class

Public Class FindingTests
    <Fact>
    Public Sub GotoLabelFindsByPartOfNameInCategory()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("goto.resources"))
                   ' The dialog is filled and accepted as it opens.
                   Dim fill As EventHandler = Sub(sender, e)
                                                  ' ToArray copies OpenForms before the loop, since
                                                  ' accepting a dialog closes it and changes that
                                                  ' collection.
                                                  For Each dialog As GotoLabel In Application.OpenForms.OfType(Of GotoLabel).ToArray()
                                                      dialog.ComboBox1.SelectedItem = "String"
                                                      dialog.TextBox1.Text = "GREET"
                                                      dialog.DialogResult = DialogResult.OK
                                                  Next
                                              End Sub
                   ' The click on item 14 returns only once the dialog closes, so a 50 ms timer
                   ' fills it from the UI thread: category String and text GREET, which must find
                   ' greeting whatever the case.
                   Dim timer As New Timer() With {.Interval = 50}
                   AddHandler timer.Tick, fill
                   timer.Start()
                   main.ToolbarControl1.Items(14).PerformClick()
                   timer.Dispose()
                   Assert.Equal("greeting", main.PropertyGrid1.SelectedGridItem.Label)
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchBoxSelectsFirstMatch()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("search.resources"))
                   Dim search As ToolStripComboBox = DirectCast(Ui.Field(main, "_cbSearch"), ToolStripComboBox)
                   ' "pp" is part of "app"; the searched text is also kept in the combo's items.
                   search.Text = "pp"
                   Ui.Invoke(main, "cbSearch_KeyDown", search, New KeyEventArgs(Keys.Enter))
                   Assert.Equal("app", main.PropertyGrid1.SelectedGridItem.Label)
                   Assert.Contains("pp", search.Items.Cast(Of String))
                   ' Text that matches nothing leaves the selection; with no file open nothing happens.
                   search.Text = "zzz"
                   Ui.Invoke(main, "cbSearch_KeyDown", search, New KeyEventArgs(Keys.Enter))
                   Assert.Equal("app", main.PropertyGrid1.SelectedGridItem.Label)
                   ' After item 3 closes the document the last Enter has no document to search and
                   ' only has to pass without throwing.
                   main.ToolbarControl1.Items(3).PerformClick()
                   Ui.Invoke(main, "cbSearch_KeyDown", search, New KeyEventArgs(Keys.Enter))
               End Sub)
    End Sub

    <Fact>
    Public Sub ColumnClickSortsImageLists()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.lvImageList.Items.Add("b.ImageStream")
                   main.lvImageList.Items.Add("a.ImageStream")
                   main.lvImageList.Items.Add("c.ImageStream")
                   ' Starting from b, a, c, the first click on column 0 sorts descending and the
                   ' second ascending.
                   Ui.Invoke(main, "lvImageList_ColumnClick", main.lvImageList, New ColumnClickEventArgs(0))
                   Assert.Equal({"c.ImageStream", "b.ImageStream", "a.ImageStream"}, main.lvImageList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                   Ui.Invoke(main, "lvImageList_ColumnClick", main.lvImageList, New ColumnClickEventArgs(0))
                   Assert.Equal({"a.ImageStream", "b.ImageStream", "c.ImageStream"}, main.lvImageList.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
               End Sub)
    End Sub
End Class
