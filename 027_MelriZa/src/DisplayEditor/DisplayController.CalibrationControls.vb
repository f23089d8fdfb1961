' Handles the calibration side of the display editor: a status-bar click that rescans a device's
' descriptors and offers a main-device reset, mouse and popup handlers, stacking of the front and
' back pictures, and the layout of calibration controls. LoadCalibrationControls and
' SelectCalibrationType both read the per-form state in MelriZaCommonModule.FormStates, indexed by
' the form index. The status-label handler pauses the main window's updating and SDI lock, and
' waits for the polling worker before touching the device. It then restores those flags once the
' dialogs are over.
Imports System.IO
Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports MelriZa
Imports MelriZaCommon
Imports MainWindow
Imports ApplicationRuntime
Imports DialogService
Imports CalibrationMessaging
Imports ClientHelpers
Imports App.DeviceStatus
Imports AppAccessors

Namespace DisplayEditor
    Partial Friend Class DisplayController
        ''' <summary>
        ''' The label's Tag holds the device id. Devices that are not ElfOriented, and labels with
        ''' an empty tooltip, are ignored. The tooltip text fills message 300, which asks whether to
        ''' proceed.
        ''' </summary>
        Sub OnStatusLabelClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim StatusLabel = DirectCast(sender, ToolStripStatusLabel)
            Dim DeviceId As String = StatusLabel.Tag
            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(DeviceId).ElfOriented = False Then Exit Sub
            If StatusLabel.ToolTipText <> "" Then
                ContentPanel.Cursor = Cursors.WaitCursor
                AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Enabled = False
                MainWindowModule.IsUpdating = False
                AppContext.AppContext.LockSDI = False
                ' Waits for the pending polling worker after updating is switched off, so the scan
                ' below does not overlap a polling cycle.
                PollingModule.WaitForPendingWorker()
                Dim Ris As MsgBoxResult = MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 300, New String() {StatusLabel.ToolTipText})
                If Ris = MsgBoxResult.Yes Then
                    Dim X = ""
                    Dim Y = 0
                    Dim Riuscito = False
                    ' The scan runs only when the client lock call returns 1; any other value
                    ' shows message 304 and nothing is scanned.
                    If AppContext.AppContext.Devices(0).ECTCommObj.SCO_Client_LockForMe = 1 Then
                        Dim Z1 As Boolean
                        ' X, Y and Z1 are read after this call. X fills the follow-up message, Z1
                        ' picks message 302 or 303, and Y goes to ResetMainDevice.
                        Riuscito = AppContext.AppContext.DescriptorService.ScanForDevices2(AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, CalibrationNotifier.GetDisplayManagerWindowName(), AppContext.AppContext.AlterDeviceMode, DeviceId, X, Y, Z1)
                        ' Unlocks straight after the scan, whatever the scan returned, so the lock
                        ' is held only for the scan itself.
                        AppContext.AppContext.Devices(0).ECTCommObj.SCO_Client_UnLockForMe()
                        If Riuscito = False Then
                            MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.Exclamation, 301, Nothing)
                        Else
                            'Chiedo se effettuare il reset per rendere efficaci subito le modifiche
                            Dim Ris2 As MsgBoxResult
                            If Z1 Then
                                Ris2 = MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 302, New String() {X})
                            Else
                                Ris2 = MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 303, New String() {X})
                            End If
                            If Ris2 = MsgBoxResult.Yes Then
                                ' The reset request is raised only when ResetMainDevice reports
                                ' success.
                                If AppContext.AppContext.DeviceCatalog.ResetMainDevice(AppContext.AppContext.RemoteDeviceManager, Y) Then
                                    EvneZa.Reset_Main_Device_Request(3)
                                End If
                            End If
                        End If
                    Else
                        MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.Exclamation, 304, Nothing)
                    End If
                End If
                ' Restores the flags in the reverse order they were cleared. This runs whichever
                ' answer the user gave and whichever messages were shown.
                AppContext.AppContext.LockSDI = True
                MainWindowModule.IsUpdating = True
                AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Enabled = True
                ContentPanel.Cursor = Cursors.Default
            End If
        End Sub
        ''' <summary>
        ''' A left click starts moving the selection, unless a form is pending.
        ''' </summary>
        Private Sub OnMouseLeftClick(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                If MelriZaCommonModule.IsFormPending = True Then Exit Sub
                BeginMoveSelection()
            End If
        End Sub
        ''' <summary>
        ''' A left click on the delete item goes through the same popup command path as the context
        ''' menu.
        ''' </summary>
        Private Sub OnDeletePopupClick(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                HandlePopupCommand("WINEDITOR_POPUP_DELETE")
            End If
        End Sub
        ''' <summary>
        ''' The picture is changed only when the requested visibility differs. When shown, it is
        ''' brought to the front of the z-order.
        ''' </summary>
        Sub SetFrontPictureVisible(ByVal visible As Boolean)
            If FrontPictureBox.Visible <> visible Then
                FrontPictureBox.Visible = visible
                If visible = True Then FrontPictureBox.BringToFront()
            End If
        End Sub
        ''' <summary>
        ''' Same as SetFrontPictureVisible, except the back picture is sent to the bottom of the
        ''' z-order when shown.
        ''' </summary>
        Sub SetBackPictureVisible(ByVal visible As Boolean)
            If BackPictureBox.Visible <> visible Then
                BackPictureBox.Visible = visible
                If visible = True Then BackPictureBox.SendToBack()
            End If
        End Sub
        ''' <summary>
        ''' The caller's list is cleared first, so it must not be Nothing. The result is False when
        ''' the device file name is empty, when setCurrentDtb fails or when CalibrationListType is
        ''' not 103, 104 or 105. A control failing to load under type 104 or 105 also gives False.
        ''' </summary>
        Function LoadCalibrationControls(ByRef missingNames As List(Of String)) As Boolean
            missingNames.Clear()
            Dim Risultato As Boolean = True
            If MelriZaCommonModule.FormStates(FormIndex).Base.DeviceCompleFileName_full = "" Then
                Return False
            End If
            Dim Coord_X = 0
            Dim Coord_Y = 0
            Dim maxLargh = 0
            ' If setCurrentDtb fails, no control is laid out and the result is False.
            If MelriZaCommonModule.FormStates(FormIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, MelriZaCommonModule.FormStates(FormIndex).Base.DeviceCompleFileName_full, AppContext.AppContext.DeviceCatalog) Then
                Dim DeviceNameOUTPUT As String = ""
                Dim NO_MACHING_ASSOCIATION_FOUND = False
                ' Fills DeviceNameOUTPUT and the form's dataset. Both are used for every control
                ' below.
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, NO_MACHING_ASSOCIATION_FOUND, True, True, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, _
                                                            MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, _
                                                            MelriZaCommonModule.FormStates(FormIndex).Base.DeviceCompleFileName_full, DeviceNameOUTPUT)

                CalibrationTools.LoadColorSettings(MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
                Dim dtb As DataTable
                ' 103, 104 and 105 select the values, curves and maps tables. Any other type
                ' returns before any control is touched.
                Select Case MelriZaCommonModule.FormStates(FormIndex).CalibrationListType
                    Case 103
                        dtb = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                    Case 104
                        dtb = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                    Case 105
                        dtb = MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                    Case Else
                        Risultato = False
                        Return Risultato
                End Select
                Dim MaxLargh_specifica = 0
                Dim ControlFound As Boolean
                ' Each cached control gets the device name and an attempt to load its calibration.
                ' Failures add the control's factory name to missingNames.
                For Each CtrlWin In MelriZaCommonModule.ControlCache(FormIndex).Values
                    CtrlWin.DbMisBasePuro_set(DeviceNameOUTPUT)
                    If TryLoadCalibration(AppContext.AppContext.MainForm, CtrlWin, dtb, MelriZaCommonModule.FormStates(FormIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, DeviceNameOUTPUT) = False Then
                        missingNames.Add(CtrlWin.VarAddressAndSize.VarSource.FactoryName)
                        Select Case MelriZaCommonModule.FormStates(FormIndex).CalibrationListType
                            Case 103
                                ' Under type 103, a control that fails stays in the layout as type
                                ' 110, titled with its factory name, and the result stays True.
                                CtrlWin.tipo = 110
                                CtrlWin.CustomTitle = CtrlWin.VarAddressAndSize.VarSource.FactoryName
                            Case 104

                                Risultato = False
                                ' Under type 104, a failure leaves the loop. Later controls keep
                                ' their old positions and the result is False.
                                Exit For
                            Case 105
                                Risultato = False
                                Return Risultato
                            Case Else
                                Risultato = False
                                Return Risultato
                        End Select

                    Else
                        CtrlWin.tipo = MelriZaCommonModule.FormStates(FormIndex).CalibrationListType
                        CtrlWin.AbilitatoAllaComunicazione = True
                    End If
                    ' Coord_X is never advanced, so the controls stack in a single column. Each
                    ' row adds 16 to Coord_Y and then snaps it with SnapToNearestEightValue.
                    ' Positions are in grid units times GridStep, so with GridStep 2 the first
                    ' control lands at y 0 and the second at 2 times the snapped 16.
                    CtrlWin.posx = Coord_X * AppContext.AppContext.GridStep
                    CtrlWin.posy = Coord_Y * AppContext.AppContext.GridStep

                    Dim cAced As New Windows.Forms.Control
                    ' Looks up the form control for this entry to track the widest control width.
                    ' If it is not found, the width read is that of the fresh placeholder Control.
                    TryGetControl(CtrlWin.MyKeyInCollection, ControlFound, cAced)
                    If cAced.Width > MaxLargh_specifica Then MaxLargh_specifica = cAced.Width
                    Coord_Y = Coord_Y + 16
                    Coord_Y = CalibrationTools.SnapToNearestEightValue(Coord_Y)
                Next

            Else
                Risultato = False
            End If
            Return Risultato
        End Function
        ''' <summary>
        ''' Returns OK with descriptorName set once a descriptor is determined. In every other case
        ''' it returns Cancel and descriptorName is left unchanged.
        ''' </summary>
        Function SelectCalibrationType(ByVal category As Integer, ByVal descriptorMode As Integer, ByVal caption As String, ByVal description As String, ByRef descriptorName As String, ByVal calibrationDb As DataSet, ByVal formIndex As Integer, ByVal itemName As String, Optional ByVal descriptorId As String = "") As System.Windows.Forms.DialogResult
            Dim Result As DialogResult = DialogResult.Cancel
            Try
                If CalneZa.ECTCalibrationMethods.CalibrazioniValide(calibrationDb) Then
                    Dim NomeDato As String
                    ' Str puts a leading space before non-negative numbers, which the DataTable
                    ' filter ignores. Single quotes in the id are doubled for the filter syntax,
                    ' so category 5 with id A'B gives "(Category =  5) AND (ID ='A''B')".
                    NomeDato = "(Category = " & Str(category) & ")"
                    If descriptorId <> "" Then
                        NomeDato = NomeDato & " AND (ID ='" & descriptorId.Replace("'", "''") & "')"
                    End If
                    Dim ListaDesCateg As DataRow() = calibrationDb.Tables("CalibrationTypes").Select(NomeDato)
                    ' Several matches let the user choose in a dialog, and exactly one match is
                    ' taken without asking. No match shows message 43.
                    If ListaDesCateg.Length > 1 Then
                        Dim MessaggioExtra = " (" & Path.GetFileNameWithoutExtension(MelriZaCommonModule.FormStates(formIndex).DatabaseName).Trim & ", " & itemName & ")"
                        Dim FRM As New frmDescriptorType(MessaggioExtra, descriptorMode) With {.DeviceName = MelriZaCommonModule.FormStates(formIndex).Base.Devicename}
                        FRM.DeviceGroup.Text = MelriZaCommonModule.FormStates(formIndex).Base.DeviceShortName_base
                        FRM.MyDb = calibrationDb
                        FRM.Categoria = category
                        ' The skip flag is set only while the dialog is open, and the previous
                        ' value is restored afterwards.
                        Dim OLD_SKIP_OPERATORLEVEL_MACRO_BoolVal = AppContext.AppContext.SKIP_OPERATORLEVEL_MACRO_BoolVal
                        AppContext.AppContext.SKIP_OPERATORLEVEL_MACRO_BoolVal = True
                        Result = FRM.ShowDialog(My.Forms.frmMDI)
                        AppContext.AppContext.SKIP_OPERATORLEVEL_MACRO_BoolVal = OLD_SKIP_OPERATORLEVEL_MACRO_BoolVal
                        If Result = Windows.Forms.DialogResult.OK Then
                            descriptorName = FRM.DescriptorName
                        End If
                        ' Disposed only after DescriptorName has been read, since the form is
                        ' shown modally and outlives ShowDialog.
                        FRM.Dispose()
                    ElseIf ListaDesCateg.Length = 1 Then
                        descriptorName = ListaDesCateg(0)("ID")
                        Result = Windows.Forms.DialogResult.OK
                    Else
                        Dim ris As MsgBoxResult = MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 43, New String() {})
                        'Non definito un tipo di dato nel DB Calibration, per la categoria di dati corrente
                    End If
                Else
                    ' Message 43 is also shown when CalibrazioniValide rejects the calibration
                    ' dataset, and the result stays Cancel.
                    Dim ris As MsgBoxResult = MessageBoxHelper.MsgBox(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 43, New String() {})
                    'Il database Calibrations è inizializzato, su questo dispositivo, senza il necessario set di dati standard
                End If


            Catch ex As Exception
                ' Exceptions are only printed for debugging. The method then returns the Result
                ' reached so far, which is Cancel unless a choice had already been made.
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            Return Result

        End Function
    End Class

End Namespace
