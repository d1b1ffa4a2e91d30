' Stand-in for Excel itself (Excel can't be had here): it opens a workbook whose first sheet is read
' from a CSV file, loads DralaRix.dll as Excel loads an add-in, and shows one window: the add-in's
' ribbon tab as buttons above a read-only grid of the active sheet.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Tools.Ribbon

Public Class ExcelHost
    Implements IServiceProvider

    Public ReadOnly Application As New Microsoft.Office.Interop.Excel.Application()
    Public AddIn As Microsoft.Office.Tools.AddInBase
    Public ReadOnly Ribbons As New List(Of RibbonBase)

    ''' <summary>With no CSV file named, no workbook is open.</summary>
    Public Sub New(ByVal csvPath As String)
        If csvPath Is Nothing Then Return
        Dim sheet As New Worksheet With {.Name = Path.GetFileNameWithoutExtension(csvPath)}
        Using parser As New FileIO.TextFieldParser(csvPath)
            parser.SetDelimiters(",")
            Dim row As Integer = 0
            While Not parser.EndOfData
                row += 1
                Dim fields() As String = parser.ReadFields()
                For col As Integer = 0 To fields.Length - 1
                    Dim number As Double
                    If Double.TryParse(fields(col), NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                        sheet.Range(ColumnName(col) & row).Value = number
                    Else
                        sheet.Range(ColumnName(col) & row).Value = fields(col)
                    End If
                Next
            End While
        End Using
        Application.ActiveWorkbook = New Workbook()
        Application.ActiveWorkbook.Worksheets.Add(sheet)
        Application.ActiveWorkbook.ActiveSheet = sheet
    End Sub

    Public Shared Function ColumnName(ByVal index As Integer) As String
        ' Names columns with one or two letters, A for 0 up to ZZ for 701; Excel's columns run on
        ' to three letters.
        Return If(index < 26, "", ChrW(AscW("A"c) + index \ 26 - 1)) & ChrW(AscW("A"c) + index Mod 26)
    End Function

    ''' <summary>Creates the class marked StartupObject, runs its start as Excel does, then loads its ribbons.</summary>
    Public Sub LoadAddIn(ByVal addInPath As String)
        Dim types() As Type = Assembly.LoadFrom(addInPath).GetTypes()
        For Each t As Type In types
            If t.IsDefined(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute), False) Then
                AddIn = CType(Activator.CreateInstance(t, New Microsoft.Office.Tools.Excel.ApplicationFactory(), Me), Microsoft.Office.Tools.AddInBase)
            End If
        Next
        AddIn.Initialize()
        AddIn.InitializeDataBindings()
        AddIn.FinishInitialization()
        For Each t As Type In types
            If GetType(RibbonBase).IsAssignableFrom(t) Then Ribbons.Add(CType(Activator.CreateInstance(t), RibbonBase))
        Next
        For Each ribbon As RibbonBase In Ribbons
            ribbon.OnLoad()
        Next
    End Sub

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        Return If(serviceType Is GetType(Microsoft.Office.Interop.Excel.Application), Application, Nothing)
    End Function

    <STAThread>
    Public Shared Sub Main(ByVal args() As String)
        Dim host As New ExcelHost(If(args.Length > 0, args(0), Nothing))
        host.LoadAddIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DralaRix.dll"))
        System.Windows.Forms.Application.Run(New ExcelWindow(host))
    End Sub
End Class

Public Class ExcelWindow
    Inherits Form

    Private ReadOnly host As ExcelHost
    ''' <summary>
    ''' Read-only, so cells change only through the add-in; in Excel the user can also type into
    ''' them.
    ''' </summary>
    Private ReadOnly grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
    Private ReadOnly buttons As New Dictionary(Of Button, RibbonButton)

    Public Sub New(ByVal host As ExcelHost)
        Me.host = host
        Text = "Excel stand-in"
        Size = New Size(1000, 600)
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        For Each ribbon As RibbonBase In host.Ribbons
            For Each tab As RibbonTab In ribbon.Tabs
                For Each group As RibbonGroup In tab.Groups
                    bar.Controls.Add(New Label With {.Text = tab.Label & " / " & group.Label & ":", .AutoSize = True})
                    AddButtons(bar, group.Items)
                Next
            Next
        Next
        Controls.Add(grid)
        Controls.Add(bar)
        ShowState()
    End Sub

    Private Sub AddButtons(ByVal bar As FlowLayoutPanel, ByVal items As List(Of RibbonControl))
        For Each item As RibbonControl In items
            Dim ribbonButton As RibbonButton = TryCast(item, RibbonButton)
            If ribbonButton IsNot Nothing Then
                Dim b As New Button With {.Text = ribbonButton.Label, .AutoSize = True}
                AddHandler b.Click, Sub()
                                        ribbonButton.PerformClick()
                                        ' The grid is refreshed only when the window opens and
                                        ' after a ribbon button's click, where Excel redraws each
                                        ' cell as it changes.
                                        ShowState()
                                    End Sub
                buttons.Add(b, ribbonButton)
                bar.Controls.Add(b)
            End If
            ' Buttons inside menus and button groups are laid out flat in the bar, where Excel
            ' shows a menu's buttons in its drop-down.
            AddButtons(bar, item.Items)
        Next
    End Sub

    ''' <summary>Shows each button's Enabled state and the active sheet as it is now.</summary>
    Private Sub ShowState()
        ' Under Mono a modal form that disposes itself (as FrmLogin does) leaves this window disabled.
        Enabled = True
        For Each pair As KeyValuePair(Of Button, RibbonButton) In buttons
            pair.Key.Enabled = pair.Value.Enabled
        Next
        Dim sheet As Worksheet = TryCast(host.Application.ActiveSheet, Worksheet)
        grid.Rows.Clear()
        grid.Columns.Clear()
        If sheet Is Nothing Then Return
        Dim lastRow As Integer = sheet.UsedRange.Row + sheet.UsedRange.Rows.Count - 1
        Dim lastColumn As Integer = 0
        For Each address As String In sheet.Cells.Keys
            Dim columnNumber As Integer = 0
            For Each letter As Char In address.TrimEnd("0123456789".ToCharArray())
                columnNumber = columnNumber * 26 + AscW(letter) - AscW("A"c) + 1
            Next
            lastColumn = Math.Max(lastColumn, columnNumber)
        Next
        For col As Integer = 0 To lastColumn - 1
            grid.Columns.Add(ExcelHost.ColumnName(col), ExcelHost.ColumnName(col))
        Next
        If lastColumn = 0 Then Return
        For row As Integer = 1 To lastRow
            Dim values(lastColumn - 1) As Object
            For col As Integer = 0 To lastColumn - 1
                values(col) = sheet.Range(ExcelHost.ColumnName(col) & row).Value
            Next
            grid.Rows(grid.Rows.Add(values)).HeaderCell.Value = CStr(row)
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        host.AddIn.OnShutdown()
        MyBase.OnFormClosed(e)
    End Sub
End Class
