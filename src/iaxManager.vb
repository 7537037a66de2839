'Don't care about com-compliance for such an easily disposable class
<System.Runtime.InteropServices.ComVisible(False)> _
Class iaxManager

#Region "iaxVariables"
    Friend WithEvents timer As New System.Windows.Forms.Timer
    Friend WithEvents iax As New VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper
#End Region

    Friend Shared initialized As Boolean = False

    'The outbound call services have multiple connections, multiple services, and may or may not have autoconnect enabled
    'the hash table is keyed on the name of the outbound service and we have to manually keep track of connection status for each
    'This can be done by storing server info into each instance of the class and getting the callinfo from the server
    '  if we enumerate through both the registered accouts for this service and the call numbers for each account we can look for
    '  connected accounts for the service.

    'This class also contains a reconnect timer which implements the reconnection logic.
    'For active calls that were not terminated intentionally (by calling hangup) but the activity timer reports timeout then 
    '  they are assumed to be a victim of a disconnect.
    'Also if we were registered but the callstatus tells us we are not then we assume that the registration has been lost for some reason and
    '  that a reconnect is desired. ( a reconnect can exist instantly after one is killed and seed values are used to stagger the retries
    '  on subsequent failures )

    Friend Shared messagequeue As New System.Collections.Queue
    Friend Shared regaccounts As New Hashtable()
    Friend Shared outboundservices As New Hashtable()
    Friend Shared selectedcall As outboundservice = Nothing
    Friend Shared lastAudio As Date

    Public Sub timerTick(ByVal sender As Object, ByVal evt As EventArgs) Handles timer.Tick
        ' Any output louder than the threshold counts as audio heard. lastAudio is also reset when
        ' a service registers.
        If iax.getCurrentOutputLevel > Convert.ToSingle(My.Settings.audiothreshold) Then lastAudio = Now



        'Handle persistant connects and disconnects
        SyncLock outboundservices.SyncRoot
            Dim enumerator As System.Collections.IEnumerator = outboundservices.GetEnumerator
            enumerator.Reset()
            Dim service As outboundservice
            While (enumerator.MoveNext)
                service = enumerator.Current.value

                'Use the call info to set the status correct
                Dim tmpCallStatus As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.callInfo = iax.getCallInfo(service.callno)

                'Figure out if we are still connected
                If service.callno >= 0 AndAlso service.lastattempt.AddSeconds(10) < Now AndAlso (tmpCallStatus.callstatus And VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.CallStates.IAXC_CALL_STATE_ACTIVE) <= 0 Then
                    ' Reached when a call has a number, its last attempt is over 10 seconds old
                    ' (40 ticks at 250 ms), and the call info lacks the ACTIVE flag. -1 marks
                    ' no call, and the connect logic dials only when callno is negative.
                    service.callno = -1
                    If service.autoreconnect Then
                        service.desireconnection = True
                        service.usereconnect = True
                    End If
                End If


                'Run connect logic
                If service.desireconnection Then
                    ' Registration ends the connect attempt and restarts the silence clock, so a
                    ' fresh connection is not treated as quiet.
                    If (tmpCallStatus.callstatus And VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.CallStates.IAXC_CALL_STATE_ACTIVE) <> 0 Then
                        lastAudio = Now
                        service.lastconnected = Now
                        service.desireconnection = False
                    ElseIf service.callno < 0 Then
                        ' lastattempt is set before dialing so the 10 second grace applies. If
                        ' placeCall throws, callno stays negative and the next tick tries again.
                        service.lastattempt = Now
                        Try
                            Dim use_extension As String = service.extension
                            ' The reconnect extension applies only after a lost connection. A
                            ' one-time extension overrides both and is cleared, so later attempts
                            ' fall back.
                            If service.usereconnect AndAlso service.reconnectextension <> "" Then
                                use_extension = service.reconnectextension
                            End If
                            If service.useonceextension <> "" Then
                                use_extension = service.useonceextension
                                service.useonceextension = ""
                            End If

                            ' Pushing laststatus 48 hours back puts it outside the 24 hour window
                            ' below, so a new call is not dropped before its first netstats event.
                            service.laststatus = Now.AddHours(-48)
                            Me.log("Connecting to " & service.deptname)
                            service.callno = iax.placeCall(service.username & ":" & service.password & "@" & service.hostaddress & "/" & use_extension)
                            iax.selectCall(service.callno)
                        Catch ex As Exception
                        End Try
                    End If
                End If

                ' Drops a registered call whose netstats have gone quiet. With laststatus 31
                ' seconds old the call is dropped; at 48 hours old (the reset value) it is not.
                ' The reset stops it being dropped again until stats resume.
                If ((tmpCallStatus.callstatus And VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.CallStates.IAXC_CALL_STATE_ACTIVE) <> 0) AndAlso (service.laststatus.AddSeconds(30) < Now) AndAlso service.laststatus.AddHours(24) > Now AndAlso (service.callno >= 0 And service.callno <= My.Settings.maxOpenCalls) Then
                    iax.dropCall(service.callno)
                    service.laststatus = Now.AddHours(-48)
                End If
            End While
        End SyncLock
    End Sub

    Public Sub New()
        Randomize()
        If iax Is Nothing Then
            iax = New VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper
        End If
        setPorts()
        setMediaFormat()
        setfilteroptions()
        initialize()

        timer.Interval = 250
        timer.Start()
    End Sub

    Public Sub initialize()
        Try
            ' If initialization throws, initialized stays False and the exception is not reported.
            initialized = iax.initialize(VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.AudioTypes.AUDIO_INTERNAL_PA, My.Settings.maxOpenCalls)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub setfilteroptions()
        Dim tmpfilters As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.FilterTypes
        iax.set_filters(tmpfilters)
    End Sub

    Private Sub setPorts()
        'needs to have the bind port set
        Try
            Dim tmpPreferredPort As Integer
            If My.Settings.preferredPort = 0 Then
                ' Rnd() is in [0, 1), so a preferred port of 0 picks a UDP port from 10000 to
                ' 19999. Randomize in New varies it between runs.
                tmpPreferredPort = Int(Rnd() * 10000) + 10000
            Else
                tmpPreferredPort = My.Settings.preferredPort
            End If
            iax.set_preferred_source_udp_port(tmpPreferredPort)
        Catch ex As Exception
            'Probable Cause: this was invoked before the class is initialized
        End Try
    End Sub

    Private Sub setMediaFormat()
        'needs to have the requested media formats set
        Dim allowedformats, preferredformat As Integer
        ' Only estbandwidth high selects the second format pair. Every other value uses the first.
        Select Case My.Settings.estbandwidth
            Case estbandwidth.high
                preferredformat = VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.MediaFormats.IAXC_FORMAT_ADPCM
                allowedformats = 1855
            Case Else
                preferredformat = VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.MediaFormats.IAXC_FORMAT_GSM
                allowedformats = 1811
        End Select
        If My.Settings.speexwideband Then
            iax.set_speex_settings(1, -1.0F, 4, 1, 16000, 4)
        Else
            iax.set_speex_settings(1, -1.0F, -1, 0, 8000, 3)
        End If
        'Force use of non-general compressed formats
        iax.set_formats(preferredformat, allowedformats)
    End Sub

    Private Sub play(ByVal audiofile As String)
        If audiofile <> "" AndAlso Dir(audiofile) <> "" Then
            Try
                My.Computer.Audio.Play(audiofile, AudioPlayMode.Background)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub log(ByVal txt As String)
        messagequeue.Enqueue(txt)
        Console.WriteLine(txt)
        'If we have exceeded the maximum queue size dequeue an object to keep it down
        If messagequeue.Count > My.Settings.maxtextqueuesize Then messagequeue.Dequeue()
    End Sub

    Private Shared Sub iaxevents(ByVal sender As Object, ByVal evt As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.VelretorIaxcEventArgsClass) Handles iax.IAXClientEvent
        If evt.eventType = VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.EventTypes.IAXC_EVENT_NETSTAT Then
            Dim stats As VELRETOR.IaxClientWrapper.supported.VELRETOR_IaxClientWrapper.iaxc_ev_netstats = evt.iaxcEvent
            Dim tmpenum As IEnumerator = outboundservices.GetEnumerator
            tmpenum.Reset()
            Dim tmpservice As outboundservice
            While (tmpenum.MoveNext)
                tmpservice = tmpenum.Current.value
                ' Each netstats event for a call refreshes laststatus. That keeps the stale check
                ' in timerTick from dropping a live call.
                If tmpservice.callno = stats.callno Then
                    tmpservice.laststatus = Now
                End If
            End While
        End If
    End Sub
End Class
