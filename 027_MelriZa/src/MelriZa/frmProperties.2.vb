' Commits or discards edits made on a properties panel to the selected controls of the active
' calibration window, and remembers which tab of the panel is open. Apply_gen copies the panel's
' values into the control being edited, refreshes the window, and rebuilds selected controls of
' type 5 and 6, recomputing their gauge scale or knob range. When the grid is visible it then
' recomputes addresses for the selected controls. PropModific hides the panel and re-lays only the
' selected type 6 controls, without copying any values from the panel. All steps look up the same
' per-window ControlCache and ItemControllers entries by the active window index.
#Region " Imports "
Imports NetComm
Imports DevComponents.DotNetBar
Imports CalneZa.CommonModuleAC
Imports CalneZa.ECTConst
Imports DorroLio.ModuleDBClass
Imports ECTSCLibrary
Imports ECTSCLibrary2
Imports TalvaLor
Imports Nevron.Chart.WinForm
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Reflection.MethodBase
Imports RemoteDeviceManagementStartStop
Imports BRISATIXColorPicker
Imports App.DeviceStatus
Imports App.KnobControl
Imports MelriZaCommon
#End Region


Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Private"
    ''' <summary>
    ''' Column of _mainGrid that Apply_gen reads when it takes the source device from row 3; as a
    ''' Byte it can only hold 0 to 255.
    ''' </summary>
    Private selcol As Byte

#End Region

