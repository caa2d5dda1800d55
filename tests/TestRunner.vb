' Runs this assembly's xunit tests in this process, one at a time, and prints the counts.
Imports Xunit.Runners

Public Module TestRunner
    ' Mono's shutdown can abort its timer thread in the middle of a sort and turn a passing run into
    ' exit code 1, so the runner leaves at once with its own code.
    <Runtime.InteropServices.DllImport("libc", EntryPoint:="_exit")>
    Private Sub ExitNow(ByVal code As Integer)
    End Sub

    Public Function Main(ByVal args As String()) As Integer
        Dim passed, failed, skipped As Integer
        Using done As New Threading.ManualResetEvent(False), runner As AssemblyRunner = AssemblyRunner.WithoutAppDomain(GetType(TestRunner).Assembly.Location)
            runner.OnTestPassed = Sub(info) Threading.Interlocked.Increment(passed)
            runner.OnTestSkipped = Sub(info) Threading.Interlocked.Increment(skipped)
            runner.OnTestFailed = Sub(info)
                                      Threading.Interlocked.Increment(failed)
                                      Console.WriteLine("FAILED " & info.TestDisplayName & ": " & info.ExceptionMessage & vbLf & info.ExceptionStackTrace)
                                  End Sub
            runner.OnExecutionComplete = Sub(info) done.Set()
            runner.Start(typeName:=If(args.Length > 0, args(0), Nothing), parallel:=False)
            done.WaitOne()
            Do While runner.Status <> AssemblyRunnerStatus.Idle
                Threading.Thread.Sleep(50)
            Loop
        End Using
        Console.WriteLine($"{passed} passed, {failed} failed, {skipped} skipped")
        Console.Out.Flush()
        ExitNow(If(failed = 0 AndAlso passed > 0, 0, 1))
        Return 1
    End Function
End Module
