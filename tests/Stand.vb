''' <summary>
''' Starts the stand-in server once, on a data folder of the tests' own, and sets the program's
''' settings to reach it. Helpers run the program's timers and workers as its message loop does.
''' </summary>
<SetUpFixture>
Public Class Stand
    Friend Shared data As String

    <OneTimeSetUp>
    Public Sub StartStandIn()
        data = Path.Combine(Path.GetTempPath(), "signalmonitor-tests-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(data, "tones"))
        File.WriteAllText(Path.Combine(data, "users.txt"), "tester:secret" & vbLf)
        File.WriteAllText(Path.Combine(data, "departments.xml"), "<config>" &
            "<DEPTINFO DEPTID=""D1"" DEPTNAME=""North"" HOSTADDRESS=""localhost"" USERNAME=""n"" PASSWORD=""np"" EXTENSION=""10"" RECONNECTEXTENSION=""11"" AUTORECONNECT=""true"" CONNECTONSTARTUP=""true"" />" &
            "<DEPTINFO DEPTID=""D2"" DEPTNAME=""South"" HOSTADDRESS=""localhost"" USERNAME=""s"" PASSWORD=""sp"" EXTENSION=""20"" RECONNECTEXTENSION="""" AUTORECONNECT=""false"" CONNECTONSTARTUP=""false"" />" &
            "<SUBSCRIPTIONINFO USER=""tester"" DEPTID=""D2"" TONETAG=""southfire"" TONELABEL=""Fire"" EXTENSION=""25"" />" &
            "<SUBSCRIPTIONINFO USER=""someone"" DEPTID=""D1"" TONETAG=""northems"" TONELABEL=""EMS"" EXTENSION=""15"" />" &
            "</config>")
        DominoStandIn.DominoStandIn.Start(data)
        SignIn("tester", "secret")
    End Sub

    Friend Shared Sub SignIn(ByVal userid As String, ByVal password As String)
        _2nd_Signal_Monitor.My.MySettings.Default.server = "localhost"
        _2nd_Signal_Monitor.My.MySettings.Default.userid = userid
        _2nd_Signal_Monitor.My.MySettings.Default.password = password
    End Sub

    'A manager as Sub Main makes it, on a thread whose workers report back through the message loop.
    Friend Shared Function NewManager() As JalsaVexServicesManager
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        iaxManager.outboundservices.Clear()
        Dim manager As New JalsaVexServicesManager
        manager.STimer.Stop()
        manager.iaxmgr.timer.Stop()
        Return manager
    End Function

    'A manager that has logged in to the stand-in and wants only what is named.
    Friend Shared Function LoggedIn(ByVal data As Boolean, ByVal updates As Boolean) As JalsaVexServicesManager
        Dim manager As JalsaVexServicesManager = NewManager()
        manager.datacontainer.datarequested = False
        manager.newscontainer.updaterequested = False
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Pump(Function() manager.credscontainer.success))
        manager.datacontainer.datarequested = data
        manager.newscontainer.updaterequested = updates
        Return manager
    End Function

    'Runs the message loop until the condition holds; False after 20 seconds.
    Friend Shared Function Pump(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = Now.AddSeconds(20)
        Do Until condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Application.DoEvents()
        Return True
    End Function

    Friend Shared Function Logged(ByVal manager As JalsaVexServicesManager, ByVal text As String) As Boolean
        Return manager.messagequeue.ToArray.Contains(text)
    End Function

    <OneTimeTearDown>
    Public Sub RemoveData()
        Directory.Delete(data, True)
    End Sub
End Class
