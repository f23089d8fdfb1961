' Puts the opening of a calibration sheet mapping behind a table-password check.
' Check_Parola_Tabelle runs first on the selected calibration's ECTCommObj, and ApriMappa is
' called with the same sheet name, range and count only if that check succeeds. A flag filled in
' by the check then decides whether CalibrationPasswordHasChanged is notified after the opening
' attempt.
Namespace App.Calibration2

    Friend Module CalibrationAccess

#Region " Public functions "

        ''' <summary>
        ''' Returns True when the range is empty, False when the check fails, and otherwise
        ''' ApriMappa's result; ReplacePar is passed by reference into the check.
        ''' </summary>
        Public Function VerifyPasswordAndOpenMapping(ByVal Idx As Int32, _
                                   ByVal strSheetErrName As String, _
                                   ByVal intNum As Integer, _
                                   ByVal strRange As String, _
                                   ByVal start As CalneZa.AddressS, _
                                   ByRef ReplacePar As Boolean, _
                                   ByVal DefaultValue As Boolean) As Boolean
            Dim bolProcessed As Boolean = True

            'se la Range è vuota non devo elaborare
            If strRange = "" Then Return bolProcessed

            ' A zero count becomes 1, so both the check and ApriMappa get at least one.
            If intNum = 0 Then intNum = 1

            Dim bolChanged As Boolean = False

            If Not CalibrationEditor.ApplicationModule.CalibrationEditor.Check_Parola_Tabelle( _
                   CType(AppForms.AppRoot.MainForms.MainWindow, Form).Text, True, _
                   AppState.CalibrationGlobals.Calibrations(Idx).ECTCommObj, strSheetErrName, _
                   start.ReadOnlyAddressValue(), CShort(intNum), _
                   CalibrationEditor.ApplicationModule.CalibrationDataSet, AppState.CalibrationGlobals.LanguageCode, _
                   DefaultValue, ReplacePar, bolChanged) Then
                Return False
            End If

            bolProcessed = AppState.CalibrationGlobals.Calibrations(Idx).ECTCommObj.ApriMappa( _
                               strSheetErrName, strRange, intNum, _
                               AppState2.CalibrationEditorModule.IsOnline)
            ' The notification follows the opening attempt, whatever ApriMappa returned.
            If bolChanged Then
                CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged( _
                    AppState.CalibrationGlobals.Calibrations(Idx).BasicCalibrationInfo.DescriptorCategory, intNum, _
                    AppWindowState.CalibrationProgressMonitor.GetCalibrationState())
            End If

            Return bolProcessed
        End Function

#End Region

    End Module

End Namespace
