' Shows a modal custom input form owned by the main window and returns its text. Caller values go
' into the form's settings object, and the form loads settings, language and scale; after it
' closes, the right-trimmed result and the cancel flag are read back.
Namespace InputDialogs
Module InputBoxHelper
    Function ShowInputBox(ByVal prompt_var As String, ByVal titolo As String, ByVal note As String, ByVal default_var As String, ByRef cancel As Boolean, Optional ByVal multiline As Boolean = False, Optional ByVal mode As Boolean = False) As String
        Dim i As New CalneZa.FrmCustomInputBox
        Dim outval As String

        With i.frmCustomInputBox_var
            .Prompt = prompt_var
            .note = note
            .titolo = titolo
            .default_Renamed = default_var
            .defaultLength = Len(default_var)
            ' Reset before showing, so the returned cancel flag reflects only what the form set
            ' during this call.
            .cancel = False
            .multiline = multiline
            .ParolaMode = mode
        End With

        i.caricoValori(CalibrationEditor.ApplicationModule.SettingsDataSet, AppState.CalibrationGlobals.LanguageCode, AppState.CalibrationGlobals.DisplayScale)

        i.ShowDialog(AppForms.AppRoot.MainForms.MainWindow)

        outval = RTrim(i.frmCustomInputBox_var.Risultato)

        cancel = i.frmCustomInputBox_var.cancel

        i.Dispose()

        ShowInputBox = outval
    End Function

End Module
End Namespace
