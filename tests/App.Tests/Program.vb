Imports Xunit.Runners

''' <summary>
''' Runs this assembly's tests and prints "N passed, N failed"; the exit code is the failure count.
''' </summary>
Module Program
    Private _passed, _failed As Integer
    Private ReadOnly _finished As New Threading.ManualResetEvent(False)

    Private Declare Sub ExitNow Lib "libc" Alias "_exit" (ByVal status As Integer)

    Function Main() As Integer
        Using runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(GetType(Program).Assembly.Location)
            runner.OnTestStarting = Sub(info) Console.WriteLine("START " & info.TestDisplayName)
            runner.OnTestPassed = Sub(info) Threading.Interlocked.Increment(_passed)
            runner.OnTestFailed =
                Sub(info)
                    Threading.Interlocked.Increment(_failed)
                    Console.WriteLine("FAIL " & info.TestDisplayName & ": " & info.ExceptionMessage & vbLf & info.ExceptionStackTrace)
                End Sub
            runner.OnExecutionComplete = Sub(info) _finished.Set()
            runner.Start(parallel:=False)
            _finished.WaitOne()
            ' The runner reports completion before it is idle, and Dispose waits for nothing.
            While runner.Status <> AssemblyRunnerStatus.Idle
                Threading.Thread.Sleep(50)
            End While
        End Using
        Console.WriteLine(_passed & " passed, " & _failed & " failed")
        Console.Out.Flush()
        ' Mono finalizes the main window's controls at exit and fails there; end the process first.
        ExitNow(_failed)
        Return _failed
    End Function
End Module
