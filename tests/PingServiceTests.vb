''' <summary>
''' Runs a ping service end to end under mono-service, with its event log redirected to a temporary
''' folder of local files, and also checks a pinger and an installer directly. The end-to-end test
''' starts the service, reads its process id from the lock file and drives it with Unix signals.
''' After each step it polls the log until the matching message appears. WaitFor is the shared
''' polling helper, Messages rereads the whole log on every call, and a final pass checks that the
''' five messages come in order.
''' </summary>
Public Class PingServiceTests

    ' Polls until the condition holds, failing after the time-out.
    Private Shared Sub WaitFor(ByVal what As String, ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20)
        ' The deadline is checked only after the condition has been tried, so even a zero time-out
        ' makes one attempt.
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do
            Try
                If condition() Then Return
            Catch e As NullReferenceException
                ' The local-file event log reads an entry that the service is still writing.
            End Try
            If Date.Now > deadline Then Throw New System.TimeoutException("Timed out waiting for " & what)
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Private Shared Function Messages() As List(Of String)
        Dim log As New EventLog("PingServiceLog")
        Return log.Entries.Cast(Of EventLogEntry)().Select(Function(e) e.Message.Trim()).ToList()
    End Function

    <Fact>
    Public Sub ServiceLogsStartProbePauseContinueAndStop()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "pingservice-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim lockFile As String = Path.Combine(folder, "ps.lock")
        ' Set before the service starts, because the child process inherits this environment;
        ' Messages in this process reads the same folder.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & folder)

        Dim exe As String = GetType(Global.PingService.PingService).Assembly.Location
        Dim start As New ProcessStartInfo("mono-service", "-l:" & lockFile & " " & exe)
        start.UseShellExecute = False
        Process.Start(start).WaitForExit()
        ' The lock file can exist before the process id is written, so the wait is for non-empty
        ' content.
        WaitFor("the lock file", Function() File.Exists(lockFile) AndAlso File.ReadAllText(lockFile).Trim() <> "")
        Dim pid As String = File.ReadAllText(lockFile).Trim()

        Dim probe As String = "www.pingtarget.example does not respond."
        WaitFor("a probe", Function() Messages().Contains(probe))
        For Each signal As String() In {New String() {"-USR1", "PingService is pausing"},
                                      New String() {"-USR2", "PingService is continuing"},
                                      New String() {"-TERM", "PingService is stopping"}}
            Process.Start("kill", signal(0) & " " & pid).WaitForExit()
            WaitFor(signal(1), Function() Messages().Contains(signal(1)))
        Next

        Dim log As List(Of String) = Nothing
        ' The condition always returns True, so a retry happens only if reading the log throws
        ' NullReferenceException.
        WaitFor("the whole log", Function()
                                     log = Messages()
                                     Return True
                                 End Function)
        Dim expected As String() = {"PingService is starting", probe, "PingService is pausing",
                                    "PingService is continuing", "PingService is stopping"}
        Dim at As Integer = -1
        For Each message As String In expected
            ' Each search starts just past the previous match, so order is enforced. If "starting"
            ' is at index 0, the probe is searched from index 1 onward.
            at = log.IndexOf(message, at + 1)
            Assert.True(at >= 0, message & " missing or out of order in: " & String.Join(" | ", log))
        Next
    End Sub

    <Fact>
    Public Sub PingerTellsResolvableFromUnresolvableHosts()
        Dim p As New Global.PingService.Pinger()
        Assert.Equal(1, p.Ping("localhost"))
        Assert.Equal(-1, p.Ping("no-such-host.invalid"))
        ' Each probe must release its socket, or handles pile up while the service runs.
        Dim before As Integer = Directory.GetFileSystemEntries("/proc/self/fd").Length
        For i As Integer = 1 To 50
            p.Ping("localhost")
        Next
        ' The count covers this test process's descriptors, read from /proc. A growth of up to 10
        ' is tolerated, and any drop is accepted.
        Assert.InRange(Directory.GetFileSystemEntries("/proc/self/fd").Length - before, -50, 10)
    End Sub

    <Fact>
    Public Sub InstallerRegistersTheServiceByItsNameWithManualStart()
        Dim installer As New Global.PingService.ProjectInstaller()
        Dim serviceInstaller As ServiceInstaller = installer.Installers.OfType(Of ServiceInstaller)().Single()
        Assert.Single(installer.Installers.OfType(Of ServiceProcessInstaller)())
        ' A fresh service instance supplies the expected name, so the installer must match it
        ' exactly.
        Assert.Equal(New Global.PingService.PingService().ServiceName, serviceInstaller.ServiceName)
        Assert.Equal(ServiceStartMode.Manual, serviceInstaller.StartType)
    End Sub

End Class
