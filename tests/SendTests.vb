Imports Xunit

''' <summary>Send SMS from the sheet, its options, templates, merge columns and mistakes, and the delivery report.</summary>
Public Class SendTests
    Inherits ExcelTest

    ''' <summary>
    ''' Row 1 is the header, and rows 2 to 6 hold Anna, Bob, Cara, Dev and Eve. Bob's row 3 has no
    ''' number, so a range that covers it sends one message fewer: rows 2 to 4 give two messages,
    ''' for Anna and Cara.
    ''' </summary>
    Private Shared ReadOnly Sheet() As String = {"Name,Mobile,City", "Anna,919876500001,Pune", "Bob,,Delhi", "Cara,919876500003,Goa", "Dev,919876500004,Agra", "Eve,919876500005,Pune"}
    ''' <summary>
    ''' Taken when each test's instance is built, so Received sees only this test's messages on the
    ''' shared gateway.
    ''' </summary>
    Private ReadOnly sent As Integer = Gateway.Messages.Count

    ''' <summary>Opens the sheet, logs in and opens Send SMS from the ribbon, with the mobile numbers in column B.</summary>
    Private Function OpenSendSms(Optional ByVal lines() As String = Nothing) As Form
        ' Without lines the five-person sheet is used; OpenSheet makes the new workbook the active
        ' one.
        OpenSheet(If(lines, Sheet))
        SignIn()
        ' Send Sms opens its form without blocking, so the form is among the open forms once
        ' PerformClick returns.
        Button("Send Sms", "Tool Bar").PerformClick()
        Dim f As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "FrmSendSMS")
        Control(f, "cmbMobileNumbersCell").Text = "B"
        Return f
    End Function

    Private Shared Sub SetRows(ByVal f As Form, ByVal startRow As String, ByVal endRow As String)
        Control(f, "txtStartRow").Text = startRow
        Control(f, "txtEndRow").Text = endRow
    End Sub

    Private Shared Sub Check(ByVal f As Form, ByVal name As String)
        Dim box As Object = Control(f, name)
        ' Late binding lets one helper tick both check boxes and radio buttons, since both have
        ' Checked.
        box.Checked = True
    End Sub

    ''' <summary>Picks this date and time in the year, month, day and time lists of a form.</summary>
    Private Shared Sub SetDate(ByVal f As Form, ByVal due As Date)
        ' The year list is taken to start at the current year, and the month and day lists at 1,
        ' hence the offsets. The time must match a slot's text in the current culture, for example
        ' 10:00 AM for a due time at ten.
        CType(Control(f, "combo_year"), ComboBox).SelectedIndex = due.Year - Today.Year
        CType(Control(f, "combo_month"), ComboBox).SelectedIndex = due.Month - 1
        CType(Control(f, "combo_dd"), ComboBox).SelectedIndex = due.Day - 1
        CType(Control(f, "combo_Times"), ComboBox).SelectedItem = due.ToString("hh:mm tt")
    End Sub

    Private Shared Function Schedule(ByVal f As Form, ByVal title As String, ByVal due As Date) As List(Of String)
        Check(f, "chkSetScheduler")
        Control(f, "txt_SchedulerName").Text = title
        SetDate(f, due)
        ' The first message box asks for confirmation and is answered Yes; the second reports the
        ' outcome.
        Return Drive(Sub() Click(f, "cmdSend"), Msg("Yes"), Msg())
    End Function

    Private Function Received() As IEnumerable(Of String)
        Return Gateway.Messages.Skip(sent).Select(Function(m) m.Number & ":" & m.Text)
    End Function

    ''' <summary>
    ''' The key is the page posted to, and the value holds its posted fields.
    ''' </summary>
    Private Function LastPost() As KeyValuePair(Of String, Dictionary(Of String, String))
        Return Gateway.Requests.Last()
    End Function

    <Fact>
    Public Sub RowRangeSendsEachNumberItsOwnTextAndTakesTheCredits()
        Dim f As Form = OpenSendSms()
        Dim before As Integer = Gateway.Accounts("demo").Credits
        SetRows(f, "2", "4")
        Control(f, "txtMsg1").Text = "Hello #A# of #C#"
        ' Placeholders #A# and #C# are filled from columns A and C of each row that is sent.
        Assert.Equal({"2 SMS Messages Sent"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        Assert.Equal({"919876500001:Hello Anna of Pune", "919876500003:Hello Cara of Goa"}, Received())
        ' Each short message costs one credit, so two messages cost two credits.
        Assert.Equal(before - 2, Gateway.Accounts("demo").Credits)
        Assert.Equal({"SaveExcelData_v2.asp", "N", "0"}, {LastPost().Key, LastPost().Value("tos"), LastPost().Value("IsConcatSMS")})
    End Sub

    <Fact>
    Public Sub RowsListSendsOnlyThoseRows()
        Dim f As Form = OpenSendSms()
        Check(f, "optRows")
        Assert.True(Control(f, "txtRows").Enabled)
        Assert.False(Control(f, "txtStartRow").Enabled)
        ' '2-3,5' names rows 2, 3 and 5, which are Anna, Bob with no number, and Dev, so two
        ' messages go out.
        Control(f, "txtRows").Text = "2-3,5"
        Control(f, "txtMsg1").Text = "Hi #A#"
        Assert.Equal({"2 SMS Messages Sent"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        Assert.Equal({"919876500001:Hi Anna", "919876500004:Hi Dev"}, Received())
    End Sub

    <Fact>
    Public Sub SelectAllSendsEveryNumberOfTheSheetAsFlash()
        Dim f As Form = OpenSendSms()
        Check(f, "SelectAllRadio")
        Check(f, "FlashCheckBox")
        Control(f, "txtMsg1").Text = "All hands"
        Assert.Equal({"4 SMS Messages Sent"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        ' Every row with a number is sent in sheet order, with Bob's row left out, and the flash
        ' box sets each message's type.
        Assert.Equal({"919876500001", "919876500003", "919876500004", "919876500005"}, Gateway.Messages.Skip(sent).Select(Function(m) m.Number))
        Assert.All(Gateway.Messages.Skip(sent), Sub(m) Assert.Equal("FLASH", m.Type))
    End Sub

    <Fact>
    Public Sub OverOneHundredSixtyCharactersAsksFirstAndSendsAsLong()
        Dim f As Form = OpenSendSms()
        SetRows(f, "2", "2")
        Control(f, "txtMsg1").Text = New String("x"c, 170)
        ' At 170 characters a confirmation appears before anything is sent; answering Cancel sends
        ' nothing, so this is the only message box.
        Assert.StartsWith("SMS message contains more than 160 characters for the row(2)", Assert.Single(Drive(Sub() Click(f, "cmdSend"), Msg("Cancel"))))
        Assert.Empty(Received())
        Dim before As Integer = Gateway.Accounts("demo").Credits
        ' OK on the same confirmation sends the text as concatenated, and the one number costs two
        ' credits.
        Assert.Equal("1 SMS Messages Sent", Drive(Sub() Click(f, "cmdSend"), Msg("OK"), Msg()).Last())
        Assert.Equal("1", LastPost().Value("IsConcatSMS"))
        Assert.Equal(before - 2, Gateway.Accounts("demo").Credits)
    End Sub

    <Fact>
    Public Sub OverOneThousandNumbersGoToTheBulkPage()
        Dim lines As New List(Of String) From {"Name,Mobile"}
        ' Builds rows 2 to 1002. For example, i = 1 gives N1 with 919800000001, so there are 1001
        ' numbers, one over a thousand.
        For i As Integer = 1 To 1001
            lines.Add("N" & i & "," & (919800000000L + i))
        Next
        Dim f As Form = OpenSendSms(lines.ToArray())
        ' Adds one credit per number to whatever the account already holds.
        Gateway.Accounts("demo").Credits += 1001
        SetRows(f, "2", "1002")
        Control(f, "txtMsg1").Text = "Bulk"
        Assert.Equal({"1001 SMS Messages Sent"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        ' With more than a thousand numbers, the post goes to the bulk page instead of the per-row
        ' page.
        Assert.Equal("SaveBulkSMS.aspx", LastPost().Key)
        Assert.Equal(1001, Received().Count())
    End Sub

    <Fact>
    Public Sub ChosenSenderIdIsSent()
        Gateway.Accounts("demo").Templates.Add(New KeyValuePair(Of String, String)("greeting", "Hello"))
        Dim f As Form = OpenSendSms()
        Dim senders As ComboBox = CType(Control(f, "Combo_SenderID"), ComboBox)
        ' The sender list is already filled, in this order, when the form opens.
        Assert.Equal({"SELVAL", "DRALAX"}, senders.Items.Cast(Of String))
        senders.SelectedItem = "DRALAX"
        SetRows(f, "2", "2")
        Control(f, "txtMsg1").Text = "From us"
        Drive(Sub() Click(f, "cmdSend"), Msg())
        Assert.Equal("DRALAX", Gateway.Messages.Last().SenderId)
    End Sub

    <Fact>
    Public Sub PreviewShowsEachNumberAndTextAndSendsOnlyOnItsGoAhead()
        Dim f As Form = OpenSendSms()
        SetRows(f, "2", "4")
        Check(f, "chk_preview_send")
        Control(f, "txtMsg1").Text = "Dear #A#"
        Dim previewed As New List(Of String)
        Dim cancel = Answering("frmPreviewSMS", Sub(p)
                                                    ' Records each preview line as number:text, the same
                                                    ' shape Received returns, then cancels the preview.
                                                    previewed.AddRange(CType(Control(p, "lstPreview"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text & ":" & i.SubItems(1).Text))
                                                    Click(p, "cmdCancel")
                                                End Sub)
        Dim posts As Integer = Gateway.Requests.Count
        Drive(Sub() Click(f, "cmdSend"), cancel)
        Assert.Equal({"919876500001:Dear Anna", "919876500003:Dear Cara"}, previewed)
        Assert.Equal(posts, Gateway.Requests.Count)
        ' Sending from the preview window goes ahead, and what arrives matches the previewed lines
        ' in order.
        Assert.Equal({"2 SMS Messages Sent"}, Drive(Sub() Click(f, "cmdSend"), Answering("frmPreviewSMS", Sub(p) Click(p, "cmdSend")), Msg()))
        Assert.Equal(previewed, Received())
    End Sub

    <Fact>
    Public Sub UnicodeTextIsAskedAboutAndArrivesDecoded()
        Dim f As Form = OpenSendSms()
        SetRows(f, "2", "4")
        Control(f, "txtMsg1").Text = "नमस्ते #A#, स्वागत"
        ' The first message box asks whether to send the non-Latin text and is answered OK; the
        ' second reports the count.
        Dim shown = Drive(Sub() Click(f, "cmdSend"), Msg("OK"), Msg())
        Assert.Equal({"Message is considering language SMS Send Anyway", "2 SMS Messages Sent"}, shown)
        Assert.Equal({"919876500001:नमस्ते Anna, स्वागत", "919876500003:नमस्ते Cara, स्वागत"}, Received())
        Assert.Equal({"Save_UnicodeExcelData_v1.asp", "Unicode"}, {LastPost().Key, Gateway.Messages.Last().Type})

        ' A failure on the way is shown, not dropped: here "Use a proxy server" with no server named.
        Button("Proxy Settings").PerformClick()
        Dim proxy As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "FrmProxySettings")
        ' Use a proxy is still checked from SetProxy in the constructor, so saving with an empty
        ' name leaves the proxy on but unnamed.
        Control(proxy, "txtProxyName").Text = ""
        Click(proxy, "cmdSave")
        ' The OK answers the language question again, and the last message is the error text,
        ' which names the exception type.
        Assert.Contains("UriFormatException", Drive(Sub() Click(f, "cmdSend"), Msg("OK"), Msg()).Last())
    End Sub

    <Fact>
    Public Sub ScheduledSmsIsHeldByTheGatewayUntilDue()
        Dim f As Form = OpenSendSms()
        SetRows(f, "2", "4")
        Control(f, "txtMsg1").Text = "Later #A#"
        ' Two days from now at 10:00 AM, which falls exactly on a slot of the five-minute time
        ' list.
        Dim due As Date = Today.AddDays(2).AddHours(10)
        Dim scheduled As Integer = Gateway.Schedule.Count
        ' Picking today's day moves the time to the first slot after now.
        Check(f, "chkSetScheduler")
        Dim times As ComboBox = CType(Control(f, "combo_Times"), ComboBox)
        times.SelectedIndex = 0
        ' Clearing the day first makes picking today's day a real change, so the form reacts even
        ' if that day was already selected.
        CType(Control(f, "combo_dd"), ComboBox).SelectedIndex = -1
        CType(Control(f, "combo_dd"), ComboBox).SelectedIndex = Today.Day - 1
        ' The expected slot is the first i for which 5 * i is above the whole minutes since
        ' midnight. At 10:07, which is 607 minutes, i is 122, the 10:10 slot. From 23:55 on no
        ' slot is later, and FirstOrDefault gives 0.
        Assert.Equal(Enumerable.Range(0, 288).FirstOrDefault(Function(i) 5 * i > Math.Floor(Now.TimeOfDay.TotalMinutes)), times.SelectedIndex)
        Dim shown = Schedule(f, "Reminder", due)
        Assert.Equal("2 SMS(s) Scheduled Successfully. Credits will be deducted at the time of sending SMS!!!", shown.Last())
        ' Nothing is delivered now; the gateway holds each message with its title and a due time
        ' within a minute of the chosen one.
        Assert.Empty(Received())
        Dim held = Gateway.Schedule.Skip(scheduled).ToList()
        Assert.Equal({"919876500001:Later Anna", "919876500003:Later Cara"}, held.Select(Function(s) s.Message.Number & ":" & s.Message.Text))
        Assert.All(held, Sub(s) Assert.InRange(s.Due, due.AddMinutes(-1), due.AddMinutes(1)))
        Assert.All(held, Sub(s) Assert.Equal("Reminder", s.Title))
    End Sub

    <Fact>
    Public Sub SchedulerMovesAndDeletesABatchOfSeveralNumbers()
        Dim f As Form = OpenSendSms()
        SetRows(f, "2", "4")
        Control(f, "txtMsg1").Text = "Batch"
        ' Due a year and two days ahead, so SetDate picks the second entry of the year list.
        Schedule(f, "Batch two", Today.AddYears(1).AddDays(2).AddHours(9))
        ' These are the ids of the two numbers' entries, later expected comma-joined in the
        ' scheduler's row.
        Dim ids() As Integer = Gateway.Schedule.Where(Function(s) s.Title = "Batch two").Select(Function(s) s.Id).ToArray()

        ' Under other AM/PM designators the form still opens, with the day's 288 time slots.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' With no answers, Drive records any modal window as unexpected, so an empty result
            ' means the German culture raised no message box and no modal window.
            Assert.Empty(Drive(AddressOf Button("Scheduler").PerformClick))
        Finally
            ' Restored in Finally, so the rest of this test and later tests run under the original
            ' culture.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim german As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "frmScheduler")
        Assert.Equal(288, CType(Control(german, "combo_Times"), ComboBox).Items.Count)
        ' Disposed so that Single below finds exactly one scheduler form.
        german.Dispose()

        Button("Scheduler").PerformClick()
        Dim scheduler As Form = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "frmScheduler")
        Dim row As ListViewItem = CType(Control(scheduler, "listScheduledData"), ListView).Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "Batch two")
        Assert.Equal({"2", String.Join(",", ids)}, {row.SubItems(1).Text, row.SubItems(3).Text})
        Dim posts As Integer = Gateway.Requests.Count
        Assert.Equal({"Please Select Scheduler To Edit!!!"}, Drive(Sub() Click(scheduler, "btn_save"), Msg()))
        Assert.Equal(posts, Gateway.Requests.Count)
        row.Selected = True
        ' Its date is copied into the year, month and day lists.
        Dim rowDate As Date = CDate(row.SubItems(2).Text)
        Assert.Equal({rowDate.Year, rowDate.Month, rowDate.Day},
                     {CInt(Control(scheduler, "combo_year").Text), CType(Control(scheduler, "combo_month"), ComboBox).SelectedIndex + 1, CInt(Control(scheduler, "combo_dd").Text)})
        Dim moved As Date = Today.AddDays(3).AddHours(11)
        SetDate(scheduler, moved)
        ' Update asks for confirmation, answered Yes, then moves every entry of the batch.
        Assert.Equal("Scheduler updated for 2 SMS(s)", Drive(Sub() Click(scheduler, "btn_save"), Msg("Yes"), Msg()).Last())
        Assert.All(Gateway.Schedule.Where(Function(s) ids.Contains(s.Id)), Sub(s) Assert.InRange(s.Due, moved.AddMinutes(-1), moved.AddMinutes(1)))
        Assert.Equal("Successfully deleted 2 scheduled SMS(s)", Drive(Sub() Click(scheduler, "DeleteScheduler"), Msg("Yes"), Msg()).Last())
        Assert.Empty(Gateway.Schedule.Where(Function(s) ids.Contains(s.Id)))
        Assert.DoesNotContain(row, CType(Control(scheduler, "listScheduledData"), ListView).Items.Cast(Of ListViewItem))
    End Sub

    <Fact>
    Public Sub TemplatesAreSavedPickedAndDeleted()
        Dim f As Form = OpenSendSms()
        ' Clears the account's saved texts, so the two saved below make up the whole list.
        Gateway.Accounts("demo").Templates.Clear()
        For Each template As String In {"first", "second"}
            Control(f, "txtMsg1").Text = "Text of " & template
            Check(f, "SaveMsgChkBox")
            Control(f, "txt_MsgName").Text = template
            Assert.Equal({"Message '" & template & "' saved successfully"}, Drive(Sub() Click(f, "SaveMsgBtn"), Msg()))
        Next
        ' Closing and reopening the form makes it load the names again, now holding both saved
        ' ones.
        f.Dispose()
        f = OpenSendSms()
        Dim names As ComboBox = CType(Control(f, "combo_display_MsgNames"), ComboBox)
        Assert.Equal({"first", "second"}, names.Items.Cast(Of String))
        names.SelectedItem = "first"
        Assert.Equal("Text of first", Control(f, "txtMsg1").Text)
        ' Deleting asks for confirmation, answered Yes, and removes the name from both the list
        ' and the account.
        Assert.Equal({"Do You Really Want To Delete 'first'", "Successfully Deleted!!!"}, Drive(Sub() Click(f, "btn_DeleteMsg"), Msg("Yes"), Msg()))
        Assert.Equal({"second"}, names.Items.Cast(Of String))
        Assert.Equal({"second"}, Gateway.Accounts("demo").Templates.Select(Function(t) t.Key))
        ' Picking the remaining name shows that selecting loads that name's text rather than
        ' leaving the earlier text.
        names.SelectedItem = "second"
        Assert.Equal("Text of second", Control(f, "txtMsg1").Text)
    End Sub

    <Fact>
    Public Sub MergeColumnIsInsertedAtTheCursor()
        Dim f As Form = OpenSendSms()
        Dim message As TextBox = CType(Control(f, "txtMsg1"), TextBox)
        message.Text = "Dear , hi"
        ' Position 5 is just after "Dear ", before the comma. Index 2 of the column list is C, so
        ' #C# is inserted there and column C is selected on the sheet.
        message.SelectionStart = 5
        CType(Control(f, "lstExcelCells"), ListBox).SelectedIndex = 2
        Click(f, "cmdAddCellToSMS")
        Assert.Equal("Dear #C#, hi", message.Text)
        Assert.Equal("C", Host.Application.ActiveSheet.SelectedColumn)
        ' Picking column A for the numbers also moves the sheet's selected column.
        CType(Control(f, "cmbMobileNumbersCell"), ComboBox).SelectedIndex = 0
        Assert.Equal("A", Host.Application.ActiveSheet.SelectedColumn)
    End Sub

    <Fact>
    Public Sub MistakesAreRefusedWithTheirMessages()
        SignIn()
        ' Reset left no workbook open, so the Menu Bar's Send SMS is refused even while logged in.
        Assert.Equal({"Work book does not exit. Please check"}, Drive(AddressOf Button("Send SMS").PerformClick, Msg()))
        Dim f As Form = OpenSendSms()
        Dim posts As Integer = Gateway.Requests.Count
        SetRows(f, "2", "4")
        ' With a valid range and no text, the empty-message check is the one that speaks.
        Assert.Equal({"Please enter message"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        Control(f, "txtMsg1").Text = "Hi"
        SetRows(f, "two", "4")
        Assert.Equal({"Start row should be numeric only"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        SetRows(f, "4", "2")
        Assert.Equal({"End row should be greater than Start row"}, Drive(Sub() Click(f, "cmdSend"), Msg()))
        Assert.Equal(posts, Gateway.Requests.Count)
    End Sub

    <Fact>
    Public Sub DeliveryReportIsWrittenIntoANewSheet()
        Dim f As Form = OpenSendSms()
        SetRows(f, "4", "5")
        Control(f, "txtMsg1").Text = "Report #A#"
        Drive(Sub() Click(f, "cmdSend"), Msg())
        ' Counts every message of demo on the shared gateway, including earlier tests' messages,
        ' since the report lists them all under a header row.
        Dim count As Integer = Gateway.Messages.Where(Function(m) m.User = "demo").Count()
        Dim shown = Drive(AddressOf Button("Delivery Report", "Tool Bar").PerformClick, Answering("FrmDR", Sub(d) Click(d, "cmdGetReport")), Msg())
        Assert.Equal({count & " delivery report(s) written to the sheet 'Delivery Report'"}, shown)
        ' Cell reads the active sheet, so the new report sheet must be the active one.
        Assert.Equal({"Mobile Number", "Message", "Sender ID", "Status", "Time"}, {Cell("A1"), Cell("B1"), Cell("C1"), Cell("D1"), Cell("E1")})
        ' With the header in row 1, the reports fill rows 2 to count + 1, so this test's two
        ' messages, sent last, sit in rows count and count + 1. With count 5, Cara is in A5 and
        ' Dev in A6, and A7 is empty.
        Assert.Equal({"919876500003", "Report Cara", "Delivered"}, {Cell("A" & count), Cell("B" & count), Cell("D" & count)})
        Assert.Equal({"919876500004", "Report Dev", "Delivered"}, {Cell("A" & count + 1), Cell("B" & count + 1), Cell("D" & count + 1)})
        Assert.Null(Cell("A" & count + 2))
    End Sub
End Class
