Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Office.Tools.Ribbon

''' <summary>
''' The add-in loaded once in the Excel stand-in, as Excel loads it once a process, with the gateway
''' stand-in on a free port of 127.0.0.1; and a way to answer, in turn, the windows that a click opens.
''' </summary>
Public Module Screen
    Public ReadOnly Host As ExcelHost
    Public ReadOnly Gateway As SmsGateway
    Public ReadOnly GatewayPort As Integer = FreePort()

    Sub New()
        DeleteSettings()
        Host = New ExcelHost(Nothing)
        Host.LoadAddIn(GetType(DralaRix.ThisAddIn).Assembly.Location)
        Gateway = New SmsGateway(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.csv"))
        Gateway.Start(GatewayPort)
    End Sub

    Public Sub DeleteSettings()
        Try
            DeleteSetting("SelvaLiaExcel")
        Catch ex As ArgumentException
        End Try
    End Sub

    Public Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>Closes every window but Excel's and opens no workbook.</summary>
    Public Sub Reset()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Host.Application.ActiveWorkbook = Nothing
    End Sub

    ''' <summary>Opens a workbook whose first sheet is read from these CSV lines, as the stand-in does.</summary>
    Public Sub OpenSheet(ByVal ParamArray lines() As String)
        Dim csv As String = Path.GetTempFileName()
        File.WriteAllLines(csv, lines)
        Host.Application.ActiveWorkbook = New ExcelHost(csv).Application.ActiveWorkbook
    End Sub

    Public Function Cell(ByVal address As String) As Object
        Return Host.Application.ActiveSheet.Range(address).Value
    End Function

    Public Function Button(ByVal label As String, Optional ByVal group As String = "Menu Bar") As RibbonButton
        For Each g As RibbonGroup In Host.Ribbons(0).Tabs(0).Groups
            If g.Label = group Then Return Find(g.Items, label)
        Next
        Return Nothing
    End Function

    Private Function Find(ByVal items As List(Of RibbonControl), ByVal label As String) As RibbonButton
        For Each item As RibbonControl In items
            If TypeOf item Is RibbonButton AndAlso item.Label = label Then Return CType(item, RibbonButton)
            Dim inner As RibbonButton = Find(item.Items, label)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Public Function Control(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True).Single()
    End Function

    Public Sub Click(ByVal f As Form, ByVal name As String)
        CType(Control(f, name), Button).PerformClick()
    End Sub

    Public Class Answer
        Public FormType As String
        Public Act As Action(Of Form)
    End Class

    Public Function Answering(ByVal formType As String, ByVal act As Action(Of Form)) As Answer
        Return New Answer With {.FormType = formType, .Act = act}
    End Function

    ''' <summary>Answers a message box with the button of this text.</summary>
    Public Function Msg(Optional ByVal buttonText As String = "OK") As Answer
        Return Answering("MessageBoxForm", Sub(f) f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = buttonText).PerformClick())
    End Function

    Public Function Login(ByVal user As String, ByVal password As String) As Answer
        Return Answering("FrmLogin", Sub(f)
                                      Control(f, "txtUsername").Text = user
                                      Control(f, "txtPasswd").Text = password
                                      Click(f, "cmdLogin")
                                  End Sub)
    End Function

    Public Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>
    ''' Runs the action (a click) and answers each window it opens, in turn, with the next answer. A
    ''' modal window that no answer is waiting for is recorded as "unexpected" and closed. Returns the
    ''' texts of the message boxes shown.
    ''' </summary>
    Public Function Drive(ByVal action As Action, ByVal ParamArray answers() As Answer) As List(Of String)
        Dim pending As New Queue(Of Answer)(answers)
        Dim shown As New List(Of String)
        Dim idle As Stopwatch = Stopwatch.StartNew()
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                    If Not f.Visible Then Continue For
                    If pending.Count > 0 AndAlso f.GetType().Name = pending.Peek().FormType Then
                        idle.Restart()
                        If f.GetType().Name = "MessageBoxForm" Then shown.Add(MessageText(f))
                        ' Posted, so that this tick ends first: ticks don't nest, and the act may open a modal window.
                        Dim act As Action(Of Form) = pending.Dequeue().Act
                        f.BeginInvoke(New MethodInvoker(Sub() act(f)))
                        Return
                    ElseIf f.Modal AndAlso (pending.Count = 0 OrElse idle.ElapsedMilliseconds > 5000) Then
                        idle.Restart()
                        shown.Add("unexpected " & f.GetType().Name & ": " & If(f.GetType().Name = "MessageBoxForm", MessageText(f), f.Text))
                        f.Close()
                        Return
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        If pending.Count > 0 Then Throw New Xunit.Sdk.XunitException("not reached: " & pending.Peek().FormType & "; shown: " & String.Join(" | ", shown))
        Return shown
    End Function

    ''' <summary>Logs in through the ribbon's Login button, after a logout when someone is logged in.</summary>
    Public Sub SignIn(Optional ByVal user As String = "demo", Optional ByVal password As String = "demo123")
        If Button("Logout").Enabled Then Drive(AddressOf Button("Logout").PerformClick, Msg())
        Drive(AddressOf Button("Login").PerformClick, Login(user, password), Msg())
    End Sub

    ''' <summary>Points Proxy Settings at this port of 127.0.0.1 through the form, as a user does.</summary>
    Public Sub SetProxy(ByVal port As Integer)
        Button("Proxy Settings").PerformClick()
        Dim f As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "FrmProxySettings")
        CType(Control(f, "chkUseProxy"), CheckBox).Checked = True
        Control(f, "txtProxyName").Text = "127.0.0.1"
        Control(f, "txtProxyPort").Text = CStr(port)
        Click(f, "cmdSave")
    End Sub
End Module

''' <summary>Each test starts with no window open but Excel's, no workbook, and the proxy at the gateway.</summary>
Public MustInherit Class ExcelTest
    Protected Sub New()
        Reset()
        SetProxy(GatewayPort)
    End Sub
End Class
