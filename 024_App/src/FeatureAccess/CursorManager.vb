Namespace FeatureAccess
''' <summary>
''' What the line to the ECU allows: loading the main, setup and learn calibration pages is
''' allowed only as the interface's permission key says (SyneBex.SCO_LeggiAutorizzazioni); the
''' wait cursor and the animation of on-line values.
''' </summary>
Module CursorManager
    Public SelectedIndex As Integer = -1
    Public DiordinaryCalibLoadingAllowed As Boolean
    Public SetupCalibLoadingAllowed As Boolean
    Public LearnCalibLoadingAllowed As Boolean
    ''' <summary>A value out of the device's range was met on line.</summary>
    Public OutOfRange As Boolean

    ''' <summary>
    ''' Reads the permission key through the first window on line: the first three permission
    ''' bytes allow the main, setup and learn pages. Without a key (or off line) nothing is allowed.
    ''' </summary>
    Public Sub abilita_bottoni_per_marcia_calib(ByVal forceRead As Boolean)
        ResetEnableOptions(False)
        Dim index As Integer = Calibration.Utilities.CalibrationUtilities.SCO_indice_primo_device_disponibile_per_connessione()
        If index < 0 OrElse Not AppState2.CalibrationEditorModule.IsOnline Then Exit Sub
        Dim permissions(31) As Byte
        If Not AppState.CalibrationGlobals.Calibrations(index).ECTCommObj.SCO_LeggiAutorizzazioni(permissions, forceRead) Then Exit Sub
        If permissions Is Nothing OrElse permissions.Length < 3 Then Exit Sub
        DiordinaryCalibLoadingAllowed = permissions(0) <> 0
        SetupCalibLoadingAllowed = permissions(1) <> 0
        LearnCalibLoadingAllowed = permissions(2) <> 0
    End Sub

    Public Sub ResetEnableOptions(ByVal allowed As Boolean)
        DiordinaryCalibLoadingAllowed = allowed
        SetupCalibLoadingAllowed = allowed
        LearnCalibLoadingAllowed = allowed
    End Sub

    Public Sub Refresh(ByVal forceRead As Boolean)
        abilita_bottoni_per_marcia_calib(forceRead)
    End Sub

    Public Sub SetBusyCursor(ByVal busy As Boolean)
        Cursor.Current = If(busy, Cursors.WaitCursor, Cursors.Default)
    End Sub

    Public Sub SetAnimationActive(ByVal active As Boolean)
        AppWindowState.CalibrationProgressMonitor.AnimationSuspended = Not active
    End Sub

    Public Sub SignalOutOfRange(ByVal outOfRangeNow As Boolean)
        OutOfRange = outOfRangeNow
    End Sub
End Module
End Namespace
