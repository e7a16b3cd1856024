''' <summary>
''' Adds, updates, deletes and replaces resources through the main window's add panel, toolbar and
''' property grid, then checks the grid's categories, labels and values and the ResourceDocument
''' behind the window. AddThroughPanel opens the panel with toolbar item 7, picks a type by its
''' index in comboBoxAdd, fills name and data, presses btnSave and runs DoEvents so queued UI work
''' ends before the checks. From the assertions, indices 0 to 5 give Bitmap, Icon, String,
''' ImageListStreamer, Cursor and PinnedBufferMemoryStream.
''' </summary>
Public Class EditingTests
    ' Fills the add panel as a user would and presses 保存.
    Private Shared Sub AddThroughPanel(ByVal main As frmMain, ByVal typeIndex As Integer, ByVal name As String, ByVal data As String)
        main.ToolbarControl1.Items(7).PerformClick()
        main.comboBoxAdd.SelectedIndex = typeIndex
        main.txtName.Text = name
        main.txtData.Text = data
        main.btnSave.PerformClick()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub AddsEveryTypeThroughTheAddPanel()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   AddThroughPanel(main, 0, "pic", TestFiles.Png("pic.png", Color.Green))
                   ' Picking an .ico with "..." switches the type to Icon.
                   main.ToolbarControl1.Items(7).PerformClick()
                   Ui.Answer(TestFiles.IconFile("add.ico", Color.Red))
                   main.imgButton.PerformClick()
                   Assert.Equal(1, main.comboBoxAdd.SelectedIndex)
                   main.txtName.Text = "ico"
                   main.btnSave.PerformClick()
                   AddThroughPanel(main, 2, "text", "Hello")
                   AddThroughPanel(main, 4, "pointer", TestFiles.IconFile("add.cur", Color.Red, 2))
                   AddThroughPanel(main, 5, "bytes", TestFiles.Png("bytes.png", Color.Green))
                   ' An image list needs no data; its name gains ".ImageStream" in the grid and in
                   ' lvImageList, and the six adds leave ResCount at 6.
                   AddThroughPanel(main, 3, "icons", "")
                   Assert.Equal({"Bitmap", "Cursor", "Icon", "ImageListStreamer", "PinnedBufferMemoryStream", "String"}, Grid.Categories(main))
                   Assert.Equal({"icons.ImageStream"}, Grid.Labels(main, "ImageListStreamer"))
                   Assert.Equal("icons.ImageStream", main.lvImageList.Items(0).Text)
                   Assert.Equal(6, DirectCast(Ui.Field(main, "_document"), ResourceDocument).ResCount)
               End Sub)
    End Sub

    <Fact>
    Public Sub RefusesEmptyNameMissingFileAndDuplicateName()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   ' An empty name stops at the error provider on txtName, with no message box.
                   AddThroughPanel(main, 2, "", "x")
                   Assert.Equal("请输入的资源名称。", main.ValidationErrors.GetError(main.txtName))
                   Ui.Answer(DialogResult.OK)
                   AddThroughPanel(main, 0, "pic", Ui.TempFile("nosuch.png"))
                   Assert.Contains("文件未找到", Ui.Messages.Single())
                   AddThroughPanel(main, 2, "text", "one")
                   Ui.Answer(DialogResult.OK)
                   ' ResourceDocument.Insert throws ArgumentException when its search already
                   ' finds the name, so the second "text" is refused and one String label remains.
                   AddThroughPanel(main, 2, "text", "two")
                   Assert.Equal("资源名称必须是唯一的 ！", Ui.Messages.Single())
                   Assert.Equal({"text"}, Grid.Labels(main, "String"))
               End Sub)
    End Sub

    <Fact>
    Public Sub UpdatesStringFromThePanel()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("edit.resources"))
                   Grid.Select(main, "Bitmap", "logo")
                   Grid.Select(main, "String", "greeting")
                   ' With an existing resource selected, the toolbar update relabels btnSave
                   ' 更新(&U), so pressing it changes greeting in place and marks the document
                   ' dirty.
                   main.UpdateToolbarState(main, EventArgs.Empty)
                   Assert.Equal("更新(&U)", main.btnSave.Text)
                   main.txtData.Text = "Goodbye"
                   main.btnSave.PerformClick()
                   Application.DoEvents()
                   Assert.Equal("Goodbye", Grid.Root(main).GridItems("String").GridItems("greeting").Value)
                   Assert.True(DirectCast(Ui.Field(main, "_document"), ResourceDocument).IsDirty)
               End Sub)
    End Sub

    <Fact>
    Public Sub DeleteUndoRedo()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.LoadFile(TestFiles.ResourceFile("undo.resources"))
                   Grid.Select(main, "Icon", "app")
                   ' One Delete leaves one entry in UndoList with UndoIndex 0, so undo (item 11)
                   ' is on and redo (item 12) is off; Undo re-adds app and moves the index to -1,
                   ' Redo moves it back to 0 and removes app again.
                   main.ToolbarControl1.Items(8).PerformClick()
                   Assert.Equal({"Bitmap", "String"}, Grid.Categories(main))
                   main.UpdateToolbarState(main, EventArgs.Empty)
                   Assert.True(main.ToolbarControl1.Items(11).Enabled)
                   Assert.False(main.ToolbarControl1.Items(12).Enabled)
                   main.ToolbarControl1.Items(11).PerformClick()
                   Assert.Equal({"Bitmap", "Icon", "String"}, Grid.Categories(main))
                   Assert.Equal("app", main.PropertyGrid1.SelectedGridItem.Label)
                   main.ToolbarControl1.Items(12).PerformClick()
                   Assert.Equal({"Bitmap", "String"}, Grid.Categories(main))
               End Sub)
    End Sub

    <Fact>
    Public Sub ReplacesTheBitmapSelectedOnOpeningThroughTheGridEditor()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = TestFiles.ResourceFile("replace.resx")
                   main.LoadFile(file)
                   Assert.Equal("logo", main.PropertyGrid1.SelectedGridItem.Label)
                   ' The "..." button that Mono's grid shows beside the selected row.
                   Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                   ' Mono's PropertyGrid keeps its row view, edit box and "..." button in private
                   ' fields, read here by name through reflection, so a change to those field
                   ' names breaks the test.
                   Dim view As Object = GetType(PropertyGrid).GetField("property_grid_view", flags).GetValue(main.PropertyGrid1)
                   Dim textBox As Object = view.GetType().GetField("grid_textbox", flags).GetValue(view)
                   Ui.Answer(TestFiles.Png("green.png", Color.Green))
                   DirectCast(textBox.GetType().GetField("dialog_button", flags).GetValue(textBox), Button).PerformClick()
                   Application.DoEvents()
                   ' Item 4 saves over replace.resx, which is read back with ResXResourceReader;
                   ' Single also requires exactly one logo entry.
                   main.ToolbarControl1.Items(4).PerformClick()
                   Using reader As New Resources.ResXResourceReader(file)
                       Dim logo As Bitmap = reader.Cast(Of DictionaryEntry).Where(Function(entry) CStr(entry.Key) = "logo").Select(Function(entry) DirectCast(entry.Value, Bitmap)).Single()
                       Assert.Equal(Color.Green.ToArgb(), logo.GetPixel(3, 3).ToArgb())
                   End Using
               End Sub)
    End Sub
End Class
