' Lays out the calibration controls of one device window in a single vertical column and lets the
' user pick a calibration type for a category. LayoutCalibrationControls loads the window's device
' dataset, chooses the calibration table matching the window's list type, then binds and positions
' each control that belongs to the window, collecting the factory names of nodes whose data could
' not be loaded. SelectCalibrationType filters the dataset's calibration types by category, and
' optionally by ID, and either takes the single match, asks the user through a dialog when several
' match, or shows a message when none do.
Imports MelriZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    '''QUESTA FUNZIONE PUO' AUMENTARE LA LIST(Of String) NodiNonEsistenti PERCHE CHIAMA ISTRUZIONI CHE POSSONO AGGIUNGERE NODI
    ''' </summary>
    ''' <param name="NodiNonEsistenti">Molte FUNZIONI CHIAMATE POSSONO AGGIUNGERE NODI</param>
    ''' <returns>HA SUCCESSO</returns>
    Public Function LayoutCalibrationControls(ByRef NodiNonEsistenti As List(Of String)) As Boolean
        ' Cleared first, so the caller only gets the factory names of nodes that failed during
        ' this call.
        NodiNonEsistenti.Clear()
        ' Defaults to success; each failure path below sets False.
        LayoutCalibrationControls = True
        ' A negative device index stops the layout at once, before any control is touched, leaving
        ' the list empty.
        If AppContext.AppState.FormStates(WindowIndex).Base.IndiceDevice_full < 0 Then Return False

        Dim nCol, altezza, RigheMax As Integer

        nCol = 0 : RigheMax = 0 : altezza = 0

        ' Everything below depends on the window's dataset being set; if that fails, the function
        ' returns False with no controls laid out.
        If AppContext.AppState.FormStates(WindowIndex).setCurrentDtb(AppContext2.AppContext.MainForm, AppContext2.AppContext.RemoteDeviceManager, AppContext.AppState.FormStates(WindowIndex).Base.DeviceCompleFileName_full, AppContext2.AppContext.DeviceCatalog) Then
            Dim ErrMessage As String = ""
            Dim SomethingChangedFromAcquisition As Boolean = False
            'QUI PUO CAPITARE UN ERRORE CON DEVICE DIVERSI

            'QUESTO SERVE ANCHE PER IMPOSTARE LA RIGA PER AGGIUNGERE NODI
            TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppContext2.AppContext.DeviceCatalog, AppContext2.AppContext.Devices(0).ECTCommObj, MessageDispatcher.CommunicationModes.onRfBkIZ33, AppContext.AppState.MainVariable, SomethingChangedFromAcquisition, True, True, AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, ErrMessage, AppContext.AppState.FormStates(WindowIndex).Base.IndiceDevice_full)

            ' Colours are read from the dataset that the property acquisition above has just
            ' filled.
            Common.WindowManager.LoadColorSettings(AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)

            'Attenzione a questa procedura! bisognerà prendere l'indice
            'del primo device che abbia lo stesso grp di acqua
            Dim MyTB As DataTable
            ' The window's list type decides which table feeds every control: single values,
            ' curves or maps.
            Select Case AppContext.AppState.FormStates(WindowIndex).CalibrationListType
                Case ECTParameters.enumCalibrationListType.CalibrationValue
                    MyTB = AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                Case ECTParameters.enumCalibrationListType.Curve
                    MyTB = AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                Case ECTParameters.enumCalibrationListType.Map
                    MyTB = AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                Case Else
                    ' An unknown list type ends the function before any control is modified.
                    LayoutCalibrationControls = False : Exit Function
            End Select


            Dim MaxWitdhofAllControls As Integer = 0
            Dim MyCtrlWin As TalvaLor.CtrlWinClass
            ' Only the controls whose window index matches this window are bound and positioned;
            ' all others are skipped.
            For Each MyCtrlWin In AppContext.AppState.SWtmKJTMXC
                If (MyCtrlWin.windowindex = WindowIndex) Then

                    MyCtrlWin.DbMisBasePuro_set(ErrMessage)

                    ' A failed load records the node's factory name, and the fallback depends on
                    ' the list type.
                    If Not LoadCalibrationData(AppContext2.AppContext.MainForm, MyCtrlWin, MyTB, AppContext.AppState.FormStates(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowIndex, ErrMessage) Then

                        NodiNonEsistenti.Add(MyCtrlWin.VarAddressAndSize.VarSource.FactoryName)

                        Select Case AppContext.AppState.FormStates(WindowIndex).CalibrationListType
                            Case ECTParameters.enumCalibrationListType.CalibrationValue
                                ' A single value that fails to load is still shown, as a plain
                                ' variable titled with its factory name, and is still positioned
                                ' below.
                                MyCtrlWin.tipo = FormatoControllo.variabile
                                MyCtrlWin.CustomTitle = MyCtrlWin.VarAddressAndSize.VarSource.FactoryName
                            Case ECTParameters.enumCalibrationListType.Curve, ECTParameters.enumCalibrationListType.Map
                                'INSERIRE UN NODO DENTRO AL TREND
                                LayoutCalibrationControls = False : Exit For
                            Case Else
                                LayoutCalibrationControls = False : Exit Function
                        End Select
                    Else
                        ' A successful load gives the control the window's list type and enables
                        ' its communication.
                        MyCtrlWin.tipo = AppContext.AppState.FormStates(WindowIndex).CalibrationListType
                        MyCtrlWin.AbilitatoAllaComunicazione = True
                    End If

                    ' nCol stays 0 throughout, so every control sits at x = 0. Both coordinates
                    ' are scaled by DpiScale, so with a scale of 2 the second control's y is twice
                    ' the snapped row value.
                    MyCtrlWin.posx = nCol * AppContext2.AppContext.DpiScale
                    MyCtrlWin.posy = RigheMax * AppContext2.AppContext.DpiScale

                    Dim MyTemp_Has_Scrollbar As Boolean
                    Dim MyWinControlTemp As New Control
                    ' Looks up the on-screen control by its collection key to read its width.
                    TryGetControl(MyCtrlWin.MyKeyInCollection, MyTemp_Has_Scrollbar, MyWinControlTemp)

                    If MyWinControlTemp.Width > MaxWitdhofAllControls Then MaxWitdhofAllControls = MyWinControlTemp.Width

                    ' Each control takes 16 units before SnapToNearestEightValue sets the next row. The first
                    ' sits at y = 0, the second at SnapToNearestEightValue(16).
                    RigheMax = RigheMax + 16
                    RigheMax = Common.WindowManager.SnapToNearestEightValue(RigheMax)
                End If
            Next
        Else
            LayoutCalibrationControls = False
        End If

    End Function

    ''' <summary>
    ''' Returns OK and sets OrigDescriptorKey when a calibration type is chosen, either
    ''' automatically or through the dialog; otherwise it returns Cancel and leaves the key
    ''' unchanged.
    ''' </summary>
    Public Function SelectCalibrationType(ByVal categoria As Integer, ByVal Parameter_ID As Integer, ByVal DescriptionProposal As String _
    , ByVal GraphTitle As String, ByRef OrigDescriptorKey As String, ByVal dbtgt As DataSet, ByVal myDeviceIndex As Integer _
    , ByVal GraphSubTitle As String, Optional ByVal DefaultCalID As String = "") As DialogResult
        ' Cancel is the result for invalid calibrations, for no matching rows and for exceptions
        ' caught below.
        SelectCalibrationType = System.Windows.Forms.DialogResult.Cancel
        Try
            If CalneZa.ECTCalibrationMethods.CalibrazioniValide(dbtgt) = True Then
                ' Str puts a leading space before non-negative numbers, so category 5 gives
                ' "(Category =  5)", which DataTable.Select still accepts.
                Dim FiltroSelezione As String = "(Category = " & Str(categoria) & ")"
                If DefaultCalID <> "" Then
                    ' Single quotes are doubled so the ID stays one string literal in the filter;
                    ' an ID A'B becomes 'A''B'.
                    FiltroSelezione = FiltroSelezione & " AND " & "(ID ='" & DefaultCalID.Replace("'", "''") & "')"
                End If
                Dim dtr() As DataRow = dbtgt.Tables("CalibrationTypes").Select(FiltroSelezione)
                Dim md As frmDescriptorType

                ' More than one match opens a dialog, exactly one is taken directly, and none
                ' shows message 43.
                Select Case dtr.Length
                    Case Is > 1
                        ' The query label joins the trimmed database file name, without its
                        ' extension, and the subtitle. For example, "C:\d\Dev1.db" with subtitle
                        ' "Map" gives " (Dev1, Map)".
                        Dim DeviceQuery As String = " (" & System.IO.Path.GetFileNameWithoutExtension(AppContext.AppState.FormStates(myDeviceIndex).DatabaseName).Trim & ", " & GraphSubTitle & ")"
                        md = New frmDescriptorType(DeviceQuery, Parameter_ID)
                        md.DeviceName = AppContext.AppState.FormStates(myDeviceIndex).Base.Devicename
                        md.DeviceGroup.Text = AppContext.AppState.FormStates(myDeviceIndex).Base.DeviceShortName_base
                        md.MyDb = dbtgt
                        md.Categoria = categoria

                        'test 15/10/2012:su alcuni pc, dopo una databaseConnect la factory viene disabilitata, quando si apre un frmDescriptorType,
                        'creando questo, viene creata una nuova databaseConnect e quindi la factory viene disabilitata. Questo comportamento non si verifica
                        'in debug.
                        Dim sotemp As Boolean = AppContext2.AppContext.upJRpTddC7
                        ' The flag's previous value is saved and forced to True only while the
                        ' modal dialog is open.
                        AppContext2.AppContext.upJRpTddC7 = True
                        SelectCalibrationType = md.ShowDialog(UiServices.MainForms.FormHost.MainForm)
                        AppContext2.AppContext.upJRpTddC7 = sotemp

                        ' Only OK copies the chosen descriptor name; closing the dialog any other
                        ' way keeps the caller's key.
                        If SelectCalibrationType = DialogResult.OK Then
                            OrigDescriptorKey = md.DescriptorName
                        End If
                        md.Dispose()
                    Case 1
                        ' A single match needs no user choice: its ID becomes the key and the
                        ' result is OK.
                        OrigDescriptorKey = dtr(0)("ID")
                        SelectCalibrationType = System.Windows.Forms.DialogResult.OK
                    Case Else
                        Dim str1(-1) As String
                        Dim MBOXRES As MsgBoxResult = MessageServices.MessageBoxService.MsgBox(AppContext2.AppContext.MainForm, AppContext2.AppContext.LanguageData, AppContext2.AppContext.CommonMenu, AppContext.AppState.OperatorName, MsgBoxStyle.OkOnly, 43, str1)

                End Select
            Else
                Dim str1(-1) As String
                ' Invalid calibrations show the same message 43 and leave the result as Cancel.
                Dim MBOXRES As MsgBoxResult = MessageServices.MessageBoxService.MsgBox(AppContext2.AppContext.MainForm, AppContext2.AppContext.LanguageData, AppContext2.AppContext.CommonMenu, AppContext.AppState.OperatorName, MsgBoxStyle.OkOnly, 43, str1)
                Exit Function
            End If

        Catch ex As Exception
            ' Exceptions are only printed for debugging, and the function returns whatever result
            ' was assigned before the exception.
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Function

End Class
End Namespace