#Region " Collegamenti agli eventi dei controlli "
#Region "Buttons"
    'Apply
    Public Sub Apply_gen(ByVal closethewindow As Boolean)
        ' The panel values must be copied into the edited control before the next call checks
        ' whether that control changed and refreshes the window.
        Aggiorna_ControdaModificare_Da_Interfaccia_Properties(CalibrationTools.GetActiveWindowIndex())
        Verifica_Se_Controdamodificare_is_cambiato_e_Aggiorna_finestra(CalibrationTools.GetActiveWindowIndex())
        ' The controls are cleared first so that the loop below can lay them out again.
        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).ClearControls()
        For Each ctrlW As CtrlWinClass In MelriZaCommonModule.ControlCache(CalibrationTools.GetActiveWindowIndex()).Values
            ' Only controls that are both updatable and selected are rebuilt; any other type falls
            ' through the Select and is left as it is.
            If ctrlW.CtrlAggiornabile And ctrlW.Selected Then
                Select Case ctrlW.tipo
                    Case 6
                        ' The control is laid out again only if the database switch succeeds and
                        ' more than one control is selected.
                        If MelriZaCommonModule.FormStates(ctrlW.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrlW.DbMisCompleto_get, AppContext.AppContext.DeviceCatalog) Then
                            SuperDebugPrint(ctrlW.CorrectionTypeDaDDBReadOnly)
                            If MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).CountSelected() > 1 Then
                                MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).LayoutDisplayControl(True, ctrlW, -1, False, True, True)
                            End If
                        End If

                        ' The knob range is recomputed even when setCurrentDtb returned False.
                        KnobController.RecalculateKnobRange(CalibrationTools.GetActiveWindowIndex(), ctrlW)
                    Case 5
                        If MelriZaCommonModule.FormStates(ctrlW.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrlW.DbMisCompleto_get, AppContext.AppContext.DeviceCatalog) Then
                            SuperDebugPrint(ctrlW.CorrectionTypeDaDDBReadOnly)
                            If MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).CountSelected() > 1 Then
                                MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).LayoutDisplayControl(True, ctrlW, -1, False, True, True)
                            End If
                        End If

                        ' Like the knob case, the gauge scale is recomputed whatever setCurrentDtb
                        ' returned.
                        ApplicationRuntime.PollingModule.ComputeGaugeScale(CalibrationTools.GetActiveWindowIndex(), ctrlW)
                End Select
            End If
        Next
        ' After the rebuild, the panel is filled again from the edited control, so it shows the
        ' values that were just applied.
        ridefinisci_properties_da_controdamodificare(CalibrationTools.GetActiveWindowIndex(), False)
        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).UpdateStatusItems()

        If closethewindow Then
            PropertiesPanel.FormController.HideForm(True)
        End If
        ' These are declared once outside the loop, so they start at 0 and the same two variables
        ' are passed to every ResolveChannelAddresses call.
        Dim SuperBuff_Minimo As Integer
        Dim SuperBuff_Massimo As Integer
        Dim ctrlW1 As CtrlWinClass
        If MelriZaCommonModule.IsGridVisible Then
            For Each ctrlW1 In MelriZaCommonModule.ControlCache(CalibrationTools.GetActiveWindowIndex()).Values
                If ctrlW1.CtrlAggiornabile And ctrlW1.Selected Then
                    Dim nomedevice As String = ctrlW1.DbMisBasePuro_get
                    ' A control with an empty base device name gets no address recalculation here.
                    If nomedevice <> "" Then
                        ' Addresses are recomputed only when exactly one control is selected in
                        ' that control's window.
                        If MelriZaCommonModule.ItemControllers(ctrlW1.windowindex).CountSelected() = 1 Then
                            ' The device's ElfOriented flag chooses the address type for types
                            ' other than 11 and 13: ELF when it is set, ETH otherwise.
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(nomedevice).ElfOriented Then
                                Select Case ctrlW1.tipo
                                    Case 11, 13
                                        ' For types 11 and 13, the source device is read from row
                                        ' 3 of the grid, in the column held by selcol.
                                        Dim SorgnDevice As String = Me._mainGrid.Rows(3).Cells(Me.selcol).Value
                                        ' Both sizes are saved before CalcolaIndirizzoASize and
                                        ' written back after it, so the recalculation can change
                                        ' the address while the designed and custom sizes stay as
                                        ' they were.
                                        Dim firstsize1 As Integer = ctrlW1.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible)
                                        Dim firstsize2 As Integer = ctrlW1.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                                        ctrlW1.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, _
                                                                                        nomedevice, MelriZaCommonModule.IsGridVisible, SorgnDevice, 0)
                                        ctrlW1.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = firstsize1
                                        ctrlW1.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = firstsize2
                                    Case Else
                                        ctrlW1.VarAddressAndSize.VarSource.Type = AddressType.ELF
                                End Select
                            Else
                                Select Case ctrlW1.tipo
                                    Case 11, 13
                                        Dim SorgnDevice As String = Me._mainGrid.Rows(3).Cells(Me.selcol).Value
                                        Dim firstsize1 As Integer = ctrlW1.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible)
                                        Dim firstsize2 As Integer = ctrlW1.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                                        ctrlW1.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, _
                                                                                        nomedevice, MelriZaCommonModule.IsGridVisible, SorgnDevice, 0)
                                        ctrlW1.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = firstsize1
                                        ctrlW1.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = firstsize2
                                    Case Else
                                        ctrlW1.VarAddressAndSize.VarSource.Type = AddressType.ETH
                                End Select
                            End If
                        End If
                    End If
                End If
                ' This call is outside the selection checks, so it runs for every control in the
                ' window's cache, including unselected ones.
                ApplicationRuntime.PollingModule.ResolveChannelAddresses(ctrlW1.windowindex, ctrlW1, SuperBuff_Minimo, SuperBuff_Massimo)
            Next
        End If
        '*****Load or update DynVar addressing 
        If MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).ResolveKind() <> 0 Then MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).RefreshLayout(False, True)

        ' Runs whether or not the ResolveKind check above refreshed the layout.
        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).RefreshSelection(3, False)

        ' Called last, after all control state has been updated.
        CalibrationTools.UpdateCommandVisibility()
    End Sub
    ''' <summary>
    ''' The exit command discards the panel's edits by calling PropModific instead of Apply_gen.
    ''' </summary>
    Private Sub OnReloadRequested(ByVal b As Object, ByVal e As EventArgs) Handles exit_Command.Click
        PropModific()
    End Sub
    ''' <summary>
    ''' The panel is hidden first, then the selected type 6 controls are re-laid from their current
    ''' state, so no value on the panel reaches them.
    ''' </summary>
    Private Sub PropModific()
        PropertiesPanel.FormController.HideForm(True)
        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).ClearControls()
        For Each ctrlW As CtrlWinClass In MelriZaCommonModule.ControlCache(CalibrationTools.GetActiveWindowIndex()).Values
            If ctrlW.Selected Then
                Select Case ctrlW.tipo
                    Case 6
                        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).LayoutDisplayControl(True, ctrlW, -1, False, True, True)
                End Select
            End If
        Next
        MelriZaCommonModule.ItemControllers(CalibrationTools.GetActiveWindowIndex()).RefreshSelection(3, False)
    End Sub
    ''' <summary>
    ''' The columns are rearranged on every tab change, even when the panel is locked.
    ''' </summary>
    Private Sub OnTabPageChanged(ByVal b As Object, ByVal e As System.EventArgs) Handles Prop.SelectedIndexChanged
        RisistemaColonne()
        If Not PropertiesPanel.FormController.IsLocked Then
            ' SelectedIndex is -1 when no tab is selected, and then the remembered display name is
            ' kept as it was.
            If Prop.SelectedIndex >= 0 Then
                MelriZaCommonModule.SelectedDisplayName = Prop.TabPages(Prop.SelectedIndex).Name
            End If
        End If
    End Sub
#End Region
#End Region


End Class
End Namespace
