' Holds the add-in's shared entry points: the add-in instance, the Excel application factory and a
' ribbon collection built from that factory. ThisAddIn and Factory can each be assigned only once.
' Ribbons relies on Factory having been assigned before it is first read.
Option Strict On
Option Explicit On

Imports System
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon

<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "12.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Partial Friend NotInheritable Class Globals

    Private Shared _factory As Global.Microsoft.Office.Tools.Excel.ApplicationFactory
    Private Shared _ThisAddIn As Global.DralaRix.ThisAddIn
    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so all access goes through
    ''' the shared members.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Friend Shared Property ThisAddIn() As Global.DralaRix.ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As Global.DralaRix.ThisAddIn)
            ' Write-once guard: the first assignment is stored, and any later assignment throws
            ' NotSupportedException, even if it passes the same value.
            If (_ThisAddIn Is Nothing) Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared Property Factory() As Global.Microsoft.Office.Tools.Excel.ApplicationFactory
        Get
            Return _factory
        End Get
        Set(ByVal value As Global.Microsoft.Office.Tools.Excel.ApplicationFactory)
            If (_factory Is Nothing) Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' Built lazily on first access by casting the stored factory to the general Tools
            ' factory to obtain its ribbon factory, then cached for every later call.
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(DirectCast(_factory, Global.Microsoft.Office.Tools.Factory).GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property
End Class
