Public Class DocumentTests
    <Fact>
    Public Sub OpensResourcesFileGroupedByTypeWithPreview()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim file As String = TestFiles.ResourceFile("open.resources")
                   Assert.True(main.LoadFile(file))
                   Assert.Equal({"Bitmap", "Icon", "String"}, Grid.Categories(main))
                   Assert.EndsWith("open.resources", main.Text)
                   Assert.Equal(file, main.StatusBarPanel1.Text)
                   Grid.Select(main, "Icon", "app")
                   Assert.Equal(Color.Red.ToArgb(), DirectCast(frmMain.PreviewBox.Image, Bitmap).GetPixel(3, 3).ToArgb())
                   Grid.Select(main, "Bitmap", "logo")
                   Assert.Equal(Color.Blue.ToArgb(), DirectCast(frmMain.PreviewBox.Image, Bitmap).GetPixel(3, 3).ToArgb())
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
                   Assert.True(main.txtComment.Visible)
                   Assert.Equal("shown at start", main.txtComment.Text)
               End Sub)
    End Sub
End Class
