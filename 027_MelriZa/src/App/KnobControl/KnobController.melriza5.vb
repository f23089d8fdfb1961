Namespace App.KnobControl
Partial Module KnobController
    ''' <summary>A knob that could not be read: its control's last reading counts as failed.</summary>
    Public Sub FlagPotenziometriLetturaIniziale_GetFalse(ByVal ctrl As TalvaLor.CtrlWinClass)
        ctrl.RisultatoUltimaLettura = False
    End Sub
End Module
End Namespace
