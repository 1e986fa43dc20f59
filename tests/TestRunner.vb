'Runs the tests inside this program, with its own config file. xunit.console runs them in an AppDomain
'that it unloads at the end, and under Mono that unload can deadlock when it aborts a timer thread.
Module TestRunner

    Function Main(ByVal args() As String) As Integer
        'InstallerTests starts tests.exe anew with a folder, for an install that the installer's End may close
        If args.Length = 1 Then
            Call New InstallerTests().InstallInto(args(0))
            Return 0
        End If

        Dim passed, failed As Integer
        Dim finished As New Threading.ManualResetEvent(False)
        Dim runner As Runners.AssemblyRunner = Runners.AssemblyRunner.WithoutAppDomain(GetType(TestRunner).Assembly.Location)

        runner.OnTestPassed = Sub(info) passed += 1
        runner.OnTestFailed = Sub(info)
                                  failed += 1
                                  Console.WriteLine("[FAIL] {0}{1}{2}{1}{3}", info.TestDisplayName, vbLf, info.ExceptionMessage, info.ExceptionStackTrace)
                              End Sub
        runner.OnExecutionComplete = Sub(info) finished.Set()
        runner.Start()
        finished.WaitOne()

        Console.WriteLine("{0} passed, {1} failed", passed, failed)
        Return If(failed = 0 And passed > 0, 0, 1)
    End Function

End Module
