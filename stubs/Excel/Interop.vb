' Stand-in for Excel's object model and the Office core types (Excel can't be had here).
' Only the members that the add-in calls; a sheet keeps its cells by address, as Excel does:
' an empty cell's Value is Nothing and a number's is a Double.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public Property ActiveWorkbook As Workbook

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return If(ActiveWorkbook Is Nothing, Nothing, ActiveWorkbook.ActiveSheet)
            End Get
        End Property
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As New Sheets(Me)
        Public Property ActiveSheet As Object
    End Class

    Public Class Sheets
        Inherits List(Of Worksheet)
        Private ReadOnly book As Workbook

        Public Sub New(ByVal book As Workbook)
            Me.book = book
        End Sub

        ''' <summary>Adds a new sheet before the active one and makes it the active sheet.</summary>
        Public Overloads Function Add() As Object
            Dim sheet As New Worksheet With {.Name = "Sheet" & (Count + 1)}
            Insert(Math.Max(0, IndexOf(TryCast(book.ActiveSheet, Worksheet))), sheet)
            book.ActiveSheet = sheet
            Return sheet
        End Function
    End Class

    Public Class Worksheet
        Public Property Name As String
        Public ReadOnly Cells As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public SelectedColumn As String

        Public Function Range(ByVal address As String) As Range
            Return New Range(Me, address)
        End Function

        Public Function Columns(ByVal column As String) As Range
            Return New Range(Me, column)
        End Function

        ''' <summary>The rows from the first to the last that hold a value.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim first As Integer = 0, last As Integer = 0
                For Each address As String In Cells.Keys
                    Dim row As Integer = Range(address).Row
                    If first = 0 OrElse row < first Then first = row
                    If row > last Then last = row
                Next
                ' This UsedRange spans only rows and always starts in column A; Excel's also spans
                ' the used columns and starts at the first used one.
                Return New Range(Me, "A" & Math.Max(first, 1)) With {.RowCount = Math.Max(last - first + 1, 1)}
            End Get
        End Property
    End Class

    Public Class Range
        Private ReadOnly sheet As Worksheet
        Private ReadOnly address As String
        Friend RowCount As Integer = 1

        Public Sub New(ByVal sheet As Worksheet, ByVal address As String)
            Me.sheet = sheet
            Me.address = address.Replace("$", "").ToUpperInvariant()
        End Sub

        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                sheet.Cells.TryGetValue(address, v)
                Return v
            End Get
            Set(ByVal v As Object)
                If v Is Nothing OrElse TypeOf v Is String AndAlso CStr(v) = "" Then
                    sheet.Cells.Remove(address)
                Else
                    sheet.Cells(address) = v
                End If
            End Set
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return CInt(Val(address.TrimStart("ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray())))
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return RowCount
            End Get
        End Property

        Public Sub [Select]()
            ' Only records the address, where Excel's Select changes the selection shown in the
            ' window.
            sheet.SelectedColumn = address
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Core
    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal ribbonID As String) As String
    End Interface

    Public Interface IRibbonUI
    End Interface

    Public Class CommandBarButton
    End Class

    Public Enum RibbonControlSize
        RibbonControlSizeRegular = 0
        RibbonControlSizeLarge = 1
    End Enum
End Namespace
