Namespace Localization
''' <summary>
''' The editor's texts from the menu database (ApplicationModule.SettingsDataSet) in the current
''' language: a form's table and the text's ID.
''' </summary>
Module LanguageStrings
    Public Function GetLocalizedString(ByVal tableName As String, ByVal id As String, ByVal arg() As String) As String
        If CalibrationEditor.ApplicationModule.SettingsDataSet Is Nothing Then Return ""
        Return CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, tableName, AppState.CalibrationGlobals.LanguageCode, id, "", arg)
    End Function

    ''' <summary>
    ''' A text of the main window's table, or the text of idDefault when id has none.
    ''' </summary>
    Public Function GetText(ByVal id As String, ByVal idDefault As String) As String
        If CalibrationEditor.ApplicationModule.SettingsDataSet Is Nothing Then Return ""
        Return CalneZa.EvneZa.GetMenuItem(CalibrationEditor.ApplicationModule.SettingsDataSet, "frmMDI", AppState.CalibrationGlobals.LanguageCode, id, idDefault)
    End Function

    Public Function GetString(ByVal id As String, ByVal idDefault As String) As String
        Return GetText(id, idDefault)
    End Function

    Public Function Lang_string(ByVal id As String, ByVal idDefault As String) As String
        Return GetText(id, idDefault)
    End Function

    ''' <summary>
    ''' The window's quantities are shown only when its calibration asks no password or the
    ''' password was given.
    ''' </summary>
    Public Sub GestisciGestioneRiservataSelezionandoLeGrandezze(ByVal window As DalmeTra.CalibC, ByVal quantities As Control)
        With AppState.CalibrationGlobals.Calibrations(window.myWindowIndex).BasicCalibrationInfo
            quantities.Visible = Not .Parola_richiesta OrElse .Parola_Ok
        End With
    End Sub

    ''' <summary>A text of the table, or fallback when the menu texts have none.</summary>
    Public Function TextOrDefault(ByVal tableName As String, ByVal id As String, ByVal fallback As String) As String
        Dim text As String = GetLocalizedString(tableName, id, Nothing)
        Return If(text = "", fallback, text)
    End Function
End Module
End Namespace
