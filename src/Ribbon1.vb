' Ribbon handlers that gate the SMS tools behind a login kept in shared state (IsUserLoggedIn,
' gstrSMSUserName, gstrSMSPasswd), which the modal FrmLogin sets and the logout button clears. The
' send and delivery-report forms get the Excel application through ExcelObj and need an active
' workbook. The balance and modes requests post to the server through ClsPostInfo, accept only
' replies wrapped in a fixed marker tag, and strip that tag before use. Every handler turns an
' exception into a message box with its text instead of letting it reach Excel.
Imports Microsoft.Office.Tools.Ribbon

Public Class Ribbon1

    ''' <summary>
    ''' Only the menu login button starts enabled; the toolbar actions stay greyed until a login
    ''' succeeds in btnMbLogin_Click or btnMbGetBalance_Click.
    ''' </summary>
    Private Sub Ribbon1_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        btnTbSendSms.Enabled = False
        btnTbDr.Enabled = False
        btnTbGetBalance.Enabled = False
        btnTbModeSubmit.Enabled = False
        btnMbLogin.Enabled = True
        btnMbLogout.Enabled = False
    End Sub

    Private Sub btnMbLogin_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbLogin.Click
        Dim frmL As New FrmLogin
        Try
            ' ShowDialog blocks until the login form closes, so IsUserLoggedIn is read only after
            ' the form could set it; a cancelled login leaves every button unchanged.
            frmL.ShowDialog()
            frmL.Dispose()

            If IsUserLoggedIn Then
                btnTbSendSms.Enabled = True
                btnTbDr.Enabled = True
                btnTbGetBalance.Enabled = True
                btnTbModeSubmit.Enabled = True

                btnMbLogin.Enabled = False
                btnMbLogout.Enabled = True
            End If
        Catch ex As Exception
            frmL.Dispose()
            MsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub btnMbSendSms_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbSendSms.Click, btnTbSendSms.Click
        ' frmSendSMS lives outside this method and is reused across clicks; a disposed one is
        ' replaced, and an open one is only brought to front, so a single send window exists at a
        ' time.
        If frmSendSMS.IsDisposed Then frmSendSMS = New FrmSendSMS()

        If frmSendSMS.Created Then
            frmSendSMS.BringToFront()
            Exit Sub
        End If

        ' A login made here lets the send form open but does not enable the toolbar buttons,
        ' unlike the login and balance handlers.
        If Not IsUserLoggedIn Then
            Dim frmL As New FrmLogin
            frmL.ShowDialog()
            If Not IsUserLoggedIn Then Exit Sub
        End If

        Try
            If oApp.ActiveWorkbook Is Nothing Then
                MsgBox("Work book does not exit. Please check", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If

            ' The form is modeless, so this handler returns while it stays open; it receives the
            ' Excel application right after being shown.
            frmSendSMS.Show()
            frmSendSMS.ExcelObj(oApp)

        Catch ex As Exception
            frmSendSMS.Dispose()
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnMbDr_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbDr.Click, btnTbDr.Click

        ' A fresh modal form each click; ExcelObj is called before ShowDialog so the form already
        ' holds the application when it appears.
        Dim frmDR As New FrmDR

        Try
            If oApp.ActiveWorkbook Is Nothing Then
                MsgBox("Work book does not exit. Please check", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If

            frmDR.ExcelObj(oApp)

            frmDR.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnMbGetBalance_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbGetBalance.Click, btnTbGetBalance.Click
        Dim frmL As New FrmLogin
        ' Built before the Try from the global server and port, so a failure here is not caught by
        ' this handler.
        Dim oGPI As New ClsPostInfo(gstrServer, gintPort)

        Try
            ' Prompts only when no one is logged in; an already logged-in user goes straight to
            ' the request.
            If Not IsUserLoggedIn Then frmL.ShowDialog()
            frmL.Dispose()

            ' A login here enables the toolbar buttons, as a plain login does.
            If IsUserLoggedIn Then
                btnTbSendSms.Enabled = True
                btnTbDr.Enabled = True
                btnTbModeSubmit.Enabled = True
                btnTbGetBalance.Enabled = True

                btnMbLogin.Enabled = False
                btnMbLogout.Enabled = True
            Else
                Exit Sub
            End If

            Dim strP As String

            ' Both are URL-encoded, so an "&" or "=" in them can't split the form fields.
            strP = "user=" & System.Web.HttpUtility.UrlEncode(Trim(gstrSMSUserName))

            strP = strP & "&passwd=" & System.Web.HttpUtility.UrlEncode(Trim(gstrSMSPasswd))

            Dim resp As String

            resp = oGPI.PostInfo("SMS_Excel_1/Get_Balance.asp", strP)

            ' Rejected unless the reply both starts with <SELVALIA> and ends with </SELVALIA>.
            If Not (Mid(resp, 1, Len("<SELVALIA>")) = "<SELVALIA>") Or Not (Right(resp, Len("</SELVALIA>")) = "</SELVALIA>") Then
                MsgBox("Error occured while retrieving SMS balance credits", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If

            ' Replace removes every occurrence of each marker, not just the outer pair, so
            ' "<SELVALIA>250</SELVALIA>" shows as "250".
            resp = Replace(resp, "<SELVALIA>", "")
            resp = Replace(resp, "</SELVALIA>", "")

            MsgBox("Your credit balance is " & resp, MsgBoxStyle.Information, "SelvaLia.com")

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub btnMbModeSubmit_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbModeSubmit.Click, btnTbModeSubmit.Click

        Dim oGPI As New ClsPostInfo(gstrServer, gintPort)

        Try
            Dim resp As String

            ' Sends an empty body with no credentials, and this handler neither checks nor
            ' requires a login.
            resp = oGPI.PostInfo("SMS_Excel_1/Get_Modes.asp", "")

            If Not (Mid(resp, 1, Len("<SELVALIA>")) = "<SELVALIA>") Or Not (Right(resp, Len("</SELVALIA>")) = "</SELVALIA>") Then
                MsgBox("Error occured while retrieving mode of submissions", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If

            resp = Replace(resp, "<SELVALIA>", "")
            resp = Replace(resp, "</SELVALIA>", "")

            ' Overwrites any previously stored modes under the SelvaLiaExcel / STARTUP / MODES
            ' setting for the current Windows user.
            SaveSetting("SelvaLiaExcel", "STARTUP", "MODES", resp)

            MsgBox("Mode of submissions has been downloaded", MsgBoxStyle.Information, "SelvaLia.com")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnMbProxySet_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbProxySet.Click, btnTbProxySet.Click
        ' Modeless and created anew each click, so several proxy windows can be open together.
        Dim frmProxy As New FrmProxySettings

        Try
            frmProxy.Show()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub btnMbIDemo_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbIDemo.Click
        ' The address is passed to explorer, which opens it with the default handler for that
        ' link.
        Shell("explorer http://www.sms-gateway.example/Excel_Demos/excel-demo.swf", AppWinStyle.NormalFocus)
    End Sub

    Private Sub btnMbLogout_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles btnMbLogout.Click
        Try
            ' Clearing the credentials and flag makes the next send or balance request prompt for
            ' login again; only the two menu login buttons are toggled here.
            gstrSMSUserName = ""
            gstrSMSPasswd = ""
            IsUserLoggedIn = False
            btnMbLogin.Enabled = True
            btnMbLogout.Enabled = False
            MsgBox("Logged out successfully")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    Private Sub btnMbScheduler_Click(sender As Object, e As RibbonControlEventArgs) Handles btnMbScheduler.Click
        ' A new modeless scheduler window is created on each click.
        Dim frmSched As New frmScheduler

        Try
            frmSched.Show()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

End Class
