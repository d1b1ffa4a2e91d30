' Hosts an Excel add-in on the Office tools AddInBase and wires its startup and shutdown. The
' constructor stores the factory in Globals, and Initialize then fetches the Excel Application,
' publishes this instance to Globals, loads cached data and builds the task pane and smart tag
' collections from that factory. InitializeDataBindings brackets binding with BeginInit and
' EndInit on the add-in and both collections, so it needs InitializeControls to have run first. On
' startup, shared GlobalSubs state gets the Application, the server and port, an HTTP base address
' and a default MODES registry value. OnShutdown disposes both collections before the base
' shutdown runs.
Imports Microsoft.Office.Core

''' <summary>
''' The FullTrust demand means every caller in the stack must hold full trust, or a security
''' exception stops the add-in from being created.
''' </summary>
<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Both collections stay Nothing until InitializeControls creates them, and
    ''' BeginInitialization, EndInitialization and OnShutdown all dereference them.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
    Friend WithEvents VstoSmartTags As Microsoft.Office.Tools.SmartTagCollection
    Friend WithEvents Application As Microsoft.Office.Interop.Excel.Application

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
            <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' InitializeControls casts this stored factory to Tools.Factory, so it has to be set here,
        ' before Initialize runs.
        Global.DralaRix.Globals.Factory = factory
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Gets the host's Application object by its item name "Application". ThisAddIn_Startup
        ' later copies it into GlobalSubs.oApp.
        Application = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Excel.Application)(GetType(Global.Microsoft.Office.Interop.Excel.Application), "Application")
        ' Globals.ThisAddIn is set before the cached data and controls are set up, so code they
        ' reach can already find this instance.
        Global.DralaRix.Globals.ThisAddIn = Me
        ' Visual styles have to be turned on before any Windows Forms control is created to take
        ' effect.
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        InitializeCachedData()
        InitializeControls()
        InitializeComponents()
        InitializeData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which runs ThisAddIn_Startup through its Handles
        ' clause.
        OnStartup()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        BeginInitialization()
        BindToData()
        EndInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' With no data host there is no cache to fill, so the method returns without doing
        ' anything.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        ' Cached members are filled only once the host reports its cache as initialized. Otherwise
        ' they keep their current values.
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
            System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' Unlike InitializeCachedData, this and the other caching helpers do not check DataHost
        ' for Nothing, so a data host must be present.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
            System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
            System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        BeginInit()
        Me.CustomTaskPanes.BeginInit()
        Me.VstoSmartTags.BeginInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        ' Ends initialization in the reverse order of BeginInitialization, so the add-in's own
        ' EndInit runs last, after both collections have finished.
        Me.VstoSmartTags.EndInit()
        Me.CustomTaskPanes.EndInit()
        EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        ' Both collections are created with this add-in as owner and with their field names as
        ' identifiers.
        Me.CustomTaskPanes = CType(Global.DralaRix.Globals.Factory, Global.Microsoft.Office.Tools.Factory).CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
        Me.VstoSmartTags = CType(Global.DralaRix.Globals.Factory, Global.Microsoft.Office.Tools.Factory).CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
            System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        ' Asks the data host whether the named member still has to be filled from the cache.
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
            <System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0")> _
            <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' Disposes the collections in reverse creation order before the base shutdown runs.
        Me.VstoSmartTags.Dispose()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so a method can bind to these buttons' events with a Handles clause.
    ''' </summary>
    Private WithEvents mObjSelvaLiaComBarButSendSMS As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mObjSelvaLiaComBarButDR As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaComBarButGetBal As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaComBarButProxySettings As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaComBarButDemo As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButSendSMS As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButDR As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButGetModes As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButGetBal As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButLogin As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButLogout As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButProxySettings As Microsoft.Office.Core.CommandBarButton
    Private WithEvents mobjSelvaLiaMenuBarButDemo As Microsoft.Office.Core.CommandBarButton

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        ' Later shared code reaches Excel through GlobalSubs.oApp, not through this class.
        GlobalSubs.oApp = Me.Application

        'initialize variables
        Dim strModes As String = ""
        ' Server and port are set before GetProxySettings runs. The HTTP base address is built
        ' afterward from gstrServer as it stands then.
        GlobalSubs.gstrServer = "sms-gateway.example" 'this is the production app
        GlobalSubs.gintPort = 80
        GetProxySettings()
        GlobalSubs.gstrGetHTTPServer = "http://" & GlobalSubs.gstrServer


        'read setting in registry
        strModes = GetSetting("SelvaLiaExcel", "STARTUP", "MODES", "")
        ' The default list of letter-and-label modes is written only when the value is missing or
        ' empty, so a MODES value that is already stored is left unchanged.
        If strModes = "" Then
            SaveSetting("SelvaLiaExcel", "STARTUP", "MODES", "L-Microsoft Excel,C-Compse,M-Messenger,G-Group SMS,E-Email2SMS / Microsoft Outlook,R-Reminders,B-Birthday,A-Anniversary,H-Hand 2 Many")

        End If

    End Sub

    ''' <summary>
    ''' Runs on the Shutdown event and does nothing. The task pane and smart tag collections are
    ''' disposed in OnShutdown.
    ''' </summary>
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        'Do any shutdown processing here

    End Sub

End Class
