' Designer part of a Windows Forms user control that releases its component container when
' disposed and declares an image list and a few state fields.
Imports System.ComponentModel

Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    'Control esegue Dispose sull'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose call, not during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block runs the base Dispose even if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form

    Friend WithEvents ArrayImageList As System.Windows.Forms.ImageList

    Dim NoNT As Boolean
    Dim IcoL As ImageList
    Private eLbl As Byte
    Public NomeTabella As String
    ''' <summary>
    ''' This field starts as False until outside code sets it.
    ''' </summary>
    Public Navigator_inizializzato As Boolean

End Class
End Namespace
