Namespace ZenteVex
Partial Public Class frmDiagSelection

    ' Columns of DActionsGrid: on time, off time, repetitions and the hidden command.
    Private Const DiagonTimeGrid As Integer = 0
    Private Const DiagOffTimeGrid As Integer = 1
    Private Const StepsGrid As Integer = 2
    Private Const DiagonCommand As Integer = 3

    ''' <summary>The device file of the report in progress ("" when none).</summary>
    Private ReportDevice As String = ""
    ''' <summary>Rows written to ReportGrid so far.</summary>
    Private ContaRigheReport As Integer
    ''' <summary>The output kind chosen (1 injectors, 2 ignition, 3 multi-function I/O) and its name.</summary>
    Private TipoAzione As Integer
    Private TipoAzione_string As String = ""
    ''' <summary>The DActionsGrid cell last edited.</summary>
    Private ParRiga As Integer
    Private ParCol As Integer

End Class
End Namespace
