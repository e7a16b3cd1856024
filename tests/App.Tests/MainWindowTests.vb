Public Class MainWindowTests
    <Fact>
    Public Sub MainWindowShowsToolbarAddPanelAndGrid()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Assert.True(main.Visible)
                   Assert.Equal(18, main.ToolbarControl1.Items.Count)
                   Assert.True(main.GroupBox1.Visible)
                   Assert.Equal("保存(&S)", main.btnSave.Text)
                   Assert.Equal(6, main.comboBoxAdd.Items.Count)
                   Assert.True(main.PropertyGrid1.Visible)
                   Assert.Equal(15, main.ToolbarImages.Images.Count)
               End Sub)
    End Sub
End Class
