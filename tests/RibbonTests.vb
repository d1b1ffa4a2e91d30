Imports Xunit

''' <summary>Login, logout, credits, modes, proxy settings, demo and the ribbon XML.</summary>
Public Class RibbonTests
    Inherits ExcelTest

    ''' <summary>
    ''' Answers the login window as Login does, but submits by calling the password box's protected
    ''' OnKeyPress through reflection with character 13, so the Enter-key path is used instead of a
    ''' click on cmdLogin.
    ''' </summary>
    Private Shared Function PressEnter(ByVal user As String, ByVal password As String) As Answer
        Return Answering("FrmLogin", Sub(f)
                                         Control(f, "txtUsername").Text = user
                                         Control(f, "txtPasswd").Text = password
                                         GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                             Invoke(Control(f, "txtPasswd"), {New KeyPressEventArgs(ChrW(13))})
                                     End Sub)
    End Function

    <Fact>
    Public Sub LoginGivesEachStatusItsMessageAndLogsInOnEnter()
        ' Logs out when an earlier test left a session, since Login is enabled and opens the login
        ' window only when nobody is logged in; the Msg answers the logout notice.
        If Button("Logout").Enabled Then Drive(AddressOf Button("Logout").PerformClick, Msg())
        Dim posts As Integer = Gateway.Requests.Count
        ' The login window comes back after each refused attempt, so each login answer is followed
        ' by a Msg for its notice, and the last attempt submits with Enter.
        Dim shown = Drive(AddressOf Button("Login").PerformClick,
                          Login("", "demo123"), Msg(), Login("demo", " "), Msg(),
                          Login("poor", "poor123"), Msg(), Login("nobody", "x"), Msg(), Login("demo", "wrong"), Msg(),
                          Login("blocked", "blocked123"), Msg(), PressEnter("demo", "demo123"), Msg())
        Assert.Equal({"Please enter user name", "Please enter password", "No Balance. Please buy SMS credits from SelvaLia.com",
                      "Invalid User Name", "Invalid Password", "Your account has been blocked", "Logged in successfully"}, shown)
        ' There are seven attempts but only five requests, so two of them are turned away before
        ' anything reaches the gateway.
        Assert.Equal(5, Gateway.Requests.Count - posts)
        Assert.True(Button("Send Sms", "Tool Bar").Enabled)
        Assert.True(Button("Get Credits Balance", "Tool Bar").Enabled)
        Assert.True(Button("Logout").Enabled)
        Assert.False(Button("Login").Enabled)
    End Sub

    <Fact>
    Public Sub LogoutClearsTheLoginSoTheNextCallAsksAgain()
        SignIn()
        Assert.Equal({"Logged out successfully"}, Drive(AddressOf Button("Logout").PerformClick, Msg()))
        Assert.True(Button("Login").Enabled)
        Assert.False(Button("Logout").Enabled)
        Dim posts As Integer = Gateway.Requests.Count
        ' Drive fails if the login window never opens, so this shows that the next call asks
        ' again; cancelling it must post nothing.
        Drive(AddressOf Button("Get Credits Balance").PerformClick, Answering("FrmLogin", Sub(f) Click(f, "cmdCancel")))
        Assert.Equal(posts, Gateway.Requests.Count)
    End Sub

    <Fact>
    Public Sub CreditsBalanceLogsInFirstAndShowsTheGatewaysCount()
        If Button("Logout").Enabled Then Drive(AddressOf Button("Logout").PerformClick, Msg())
        ' When nobody is logged in, the balance button opens the login first, so two notices
        ' follow: the login's, then the balance read from the gateway's account.
        Dim shown = Drive(AddressOf Button("Get Credits Balance").PerformClick, Login("demo", "demo123"), Msg(), Msg())
        Assert.Equal({"Logged in successfully", "Your credit balance is " & Gateway.Accounts("demo").Credits}, shown)
        Assert.True(Button("Logout").Enabled)
    End Sub

    <Fact>
    Public Sub ModesOfSubmissionAreDownloadedIntoTheSetting()
        Assert.Equal({"Mode of submissions has been downloaded"}, Drive(AddressOf Button("Get Mode Submissions").PerformClick, Msg()))
        ' The downloaded modes are kept in the application setting that GetSetting reads back, and
        ' they must match the gateway's list exactly.
        Assert.Equal(SmsGateway.Modes, GetSetting("SelvaLiaExcel", "STARTUP", "MODES", ""))
    End Sub

    <Fact>
    Public Sub ProxySettingsShowTheStoredValuesAndTheNextCallGoesThroughTheSavedOnes()
        Button("Proxy Settings", "Tool Bar").PerformClick()
        Dim f As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "FrmProxySettings")
        ' These values come from SetProxy in the ExcelTest constructor, which points the proxy at
        ' the gateway before each test.
        Assert.True(CType(Control(f, "chkUseProxy"), CheckBox).Checked)
        Assert.Equal({"127.0.0.1", CStr(GatewayPort)}, {Control(f, "txtProxyName").Text, Control(f, "txtProxyPort").Text})
        ' FreePort gives a port that had no listener when it was probed, so calls through the
        ' saved proxy fail to connect.
        Control(f, "txtProxyPort").Text = CStr(FreePort())
        Control(f, "txtProxyUserName").Text = "proxyuser"
        Click(f, "cmdSave")
        Assert.Equal("proxyuser", GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserName", ""))
        If Button("Logout").Enabled Then Drive(AddressOf Button("Logout").PerformClick, Msg())
        ' After the connection notice the login window is shown again and is cancelled; the next
        ' test's constructor puts the proxy back on the gateway.
        Dim shown = Drive(AddressOf Button("Login").PerformClick, Login("demo", "demo123"), Msg(), Answering("FrmLogin", Sub(x) Click(x, "cmdCancel")))
        Assert.Equal({"Unable to connect!!! Please Check Your Internet Connection or Proxy Settings"}, shown)
        Assert.False(Button("Logout").Enabled)
    End Sub

    <Fact>
    Public Sub InteractiveDemoHandsItsAddressToExplorer()
        Dim log As String = IO.Path.Combine(IO.Path.GetTempPath(), "explorer.log")
        IO.File.Delete(log)
        ' The stubs folder goes ahead of PATH, joined with ':', so a program placed there is found
        ' before any other of the same name when the button starts it.
        Environment.SetEnvironmentVariable("PATH", IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs")) & ":" & Environment.GetEnvironmentVariable("PATH"))
        Button("Interactive Demo").PerformClick()
        Dim waited As Stopwatch = Stopwatch.StartNew()
        ' Polls every 100 ms for up to 10 seconds; if the log never appears, ReadAllText below
        ' throws and the test fails.
        Do Until IO.File.Exists(log) OrElse waited.ElapsedMilliseconds > 10000
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal("explorer: http://www.sms-gateway.example/Excel_Demos/excel-demo.swf", IO.File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub RibbonXmlIsTheEmbeddedResource()
        Dim xml As String = New DralaRix.Ribbon().GetCustomUI("Microsoft.Excel.Workbook")
        Assert.Contains("onLoad=""Ribbon_Load""", xml)
    End Sub
End Class
