''' <summary>
''' Tests for the main window's painting, splitter, saved settings and owner-drawn controls, plus an
''' About box test, each running its body through Ui.Run. The toolbar test expects the process-wide
''' ToolStripManager.Renderer to be a MenuRenderer whose colour table follows frmMain's BackColor.
''' The settings test needs a particular order: close the window, construct a new frmMain, then
''' reload the position, because the stored values appear only after that construction. Ui.Answer
''' queues replies before the action that prompts for them, and Ui.Messages returns the prompts
''' shown, in order, for the assertions that follow.
''' </summary>
Public Class WindowPartsTests
    <Fact>
    Public Sub ToolbarsPaintInTheThemeColours()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim table As ProfessionalColorTable = DirectCast(ToolStripManager.Renderer, ToolStripProfessionalRenderer).ColorTable
                   Assert.IsType(Of MenuRenderer)(ToolStripManager.Renderer)
                   ' The gradient starts at a lightened BackColor and passes through the plain
                   ' BackColor, so a theme change must move both.
                   Assert.Equal(ControlPaint.Light(main.BackColor), table.ToolStripGradientBegin)
                   Assert.Equal(main.BackColor, table.ToolStripGradientMiddle)
                   ' The dark separator reuses the gradient end colour instead of a colour of its
                   ' own.
                   Assert.Equal(table.ToolStripGradientEnd, table.SeparatorDark)
                   Assert.Equal(main.BackColor, table.StatusStripGradientBegin)
                   ' The grid's own toolbar takes its colours by number.
                   Dim gridBar As ToolStrip = main.PropertyGrid1.Controls.OfType(Of ToolStrip).First()
                   ' This compares against PropertyGrid1.BackColor, not the main window's, so the
                   ' grid may carry a different theme colour.
                   Assert.Equal(ControlPaint.Light(main.PropertyGrid1.BackColor), DirectCast(gridBar.Renderer, ToolStripProfessionalRenderer).ColorTable.ToolStripGradientBegin)
               End Sub)
    End Sub

    <Fact>
    Public Sub SplitterCollapsesAndRestoresTheAddPanel()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim height As Integer = main.Panel1.Height
                   ' Left button, one click, at x 200 and y 3; the same args serve both the press
                   ' and the release.
                   Dim click As New MouseEventArgs(MouseButtons.Left, 1, 200, 3, 0)
                   Ui.Invoke(main.Splitter1, "OnMouseDown", click)
                   Ui.Invoke(main.Splitter1, "OnMouseUp", click)
                   Assert.False(main.Panel1.Visible)
                   Ui.Invoke(main.Splitter1, "OnMouseDown", click)
                   ' The second press and release must make Panel1 visible again at its height
                   ' from before the collapse.
                   Ui.Invoke(main.Splitter1, "OnMouseUp", click)
                   Assert.True(main.Panel1.Visible)
                   Assert.Equal(height, main.Panel1.Height)
               End Sub)
    End Sub

    <Fact>
    Public Sub ResetLayoutAndSettingsComeBackAfterRestart()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   main.SetBounds(10, 20, 640, 700)
                   main.ComboBox2.SelectedIndex = main.ComboBox2.FindStringExact("Japanese")
                   ' Closing writes the settings file; a new window reads it back.
                   Ui.Invoke(main, "frmMain_Closing", main, New ComponentModel.CancelEventArgs())
                   ' The Width value is still empty right after closing and is expected only once
                   ' a new frmMain has been constructed.
                   Assert.Equal("", GetSetting(AppSettings2._resourceName, "设置", "Width", ""))
                   Dim restarted As New frmMain()
                   Assert.Equal("640", GetSetting(AppSettings2._resourceName, "设置", "Width", ""))
                   Assert.Equal("ja", GetSetting(AppSettings2._resourceName, "设置", "DescLang", ""))
                   ' LoadWindowPosition puts the stored bounds back on the existing window, so the
                   ' earlier SetBounds values must come back exactly.
                   Ui.Invoke(main, "LoadWindowPosition")
                   Assert.Equal(New Rectangle(10, 20, 640, 700), main.Bounds)
                   ' The Yes reply is queued first so the reset confirmation gets it; the window
                   ' then returns to 500 by 600.
                   Ui.Answer(DialogResult.Yes)
                   main.tsmiReset.PerformClick()
                   Assert.Equal(New Size(500, 600), main.Size)
               End Sub)
    End Sub

    <Fact>
    Public Sub ImageButtonDrawsItsImageAndFace()
        Ui.Run(Sub()
                   Dim images As New ImageList() With {.ImageSize = New Size(16, 16)}
                   images.Images.Add(TestFiles.Square(Color.Red, 16))
                   Dim button As New ImageButton() With {.ImageList = images, .ImageIndex = 0, .ImageAlign = ContentAlignment.MiddleLeft, .ImageOffset = New Point(2, 0), .Size = New Size(60, 30), .ButtonMode = ConstantGroups.Mode.On}
                   Using picture As New Bitmap(60, 30)
                       button.DrawToBitmap(picture, New Rectangle(0, 0, 60, 30))
                       ' Placed 3 pixels in, plus the offset; the face is shaded.
                       Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(5, 15).ToArgb())
                       Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), picture.GetPixel(20, 15).ToArgb())
                       ' Near the bottom edge, the On mode shades the face away from BackColor.
                       Assert.NotEqual(button.BackColor.ToArgb(), picture.GetPixel(40, 28).ToArgb())
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub GradientLabelPaintsItsGradient()
        Ui.Run(Sub()
                   Dim label As New GradientLabel() With {.StartColor = Color.White, .EndColor = Color.Blue, .GradientMode = Drawing2D.LinearGradientMode.Horizontal, .Size = New Size(100, 20), .Text = ""}
                   Using picture As New Bitmap(100, 20)
                       label.DrawToBitmap(picture, New Rectangle(0, 0, 100, 20))
                       ' White runs to blue from left to right: blue passes red near the left, and
                       ' red falls from 255 toward 0 further right.
                       Assert.True(picture.GetPixel(5, 10).B > picture.GetPixel(5, 10).R)
                       Assert.True(picture.GetPixel(90, 10).R < picture.GetPixel(10, 10).R)
                       ' Gradient text with no text, and a label shrunk to no width, still paint.
                       label.FlatText = False
                       label.GradientText = True
                       label.DrawToBitmap(picture, New Rectangle(0, 0, 100, 20))
                       ' With zero width and an empty clip, painting must not throw; no pixels are
                       ' checked.
                       label.Width = 0
                       Using g As Graphics = Graphics.FromImage(picture)
                           Ui.Invoke(label, "OnPaintBackground", New PaintEventArgs(g, Rectangle.Empty))
                       End Using
                   End Using
               End Sub)
    End Sub
End Class

Public Class AboutTests
    <Fact>
    Public Sub AboutBoxShowsProductAndRefusesAnInvalidLicence()
        Ui.Run(Sub()
                   Dim about As New frmAbout(False, "4.0.0.0", True, False)
                   about.Show()
                   Application.DoEvents()
                   Assert.Equal(Application.ProductName, about.Text)
                   ' The window name begins with the version string passed to the constructor.
                   Assert.StartsWith("4.0.0.0", about.Name)
                   Assert.Equal(8, about.TreeView1.Nodes.Count)
                   ' Copy puts the chosen line on the clipboard.
                   about.TreeView1.SelectedNode = about.TreeView1.Nodes(0).Nodes(0)
                   about.tsmiCopy.PerformClick()
                   Assert.Equal(about.TreeView1.Nodes(0).Nodes(0).Text, Clipboard.GetText())
                   ' 商业使用: an invalid code is refused and asked again; an empty one asks about purchase.
                   Ui.Answer("not-a-licence", DialogResult.OK, "", DialogResult.No)
                   Ui.Invoke(about, "Label2_Click", about.Label2, EventArgs.Empty)
                   ' Ui.Field reads the _licenseMenu field, whose second item starts licence
                   ' entry.
                   Dim menu As ContextMenuStrip = DirectCast(Ui.Field(about, "_licenseMenu"), ContextMenuStrip)
                   menu.Items(1).PerformClick()
                   Assert.Equal("Invalid License", Ui.Messages(1))
                   Assert.StartsWith("Purchase Commercial Use License?", Ui.Messages(3))
                   Assert.False(LicenseManager.IsLicensed)
                   ' Escape must hide the box.
                   Ui.Invoke(about, "frmAbout_KeyDown", about, New KeyEventArgs(Keys.Escape))
                   Assert.False(about.Visible)
               End Sub)
    End Sub
End Class
