''' <summary>
''' Checks that the main window opens with its toolbar, add panel and grid. It also checks that the
''' new-window button starts another running copy of the program. That second test snapshots the
''' process IDs and presses the button. It then polls for a new process whose command line names
''' App.exe, reading it through /proc, and kills it afterwards.
''' </summary>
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

    <Fact>
    Public Sub NewWindowStartsASecondCopyOfTheProgram()
        Ui.Run(Sub()
                   Dim main As frmMain = Ui.Main()
                   Dim before As Integer() = Process.GetProcesses().Select(Function(p) p.Id).ToArray()
                   Ui.Answer(DialogResult.OK)
                   main.ToolbarControl1.Items(0).PerformClick()
                   Assert.Empty(Ui.Messages)
                   ' The unused answer is dropped, so that it answers no later test's dialog.
                   Ui.Answer()
                   ' The new process shows the test's command line until Mono has started the program in it.
                   Dim started As Process = Nothing
                   For tries As Integer = 1 To 100
                       ' SingleOrDefault throws if two new processes match.
                       started = Process.GetProcesses().SingleOrDefault(Function(p) Not before.Contains(p.Id) AndAlso CommandLine(p).Contains("App.exe"))
                       If started IsNot Nothing Then Exit For
                       ' 100 tries of 100 ms allow about ten seconds; if nothing is found, started
                       ' stays Nothing and the next line fails the test.
                       Threading.Thread.Sleep(100)
                   Next
                   Assert.False(started.HasExited)
                   started.Kill()
               End Sub)
    End Sub

    ''' <summary>
    ''' /proc exists only on Linux. The arguments are NUL-separated, but Contains still finds
    ''' App.exe.
    ''' </summary>
    Private Shared Function CommandLine(ByVal process As Process) As String
        Try
            Return IO.File.ReadAllText("/proc/" & process.Id & "/cmdline")
        Catch ex As IO.IOException
            ' A process that exits before it is read yields an empty string, so it simply does not
            ' match.
            Return ""
        End Try
    End Function
End Class
