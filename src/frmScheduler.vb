' Lets a logged-in user view, reschedule and delete scheduled SMS batches that are kept on a
' remote server. On load it fetches the schedule into a list view, grouped by title and time, and
' fills the year, month, day and five-minute time pickers; selecting a row copies its time into
' those pickers. Save and delete send the selected row's comma-joined IDs and the user's
' credentials through ClsPostInfo, then map the reply code to a message. Times travel as minute
' offsets from the local clock, never as absolute dates. Every handler relies on the list view's
' four columns: title, count, time, IDs.
Imports System.Web

Public Class frmScheduler

    Private Sub frmScheduler_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The login dialog is modal, so the rest of loading waits until it closes.
        If GlobalSubs.IsUserLoggedIn = False Then
            Dim frmL As New FrmLogin
            frmL.ShowDialog()
        End If

        editdatetime.Visible = True

        ' The list is fetched before the pickers are filled, so if nothing is scheduled the save
        ' and delete buttons are disabled early.
        GetScheduledSMSDetails()
        ' The year list runs from the current year to five years ahead, six entries in all.
        Dim lowerbound As Integer = DatePart(DateInterval.Year, Now)

        Dim upperbound As Integer = DatePart(DateInterval.Year, Now) + 5

        Dim intcounter As Integer
        For intcounter = lowerbound To upperbound Step 1
            combo_year.Items.Add(intcounter)
        Next intcounter

        ' Selecting a year raises combo_year_SelectedIndexChanged, but the month combo is still
        ' empty here, so its guard skips building the day list.
        combo_year.SelectedIndex = 0
        ' Each month name comes from formatting the first of a fixed month, so the names follow
        ' the current culture and index 0 is January.
        Dim dtMonth As DateTime = Convert.ToDateTime("1/1/2000")

        For count As Integer = 0 To 11
            Dim newMonth As DateTime = dtMonth.AddMonths(count)
            combo_month.Items.Add(newMonth.ToString("MMMM"))
        Next

        dtMonth = Convert.ToDateTime(Now())
        ' Selecting the month raises combo_month_SelectedIndexChanged, which fills the day combo
        ' for the current year and month and selects today.
        combo_month.SelectedItem = dtMonth.ToString("MMMM")

        Dim dtCurrentTime As Date = Now
        Dim dtmTime As DateTime = Convert.ToDateTime("1/1/2000")
        Dim strTime As String
        ' This adds 288 slots from 12:00 AM to 11:55 PM in 5-minute steps. The loop stops when the
        ' formatted text equals "11:55 PM" or, where other AM/PM designators apply, the day ends.
        Do
            strTime = dtmTime.ToString("hh:mm tt")
            dtmTime = dtmTime.AddMinutes(5)
            combo_Times.Items.Add(strTime)
            If strTime = "11:55 PM" Or dtmTime.Day <> 1 Then
                Exit Do
            End If
        Loop

        ' Selects the first slot not earlier than the current time, which rounds up to the next
        ' five minutes: at 10:07 it picks "10:10 AM". After 11:55 PM no slot matches and nothing
        ' is selected.
        For count As Integer = 0 To combo_Times.Items.Count - 1
            If (CDate(combo_Times.Items(count)) >= TimeValue(dtCurrentTime)) Then
                combo_Times.SelectedIndex = count
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refills the day combo with the right number of days for a given year and month (1 to 12),
    ''' then selects today if that month is current, otherwise day 1.
    ''' </summary>
    Private Sub BuildFromDate(ByVal intYear As Integer, ByVal intMonth As Integer)

        'Clear out the combo.
        If combo_dd.Items.Count > 0 Then
            combo_dd.Items.Clear()
        End If

        Dim intCount As Integer
        Dim intDays   As Integer

        'Set the number of days in the combo based on the month selected.
        'First set it for most months and change it after if necessary.
        intDays = 28

        'Set days for February.
        If (IsLeapYear(intYear)) And intMonth = 2 Then
            'February and Leap Year = 29 days.
            intDays = 29
        End If

        'Every month except for February.
        If intMonth <> 2 Then
            'Set for 30 so we don't have to test for 3 of the months.
            intDays = 30

            'Check for the other 7 months that have 31 days.
            If IsDate(CStr(intMonth) + "/31/" + CStr(intYear)) Then intDays = 31
        End If

        For intCount = 1 To intDays
            'Now add the days to the combo.
            combo_dd.Items.Add(intCount)
        Next intCount

        'By default set the value in the date combo to be today's date if the month and year are correct.
        If (DatePart(DateInterval.Year, Now) = intYear) And (DatePart(DateInterval.Month, Now) = intMonth) Then
            ' Day combo indexes start at 0 while day numbers start at 1, so day 15 becomes index
            ' 14.
            combo_dd.SelectedIndex = DatePart(DateInterval.Day, Now) - 1
        Else
            combo_dd.SelectedIndex = 0
        End If
    End Sub

    Function IsLeapYear(ByVal intYear As Integer) As Boolean
        ' Only leap years have a 29 February, so the date parses only for them and February gets
        ' 29 days.
        IsLeapYear = IsDate("2/29/" + CStr(intYear))
    End Function

    Private Sub combo_year_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_year.SelectedIndexChanged
        ' The extra check skips the rebuild while the month combo's text still equals the
        ' control's name.
        If ((combo_year.Text <> "") And (combo_month.Text <> "") And (combo_month.Text <> "combo_month")) Then
            ' The month items are in calendar order, so SelectedIndex + 1 gives the month number.
            BuildFromDate(CInt(combo_year.Text), combo_month.SelectedIndex + 1)
        End If
    End Sub

    Private Sub combo_month_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles combo_month.SelectedIndexChanged
        If ((combo_year.Text <> "") And (combo_month.Text <> "")) Then
            BuildFromDate(CInt(combo_year.Text), combo_month.SelectedIndex + 1)
        End If
    End Sub

    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        Dim postObj As ClsPostInfo = New ClsPostInfo(GlobalSubs.gstrServer, CStr(GlobalSubs.gintPort))
        If listScheduledData.SelectedItems.Count <= 0 Then
            MsgBox("Please Select Scheduler To Edit!!!", MsgBoxStyle.Information, "SelvaLia.com")
            Exit Sub
        End If
        If DateAndTime.Year(Now()) < 2012 Then

            MsgBox("Please Correct Your System Clock And Submit Again.", MsgBoxStyle.Information, "www.selvalia.com")
            Exit Sub

        End If
        Dim newDateTimeMin As Double
        Dim SendSMSResultString As String
        Dim postString As String
        Dim postResult As String
        Dim item As ListViewItem
        Dim strNewDate As String

        ' The month part is the month name from the combo, for example "March/15/year 10:10 AM",
        ' which CDate accepts.
        Dim selDate As String = combo_month.Text + "/" + combo_dd.Text + "/" + combo_year.Text + " " + combo_Times.Text
        Dim blnIsDate As Boolean = IsDate(CDate(selDate))
        Dim blnIsLater As Boolean = CDate(combo_month.Text + "/" + combo_dd.Text + "/" + combo_year.Text + " " + combo_Times.Text) > Now()

        If (blnIsDate = True And blnIsLater) Then

        Else
            ' Resetting year and month rebuilds the day list, so the pickers go back to the
            ' current month and today.
            MsgBox("Please Select Date & Time Greater Than '" & Now, MsgBoxStyle.Information, "www.selvalia.com")
            combo_year.SelectedIndex = 0
            combo_month.SelectedIndex = Month(Now) - 1


            Exit Sub
        End If
        ' The new time is sent as minutes from now, not as a date: if it is 10:07 and 10:30 the
        ' same day is chosen, this gives 23.
        newDateTimeMin = DateDiff("n", Now, CDate(combo_month.Text + "/" + combo_dd.Text + "/" + combo_year.Text + " " + combo_Times.Text))


        Dim dt As DateTime
        ' Adding the offset back to the clock gives the time shown in the confirmation prompt.
        dt = DateAdd("n", CInt(newDateTimeMin), Now)
        strNewDate = dt.ToString("dddd dd MMM yyyy hh:mm tt")
        If (MsgBox("Are You Sure You Want To Set Scheculer On " + vbLf + "'" + strNewDate + "'", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "www.selvalia.com") = MsgBoxResult.No) Then
            Exit Sub
        End If
        Dim previousId As String


        Dim items As ListView.SelectedListViewItemCollection
        items = listScheduledData.SelectedItems

        ' With several rows selected, the last one wins; its IDs go as the row holds them, comma-joined.
        For Each item In items
            ' Column 3 holds the IDs that GetScheduledSMSDetails grouped into this row.
            previousId = item.SubItems(3).Text
        Next

        ' The edit request differs from the delete request only in the added newDateTimeMin field.
        postString = "schIDs=" & previousId
        postString = postString & "&newDateTimeMin=" & newDateTimeMin
        postString = postString & "&user=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSUserName))
        postString = postString & "&passwd=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSPasswd))

        postString = postString & "&ver=1.0"
        postResult = postObj.PostInfo("SMS_Excel_1/EditDeleteScheduler.asp", postString)

        ' "000" leaves the result text as Nothing. An unknown reply is copied through unchanged,
        ' so it can be told apart from the mapped codes.
        Select Case postResult

            Case "000"
                'NEW SMS_GOOD_NEW_MESSAGES

            Case "001"
                'SMS_NO_BALANCE
                SendSMSResultString = "No Balance. Please buy SMS credits from SelvaLia.com"

            Case "002"
                'SMS_INVALID_USER
                SendSMSResultString = "Invalid User Name"

            Case "003"
                'SMS_INVALID_PASSWORD
                SendSMSResultString = "Invalid Password"

            Case "0110"
                'SMS_BLOCK_ACCOUNT
                SendSMSResultString = "Your account has been blocked"

            Case "<ERROR>"
                'SMS_ERROR
                SendSMSResultString = "Error occured while sending SMS messages"


            Case Else
                SendSMSResultString = postResult


        End Select
        ' A code mapped above is a rejection: the rows keep their time.
        If SendSMSResultString Is Nothing Or SendSMSResultString = postResult Then
            For Each item In items
                ' Column 2, the time column, is rewritten in the same format
                ' GetScheduledSMSDetails uses, so later selections can parse it with CDate.
                item.SubItems(2).Text = CDate(combo_month.Text + "/" + combo_dd.Text + "/" + combo_year.Text + " " + combo_Times.Text).ToString("dddd dd MMM yyyy hh:mm tt")
            Next
        End If
        ' Shows the mapped text, or the gateway's reply as it came.
        MsgBox(If(SendSMSResultString, postResult), MsgBoxStyle.Information, "SelvaLia.com")


    End Sub

    ''' <summary>
    ''' Asks the server for the user's scheduled messages and fills the list view with one row per
    ''' run of adjacent entries that share a title and time. No value is assigned to the function
    ''' name, so the result is always Nothing.
    ''' </summary>
    Function GetScheduledSMSDetails() As Object
        Dim postObj As ClsPostInfo = New ClsPostInfo(GlobalSubs.gstrServer, CStr(GlobalSubs.gintPort))
        Dim postString As String
        Dim postResult As String
        Dim SendSMSResultString As String
        postString = "getScheduledSMS=Y"
        postString = postString & "&user=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSUserName))
        postString = postString & "&passwd=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSPasswd))

        postString = postString & "&ver=1.0"
        postResult = postObj.PostInfo("SMS_Excel_1/getScheduledData_Excel.asp", postString)

        Select Case postResult
            Case "000"
                'NEW SMS_GOOD_NEW_MESSAGES

            Case "001"
                'SMS_NO_BALANCE
                SendSMSResultString = "No Balance. Please buy SMS credits from SelvaLia.com"

            Case "002"
                'SMS_INVALID_USER
                SendSMSResultString = "Invalid User Name"

            Case "003"
                'SMS_INVALID_PASSWORD
                SendSMSResultString = "Invalid Password"


            Case "0110"
                'SMS_BLOCK_ACCOUNT
                SendSMSResultString = "Your account has been blocked"

            Case "<ERROR>"
                'SMS_ERROR
                SendSMSResultString = "Error occured while sending SMS messages"

            Case Else
                SendSMSResultString = postResult
        End Select

        ' The reply is parsed only when it contains both commas and hyphens; any other reply,
        ' including the mapped codes, disables save and delete.
        If InStr(postResult, ",") > 0 And InStr(postResult, "-") > 0 Then
            ' The last character is dropped before splitting on commas.
            postResult = Mid(postResult, 1, Len(postResult) - 1)
            Dim strStringArr() As String = Split(postResult, ",")
            Dim thisArr() As String
            Dim intNewCount As Integer
            Dim strScheduledDateTime As String = Nothing
            Dim strSchedulerTitle As String = Nothing
            Dim NoOfSMS As Integer = Nothing
            Dim SchedulerIDs As String = Nothing
            Dim delim As String
            Dim strDateTime As String
            NoOfSMS = 1
            intNewCount = 1
            For i As Integer = 0 To UBound(strStringArr)
                ' In each entry, field 0 is the ID, field 1 the title and field 3 the minutes from
                ' now; field 2 is not read.
                thisArr = Split(strStringArr(i), "-")
                Dim dt As DateTime
                dt = DateAdd("n", CInt(thisArr(3)), Now)
                strDateTime = dt.ToString("dddd dd MMM yyyy hh:mm tt")

                ' Only consecutive entries merge. For "7-Promo-x-30,8-Promo-x-30,9-News-x-60,"
                ' this gives a Promo row with count 2 and IDs "7,8", then a News row with count 1
                ' and ID "9".
                If strScheduledDateTime = strDateTime And strSchedulerTitle = thisArr(1) Then
                    NoOfSMS = NoOfSMS + 1
                    SchedulerIDs = SchedulerIDs & delim & thisArr(0)
                    delim = ","
                Else
                    ' When a new group starts, the finished group is written out first; at i = 0
                    ' there is nothing to write yet.
                    If i > 0 Then
                        Dim newItem As ListViewItem
                        newItem = listScheduledData.Items.Add(strSchedulerTitle)
                        With newItem
                            .SubItems.Add(CStr(NoOfSMS))
                            .SubItems.Add(strScheduledDateTime)
                            .SubItems.Add(SchedulerIDs)

                        End With
                        SchedulerIDs = ""
                        intNewCount = intNewCount + 1

                        delim = ""
                        NoOfSMS = 1
                    End If

                    Dim dt1 As DateTime
                    dt1 = DateAdd("n", CInt(thisArr(3)), Now)
                    strScheduledDateTime = dt1.ToString("dddd dd MMM yyyy hh:mm tt")
                    strSchedulerTitle = thisArr(1)
                    SchedulerIDs = SchedulerIDs & delim & thisArr(0)
                    delim = ","
                End If

            Next
            Dim lastItem As ListViewItem
            ' The last group never meets a following entry, so it is added after the loop.
            lastItem = listScheduledData.Items.Add(strSchedulerTitle)
            With lastItem
                .SubItems.Add(CStr(NoOfSMS))
                .SubItems.Add(strScheduledDateTime)
                .SubItems.Add(SchedulerIDs)

            End With
        Else
            btn_save.Enabled = False
            DeleteScheduler.Enabled = False
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Copies the selected row's title, count and time into the pickers. With several rows
    ''' selected, the last one decides what they show.
    ''' </summary>
    Private Sub listScheduledData_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listScheduledData.SelectedIndexChanged

        Dim items As ListView.SelectedListViewItemCollection
        items = listScheduledData.SelectedItems
        Dim prevschedulerTitle As String
        Dim _PrevDate As Date
        Dim prevNoOfSMS As Integer
        Dim item As ListViewItem
        For Each item In items
            prevschedulerTitle = item.SubItems(0).Text
            _PrevDate = CDate(item.SubItems(2).Text)
            prevNoOfSMS = CInt(item.SubItems(1).Text)
            ' The year items are Integers, so an Integer year selects by value; a year outside the
            ' list leaves the selection unchanged.
            combo_year.SelectedItem = Year(_PrevDate)
            ' Setting the month rebuilds the day list and resets the day, so the day must be set
            ' after the month.
            combo_month.SelectedIndex = Month(_PrevDate) - 1
            combo_dd.SelectedIndex = DatePart(DateInterval.Day, _PrevDate) - 1
            ' A stored time falls on a slot or is rounded up to the next one, in the same way as
            ' during loading.
            For count As Integer = 0 To combo_Times.Items.Count - 1
                If (CDate(combo_Times.Items(count)) >= TimeValue(_PrevDate)) Then
                    combo_Times.SelectedIndex = count
                    Exit For
                End If
            Next

        Next

    End Sub

    Private Sub DeleteScheduler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteScheduler.Click
        Dim postObj As ClsPostInfo = New ClsPostInfo(GlobalSubs.gstrServer, CStr(GlobalSubs.gintPort))
        If listScheduledData.Items.Count <= 0 Or listScheduledData.SelectedItems.Count <= 0 Then

            MsgBox("Please Select Scheduler To Delete!!!", MsgBoxStyle.Information, "SelvaLia.com")
            Exit Sub


        End If

        Dim items As ListView.SelectedListViewItemCollection
        items = listScheduledData.SelectedItems
        Dim schedulerTitle As String = Nothing
        Dim schedulerID As String
        Dim item As ListViewItem
        ' With several rows selected, only the last one's title and comma-joined IDs are used.
        For Each item In items

            schedulerTitle = item.SubItems(0).Text
            schedulerID = item.SubItems(3).Text

        Next


        If MsgBox("Do You Really Want To Delete Scheduler? " + vbLf + """" + schedulerTitle + """", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "SelvaLia.com") = MsgBoxResult.No Then
            Exit Sub
        End If

        Dim postString As String
        Dim postResult As String
        Dim SendSMSResultString As String
        ' No newDateTimeMin is sent, unlike the edit request to the same endpoint.
        postString = "schIDs=" & schedulerID
        postString = postString & "&user=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSUserName))
        postString = postString & "&passwd=" & HttpUtility.UrlEncode(Trim(GlobalSubs.gstrSMSPasswd))

        postString = postString & "&ver=1.0"
        postResult = postObj.PostInfo("SMS_Excel_1/EditDeleteScheduler.asp", postString)

        Select Case postResult
            Case "000"
                'NEW SMS_GOOD_NEW_MESSAGES

            Case "001"
                'SMS_NO_BALANCE
                SendSMSResultString = "No Balance. Please buy SMS credits from SelvaLia.com"

            Case "002"
                'SMS_INVALID_USER
                SendSMSResultString = "Invalid User Name"

            Case "003"
                'SMS_INVALID_PASSWORD
                SendSMSResultString = "Invalid Password"


            Case "0110"
                'SMS_BLOCK_ACCOUNT
                SendSMSResultString = "Your account has been blocked"

            Case "<ERROR>"
                'SMS_ERROR
                SendSMSResultString = "Error occured while sending SMS messages"

            Case Else
                SendSMSResultString = postResult


        End Select


        ' For "000" the dialog shows the raw code, because the mapped text stays Nothing.
        MsgBox(If(SendSMSResultString, postResult), MsgBoxStyle.Information, "SelvaLia.com")
        ' The row is removed only when the reply contains "Success": the last selected one, whose
        ' IDs were sent.
        If (InStr(1, postResult, "Success") <> 0) Then
            items(items.Count - 1).Remove()
        End If
    End Sub

End Class
