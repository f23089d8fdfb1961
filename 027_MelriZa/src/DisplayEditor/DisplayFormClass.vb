' Turns raw device readings into display text and scaled numbers, lays out the controls of one
' display window, loads calibration formula values, tears the window down, and collects its
' calibration steps. IdxWin is the key into the shared MelriZaCommonModule.FormStates and
' ControlCache tables, so every method works on the same window's state. RefreshLayout and
' RebuildControlOrder both rebuild _selectedIndexes and _sequenceCounter from the cache. They read
' the scrollbar named "VScrollBarO", which only the horizontal branch of RefreshLayout creates.
' ClearWindow removes the window's cache entry, so it must be loaded again before any method that
' indexes ControlCache(IdxWin) runs.
Namespace DisplayEditor
    Partial Friend Class DisplayController

        ''' <summary>
        ''' Number of updatable controls found in the last layout pass. It is used as the scrollbar
        ''' Maximum.
        ''' </summary>
        '*************************************
        Public IdxWin As Short


        ''' <summary>
        ''' Undo history for the window; ClearWindow empties it along with RedoCollection, so both
        ''' collections must already be created when ClearWindow runs.
        ''' </summary>
        Private UndoCollection As Collection
        Private RedoCollection As Collection

        ''' <summary>
        ''' Keyed collection that ClearWindow empties at teardown, separately from the window's
        ''' entry in the shared ControlCache.
        ''' </summary>
        Public ControlsByKey As Collection



        ''' <summary>
        ''' Builds the display text for one control, with the branch chosen by its conversion code.
        ''' As a side effect it writes the numeric result into Dato_ING_Scaled on the passed object,
        ''' except in the 1024 branch, which leaves that field as it was.
        ''' </summary>
        Public Function FormatValue(ByRef DatoPerIng As TalvaLor.CtrlWinClass) As String
            Dim DatoSTR As String = ""

            ' Codes not listed in the cases below, including any not set, fall through to the
            ' numeric path in Case Else.
            Dim tipo As Integer = DatoPerIng.CustomConversionANDType 'conversione associata all'oggetto
            Select Case tipo
                Case 512, 1280
                    ' The text is the interpreted hex string with an "0x" prefix, and the same
                    ' prefixed string is parsed so Dato_ING_Scaled holds a numeric copy of it.
                    DatoSTR = "0x" & DatoPerIng.DatoHex_Interpretato
                    Try
                        DatoPerIng.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & DatoPerIng.DatoHex_Interpretato)
                    Catch ex As Exception
                        ' A hex string that ValEsa cannot parse is only logged, and the scaled
                        ' value drops to 0 while the hex text is still returned for display.
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        DatoPerIng.Dato_ING_Scaled = 0
                    End Try

                Case 768
                    ' The text is the binary form of the hex string, but the stored numeric value
                    ' is still parsed from the hex.
                    DatoSTR = CalneZa.StringModule.BIN_FROM_HEX((DatoPerIng.DatoHex_Interpretato))
                    Try
                        DatoPerIng.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & DatoPerIng.DatoHex_Interpretato)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        DatoPerIng.Dato_ING_Scaled = 0
                    End Try


                Case 1024
                    ' The text is built from the hex with a length taken from CustomSize for the
                    ' current grid visibility; Dato_ING_Scaled is not touched here.
                    DatoSTR = CalneZa.StringModule.STRING_FROM_HEX(DatoPerIng.DatoHex_Interpretato, DatoPerIng.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))

                Case Else
                    'o è un numero, o float o un numero con conversione e scaling

                    If (DatoPerIng.DtbELFVarType = 3) Then
                        'se è float
                        Dim single_value As Single = DatoPerIng.Valore_FLOAT_DaDevice
                        ' Float readings go through the object's own single-precision scaling, not
                        ' through the G/O rational formula used for integer readings below.
                        single_value = DatoPerIng.CustomScaling.IngOrigToScaledIng_X_Single(single_value)
                        DatoPerIng.Dato_ING_Scaled = single_value
                        DatoSTR = CalneZa.StringModule.NUM_to_STRINGA_formato(DatoPerIng.Dato_ING_Scaled, DatoPerIng.CustomFormat)

                    Else
                        '************************************
                        'CONVERSIONE STANDARD
                        '************************************ 
                        Dim DatoNumericoL As ULong = DatoPerIng.Valore_ULONG_DaDevice
                        ' The raw unsigned reading is widened to Double so the signed offset and
                        ' the fractional scaling can be applied to it.
                        Dim numericValue As Double = CType(DatoNumericoL, Double)


                        Dim offsetNumero As Double = 0.0
                        'eventuale conversione per valori negativi
                        If (CalneZa.EvneZa.IsSigned(DatoPerIng.CustomConversionANDType) = True) Then
                            'valore negativo: sottraggo offset
                            offsetNumero = App.KnobControl.KnobController.IntPower(256, CShort(DatoPerIng.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))
                            If numericValue >= offsetNumero / 2 Then
                                numericValue = numericValue - offsetNumero
                            End If
                        End If

                        'formula: Yscaled= ((X * G1)+O1)/ ((X *G2)+O2)) * G3 + O3 

                        Dim denom As Double = ((numericValue * DatoPerIng.CustomScaling.G2) + DatoPerIng.CustomScaling.O2)

                        ' A zero denominator sets the ratio to 0 instead of dividing, so the
                        ' result then falls back to O3 alone.
                        If denom <> 0 Then
                            numericValue = (((numericValue * DatoPerIng.CustomScaling.G1) + DatoPerIng.CustomScaling.O1) / denom)
                        Else
                            numericValue = 0.0
                        End If

                        ' Worked example: X=5, G1=2, O1=0, G2=0, O2=1 gives denom 1 and ratio 10;
                        ' then G3=1, O3=10 gives 20, which is stored and formatted with
                        ' CustomFormat.
                        numericValue = (numericValue * DatoPerIng.CustomScaling.G3) + DatoPerIng.CustomScaling.O3
                        DatoPerIng.Dato_ING_Scaled = numericValue
                        DatoSTR = CalneZa.StringModule.NUM_to_STRINGA_formato(DatoPerIng.Dato_ING_Scaled, DatoPerIng.CustomFormat)
                        '******************

                    End If
            End Select

            Return DatoSTR
        End Function


        ''' <summary>
        ''' Does the same as FormatValue, except that a value the control cannot represent is forced
        ''' to hex text when its code is 0 or 256.
        ''' </summary>
        Public Function FormatValueWithFallback(ByRef DatoPerCtrl As TalvaLor.CtrlWinClass) As String

            Dim datoSTR As String = "" 'dato convertito in stringa e visualizzato sul controllo  

            Dim tipo As Integer = DatoPerCtrl.CustomConversionANDType
            ' The override changes only the local branch selector, not CustomConversionANDType on
            ' the object. For example, code 256 with Rappresentabile False shows "0x…" text, while
            ' code 768 under the same condition still shows binary.
            If DatoPerCtrl.Rappresentabile = False And (tipo = 0 Or tipo = 256) Then
                'se è numerico viene messo in esadecimale, indipendentemente dall'impostazione di conversione associata.
                tipo = 512

            End If

            Select Case tipo
                Case 512, 1280
                    datoSTR = "0x" & DatoPerCtrl.DatoHex_Interpretato
                    Try
                        DatoPerCtrl.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & DatoPerCtrl.DatoHex_Interpretato)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        DatoPerCtrl.Dato_ING_Scaled = 0
                    End Try

                Case 768
                    datoSTR = CalneZa.StringModule.BIN_FROM_HEX((DatoPerCtrl.DatoHex_Interpretato))
                    Try
                        DatoPerCtrl.Dato_ING_Scaled = CalneZa.StringModule.ValEsa("0x" & DatoPerCtrl.DatoHex_Interpretato)
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        DatoPerCtrl.Dato_ING_Scaled = 0
                    End Try


                Case 1024
                    datoSTR = CalneZa.StringModule.STRING_FROM_HEX(DatoPerCtrl.DatoHex_Interpretato, DatoPerCtrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))

                Case Else
                    'o è un numero, o float e un numero con conversione e scaling

                    If (DatoPerCtrl.DtbELFVarType = 3) Then
                        'se è float,  caso speciale
                        Dim single_value As Single = DatoPerCtrl.Valore_FLOAT_DaDevice
                        single_value = DatoPerCtrl.CustomScaling.IngOrigToScaledIng_X_Single(single_value)
                        DatoPerCtrl.Dato_ING_Scaled = single_value
                        datoSTR = CalneZa.StringModule.NUM_to_STRINGA_formato(DatoPerCtrl.Dato_ING_Scaled, DatoPerCtrl.CustomFormat)

                    Else
                        '************************************
                        'CONVERSIONE STANDARD
                        '************************************ 
                        Dim DatoNumericoL As Double = DatoPerCtrl.Valore_ULONG_DaDevice
                        ' The reading is assigned straight to Double here, and then takes the same
                        ' signed and scaling steps as in FormatValue.
                        Dim numericValue As Double = DatoNumericoL

                        Dim offsetNumero As Double = 0.0
                        'eventuale conversione per valori negativi
                        If (CalneZa.EvneZa.IsSigned(DatoPerCtrl.CustomConversionANDType) = True) Then
                            'valore negativo: sottraggo offset
                            offsetNumero = App.KnobControl.KnobController.IntPower(256, CShort(DatoPerCtrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))
                            ' Same wrap rule as in FormatValue: readings at or above half of
                            ' 256^size are moved into the negative range.
                            If numericValue >= offsetNumero / 2 Then
                                numericValue = numericValue - offsetNumero
                            End If
                        End If

                        'formula: Yscaled= ((X * G1)+O1)/ ((X *G2)+O2)) * G3 + O3 
                        Dim denom As Double = ((numericValue * DatoPerCtrl.CustomScaling.G2) + DatoPerCtrl.CustomScaling.O2)

                        ' Same guard as in FormatValue: a zero denominator yields 0 before G3 and
                        ' O3 are applied.
                        If denom <> 0 Then
                            numericValue = (((numericValue * DatoPerCtrl.CustomScaling.G1) + DatoPerCtrl.CustomScaling.O1) / denom)
                        Else
                            numericValue = 0.0
                        End If

                        numericValue = (numericValue * DatoPerCtrl.CustomScaling.G3) + DatoPerCtrl.CustomScaling.O3

                        DatoPerCtrl.Dato_ING_Scaled = numericValue
                        datoSTR = CalneZa.StringModule.NUM_to_STRINGA_formato(DatoPerCtrl.Dato_ING_Scaled, DatoPerCtrl.CustomFormat)
                        '************************
                    End If
            End Select

            Return datoSTR

        End Function


        ''' <summary>
        ''' Reads the window's device file, fills the dictionary with the variables named by the
        ''' given formula, and then fetches their values online into the same dictionary. Despite
        ''' the method's Boolean type, True means an error: either the CalibrationFormulas table is
        ''' missing or the online read reported True.
        ''' </summary>
        Public Function LoadFormulas(ByVal myform As System.Windows.Forms.Form, ByRef Dictionary_Variabili_da_Formula As Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent), ByVal namefilext_formula As String) As Boolean
            ''' <summary>
            ''' Recupera le variabili coinvolte in formula scritta sul controllo
            ''' </summary>
            ''' <param name="namefilext_formula"></param>
            ''' <param name="Dictionary_Variabili_da_Formula"></param>
            ''' <remarks></remarks>
            Dim Error_on_formula As Boolean = False

            Dim Modificabile_lista_letta As Boolean

            '-lettura liste dei valori e dei nomi (identificati da HEADER comuni e diversi per le due liste) e dei colori
            Dim dtsdev As New DataSet

            '-----------------

            Dim myEvmeLor As DorroLio.EvmeLor = AppContext.AppContext.DeviceCatalog
            Dim someForm As System.Windows.Forms.Form = AppContext.AppContext.MainForm
            Dim IRDMIface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface = AppContext.AppContext.RemoteDeviceManager
            Dim devicetype As DorroLio.EvmeLor.AlterDeviceEnum = AppContext.AppContext.AlterDeviceMode
            ' The file path comes from this window's FormStates entry, so IdxWin must already key
            ' a valid entry.
            Dim file_da_aprire As String = MelriZaCommonModule.FormStates(IdxWin).Base.DeviceCompleFileName_full

            ' These locals are passed ByRef as options and outputs for the XML reader; this method
            ' does not read them afterwards.
            Dim useInProjectSharedDbMirror As Integer = 0
            Dim ForceFileCopy As Boolean = False
            Dim forceIsFileLocked As Boolean = False
            Dim forceLockType As Byte = 0
            Dim PasswordLockType As Byte = 0
            Dim DevHaveWarmStart As Boolean = True, forzaDisable_Read_And_YouStartHere As Boolean = False
            Dim DeviceHaveSetDefaultConfiguration As Boolean = False

            '-lettura liste dei valori e dei nomi (identificati da HEADER comuni e diversi per le due liste) e dei colori
            If (myEvmeLor.MyReadXML_device_MACRO(someForm, IRDMIface, devicetype, dtsdev, file_da_aprire, Modificabile_lista_letta, useInProjectSharedDbMirror, ForceFileCopy, forceIsFileLocked, forceLockType, PasswordLockType, DevHaveWarmStart, forzaDisable_Read_And_YouStartHere, DeviceHaveSetDefaultConfiguration, False)) Then


                '-----------------
                'leggo i coeff della formula
                If dtsdev.Tables.Contains("CalibrationFormulas") = False Then
                    Error_on_formula = True
                Else
                    ' Variable names are extracted from the dataset for the trimmed formula file
                    ' name; the online read below then fills in their values.
                    CalneZa.EvneZa.RicavaVariabiliFormule(dtsdev, Dictionary_Variabili_da_Formula, Trim(namefilext_formula))

                    Dim file_da_leggere As String = MelriZaCommonModule.FormStates(IdxWin).Base.DeviceCompleFileName_full

                    ' The limits helper uses the communication object of the first device in
                    ' AppContext.Devices, so that list must hold at least one device.
                    Dim myECTLimitClass As New TalvaLor.ECTLimitsClass(AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.GridFilterService, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName)
                    ' A True result from the online read is recorded as the formula error that
                    ' this method returns.
                    If myECTLimitClass.Leggi_valori_formula_on_line(CType(AppContext.AppContext.MainForm, System.Windows.Forms.Form).Text, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), myform, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, file_da_leggere, 1, Dictionary_Variabili_da_Formula) = True Then
                        Error_on_formula = True
                    End If

                    ' The helper is disposed on both outcomes of the online read, as soon as it is
                    ' no longer needed.
                    myECTLimitClass.Dispose()
                    myECTLimitClass = Nothing
                End If
            End If
            ' The dataset is disposed on every path that returns normally, whether or not the XML
            ' read succeeded.
            dtsdev.Dispose()
            dtsdev = Nothing

            Return Error_on_formula
        End Function

        ''' <summary>
        ''' Re-stacks the updatable controls vertically, starting from the scroll position, without
        ''' calling LayoutDisplayControl on them.
        ''' </summary>
        Public Sub RebuildControlOrder(Optional ByVal Only_Enabled As Boolean = False)

            ' Renumbering runs first so that the OrdineScritturaPerLogStoreEChart values collected
            ' below are current.
            App.DeviceStatus.CalibrationTools.RenumberControlsOrder(IdxWin)

            _selectedIndexes.Clear()

            _sequenceCounter = 0

            ' Collects the write-order number of each updatable control; _sequenceCounter ends
            ' equal to the number collected.
            For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values
                If ctrl_winclass_a.CtrlAggiornabile = True Then
                    _selectedIndexes.Add(ctrl_winclass_a.OrdineScritturaPerLogStoreEChart)
                    _sequenceCounter += 1
                End If
            Next

            ' Sorting ascending makes the rotation below walk the controls in write order.
            _selectedIndexes.Sort()  ' sort

            Dim top_controllo As Integer
            Dim heigh_controllo As Integer

            top_controllo = 5
            heigh_controllo = 5

            Dim dt_keyex As Boolean

            '-------------------------
            For indice As Integer = 0 To _selectedIndexes.Count - 1

                ' The scrollbar is looked up by name, so it must already have been added by
                ' RefreshLayout; a Value of 0 is treated as 1.
                Dim offset_VScrollbar As Integer = CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value
                If offset_VScrollbar = 0 Then
                    offset_VScrollbar = 1
                End If


                ' The scroll value rotates the list. With 4 entries and Value 3, indices 0, 1, 2,
                ' 3 map to positions 2, 3, 0, 1, so the control at position 2 is placed first.
                Dim ordine_effettivo As Integer = indice + offset_VScrollbar - 1 ' da 0 a corrente, da corrente a max
                If ordine_effettivo >= _selectedIndexes.Count Then
                    'se esce dal vettore perchè troppo lungo, lo riporto a zero
                    ordine_effettivo = ordine_effettivo - _selectedIndexes.Count
                End If

                Dim ordine_di_lettura As Integer = _selectedIndexes(ordine_effettivo)

                For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values
                    If (ctrl_winclass_a.CtrlAggiornabile = True) Then

                        If ctrl_winclass_a.OrdineScritturaPerLogStoreEChart = ordine_di_lettura Then

                            Dim a_child As New System.Windows.Forms.Control
                            ' The control is placed only when TryGetControl sets dt_keyex for its
                            ' key; otherwise the next control takes the same top.
                            TryGetControl(ctrl_winclass_a.MyKeyInCollection, dt_keyex, a_child)

                            If dt_keyex Then 'se è staccato, deve uscire! non può scorrere nella griglia
                                ' Top is assigned only when it differs, so controls already in
                                ' place are left alone.
                                If a_child.Top <> top_controllo Then
                                    a_child.Top = top_controllo
                                End If
                                ' Each placed control starts right under the previous one: the
                                ' first at 5, and the next at 5 plus the first one's height.
                                top_controllo = top_controllo + a_child.Size.Height
                            End If

                        End If
                    End If
                Next

            Next

        End Sub

        ''' <summary>
        ''' Re-runs layout for every updatable control in the window. In horizontal view the order
        ''' is rotated by the scrollbar; in vertical view it follows cache order. The overlay strips
        ''' and the close button are then raised to the top.
        ''' </summary>
        Public Sub RefreshLayout(ByVal enable_attivahidden As Boolean, ByVal enbable_graf As Boolean) ' itera su ogni controllo della mappa presente nella finestra corrente
            Dim avanzamento_bar As Boolean
            Dim found_bar As Boolean
            Dim ordine_di_lettura As Integer
            Dim dt_keyex As Boolean

            ' The global updating flag and the page tab strip are saved and disabled here, and
            ' restored after the layout at the end of the method.
            avanzamento_bar = MainWindow.MainWindowModule.IsUpdating
            MainWindow.MainWindowModule.IsUpdating = False

            Dim il_main_root_rstate As Boolean
            il_main_root_rstate = AppContext.AppContext.MainForm.PagesTabStrip.Enabled

            AppContext.AppContext.MainForm.PagesTabStrip.Enabled = False

            ' When ResolveKind returns neither view, no control is laid out, but the state is
            ' still restored and the overlays are still raised.
            If ResolveKind() = App.DeviceStatus.CalibrationTools.LoadStatus.HorizontalView Then
                ' la visualizzazione è in orizzontale in multifinestra

                Dim Vscrollbarfound As Boolean = False
                For Each controlmyformd As System.Windows.Forms.Control In ContentPanel.Controls
                    If controlmyformd.Name = "VScrollBarO" Then
                        Vscrollbarfound = True
                        Exit For
                    End If
                Next

                If Vscrollbarfound = False Then
                    ' A new scrollbar starts with Minimum, Maximum and Value all at 1, and the
                    ' count-based limits are set further down.
                    Dim VScrollBarO1 As New System.Windows.Forms.VScrollBar

                    VScrollBarO1.Name = "VScrollBarO"
                    VScrollBarO1.Dock = System.Windows.Forms.DockStyle.Right
                    VScrollBarO1.LargeChange = 1
                    VScrollBarO1.Value = 1
                    VScrollBarO1.Minimum = 1
                    VScrollBarO1.Maximum = 1
                    VScrollBarO1.Enabled = True
                    VScrollBarO1.Visible = True

                    ContentPanel.Controls.Add(VScrollBarO1)
                    ' The ValueChanged handler is attached only when the scrollbar is created, so
                    ' repeated refreshes do not attach it twice.
                    AddHandler CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).ValueChanged, AddressOf Me.OnScrollValueChanged
                    CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Refresh()

                    ContentPanel.Refresh()

                    'Per aggiornare eventuale scrollbar multiwindow/ multifinestra
                    Dim myTabContainer As MelriZa.UserControlTabContainer = App.DeviceStatus.CalibrationTools.FindPageByKey(ActiveWindowProvider.GetActivePageKey())
                    ' The bar for this window in the active page's tab container is re-laid out so
                    ' the new scrollbar is taken into account.
                    If myTabContainer IsNot Nothing Then
                        Dim mybar As DevComponents.DotNetBar.Bar
                        mybar = myTabContainer.GetBarFromWindowIndex(IdxWin)
                        If mybar IsNot Nothing Then
                            mybar.RecalcLayout()
                            mybar.Refresh()
                        End If
                    End If

                End If

                '************************************************************************
                App.DeviceStatus.CalibrationTools.RenumberControlsOrder(IdxWin)

                _selectedIndexes.Clear()

                _sequenceCounter = 0

                For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values
                    If ctrl_winclass_a.CtrlAggiornabile = True Then
                        _selectedIndexes.Add(ctrl_winclass_a.OrdineScritturaPerLogStoreEChart)
                        _sequenceCounter += 1
                    End If
                Next

                _selectedIndexes.Sort()  ' sort

                If _sequenceCounter > 0 Then
                    ' The value is clamped to the control count before layout. For example, Value
                    ' 7 with 4 controls becomes 4, which keeps the rotated index within one wrap
                    ' of the list.
                    If CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value > _sequenceCounter Then
                        CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value = _sequenceCounter 'riporto il cursore indietro alla fine della linea
                        ContentPanel.Controls.Item("VScrollBarO").Refresh()
                    End If
                End If

                If _sequenceCounter > 0 Then
                    ' Minimum is set before Maximum, and both are written only when the count has
                    ' changed; for example, 4 controls give a range of 1 to 4.
                    If CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Maximum <> _sequenceCounter Then 'valuto che effetivamente sia cambiato l valore max , mi evito aggiornamenti sul botto
                        CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Minimum = 1
                        CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Maximum = _sequenceCounter
                        ContentPanel.Controls.Item("VScrollBarO").Refresh()
                    End If
                Else
                    ' With no updatable controls, the range collapses to 1 to 1 and the scrollbar
                    ' is disabled further down.
                    If CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Maximum <> 1 Then 'valuto che effetivamente sia diverso altrimenti esco
                        CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Minimum = 1
                        CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Maximum = 1
                        ContentPanel.Controls.Item("VScrollBarO").Refresh()
                    End If
                End If
                If CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value < 0 Then
                    CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value = 1
                    ContentPanel.Controls.Item("VScrollBarO").Refresh()
                End If

                '-------------------------
                For indice As Integer = 0 To _selectedIndexes.Count - 1

                    Dim offset_VScrollbar As Integer = CType(ContentPanel.Controls.Item("VScrollBarO"), VScrollBar).Value
                    If offset_VScrollbar = 0 Then
                        offset_VScrollbar = 1
                    End If

                    ' This is the same rotation as in RebuildControlOrder: position = index +
                    ' Value - 1, wrapped once by the count.
                    Dim ordine_effettivo As Integer = indice + offset_VScrollbar - 1 ' da 0 a corrente, da corrente a max
                    If ordine_effettivo >= _selectedIndexes.Count Then
                        'se esce dal vettore perchè troppo lungo, lo riporto a zero
                        ordine_effettivo = ordine_effettivo - _selectedIndexes.Count
                    End If

                    ordine_di_lettura = _selectedIndexes(ordine_effettivo)

                    For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values
                        If ctrl_winclass_a.CtrlAggiornabile = True Then
                            If ctrl_winclass_a.OrdineScritturaPerLogStoreEChart = ordine_di_lettura Then
                                ' Only the first control whose order number matches is laid out,
                                ' and Exit For stops the scan there.
                                LayoutDisplayControl(enbable_graf, ctrl_winclass_a, -1, False, True, True)
                                Exit For  'esce subito dall'ultimo loop perchè ha trovato l'indice
                            End If
                        End If
                    Next

                Next

                ' The scrollbar stays enabled only while there is at least one updatable control
                ' to scroll through.
                ContentPanel.Controls.Item("VScrollBarO").Enabled = (_sequenceCounter > 0)
                ContentPanel.Controls.Item("VScrollBarO").Refresh()


                '--------
            ElseIf ResolveKind() = App.DeviceStatus.CalibrationTools.LoadStatus.VerticalView Then
                ' la visualizzazione è in verticale
                For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values
                    If ctrl_winclass_a.CtrlAggiornabile = True Then
                        ' When enable_attivahidden is True, each matched control is made visible
                        ' before it is laid out.
                        If enable_attivahidden = True Then
                            Dim aChild As New System.Windows.Forms.Control()
                            TryGetControl(ctrl_winclass_a.MyKeyInCollection, dt_keyex, aChild)

                            If dt_keyex Then
                                aChild.Visible = True
                            End If
                        End If

                        LayoutDisplayControl(enbable_graf, ctrl_winclass_a, -1, False, True, True)
                    End If
                Next
            End If

            ' The global updating flag and the tab strip are put back to the states saved at the
            ' start of the method.
            MainWindow.MainWindowModule.IsUpdating = avanzamento_bar

            AppContext.AppContext.MainForm.PagesTabStrip.Enabled = il_main_root_rstate

            found_bar = False
            For Each controlmyformd As System.Windows.Forms.Control In ContentPanel.Controls
                If controlmyformd.Name = "info" Then
                    found_bar = True
                    Exit For
                End If
            Next
            ' The optional "info" status strip is raised first, then SessionStrip, then the close
            ' button, so the close button ends up on top.
            If found_bar Then
                CType(ContentPanel.Controls.Item("info"), System.Windows.Forms.StatusStrip).BringToFront()
            End If

            ContentPanel.SessionStrip.BringToFront()
            _closeButton.BringToFront()

            ' Both follow-up updates run on every refresh, and their Boolean results are not acted
            ' on.
            If UpdateOutsideControls(True, False) = True Then

            End If

            If UpdateStackedControls(True) = True Then

            End If

        End Sub

        ''' <summary>
        ''' Tears down the window. It stops the chart, clears the undo and redo history and the
        ''' counters, and sends calibration data for each cached control. It then drops the window's
        ''' cache entry and, when asked, the panel's child controls.
        ''' </summary>
        Public Sub ClearWindow(ByVal clearscreen As Boolean)
            ''' <summary>
            ''' Libera e rende nulle le variabili annesse alla finestra, poi elimina tutti gli elementi della mappa annessi a questa finestra
            ''' </summary>
            ''' <remarks></remarks>

            If ChartPane IsNot Nothing Then
                ' If stopping the chart throws, the error is logged and ChartPane keeps its
                ' reference, because the assignment to Nothing is skipped.
                Try
                    ChartPane.DisposeRefreshTimer()

                    ChartPane.StopLogging()
                    ChartPane = Nothing
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If
            '********************

            '*********************
            'imposto che la maschera non contiene elementi grafici
            MelriZaCommonModule.FormStates(IdxWin).QuantitaOggettiFinestra = 0
            '**********************
            UndoCollection.Clear()
            ' Undo and redo are cleared together so that neither history can outlive the controls
            ' it refers to.
            RedoCollection.Clear()

            ' The operation counter and the index are reset together with the histories they
            ' track.
            MelriZaCommonModule.FormStates(IdxWin).OperationCounter = 0
            MelriZaCommonModule.FormStates(IdxWin).OperationIndex = 0

            ' A window with no cache entry skips both the calibration sends and the removal.
            If MelriZaCommonModule.ControlCache.ContainsKey(IdxWin) Then
                For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values

                    If MelriZaCommonModule.FormStates(IdxWin).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

                        If CStr(MelriZaCommonModule.FormStates(IdxWin).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                            ' In calibration mode, the form-level CalibrazionePassaggio is sent
                            ' whenever its GUID is not blank. The send sits inside the loop, so it
                            ' repeats once for each cached control.
                            CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(IdxWin).CalibrazionePassaggio, 1100, Nothing)
                        End If

                    Else

                        ' In any other mode, each cached control gets its own calibration request.
                        App.DeviceStatus.CalibrationTools.RequestCalibrationIfConfigured(ctrl_winclass_a)

                    End If

                Next

                MelriZaCommonModule.ControlCache(IdxWin).Clear()
                ' Once the entry is removed, RefreshLayout, RebuildControlOrder and
                ' GetCalibrationSteps index it directly, so they need it to be loaded again first.
                MelriZaCommonModule.ControlCache.Remove(IdxWin)

            Else

            End If

            ' Clearing the panel also removes "VScrollBarO", so the next horizontal RefreshLayout
            ' recreates it and attaches its handler again.
            If clearscreen Then
                ' la chiave exclusivemyScreen rimane , ma gli elementi interni vanno elimimati
                ContentPanel.Controls.Clear()
            End If

            ControlsByKey.Clear()

            ' The form state's reset runs last, after the cache and the key collection are already
            ' empty.
            MelriZaCommonModule.FormStates(IdxWin).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        End Sub

        ''' <summary>
        ''' Lists the calibration steps to edit: the form-level step comes first if its GUID is not
        ''' blank, followed by the steps of updatable controls of tipo 6 in cache order.
        ''' </summary>
        Public Function GetCalibrationSteps() As List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

            Dim passaggi As List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione) = New List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)

            ' A blank or whitespace-only GUID excludes the step, both here and for each control
            ' below.
            If CStr(MelriZaCommonModule.FormStates(IdxWin).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                passaggi.Add(MelriZaCommonModule.FormStates(IdxWin).CalibrazionePassaggio)
            End If

            For Each ctrl_winclass_a As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(IdxWin).Values

                If ctrl_winclass_a.CtrlAggiornabile Then
                    Select Case ctrl_winclass_a.tipo
                        ' Only controls of tipo 6 contribute a step; controls of any other tipo
                        ' are skipped even if they carry a GUID.
                        Case 6

                            If CStr(ctrl_winclass_a.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
                                'Master/Master Calibr oppure Slave/Master Calibr
                                passaggi.Add(ctrl_winclass_a.CalibrazionePassaggio)

                            End If
                    End Select
                End If

            Next

            ' The returned list may be empty when neither the form nor any control has a non-blank
            ' GUID.
            Return passaggi

        End Function

    End Class
End Namespace
