''' <summary>
''' iaxclient.dll is a Windows DLL and is not on this machine, so every call into it fails inside
''' the wrapper: the manager's rules still run, and placing a call fails with -1.
''' </summary>
Public Class IaxTests
    ''' <summary>
    ''' Registers a disconnected service (callno -1) in the shared outboundservices collection,
    ''' keyed by its own name.
    ''' </summary>
    Private Function Service(ByVal name As String) As outboundservice
        Dim s As New outboundservice With {.deptname = name, .username = "u", .password = "p", .hostaddress = "localhost", .extension = "10", .reconnectextension = "11", .callno = -1}
        iaxManager.outboundservices.Add(name, s)
        Return s
    End Function

    ''' <summary>
    ''' outboundservices and messagequeue are shared by every manager, so each test empties them
    ''' before building one. The manager's timer is stopped so that only the test's own timerTick
    ''' calls drive it.
    ''' </summary>
    Private Function NewIaxManager() As iaxManager
        iaxManager.outboundservices.Clear()
        iaxManager.messagequeue.Clear()
        Dim manager As New iaxManager
        manager.timer.Stop()
        Return manager
    End Function

    <Test>
    Public Sub ServiceThatWantsAConnectionIsDialed()
        Dim manager As iaxManager = NewIaxManager()
        Dim north As outboundservice = Service("North")
        north.desireconnection = True
        north.useonceextension = "55"
        ' One tick dials the service that wants a connection. It logs "Connecting to North",
        ' stamps lastattempt as now, sets laststatus 48 hours back and consumes the one-shot
        ' extension.
        manager.timerTick(Nothing, Nothing)
        Assert.That(iaxManager.messagequeue.ToArray, [Has].Member("Connecting to North"))
        Assert.That(north.lastattempt, [Is].EqualTo(Now).Within(TimeSpan.FromSeconds(5)))
        Assert.That(north.laststatus, [Is].EqualTo(Now.AddHours(-48)).Within(TimeSpan.FromSeconds(5)))
        Assert.That(north.useonceextension, [Is].EqualTo(""))
        'the dial failed in the wrapper, so no call number is kept and the next tick dials again
        Assert.That(north.callno, [Is].EqualTo(-1))
        ' Because callno stayed -1, the second tick dials again, which makes two messages in all.
        manager.timerTick(Nothing, Nothing)
        Assert.That(iaxManager.messagequeue.Count, [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub CallThatNeverBecameActiveIsGivenUp()
        Dim manager As iaxManager = NewIaxManager()
        Dim kept As outboundservice = Service("Kept")
        Dim dropped As outboundservice = Service("Dropped")
        ' callno 0 with a lastattempt 11 seconds ago stands for a call that was placed but never
        ' became active. The tick is expected to give it up.
        For Each s As outboundservice In New outboundservice() {kept, dropped}
            s.callno = 0
            s.lastattempt = Now.AddSeconds(-11)
        Next
        kept.autoreconnect = True
        ' Dropped has no autoreconnect, so it loses both its call number and its wish to connect.
        ' Kept is marked usereconnect and redialed in the same tick, which is why exactly one
        ' Connecting message appears.
        manager.timerTick(Nothing, Nothing)
        Assert.That(dropped.callno, [Is].EqualTo(-1))
        Assert.That(dropped.desireconnection, [Is].False)
        'with autoreconnect it is queued again, and dialed at once on the reconnect extension
        Assert.That(kept.usereconnect, [Is].True)
        Assert.That(iaxManager.messagequeue.ToArray, [Is].EqualTo(New String() {"Connecting to Kept"}))
        Assert.That(kept.lastattempt, [Is].EqualTo(Now).Within(TimeSpan.FromSeconds(5)))
    End Sub

    <Test>
    Public Sub WrapperCallsFailInsideTheWrapper()
        Dim manager As iaxManager = NewIaxManager()
        ' Reaches the wrapper the manager owns. With no library initialized, each call returns an
        ' empty or failing value instead of throwing.
        Dim iax As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper = manager.iax
        Assert.That(iaxManager.initialized, [Is].False)
        Assert.That(iax.getIaxcVersion(), [Is].EqualTo(""))
        Assert.That(iax.register("u", "p", "localhost"), [Is].EqualTo(-1))
        Assert.That(iax.placeCall("u:p@localhost/10"), [Is].EqualTo(-1))
        Assert.That(iax.getCallInfo(99).callstatus, [Is].EqualTo(VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.CallStates.IAXC_CALL_STATE_FREE))
        ' These calls return nothing, so the test only requires that none of them throws.
        iax.sendDTMF("1"c)
        iax.sendText("hello")
        iax.setCallerId("Monitor", "100")
        iax.dropCall(0)
        Assert.That(iax.getCurrentOutputLevel(), [Is].EqualTo(0))
        'the library's 32-bit sound structure: eight four-byte fields
        Assert.That(Runtime.InteropServices.Marshal.SizeOf(GetType(VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.iaxc_sound)), [Is].EqualTo(32))
    End Sub

    <Test>
    Public Sub CallsLeftAloneOrFailedAreFreeForOtherThreads()
        Dim iax As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper = NewIaxManager().iax
        'a free call is neither ringing nor active, so reject, answer and drop leave it; select and place fail in the DLL
        Dim useCalls As Action = Sub()
                                     iax.rejectCall(0)
                                     iax.answerCall(0)
                                     iax.dropCall(0)
                                     iax.selectCall(0)
                                     iax.placeCall("u:p@localhost/10")
                                 End Sub
        ' Runs the same sequence once here and once on a background thread. Join with a 5 second
        ' limit fails the test if the second run hangs.
        useCalls()
        Dim other As New Threading.Thread(Sub() useCalls())
        other.IsBackground = True
        other.Start()
        Assert.That(other.Join(5000), [Is].True)
    End Sub

    <Test>
    Public Sub EachLogIsBoundedByMaxTextQueueSize()
        ' maxtextqueuesize caps each log. The Finally block restores 100 and signs the tester back
        ' in, so later tests see the usual settings.
        _2nd_Signal_Monitor.My.MySettings.Default("maxtextqueuesize") = 2
        Try
            Dim manager As iaxManager = NewIaxManager()
            For Each name As String In New String() {"A", "B", "C"}
                Service(name).desireconnection = True
            Next
            ' Three services want a connection, so the tick logs three Connecting messages, but
            ' with a cap of 2 only two remain.
            manager.timerTick(Nothing, Nothing)
            Assert.That(iaxManager.messagequeue.Count, [Is].EqualTo(2))
            _2nd_Signal_Monitor.My.MySettings.Default("maxtextqueuesize") = 1
            ' Blank credentials make the services manager log its login error. With the cap now 1,
            ' that message is the only entry kept.
            Stand.SignIn("", "")
            Dim services As JalsaVexServicesManager = Stand.NewManager()
            services.stimer_tick(Nothing, Nothing)
            Assert.That(Stand.Pump(Function() services.messagequeue.Contains("User ID or Password Error.")))
            Assert.That(services.messagequeue.Count, [Is].EqualTo(1))
        Finally
            _2nd_Signal_Monitor.My.MySettings.Default("maxtextqueuesize") = 100
            Stand.SignIn("tester", "secret")
        End Try
    End Sub
End Class
