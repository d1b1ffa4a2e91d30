' Shared module state and helpers, plus the COM-visible ribbon class. Encrypt and Decrypt are a
' reversible pair: Decrypt reads the final character as the position of an inserted key character,
' removes that character, and undoes the per-character shift. GetProxySettings fills the module's
' proxy fields from stored program settings, and URLEncode1 escapes text for query strings.
' GetCustomUI returns ribbon markup read from an embedded resource, and Ribbon_Load keeps the
' ribbon interface it is given.
Imports Microsoft.Office.Interop.Excel
Imports System.Reflection
Imports System.IO
Imports Microsoft.Office.Core
Module GlobalSubs

    Public oApp As Microsoft.Office.Interop.Excel.Application

    'Server Settings
    Public gstrServer As String = "", gintPort As Integer = 0
    Public gstrUserName As String = "", gstrUserPWD As String = ""
    Public gstrModesOfSubmission As String = ""

    'http View Variables
    Public gstrGetHTTPServer As String = ""
    Public gstrSMSUserName As String = "", gstrSMSPasswd As String = ""
    Public IsUserLoggedIn As Boolean = False


    'Proxy Settings Private Variables
    Public gintProxyType As Integer = 0, gstrProxyName As String = ""
    Public gintProxyPort As Integer = 0, gstrProxyUserName As String = "", gstrProxyUserPWD As String = ""
    Public gstrSqlQuery As String = ""
    Public msgarray() As String
    Public mnoArray() As String
    Public ContinueFromPreview As Boolean

    ''' <summary>
    ''' The key is the digit sum of year+month+day+hour+minute+second at call time. For example, a
    ''' total of 2071 gives the key 10. Each character is shifted by the key plus its distance from
    ''' the end, so the last character is shifted by the key alone. The key is then inserted as a
    ''' character before a random position X, and Chr(X) is appended. With key 10, "AB" becomes
    ''' "LL", and if X is 1 the result is Chr(10)&amp;"LL"&amp;Chr(1). Empty input returns just
    ''' Chr(1).
    ''' </summary>
    Public Function Encrypt(ByVal strData As String) As String
        Dim i As Integer, X As Integer, intLen As Integer, intStore As Integer, strEncodedString As String
        Dim tme As Date
        Encrypt = "": strEncodedString = ""
        tme = Now
        intLen = tme.Year + tme.Month + tme.Day + tme.Hour + tme.Minute + tme.Second
        For i = 1 To Len(CStr(intLen))
            intStore = intStore + CInt(Mid(CStr(intLen), i, 1))
        Next i
        For i = 1 To Len(strData)
            strEncodedString = strEncodedString & Chr(Asc(Mid(strData, i, 1)) + intStore + Len(Mid(strData, i)) - 1)
        Next i
        X = Int(Len(strEncodedString) * Rnd() + 1)
        For i = 1 To Len(strEncodedString)
            If i = X Then Encrypt = Encrypt & Chr(intStore)
            Encrypt = Encrypt & Mid(strEncodedString, i, 1)
        Next i
        Encrypt = Encrypt & Chr(X)
    End Function

    Public Sub GetProxySettings()
        ' If the first read throws, the type stays 1. Any fields not yet read keep their earlier
        ' values after the message box is shown.
        gintProxyType = 1
        Try
            ' Prefixing "0" makes an empty or missing setting parse as 0 through Val instead of
            ' failing.
            gintProxyType = Val("0" & GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyType", 0))
            gstrProxyName = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyName", "")
            gintProxyPort = Val("0" & GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyPort", 0))
            gstrProxyUserName = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserName", "")
            gstrProxyUserPWD = GetSetting("SelvaLiaExcel", "ProxySettings", "ProxyUserPWD", "")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses Encrypt using only the string itself. The last character gives X, and the character
    ''' at position X supplies the key and is left out. Each remaining character is shifted back by
    ''' the key plus its distance from the end. For Chr(10)&amp;"LL"&amp;Chr(1), this gives X=1 and
    ''' key 10, and "LL" decodes to "AB".
    ''' </summary>
    Public Function Decrypt(ByVal strEncryptData As String) As String
        Dim i As Integer, X As Integer, intStore As Integer, strDecodedString As String
        Decrypt = ""
        strDecodedString = ""
        X = Asc(Right(strEncryptData, 1))
        For i = 1 To Len(Mid(strEncryptData, 1, Len(strEncryptData) - 1))
            If i <> X Then
                strDecodedString = strDecodedString & Mid(strEncryptData, i, 1)
            Else
                intStore = Asc(Mid(strEncryptData, i, 1))
            End If
        Next i
        For i = 1 To Len(strDecodedString)
            Decrypt = Decrypt & Chr(Asc(Mid(strDecodedString, i, 1)) - intStore - Len(Mid(strDecodedString, i)) + 1)
        Next i
    End Function

    ''' <summary>
    ''' Letters and digits are kept, a space becomes "+", and every other character becomes "%" plus
    ''' its hex code padded to two digits. For example, "a b&amp;" becomes "a+b%26".
    ''' </summary>
    Public Function URLEncode1(ByVal Text As String) As String
        Dim C As Integer, Por As Integer
        URLEncode1 = Text
        ' The loop walks backwards, so widening a character into three doesn't shift the positions
        ' still to be visited.
        For Por = Len(URLEncode1) To 1 Step -1
            C = Asc(Mid$(URLEncode1, Por, 1))
            Select Case C
                Case 48 To 57, 65 To 90, 97 To 122
                    ' ne treba da ja menuvam
                Case 32
                    Mid$(URLEncode1, Por, 1) = "+"
                Case Else
                    URLEncode1 = Left$(URLEncode1, Por - 1) & "%" & Hex(C).PadLeft(2, "0"c) & Mid$(URLEncode1, Por + 1)
            End Select
        Next Por
    End Function

End Module
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class Ribbon
    Implements Microsoft.Office.Core.IRibbonExtensibility

    Private ribbon As Microsoft.Office.Core.IRibbonUI

    Public Sub New()
    End Sub


#Region "IRibbonExtensibility Members"

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        ' Office asks for the ribbon markup through this call, and every ribbonID gets the same
        ' embedded resource.
        Return GetResourceText("DralaRix.Ribbon.xml")
    End Function

#End Region

#Region "Ribbon Callbacks"
    'Create callback methods here. For more information about adding callback methods, visit http://go.microsoft.com/fwlink/?LinkID=271226

    Public Sub Ribbon_Load(ByVal ribbonUI As Microsoft.Office.Core.IRibbonUI)
        Me.ribbon = ribbonUI
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Matches the resource name without regard to case against the assembly's manifest resources.
    ''' It returns the whole text of the first match, or Nothing if no name matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As StreamReader = New StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function

#End Region
End Class
