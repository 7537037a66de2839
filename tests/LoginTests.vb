''' <summary>
''' Runs a JalsaVexServicesManager's first timer tick against the local server with three credential
''' pairs and checks what credscontainer holds afterwards. The TearDown signs the tester back in,
''' because each test changes the shared settings. A blank user ID fails without a request, a wrong
''' password fails with the server's message, and the right pair yields session cookies.
''' </summary>
Public Class LoginTests
    <TearDown>
    Public Sub SignBackIn()
        Stand.SignIn("tester", "secret")
    End Sub

    <Test>
    Public Sub BlankUserIdIsRefusedWithoutARequest()
        Stand.SignIn("", "secret")
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() Stand.Logged(manager, "User ID or Password Error.")))
        Assert.That(manager.credscontainer.failmessage, [Is].EqualTo("Your username and password cannot be blank."))
        Assert.That(manager.credscontainer.cookies, [Is].Null)
        Assert.That(manager.credscontainer.success, [Is].False)
    End Sub

    <Test>
    Public Sub RightPairGetsSessionCookies()
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() manager.credscontainer.success))
        Assert.That(Stand.Logged(manager, "Credentials Established"))
        'both cookies of the response, the token whole with its "=" padding
        Assert.That(manager.credscontainer.cookies.Count, [Is].EqualTo(2))
        Assert.That(manager.credscontainer.cookies(0).Domain, [Is].EqualTo("localhost"))
        ' The token must be 22 base64 characters followed by "==", so a value cut at its first "="
        ' would not match.
        Assert.That(manager.credscontainer.cookies("LtpaToken").Value, [Does].Match("^[A-Za-z0-9+/]{22}==$"))
        Assert.That(manager.credscontainer.credsrequested, [Is].False)
    End Sub

    <Test>
    Public Sub WrongPasswordGetsNoCookies()
        Stand.SignIn("tester", "wrong")
        Dim manager As JalsaVexServicesManager = Stand.NewManager()
        manager.stimer_tick(Nothing, Nothing)
        Assert.That(Stand.Pump(Function() Stand.Logged(manager, "User ID or Password Error.")))
        Assert.That(manager.credscontainer.failmessage, [Is].EqualTo("There was a problem with your username or password."))
        Assert.That(manager.credscontainer.cookies, [Is].Null)
        ' After the server refuses the pair, credsrequested stays True.
        Assert.That(manager.credscontainer.credsrequested, [Is].True)
    End Sub
End Class
