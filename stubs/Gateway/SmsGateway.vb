' Stand-in for the SMS gateway (sms-gateway.example), which can't be had here. It serves the pages
' under SMS_Excel_1/ that the add-in posts to, over plain HTTP on 127.0.0.1, taking requests in
' proxy form, and computes each reply from the request and its own state: the accounts read from
' its data file, the templates, the scheduled SMS and the messages it has sent. Each SMS it sends is
' printed as one line on its output, where it stands in for the phone network.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Web

Public Class SmsGateway

    Public Class Account
        Public Password As String
        Public Credits As Integer
        Public Blocked As Boolean
        Public SenderIds As New List(Of String)
        Public ReadOnly Templates As New List(Of KeyValuePair(Of String, String))
    End Class

    Public Class Sms
        Public User, Number, SenderId, Type, Text, Status As String
        Public Parts As Integer
        Public Time As Date
    End Class

    Public Class Scheduled
        Public Id As Integer
        Public Title As String
        Public Due As Date
        Public Message As Sms
    End Class

    ''' <summary>The modes of submission this gateway offers, as code-label entries.</summary>
    Public Const Modes As String = "L-Microsoft Excel,C-Compose,M-Messenger,G-Group SMS,W-Web SMS,A-API"

    Public ReadOnly Accounts As New Dictionary(Of String, Account)
    Public ReadOnly Messages As New List(Of Sms)
    Public ReadOnly Schedule As New List(Of Scheduled)
    ''' <summary>Each request's page and form fields, in the order they came.</summary>
    Public ReadOnly Requests As New List(Of KeyValuePair(Of String, Dictionary(Of String, String)))
    Private nextId As Integer = 1
    Private listener As TcpListener
    Private dueTimer As Threading.Timer

    ''' <summary>Reads the accounts: user, password, credits, blocked (0/1), sender IDs joined by ";".</summary>
    Public Sub New(ByVal accountsFile As String)
        For Each line As String In File.ReadAllLines(accountsFile).Skip(1)
            Dim f() As String = line.Split(","c)
            If f.Length < 5 Then Continue For
            Accounts(f(0)) = New Account With {.Password = f(1), .Credits = CInt(f(2)), .Blocked = f(3) = "1",
                .SenderIds = f(4).Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries).ToList()}
        Next
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        If args.Length < 1 Then
            Console.WriteLine("usage: Gateway.exe PORT [ACCOUNTS.csv]")
            Return
        End If
        Dim gateway As New SmsGateway(If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "accounts.csv")))
        gateway.Start(CInt(args(0)))
        Console.WriteLine("SMS gateway stand-in listening on 127.0.0.1:" & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Listens on 127.0.0.1 only; scheduled SMS are sent when due, checked every second.</summary>
    Public Sub Start(ByVal port As Integer)
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        dueTimer = New Threading.Timer(Sub() SendDue(), Nothing, 1000, 1000)
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        Do
            Try
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reply() As Byte = Encoding.UTF8.GetBytes(HandleRequest(stream))
                    Dim head As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain; charset=utf-8" & vbCrLf &
                        "Content-Length: " & reply.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
                    stream.Write(Encoding.ASCII.GetBytes(head), 0, head.Length)
                    stream.Write(reply, 0, reply.Length)
                End Using
            Catch ex As ObjectDisposedException
                Return
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>Reads one request (absolute or plain path, Content-Length body) and answers it.</summary>
    Private Function HandleRequest(ByVal stream As Stream) As String
        Dim headerBytes As New List(Of Byte)
        Do Until headerBytes.Count >= 4 AndAlso Encoding.ASCII.GetString(headerBytes.GetRange(headerBytes.Count - 4, 4).ToArray()) = vbCrLf & vbCrLf
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Exit Do
            headerBytes.Add(CByte(b))
        Loop
        Dim lines() As String = Encoding.ASCII.GetString(headerBytes.ToArray()).Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim length As Integer = 0
        For Each line As String In lines
            If line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then length = CInt(line.Substring(15).Trim())
        Next
        Dim body(length - 1) As Byte
        Dim read As Integer = 0
        Do While read < length
            Dim n As Integer = stream.Read(body, read, length - read)
            If n <= 0 Then Exit Do
            read += n
        Loop
        Dim target As String = lines(0).Split(" "c)(1)
        Dim page As String = target.Substring(target.LastIndexOf("/"c) + 1)
        Dim form As New Dictionary(Of String, String)
        For Each pair As String In Encoding.UTF8.GetString(body, 0, read).Split("&"c)
            Dim i As Integer = pair.IndexOf("="c)
            If i > 0 AndAlso Not form.ContainsKey(pair.Substring(0, i)) Then form(pair.Substring(0, i)) = HttpUtility.UrlDecode(pair.Substring(i + 1))
        Next
        SyncLock Me
            Requests.Add(New KeyValuePair(Of String, Dictionary(Of String, String))(page, form))
            Return Answer(page, form)
        End SyncLock
    End Function

    Private Shared Function Field(ByVal form As Dictionary(Of String, String), ByVal name As String) As String
        Dim value As String = Nothing
        Return If(form.TryGetValue(name, value), value, "")
    End Function

    ''' <summary>000 done, 001 no credits, 002 unknown user, 003 wrong password, 0110 blocked.</summary>
    Private Function Check(ByVal form As Dictionary(Of String, String), ByRef account As Account) As String
        If Not Accounts.TryGetValue(Field(form, "user"), account) Then Return "002"
        If account.Password <> Field(form, "passwd") Then Return "003"
        If account.Blocked Then Return "0110"
        If account.Credits <= 0 Then Return "001"
        Return "000"
    End Function

    Private Function Answer(ByVal page As String, ByVal form As Dictionary(Of String, String)) As String
        If page = "Get_Modes.asp" Then Return "<SELVALIA>" & Modes & "</SELVALIA>"
        Dim account As Account = Nothing
        Dim status As String = Check(form, account)
        If page = "Get_Balance.asp" AndAlso (status = "000" OrElse status = "001") Then Return "<SELVALIA>" & account.Credits & "</SELVALIA>"
        If status <> "000" Then Return status
        Dim user As String = Field(form, "user")
        Select Case page
            Case "LoginCheck.asp"
                Return status
            Case "SaveExcelData_v2.asp", "SaveBulkSMS.aspx", "Save_UnicodeExcelData_v1.asp", "SaveSchedulerData_Excel.aspx"
                Return Send(user, account, form)
            Case "SaveUserMessageExcel07.asp"
                Return Templates(account, form)
            Case "getScheduledData_Excel.asp"
                Dim list As New StringBuilder()
                For Each s As Scheduled In Schedule.Where(Function(x) x.Message.User = user).OrderBy(Function(x) x.Due).ThenBy(Function(x) x.Id)
                    list.Append(s.Id & "-" & s.Title & "-" & s.Message.Number & "-" & CInt(Math.Ceiling((s.Due - Now).TotalMinutes)) & ",")
                Next
                Return If(list.Length = 0, "000", list.ToString())
            Case "EditDeleteScheduler.asp"
                Dim ids() As String = Field(form, "schIDs").Split(","c)
                Dim mine As List(Of Scheduled) = Schedule.Where(Function(x) x.Message.User = user AndAlso ids.Contains(CStr(x.Id))).ToList()
                If mine.Count = 0 Then Return "No scheduled SMS found"
                If form.ContainsKey("newDateTimeMin") Then
                    mine.ForEach(Sub(x) x.Due = Now.AddMinutes(Val(form("newDateTimeMin"))))
                    Return "Scheduler updated for " & mine.Count & " SMS(s)"
                End If
                mine.ForEach(Sub(x) Schedule.Remove(x))
                Return "Successfully deleted " & mine.Count & " scheduled SMS(s)"
            Case "Get_DeliveryReport.asp"
                Return "<SELVALIA>" & String.Join(Chr(127), Messages.Where(Function(m) m.User = user).Select(
                    Function(m) String.Join(Chr(2), m.Number, m.Text, m.SenderId, m.Status, m.Time.ToString("yyyy-MM-dd HH:mm:ss")))) & "</SELVALIA>"
        End Select
        Return "<ERROR>"
    End Function

    ''' <summary>
    ''' Fills each number's own text from its row of MMCellData (hex-coded on the Unicode pages) and
    ''' sends it, or schedules it when ScheduledAfterMinutes is given. A send costs one credit per part
    ''' (160 characters, 70 for Unicode) per number; one the credits can't cover sends nothing.
    ''' </summary>
    Private Function Send(ByVal user As String, ByVal account As Account, ByVal form As Dictionary(Of String, String)) As String
        Dim unicode As Boolean = Field(form, "tos") = "OL"
        Dim numbers() As String = Field(form, "mobilenumber").Split(","c)
        Dim message As String = If(unicode, FromHex(Field(form, "message")), Field(form, "message"))
        Dim rows() As String = Field(form, "MMCellData").Split(If(unicode, "I"c, Chr(127)))
        Dim batch As New List(Of Sms)
        For i As Integer = 0 To numbers.Length - 1
            Dim text As String = message
            If i < rows.Length AndAlso rows(i) <> "" Then
                For Each cell As String In rows(i).Split(If(unicode, "H"c, Chr(2)))
                    Dim parts() As String = cell.Split(If(unicode, "G"c, Chr(1)))
                    If unicode Then parts = parts.Select(Function(p) FromHex(p)).ToArray()
                    text = text.Replace("#" & parts(0) & "#", If(parts.Length > 1, parts(1), ""))
                Next
            End If
            batch.Add(New Sms With {.User = user, .Number = numbers(i), .SenderId = Field(form, "sendername"), .Text = text, .Status = "Delivered",
                .Type = If(unicode, "Unicode", If(Field(form, "tos") = "FLASH", "FLASH", "N")),
                .Parts = Math.Max(1, CInt(Math.Ceiling(text.Length / If(unicode, 70, 160))))})
        Next
        If form.ContainsKey("ScheduledAfterMinutes") Then
            Dim due As Date = Now.AddMinutes(Val(form("ScheduledAfterMinutes")))
            For Each m As Sms In batch
                Schedule.Add(New Scheduled With {.Id = nextId, .Title = Field(form, "schedulerName"), .Due = due, .Message = m})
                nextId += 1
            Next
            Return "000"
        End If
        Return Deliver(account, batch)
    End Function

    Private Function Deliver(ByVal account As Account, ByVal batch As List(Of Sms)) As String
        Dim cost As Integer = batch.Sum(Function(m) m.Parts)
        If cost > account.Credits Then Return "001"
        account.Credits -= cost
        For Each m As Sms In batch
            m.Time = Now
            Messages.Add(m)
            Console.WriteLine("SMS to " & m.Number & " from " & m.SenderId & " [" & m.Type & "]: " & m.Text)
        Next
        Return "000"
    End Function

    ''' <summary>Sends each scheduled SMS that has come due, taking its credits then.</summary>
    Private Sub SendDue()
        SyncLock Me
            For Each s As Scheduled In Schedule.Where(Function(x) x.Due <= Now).ToList()
                Schedule.Remove(s)
                If Deliver(Accounts(s.Message.User), New List(Of Sms) From {s.Message}) <> "000" Then Console.WriteLine("Scheduled SMS " & s.Id & " not sent: no credits")
            Next
        End SyncLock
    End Sub

    Private Function Templates(ByVal account As Account, ByVal form As Dictionary(Of String, String)) As String
        Dim name As String = Field(form, "MsgName")
        Dim index As Integer = account.Templates.FindIndex(Function(t) t.Key = name)
        If form.ContainsKey("getMsg") Then
            Return String.Concat(account.Templates.Select(Function(t) t.Key & "|msg_name|" & t.Value & "|msg_text|")) &
                "|SenderIDs_Data|" & String.Concat(account.SenderIds.Select(Function(s) s & "|sid|"))
        ElseIf Field(form, "delete") = "Y" Then
            If index < 0 Then Return "Message '" & name & "' not found"
            account.Templates.RemoveAt(index)
            Return "Successfully Deleted!!!"
        End If
        Dim template As New KeyValuePair(Of String, String)(name, Field(form, "SaveMsg"))
        If index < 0 Then account.Templates.Add(template) Else account.Templates(index) = template
        Return "Message '" & name & "' saved successfully"
    End Function

    ''' <summary>Each group of 4 hex digits is one UTF-16 code unit.</summary>
    Private Shared Function FromHex(ByVal hex As String) As String
        Dim text As New StringBuilder()
        For i As Integer = 0 To hex.Length - 4 Step 4
            text.Append(ChrW(Convert.ToInt32(hex.Substring(i, 4), 16)))
        Next
        Return text.ToString()
    End Function

    Public Sub [Stop]()
        dueTimer.Dispose()
        listener.Stop()
    End Sub
End Class
