''' <summary>
''' The other part of the services manager: it creates the containers, the workers, the timer
''' and the iaxManager, and hands what the workers bring to the monitoring core and the user.
''' </summary>
Partial Friend Class JalsaVexServicesManager
    Friend Sub New()
        messagequeue = New Queue
        subscriptions = New Hashtable
        currentconnections = New Hashtable
        credscontainer = New credsconnection
        datacontainer = New deptdataconnection
        newscontainer = New ssnewsclass
        updatesbackgroundworker = New System.ComponentModel.BackgroundWorker
        subsbackgroundworker = New System.ComponentModel.BackgroundWorker
        getcredsbackgroundworker = New System.ComponentModel.BackgroundWorker
        GetDataBackgroundWorker = New System.ComponentModel.BackgroundWorker
        'the timer is every 1000 milliseconds (once every second).
        STimer = New Timer
        STimer.Interval = 1000
        iaxmgr = New iaxManager
        'Log in, then download the configuration and check for updates and news.
        credscontainer.credsrequested = True
        datacontainer.datarequested = True
        newscontainer.updaterequested = True
        STimer.Start()
    End Sub
    'Loads a refreshed configuration into the monitoring core: new departments and new subscriptions.
    Private Sub GetDataBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles GetDataBackgroundWorker.RunWorkerCompleted
        ' Reading e.Result rethrows, wrapped in a TargetInvocationException, when DoWork ended
        ' with an exception, so a failed download never reaches the Nothing check. When DoWork
        ' simply returned nothing, Exit Sub leaves the services and subscriptions unchanged.
        Dim data As ssMonitorClient.DEPTMONITORINFOSET = e.Result
        If data Is Nothing Then Exit Sub
        ' Maps DEPTID to DEPTNAME for this response only. Subscriptions below use it to find their
        ' department's name, so a department missing from the same response leaves its
        ' subscriptions with an empty name.
        Dim deptnames As New Hashtable
        ' A response with STATUS above 0 carries nil arrays, which arrive as Nothing, so both
        ' blocks are skipped and nothing is added.
        If Not data.DEPARTMENTS Is Nothing Then
            ' This lock is also taken in subsbackgroundworker_RunWorkerCompleted, nested inside
            ' the subscriptions lock. Here the two locks are taken one after the other, never
            ' together.
            SyncLock iaxManager.outboundservices.SyncRoot
                For Each dept As ssMonitorClient.DEPTINFO In data.DEPARTMENTS
                    deptnames(dept.DEPTID) = dept.DEPTNAME
                    'the outbound services are keyed on the name of the service
                    If Not iaxManager.outboundservices.ContainsKey(dept.DEPTNAME) Then
                        Dim service As New outboundservice
                        service.deptid = dept.DEPTID
                        service.deptname = dept.DEPTNAME
                        service.hostaddress = dept.HOSTADDRESS
                        service.username = dept.USERNAME
                        service.password = dept.PASSWORD
                        service.extension = dept.EXTENSION
                        service.reconnectextension = dept.RECONNECTEXTENSION
                        service.autoreconnect = dept.AUTORECONNECT
                        service.connectonstartup = dept.CONNECTONSTARTUP
                        ' A new service wants a connection at once only if it connects on startup.
                        ' Later, a new tone on one of its subscriptions sets this to True in
                        ' subsbackgroundworker_RunWorkerCompleted.
                        service.desireconnection = dept.CONNECTONSTARTUP
                        service.callno = -1
                        iaxManager.outboundservices.Add(dept.DEPTNAME, service)
                    End If
                Next
            End SyncLock
        End If
        If Not data.SUBSCRIPTIONS Is Nothing Then
            SyncLock subscriptions.SyncRoot
                For Each info As ssMonitorClient.SUBSCRIPTIONINFO In data.SUBSCRIPTIONS
                    ' Subscriptions are keyed on department and tone tag, for example
                    ' "D2::southfire". A known key keeps its existing entry, so its
                    ' startedwatching and lasttone are not reset. Entries missing from a later
                    ' response are not removed here.
                    If Not subscriptions.ContainsKey(info.DEPTID & "::" & info.TONETAG) Then
                        Dim subscription As New subscriptionclass
                        subscription.deptid = info.DEPTID
                        ' The Hashtable indexer gives Nothing for an unknown DEPTID, and If turns
                        ' that into "". A subscription with an empty deptname finds no outbound
                        ' service when its tone arrives.
                        subscription.deptname = If(deptnames(info.DEPTID), "")
                        subscription.tonetag = info.TONETAG
                        subscription.tonelabel = info.TONELABEL
                        subscription.extension = info.EXTENSION
                        subscription.subscribed = True
                        ' Tones at or before this moment update lasttone but never set changed, so
                        ' loading a subscription does not dial for a tone that was already there.
                        subscription.startedwatching = Now
                        subscriptions.Add(info.DEPTID & "::" & info.TONETAG, subscription)
                    End If
                Next
            End SyncLock
        End If
    End Sub
    'Shows the news and the new version from a successful check; Clear puts them away.
    Private Sub updatesbackgroundworker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles updatesbackgroundworker.RunWorkerCompleted
        ' A result of Nothing means no dialog is shown and any news or version held from before
        ' stays for the next completed check.
        If e.Result Is Nothing Then Exit Sub
        If Not newscontainer.news Is Nothing Then
            If New UpdateDialog(newscontainer.news).ShowDialog() = DialogResult.OK Then
                'the cleared news is skipped by later checks
                My.Settings.lastclearednewsver = newscontainer.news.LASTUPDATE.GetHashCode.ToString
                My.Settings.Save()
                newscontainer.news = Nothing
            End If
        End If
        If Not newscontainer.version Is Nothing Then
            ' The version is cleared in memory only and nothing is saved to the settings, so it is
            ' not remembered across runs.
            If New UpdateDialog(newscontainer.version).ShowDialog() = DialogResult.OK Then newscontainer.version = Nothing
        End If
    End Sub
    'Checks each subscription for a tone newer than the last one seen.
    Private Sub subsbackgroundworker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles subsbackgroundworker.DoWork
        ' The values are copied under the lock so that the getToneTime calls in the loop run
        ' without holding it. Subscriptions added during the loop wait for the next run.
        Dim checklist As ArrayList
        SyncLock subscriptions.SyncRoot
            checklist = New ArrayList(subscriptions.Values)
        End SyncLock
        For Each subscription As subscriptionclass In checklist
            Dim tonetime As DateTime = getToneTime(subscription.tonetag)
            ' A result of DateTime.MinValue counts as a failed check: errorcount and lasterror
            ' change, and lasttone does not.
            If tonetime = DateTime.MinValue Then
                subscription.errorcount += 1
                subscription.lasterror = Now
            ElseIf tonetime > subscription.lasttone Then
                subscription.lasttone = tonetime
                If tonetime > subscription.startedwatching Then
                    subscription.changed = True
                    log("Tone received: " & subscription.deptname & " - " & subscription.tonelabel)
                End If
            End If
        Next
        ' This is set after the loop even when every check failed.
        subscriptionslastchecked = Now
    End Sub
    'Queues the department of each new tone to be dialed at the subscription's extension.
    Private Sub subsbackgroundworker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles subsbackgroundworker.RunWorkerCompleted
        ' Locks are taken in the order subscriptions, then outboundservices, so both tables stay
        ' fixed while changed flags become dial requests.
        SyncLock subscriptions.SyncRoot
            SyncLock iaxManager.outboundservices.SyncRoot
                For Each subscription As subscriptionclass In subscriptions.Values
                    If subscription.changed Then
                        ' Services are keyed on department name. The Hashtable indexer gives
                        ' Nothing for an unknown name, which includes the "" of a subscription
                        ' whose department was not in its response.
                        Dim service As outboundservice = iaxManager.outboundservices(subscription.deptname)
                        If Not service Is Nothing Then
                            ' The next connection uses this subscription's extension, for example
                            ' "25" for South/Fire in the tests, in place of the department's own
                            ' extension.
                            service.useonceextension = subscription.extension
                            service.desireconnection = True
                        End If
                        ' Changed is cleared whether or not a service was found, so a tone leads
                        ' to at most one dial request.
                        subscription.changed = False
                    End If
                Next
            End SyncLock
        End SyncLock
    End Sub
End Class
