Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Posts a form body to a page of the SMS gateway and returns the reply's body. It goes through the
''' proxy held in GlobalSubs (loaded by GetProxySettings); ProxyType 0 is a direct connection.
''' </summary>
Public Class ClsPostInfo
    Private ReadOnly strServer As String
    Private ReadOnly strPort As String

    Public Sub New(ByVal server As String, ByVal port As String)
        strServer = server
        strPort = port
    End Sub

    ''' <summary>
    ''' When the gateway can't be reached this does not throw: the reply begins "Unable to connect".
    ''' </summary>
    Public Function PostInfo(ByVal strPage As String, ByVal strData As String) As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create("http://" & strServer & ":" & strPort & "/" & strPage), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            If gintProxyType = 0 Then
                request.Proxy = Nothing
            Else
                Dim proxy As New WebProxy(gstrProxyName, gintProxyPort)
                If gstrProxyUserName <> "" Then proxy.Credentials = New NetworkCredential(gstrProxyUserName, gstrProxyUserPWD)
                request.Proxy = proxy
            End If

            Dim data() As Byte = Encoding.UTF8.GetBytes(strData)
            request.ContentLength = data.Length
            Using stream As Stream = request.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using

            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        Catch ex As WebException
            Return "Unable to connect: " & ex.Message
        End Try
    End Function
End Class
