''' <summary>
''' Runs the updates check of a logged-in manager against news.xml and version.xml files placed in
''' the server's data folder. A Windows Forms timer answers each UpdateDialog the program opens.
''' Answer starts that timer and chooses Clear or Keep, and each tick records every open dialog's
''' title and clicks OK or Cancel. CheckAgain simulates a later check by resetting success and
''' backdating lastsuccess. The TearDown stops the timer and removes both files so tests do not see
''' each other's data.
''' </summary>
Public Class UpdateTests
    Private shown As List(Of String)
    ''' <summary>
    ''' WithEvents lets the Handles clause attach to each new Timer assigned to this field.
    ''' </summary>
    Private WithEvents answerer As Timer
    Private answerclear As Boolean

    'Answers each update dialog that the program shows, noting its title.
    Private Sub Answer(ByVal clear As Boolean)
        shown = New List(Of String)
        answerclear = clear
        answerer = New Timer
        answerer.Interval = 100
        answerer.Start()
    End Sub

    Private Sub answerer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles answerer.Tick
        ' ToList copies the open forms first, because clicking a button closes a dialog and
        ' changes Application.OpenForms during the loop.
        For Each dialog As UpdateDialog In Application.OpenForms.OfType(Of UpdateDialog).ToList
            shown.Add(dialog.NewsTitle.Text)
            If answerclear Then dialog.OK_Button.PerformClick() Else dialog.Cancel_Button.PerformClick()
        Next
    End Sub

    <TearDown>
    Public Sub StopAnswering()
        If answerer IsNot Nothing Then answerer.Stop()
        File.Delete(Path.Combine(Stand.data, "news.xml"))
        File.Delete(Path.Combine(Stand.data, "version.xml"))
    End Sub

    'Lets the updates worker check again, as the timer does newsupdateminutes after a success.
    Private Sub CheckAgain(ByVal manager As JalsaVexServicesManager)
        manager.newscontainer.updaterequested = True
        manager.newscontainer.success = False
        ' Together with success reset to False, this lets the next tick start a fresh check
        ' instead of waiting.
        manager.newscontainer.lastsuccess = Now.AddSeconds(-3)
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.newscontainer.success))
    End Sub

    <Test>
    Public Sub ClearedNewsIsNotShownAgain()
        File.WriteAllText(Path.Combine(Stand.data, "news.xml"), "<NEWS TITLE=""Notice"" URL="""" LASTUPDATE=""2026-12-10 10:00"" ISRTF=""false"" ISHTML=""false"">New stations</NEWS>")
        _2nd_Signal_Monitor.My.MySettings.Default.lastclearednewsver = ""
        Dim manager As JalsaVexServicesManager = Stand.LoggedIn(False, True)
        Answer(True)
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() shown.Count = 1 AndAlso manager.newscontainer.news Is Nothing))
        Assert.That(shown(0), [Is].EqualTo("Notice"))
        Assert.That(Stand.Logged(manager, "Version Update Checked"))
        ' Clearing stores the hash of the LASTUPDATE text rather than the text itself, and the
        ' next check matches it, so it shows no dialog.
        Assert.That(_2nd_Signal_Monitor.My.MySettings.Default.lastclearednewsver, [Is].EqualTo("2026-12-10 10:00".GetHashCode.ToString))
        CheckAgain(manager)
        Assert.That(manager.newscontainer.news, [Is].Null)
        Assert.That(shown.Count, [Is].EqualTo(1))
    End Sub

    <Test>
    Public Sub OnlyANewerVersionIsOffered()
        ' Version 1.0.0 is treated as not newer than the running program, so nothing is offered,
        ' while 1.2.0 later is.
        File.WriteAllText(Path.Combine(Stand.data, "version.xml"), "<VERSIONUPDATE VERSION=""1.0.0"" TITLE=""1.0.0"" RECOMMENDED=""true"">Current</VERSIONUPDATE>")
        Dim manager As JalsaVexServicesManager = Stand.LoggedIn(False, True)
        Answer(False)
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.newscontainer.success))
        Assert.That(manager.newscontainer.version, [Is].Null)
        Assert.That(manager.newscontainer.news, [Is].Null)
        File.WriteAllText(Path.Combine(Stand.data, "version.xml"), "<VERSIONUPDATE VERSION=""1.2.0"" TITLE=""1.2.0"" RECOMMENDED=""true"">Faster</VERSIONUPDATE>")
        CheckAgain(manager)
        Assert.That(Stand.Pump(Function() shown.Count = 1))
        Assert.That(shown(0), [Is].EqualTo("Recommended: 1.2.0"))
        'Keep leaves it for the next check
        Assert.That(manager.newscontainer.version.TEXT, [Is].EqualTo("Faster"))
    End Sub

    <Test>
    Public Sub UnknownSessionFailsTheCheck()
        Dim manager As JalsaVexServicesManager = Stand.LoggedIn(False, True)
        ' Overwriting the first cookie's value leaves a session the server does not know, so the
        ' check fails and updaterequested stays set.
        manager.credscontainer.cookies(0).Value = "0000"
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.newscontainer.attempts > 0 AndAlso manager.newscontainer.failmessage <> ""))
        ' The log line is awaited separately, because it can arrive on a later pass of the message
        ' loop than the failmessage field.
        Assert.That(Stand.Pump(Function() Stand.Logged(manager, "Failed to get version update data.  " & manager.newscontainer.failmessage)))
        Assert.That(manager.newscontainer.failmessage, [Does].Contain("Your session is not valid"))
        Assert.That(manager.newscontainer.updaterequested, [Is].True)
    End Sub
End Class
