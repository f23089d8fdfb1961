Imports CalneZa.CommonModuleAC

Namespace IxdeLio
Partial Public Class FrmSpecialFunctions

    ''' <summary>Cleared when Escape closes the dialog.</summary>
    Private Fine As Boolean = True

    ''' <summary>The tables this dialog added or removed, one line each, for the log.</summary>
    Private Modifiche_string_OPF As String = ""

    ''' <summary>The changes made so far written to the debug log.</summary>
    Private Sub Aggiungi_stringa_a_LOG_window()
        SuperDebugPrint(Modifiche_string_OPF)
    End Sub

End Class

Partial Module CommonModule

    ''' <summary>The oscilloscope row of the special functions is shown when interleaving is managed; no part of the suite sets it.</summary>
    Public Gestione_interleaving_ECT As Boolean

    ''' <summary>A dialog of the editor given room for its layout: it may grow but not shrink below its designed size.</summary>
    Public Sub Carico_impostazioni_form_da_ridimensionare(ByVal finestra As Form, ByVal nome As String)
        finestra.MinimumSize = finestra.Size
    End Sub

    ''' <summary>A dialog of the editor shown over the window that opens it.</summary>
    Public Sub Carico_posizione_da_database(ByVal finestra As Form)
        finestra.StartPosition = FormStartPosition.CenterParent
    End Sub

End Module
End Namespace
