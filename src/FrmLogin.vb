' Collects a user name and password, posts them URL-encoded to a login-check page through
' ClsPostInfo, and turns the short reply code into a message box. On success the trimmed
' credentials go into shared globals, IsUserLoggedIn is set and the form is disposed. The globals
' are cleared before every reply is read, so any other outcome leaves the user logged out.
' Pressing Enter in the password box runs the same login path.
Imports System.Web

Public Class FrmLogin

    Private Sub cmdLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLogin.Click

        ' Server and port come from the shared globals gstrServer and gintPort, with the port
        ' passed as a string.
        Dim objClsPostInfo As ClsPostInfo = New ClsPostInfo(gstrServer, CStr(gintPort))

        Dim strReturnValue As String, strArg As String, strMsg As String

        Try

            ' Input made only of spaces counts as empty, and the box is cleared so the user starts
            ' again.
            If Trim(txtUsername.Text) = "" Then
                txtUsername.Text = ""
                txtUsername.Focus()
                MsgBox("Please enter user name", MsgBoxStyle.Information, "SelvaLia.com")
                Exit Sub
            End If

            If Trim(txtPasswd.Text) = "" Then
                txtPasswd.Text = ""
                txtPasswd.Focus()
                MsgBox("Please enter password", MsgBoxStyle.Information, "SelvaLia.com")
                Exit Sub
            End If

            ' Trimmed values are URL-encoded so characters such as & or = in them cannot split the
            ' form body.
            strArg = "user=" & HttpUtility.UrlEncode(Trim(txtUsername.Text))
            strArg = strArg & "&passwd=" & HttpUtility.UrlEncode(Trim(txtPasswd.Text))

            Me.Cursor = Cursors.WaitCursor
            strReturnValue = objClsPostInfo.PostInfo("SMS_Excel_1/LoginCheck.asp", strArg)

            ' Resetting here means an unrecognised or error reply cannot leave earlier credentials
            ' in place.
            gstrSMSUserName = ""
            gstrSMSPasswd = ""
            IsUserLoggedIn = False

            Select Case strReturnValue
                Case "000"
                    strMsg = "Logged in successfully"
                    gstrSMSUserName = Trim(txtUsername.Text)
                    gstrSMSPasswd = Trim(txtPasswd.Text)
                    IsUserLoggedIn = True
                Case "001"
                    strMsg = "No Balance. Please buy SMS credits from SelvaLia.com"
                Case "002"
                    strMsg = "Invalid User Name"
                    txtUsername.Focus()
                    txtUsername.SelectionStart = 0
                    txtUsername.SelectionLength = Len(txtUsername.Text)
                Case "003"
                    strMsg = "Invalid Password"
                    txtPasswd.Focus()
                    txtPasswd.SelectionStart = 0
                    txtPasswd.SelectionLength = Len(txtPasswd.Text)
                Case "0110"
                    strMsg = "Your account has been blocked"
                Case "<ERROR>"
                    strMsg = "Error occured while Logging to SelvaLia.com"
                Case Else
                    ' Any other reply is shown word for word unless it contains "Unable to
                    ' connect".
                    If InStr(strReturnValue, "Unable to connect") <> 0 Then
                        strMsg = "Unable to connect!!! Please Check Your Internet Connection or Proxy Settings"
                    Else
                        strMsg = strReturnValue
                    End If
            End Select
            Me.Cursor = Cursors.Default
            MsgBox(strMsg, MsgBoxStyle.Information, "SelvaLia.com")

            ' Success is detected by the message text, so rewording the success message would stop
            ' the form from closing.
            If strMsg = "Logged in successfully" Then
                Me.Dispose()
            End If

        Catch ex As Exception
            ' The cursor is reset first so an exception does not leave the wait cursor showing.
            Me.Cursor = Cursors.Default
            MsgBox(Err.Description, MsgBoxStyle.Critical, "SelvaLia.com")
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Dispose()
    End Sub

    Private Sub txtPasswd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPasswd.KeyPress
        ' Enter is turned into a Tab, the keystroke is suppressed, and login runs directly as if
        ' the button had been clicked.
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send("{TAB}")
            e.Handled = True

            cmdLogin_Click(Me, System.EventArgs.Empty)

        End If
    End Sub

End Class
