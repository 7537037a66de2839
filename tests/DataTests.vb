Public Class DataTests
    <Test>
    Public Sub ConfigurationIsLoadedIntoTheMonitoringCore()
        Dim manager As JalsaVexServicesManager = Stand.LoggedIn(True, False)
        ' The tick handler is called directly instead of waiting out STimer's one-second interval.
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.subscriptions.Count > 0))
        Assert.That(Stand.Logged(manager, "Connection data refreshed"))
        Assert.That(manager.datacontainer.datarequested, [Is].False)
        Dim north As outboundservice = iaxManager.outboundservices("North")
        Assert.That(north.deptid, [Is].EqualTo("D1"))
        Assert.That(north.hostaddress & "/" & north.username & "/" & north.password, [Is].EqualTo("localhost/n/np"))
        Assert.That(north.extension & "/" & north.reconnectextension, [Is].EqualTo("10/11"))
        ' North's desireconnection comes from its CONNECTONSTARTUP, and callno starts at -1 for
        ' every service the load adds.
        Assert.That(north.autoreconnect And north.desireconnection, [Is].True)
        Assert.That(north.callno, [Is].EqualTo(-1))
        ' South's CONNECTONSTARTUP is false, and the load copies it into desireconnection.
        Assert.That(DirectCast(iaxManager.outboundservices("South"), outboundservice).desireconnection, [Is].False)
        'only the user's own subscriptions
        Assert.That(manager.subscriptions.Count, [Is].EqualTo(1))
        ' The key is DEPTID & "::" & TONETAG, and deptname "South" is resolved from D2 in the same
        ' response.
        Dim fire As subscriptionclass = manager.subscriptions("D2::southfire")
        Assert.That(fire.deptname & "/" & fire.tonelabel & "/" & fire.extension, [Is].EqualTo("South/Fire/25"))
        Assert.That(fire.subscribed, [Is].True)
        ' startedwatching is set at load, so only tones after it will set changed.
        Assert.That(fire.startedwatching, [Is].GreaterThan(Now.AddMinutes(-1)))
    End Sub

    <Test>
    Public Sub UnknownSessionReportsTheServersError()
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        manager.newscontainer.updaterequested = False
        manager.credscontainer.credsrequested = False
        manager.credscontainer.success = True
        manager.credscontainer.lastsuccess = Now
        manager.credscontainer.cookies = New Net.CookieCollection
        manager.credscontainer.cookies.Add(New Net.Cookie("DomAuthSessId", "0000", "/", "localhost"))
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.datacontainer.attempts > 0 AndAlso manager.messagequeue.Count > 2))
        Assert.That(Stand.Pump(Function() Stand.Logged(manager, "Failed to refresh connection data.  Your session is not valid; please log in.")))
        Assert.That(manager.datacontainer.datarequested, [Is].True)
        ' The refused response has nil DEPARTMENTS, so the completion handler adds no service.
        Assert.That(iaxManager.outboundservices.Count, [Is].EqualTo(0))
    End Sub
End Class
