' Designer half of a Windows Forms user control that frees its component container on disposal and
' keeps checksum-related settings in private fields.
Option Explicit On
Option Strict On

Imports System.Windows.Forms

Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal sits in Finally so it still runs if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared without a size, this array stays Nothing until assigned.
    ''' </summary>
    Dim CheckType() As ECTCheckSumProvider.CheckSum.CheckSumType
    Dim CheckNumber As Integer

    Dim ContainsCheckSum As Boolean

End Class
End Namespace
