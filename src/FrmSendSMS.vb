Imports System.Web

''' <summary>
''' Holds the Excel application used by every sending method and by the column-selection handlers.
''' ExcelObj must set it before the form sends anything, because the active workbook and sheet are
''' always read through it.
''' </summary>
Public Class FrmSendSMS
    Dim oApp As Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' Holds the template texts received from the server, stored at the same indexes as the names
    ''' in combo_display_MsgNames. Selecting, saving and deleting a template all depend on the two
    ''' staying aligned, so any change to one must be made to the other at the same index.
    ''' </summary>
    Dim msg_Text_Template() As String = Nothing
    ''' <summary>
    ''' Holds the scheduler title, captured by cmdSend_Click only when scheduling is on. Both send
    ''' methods remove a leading Chr(127) from it before posting.
    ''' </summary>
    Dim strSchedulerNames As String
    ''' <summary>
    ''' Holds the number of minutes from now until the chosen schedule time. cmdSend_Click stores it
    ''' as text, and the send methods post it unencoded after removing any leading comma.
    ''' </summary>
    Dim ScheduledAfterMinutes As String

    ''' <summary>
    ''' Stores the supplied Excel application for all later calls and returns True in every case.
    ''' </summary>
    Public Function ExcelObj(ByVal objoApp As Microsoft.Office.Interop.Excel.Application) As Boolean
        oApp = objoApp
        Return True
    End Function

    ''' <summary>
    ''' Reads the chosen rows of the active sheet and fills each #column# placeholder from the
    ''' current row. It checks lengths, can show a preview, and finally posts one request carrying
    ''' the template, all numbers and the per-row cell values. It returns True after posting, after
    ''' reporting zero messages, or after handing off to SendUnicodeSMS. It returns False from the
    ''' Catch, and validation exits leave the default False.
    ''' </summary>
    Public Function SendSMS() As Boolean
        Dim i As Integer
        Dim blnIsLongSMS As Boolean
        Dim longStartRow As Long
        Dim longEndRow As Long
        Dim strResponse As String
        Dim dblCntr As Integer
        Dim intCntr As Integer
        Dim strMsg As String
        Dim bytCntr As Byte
        Dim intCntr1 As Long
        ' Builds the poster from the shared server and port values. Each request below goes
        ' through PostInfo with a relative page path and a form-encoded body, and the reply text
        ' drives the result message.
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim objfrmDisplay As New FrmDisplay
        ' Holds the type-of-service value posted as tos. It stays "N" unless the flash box is
        ' ticked, in which case "FLASH" is sent.
        Dim strTOS As String = "N"
        Dim strSenderid As String = Nothing
        Dim intNewRecord As Integer = 0
        ' Turns False once the user agrees to send a non-Latin message as plain text, so the
        ' language prompt is not shown again for later rows.
        Dim blnLang As Boolean = True
        Dim Msg_Text As String
        Dim displymsg As String
        ' Collects the per-row cell data posted as MMCellData. Each column name and its value are
        ' separated by Chr(1), pairs within a row are separated by Chr(2), and each row ends with
        ' Chr(127).
        Dim Mobil_String As New System.Text.StringBuilder("")
        Dim aryCells() As String = Nothing
        Dim MsgData As String = ""
        ' Builds the comma-joined list of mobile numbers from accepted rows, posted as
        ' mobilenumber. Its entry count also chooses between the regular page and the bulk page.
        Dim MobilNumbrStrng_Time As New System.Text.StringBuilder("")
        Dim MobileString As String
        Dim CellName As String
        Dim Str_Msg As String
        Dim column_Star As String = ""
        Dim ValRanges() As Long = Nothing
        Try
            ' Shows the login dialog when there is no session. If the user is still not logged in
            ' afterwards, the whole body is skipped and the default False is returned.
            If IsUserLoggedIn = False Then
                Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
                FrmlngnObj.ShowDialog()
            End If
            If IsUserLoggedIn Then

                ' Initialize Variables
                blnIsLongSMS = False
                longStartRow = 0
                longEndRow = 0

                ' Check whether flash check box is checked.
                If FlashCheckBox.Checked = True Then
                    strTOS = "FLASH"
                End If

                ' In range mode, start and end come from the two text boxes. In list mode, text
                ' such as "2-4,7" is expanded by Get_ExcelRows into 2,3,4,7, and the first and
                ' last entries become the start and end rows.
                If optRowRange.Checked = True Then

                    longStartRow = CLng(txtStartRow.Text)
                    longEndRow = Val(txtEndRow.Text)
                ElseIf optRows.Checked = True Then
                    ValRanges = Get_ExcelRows(Trim(txtRows.Text))
                    longStartRow = ValRanges(0)
                    longEndRow = ValRanges(UBound(ValRanges))
                    ' Get_ExcelRows returns a single 0 when any entry fails to parse, so a start
                    ' row of 0 means the list text was malformed.
                    If longStartRow = 0 Then
                        txtRows.Focus()
                        MsgBox("Invalid format in row range of rows", MsgBoxStyle.Critical, "SelvaLia.com")
                        Exit Function
                    End If
                End If

                With oApp
                    If .ActiveSheet Is Nothing Then
                        Exit Function
                    End If
                End With


                Msg_Text = txtMsg1.Text
                ' Reduces Windows line breaks to a bare line feed before any length counting, so
                ' each break counts as one character.
                Msg_Text = Msg_Text.Replace(vbCrLf, vbLf)
                ' IsUnicode_Cnt counts characters whose code is above 255. A template of more than
                ' five characters with two or more such characters is offered to SendUnicodeSMS,
                ' which rereads all form state and does the entire send itself. Cancel ends
                ' without sending.
                If Len(Msg_Text) > 5 And IsUnicode_Cnt(Msg_Text) > 1 Then
                    If MessageBox.Show("Message is considering language SMS Send Anyway", "Language Sms", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                        SendUnicodeSMS()
                        SendSMS = True
                        Exit Function
                    Else
                        Exit Function
                    End If
                End If


                ' Check Whether Mobile Numbers Column Is Specified 
                MobileString = Trim(cmbMobileNumbersCell.Text)
                If MobileString = "" Then
                    MsgBox("Invalid format at first row", MsgBoxStyle.Critical, "SelvaLia.com")
                    Exit Function
                End If


                ' Ok Continue Sending Messages From Excel Sheet To High Level
                Dim n As Integer = 0
                dblCntr = 1
                intCntr1 = 1
                Me.Cursor = Cursors.WaitCursor

                ' Get cell names from the message for searching the value
                Do
                    dblCntr = InStr(dblCntr, Msg_Text, "#")
                    If dblCntr = 0 Then Exit Do
                    intCntr = InStr(dblCntr + 1, Msg_Text, "#")
                    If intCntr = 0 Then Exit Do

                    ReDim Preserve aryCells(n)
                    aryCells(n) = Mid(Msg_Text, dblCntr + 1, intCntr - dblCntr - 1)
                    ' Restarts the search past the closing mark so that mark is never reused as
                    ' the opening mark of the next name.
                    dblCntr = intCntr + 1
                    n += 1

                Loop

                objfrmDisplay.Show()
                objfrmDisplay.Label1.Text = "Please wait - sending SMS messages"
                ' Pumps the message queue a hundred times so the display form can paint before the
                ' long row loop starts.
                For bytCntr = 0 To 99
                    Application.DoEvents()
                Next

                displymsg = ""

                ' n1 counts rows with a numeric mobile cell. It is both the count reported on
                ' success and the index used for the preview arrays.
                Dim n1 As Integer = 0

                ' Each pass handles the current row, then advances by one in range mode or to the
                ' next listed row in list mode. The exits are at the bottom of the loop and inside
                ' the placeholder loop.
                Do

                    objfrmDisplay.Label1.Text = "Please wait - Processing Record No. " & longStartRow

                    Application.DoEvents()

                    ' 1. If present cell contains numeric value then send SMS
                    If IsNumeric(oApp.ActiveSheet.Range(MobileString & longStartRow).Value) Then


                        ' Each row starts again from the untouched template, so values substituted
                        ' for the previous row never carry over.
                        Str_Msg = Msg_Text

                        If n > 0 Then

                            ' After this loop n equals UBound(aryCells)+1, so the n > 0 test above
                            ' stays true for every later row.
                            For n = 0 To UBound(aryCells)
                                ' Ends the whole row loop, not just the placeholder loop, once the
                                ' current row has passed the end row.
                                If longStartRow > longEndRow Then
                                    Exit Do
                                End If
                                CellName = "#" & aryCells(n) & "#"
                                ' Replaces every #name# with the cell in that column on the
                                ' current row. The filled text Str_Msg is used only for the
                                ' language, length and empty checks and for the preview. The
                                ' posted message field carries the unfilled template instead.
                                Str_Msg = Replace(Str_Msg, CellName, oApp.ActiveSheet.Range(aryCells(n) & longStartRow).Value)
                                ' Runs the language check after substitution because cell values
                                ' can bring in non-Latin text the template lacked. OK switches to
                                ' SendUnicodeSMS. Cancel then offers plain sending, and refusing
                                ' that as well aborts with the default False.
                                If IsUnicode_Cnt(Str_Msg) > 5 And blnLang Then

                                    If MessageBox.Show("Message is considering language SMS Send Anyway", "Language Sms", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                                        SendUnicodeSMS()
                                        SendSMS = True
                                        Exit Function
                                    Else
                                        If MessageBox.Show("Message is Sending as English SMS Send AnyWay", "English Sms", MessageBoxButtons.OKCancel, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.OK Then
                                            blnLang = False
                                        Else
                                            Me.Cursor = Cursors.Default
                                            Exit Function
                                        End If
                                    End If
                                End If
                                ' displymsg is empty only before the very first pair, so that pair
                                ' gets no leading Chr(2). intNewRecord=1 marks that a row was just
                                ' closed with Chr(127), so the next row's first pair also starts
                                ' without Chr(2).
                                If displymsg = "" Then
                                    ' Strips separator characters from the cell value so they
                                    ' cannot break the record structure. For example, columns A
                                    ' and C holding x,y on one row and z,w on the next give
                                    ' A{1}x{2}C{1}y{127}A{1}z{2}C{1}w{127}, where {n} stands for
                                    ' Chr(n).
                                    displymsg = aryCells(n) & Chr(1) & Replace(Replace(oApp.ActiveSheet.Range(aryCells(n) & longStartRow).Value, Chr(1), ""), Chr(127), "")

                                    Mobil_String.Append(aryCells(n) & Chr(1) & Replace(Replace(oApp.ActiveSheet.Range(aryCells(n) & longStartRow).Value, Chr(1), ""), Chr(127), ""))
                                ElseIf intNewRecord = 1 Then
                                    Mobil_String.Append(aryCells(n) & Chr(1) & Replace(Replace(Replace(oApp.ActiveSheet.Range(aryCells(n) & longStartRow).Value, Chr(1), ""), Chr(127), ""), Chr(2), ""))
                                    intNewRecord = 0
                                Else
                                    Mobil_String.Append(Chr(2) & aryCells(n) & Chr(1) & Replace(Replace(Replace(oApp.ActiveSheet.Range(aryCells(n) & longStartRow).Value, Chr(1), ""), Chr(127), ""), Chr(2), ""))
                                End If
                            Next

                            ' Closes the current row's record with Chr(127). The last of these is
                            ' trimmed off before posting.
                            If displymsg <> "" Then
                                Mobil_String.Append(Chr(127))
                                intNewRecord = 1
                            End If
                        End If
                        ' Counts the row once, whether or not it has placeholders.
                        n1 += 1

                        If IsNumeric(oApp.ActiveSheet.Range(MobileString & longStartRow).Value) Then
                            If MobilNumbrStrng_Time.ToString() = "" Then
                                MobilNumbrStrng_Time.Append(oApp.ActiveSheet.Range(MobileString & longStartRow).Value)
                            Else
                                MobilNumbrStrng_Time.Append("," & oApp.ActiveSheet.Range(MobileString & longStartRow).Value)
                            End If
                        Else
                            If optRowRange.Checked = True Then
                                If longEndRow = 0 Then
                                    If n = 0 Then
                                        If MobilNumbrStrng_Time.ToString() = "" Then
                                            MsgBox("Invalid mobile number in column of " & MobileString & longStartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                                        End If
                                        Exit Do
                                    End If
                                ElseIf longStartRow > longEndRow Then
                                    Exit Do
                                End If
                            End If
                            objfrmDisplay.Dispose()
                            Me.Cursor = Cursors.Default
                            MsgBox("Invalid mobile number in column of " & MobileString & longStartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                            Exit Function
                        End If

                        ' SplCharacters lists which of the bracket, brace, caret, backslash,
                        ' tilde, euro and bar characters occur in the filled text.
                        ' GetMessageLength then counts each occurrence as two characters, so
                        ' "a{b}" measures 6 instead of 4.
                        strMsg = SplCharacters(Str_Msg, "[,{,^,},\,~,€,|,]")
                        If strMsg <> "" Then
                            i = GetMessageLength(Str_Msg, strMsg)
                        Else
                            ' With none of those characters present, the plain character count is
                            ' the length.
                            i = Str_Msg.Length
                        End If


                        ' Check if the SMS is a Long SMS or ordinary...
                        If i > 160 And blnIsLongSMS = False Then
                            Me.Cursor = Cursors.Default
                            If MsgBox("SMS message contains more than 160 characters for the row(" & longStartRow & ")." & vbCrLf & "Would you like to send more than 160 characters.", MsgBoxStyle.OkCancel, "SelvaLia.com") = MsgBoxResult.Ok Then
                                blnIsLongSMS = True
                                Me.Cursor = Cursors.WaitCursor
                            Else
                                Exit Function
                            End If
                        End If

                        ' Check Whether Long Message Is > 918 If So Display Error Message And Exit
                        If i > 918 Then
                            objfrmDisplay.Dispose()
                            Me.Cursor = Cursors.Default
                            MsgBox("SMS message contains more than 918 characters for the row(" & longStartRow & ")", MsgBoxStyle.Information, "SelvaLia.com")
                            Exit Function
                        End If

                        ' Check Whether SMS Text Is Empty
                        If i <= 0 Then
                            objfrmDisplay.Dispose()
                            Me.Cursor = Cursors.Default
                            MsgBox("SMS message is empty for the row(" & longStartRow & ")", MsgBoxStyle.Information, "SelvaLia.com")
                            Exit Function
                        End If

                        ' Store message for preview
                        If chk_preview_send.Checked = True Then

                            ReDim Preserve msgarray(n1)
                            ReDim Preserve mnoArray(n1)
                            msgarray(n1) = Str_Msg
                            mnoArray(n1) = Replace(Replace(oApp.ActiveSheet.Range(MobileString & longStartRow).Value, ".", ""), "-", "")

                        End If

                    End If

                    ' Increment The Index To Retrieve Data From
                    If optRowRange.Checked Then
                        If longStartRow >= longEndRow Then
                            Exit Do
                        Else
                            longStartRow = longStartRow + 1
                        End If
                    End If
                    If optRows.Checked Then
                        ' The list is exhausted once intCntr1 passes its last index, so every
                        ' listed row, duplicates included, is visited in list order.
                        If intCntr1 > UBound(ValRanges) Then
                            Exit Do
                        End If
                        longStartRow = ValRanges(intCntr1)
                        intCntr1 = intCntr1 + 1
                    End If
                    Application.DoEvents()
                Loop
                aryCells = Nothing

                ' ContinueFromPreview is cleared before the dialog, so only the preview form can
                ' let the send go on. Declining clears the shared arrays and returns the default
                ' False without posting.
                If chk_preview_send.Checked = True Then
                    If n1 > 0 Then
                        ContinueFromPreview = False
                        Dim frmPrevw As New frmPreviewSMS
                        frmPrevw.ShowDialog()
                        If ContinueFromPreview Then

                        Else
                            ValRanges = Nothing
                            msgarray = Nothing
                            mnoArray = Nothing
                            frmPrevw.Dispose()
                            Exit Function
                        End If
                    Else
                        ' Shown when the preview was requested but no row had a numeric mobile
                        ' cell.
                        MsgBox("There Is No Mobile Number In Specified Range.", MsgBoxStyle.Information, "www.selvalia.com")
                        ValRanges = Nothing
                        Exit Function
                    End If
                End If

                ' Releases the preview arrays on every path that reaches posting, whether or not a
                ' preview was shown.
                msgarray = Nothing
                mnoArray = Nothing

                ' Removes the Chr(127) that ends the last row, so the posted data ends with a
                ' value rather than a row terminator.
                If Mobil_String.ToString.Length > 0 Then
                    If Mid(Mobil_String.ToString, Mobil_String.ToString.Length) = Chr(127) Then
                        MsgData = Mid(Mobil_String.ToString, 1, (Mobil_String.ToString.Length - 1))

                    Else
                        MsgData = Mobil_String.ToString
                    End If
                End If
                objfrmDisplay.Label1.Text = "Please wait - Sending SMS Messages "
                Application.DoEvents()

                ' With no accepted number, no request is sent and a zero count is reported as
                ' success.
                If MobilNumbrStrng_Time.ToString <> "" Then        'check whether there is any valid number in given range
                    ' Create the POST string

                    Dim SenderIndex As Integer = Combo_SenderID.SelectedIndex
                    If String.IsNullOrEmpty(SenderIndex.ToString()) Then
                        strSenderid = "SOLNEVAN"
                    End If
                    ' Uses the selected sender ID when there is one, and falls back to a fixed
                    ' default name when nothing is selected.
                    strSenderid = Convert.ToString(Combo_SenderID.SelectedItem)
                    If String.IsNullOrEmpty(strSenderid) Then
                        strSenderid = "SOLNEVAN"
                    End If
                    ' The message field carries the raw template with its #column# marks, not a
                    ' per-row text. The server receives the values for each row separately in
                    ' MMCellData, in the same row order as the numbers.
                    Dim postStr As String = "mobilenumber=" & MobilNumbrStrng_Time.ToString
                    postStr = postStr & "&message=" & HttpUtility.UrlEncode(Msg_Text)
                    postStr = postStr & "&MMCellData=" & HttpUtility.UrlEncode(MsgData)
                    postStr = postStr & "&user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
                    postStr = postStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))

                    postStr = postStr & "&ver=1.0"
                    postStr = postStr & "&sendername=" & HttpUtility.UrlEncode(Trim(strSenderid))
                    postStr = postStr & "&tos=" & strTOS
                    If blnIsLongSMS = True Then
                        postStr = postStr & "&IsConcatSMS=1"
                    Else
                        postStr = postStr & "&IsConcatSMS=0"
                    End If

                    ' Scheduling posts to a separate page, adding the title and minute offset that
                    ' cmdSend_Click prepared, and skips the regular and bulk pages.
                    If chkSetScheduler.Checked = True Then
                        If Mid(strSchedulerNames, 1, 1) = Chr(127) Then
                            strSchedulerNames = Mid(strSchedulerNames, 2, Len(strSchedulerNames) - 1)
                        End If
                        If Mid(ScheduledAfterMinutes, 1, 1) = "," Then
                            ScheduledAfterMinutes = Mid(ScheduledAfterMinutes, 2, Len(ScheduledAfterMinutes) - 1)
                        End If
                        postStr = postStr & "&schedulerName=" & HttpUtility.UrlEncode(strSchedulerNames)
                        postStr = postStr & "&ScheduledAfterMinutes=" & ScheduledAfterMinutes

                        strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveSchedulerData_Excel.aspx", postStr)
                    Else
                        ' Sends up to 1000 numbers to the regular page and more than that to the
                        ' bulk page. The count is the number of comma-separated entries in the
                        ' number list.
                        If MobilNumbrStrng_Time.ToString.Split(",").Length <= 1000 Then
                            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveExcelData_v2.asp", postStr)
                        Else
                            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveBulkSMS.aspx", postStr)

                        End If

                    End If

                    ' Turns known status codes into readable messages and shows any other reply
                    ' text as it stands. The success message reports n1, the number of accepted
                    ' rows.
                    Select Case strResponse
                        Case "000"
                            If chkSetScheduler.Checked = True Then
                                strMsg = n1 & " SMS(s) Scheduled Successfully. Credits will be deducted at the time of sending SMS!!!"
                            Else
                                strMsg = n1 & " SMS Messages Sent"
                            End If
                        Case "001"
                            strMsg = "No Balance. Please buy SMS credits from SelvaLia.com "
                        Case "002"
                            strMsg = "Invalid User Name"
                        Case "003"
                            strMsg = "Invalid Password"
                        Case "0110"
                            strMsg = "Your account has been blocked"
                        Case "<ERROR>"
                            strMsg = "Error occured while sending SMS messages"
                        Case Else
                            strMsg = strResponse
                    End Select
                    objfrmDisplay.Dispose()
                    MsgBox(strMsg, MsgBoxStyle.Information, "SelvaLia.com")
                    SendSMS = True
                Else
                    MsgBox("0 SMS Messages Sent", MsgBoxStyle.Information, "SelvaLia.com")
                    SendSMS = True
                End If

                ValRanges = Nothing
                objfrmDisplay.Dispose()
                Me.Cursor = Cursors.Default

                ' Everything went on smoothly...
                Return True
            End If

        Catch exp As Exception
            ' Shows any exception in full and returns False. Finally disposes the display form on
            ' every path, including the early exits.
            Me.Cursor = Cursors.Default
            MsgBox(exp.ToString)
            Return False
        Finally
            objfrmDisplay.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns each character from the comma-separated SplChars list that occurs in _Msg, followed
    ''' by a comma, with the most recent match first. For example, "a{b}" with the default list
    ''' gives "},{,". An empty result means none occur.
    ''' </summary>
    Public Function SplCharacters(ByVal _Msg As String, ByVal SplChars As String) As String
        Dim s As String = ""
        Try
            For Each ch As String In SplChars.Split(",")
                If _Msg.Contains(ch) Then s = ch & "," & s
            Next
        Catch ex As Exception

        End Try
        Return s
    End Function
    ''' <summary>
    ''' Adds one to the plain length for every occurrence of each listed character, because
    ''' splitting on a character yields one more piece than its number of occurrences. With "},{,"
    ''' and "a{b}" this gives 4 + 1 + 1 = 6.
    ''' </summary>
    Public Function GetMessageLength(ByVal _Msg As String, ByVal SplChars As String) As Integer
        Dim iLen As Integer = 0
        Dim cntr As Integer = 0
        iLen = _Msg.Length
        Try
            For Each ch As String In SplChars.Split(",")
                iLen += _Msg.Split(ch).Length - 1
            Next
        Catch ex As Exception

        End Try
        Return iLen
    End Function


    ' This Function To Send Unicode Excel Numbers
    Public Function SendUnicodeSMS() As Boolean
        ' Walks the rows like SendSMS but sends text as four-digit hexadecimal code units with tos
        ' "OL" and ver=1.2. Per-row cell data is hex-encoded too, and there is no flash and no
        ' concatenation flag. It shows its own result message and returns True after posting or
        ' after reporting zero messages.
        Dim StartRow As Long
        Dim EndRow As Long
        Dim strResponse As String
        Dim strMsg As String
        Dim intCntr As Integer
        Dim dblCntr As Integer
        Dim bytCntr As Byte
        Dim bTripMsg As Boolean
        Dim intCntr1 As Long
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim objfrmDisplay As New FrmDisplay
        ' Fixes tos to "OL" for this path. Flash sending is refused by the check below.
        Dim strTOS As String = "OL"
        Dim strSenderid As String = Nothing
        Dim Msg_Txt As String
        Dim Mobil_String As String = ""
        Dim Msg_Array As String = ""
        Dim aryCells() As String = Nothing
        Dim MsgData As String = ""
        Dim MobilNumbrStrng_Time As String = ""
        Dim lngExcelRows1() As Long = Nothing
        Dim Str_Msg As String
        Dim MobileString As String
        Dim CellName As String
        ' Refuses flash here: the box is cleared and the method returns the default False before
        ' any login or row handling. Otherwise the box is cleared anyway, so the choice never
        ' persists into the next send.
        If FlashCheckBox.Checked = True Then
            MsgBox("Language Flash SMS not supported")
            FlashCheckBox.Checked = False
            Exit Function
        End If
        FlashCheckBox.Checked = False
        Try

            If IsUserLoggedIn = False Then
                Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
                FrmlngnObj.ShowDialog()
            End If


            If IsUserLoggedIn = True Then

                ' Initialize Variables
                bTripMsg = False
                SendUnicodeSMS = False

                ' Check Whether Select Rows
                If optRowRange.Checked = True Then
                    StartRow = CLng(txtStartRow.Text)
                    EndRow = Val(txtEndRow.Text)
                ElseIf optRows.Checked = True Then
                    ' Expands the row list as in SendSMS. A leading 0 means the list text failed
                    ' to parse.
                    lngExcelRows1 = Get_ExcelRows(Trim(txtRows.Text))
                    StartRow = lngExcelRows1(0)
                    EndRow = lngExcelRows1(UBound(lngExcelRows1))
                    If StartRow = 0 Then
                        txtRows.Focus()
                        MsgBox("Invalid format in row range of rows", MsgBoxStyle.Critical, "SelvaLia.com")
                        Exit Function
                    End If
                End If

                ' Before sending message check Whether there Is Any Workbook.ReturnValue
                With oApp
                    If .ActiveSheet Is Nothing Then
                        Exit Function
                    End If
                End With


                Msg_Txt = txtMsg1.Text
                Msg_Txt = Msg_Txt.Replace(vbCrLf, vbLf)
                ' Check Whether Mobile Numbers Column Is Specified 
                MobileString = Trim(cmbMobileNumbersCell.Text)
                If MobileString = "" Then
                    MsgBox("Invalid format at first row", MsgBoxStyle.Critical, "SelvaLia.com")
                    Exit Function
                End If

                ' Ok Continue Sending Messages From Excel Sheet To High Level
                Dim n As Integer = 0
                dblCntr = 1
                intCntr1 = 1
                Me.Cursor = Cursors.WaitCursor

                ' Get cell names from the message for searching the value
                Do
                    dblCntr = InStr(dblCntr, Msg_Txt, "#")
                    If dblCntr = 0 Then Exit Do
                    intCntr = InStr(dblCntr + 1, Msg_Txt, "#")
                    If intCntr = 0 Then Exit Do

                    ReDim Preserve aryCells(n)
                    aryCells(n) = Mid(Msg_Txt, dblCntr + 1, intCntr - dblCntr - 1)
                    dblCntr = intCntr + 1
                    n += 1

                Loop

                objfrmDisplay.Show()
                objfrmDisplay.Label1.Text = "Please wait - sending SMS messages"
                For bytCntr = 0 To 99
                    Application.DoEvents()
                Next

                Dim n1 As Integer = 0

                Do

                    objfrmDisplay.Label1.Text = "Please wait - Processing Record No. " & StartRow
                    Application.DoEvents()

                    ' 1. If present cell contains numeric value then send SMS
                    With oApp.ActiveSheet
                        If IsNumeric(.Range(MobileString & StartRow).Value) Then
                            ' Msg_Array keeps the readable, filled text for the preview, while
                            ' Str_Msg ends up in hexadecimal form.
                            Msg_Array = Msg_Txt
                            ' Without placeholders, the template is encoded directly for each row.
                            ' With placeholders, it is filled first and encoded once the
                            ' substitutions for the row are complete.
                            If n <= 0 Then
                                Str_Msg = conStringToHex(Msg_Txt)
                            Else

                                Str_Msg = Msg_Txt
                            End If

                            If n > 0 Then

                                For n = 0 To UBound(aryCells)      'for generating differnet messages as column value changes
                                    If StartRow > EndRow Then
                                        Exit Do
                                    End If
                                    CellName = "#" & aryCells(n) & "#"
                                    ' Starts Replace at position 1, so every occurrence of #name#
                                    ' in the readable text is substituted.
                                    Str_Msg = Replace(Str_Msg, CellName, oApp.ActiveSheet.Range(aryCells(n) & StartRow).Value, 1)

                                    Msg_Array = Str_Msg
                                    ' Builds cell data in hexadecimal: column and value are each
                                    ' encoded and joined by "G", pairs within a row by "H", and
                                    ' each row ends with "I". The encoding yields only 0-9 and
                                    ' A-F, so these letters never occur inside data. For example,
                                    ' column A with value 5 gives 0041G0035.
                                    If MsgData = "" Then
                                        MsgData = conStringToHex(aryCells(n)) & "G" & conStringToHex(oApp.ActiveSheet.Range(aryCells(n) & StartRow).Value)
                                    Else
                                        ' A trailing "I" means the previous row was just closed,
                                        ' so this row's first pair needs no "H" before it.
                                        If Mid(MsgData, MsgData.Length) = "I" Then
                                            MsgData = MsgData & conStringToHex(aryCells(n)) & "G" & conStringToHex(oApp.ActiveSheet.Range(aryCells(n) & StartRow).Value)
                                        Else
                                            MsgData = MsgData & "H" & conStringToHex(aryCells(n)) & "G" & conStringToHex(oApp.ActiveSheet.Range(aryCells(n) & StartRow).Value)
                                        End If
                                    End If
                                Next
                                ' Encodes the filled text once all placeholders for the row are
                                ' replaced, so the length check below sees four digits per
                                ' character.
                                Str_Msg = conStringToHex(Str_Msg)
                                If MsgData <> "" Then
                                    MsgData = MsgData & "I"
                                End If
                            End If
                            ' Counts accepted rows as in SendSMS. This count is reported on
                            ' success and indexes the preview arrays from 1.
                            n1 = n1 + 1

                            ' 2. If both numeric and string are present.
                            If IsNumeric(.Range(MobileString & StartRow).Value) Then
                                If MobilNumbrStrng_Time = "" Then

                                    MobilNumbrStrng_Time = .Range(MobileString & StartRow).Value

                                Else
                                    MobilNumbrStrng_Time = MobilNumbrStrng_Time & "," & .Range(MobileString & StartRow).Value
                                End If
                            Else
                                If optRowRange.Checked = True Then
                                    If EndRow = 0 Then
                                        If n = 0 Then
                                            If MobilNumbrStrng_Time = "" Then
                                                MsgBox("Invalid mobile number in column of " & MobileString & StartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                                            End If
                                            Exit Do
                                        End If
                                    ElseIf StartRow > EndRow Then
                                        Exit Do
                                    End If
                                End If
                                objfrmDisplay.Dispose()
                                Me.Cursor = Cursors.Default
                                MsgBox("Invalid mobile number in column of " & MobileString & StartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                                Exit Function
                            End If

                            ' Mark message as long when it exceeds 280 characters
                            If Len(Str_Msg) > 280 And bTripMsg = False Then
                                Me.Cursor = Cursors.Default

                                bTripMsg = True
                                Me.Cursor = Cursors.WaitCursor
                            End If

                            ' Check Whether SMS Text Is Empty
                            If Len(Trim(Str_Msg)) <= 0 Then
                                objfrmDisplay.Dispose()
                                Me.Cursor = Cursors.Default
                                MsgBox("SMS message is empty for the row(" & StartRow & ")", MsgBoxStyle.Information, "SelvaLia.com")
                                Exit Function
                            End If

                            ' Store message for preview
                            If chk_preview_send.Checked = True Then
                                ReDim Preserve msgarray(n1)
                                ReDim Preserve mnoArray(n1)
                                ' Stores the readable text for the preview, not the hex form.
                                msgarray(n1) = Msg_Array
                                mnoArray(n1) = Replace(Replace(.Range(MobileString & StartRow).Value, ".", ""), "-", "")
                            End If
                        End If
                    End With
                    ' Increment The Index To Retrieve Data From
                    If optRowRange.Checked Then
                        If StartRow >= EndRow Then
                            Exit Do
                        Else
                            StartRow = StartRow + 1
                        End If
                    End If
                    If optRows.Checked Then
                        If intCntr1 > UBound(lngExcelRows1) Then
                            Exit Do
                        End If
                        StartRow = lngExcelRows1(intCntr1)
                        intCntr1 = intCntr1 + 1
                    End If

                Loop
                aryCells = Nothing
                If chk_preview_send.Checked = True Then
                    If n1 > 0 Then
                        ContinueFromPreview = False
                        Dim frmPrevw As New frmPreviewSMS
                        frmPrevw.ShowDialog()
                        If ContinueFromPreview Then

                        Else
                            lngExcelRows1 = Nothing
                            msgarray = Nothing
                            mnoArray = Nothing
                            frmPrevw.Dispose()
                            Exit Function
                        End If
                    Else
                        MsgBox("There Is No Mobile Number In Specified Range.", MsgBoxStyle.Information, "www.selvalia.com")
                        lngExcelRows1 = Nothing
                        Exit Function
                    End If
                End If
                msgarray = Nothing
                mnoArray = Nothing

                ' Removes the "I" that closes the last row before posting.
                If MsgData.Length > 0 Then
                    If Mid(MsgData, MsgData.Length) = "I" Then
                        MsgData = Mid(MsgData, 1, Len(MsgData) - 1)
                    End If
                End If
                objfrmDisplay.Label1.Text = "Please wait - Sending SMS Messages " & n1

                Application.DoEvents()

                If MobilNumbrStrng_Time <> "" Then

                    Dim SenderIndex As Integer = Combo_SenderID.SelectedIndex
                    If String.IsNullOrEmpty(SenderIndex.ToString()) Then
                        strSenderid = "SOLNEVAN"
                    End If
                    strSenderid = Convert.ToString(Combo_SenderID.SelectedItem)
                    If String.IsNullOrEmpty(strSenderid) Then
                        strSenderid = "SOLNEVAN"
                    End If
                    ' Create the POST string
                    Dim postStr As String = "mobilenumber=" & MobilNumbrStrng_Time
                    ' Sends the template, with its #column# marks, hex-encoded. MMCellData already
                    ' holds the per-row values in hex, so only URL encoding is applied to it.
                    postStr = postStr & "&message=" & HttpUtility.UrlEncode(conStringToHex(Msg_Txt))
                    postStr = postStr & "&MMCellData=" & HttpUtility.UrlEncode(MsgData)
                    postStr = postStr & "&user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
                    postStr = postStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
                    postStr = postStr & "&ver=1.2"
                    postStr = postStr & "&sendername=" & HttpUtility.UrlEncode(Trim(strSenderid))
                    postStr = postStr & "&tos=" & strTOS

                    If chkSetScheduler.Checked = True Then
                        If Mid(strSchedulerNames, 1, 1) = Chr(127) Then
                            strSchedulerNames = Mid(strSchedulerNames, 2, Len(strSchedulerNames) - 1)
                        End If
                        If Mid(ScheduledAfterMinutes, 1, 1) = "," Then
                            ScheduledAfterMinutes = Mid(ScheduledAfterMinutes, 2, Len(ScheduledAfterMinutes) - 1)
                        End If

                        postStr = postStr & "&schedulerName=" & HttpUtility.UrlEncode(strSchedulerNames)
                        postStr = postStr & "&ScheduledAfterMinutes=" & ScheduledAfterMinutes

                        strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveSchedulerData_Excel.aspx", postStr)
                    Else

                        ' Uses the same 1000-number threshold as SendSMS to choose between the
                        ' regular page and the bulk page.
                        If MobilNumbrStrng_Time.Split(",").Length <= 1000 Then
                            ' Use the PostInfo method of the ClsPostInfo object
                            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/Save_UnicodeExcelData_v1.asp", postStr)
                        Else
                            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveBulkSMS.aspx", postStr)
                        End If
                    End If

                    Select Case strResponse
                        Case "000"
                            If chkSetScheduler.Checked = True Then
                                strMsg = n1 & " SMS(s) Scheduled Successfully. Credits will be deducted at the time of sending SMS!!!"
                            Else
                                strMsg = n1 & " SMS Messages Sent"
                            End If
                        Case "001"
                            strMsg = "No Balance. Please buy SMS credits from SelvaLia.com"
                        Case "002"
                            strMsg = "Invalid User Name"
                        Case "003"
                            strMsg = "Invalid Password"
                        Case "0110"
                            strMsg = "Your account has been blocked"
                        Case "<ERROR>"
                            strMsg = "Error occured while sending SMS messages"
                        Case Else
                            strMsg = strResponse
                    End Select
                    objfrmDisplay.Dispose()
                    SendUnicodeSMS = True
                Else
                    ' Posts nothing when there are no numbers. The zero message is shown by the
                    ' shared MsgBox below.
                    strMsg = "0 SMS Messages Sent"
                    SendUnicodeSMS = True
                End If

                lngExcelRows1 = Nothing
                objfrmDisplay.Dispose()

                ' Shows the result message once, for both the posted case and the empty case.
                MsgBox(strMsg, MsgBoxStyle.Information, "SelvaLia.com")

                ' Everything went on smoothly...
                Me.Cursor = Cursors.Default
                SendUnicodeSMS = True
            End If

        Catch exp As Exception
            Me.Cursor = Cursors.Default
            MsgBox(exp.ToString)
            SendUnicodeSMS = False
        Finally
            objfrmDisplay.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends every accepted row to SaveExcelData.asp in one request. Cell data is built with the
    ''' Chr(1), Chr(2) and Chr(127) separators and then hex-encoded as a whole block. There is no
    ''' preview, scheduler, sender ID or bulk page, and it prompts once when a filled message
    ''' exceeds 70 characters.
    ''' </summary>
    Public Function oldSendUnicodeSMS() As Boolean
        Dim StartRow As Long
        Dim EndRow As Long
        Dim strMsg As String
        Dim strResponse As String
        Dim strMessage As String
        Dim intColCntr As Integer
        Dim intCntr As Integer
        Dim intCntr1 As Long
        Dim dblCntr As Integer
        Dim bytCntr As Byte
        Dim bTripMsg As Boolean
        Dim strMobileString As String
        Dim aryCells() As String = Nothing
        Dim strMobile As String = ""
        Dim strMobileNumbers As String = ""
        Dim lngExcelRows() As Long = Nothing
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim objfrmDisplay As New FrmDisplay

        ' Initialize Variables
        bTripMsg = False
        oldSendUnicodeSMS = False

        Try

            If IsUserLoggedIn = False Then
                Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
                FrmlngnObj.ShowDialog()
            End If

            If IsUserLoggedIn = True Then
                ' Check Whether Select Rows
                If optRowRange.Checked = True Then
                    StartRow = CLng(txtStartRow.Text)
                    EndRow = Val(txtEndRow.Text)
                ElseIf optRows.Checked = True Then
                    lngExcelRows = Get_ExcelRows(Trim(txtRows.Text))
                    StartRow = lngExcelRows(0)
                    If StartRow = 0 Then
                        txtRows.Focus()
                        MsgBox("Invalid format in row range of rows", MsgBoxStyle.Critical, "SelvaLia.com")
                        Exit Function
                    End If
                End If

                ' Before sending message check Whether there Is Any Workbook.ReturnValue
                With oApp
                    If .ActiveSheet Is Nothing Then
                        Exit Function
                    End If
                End With
                ' Trims the template before normalising line breaks, unlike the other two send
                ' paths.
                strMessage = Trim(txtMsg1.Text)
                strMessage = strMessage.Replace(vbCrLf, vbLf)
                ' Check Whether Mobile Numbers Column Is Specified 
                strMobileString = Trim(cmbMobileNumbersCell.Text)
                If strMobileString = "" Then
                    MsgBox("Invalid format at first row", MsgBoxStyle.Critical, "SelvaLia.com")
                    Exit Function
                End If

                ' Ok Continue Sending Messages From Excel Sheet To High Level
                intColCntr = 0
                dblCntr = 1
                intCntr1 = 1
                Me.Cursor = Cursors.WaitCursor
                Do
                    dblCntr = InStr(dblCntr, strMessage, "#")
                    If dblCntr = 0 Then Exit Do
                    intCntr = InStr(dblCntr + 1, strMessage, "#")
                    If intCntr = 0 Then Exit Do
                    ReDim Preserve aryCells(intColCntr)
                    aryCells(intColCntr) = Mid(strMessage, dblCntr + 1, intCntr - dblCntr - 1)
                    dblCntr = intCntr + 1
                    intColCntr += 1
                Loop

                objfrmDisplay.Show()
                objfrmDisplay.Label1.Text = "Please wait - sending SMS messages"
                For bytCntr = 0 To 99
                    Application.DoEvents()
                Next

                Do

                    strMsg = strMessage
                    ' intColCntr holds the placeholder count. Like n in SendSMS, the For below
                    ' leaves it at that count after each row.
                    If intColCntr > 0 Then
                        For intColCntr = 0 To UBound(aryCells)
                            If StartRow > EndRow Then
                                Exit Do
                            End If
                            ' Substitutes and appends cell data before the mobile cell is checked,
                            ' so a row's values are already recorded when that check runs.
                            strMsg = Replace(strMsg, "#" & aryCells(intColCntr) & "#", oApp.ActiveSheet.Range(aryCells(intColCntr) & StartRow).Value, 1)
                            ' Follows the same separator scheme as SendSMS. A trailing Chr(127)
                            ' marks a freshly closed row, so its next first pair gets no leading
                            ' Chr(2).
                            If strMobile = "" Then
                                strMobile = aryCells(intColCntr) & Chr(1) & Replace(Replace(oApp.ActiveSheet.Range(aryCells(intColCntr) & StartRow).Value, Chr(1), ""), Chr(127), "")
                            ElseIf Mid(strMobile, strMobile.Length) = Chr(127) Then
                                strMobile = strMobile & aryCells(intColCntr) & Chr(1) & Replace(Replace(Replace(oApp.ActiveSheet.Range(aryCells(intColCntr) & StartRow).Value, Chr(1), ""), Chr(127), ""), Chr(2), "")
                            Else
                                strMobile = strMobile & Chr(2) & aryCells(intColCntr) & Chr(1) & Replace(Replace(Replace(oApp.ActiveSheet.Range(aryCells(intColCntr) & StartRow).Value, Chr(1), ""), Chr(127), ""), Chr(2), "")
                            End If
                        Next
                        If strMobile <> "" Then
                            strMobile = strMobile & Chr(127)
                        End If
                    End If
                    ' 1. If present cell contains numeric value then send SMS
                    If IsNumeric(oApp.ActiveSheet.Range(strMobileString & StartRow).Value) Then
                        If strMobileNumbers = "" Then
                            strMobileNumbers = oApp.ActiveSheet.Range(strMobileString & StartRow).Value
                        Else
                            strMobileNumbers = strMobileNumbers & "," & oApp.ActiveSheet.Range(strMobileString & StartRow).Value
                        End If
                    Else
                        If optRowRange.Checked = True Then
                            If EndRow = 0 Then
                                If intColCntr = 0 Then
                                    If strMobileNumbers = "" Then
                                        MsgBox("Invalid mobile number in column of " & strMobileString & StartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                                    End If
                                    Exit Do
                                End If
                            ElseIf StartRow > EndRow Then
                                Exit Do
                            End If
                        End If
                        objfrmDisplay.Dispose()
                        Me.Cursor = Cursors.Default
                        MsgBox("Invalid mobile number in column of " & strMobileString & StartRow, MsgBoxStyle.Critical, "SelvaLia.com")
                        Exit Function
                    End If

                    ' Ask whether to send long message if it exceeds 70 characters
                    If Len(strMsg) > 70 And bTripMsg = False Then
                        objfrmDisplay.Dispose()
                        Me.Cursor = Cursors.Default
                        If MsgBox("SMS message contains more than 70 characters for the row(" & StartRow & ")." & vbCrLf & "Would you like to send more than 160 characters.", MsgBoxStyle.OkCancel, "SelvaLia.com") = MsgBoxResult.Ok Then
                            bTripMsg = True
                            Me.Cursor = Cursors.WaitCursor
                            objfrmDisplay.ShowDialog()
                            objfrmDisplay.Label1.Text = "Please wait - sending SMS messages"
                        Else
                            Exit Function
                        End If
                    End If

                    ' Check Whether SMS Text Is Empty
                    If Len(Trim(strMsg)) <= 0 Then
                        objfrmDisplay.Dispose()
                        Me.Cursor = Cursors.Default
                        MsgBox("SMS message is empty for the row(" & StartRow & ")", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Function
                    End If
                    ' Increment The Index To Retrieve Data From
                    If optRowRange.Checked Then
                        If StartRow >= EndRow Then
                            Exit Do
                        Else
                            StartRow = StartRow + 1
                        End If
                    End If
                    If optRows.Checked Then
                        If intCntr1 > UBound(lngExcelRows) Then
                            Exit Do
                        End If
                        StartRow = lngExcelRows(intCntr1)
                        intCntr1 = intCntr1 + 1
                    End If
                Loop
                aryCells = Nothing
                ' Remove the trailing separator character
                If strMobile.Length > 0 Then
                    If Mid(strMobile, strMobile.Length) = Chr(127) Then
                        strMobile = Mid(strMobile, 1, Len(strMobile) - 1)
                    End If
                End If

                If strMobileNumbers <> "" Then
                    Dim postStr As Object
                    ' Create the POST string
                    postStr = "mobilenumber=" & strMobileNumbers
                    ' Hex-encodes the template, with its #column# marks. The cell data below is
                    ' hex-encoded including its separator characters.
                    postStr = postStr & "&message=" & HttpUtility.UrlEncode(conStringToHex(strMessage))
                    postStr = postStr & "&MMCellData=" & HttpUtility.UrlEncode(conStringToHex(strMobile))
                    postStr = postStr & "&user=" & Trim(gstrSMSUserName)
                    postStr = postStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
                    postStr = postStr & "&ver=1.2"

                    ' Use the PostInfo method of the ClsPostInfo object
                    strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveExcelData.asp", postStr)

                    Select Case strResponse
                        Case "000"
                            ' Derives the sent count from the rows. Range mode exits with StartRow
                            ' equal to the end row, so rows 5 to 9 give 9 + 1 - 5 = 5. List mode
                            ' reports the number of listed rows.
                            If optRowRange.Checked Then
                                strMsg = StartRow + 1 - txtStartRow.Text & " SMS Messages Sent"
                            Else
                                strMsg = UBound(lngExcelRows) + 1 & " SMS Messages Sent"
                            End If
                        Case "001"
                            strMsg = "No Balance. Please buy SMS credits from SelvaLia.com"
                        Case "002"
                            strMsg = "Invalid User Name"
                        Case "003"
                            strMsg = "Invalid Password"
                        Case "0110"
                            strMsg = "Your account has been blocked"
                        Case "<ERROR>"
                            strMsg = "Error occured while sending SMS messages"
                        ' Shows unknown replies as a generic retry message rather than the raw
                        ' reply text.
                        Case Else
                            strMsg = "Error occured while sending SMS messages." & vbCrLf & "Please try after some time."
                    End Select
                    objfrmDisplay.Dispose()
                    MsgBox(strMsg, MsgBoxStyle.Information, "SelvaLia.com")
                    oldSendUnicodeSMS = True
                Else
                    MsgBox("0 SMS Messages Sent", MsgBoxStyle.Information, "SelvaLia.com")
                    oldSendUnicodeSMS = True
                End If
                lngExcelRows = Nothing
                objfrmDisplay.Dispose()
                Me.Cursor = Cursors.Default
                oldSendUnicodeSMS = True
            End If

        Catch exp As Exception
            Me.Cursor = Cursors.Default
            MsgBox(exp.ToString)
            oldSendUnicodeSMS = False
        Finally
            objfrmDisplay.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Expands comma-separated entries, each a single row or a "from-to" range, into one array in
    ''' entry order; for example, "2-4,7" gives 2,3,4,7. Duplicates are kept, and a reversed range
    ''' such as "5-3" adds nothing. Any unparseable entry makes it return a single 0, which callers
    ''' treat as invalid input.
    ''' </summary>
    Private Function Get_ExcelRows(ByVal strRows As String) As Long()
        Dim aryRows() As String
        Dim intGtIndx As Long
        Dim lngVal As Long
        Dim longTempArray() As Long = Nothing
        Dim m As Long
        Try
            aryRows = Split(strRows, ",")
            intGtIndx = 0

            For m = 0 To UBound(aryRows)
                If InStr(1, aryRows(m), "-") > 0 Then
                    ' Takes the text before the first hyphen as the first row and the text after
                    ' it as the last row. CLng throws on anything non-numeric, which leads to the
                    ' Catch.
                    For lngVal = CLng(Mid(aryRows(m), 1, InStr(1, aryRows(m), "-") - 1)) To CLng(Mid(aryRows(m), InStr(1, aryRows(m), "-") + 1))
                        ReDim Preserve longTempArray(intGtIndx)
                        longTempArray(intGtIndx) = lngVal
                        intGtIndx = intGtIndx + 1
                    Next
                Else
                    ' A single row gives a loop that runs exactly once, so both entry kinds share
                    ' the same append steps.
                    For lngVal = CLng(aryRows(m)) To CLng(aryRows(m))
                        ReDim Preserve longTempArray(intGtIndx)
                        longTempArray(intGtIndx) = lngVal
                        intGtIndx = intGtIndx + 1
                    Next
                End If
            Next

            aryRows = Nothing
            Return longTempArray
        Catch exp As Exception
            ' Returns 0 as the only entry for invalid input. Callers read entry 0 as the start row
            ' and reject 0.
            ReDim longTempArray(0)
            longTempArray(0) = 0
            Return longTempArray
        End Try
    End Function


    ''' <summary>
    ''' Selects the whole chosen column in the active sheet when there is an Excel application. No
    ''' Handles clause is attached here.
    ''' </summary>
    Private Sub cmbMobileNumbersCell_Click()
        Try
            If oApp IsNot Nothing Then
                oApp.ActiveWorkbook.ActiveSheet.Columns(Me.cmbMobileNumbersCell.Text).Select() 'Select The Excel Cell
            End If

        Catch Exp As Exception
            MsgBox(Exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Closes and releases the form.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Dispose()
    End Sub


    ''' <summary>
    ''' Validates the form, copies scheduler values into the shared fields, then calls SendSMS. In
    ''' list mode only the message and scheduler checks apply here, because Get_ExcelRows checks the
    ''' list text during sending.
    ''' </summary>
    Private Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSend.Click
        Try
            If oApp.ActiveWorkbook Is Nothing Then
                MsgBox("Work book does not exit. Please check", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            Else
                If optRowRange.Checked = True Then
                    If Trim(txtStartRow.Text) = "" Then
                        txtStartRow.Text = ""
                        txtStartRow.Focus()
                        MsgBox("Please enter start row", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Sub
                    ElseIf Not IsNumeric(Trim(txtStartRow.Text)) Then
                        txtStartRow.Focus()
                        MsgBox("Start row should be numeric only", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Sub
                    ElseIf Trim(txtStartRow.Text) <= 0 Then
                        txtStartRow.Focus()
                        MsgBox("Start row should be greater than zero", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Sub
                    End If

                    If Trim(txtEndRow.Text) <> "" Then
                        If Not IsNumeric(Trim(txtEndRow.Text)) Then
                            txtEndRow.Focus()
                            MsgBox("End row should be numeric only", MsgBoxStyle.Information, "SelvaLia.com")
                            Exit Sub
                        End If
                    Else
                        txtEndRow.Text = ""
                        txtEndRow.Focus()
                        MsgBox("Please enter end row", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Sub
                    End If

                    ' Reached only with non-empty numeric end text, because the checks above exit
                    ' otherwise.
                    If Trim(txtEndRow.Text) <= 0 Then
                        txtEndRow.Focus()
                        MsgBox("End row should be greater than zero", MsgBoxStyle.Information, "SelvaLia.com")
                        Exit Sub
                    End If

                    If Trim(txtEndRow.Text) <> "" Then
                        ' Rejects a start greater than the end. Equal values send exactly one row.
                        If CLng(Trim(txtStartRow.Text)) > CLng(Trim(txtEndRow.Text)) Then
                            txtEndRow.Focus()
                            MsgBox("End row should be greater than Start row", MsgBoxStyle.Information, "SelvaLia.com")
                            Exit Sub
                        End If
                    End If
                End If

                If Trim(Me.txtMsg1.Text) = "" Then
                    Me.txtMsg1.Text = ""
                    Me.txtMsg1.Focus()
                    MsgBox("Please enter message", MsgBoxStyle.Information, "SelvaLia.com")
                    Exit Sub
                End If

                If chkSetScheduler.Checked = True Then
                    If Len(txt_SchedulerName.Text) < 4 Then
                        MsgBox("Scheduler Title Should Have Minimum 6 Characters.")
                        txt_SchedulerName.Focus()
                        Exit Sub
                    End If

                    ' Rejects a system clock reading earlier than the year checked, because the
                    ' schedule offset below is computed from the local clock.
                    If Year(Now) < 2012 Then
                        MsgBox("Please Correct Your System Clock And Submit Again.", MsgBoxStyle.Information, "www.selvalia.com")
                        Exit Sub
                    End If

                    ' Builds the target from the month name, day, year and time texts. If CDate
                    ' cannot parse them, the exception goes to the Catch below. A parsed time that
                    ' is not after now resets the year and month selections.
                    If IsDate(CDate(combo_month.Text & "/" & combo_dd.Text & "/" & combo_year.Text & " " & combo_Times.Text)) And CDate(combo_month.Text & "/" & combo_dd.Text & "/" & combo_year.Text & " " & combo_Times.Text) > Now Then

                    Else
                        MsgBox("Please Select Date & Time Greater Than '" & Now, MsgBoxStyle.Information, "www.selvalia.com")
                        combo_year.SelectedIndex = 0
                        combo_month.SelectedIndex = Month(Now) - 1
                        Exit Sub
                    End If
                    ' Stores the offset in minutes from now as text for the send methods. For
                    ' example, 10:02 now and 10:30 chosen give 28.
                    ScheduledAfterMinutes = DateDiff("n", Now, CDate(combo_month.Text & "/" & combo_dd.Text & "/" & combo_year.Text & " " & combo_Times.Text))
                    ' Shows now plus that offset in the confirmation, so the user sees the time
                    ' implied by the value that will be posted.
                    Dim strDisMsg As String = DateAdd("n", CInt(ScheduledAfterMinutes), Now).ToString("dddd dd MMM yyyy hh:mm tt")

                    If MsgBox("Are You Sure You Want To Set Scheculer On " & vbLf & "'" & strDisMsg & "'", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "www.selvalia.com") = MsgBoxResult.No Then Exit Sub
                    strSchedulerNames = txt_SchedulerName.Text
                End If

                ' SendSMS may pass the job to SendUnicodeSMS. Its return value is not used here.
                SendSMS()
            End If
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Fills both column lists with A to Z, then AA, AB and so on up to IV, 256 entries in all, and
    ''' selects the first item. The outer loop starts at 64 so that its first pass adds the single
    ''' letters.
    ''' </summary>
    Private Sub BuildCells()
        Try
            Dim bytChar As Byte
            Dim bytChar1 As Byte
            For bytChar = 64 To 90
                For bytChar1 = 65 To 90
                    If bytChar > 64 Then
                        cmbMobileNumbersCell.Items.Add(Chr(bytChar) & Chr(bytChar1))
                        lstExcelCells.Items.Add(Chr(bytChar) & Chr(bytChar1))
                    Else
                        cmbMobileNumbersCell.Items.Add(Chr(bytChar1))
                        lstExcelCells.Items.Add(Chr(bytChar1))
                    End If
                    ' Stops both loops once IV has been added and makes the first column the
                    ' default.
                    If (Chr(bytChar) & Chr(bytChar1) = "IV") Then
                        lstExcelCells.SelectedIndex = 0
                        cmbMobileNumbersCell.SelectedIndex = 0
                        Exit Sub
                    End If
                Next
            Next

        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub

    Private Sub frmSendSMS_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    Private Sub frmSendSMS_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills the column lists before anything selects from them.
        BuildCells()

        ' Sets the compact height. chkSetScheduler_CheckedChanged switches the form between 280
        ' and 400.
        Me.Height = 280

        'load templates
        If combo_display_MsgNames.Items.Count < 1 Then
            GetUserTemplates()
        End If
        ' Enables save mode when the fetch returned no templates, so the name box and save button
        ' appear. With templates loaded, the name box stays hidden.
        If combo_display_MsgNames.Items.Count = 0 Then
            SaveMsgChkBox.Checked = True
            btn_getTemplates.Visible = False
        End If
        If combo_display_MsgNames.Items.Count > 0 Then
            btn_getTemplates.Visible = False
            txt_MsgName.Visible = False
        End If
        Dim intCurrentYear As Integer = DatePart(DateInterval.Year, Now)

        ' Lists six years, starting with the current one.
        For i As Integer = intCurrentYear To DatePart(DateInterval.Year, Now) + 5
            combo_year.Items.Add(i)
        Next

        ' Selecting the year fires combo_year_SelectedIndexChanged before any months exist. Its
        ' month-text check, including the designer name, keeps BuildFromDate from running without
        ' a month.
        combo_year.SelectedIndex = 0

        Dim dtMonth As Date
        Dim dtCurrentTime As Date
        dtMonth = Convert.ToDateTime("1/1/2000")
        Dim newMonth As Date
        ' Produces month names by formatting the first day of each month of a fixed year with
        ' "MMMM", so the names follow the current culture.
        For i As Integer = 0 To 11
            newMonth = dtMonth.AddMonths(i)
            combo_month.Items.Add(newMonth.ToString("MMMM"))
        Next
        dtMonth = Convert.ToDateTime(Now)
        ' Selecting the current month fires combo_month_SelectedIndexChanged, which fills the day
        ' list and selects today's date.
        combo_month.SelectedItem = dtMonth.ToString("MMMM")

        dtCurrentTime = Now
        Dim time As String
        Dim oTime As DateTime = Convert.ToDateTime("1/1/2000")
        ' Adds 5-minute slots from 12:00 AM through 11:55 PM, 288 entries. The day check is a
        ' backstop that stops once the date rolls over.
        Do
            time = oTime.ToString("hh:mm tt")
            oTime = oTime.AddMinutes(5)
            combo_Times.Items.Add(time)
            If time = "11:55 PM" Or oTime.Day <> 1 Then Exit Do
        Loop

        ' Selects the first slot at or after the current time of day. After 11:55 PM no slot is
        ' selected.
        For i As Integer = 0 To combo_Times.Items.Count - 1
            If CDate(combo_Times.Items(i)) >= TimeValue(dtCurrentTime) Then
                combo_Times.SelectedIndex = i
                Exit For
            End If
        Next

    End Sub

    Private Sub lstExcelCells_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstExcelCells.DoubleClick
        ' Inserts the cell on double-click exactly as the add button does.
        cmdAddCellToSMS_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Inserts #column# at the caret, replacing any selection, and selects that column in the
    ''' sheet. For example, text "Hi " with the caret at 3 and column B becomes "Hi #B#", with the
    ''' caret after the marker.
    ''' </summary>
    Private Sub cmdAddCellToSMS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddCellToSMS.Click
        Dim StrText As String
        Dim strTempText As String
        Try
            If oApp.ActiveWorkbook Is Nothing Then
                MsgBox("Work book does not exit. Please check", MsgBoxStyle.Critical, "SelvaLia.com")
                Exit Sub
            End If
            oApp.ActiveWorkbook.ActiveSheet.Columns(Me.lstExcelCells.Text).Select()
            ' Captures StrText as everything before the caret and strTempText as everything after
            ' the selection, before the text is rewritten.
            StrText = Mid(txtMsg1.Text, 1, txtMsg1.SelectionStart)
            strTempText = Mid(txtMsg1.Text, txtMsg1.SelectionStart + 1 + Len(txtMsg1.SelectedText))
            txtMsg1.Text = Replace(txtMsg1.Text, txtMsg1.SelectionStart, "")
            txtMsg1.Text = StrText & "#" & lstExcelCells.Text & "#" & strTempText
            ' Places the caret right after the inserted marker so further typing continues from
            ' there.
            txtMsg1.SelectionStart = Len(StrText & "#" & lstExcelCells.Text & "#")
            txtMsg1.Focus()
        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Enables only the row-list box. The send methods read only the inputs for the checked option.
    ''' </summary>
    Private Sub optRows_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optRows.CheckedChanged
        txtStartRow.Enabled = False
        txtEndRow.Enabled = False
        txtRows.Enabled = True
    End Sub


    ''' <summary>
    ''' Enables only the start and end boxes for range mode.
    ''' </summary>
    Private Sub optRowRange_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optRowRange.CheckedChanged
        txtStartRow.Enabled = True
        txtEndRow.Enabled = True
        txtRows.Enabled = False
    End Sub

    ''' <summary>
    ''' Selects the chosen mobile column in the sheet whenever the selection changes.
    ''' </summary>
    Private Sub cmbMobileNumbersCell_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMobileNumbersCell.SelectedIndexChanged
        If oApp IsNot Nothing Then
            oApp.ActiveWorkbook.ActiveSheet.Columns(Me.cmbMobileNumbersCell.Text).Select()
        End If

    End Sub

    ''' <summary>
    ''' Returns True as soon as any character has a code above 255. It returns False for text
    ''' without such characters and after an error.
    ''' </summary>
    Private Function IsUnicode(ByVal str1 As String) As Boolean
        Dim j As Integer
        Try
            For j = 1 To str1.Length
                If AscW(Mid(str1, j, 1)) > 255 Then
                    Return True
                End If
            Next
            Return False
        Catch exp As Exception
            MsgBox("Error Finding Unicode.")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Counts characters whose code is above 255; for example, "aé漢" gives 1 because é is 233. On
    ''' an exception it shows a message and returns 0.
    ''' </summary>
    Private Function IsUnicode_Cnt(ByVal str1 As String) As Integer
        Dim i As Integer = 0
        Dim j As Integer
        Try
            For j = 1 To str1.Length
                If AscW(Mid(str1, j, 1)) > 255 Then
                    i = i + 1
                End If
            Next
            Return i
        Catch exp As Exception
            MsgBox("Error Finding Unicode.")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Encodes each UTF-16 code unit as four uppercase hex digits, padded with zeros, so "A"
    ''' becomes 0041. Blank or whitespace-only input is replaced by one space, so the result is
    ''' never empty.
    ''' </summary>
    Private Function conStringToHex(ByVal str1 As String) As String
        Dim i As Integer = 0
        Dim str As String = ""
        Dim s As String = ""
        If Trim("" & str1) = "" Then
            str1 = Space(1)
        End If
        For i = 1 To str1.Length
            ' Pads short codes by prefixing four zeros and keeping only the last four digits.
            s = "0000" & Hex(AscW(Mid$(str1, i, 1)))
            str = str & Mid$(s, s.Length - 3)
        Next
        Return str
    End Function

    ''' <summary>
    ''' Fetches saved templates and sender IDs in one request. A reply such as
    ''' "N1|msg_name|T1|msg_text|N2|msg_name|T2|msg_text||SenderIDs_Data|S1|sid|S2|sid|" yields
    ''' names N1 and N2 with texts T1 and T2, plus sender IDs S1 and S2. A reply without these
    ''' markers is treated as a status code and reported.
    ''' </summary>
    Private Function GetUserTemplates()
        Dim PostStr As String
        Dim strResponse As String
        Dim strMsg1 As String
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim intCntr As Integer
        PostStr = "getMsg=Yes"
        PostStr = PostStr & "&user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
        PostStr = PostStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
        PostStr = PostStr & "&ver=1.3"
        strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveUserMessageExcel07.asp", PostStr)
        If InStr(1, strResponse, "|msg_text|") Then
            Dim aryMsgNames() As String = Split(strResponse, "|msg_text|")

            ' Stops at Length-2 to skip the piece after the final "|msg_text|", which holds sender
            ' data rather than a template. "|msg_name|" is 10 characters, hence the +10 when
            ' taking the text.
            For intCntr = 0 To aryMsgNames.Length - 2
                combo_display_MsgNames.Items.Add(Mid(aryMsgNames(intCntr), 1, InStr(1, aryMsgNames(intCntr), "|msg_name|") - 1))
                ReDim Preserve msg_Text_Template(intCntr)
                msg_Text_Template(intCntr) = Mid(aryMsgNames(intCntr), InStr(1, aryMsgNames(intCntr), "|msg_name|") + 10, Len(aryMsgNames(intCntr)))
            Next
            Dim arySenderData() As String = Split(strResponse, "|SenderIDs_Data|")
            Dim arySenderIDs() As String = Split(arySenderData(1), "|sid|")


            For intCntr = 0 To UBound(arySenderIDs) - 1
                Combo_SenderID.Items.Add(Replace(arySenderIDs(intCntr), "|sid|", ""))
            Next

            ' After the loop, intCntr equals the number of IDs added, because the loop stops
            ' before the piece following the final "|sid|". A single ID is preselected, and one or
            ' more IDs show the sender controls.
            If intCntr = 1 Then
                Combo_SenderID.SelectedIndex = 0
            End If
            If intCntr >= 1 Then
                Combo_SenderID.Visible = True
                SenderidFrame.Visible = True

            End If
        End If
        If InStr(1, strResponse, "|SenderIDs_Data|") Then
            Dim arySenderData() As String = Split(strResponse, "|SenderIDs_Data|")
            Dim arySenderIDs() As String = Split(arySenderData(1), "|sid|")
            ' The template part above has listed them already.
            Combo_SenderID.Items.Clear()
            For intCntr = 0 To UBound(arySenderIDs) - 1
                Combo_SenderID.Items.Add(Replace(arySenderIDs(intCntr), "|sid|", ""))
            Next

            If intCntr = 1 Then
                Combo_SenderID.SelectedIndex = 0
            End If
            If intCntr >= 1 Then
                Combo_SenderID.Visible = True
                SenderidFrame.Visible = True
                Disp_send_btn.Visible = False
            Else
                Combo_SenderID.Visible = False
                SenderidFrame.Visible = False
                Disp_send_btn.Visible = False
            End If
        Else

            ' Without sender data, the reply is mapped like a send status, and an empty reply is
            ' reported as a connection problem.
            Select Case strResponse
                Case "000"
                    strMsg1 = " SMS Messages Sent"
                Case "001"
                    strMsg1 = "No Balance. Please buy SMS credits from www.selvalia.com"
                Case "002"
                    strMsg1 = "Invalid User Name"
                Case "003"
                    strMsg1 = "Invalid Password"
                Case "0110"
                    strMsg1 = "Your account has been blocked"
                Case "<ERROR>"
                    strMsg1 = "Error occured while sending SMS messages"
                Case ""
                    strMsg1 = "Please Check Your Internet Connection & Proxy Settings"
                Case Else
                    strMsg1 = strResponse
            End Select
            MsgBox(strMsg1, MsgBoxStyle.Information, "SelvaLia.com")
        End If
        ' Hides the template-management buttons and name box after every fetch, whatever the
        ' outcome.
        btn_getTemplates.Visible = False
        btn_DeleteMsg.Visible = False
        SaveMsgBtn.Visible = False
        txt_MsgName.Visible = False

    End Function

    ''' <summary>
    ''' Checking shows the name box, with prompt text that SaveMsgBtn_Click rejects if left
    ''' unchanged, and the save button. Unchecking offers delete and, when no templates are loaded,
    ''' the fetch button.
    ''' </summary>
    Private Sub SaveMsgChkBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveMsgChkBox.CheckedChanged
        If IsUserLoggedIn = False Then
            Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
            FrmlngnObj.ShowDialog()
        End If

        If (SaveMsgChkBox.Checked = True) Then
            txt_MsgName.Visible = True
            SaveMsgBtn.Visible = True
            txt_MsgName.Text = "Enter Msg Name"
            btn_getTemplates.Visible = False
            btn_DeleteMsg.Visible = False
        Else
            txt_MsgName.Visible = False
            SaveMsgBtn.Visible = False
            btn_DeleteMsg.Visible = True

            If combo_display_MsgNames.Items.Count < 1 Then
                btn_getTemplates.Visible = True
                btn_getTemplates.Left = 2760
                btn_getTemplates.Top = 1380
            End If


        End If
    End Sub

    Private Sub btn_getTemplates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_getTemplates.Click

        If IsUserLoggedIn = False Then
            Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
            FrmlngnObj.ShowDialog()
        End If


        MsgBox(combo_display_MsgNames.Items.Count)
        ' Fetches only when the list is empty, so repeated clicks never append duplicate
        ' templates.
        If combo_display_MsgNames.Items.Count > 0 Then
            Exit Sub
        Else
            GetUserTemplates()
        End If
    End Sub

    ''' <summary>
    ''' Sets rows 1 to the used range's row count plus its first row. For example, 10 used rows
    ''' starting at row 2 give an end row of 12.
    ''' </summary>
    Private Sub SelectAllRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtStartRow.Text = "1"
        If oApp IsNot Nothing Then
            txtEndRow.Text = oApp.ActiveSheet.UsedRange.Rows.Count + oApp.ActiveSheet.UsedRange.Row
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the day list for the chosen year. The "combo_month" test excludes the designer
    ''' default text shown before months are loaded.
    ''' </summary>
    Private Sub combo_year_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_year.SelectedIndexChanged
        If combo_year.Text <> "" And combo_month.Text <> "" And combo_month.Text <> "combo_month" Then
            BuildFromDate(combo_year.Text, combo_month.SelectedIndex + 1)
        End If
    End Sub

    ''' <summary>
    ''' Fills the day numbers for a month: February gets 28, or 29 in a leap year; the seven listed
    ''' months get 31; the rest get 30. For example, month 4 gives 30. Clearing first stops repeated
    ''' calls from appending. Today is preselected when the month and year are current, otherwise
    ''' day 1.
    ''' </summary>
    Private Sub BuildFromDate(ByVal intYear As Integer, ByVal intMonth As Integer)
        If combo_dd.Items.Count > 0 Then
            combo_dd.Items.Clear()
        End If
        Dim intDays As Integer
        intDays = 28
        If IsLeapYear(intYear) And intMonth = 2 Then
            intDays = 29
        End If
        If intMonth <> 2 Then
            intDays = 30
            If intMonth = 1 Or intMonth = 3 Or intMonth = 5 Or intMonth = 7 Or intMonth = 8 Or intMonth = 10 Or intMonth = 12 Then intDays = 31
        End If
        For i As Integer = 1 To intDays
            combo_dd.Items.Add(i)
        Next

        If DatePart(DateInterval.Year, Now) = intYear And DatePart(DateInterval.Month, Now) = intMonth Then
            combo_dd.SelectedIndex = DatePart(DateInterval.Day, Now) - 1
        Else
            combo_dd.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Decides whether the text for February 29 of that year parses as a date, using the same
    ''' month/day/year order the form uses.
    ''' </summary>
    Public Function IsLeapYear(ByVal intYear As Integer) As Boolean
        Return IsDate("2/29/" & intYear)
    End Function

    ''' <summary>
    ''' Rebuilds the day list whenever the month changes and both texts are present.
    ''' </summary>
    Private Sub combo_month_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_month.SelectedIndexChanged
        If combo_year.Text <> "" And combo_month.Text <> "" Then
            BuildFromDate(combo_year.Text, combo_month.SelectedIndex + 1)
        End If
    End Sub

    ''' <summary>
    ''' Compares only the selected day index with today's day of the month. On a match, it selects
    ''' the first time slot strictly later than the current time.
    ''' </summary>
    Private Sub combo_dd_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_dd.SelectedIndexChanged
        If combo_year.Text <> "" And combo_month.Text <> "" And combo_dd.SelectedIndex = DatePart(DateInterval.Day, Now) - 1 Then
            For i As Integer = 0 To combo_Times.Items.Count - 1
                If CDate(combo_Times.Items(i)) > CDate(Format(Now, "hh:mm tt")) Then
                    combo_Times.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Scheduling mode enlarges the form, relabels the button to Submit, shows the clock warning
    ''' and disables flash. Turning it off restores the send layout.
    ''' </summary>
    Private Sub chkSetScheduler_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSetScheduler.CheckedChanged
        If chkSetScheduler.Checked = True Then
            ShedulerFrame.Visible = True
            Me.Height = 400
            cmdSend.Text = "Submit"
            ToolTip1.SetToolTip(cmdSend, "Submit Scheduler!!! (SMS's will be send at mentioned Date & Time.)")
            RichTextBox3.Text = "Make Sure That Your System's Clock (Date and Time) Is Set Correctly."
            ToolTip1.SetToolTip(RichTextBox3, "Scheduled SMS's will be send according to your systems Date and Time.")
            FlashCheckBox.Enabled = False
        Else
            RichTextBox3.Text = "Enter either start, end rows OR enter the range of Rows. For Ex: 2-19, 27-35"
            RichTextBox3.Tag = ""

            ShedulerFrame.Visible = False
            ToolTip1.SetToolTip(cmdSend, "Send SMS!!!")
            cmdSend.Text = "Send"
            FlashCheckBox.Enabled = True
            Me.Height = 280
        End If
    End Sub


    ''' <summary>
    ''' Loads templates on demand when none are listed yet.
    ''' </summary>
    Private Sub Disp_send_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Disp_send_btn.Click
        If IsUserLoggedIn = False Then
            Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
            FrmlngnObj.ShowDialog()
        End If
        If combo_display_MsgNames.Items.Count() < 1 Then
            GetUserTemplates()
        End If

    End Sub


    ''' <summary>
    ''' Deletes the selected template on the server after confirmation. It asks for login only when
    ''' stored credentials are empty, and stops if the user is still not logged in.
    ''' </summary>
    Private Sub btn_DeleteMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_DeleteMsg.Click
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        If combo_display_MsgNames.Text = "" Then
            MsgBox("Please Select Message Name!!!", MsgBoxStyle.Information, "SelvaLia.com")
            Exit Sub
        ElseIf MsgBox("Do You Really Want To Delete '" & combo_display_MsgNames.Text & "'", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "SelvaLia.com") = MsgBoxResult.Yes Then
            Dim strMsg1 As String
            If gstrSMSUserName = "" Or gstrSMSPasswd = "" Then
                Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
                FrmlngnObj.ShowDialog()
            End If
            If Not IsUserLoggedIn Then Exit Sub
            Dim PostStr As String

            Dim strResponse As String
            PostStr = "MsgName=" & HttpUtility.UrlEncode(combo_display_MsgNames.Text)
            PostStr = PostStr & "&delete=Y"
            PostStr = PostStr & "&user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
            PostStr = PostStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
            PostStr = PostStr & "&ver=1.0"
            ' Use the PostInfo method of the ClsPostInfo object
            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveUserMessageExcel07.asp", PostStr)


            Select Case strResponse
                Case "000"

                    strMsg1 = " SMS Messages Sent"
                Case "001"
                    strMsg1 = "No Balance. Please buy SMS credits from SelvaLia.com"
                Case "002"
                    strMsg1 = "Invalid User Name"
                Case "003"
                    strMsg1 = "Invalid Password"
                Case "0110"
                    strMsg1 = "Your account has been blocked"
                Case "<ERROR>"
                    strMsg1 = "Error occured while sending SMS messages"
                Case Else
                    strMsg1 = strResponse
            End Select

            ' Removes the template locally only for this exact success text. Every other reply
            ' leaves both the list and the text array unchanged.
            If strResponse = "Successfully Deleted!!!" Then
                ' The texts keep the same order as the names.
                Dim intIndex As Integer = combo_display_MsgNames.SelectedIndex
                msg_Text_Template = msg_Text_Template.Where(Function(strText, i) i <> intIndex).ToArray()
                combo_display_MsgNames.Items.RemoveAt(intIndex)
            End If

            MsgBox(strMsg1, MsgBoxStyle.Information, "SelvaLia.com")
        End If
    End Sub

    ''' <summary>
    ''' Saves the message text under the given name on the server. On success, it appends to both
    ''' parallel stores at the same index: with three names loaded, the text goes to index 3 and the
    ''' name becomes item 3.
    ''' </summary>
    Private Sub SaveMsgBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMsgBtn.Click
        Dim objClsPostInfo As New ClsPostInfo(gstrServer, gintPort)
        Dim strMsg As String = txtMsg1.Text.Trim()
        If strMsg = "" Then
            MsgBox("There is no SMS message found!!!", MsgBoxStyle.Information, "SelvaLia.com")
            Exit Sub
        ElseIf (txt_MsgName.Text = "") Or (txt_MsgName.Text = "Enter Msg Name") Then
            MsgBox("Please Provide Msg Name!!!", MsgBoxStyle.Information, "SelvaLia.com")
            txt_MsgName.Focus()
            Exit Sub
        Else
            Dim strMsg1 As String
            If gstrSMSUserName = "" Or gstrSMSPasswd = "" Then
                Dim FrmlngnObj As New FrmLogin                     ' Open Login Form
                FrmlngnObj.ShowDialog()
            End If
            If Not IsUserLoggedIn Then Exit Sub
            Dim PostStr As String

            Dim strResponse As String
            PostStr = "SaveMsg=" & HttpUtility.UrlEncode(strMsg)
            PostStr = PostStr & "&MsgName=" & HttpUtility.UrlEncode(txt_MsgName.Text)
            PostStr = PostStr & "&user=" & HttpUtility.UrlEncode(Trim(gstrSMSUserName))
            PostStr = PostStr & "&passwd=" & HttpUtility.UrlEncode(Trim(gstrSMSPasswd))
            PostStr = PostStr & "&ver=1.0"
            ' Use the PostInfo method of the ClsPostInfo object
            strResponse = objClsPostInfo.PostInfo("SMS_Excel_1/SaveUserMessageExcel07.asp", PostStr)

            Select Case strResponse
                Case "000"
                    strMsg1 = " SMS Messages Sent"
                Case "001"
                    strMsg1 = "No Balance. Please buy SMS credits from SelvaLia.com"
                Case "002"
                    strMsg1 = "Invalid User Name"
                Case "003"
                    strMsg1 = "Invalid Password"
                Case "0110"
                    strMsg1 = "Your account has been blocked"
                Case "<ERROR>"
                    strMsg1 = "Error occured while sending SMS messages"
                Case ""
                    strMsg1 = "Please Check Your Internet Connection & Proxy Settings"
                Case Else
                    strMsg1 = strResponse
            End Select

            MsgBox(strMsg1, MsgBoxStyle.Information, "SelvaLia.com")
            txt_MsgName.Visible = False

            ' A code mapped above, or no connection, means the template was not saved.
            If strMsg1 = strResponse And InStr(strResponse, "Unable to connect") = 0 Then
                ReDim Preserve msg_Text_Template(combo_display_MsgNames.Items.Count)
                msg_Text_Template(combo_display_MsgNames.Items.Count) = strMsg
                combo_display_MsgNames.Items.Add(txt_MsgName.Text)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Copies the template text at the selected index into the message box. This depends on
    ''' msg_Text_Template matching the list order.
    ''' </summary>
    Private Sub combo_display_MsgNames_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_display_MsgNames.SelectedIndexChanged
        ' Deleting the picked name leaves nothing selected.
        If combo_display_MsgNames.SelectedIndex < 0 Then Exit Sub
        txtMsg1.Text = msg_Text_Template(combo_display_MsgNames.SelectedIndex)
        btn_DeleteMsg.Visible = True
    End Sub
    ''' <summary>
    ''' Fills rows 1 to the used row count plus the first used row, then switches to range mode,
    ''' whose handler enables the start and end boxes.
    ''' </summary>
    Private Sub SelectAllRadio_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllRadio.CheckedChanged
        txtStartRow.Text = "1"
        If oApp IsNot Nothing Then
            txtEndRow.Text = oApp.ActiveSheet.UsedRange.Rows.Count + oApp.ActiveSheet.UsedRange.Row
        End If
        optRowRange.Checked = True
    End Sub

    ''' <summary>
    ''' Refuses a preview when the range spans more than 30000 rows; for example, rows 1 to 30002
    ''' differ by 30001. Unchecking fires this handler again, but it then does nothing.
    ''' </summary>
    Private Sub chk_preview_send_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_preview_send.CheckedChanged
        If IsNumeric(txtEndRow.Text) And IsNumeric(txtStartRow.Text) Then
            If (CDbl(txtEndRow.Text) - CDbl(txtStartRow.Text) > 30000) And chk_preview_send.Checked Then
                MsgBox("Preview Is Not Allowed For More Then 30,000 Rows", MsgBoxStyle.Information, "www.selvalia.com")
                chk_preview_send.Checked = False
            End If
        End If
    End Sub

End Class
