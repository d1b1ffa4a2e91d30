''' <summary>
''' Shows and saves the five ProxySettings values that GetProxySettings reads; ProxyType 1 uses the
''' proxy, 0 connects directly.
''' </summary>
Public Class FrmProxySettings

    Private Sub FrmProxySettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Prefixing "0" makes Val read a missing or empty setting as 0 and "1" as 1 ("01"), so the
        ' box is checked only when ProxyType is 1.
        chkUseProxy.Checked = Val("0" & GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyType", 0)) = 1
        txtProxyName.Text = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyName", "")
        txtProxyPort.Text = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyPort", "")
        txtProxyUserName.Text = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserName", "")
        txtProxyUserPWD.Text = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserPWD", "")
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            ' Writes "1" or "0" to match how Load reads ProxyType back.
            SaveSetting("SelvaLiaExcel", "ProxySettings", "ProxyType", If(chkUseProxy.Checked, "1", "0"))
            SaveSetting("SelvaLiaExcel", "ProxySettings", "ProxyName", Trim(txtProxyName.Text))
            SaveSetting("SelvaLiaExcel", "ProxySettings", "ProxyPort", Trim(txtProxyPort.Text))
            SaveSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserName", Trim(txtProxyUserName.Text))
            ' The password is stored as typed, unlike the trimmed fields above.
            SaveSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserPWD", txtProxyUserPWD.Text)

            ' The next request goes through the values just saved.
            GetProxySettings()
            ' Reached only when every save succeeded; an exception leaves the form open with the
            ' message shown.
            Me.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Dispose()
    End Sub

End Class
