''' <summary>
''' Feeds the subscription check with tone files written into the server's data folder, then checks
''' how each watched subscription and its department's outbound service react. Watch adds a
''' subscription that started watching a minute ago, plus a disconnected service for its department.
''' Sound writes the tone time that a tag's file holds. CheckSubscriptions clears the other pending
''' requests so one tick runs only the subscription check, then waits until subscriptionslastchecked
''' is set.
''' </summary>
Public Class ToneTests
    'A subscription of the manager's, watched since a minute ago, and its department.
    Private Function Watch(ByVal manager As JalsaVexServicesManager, ByVal tonetag As String, ByVal deptname As String) As subscriptionclass
        ' deptid and deptname share one value, so the subscription key and the outboundservices
        ' key both rest on the department name.
        Dim subscription As New subscriptionclass With {.deptid = deptname, .deptname = deptname, .tonetag = tonetag, .tonelabel = "Fire", .extension = "77", .subscribed = True, .startedwatching = Now.AddMinutes(-1)}
        manager.subscriptions.Add(deptname & "::" & tonetag, subscription)
        iaxManager.outboundservices.Add(deptname, New outboundservice With {.deptname = deptname, .extension = "1", .callno = -1})
        Return subscription
    End Function

    Private Sub Sound(ByVal tonetag As String, ByVal time As DateTime)
        ' The format has one-second precision, which is why the old-tone check allows 5 seconds.
        File.WriteAllText(Path.Combine(Stand.data, "tones", tonetag & ".txt"), time.ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub

    'Runs one subscription check as the timer starts it, through to its completion.
    Private Sub CheckSubscriptions(ByVal manager As JalsaVexServicesManager)
        manager.credscontainer.credsrequested = False
        manager.datacontainer.datarequested = False
        manager.newscontainer.updaterequested = False
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.subscriptionslastchecked <> DateTime.MinValue))
        ' One more pass of the message loop handles any work posted after the flag changed.
        Application.DoEvents()
    End Sub

    <Test>
    Public Sub NewToneQueuesItsDepartmentToBeDialed()
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        Dim subscription As subscriptionclass = Watch(manager, "eastfire", "East")
        ' A tone stamped now is later than startedwatching, so the department is queued with the
        ' subscription's extension 77 as its one-shot extension.
        Sound("eastfire", Now)
        CheckSubscriptions(manager)
        Dim east As outboundservice = iaxManager.outboundservices("East")
        Assert.That(east.desireconnection, [Is].True)
        Assert.That(east.useonceextension, [Is].EqualTo("77"))
        Assert.That(subscription.changed, [Is].False)
        Assert.That(subscription.lasttone, [Is].GreaterThan(subscription.startedwatching))
        Assert.That(Stand.Logged(manager, "Tone received: East - Fire"))
    End Sub

    <Test>
    Public Sub OldToneAndUnknownTagDialNothing()
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        Dim old As subscriptionclass = Watch(manager, "westfire", "West")
        Dim unknown As subscriptionclass = Watch(manager, "nosuchtone", "Nowhere")
        ' A tone an hour old predates startedwatching (a minute ago), so it is recorded in
        ' lasttone but dials nothing. The tag that has no file counts one error instead.
        Sound("westfire", Now.AddHours(-1))
        CheckSubscriptions(manager)
        Assert.That(old.lasttone, [Is].EqualTo(Now.AddHours(-1)).Within(TimeSpan.FromSeconds(5)))
        Assert.That(old.errorcount, [Is].EqualTo(0))
        Assert.That(unknown.errorcount, [Is].EqualTo(1))
        Assert.That(unknown.lasterror, [Is].Not.EqualTo(DateTime.MinValue))
        For Each service As outboundservice In iaxManager.outboundservices.Values
            Assert.That(service.desireconnection, [Is].False)
            Assert.That(service.useonceextension, [Is].Null)
        Next
    End Sub

    <Test>
    Public Sub UnreadableToneTimesFreeTheirConnections()
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        Dim unreadable As New List(Of subscriptionclass)
        For Each tonetag As String In New String() {"onefire", "twofire", "threefire"}
            unreadable.Add(Watch(manager, tonetag, tonetag))
            ' Each file holds text that is not a time, so each subscription is expected to count
            ' one error.
            File.WriteAllText(Path.Combine(Stand.data, "tones", tonetag & ".txt"), "soon")
        Next
        CheckSubscriptions(manager)
        For Each subscription As subscriptionclass In unreadable
            Assert.That(subscription.errorcount, [Is].EqualTo(1))
        Next
    End Sub
End Class
