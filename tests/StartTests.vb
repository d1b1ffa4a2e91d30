Imports Xunit

Public Class StartTests

    ''' <summary>Loads the add-in in a new domain, as a new start of Excel; returns STARTUP/MODES and the ribbon's Enabled states.</summary>
    Private Shared Function StartExcel() As String
        ' A fresh domain sharing the test domain's setup makes each call a new start, so add-in
        ' state loaded by an earlier call does not carry over.
        Dim domain As AppDomain = AppDomain.CreateDomain("Excel", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            domain.DoCallBack(AddressOf LoadAddInHere)
            ' The callback returns nothing, so its result comes back through domain data under the
            ' key "seen".
            Return CStr(domain.GetData("seen"))
        Finally
            ' Unloading in Finally discards the domain even when loading fails.
            AppDomain.Unload(domain)
        End Try
    End Function

    Private Shared Sub LoadAddInHere()
        Dim host As New ExcelHost(Nothing)
        host.LoadAddIn(GetType(DralaRix.ThisAddIn).Assembly.Location)
        Dim seen As String = GetSetting("SelvaLiaExcel", "STARTUP", "MODES", "")
        For Each g As Microsoft.Office.Tools.Ribbon.RibbonGroup In host.Ribbons(0).Tabs(0).Groups
            ' Only the first item's children in each group are read, and only buttons are
            ' recorded, each as "|Label=Enabled", such as "|Login=True".
            For Each item As Microsoft.Office.Tools.Ribbon.RibbonControl In g.Items(0).Items
                If TypeOf item Is Microsoft.Office.Tools.Ribbon.RibbonButton Then seen &= "|" & item.Label & "=" & item.Enabled
            Next
        Next
        AppDomain.CurrentDomain.SetData("seen", seen)
    End Sub

    <Fact>
    Public Sub StartWritesTheDefaultModesOnlyWhenEmptyAndLoadsTheRibbon()
        ' Stored settings are cleared first, because the first start is expected to write the
        ' default list.
        DeleteSettings()
        Dim seen() As String = StartExcel().Split("|"c)
        Assert.Equal("L-Microsoft Excel,C-Compse,M-Messenger,G-Group SMS,E-Email2SMS / Microsoft Outlook,R-Reminders,B-Birthday,A-Anniversary,H-Hand 2 Many", seen(0))
        Assert.Equal({"Login=True", "Send SMS=True", "Delivery Report=True", "Get Credits Balance=True", "Get Mode Submissions=True",
                      "Proxy Settings=True", "Scheduler=True", "Interactive Demo=True", "Logout=False",
                      "Send Sms=False", "Delivery Report=False", "Get Credits Balance=False", "Get Mode Submissions=False", "Proxy Settings=True"},
                     seen.Skip(1).ToArray())

        ' A preset value must survive the next start, so defaults are written only when MODES is
        ' empty.
        SaveSetting("SelvaLiaExcel", "STARTUP", "MODES", "X-Mine")
        Assert.Equal("X-Mine", StartExcel().Split("|"c)(0))
    End Sub
End Class
