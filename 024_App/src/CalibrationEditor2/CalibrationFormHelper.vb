Imports TalvaLor

Namespace CalibrationEditor2
Partial Module CalibrationFormHelper


    ''' <summary>
    ''' Starts at -1, so no row index is held until one is set.
    ''' </summary>
    Private _selectedRowIndex As Integer = -1
    Private _hostControl As System.Windows.Forms.Control = Nothing
    Public ScrollSyncEnabled As Boolean


#Region "[Misc Global Variables]"

    Private _isSyncing As Boolean
    Private _addBurstStartTick, _lastTickCheck, _baselineTicks, _lastSubtractPressTick As Long

#End Region

    ''' <summary>
    ''' e selects the calibration display and m the Bp1 row. Nothing moves if m is already shown.
    ''' </summary>
    Sub EnsureBp1Displayed(ByVal e As Integer, ByVal m As Integer)

        'Check if the item is displayed, if not set the first index to be displayed
        If (Not (AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetBp1IsDisplayed(m))) Then

            'Check which is the current first displayed index
            If (m > AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetFirstDisplayedBp1) Then

                'If it is below the current first displayed index then increment/display the next item
                Dim ParaSafetyValue As Integer = 0
                ' Runs at least once and moves the first row down by one per pass, stopping when m
                ' shows or after 100 passes. If m is further than that, it returns with m still
                ' hidden and raises no error.
                Do
                    AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp1(AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetFirstDisplayedBp1 + 1)
                    ParaSafetyValue = ParaSafetyValue + 1
                Loop Until AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetBp1IsDisplayed(m) Or ParaSafetyValue >= 100
            Else
                ' When m is at or above the first row, m becomes the first row directly, so no
                ' stepping is needed.
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp1(m)
            End If
        End If

    End Sub
    Sub EnsureBp2Displayed(ByVal e As Integer, ByVal m As Integer)

        'Check if the item is displayed, if not set the first index to be displayed
        If (Not (AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetBp2IsDisplayed(m))) Then

            'Check which is the current first displayed index
            If (m > AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetFirstDisplayedBp2) Then

                'If it is below the current first displayed index then increment/display the next item
                Dim ParaSafetyValue As Integer = 0
                ' Same 100-step cap as the Bp1 loop.
                Do
                    AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp2(AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetFirstDisplayedBp2 + 1)
                    ParaSafetyValue = ParaSafetyValue + 1
                Loop Until AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetBp2IsDisplayed(m) Or ParaSafetyValue >= 100
            Else
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetFirstDisplayedBp2(m)
            End If
        End If

    End Sub

End Module
End Namespace
