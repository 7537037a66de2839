''' <summary>
''' Runs the built 2ndSignalMonitor.exe under mono as its own process and collects its standard
''' output line by line. The lines arrive on a handler thread, hence the SyncLock around the shared
''' list. The loop polls for up to 30 seconds until the login error appears. The process must still
''' be running before it is killed, so an early exit fails the test.
''' </summary>
Public Class StartTests
    <Test>
    Public Sub MainStartsTheManagerAndLogsToStandardOutput()
        Dim start As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "2ndSignalMonitor.exe") & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Dim lines As New List(Of String)
        Using program As Diagnostics.Process = Diagnostics.Process.Start(start)
            AddHandler program.OutputDataReceived, Sub(sender, e)
                                                       SyncLock lines
                                                           lines.Add(e.Data)
                                                       End SyncLock
                                                   End Sub
            program.BeginOutputReadLine()
            Dim deadline As DateTime = Now.AddSeconds(30)
            Do Until Now > deadline OrElse program.HasExited
                SyncLock lines
                    If lines.Contains("User ID or Password Error.") Then Exit Do
                End SyncLock
                Threading.Thread.Sleep(100)
            Loop
            Assert.That(program.HasExited, [Is].False)
            program.Kill()
        End Using
        Assert.That(lines, [Has].Member("Checking Subscriptions"))
        Assert.That(lines, [Has].Member("User ID or Password Error."))
    End Sub
End Class
