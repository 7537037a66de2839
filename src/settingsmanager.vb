''' <summary>
''' This class handles the process of monitoring Server access, Server data availability, lanbeTo, Inc. website access, user credential validation via the Domino web server.  It establishes
''' a network credential with the Domino web server, which are then used to communicate with lanbeTo, Inc. Domino legacy web services to obtain application updates, news items,
''' and operational data.  It also establishes a current list of user subscriptions to phone tone alerts.
''' has 4 primary components: 1) Submit web requests to obtain an authenticated session with the lanbeTo, Inc. Domino web server.  It uses the currently configured
''' report server and userid/password.  It's primary task is to obtain a NotesSession token.  Credentials establish a mandatory core function of the existing Monitor toolset.
''' 2) Download the monitoring configuration from the IBM Domino web server and load it into the ConnectionData object.  This object represents the interface between the monitoring
''' core and the user interface.  This class also maintains a list of subscriptions. 3) downloading application updates, lanbeTo, Inc. subscription settings, product news, and application usage
''' tracking information from the lanbeTo, Inc. website.  4) General application services define things like sound playing, etc...
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(False)> _
Partial Friend Class JalsaVexServicesManager
    'Declare and define an internal system timer.
    Friend WithEvents STimer As Timer
    'Hold the current news data
    Friend newscontainer As ssnewsclass
    'container for the netowrk credentials
    Friend credscontainer As credsconnection
    'container for communicating with the departmental monitoring web service
    Friend datacontainer As deptdataconnection
    'Message text queue
    Friend messagequeue As Queue
    'hold current subscriptions
    Friend subscriptions As Hashtable
    'current connections
    Friend currentconnections As Hashtable
    'Checking subscriptions
    Friend subscriptionslastchecked As DateTime
    'IAXManager
    Friend iaxmgr As iaxManager
    'process updates
    Private WithEvents updatesbackgroundworker As System.ComponentModel.BackgroundWorker
    'process subscriptions
    Private WithEvents subsbackgroundworker As System.ComponentModel.BackgroundWorker
    Private WithEvents getcredsbackgroundworker As System.ComponentModel.BackgroundWorker
    Private WithEvents GetDataBackgroundWorker As System.ComponentModel.BackgroundWorker
    'handle the system timer tick
    Friend Sub stimer_tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles STimer.Tick
        'Manage the Server Credentials
        If credscontainer.credsrequested Then
            'Check to see if it has been at least 1 second since the last attempt
            If Not getcredsbackgroundworker.IsBusy AndAlso credscontainer.lastattempt.AddSeconds(1) <= Now() Then
                ' RunWorkerAsync throws while the worker is busy, hence the IsBusy check. This
                ' 1-second gate is looser than the credsattemptretryseconds gate inside DoWork, so
                ' an early start returns without doing anything.
                getcredsbackgroundworker.RunWorkerAsync()
            End If
        End If
        'Reset the cedentials status after the timeout term is reached.
        If credscontainer.success AndAlso credscontainer.lastsuccess.AddMinutes(My.Settings.credstimeoutminutes) < Now() Then
            ' Clearing success makes the next update or data worker raise credsrequested and force
            ' a new login. For example, a login at 10:00 with credstimeoutminutes = 30 is dropped
            ' on the first tick after 10:30.
            credscontainer.success = False
        End If
        'Manage the Departmental Monitoring Settings (Configuration Information)
        If datacontainer.datarequested Then
            If Not GetDataBackgroundWorker.IsBusy Then
                ' No time gate here; DoWork applies credsattemptretryseconds against lastattempt.
                GetDataBackgroundWorker.RunWorkerAsync()
            End If
        End If
        'Reset the departmental monitoring settings status
        If datacontainer.success AndAlso datacontainer.lastsuccess.AddMinutes(My.Settings.refreshfrequency) < Now Then datacontainer.success = False
        'Check for Software Updates, lanbeTo, Inc. Newslines, and Notices.
        If newscontainer.updaterequested Then
            'Check the last success
            If Not updatesbackgroundworker.IsBusy AndAlso newscontainer.lastsuccess.AddSeconds(2) < Now Then
                ' lastsuccess does not move on failure, so after a failed update only IsBusy and
                ' the lastattempt check inside DoWork space the retries.
                updatesbackgroundworker.RunWorkerAsync()
            End If
        End If
        'Reset the newscontainer status
        If newscontainer.success AndAlso newscontainer.lastsuccess.AddMinutes(My.Settings.newsupdateminutes) < Now() Then newscontainer.updaterequested = True
        'Manage subscriptions
        'the timer is every 1000 milliseconds (once every second).
        'We check to see if we have checked the subscriptions in the last x seconds (x defined as a user setting).  If not, check the queue.
        Static lastsubscheck As DateTime = Now.AddMinutes(-5)
        ' lastsubscheck is Static, so it keeps its value between ticks. It starts 5 minutes in the
        ' past, so the first tick starts a subscription check at once whenever checksubsfreqsecs
        ' is below 300.
        If lastsubscheck.AddSeconds(My.Settings.checksubsfreqsecs) < Now AndAlso Not subsbackgroundworker.IsBusy Then
            'NOTE: The checksubscription should never execute concurrently with itself.
            log("Checking Subscriptions")
            subsbackgroundworker.RunWorkerAsync()
            ' The time is stamped when the worker starts, not when it ends, so checksubsfreqsecs
            ' spaces the starts. A check that runs longer than that is followed by the next one on
            ' the first tick after it ends.
            lastsubscheck = Now
        End If
    End Sub
    'Checks to see what information needs updating and attempts an update for information that needs updating.
    Private Sub updatesbackgroundworker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles updatesbackgroundworker.DoWork
        Dim updatedata As ssUpdates.UPDATES    'more specific
        e.Result = Nothing
        If newscontainer.updaterequested Then
            'check to see if we should attempt again using timer settings.
            If newscontainer.lastattempt.AddSeconds(My.Settings.credsattemptretryseconds) < Now() Then
                'configure for retry.
                Dim credsvalid As Boolean = True
                ' Credentials count only if the last login succeeded and is still inside the
                ' timeout. This check runs here too because the tick may not yet have cleared
                ' success.
                If credscontainer.success = False Then credsvalid = False
                If credscontainer.lastsuccess.AddMinutes(My.Settings.credstimeoutminutes) < Now() Then credsvalid = False
                'check to see if credentials required down.
                If Not credsvalid Then
                    'Check to see if credentials should be established.
                    credscontainer.credsrequested = True
                    ' Returning leaves lastattempt and updaterequested untouched, so the update is
                    ' tried again on the first tick after the login succeeds.
                    Return
                End If
                'Credentials okay to attempt talking with the server.
                newscontainer.attempts += 1
                ' Wraps the counter before it can overflow; VB checks integer overflow by default,
                ' so += 1 at MaxValue would throw. The next increment gives 1.
                If newscontainer.attempts = Integer.MaxValue Then newscontainer.attempts = 0
                ' success and lastattempt are set before the call, so a failed call leaves success
                ' False and the retry delay counts from this attempt.
                newscontainer.success = False
                newscontainer.lastattempt = Now()
                updatedata = getVersionUpdate()
                If Not updatedata Is Nothing Then
                    'success
                    e.Result = updatedata
                    newscontainer.data = updatedata
                    newscontainer.version = updatedata.NEWVERSION
                    If Not updatedata.NEWNEWS Is Nothing Then
                        If Not updatedata.NEWNEWS.TEXT Is Nothing Then
                            ' The news is skipped when the hash text of its LASTUPDATE equals the
                            ' lastclearednewsver setting. In that case newscontainer.news keeps
                            ' whatever it held before.
                            If updatedata.NEWNEWS.LASTUPDATE.GetHashCode.ToString <> My.Settings.lastclearednewsver Then
                                newscontainer.news = updatedata.NEWNEWS
                            End If
                        Else
                            newscontainer.news = Nothing
                        End If
                    Else
                        newscontainer.news = Nothing
                    End If
                    ' This block decides the final version and overwrites the assignment above. A
                    ' version whose TEXT is Nothing is stored as Nothing.
                    If Not updatedata.NEWVERSION Is Nothing Then
                        If Not updatedata.NEWVERSION.TEXT Is Nothing Then
                            newscontainer.version = updatedata.NEWVERSION
                        Else
                            newscontainer.version = Nothing
                        End If
                    Else
                        newscontainer.version = Nothing
                    End If
                    'reset for next time.
                    newscontainer.updaterequested = False
                    newscontainer.attempts = 0
                    newscontainer.failmessage = ""
                    newscontainer.lastsuccess = Now
                    ' lastattempt is set 5 minutes back so the next update request is not held by
                    ' the retry delay, as long as credsattemptretryseconds is under 300.
                    newscontainer.lastattempt = Now.AddMinutes(-5)
                    newscontainer.success = True
                    log("Version Update Checked")
                Else
                    'something went wrong
                    newscontainer.data = Nothing
                    newscontainer.version = Nothing
                    newscontainer.news = Nothing
                    log("Failed to get version update data.  " & newscontainer.failmessage)
                End If
            End If
        End If
    End Sub
    'Retrieves the necessary data to monitor the department.
    Private Sub GetDataBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles GetDataBackgroundWorker.DoWork
        Dim connectiondata As ssMonitorClient.DEPTMONITORINFOSET
        e.Result = Nothing
        'Only activated when datarequested is true
        'if credentials is recently not invalid, attempt to renew datarequested is true.
        If datacontainer.datarequested Then
            'check to see if we should attempt again.
            If datacontainer.lastattempt.AddSeconds(My.Settings.credsattemptretryseconds) < Now() Then
                'configure for retry.
                Dim credsvalid As Boolean = True
                If credscontainer.success = False Then credsvalid = False
                If credscontainer.lastsuccess.AddMinutes(My.Settings.credstimeoutminutes) < Now() Then credsvalid = False
                'check to see if credentials required down.
                If Not credsvalid Then
                    'Check to see if credentials should be established.
                    credscontainer.credsrequested = True
                    Return
                End If
                'Credentials okay to attempt talking with the server.
                datacontainer.attempts += 1
                If datacontainer.attempts = Integer.MaxValue Then datacontainer.attempts = 0
                datacontainer.success = False
                datacontainer.lastattempt = Now()
                connectiondata = getConnectiondata()
                If Not connectiondata Is Nothing Then
                    'success
                    e.Result = connectiondata
                    ' The tick only clears success after refreshfrequency and never sets
                    ' datarequested again, so a new download starts only when datarequested is set
                    ' to True.
                    datacontainer.datarequested = False
                    datacontainer.attempts = 0
                    datacontainer.data = connectiondata
                    datacontainer.failmessage = ""
                    datacontainer.lastsuccess = Now
                    datacontainer.lastattempt = Now
                    datacontainer.success = True
                    log("Connection data refreshed")
                Else
                    'something went wrong
                    log("Failed to refresh connection data.  " & datacontainer.failmessage)
                End If
            End If
        End If
    End Sub
    'plays the audio file passed as a parameter.
    Private Sub play(ByVal audiofile As String)
        ' An empty path or a missing file plays nothing. Playback errors are swallowed, and
        ' Background mode returns without waiting for the sound to finish.
        If audiofile <> "" Then
            If Dir(audiofile, FileAttribute.Normal) <> "" Then
                Try
                    My.Computer.Audio.Play(audiofile, AudioPlayMode.Background)
                Catch ex As Exception
                    'something went wrong with trying to play the sound file.
                End Try
            End If
        End If
    End Sub
    'handles obtaining user credentials in a background thread.
    Private Sub GetCredsBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles getcredsbackgroundworker.DoWork
        e.Result = Nothing
        Dim success As Boolean = False
        'check to see when the last attempt was made.
        If credscontainer.lastattempt.AddSeconds(My.Settings.credsattemptretryseconds) < Now() Then
            'okay to attempt
            credscontainer.attempts += 1
            ' This counter wraps to 1, while the news and data counters wrap to 0.
            If credscontainer.attempts = Integer.MaxValue Then credscontainer.attempts = 1
            credscontainer.lastattempt = Now()
            Try
                'using the current user id and password, attempt to aquire valid credentials from the server.
                Dim cookiecollection As Net.CookieCollection = getDominoSessionCookies()
                If Not cookiecollection Is Nothing Then
                    credscontainer.cookies = cookiecollection
                    success = True
                End If
            Catch ex As Exception
                credscontainer.failmessage = ex.Message
            End Try
            If Not success Then
                ' lastattempt is stamped again after the request, so the retry delay counts from
                ' when the failed attempt ended.
                credscontainer.lastattempt = Now() 'Datacontainer.failmessage reflects the faiulre.
                ' Any non-Nothing result, even an empty string, makes the completed handler log a
                ' login error.
                e.Result = credscontainer.failmessage
            Else
                credscontainer.attempts = 0
                credscontainer.success = True
                credscontainer.lastsuccess = Now()
                ' credsrequested is cleared only on success, so the tick keeps starting logins
                ' until one works.
                credscontainer.credsrequested = False
            End If
        End If
    End Sub
    Private Sub GetCredsBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles getcredsbackgroundworker.RunWorkerCompleted
        'Display any errors
        If Not e.Result Is Nothing Then
            log("User ID or Password Error.")
        Else
            ' This logs only after a login succeeds that was preceded by a recorded failure.
            ' Clearing failmessage makes it log once per recovery.
            If credscontainer.failmessage <> "" AndAlso credscontainer.success Then
                log("Credentials Established")
                credscontainer.failmessage = ""
            End If
        End If
    End Sub

    'Handle checking current application version and the current news line.
    Friend Function getVersionUpdate() As ssUpdates.UPDATES
        ' Returns Nothing when there are no credentials, in which case a login is requested, or
        ' when the call fails.
        Dim rtnupdateobj As ssUpdates.UPDATES = Nothing
        Try
            'Check to see if there are credentials.
            If credscontainer.success Then
                'obtain current versioning information and newsline
                'access ssupdates
                'set connection to Web reference service
                Dim ssupdatesobj As New ssUpdates.UpdatesService
                Dim cookiecollection As Net.CookieCollection = credscontainer.cookies
                ssupdatesobj.Url = "https://" & My.Settings.server & "/sscomms.nsf/getUpdates?OpenWebService"
                'Check to see if the OpenService call itself creates a session.
                Dim cookiejar As New Net.CookieContainer
                ' CookieContainer.Add rejects a cookie with no Domain; the login sets Domain on
                ' each cookie it builds. A new container is made per call, so cookies set by this
                ' response are not kept.
                If Not cookiecollection Is Nothing Then cookiejar.Add(cookiecollection)
                ssupdatesobj.CookieContainer = cookiejar
                Try
                    log("Requesting connection information")
                    rtnupdateobj = ssupdatesobj.GETUPDATES(My.Settings.toolname, My.Settings.toolversion, "")
                Catch ex As Exception
                    newscontainer.failmessage = ex.Message
                    rtnupdateobj = Nothing  'makes sure the false response is handled.
                    log(ex.Message)
                End Try
                If Not rtnupdateobj Is Nothing Then
                    'there is valid data to return
                    log("Connection Data Received")
                End If
            Else
                credscontainer.credsrequested = True
            End If
        Catch ex As Exception
            log(ex.Message)
        End Try
        Return rtnupdateobj
    End Function
    'Handle retrieval of connection data from the Server.
    Friend Function getConnectiondata() As ssMonitorClient.DEPTMONITORINFOSET
        Dim connectionobj As ssMonitorClient.DEPTMONITORINFOSET = Nothing

        Try
            'Check to see if credentials need to be established with the server.
            If credscontainer.success Then
                'Credentials are established, we can make a call to the server for department configuration (connectiondata).
                Dim connectiondatawebservice As New ssMonitorClient.MonitorDataService
                Dim cookiecollection As Net.CookieCollection = credscontainer.cookies
                connectiondatawebservice.Url = "https://" & My.Settings.server & "/sscomms.nsf/monitorclient?OpenWebService"
                Dim nc As New Net.NetworkCredential
                nc.UserName = My.Settings.userid
                nc.Password = My.Settings.password
                ' The user id and password go out as network credentials along with the session
                ' cookies.
                connectiondatawebservice.Credentials = nc
                'Check to see if the OpenService call itself creates a session.
                Dim cookiejar As New Net.CookieContainer
                If Not cookiecollection Is Nothing Then cookiejar.Add(cookiecollection)
                connectiondatawebservice.CookieContainer = cookiejar
                Try
                    log("Requesting connection information")
                    connectionobj = connectiondatawebservice.GETDATA
                Catch ex As Exception
                    datacontainer.failmessage = ex.Message
                    connectionobj = Nothing  'makes sure the false response is handled.
                    log(ex.Message)
                End Try
                If Not connectionobj Is Nothing Then
                    'there is valid data to return
                    If connectionobj.STATUS > 0 Then
                        'if we're here, there is an error message in the clientid and data members.
                        datacontainer.failmessage = connectionobj.ERRORTXT
                        connectionobj = Nothing 'force the return value to null
                    Else
                        'We received the configuration from the lanbeTo, Inc., Server.
                        log("Connection Data Received")
                    End If
                End If
            Else
                credscontainer.credsrequested = True
            End If
        Catch ex As Exception
            log(ex.Message)
        End Try
        Return connectionobj
    End Function
    'Retrieve the most recent tone time
    Friend Function getToneTime(ByVal tonekey As String) As DateTime
        'Set base URL for JalsaVex Server
        Dim serverurl As String = "http://" & My.Settings.server
        Dim textline As String
        'construct the tone time file url
        Dim timeurl As String = (serverurl & "/tones/" & tonekey & ".latest.html")
        'Buffer Values
        ' DateTime(0) equals DateTime.MinValue. It is returned when the fetch fails or no "GMT:"
        ' line is found, so callers must read MinValue as no time.
        Dim tonetime As New DateTime(0)
        Try
            Dim myHttpWebRequest As Net.HttpWebRequest = Net.HttpWebRequest.Create(timeurl)
            myHttpWebRequest.Method = "GET"
            myHttpWebRequest.AllowAutoRedirect = True
            'Declare the myHttpWebResponse object.
            ' Using closes the response on every path, an error in the read or the parse included.
            Using myHttpWebResponse As Net.HttpWebResponse = myHttpWebRequest.GetResponse()
                'Validate the HTTP responce
                If myHttpWebResponse.StatusCode = Net.HttpStatusCode.OK Then
                    'proceed with reading the stream.
                    Dim Reader As New System.IO.StreamReader(myHttpWebResponse.GetResponseStream)
                    ' Every line is scanned, so the last "GMT:" line wins.
                    Do Until Reader.EndOfStream
                        textline = Reader.ReadLine
                        'proces the insoming data one line at a time
                        If textline.StartsWith("GMT:") Then
                            'get the time
                            textline = Right(textline, Len(textline) - 4)
                            ' DateTime.Parse uses the current culture. A parse error is caught below,
                            ' and any time parsed from an earlier line is still returned.
                            tonetime = DateTime.Parse(textline)
                        End If
                    Loop
                End If
                'close the HTTP Connection
                myHttpWebResponse.Close()
            End Using
        Catch ex As Exception
            ' Fetch and parse errors are recorded in the credentials failmessage.
            credscontainer.failmessage = ex.Message
        End Try
        Return tonetime
    End Function
    'handles logging into the domino server and retrieves session cookies that are used for session by the new web services.
    Friend Function getDominoSessionCookies() As Net.CookieCollection
        'Submits a simple HTTP post request and retrieves the returned cookies.  It is submitted to the configured server, the one the cookies are sent back to,
        'but the Domino Notes or Domino Web servers that host the sscomms.nsf databases should work the same way.
        Dim servername As String = "https://" & My.Settings.server
        Dim hdr As String()
        Dim rspcookies As String()
        Dim Cook As String
        Dim RequestURL As String = servername & "/names.nsf?login"
        ' Form fields are percent-encoded so that "&" or "=" in the id or password cannot break
        ' the body. If(x, "") turns Nothing into an empty field.
        Dim LoginData As String = "Username=" & Uri.EscapeDataString(If(My.Settings.userid, "")) & "&password=" & Uri.EscapeDataString(If(My.Settings.password, ""))
        Dim myHttpWebRequest As Net.HttpWebRequest
        Dim i As Integer
        Dim j As Integer
        Dim ncookie As Net.Cookie
        Dim cookiecollection As New Net.CookieCollection
        Dim cookiereturn As Net.CookieCollection = Nothing
        Dim cookiereturnresult As Boolean = False
        Dim perform As Boolean = True
        'Perform the network credential validation process.
        If My.Settings.userid = "" Then perform = False
        ' A blank id or password skips the request; the VB "=" comparison also treats Nothing as
        ' blank.
        If My.Settings.password = "" Then perform = False
        'Attempt to Log On
        Try
            If perform Then
                'Allocate an HTTPWebRequest object.
                myHttpWebRequest = Net.HttpWebRequest.Create(RequestURL)
                myHttpWebRequest.Method = "POST"
                ' Redirects stay off so the Set-Cookie headers are read from the login response
                ' itself; with redirects followed, the headers read below would be those of the
                ' redirect target.
                myHttpWebRequest.AllowAutoRedirect = False
                myHttpWebRequest.ContentType = "application/x-www-form-urlencoded"
                Dim loginbody As Byte() = System.Text.Encoding.UTF8.GetBytes(LoginData)
                ' ContentLength must be set before GetRequestStream is called.
                myHttpWebRequest.ContentLength = loginbody.Length
                Using reqstream As System.IO.Stream = myHttpWebRequest.GetRequestStream()
                    reqstream.Write(loginbody, 0, loginbody.Length)
                End Using
                'Initiate the Request
                log("Connecting to server")
                log("Waiting for credentials response")
                Dim myHttpWebResponse As Net.HttpWebResponse = myHttpWebRequest.GetResponse()
                Dim HTTPReqResponse As System.Net.HttpWebResponse = myHttpWebRequest.GetResponse()
                Dim stream As System.IO.Stream = HTTPReqResponse.GetResponseStream
                Dim rtext As System.IO.StreamReader = New System.IO.StreamReader(stream)
                Dim s As String = rtext.ReadToEnd
                For j = 0 To myHttpWebResponse.Headers.Count - 1
                    If myHttpWebResponse.Headers.GetKey(j) = "Set-Cookie" Then
                        'We Start processing by assuming success (true)
                        perform = True
                        ' Get joins the response's Set-Cookie headers with commas; GetValues gives each apart.
                        For Each Cook In myHttpWebResponse.Headers.GetValues(j)
                            ' The first ";" segment is the name=value pair. Of the attributes after
                            ' it, only path is applied, so expiry and other flags are dropped.
                            hdr = Cook.Split(";")
                            Cook = hdr(0)
                            'Extract the name value pair; the value may itself hold "=".
                            rspcookies = Cook.Split(New Char() {"="c}, 2)
                            ncookie = New Net.Cookie(rspcookies(0), rspcookies(1))
                            ' The domain is the login host's authority, which CookieContainer.Add
                            ' requires.
                            ncookie.Domain = myHttpWebRequest.RequestUri.Authority
                            For i = 1 To UBound(hdr)
                                'Look for a path statement and apply it to the cookie data.
                                rspcookies = hdr(i).Split("=")
                                Select Case rspcookies(0).Trim
                                    Case "path"
                                        ncookie.Path = rspcookies(1)
                                End Select
                            Next
                            'set the cookie data in validation collection
                            cookiecollection.Add(ncookie)
                            'Only set this once, since each domino cookie set header is treated as a unique cookie
                            'The last header set will be the return value for the response.
                            cookiereturn = cookiecollection
                            cookiereturnresult = True
                        Next
                    End If
                Next
                ' Success rests only on whether at least one Set-Cookie header came back. No
                ' cookie is reported as a username or password problem, and the function then
                ' returns Nothing.
                perform = cookiereturnresult
                If Not perform Then
                    credscontainer.failmessage = "There was a problem with your username or password."
                Else
                    log("Credentials Established")
                End If
                'Close the connection
                myHttpWebResponse.Close()
            Else
                credscontainer.failmessage = "Your username and password cannot be blank."
            End If
        Catch ex As Exception
            credscontainer.failmessage = ex.Message
        End Try
        ' Nothing unless at least one cookie was parsed.
        Return cookiereturn
    End Function

  
    'just logs a message for the user
    Private Sub log(ByVal txt As String)
        'log text messages to the text queue
        messagequeue.Enqueue(txt)
        Console.WriteLine(txt)
        ' Keeps the log bounded by dropping the oldest message. Only one is dropped per call, so a
        ' lowered maxtextqueuesize shrinks the queue one message at a time.
        If messagequeue.Count > My.Settings.maxtextqueuesize Then messagequeue.Dequeue()
    End Sub
End Class
'Represents the lanbeTo Server connection credentials state structure
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class credsconnection
    ''' <summary>
    ''' The timer starts a login while credsrequested is True. A session counts only while success
    ''' is True and lastsuccess is inside credstimeoutminutes.
    ''' </summary>
    Public credsrequested, success As Boolean
    Public attempts As Integer
    Public failmessage As String
    Public lastattempt, lastsuccess As DateTime
    Public cookies As Net.CookieCollection
    Public Sub New()
        'Setup initial values
        credsrequested = False
        success = False
        attempts = 0
        failmessage = ""
        ' Nothing for a DateTime is DateTime.MinValue, so the first attempt is never held by a
        ' retry delay.
        lastattempt = Nothing
        lastsuccess = Nothing
    End Sub
End Class
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class deptdataconnection
    ''' <summary>
    ''' The timer starts a download while datarequested is True. success is cleared refreshfrequency
    ''' minutes after lastsuccess.
    ''' </summary>
    Public datarequested, success As Boolean
    Public attempts As Integer
    Public failmessage As String
    Public lastattempt, lastsuccess As DateTime
    Public data As ssMonitorClient.DEPTMONITORINFOSET
    Public Sub New()
        'Setup initial values
        datarequested = False
        success = False
        attempts = 0
        failmessage = ""
        lastattempt = Nothing
        lastsuccess = Nothing
    End Sub
End Class
'new news class
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class ssnewsclass
    ''' <summary>
    ''' The timer sets updaterequested again newsupdateminutes after a successful check.
    ''' </summary>
    Public updaterequested, success As Boolean
    Public attempts As Integer
    Public failmessage As String
    Public lastattempt, lastsuccess As DateTime
    Public data As ssUpdates.UPDATES
    Public news As ssUpdates.NEWS
    Public version As ssUpdates.VERSIONUPDATE
    Public Sub New()
        'Setup initial values
        updaterequested = False
        success = False
        attempts = 0
        failmessage = ""
        lastattempt = Nothing
        lastsuccess = Nothing
        data = Nothing
        news = Nothing
        version = Nothing
    End Sub
End Class
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class subscriptionclass
    Public changed As Boolean = False    'this value changes to true if the subscription has been queued to be dialed.
    Public startedwatching As DateTime
    Public lasttone As DateTime
    Public deptid As String
    Public deptname As String
    Public dialinid As String
    Public connected As Boolean
    Public extension As String
    Public clientkey As String
    Public tonelabel As String
    Public tonetag As String
    Public subscribed As Boolean
    Public lasterror As DateTime
    Public errorcount As Integer
    ''' <summary>
    ''' The hash depends on deptid and tonetag, so changing either after the object is stored in a
    ''' hashed collection makes it unfindable there.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return String.Concat(deptid, "::", tonetag).GetHashCode
    End Function
End Class
