' Decides whether the properties window may open for a display window, then opens and closes it.
' It keeps the window's last location and size in MelriZaCommonModule so the next open reuses
' them. ShowForm first closes any window already open through HideForm, then calls CanShowForm;
' HideForm always refreshes the calibration tools' updatable state. The private wasCommunicating
' flag links the two: ShowForm captures the knob controller's communication state, and that state
' decides whether HideForm runs a periodic scan when ConnectionMode is 1.
Option Strict On
Option Explicit On

Imports TalvaLor
Imports MelriZa
Imports MelriZaCommon

Namespace PropertiesPanel
Friend Module FormController
    Public IsLocked As Boolean
    ''' <summary>
    ''' VB array bounds are upper bounds, so (10) gives 11 entries, indices 0 to 10, and the same
    ''' holds for the other flag arrays.
    ''' </summary>
    Public ClickableSlots(10) As Boolean
    Public RowVisibility(15) As Boolean
    Public ColumnVisibility(13) As Boolean
    Public OptionFlags(8) As Boolean
    Public CellFlags(10) As Boolean
    Public SelectionFlags(13) As Boolean
    Public GroupFlags(6) As Boolean
    Public TabFlags(4) As Boolean
    Public ActiveControl As CtrlWinClass

    Private wasCommunicating As Boolean
    ''' <summary>
    ''' The negative check comes first because the later checks index FormStates and ItemControllers
    ''' with gs_index. The form is refused when the window is frozen, has no selected item, has
    ''' enabled writers, or the calibration tools are locked or running.
    ''' </summary>
    Public Function CanShowForm(ByVal gs_index As Integer) As Boolean
        If gs_index < 0 Then
            CanShowForm = False
            Exit Function
        End If

        If MelriZaCommonModule.FormStates(gs_index).Frozen Then
            CanShowForm = False
            Exit Function
        End If

        If MelriZaCommonModule.ItemControllers(gs_index).CountSelected() < 1 Then
            CanShowForm = False
            Exit Function
        End If

        If App.DeviceStatus.CalibrationTools.IsLocked Then
            CanShowForm = False
            Exit Function
        End If

        If App.DeviceStatus.CalibrationTools.IsRunning Then
            CanShowForm = False
            Exit Function
        End If
        If MelriZaCommonModule.ItemControllers(gs_index).HasEnabledWriters() Then
            CanShowForm = False
            Exit Function
        End If
        CanShowForm = True


    End Function


    Public Function ShowForm(ByVal gs_index As Integer) As Boolean
        Dim Ris As Boolean

        ' Captured before any hide, so the next HideForm can tell whether communication was on
        ' when the form was opened.
        wasCommunicating = App.KnobControl.KnobController.IsCommunicating
        If App.KnobControl.KnobController.IsCommunicating Then
            If App.KnobControl.KnobController.ConnectionMode = 1 Then
                ApplicationRuntime.PollingModule.RunPeriodicScan()
            End If
        End If


        If MelriZaCommonModule.IsFormPending = True Then
            ' HideForm clears wasCommunicating after its scan. Restoring it here keeps the value
            ' captured above for the next HideForm.
            Dim keepCommunicating As Boolean = wasCommunicating
            HideForm(True)
            wasCommunicating = keepCommunicating
        End If

        Ris = CanShowForm(gs_index)
        If Not Ris Then
            ShowForm = False
            Exit Function
        End If

        ' Editing is switched on here, so the properties form only ever opens on a window that is
        ' in edit mode.
        If MelriZaCommonModule.FormStates(gs_index).Modifica_Abilitata = False Then
            MelriZaCommonModule.ItemControllers(gs_index).ToggleEditMode()
        End If
        App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(gs_index)
        MelriZaCommonModule.ItemControllers(gs_index).ShowMoveHandle(False)
        MelriZaCommonModule.IsFormPending = True
        AppContext.AppContext.PropertyController = New frmProperties
        ' The saved bounds are applied both before and after Show, with IsPositioning set to True
        ' during Show. The Left and Top assignments repeat the Location values.
        If MelriZaCommonModule.HasSavedLocation Then
            AppContext.AppContext.PropertyController.Location = MelriZaCommonModule.SavedFormLocation
            AppContext.AppContext.PropertyController.Size = MelriZaCommonModule.SavedFormSize
            AppContext.AppContext.PropertyController.Left = MelriZaCommonModule.SavedFormLocation.X
            AppContext.AppContext.PropertyController.Top = MelriZaCommonModule.SavedFormLocation.Y
        End If
        MelriZaCommonModule.SelectedDisplayIndex = gs_index
        MelriZaCommonModule.IsPositioning = True
        AppContext.AppContext.PropertyController.Show()
        MelriZaCommonModule.IsPositioning = False
        If MelriZaCommonModule.HasSavedLocation Then
            AppContext.AppContext.PropertyController.Location = MelriZaCommonModule.SavedFormLocation
            AppContext.AppContext.PropertyController.Size = MelriZaCommonModule.SavedFormSize
            AppContext.AppContext.PropertyController.Left = MelriZaCommonModule.SavedFormLocation.X
            AppContext.AppContext.PropertyController.Top = MelriZaCommonModule.SavedFormLocation.Y
        End If
        AppContext.AppContext.PropertyController.RisistemaColonne()
        AppContext.AppContext.PropertyController.ResetVariabili()
        AppContext.AppContext.PropertyController.AbilitaTimer()
        App.DeviceStatus.CalibrationTools.NotifyLoadedDevices()

        ShowForm = True
    End Function

    ''' <summary>
    ''' b only controls whether loaded devices are notified. The state refresh and the communication
    ''' check run even when no form is pending.
    ''' </summary>
    Public Sub HideForm(ByVal b As Boolean)
        If MelriZaCommonModule.IsFormPending = True Then
            MelriZaCommonModule.IsFormPending = False
            If Not AppContext.AppContext.PropertyController Is Nothing Then
                MelriZaCommonModule.HasSavedLocation = True
                MelriZaCommonModule.SavedFormLocation = AppContext.AppContext.PropertyController.Location
                MelriZaCommonModule.SavedFormSize = AppContext.AppContext.PropertyController.Size
                AppContext.AppContext.PropertyController.Visible = False
                AppContext.AppContext.PropertyController.Pialla()
                AppContext.AppContext.PropertyController.DisabilitaTimer()
            End If
        End If
        App.DeviceStatus.CalibrationTools.RefreshUpdatableState()
        If b Then
            App.DeviceStatus.CalibrationTools.NotifyLoadedDevices()
        End If
        If wasCommunicating Then
            wasCommunicating = False
            If App.KnobControl.KnobController.ConnectionMode = 1 Then
                ApplicationRuntime.PollingModule.RunPeriodicScan()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Example: 7 gives "7" because Trim drops the leading space that Str puts on positive numbers.
    ''' 0 gives an empty string, while negative numbers and values from 10 upward give "?".
    ''' </summary>
    Public Function DigitToText(ByVal numero As Integer) As String
        Select Case numero
            Case 0
                Return ""
            Case 1 To 9
                Return Trim(Str(numero))
            Case Else
                Return "?"
        End Select
    End Function

End Module
End Namespace
