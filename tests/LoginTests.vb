Imports Xunit

Public Class LoginTests
    Inherits ExcelTest

    <Fact>
    Public Sub LoginThroughTheProxyEnablesTheToolbarAndLogout()
        Dim shown = Drive(AddressOf Button("Login").PerformClick, Login("demo", "demo123"), Msg())
        Assert.Equal({"Logged in successfully"}, shown)
        Assert.True(Button("Send Sms", "Tool Bar").Enabled)
        Assert.True(Button("Logout").Enabled)
        Assert.False(Button("Login").Enabled)
        Assert.Equal("LoginCheck.asp", Gateway.Requests.Last().Key)
    End Sub

    <Fact>
    Public Sub GatewayDownGivesUnableToConnectAndStaysLoggedOut()
        SignIn()
        Drive(AddressOf Button("Logout").PerformClick, Msg())
        SetProxy(FreePort())
        Dim shown = Drive(AddressOf Button("Login").PerformClick, Login("demo", "demo123"), Msg(),
                          Answering("FrmLogin", Sub(f) Click(f, "cmdCancel")))
        Assert.Equal({"Unable to connect!!! Please Check Your Internet Connection or Proxy Settings"}, shown)
        Assert.True(Button("Login").Enabled)
        Assert.False(Button("Logout").Enabled)
    End Sub
End Class
