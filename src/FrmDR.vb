Imports System.Web

''' <summary>
''' Gets the user's delivery report from the gateway and writes it into a new sheet of the active
''' workbook: a header row, then one row per message.
''' </summary>
Public Class FrmDR
    ''' <summary>
    ''' Set only by ExcelObj, so the caller must pass Excel's Application in before Get Report is
    ''' clicked; while it is Nothing, adding the sheet throws and the catch in cmdGetReport_Click
    ''' shows the exception.
    ''' </summary>
    Dim oApp As Microsoft.Office.Interop.Excel.Application

    Public Function ExcelObj(ByVal objoApp As Microsoft.Office.Interop.Excel.Application) As Boolean
        oApp = objoApp
        Return True
    End Function

    Private Sub FrmDR_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The login dialog is modal, so this form shows only after the dialog closes; if the user
        ' is still not logged in, Get Report does nothing.
        If IsUserLoggedIn = False Then
            Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
            FrmlngnObj.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' The reply is wrapped in &lt;SELVALIA&gt;...&lt;/SELVALIA&gt;; its records are joined by Chr(127) and
    ''' their fields (mobile number, message, sender ID, status, time) by Chr(2).
    ''' </summary>
    Private Sub cmdGetReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGetReport.Click
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim strMsg As String
        Try
            If Not IsUserLoggedIn Then Exit Sub

            Dim strP As String = "user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
            strP = strP & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
            ' The wait cursor is reset right after the post; if anything throws before that, the
            ' catch resets it.
            Me.Cursor = Cursors.WaitCursor
            Dim resp As String = objClsPostInfo.PostInfo("SMS_Excel_1/Get_DeliveryReport.asp", strP)
            Me.Cursor = Cursors.Default

            ' The gateway answers an error with a bare code; any other reply without the SELVALIA
            ' wrapper, including the "Unable to connect" text from ClsPostInfo, gets the generic
            ' error.
            Select Case resp
                Case "001"
                    strMsg = "No Balance. Please buy SMS credits from SelvaLia.com"
                Case "002"
                    strMsg = "Invalid User Name"
                Case "003"
                    strMsg = "Invalid Password"
                Case "0110"
                    strMsg = "Your account has been blocked"
                Case Else
                    If resp.StartsWith("<SELVALIA>") And resp.EndsWith("</SELVALIA>") Then
                        strMsg = ""
                    Else
                        strMsg = "Error occured while retrieving delivery report"
                    End If
            End Select
            If strMsg <> "" Then
                MsgBox(strMsg, MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If

            ' An empty wrapper leaves resp empty, so only the header row is written and the count
            ' shown is 0.
            resp = Replace(Replace(resp, "<SELVALIA>", ""), "</SELVALIA>", "")
            Dim oSheet As Object = oApp.ActiveWorkbook.Worksheets.Add()
            oSheet.Name = "Delivery Report"
            Dim aryHeader() As String = {"Mobile Number", "Message", "Sender ID", "Status", "Time"}
            Dim intCol As Integer
            For intCol = 0 To aryHeader.Length - 1
                ' Chr(65 + intCol) gives the column letters A to E for the five headers.
                oSheet.Range(Chr(65 + intCol) & "1").Value = aryHeader(intCol)
            Next

            Dim intRow As Integer = 1
            If resp <> "" Then
                ' Row 1 holds the headers, so the first record goes to row 2; two records joined
                ' by Chr(127) fill rows 2 and 3 and leave intRow at 3.
                For Each strRecord As String In Split(resp, Chr(127))
                    intRow = intRow + 1
                    Dim aryFields() As String = Split(strRecord, Chr(2))
                    ' Fields past the fifth are dropped, and a record with fewer fields leaves its
                    ' last cells empty.
                    For intCol = 0 To Math.Min(aryFields.Length, aryHeader.Length) - 1
                        oSheet.Range(Chr(65 + intCol) & intRow).Value = aryFields(intCol)
                    Next
                Next
            End If

            MsgBox(intRow - 1 & " delivery report(s) written to the sheet '" & oSheet.Name & "'", MsgBoxStyle.Information, "SelvaLia.com")
            ' The form closes only after a successful write; on an error it stays open.
            Me.Dispose()
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Dispose()
    End Sub

End Class
