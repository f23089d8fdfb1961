Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.ProcessAndWindowModule
Imports AppContext
Imports AppConstants
Imports Calibration
Imports CalibrationCompare
Imports CalibrationViewService
Imports CalibrationCleanup
Imports CalibrationCleanup2
Imports CalibrationIO
Imports CalibrationRefreshService
Imports DataReaders
Imports DeviceAccess
Imports MainApp
Imports MessageHelpers
Imports ToolStripHelper

Namespace CalibrationGrid

    ''' <summary>
    ''' Commands for calibration editor tabs. controlInt32 indexes AppState.GridStates, CalibEditors
    ''' and CalibrationParams. Breakpoint indexes are 1-based, and 0 stands for the header line of
    ''' an axis.
    ''' </summary>
    Module CalibrationGridCommands

        Private LastSelectedIndex As Integer = -1
        Private LastFocusedControl As Control = Nothing
        ''' <summary>
        ''' When True, ApplicaIntestazioniBp returns without copying any breakpoint headers.
        ''' </summary>
        Public SuppressGridRefresh As Boolean

        ''' <summary>
        ''' Scrolls until breakpoint Index_Bp1 is displayed. Moving forward is one column at a time,
        ''' at most 100 steps, so a target that never becomes displayed cannot loop forever. A
        ''' target before the first displayed one is set directly.
        ''' </summary>
        Public Sub EnsureBp1Displayed(ByVal controlInt32 As Int32, ByVal Index_Bp1 As Int32)

            ' Nothing changes when Index_Bp1 is already displayed. Only a hidden target moves the
            ' grid, by stepping forward or by a direct jump, depending on where it lies relative
            ' to the first displayed breakpoint.
            If Not AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(Index_Bp1) Then
                If Index_Bp1 > AppState.CalibEditors(controlInt32).Grid_Filter.GetFirstDisplayedBp1() Then
                    Dim Tentativi As Int32 = 0
                    ' Example: first displayed 5, target 12 not shown. The first displayed becomes
                    ' 6, 7 and so on until 12 is displayed, or 100 steps are made.
                    Do
                        ' Each pass reads the first displayed Bp1 back from Grid_Filter before
                        ' adding 1. Whatever value the setter actually applied becomes the base
                        ' for the next step.
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(AppState.CalibEditors(controlInt32).Grid_Filter.GetFirstDisplayedBp1() + 1)
                        Tentativi += 1
                    Loop While Not AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(Index_Bp1) And Tentativi < 100
                Else
                    ' A hidden target at or before the first displayed breakpoint becomes the
                    ' first displayed one in a single call. Example: first displayed 8 with target
                    ' 3 hidden sets the first displayed Bp1 to 3, and no stepping loop runs.
                    AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(Index_Bp1)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Bp2 counterpart of EnsureBp1Displayed. A hidden Index_Bp2 beyond the first displayed Bp2
        ''' is reached by moving the first displayed Bp2 forward one step at a time, for at most 100
        ''' steps. A hidden target at or before the first displayed Bp2 is made the first displayed
        ''' one directly. An already displayed target leaves the grid untouched.
        ''' </summary>
        Public Sub EnsureBp2Displayed(ByVal controlInt32 As Int32, ByVal Index_Bp2 As Int32)

            If Not AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(Index_Bp2) Then
                ' Example: first displayed Bp2 2 with target 9 hidden. The first displayed Bp2
                ' becomes 3, 4 and so on until 9 is displayed, or until 100 steps have been made.
                If Index_Bp2 > AppState.CalibEditors(controlInt32).Grid_Filter.GetFirstDisplayedBp2() Then
                    Dim Tentativi As Int32 = 0
                    Do
                        ' Reads the first displayed Bp2 back on every pass, so each step starts
                        ' from the value Grid_Filter holds now.
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(AppState.CalibEditors(controlInt32).Grid_Filter.GetFirstDisplayedBp2() + 1)
                        Tentativi += 1
                    Loop While Not AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(Index_Bp2) And Tentativi < 100
                Else
                    ' The target is equal to or before the first displayed Bp2, so it is set as
                    ' the first displayed one without a loop.
                    AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(Index_Bp2)
                End If
            End If

        End Sub

#Region "----------------------------------------> Funzioni Chiamate da ToolBar in modo diverso"

        ''' <summary>
        ''' Runs one toolbar command, chosen by item name, on the tab controlInt32. BUTTON01,
        ''' BUTTON02, BUTTON03 and BUTTON303 run the value-edit sequence. The other names hand off
        ''' to loading, view, breakpoint, export and search-flag routines. A name that matches no
        ''' Case only takes and releases the guard. KeyJustPushedInEditor routes several keys here,
        ''' so keyboard and toolbar share one path.
        ''' </summary>
        Public Sub BottoniToolBarComandoFunzione(ByVal controlInt32 As Int32, ByVal Name As String)

            ' Re-entry guard shared with BottoniMenu2DComandoFunzione. While a toolbar or 2D-menu
            ' command runs, a nested call from an event it raises returns at once.
            ' KeyJustPushedInEditor calls both routines, so keyboard shortcuts are blocked by it
            ' too.
            If CalibrationLoader.IsTreeLoaded Then Exit Sub

            ' Object index of the tab's current tree selection. A value of 0 ends the routine
            ' before the guard is taken, so this early return has nothing to release.
            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto
            If Indice_oggetto = 0 Then Exit Sub

            ' Taken only after both early exits, so neither of them can leave the guard set. Every
            ' Case then falls through to the single release at the end of the routine.
            CalibrationLoader.IsTreeLoaded = True

            ' The case labels are ToolStripVettore item names. KeyJustPushedInEditor also passes
            ' BUTTON303, which L triggers.
            Select Case Name
                Case "BUTTON01"

                    ' Outputs of EstraiDatiSelezione. Index_Bp2 and Index_Bp1 are the 1-based cell
                    ' the edit is based on. The four off_ values are ParaDes1 to ParaDes4 of the
                    ' cell's descriptor row, and Min_Edit and Max_Edit are that row's edit limits.
                    Dim Index_Bp2 As Int32
                    Dim Index_Bp1 As Int32
                    Dim off_min_bp1 As Double
                    Dim off_max_bp1 As Double
                    Dim off_min_bp2 As Double
                    Dim off_max_bp2 As Double
                    Dim Min_Edit As Double
                    Dim Max_Edit As Double
                    ' First and last values of the reordered selection, converted by Bintoing_X
                    ' with descriptor row 2, or row 3 when AsseCondiviso is set.
                    Dim Valore_Primo_Selezionato As Double
                    Dim Valore_Ultimo_Selezionato As Double

                    ' Assigned by EstraiDatiSelezione from CalibrationParams. It is still Nothing
                    ' only when that function returns False on a read-only table or object 0, and
                    ' then nothing below reads it.
                    Dim NoBpValueChangeForNow As OggettoDescrittoreClass = Nothing
                    Dim VarName As String = ""
                    Dim VarFormat As String = ""
                    Dim VarUnita As String = ""
                    ' Filled by GetSelectedCells inside EstraiDatiSelezione and reordered there by
                    ' RiordinaSelezione. The same list is then handed to Grid_key_filter.
                    Dim Selezionati As New List(Of GridBPsIndexes)

                    ' Name, label and format strings plus breakpoint values for each axis. They
                    ' keep these empty starting values unless the selection is contiguous.
                    Dim Prima_stringa_Bp1 As String = ""
                    Dim Seconda_stringa_Bp1 As String = ""
                    Dim Terza_stringa_Bp1 As String = ""
                    Dim PrimoDato_Bp1() As Double
                    ' ReDim to -1 makes an empty array rather than Nothing. Grid_key_filter
                    ' therefore receives a real zero-length array whenever EstraiDatiSelezione
                    ' leaves it unsized.
                    ReDim PrimoDato_Bp1(-1)
                    Dim Prima_stringa_Bp2 As String = ""
                    Dim Seconda_stringa_Bp2 As String = ""
                    Dim Terza_stringa_Bp2 As String = ""
                    Dim SecondoDato_Bp2() As Double
                    ReDim SecondoDato_Bp2(-1)

                    ' Saves the current cell and the selection before the edit.
                    ' AggiornaVettoreModificato puts both back once the modified data has been
                    ' reloaded.
                    MemorizzaSelezioneCorrente(controlInt32)

                    ' Passing -1 and -1 makes EstraiDatiSelezione use the grid's current cell. A
                    ' False result skips the whole edit, and selchange_proibito is then never set,
                    ' so it needs no reset.
                    If EstraiDatiSelezione(controlInt32, Indice_oggetto, NoBpValueChangeForNow, -1, -1, Index_Bp2, Index_Bp1,
                                           off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                           VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                           Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                           Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2) Then

                        ' While this flag is set, PrimoValoreDel returns at once. Selection-change
                        ' handling fired by the grid during the edit is therefore skipped. The
                        ' flag is cleared only inside this If, after the edit.
                        AppState.GridStates(controlInt32).selchange_proibito = True

                        ' Read once and passed to both InizializzaDati and RecuperaDatiModificati,
                        ' so the edit and the read-back both get the same online state.
                        Dim bool_varCHANGE As Boolean = AppState.GetOnlineState(controlInt32)

                        ' EstraiDatiSelezione has just assigned NoBpValueChangeForNow from
                        ' CalibrationParams, so its Bp2Count and Bp1Count can be read here.
                        ' InizializzaDati must run before Grid_key_filter, which works on the data
                        ' loaded by it.
                        VectorDisplayHost.DataManager.InizializzaDati(controlInt32,
                               AppState.GridStates(controlInt32).Base,
                               AppState.GridStates(controlInt32).StepChangedBufferInfo,
                               AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj,
                               AppState.CalibEditors(controlInt32).CalibECTDevicesXMLClassObj,
                               AppState.CalibEditors(controlInt32),
                               NoBpValueChangeForNow,
                               VectorDisplayHost.MessagesTable,
                               VectorDisplayHost.LanguageId,
                               AppState.AppTitle,
                               AppState.SessionData,
                               VectorDisplayHost.VectorDisplayService,
                               AppState.ModifiedBuffer,
                               bool_varCHANGE,
                               AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(controlInt32).Base.Devicename).LSBMSB,
                               CalibrationLoader.ByteOffsetLow,
                               CalibrationLoader.ByteOffsetHigh,
                               CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto),
                               CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto),
                               NoBpValueChangeForNow.Bp2Count,
                               NoBpValueChangeForNow.Bp1Count,
                               AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente,
                               CalibrationLoader.ByteOffsetSetup,
                               AppState.GridStates(controlInt32).SessionDataLocalCopy)

                        ' The third argument is the only thing that differs between the edit
                        ' paths. BUTTON01 passes 5, BUTTON02 passes 6, BUTTON03 passes 1,
                        ' BUTTON303 passes 8 and Enter in TastoPremutoEditor passes 7. All the
                        ' other arguments are built the same way.
                        If VectorDisplayHost.DataManager.Grid_key_filter(AppShell.MainWindowHolder.frmMDI, AppState.GridStates(controlInt32).BPsInFaseEditazione, 5,
                                 Index_Bp2, Index_Bp1, off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                 VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                 Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                 Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2,
                                 AppState.CalibEditors(controlInt32).correzione_assoluta_valore,
                                 AppState.CalibEditors(controlInt32).correzione_percentuale_valore,
                                 AppState.CalibEditors(controlInt32).Valore_input_diretto) Then

                            ' Runs only when Grid_key_filter returns True. On False, nothing is
                            ' read back and the vector is not refreshed.
                            VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService,
                                              AppState.ModifiedBuffer,
                                              bool_varCHANGE, AppState.GridStates(controlInt32).StepChangedBufferInfo)

                            ' Also stores Indice_oggetto as MEMO_indice_oggetto_modificato, which
                            ' BUTTON08 and the tree buttons read later.
                            AggiornaVettoreModificato(controlInt32, Indice_oggetto, True)

                        End If

                        ' Cleared whether or not Grid_key_filter accepted the edit, so
                        ' PrimoValoreDel handles the next selection change again.
                        AppState.GridStates(controlInt32).selchange_proibito = False
                    End If

                ' Same edit sequence as BUTTON01. Only the mode passed to Grid_key_filter differs,
                ' and the minus key reaches this case through KeyJustPushedInEditor.
                Case "BUTTON02"

                    ' Fresh outputs for this case. Each Case declares its own locals, so nothing
                    ' carries over between button presses.
                    Dim Index_Bp2 As Int32
                    Dim Index_Bp1 As Int32
                    Dim off_min_bp1 As Double
                    Dim off_max_bp1 As Double
                    Dim off_min_bp2 As Double
                    Dim off_max_bp2 As Double
                    Dim Min_Edit As Double
                    Dim Max_Edit As Double
                    Dim Valore_Primo_Selezionato As Double
                    Dim Valore_Ultimo_Selezionato As Double

                    ' Stays Nothing unless EstraiDatiSelezione gets past its read-only and object
                    ' checks.
                    Dim NoBpValueChangeForNow As OggettoDescrittoreClass = Nothing
                    Dim VarName As String = ""
                    Dim VarFormat As String = ""
                    Dim VarUnita As String = ""
                    Dim Selezionati As New List(Of GridBPsIndexes)

                    Dim Prima_stringa_Bp1 As String = ""
                    Dim Seconda_stringa_Bp1 As String = ""
                    Dim Terza_stringa_Bp1 As String = ""
                    Dim PrimoDato_Bp1() As Double
                    ' Empty array, not Nothing, as in the BUTTON01 case.
                    ReDim PrimoDato_Bp1(-1)
                    Dim Prima_stringa_Bp2 As String = ""
                    Dim Seconda_stringa_Bp2 As String = ""
                    Dim Terza_stringa_Bp2 As String = ""
                    Dim SecondoDato_Bp2() As Double
                    ReDim SecondoDato_Bp2(-1)

                    ' Saves the cell and selection that AggiornaVettoreModificato will restore
                    ' once the modified data is back.
                    MemorizzaSelezioneCorrente(controlInt32)

                    ' The current cell is used, as in BUTTON01. A False result leaves the data
                    ' unchanged.
                    If EstraiDatiSelezione(controlInt32, Indice_oggetto, NoBpValueChangeForNow, -1, -1, Index_Bp2, Index_Bp1,
                                           off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                           VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                           Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                           Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2) Then

                        ' Blocks PrimoValoreDel until the flag is cleared after the edit attempt
                        ' below.
                        AppState.GridStates(controlInt32).selchange_proibito = True

                        ' The same online state feeds InizializzaDati and RecuperaDatiModificati.
                        Dim bool_varCHANGE As Boolean = AppState.GetOnlineState(controlInt32)

                        ' Loads DataManager with this tab's state, the descriptor and the first
                        ' visible breakpoints before Grid_key_filter runs. The ByteOffset values
                        ' here are the ones KeyJustPushedInEditor set for the minus key.
                        VectorDisplayHost.DataManager.InizializzaDati(controlInt32,
                              AppState.GridStates(controlInt32).Base,
                              AppState.GridStates(controlInt32).StepChangedBufferInfo,
                              AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj,
                              AppState.CalibEditors(controlInt32).CalibECTDevicesXMLClassObj,
                              AppState.CalibEditors(controlInt32),
                              NoBpValueChangeForNow,
                              VectorDisplayHost.MessagesTable,
                              VectorDisplayHost.LanguageId,
                              AppState.AppTitle,
                              AppState.SessionData,
                              VectorDisplayHost.VectorDisplayService,
                              AppState.ModifiedBuffer,
                              bool_varCHANGE,
                              AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(controlInt32).Base.Devicename).LSBMSB,
                              CalibrationLoader.ByteOffsetLow,
                              CalibrationLoader.ByteOffsetHigh,
                              CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto),
                              CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto),
                              NoBpValueChangeForNow.Bp2Count,
                              NoBpValueChangeForNow.Bp1Count,
                              AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente,
                              CalibrationLoader.ByteOffsetSetup,
                              AppState.GridStates(controlInt32).SessionDataLocalCopy)

                        ' Mode 6 is what separates this call from the BUTTON01 call with mode 5.
                        If VectorDisplayHost.DataManager.Grid_key_filter(AppShell.MainWindowHolder.frmMDI, AppState.GridStates(controlInt32).BPsInFaseEditazione, 6,
                                 Index_Bp2, Index_Bp1, off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                 VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                 Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                 Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2,
                                 AppState.CalibEditors(controlInt32).correzione_assoluta_valore,
                                 AppState.CalibEditors(controlInt32).correzione_percentuale_valore,
                                 AppState.CalibEditors(controlInt32).Valore_input_diretto) Then

                            ' Reads the modified values back into ModifiedBuffer, only after
                            ' Grid_key_filter has accepted the edit.
                            VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService,
                                              AppState.ModifiedBuffer,
                                              bool_varCHANGE, AppState.GridStates(controlInt32).StepChangedBufferInfo)

                            ' Passing True lets AggiornaVettoreModificato also reopen the table
                            ' editor when the vector is out of sync.
                            AggiornaVettoreModificato(controlInt32, Indice_oggetto, True)

                        End If

                        ' Released on both outcomes of Grid_key_filter.
                        AppState.GridStates(controlInt32).selchange_proibito = False
                    End If

                ' BUTTON03 and BUTTON303 share one body. Only the mode number, chosen from Name
                ' further down, depends on which one was pressed.
                Case "BUTTON03", "BUTTON303"

                    ' Fresh locals for this shared case, declared the same way as in BUTTON01 and
                    ' BUTTON02.
                    Dim Index_Bp2 As Int32
                    Dim Index_Bp1 As Int32
                    Dim off_min_bp1 As Double
                    Dim off_max_bp1 As Double
                    Dim off_min_bp2 As Double
                    Dim off_max_bp2 As Double
                    Dim Min_Edit As Double
                    Dim Max_Edit As Double
                    Dim Valore_Primo_Selezionato As Double
                    Dim Valore_Ultimo_Selezionato As Double

                    Dim NoBpValueChangeForNow As OggettoDescrittoreClass = Nothing
                    Dim VarName As String = ""
                    Dim VarFormat As String = ""
                    Dim VarUnita As String = ""
                    Dim Selezionati As New List(Of GridBPsIndexes)

                    Dim Prima_stringa_Bp1 As String = ""
                    Dim Seconda_stringa_Bp1 As String = ""
                    Dim Terza_stringa_Bp1 As String = ""
                    Dim PrimoDato_Bp1() As Double
                    ReDim PrimoDato_Bp1(-1)
                    Dim Prima_stringa_Bp2 As String = ""
                    Dim Seconda_stringa_Bp2 As String = ""
                    Dim Terza_stringa_Bp2 As String = ""
                    Dim SecondoDato_Bp2() As Double
                    ReDim SecondoDato_Bp2(-1)

                    ' Selection saved before EstraiDatiSelezione, which may move the working cell
                    ' to the first selected one.
                    MemorizzaSelezioneCorrente(controlInt32)

                    ' The current cell again, through the -1 and -1 forcing values.
                    If EstraiDatiSelezione(controlInt32, Indice_oggetto, NoBpValueChangeForNow, -1, -1, Index_Bp2, Index_Bp1,
                                           off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                           VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                           Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                           Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2) Then

                        ' PrimoValoreDel ignores selection changes from here until the matching
                        ' reset.
                        AppState.GridStates(controlInt32).selchange_proibito = True

                        ' Online state read once for the edit and the read-back.
                        Dim bool_varCHANGE As Boolean = AppState.GetOnlineState(controlInt32)

                        ' Prepares DataManager with the same arguments as the other edit paths.
                        VectorDisplayHost.DataManager.InizializzaDati(controlInt32,
                               AppState.GridStates(controlInt32).Base,
                               AppState.GridStates(controlInt32).StepChangedBufferInfo,
                               AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj,
                               AppState.CalibEditors(controlInt32).CalibECTDevicesXMLClassObj,
                               AppState.CalibEditors(controlInt32),
                               NoBpValueChangeForNow,
                               VectorDisplayHost.MessagesTable,
                               VectorDisplayHost.LanguageId,
                               AppState.AppTitle,
                               AppState.SessionData,
                               VectorDisplayHost.VectorDisplayService,
                               AppState.ModifiedBuffer,
                               bool_varCHANGE,
                               AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(controlInt32).Base.Devicename).LSBMSB,
                               CalibrationLoader.ByteOffsetLow,
                               CalibrationLoader.ByteOffsetHigh,
                               CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto),
                               CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto),
                               NoBpValueChangeForNow.Bp2Count,
                               NoBpValueChangeForNow.Bp1Count,
                               AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente,
                               CalibrationLoader.ByteOffsetSetup,
                               AppState.GridStates(controlInt32).SessionDataLocalCopy)

                        ' Mode for Grid_key_filter, taken from Name just below.
                        Dim val_to_pass_SmarcaEventualiSelezioni_const As Int32

                        ' BUTTON303, which L also triggers, passes 8 and BUTTON03 passes 1. This
                        ' is the only difference between the two.
                        If Name = "BUTTON303" Then
                            val_to_pass_SmarcaEventualiSelezioni_const = 8
                        Else
                            val_to_pass_SmarcaEventualiSelezioni_const = 1
                        End If

                        ' Receives mode 8 or mode 1. Every other argument matches the BUTTON01
                        ' call.
                        If VectorDisplayHost.DataManager.Grid_key_filter(AppShell.MainWindowHolder.frmMDI, AppState.GridStates(controlInt32).BPsInFaseEditazione, val_to_pass_SmarcaEventualiSelezioni_const,
                                 Index_Bp2, Index_Bp1, off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                 VarName, VarFormat, VarUnita, Selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                 Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                 Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2,
                                 AppState.CalibEditors(controlInt32).correzione_assoluta_valore,
                                 AppState.CalibEditors(controlInt32).correzione_percentuale_valore,
                                 AppState.CalibEditors(controlInt32).Valore_input_diretto) Then

                            ' Read-back of the modified buffer, only on an accepted edit.
                            VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService,
                                                   AppState.ModifiedBuffer,
                                                   bool_varCHANGE,
                                                   AppState.GridStates(controlInt32).StepChangedBufferInfo)
                            ' Records the object as last modified and restores the saved
                            ' selection.
                            AggiornaVettoreModificato(controlInt32, Indice_oggetto, True)

                        End If
                        ' Cleared here for both results of Grid_key_filter.
                        AppState.GridStates(controlInt32).selchange_proibito = False
                    End If

                ' F9 also reaches this case, but only while BUTTON04 is visible. FiltraInit calls
                ' ApplyToolbarState during breakpoint editing, and CaricaVettoreSelezionato calls
                ' it when BUTTON04 was checked.
                Case "BUTTON04"

                    CalibrationLoader.ApplyToolbarState(controlInt32)

                Case "BUTTON08"

                    ' Runs only while the item is enabled. F8, which KeyJustPushedInEditor routes
                    ' here, makes the same check first.
                    If AppState.CalibEditors(controlInt32).GetToolbarItemEnable(AppState.CalibEditors(controlInt32).ToolStripVettore.Items(Name)) Then

                        ' BUTTON08 works on the object last modified, recorded by
                        ' AggiornaVettoreModificato, not on the one currently selected. A value of
                        ' 0 or less means nothing has been modified yet.
                        Indice_oggetto = AppState.GridStates(controlInt32).MEMO_indice_oggetto_modificato
                        If Indice_oggetto > 0 Then

                            ' Saves the current cell and selection before the table editor opens,
                            ' so AggiornaVettoreModificato can put them back afterwards.
                            MemorizzaSelezioneCorrente(controlInt32)
                            ' Opens the table editor for the recorded object. AggiornaTabella
                            ' False then skips AggiornaTabellaEditor, which would otherwise call
                            ' OpenTableEditor a second time when the vector is out of sync.
                            CalibrationLoader.OpenTableEditor(AppShell.MainWindowHolder.frmMDI, controlInt32, Indice_oggetto, False)
                            AggiornaVettoreModificato(controlInt32, Indice_oggetto, False)

                        End If

                    End If

                Case "BUTTON09"

                    ' Enabled check, as for BUTTON08. F11 reaches this case through
                    ' KeyJustPushedInEditor.
                    If AppState.CalibEditors(controlInt32).GetToolbarItemEnable(AppState.CalibEditors(controlInt32).ToolStripVettore.Items(Name)) Then
                        CalibrationLoader.LoadCalibrationData(controlInt32)
                    End If

                Case "BUTTON23"

                    ' Reloads the selected tree node's vector, with no enabled check. The Boolean
                    ' that CaricaVettoreSelezionato returns is not used here.
                    CaricaVettoreSelezionato(controlInt32)

                Case "BUTTON24"

                    ' Memo data is restored only while the button is enabled.
                    If AppState.CalibEditors(controlInt32).GetToolbarItemEnable(AppState.CalibEditors(controlInt32).ToolStripVettore.Items(Name)) Then
                        CalibrationLoader.RestoreMemoData(controlInt32)
                    End If

                Case "BUTTON11"

                    ' BUTTON11, BUTTON12 and BUTTON13 select StripRC 1, 2 and 3 for the 2D chart.
                    ' BUTTON14 toggles the 3D chart and BUTTON10 toggles the grid.
                    RigaFuncCode(controlInt32)

                Case "BUTTON12"

                    ColonnaFuncCode(controlInt32)

                Case "BUTTON13"

                    Bp1_P_BPFuncCode(controlInt32)

                Case "BUTTON14"

                    Bp2_P_BPFuncCode(controlInt32)

                Case "BUTTON10"

                    GriglieFuncCode(controlInt32)

                Case "BUTTON07"

                    ' The Delete key routes here while BUTTON07 is visible. The buttons are then
                    ' refreshed for MEMO_indice_oggetto_modificato, the object
                    ' AggiornaVettoreModificato recorded last, not necessarily the one selected
                    ' now.
                    CalibrationTreeBuilder.DeleteBreakpoint(controlInt32)
                    CalibrationLoader.UpdateToolbarButtons(controlInt32, AppState.GridStates(controlInt32).MEMO_indice_oggetto_modificato)

                Case "BUTTON05"

                    ' Insert routes to BUTTON05. BUTTON05 passes False and BUTTON06 passes True,
                    ' and that Boolean is the only difference between them.
                    CalibrationTreeBuilder.InterpolateBreakpointValues(controlInt32, False)
                    CalibrationLoader.UpdateToolbarButtons(controlInt32, AppState.GridStates(controlInt32).MEMO_indice_oggetto_modificato)

                Case "BUTTON06"

                    CalibrationTreeBuilder.InterpolateBreakpointValues(controlInt32, True)
                    CalibrationLoader.UpdateToolbarButtons(controlInt32, AppState.GridStates(controlInt32).MEMO_indice_oggetto_modificato)

                Case "BUTTON21"

                    ' Exports the current selection of this tab.
                    CalibrationLoader.ExportSelection(controlInt32)

                Case "BUTTON20"

                    ' F12 also reaches this case while BUTTON20 is visible. It toggles
                    ' WordValidFlags and BUTTON20's check state together.
                    DisabilitaAssiY(controlInt32)

                Case "BUTTON201"

                    ' Flips EditPointEnabled and sets BUTTON201's check to match.
                    ToggleEditPointButton(controlInt32)

                Case "BUTTON26"

                    ' Passes the object index read at the top of this routine, not the recorded
                    ' last-modified one.
                    Passa_Mode_Point_To_Point(controlInt32, Indice_oggetto)

            End Select

            ' Releases the guard set at the top so the next command can run.
            CalibrationLoader.IsTreeLoaded = False

        End Sub

#End Region

        ''' <summary>
        ''' Flips EditPointEnabled. UncheckItem is applied to BUTTON201 when it is off and CheckItem
        ''' when it is on, as in SyncEditPointButton.
        ''' </summary>
        Public Sub ToggleEditPointButton(ByVal controlInt32 As Int32)

            CalibrationLoader.EditPointEnabled = Not CalibrationLoader.EditPointEnabled

            If Not CalibrationLoader.EditPointEnabled Then
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON201"))
            Else
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON201"))
            End If

        End Sub

        ''' <summary>
        ''' Sets BUTTON201 from EditPointEnabled without changing the flag.
        ''' </summary>
        Public Sub SyncEditPointButton(ByVal controlInt32 As Int32)

            If Not CalibrationLoader.EditPointEnabled Then
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON201"))
            Else
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON201"))
            End If

        End Sub

        ''' <summary>
        ''' Opens or closes the breakpoint panel for the current object. The panel is either a
        ''' one-column DataGridView (BPGrid_Column0) or a one-row DataGridView (BPGrid_Row0). It is
        ''' shown by giving column 0 or row 0 of Grid_layout a non-zero size. The panel's cells
        ''' start with Grid_Filter's header texts, and ApplicaIntestazioniBp later copies the edited
        ''' texts back.
        ''' </summary>
        Public Sub Passa_Mode_Point_To_Point(ByVal controlInt32 As Int32, ByVal Indice_oggetto As Int32)

            Dim Index_Bp2 As Int32
            Dim Index_Bp1 As Int32

            ' Fills the two indexes in (Bp2, Bp1) order. They are 1-based, and 0 means the cell is
            ' on a header line.
            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(Index_Bp2, Index_Bp1)

            ' The breakpoint panel opens only when the current cell lies on a header line and both
            ' panels are closed. Bp2 = 0 edits the Bp1 breakpoints and Bp1 = 0 edits the Bp2
            ' breakpoints. Any other state falls to the Else branch, which closes both panels, so
            ' the command toggles.
            If Index_Bp2 = 0 And AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = 0 And AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 0 Then

                ' ProtonicReversal decides whether the Bp1 breakpoints are listed down
                ' BPGrid_Column0 or across BPGrid_Row0. ApplicaIntestazioniBp reads them back with
                ' the same mapping, so the two routines must change together.
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then

                    ' Rows and columns are cleared first, so a panel built earlier for the other
                    ' axis or another object leaves no cells behind.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows.Clear()
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns.Clear()

                    Dim Index_Colonna As Int32 = 0
                    ' A single column, named and titled "0". Each Bp1 breakpoint then gets its own
                    ' row.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns.Add(CStr(Index_Colonna), CStr(Index_Colonna))
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns(Index_Colonna).SortMode = DataGridViewColumnSortMode.NotSortable
                    ' DataGridView Rows.Add(count) throws for a count below 1, so the object needs
                    ' at least one breakpoint on this axis.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows.Add(AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count)

                    ' Row Index_Riga - 1 shows breakpoint Index_Riga. Its header shows the 1-based
                    ' number and its cell shows the current header text. Example: Bp1Count 3 fills
                    ' rows 0 to 2, labelled 1 to 3.
                    For Index_Riga As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_Riga - 1).HeaderCell.Value = CStr(Index_Riga)
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_Riga - 1).Cells(0).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1HeaderText(Index_Riga)
                    Next

                    ' Resets the column-zero header height before the layout sizes below are
                    ' applied.
                    CalibrationLoader.ResetColumnZeroHeaderHeight(controlInt32)
                    ' Row 0 is kept at 0, so only the column panel opens.
                    AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = 0
                    ' The column width scales with the font. Example: font size 8 gives 140 and
                    ' font size 10 gives 175.
                    AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 140.0F * (CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Font.Size / 8.0F)

                Else

                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows.Clear()
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns.Clear()
                    ' Centres the corner header of the one-row panel, which holds one column per
                    ' breakpoint instead of one row.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                    ' Creates Bp1Count columns, named "0" upward. Their header texts are replaced
                    ' with 1-based numbers in the next loop.
                    For Index_Colonna As Int32 = 0 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count - 1
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns.Add(CStr(Index_Colonna), CStr(Index_Colonna))
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns(Index_Colonna).SortMode = DataGridViewColumnSortMode.NotSortable
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next

                    ' One data row holds all the breakpoint texts, one per column.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows.Add(1)

                    ' Column Index_Colonna - 1 gets the header Index_Colonna and the text of
                    ' breakpoint Index_Colonna. Example: Bp1Count 4 gives headers 1 to 4 over
                    ' columns 0 to 3.
                    For Index_Colonna As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns(Index_Colonna - 1).HeaderText = CStr(Index_Colonna)
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_Colonna - 1).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1HeaderText(Index_Colonna)
                    Next

                    ' The layout height below is read after this call, from the grid's column
                    ' header height plus its single row, with 40 added.
                    CalibrationLoader.ResetBpRowHeaderHeight(controlInt32)
                    ' Column 0 is kept at 0, so only the row panel opens.
                    AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 0
                    ' Example: a column header height of 23 and a row height of 22 give a layout
                    ' row height of 85.
                    AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).ColumnHeadersHeight + CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Height + 40

                End If

            ElseIf Index_Bp1 = 0 And AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = 0 And AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 0 Then

                ' Bp1 = 0 edits the Bp2 breakpoints, and ProtonicReversal swaps the panels again.
                ' Here Bp2 runs across BPGrid_Row0, the reverse of the Bp1 case.
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then

                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows.Clear()
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns.Clear()
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).TopLeftHeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                    ' One column per Bp2 breakpoint, 0-based, titled in the loop that follows.
                    For Index_Colonna As Int32 = 0 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count - 1
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns.Add(CStr(Index_Colonna), CStr(Index_Colonna))
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns(Index_Colonna).SortMode = DataGridViewColumnSortMode.NotSortable
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next

                    CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows.Add(1)

                    ' Column Index_Colonna - 1 holds Bp2 breakpoint Index_Colonna and is titled
                    ' with its 1-based number.
                    For Index_Colonna As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Columns(Index_Colonna - 1).HeaderText = CStr(Index_Colonna)
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_Colonna - 1).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2HeaderText(Index_Colonna)
                    Next

                    CalibrationLoader.ResetBpRowHeaderHeight(controlInt32)
                    AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 0
                    ' Same height rule as the Bp1 row panel: column header height plus the single
                    ' row plus 40.
                    AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).ColumnHeadersHeight + CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Height + 40

                Else

                    ' Without ProtonicReversal the Bp2 breakpoints run down BPGrid_Column0, one
                    ' row each.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows.Clear()
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns.Clear()

                    Dim Index_Colonna As Int32 = 0
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns.Add(CStr(Index_Colonna), CStr(Index_Colonna))
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Columns(Index_Colonna).SortMode = DataGridViewColumnSortMode.NotSortable
                    ' Adds one row per Bp2 breakpoint. As for Bp1, the count must be at least 1.
                    CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows.Add(AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count)

                    ' Example: Bp2Count 5 fills rows 0 to 4 with the headers and texts of
                    ' breakpoints 1 to 5.
                    For Index_Riga As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_Riga - 1).HeaderCell.Value = CStr(Index_Riga)
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_Riga - 1).Cells(0).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2HeaderText(Index_Riga)
                    Next

                    CalibrationLoader.ResetColumnZeroHeaderHeight(controlInt32)
                    AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = 0
                    ' Same font-scaled width as the Bp1 column panel, with 140 at font size 8.
                    AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 140.0F * (CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Font.Size / 8.0F)

                End If

            Else

                ' A zero row height and column width is the closed state. KeyJustPushedInEditor
                ' and the test above both read these two sizes to tell whether a panel is open.
                AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height = 0
                AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width = 0

            End If

        End Sub

        ''' <summary>
        ''' Toggles WordValidFlags. Turning it off clears the strip chart's marker and label once,
        ''' guarded by SymbolClearingStatus. Turning it on clears the last found values so the next
        ''' search starts fresh.
        ''' </summary>
        Public Sub DisabilitaAssiY(ByVal controlInt32 As Int32)

            ' With no object selected, the first branch is skipped even while the flag is True, so
            ' the call lands in the Else branch and the flag stays on.
            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            If CalibrationLoader.WordValidFlags(controlInt32) And Indice_oggetto > 0 Then

                CalibrationLoader.WordValidFlags(controlInt32) = False

                ' The strip-chart cleanup applies only once a 2D chart mode (StripRC above 0) has
                ' been chosen for the object.
                If AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC > 0 Then
                    If Not AppState.GridStates(controlInt32).SymbolClearingStatus Then

                        ' Set before the chart changes, so later calls skip this block. Nothing in
                        ' this routine clears it again.
                        AppState.GridStates(controlInt32).SymbolClearingStatus = True
                        ' Stores "no" in the LastDatoX_Graph slot that ResolveAxisSlot picks for
                        ' this tab and object.
                        AppState.GridStates(controlInt32).LastDatoX_Graph(ChartAnimation.ChannelAnimator.ResolveAxisSlot(controlInt32, Indice_oggetto)) = "no"
                        AppState.CalibEditors(controlInt32).StripGrafico.Labels(0).Text = ""
                        CType(AppState.CalibEditors(controlInt32).StripGrafico.Labels(0), Nevron.Chart.NContentPanel).Visible = False

                        Try
                            ' Reads the first constant line of axis 2. A chart without that axis
                            ' or line throws and lands in the Catch.
                            Dim Linea As Nevron.Chart.NAxisConstLine = AppState.CalibEditors(controlInt32).StripGrafico.Charts(0).Axis(CType(2, Nevron.Chart.StandardAxis)).ConstLines(0)
                            ' Moves the marker to 1000 below AssexGraficoMin. Example: a minimum
                            ' of 0 places it at -1000. A chart without this constant line only
                            ' logs the error.
                            CType(Linea, Nevron.Chart.NValueAxisMarker).Value = AppState.GridStates(controlInt32).AssexGraficoMin - 1000.0
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                        ' Repaints the strip chart so the cleared label and the moved marker show
                        ' at once.
                        AppState.CalibEditors(controlInt32).StripGrafico.Refresh()

                    End If
                End If

                ' Runs after WordValidFlags has already been set False, so it sees the off state.
                CalibrationLoader.HighlightFoundCell(controlInt32, Indice_oggetto)
                ' Keeps BUTTON20's check in step with the flag that was just cleared.
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON20"))

            Else

                CalibrationLoader.WordValidFlags(controlInt32) = True
                ' Slots 1 and 2 of LastDatoX_Grid and both last-found indexes are cleared.
                ' AggiornaVettoreModificato clears the same two slots after an edit.
                AppState.GridStates(controlInt32).LastDatoX_Grid(1) = ""
                AppState.GridStates(controlInt32).LastDatoX_Grid(2) = ""
                AppState.GridStates(controlInt32).LastBp2_trovato = 0
                AppState.GridStates(controlInt32).LastBp1_trovato = 0
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON20"))

            End If

        End Sub

        ''' <summary>
        ''' 2D chart menu commands. They share the re-entry guard with the toolbar, and the guard is
        ''' set only after both early exits.
        ''' </summary>
        Public Sub BottoniMenu2DComandoFunzione(ByVal controlInt32 As Int32, ByVal Name As String)

            ' Filled once, before the Select. Every step case works from this snapshot of the
            ' current cell, not from the cell after its own move.
            Dim index_bp2_selected As Int32
            Dim index_bp1_selected As Int32

            If CalibrationLoader.IsTreeLoaded Then Exit Sub

            Dim Indice_oggetto_corrente As Int32 = AppState.GridStates(controlInt32).indice_oggetto
            ' No object selected: the routine exits before the guard is taken, so there is nothing
            ' to release.
            If Indice_oggetto_corrente = 0 Then Exit Sub

            CalibrationLoader.IsTreeLoaded = True

            ' (Bp2, Bp1) order, 1-based, with 0 on a header line.
            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(index_bp2_selected, index_bp1_selected)

            Select Case Name
                Case "BUTTON15"

                    ' Flips OneCurve for the object, sets BUTTON15's check to the new value, then
                    ' resyncs the 2D chart with it.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).OneCurve Then
                        AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).OneCurve = False
                        ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).MenuStrip2d.Items("BUTTON15"))
                    Else
                        AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).OneCurve = True
                        ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).MenuStrip2d.Items("BUTTON15"))
                    End If

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                Case "BUTTON32"

                    ' BUTTON32 never stays checked. Its check is removed and ColoriGrafico2d runs.
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).MenuStrip2d.Items("BUTTON32"))
                    AppState.CalibEditors(controlInt32).ColoriGrafico2d()

                ' BALH and BALV form a pair. Orientation.Horizontal stacks the grid and chart one
                ' above the other and is stored as "0" under Vertical. Vertical places them side
                ' by side and is stored as "1".
                Case "BALH"

                    ' VectorDisplayHost keeps the choice in memory, and Salva_Settaggi writes the
                    ' same choice under the Editor_2DChart_Alignment key.
                    VectorDisplayHost.Vertical2DAlignment = False

                    VectorDisplayHost.SharedData.Salva_Settaggi(VectorDisplayHost.DeviceManager,
                                MessageBoxer.ColourSectionName,
                                "Editor_2DChart_Alignment",
                                "Vertical", "0", False, False)

                    ' Only the opposite item is unchecked. This routine leaves the clicked item's
                    ' own check as it is.
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).MenuStrip2d.Items("BALV"))
                    AppState.CalibEditors(controlInt32).SplitGridE2D.Orientation = Orientation.Horizontal

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                Case "BALV"

                    ' Vertical layout: the in-memory flag and the stored setting are both set to
                    ' the "1" state.
                    VectorDisplayHost.Vertical2DAlignment = True

                    VectorDisplayHost.SharedData.Salva_Settaggi(VectorDisplayHost.DeviceManager,
                               MessageBoxer.ColourSectionName,
                               "Editor_2DChart_Alignment",
                               "Vertical", "1", False, False)

                    ' The BALH item is unchecked so that only one alignment appears chosen.
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).MenuStrip2d.Items("BALH"))
                    AppState.CalibEditors(controlInt32).SplitGridE2D.Orientation = Orientation.Vertical

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                ' StripRC 1 is set by RigaFuncCode, 2 by ColonnaFuncCode and 3 by
                ' Bp1_P_BPFuncCode. BUTTON18 and BUTTON19 step along Bp1 for StripRC 1 or 2 and
                ' along Bp2 otherwise.
                Case "BUTTON18"

                    ' For StripRC 1 or 2 the step runs along Bp1. The Or evaluates both
                    ' comparisons on the same StripRC value.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 2 Or
                       AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 1 Then

                        ' Stepping stops at breakpoint 1; BUTTON19 stops at Bp1Count.
                        If index_bp1_selected > 1 Then

                            ' Moves the current cell one Bp1 step back and keeps its Bp2 index.
                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                                index_bp2_selected,
                                                                index_bp1_selected - 1)

                            ' The display test reads the index from before the move, held in
                            ' index_bp1_selected.
                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(index_bp1_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(-1)
                            End If
                        End If
                    Else

                        ' Lower edge for Bp2: from Bp2 1 or a header line there is no step back.
                        If index_bp2_selected > 1 Then

                            ' One Bp2 step back, keeping the Bp1 index.
                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                        index_bp2_selected - 1,
                                        index_bp1_selected)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(index_bp2_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(-1)
                            End If

                        End If
                    End If

                    ' Every step case ends by resyncing the 2D chart and refreshing the 3D chart,
                    ' even when the cell was already at the edge and did not move.
                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                    Chart3D.Chart3DModule.RefreshIfValid(controlInt32)

                Case "BUTTON19"

                    If AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 2 Or
                       AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 1 Then

                        ' Upper edge: stepping stops at Bp1Count. Example: Bp1Count 10 with the
                        ' current Bp1 at 10 leaves the cell where it is.
                        If index_bp1_selected < AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).Bp1Count Then

                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                                index_bp2_selected,
                                                                index_bp1_selected + 1)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(index_bp1_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(-1)
                            End If
                        End If

                    Else

                        ' For any StripRC other than 1 or 2 the forward step runs along Bp2,
                        ' bounded by Bp2Count.
                        If index_bp2_selected < AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).Bp2Count Then

                            ' One Bp2 step forward, keeping the Bp1 index.
                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                                index_bp2_selected + 1,
                                                                index_bp1_selected)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(index_bp2_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(-1)
                            End If
                        End If

                    End If

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                    Chart3D.Chart3DModule.RefreshIfValid(controlInt32)

                Case "BUTTON16"

                    ' BUTTON16 and BUTTON17 step along Bp2 only for StripRC 2 and along Bp1
                    ' otherwise, the reverse of BUTTON18 and BUTTON19.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 2 Then

                        ' StripRC 2 steps back along Bp2, stopping at breakpoint 1.
                        If index_bp2_selected > 1 Then

                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                              index_bp2_selected - 1,
                                                              index_bp1_selected)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(index_bp2_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(-1)
                            End If
                        End If
                    Else

                        ' Other StripRC values step back along Bp1, also stopping at breakpoint 1.
                        If index_bp1_selected > 1 Then

                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                              index_bp2_selected,
                                                              index_bp1_selected - 1)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(index_bp1_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(-1)
                            End If
                        End If

                    End If

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                    Chart3D.Chart3DModule.RefreshIfValid(controlInt32)

                Case "BUTTON17"

                    ' Forward counterpart of BUTTON16. StripRC 2 moves along Bp2 up to Bp2Count,
                    ' and other modes move along Bp1 up to Bp1Count.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).StripRC = 2 Then

                        ' Example: Bp2Count 6 with the current Bp2 at 5 moves the cell to 6. A
                        ' second press then stops at the edge.
                        If index_bp2_selected < AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).Bp2Count Then
                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                               index_bp2_selected + 1,
                                                               index_bp1_selected)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsDisplayed(index_bp2_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp2(-1)
                            End If
                        End If

                    Else

                        ' Bp1 forward step for every mode except StripRC 2.
                        If index_bp1_selected < AppState.CalibrationParams(controlInt32, Indice_oggetto_corrente).Bp1Count Then

                            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto_corrente,
                                                               index_bp2_selected,
                                                               index_bp1_selected + 1)

                            If Not (AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsDisplayed(index_bp1_selected)) Then
                                AppState.CalibEditors(controlInt32).Grid_Filter.SetFirstDisplayedBp1(-1)
                            End If
                        End If

                    End If

                    ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                    Chart3D.Chart3DModule.RefreshIfValid(controlInt32)

            End Select

            ' Released after every case, including names that match no Case.
            CalibrationLoader.IsTreeLoaded = False

        End Sub

        ''' <summary>
        ''' Counts visible breakpoints from 1 to Count - 1, leaving out the last one. It returns
        ''' True only when at least two are visible on each axis. Example: Bp1Count 5 checks Bp1
        ''' indexes 1 to 4. Bp2_P_BPFuncCode uses this to allow the 3D view.
        ''' </summary>
        Function CercaBpRiferimentoHeaderGrid(ByVal controlInt32 As Int32, ByVal controlInt32_Indice_oggetto As Int32) As Boolean

            Dim Index_BP_Visible As Int32
            Dim Bp1PresentiSecondoAsse_temp As Int16

            Bp1PresentiSecondoAsse_temp = 0

            ' Example: Bp1Count 3 checks indexes 1 and 2, so both must be visible. Bp1Count 2
            ' checks only index 1, so the count can never exceed 1 and the function returns False.
            For Index_BP_Visible = 1 To AppState.CalibrationParams(controlInt32, controlInt32_Indice_oggetto).Bp1Count - 1
                If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsVisible(Index_BP_Visible) Then
                    Bp1PresentiSecondoAsse_temp += 1
                End If
            Next

            Dim Bp2PresentiSecondoAsse_temp As Int16

            Bp2PresentiSecondoAsse_temp = 0

            ' Same count over the Bp2 axis, also leaving out the last breakpoint.
            For Index_BP_Visible = 1 To AppState.CalibrationParams(controlInt32, controlInt32_Indice_oggetto).Bp2Count - 1
                If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsVisible(Index_BP_Visible) Then
                    Bp2PresentiSecondoAsse_temp += 1
                End If
            Next

            ' Both counts must exceed 1. A single axis with too few visible breakpoints is enough
            ' to refuse the 3D view.
            If Bp1PresentiSecondoAsse_temp > 1 And Bp2PresentiSecondoAsse_temp > 1 Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Leaves the vector view of a tab and returns it to the tree. It confirms pending table
        ''' edits while the object index is still set, hides data views, clears Grid_Filter, and
        ''' refreshes the comparison window's colours. It then sets the object index to 0, resets
        ''' the tree and runs the tree's selection-change code. Escape in KeyJustPushedInEditor
        ''' calls it. With an explicit load request pending, only the search box and a repaint are
        ''' handled.
        ''' </summary>
        Public Sub FiltraInit(ByVal controlInt32 As Int32)

            ' Static, so one guard covers every tab. A call for any tab returns at once while
            ' another call is inside.
            Static UscitaforcedaPostfill As Boolean

            ' A nested call returns here without touching the flag. Only the outer call clears it.
            If UscitaforcedaPostfill Then Exit Sub

            UscitaforcedaPostfill = True

            Dim Indice_oggetto As Int32
            Dim Indice_oggetto_Comparison_window As Int32
            Dim ColoriConfronto As Boolean

            ' With an explicit load request pending, only the search box visibility and a repaint
            ' are done.
            If AppState.GridStates(controlInt32).richiesta_esplicita_di_caricamento Then

                AppState.CalibEditors(controlInt32).VerificaVisiblityRicerca()
                AppState.CalibEditors(controlInt32).Refresh()

                UscitaforcedaPostfill = False

            Else
                ' With the vector flag clear, the only other step is the guard reset below.
                If CalibrationLoader.IsVectorFlagSet(controlInt32) Then

                    ' Leaves the vector editor only when the tree panel is collapsed, which means
                    ' the vector is the view on show.
                    If AppState.CalibEditors(controlInt32).MainSplitContainer1.Panel1Collapsed Then

                        ' Captured before indice_oggetto is cleared further down, because the
                        ' highlight and table-editor calls still need the object.
                        Indice_oggetto = AppState.GridStates(controlInt32).indice_oggetto

                        If CalibrationLoader.IsInBpEditPhase(controlInt32) Then
                            ' During breakpoint editing the toolbar state is applied before menus
                            ' and views are hidden.
                            CalibrationLoader.ApplyToolbarState(controlInt32)
                        End If

                        AppState.CalibEditors(controlInt32).modificamenu_separator.Visible = False
                        AppState.CalibEditors(controlInt32).modificamenu.Visible = False

                        ' HideDataViews runs here and again after ConfirmAndEditTable and
                        ' SetGridEnabled.
                        CalibrationLoader.HideDataViews(controlInt32)

                        If AppState.GridStates(controlInt32).FormLoaded Then
                            If AppState.CalibEditors(controlInt32).GetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON20")) Then
                                CalibrationLoader.HighlightFoundCell(controlInt32, Indice_oggetto)
                            End If
                        End If

                        ' Pending table edits for the object are confirmed while its index is
                        ' still set.
                        CalibrationLoader.ConfirmAndEditTable(AppShell.MainWindowHolder.frmMDI, controlInt32, Indice_oggetto)

                        ' Enables the grid again, then hides the data views a second time.
                        CalibrationLoader.SetGridEnabled(controlInt32, True)
                        CalibrationLoader.HideDataViews(controlInt32)

                        ' Turns the array calibration view off for this tab.
                        CalibrationLoader.SetArrayCalibrationView(controlInt32, False)

                        ' Clears Grid_Filter's content before the object index goes to 0.
                        AppState.CalibEditors(controlInt32).Grid_Filter.ClearAll()

                        AppState.CalibEditors(controlInt32).VerificaVisiblityRicerca()

                        ' A negative finestra_confronto means no comparison window. Otherwise its
                        ' colours are refreshed before this tab's object index is cleared.
                        Indice_oggetto_Comparison_window = AppState.GridStates(controlInt32).finestra_confronto

                        If Not (Indice_oggetto_Comparison_window < 0) Then
                            ' Tests the vector flag of the comparison tab, not of this tab.
                            If CalibrationLoader.IsVectorFlagSet(Indice_oggetto_Comparison_window) Then
                                ' ColoriConfronto is passed with its default value, False.
                                CalibrationLoader.ApplyComparisonColors(Indice_oggetto_Comparison_window, True, ColoriConfronto, False)
                            End If
                        End If

                        ' Object index 0 means no object selected, and most routines in this
                        ' module exit at once on it.
                        AppState.GridStates(controlInt32).indice_oggetto = 0

                        ' Reviews object placement for this tab now that no object is selected.
                        CalibrationTreeBuilder.ReviewObjectPlacement(controlInt32, True, False)

                        AppState.CalibEditors(controlInt32).Refresh()

                        ' The tree is reset, then the tree's selection-change code is run directly
                        ' so the tab reacts to the new tree state.
                        DeviceHelper.ResetTree(AppState.CalibEditors(controlInt32).ElencoGruppiEOggettiTreeDEV)
                        AppState.CalibEditors(controlInt32).ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()

                    End If

                End If

                ' Cleared on this path whether or not the vector flag was set.
                UscitaforcedaPostfill = False

            End If

        End Sub

        ''' <summary>
        ''' Returns False while an explicit load request is pending. It returns True without loading
        ''' when the vector flag is not set, and otherwise returns the result of
        ''' CaricaVettoreSelezionato.
        ''' </summary>
        Public Function EstraiTuttiValoriDelVettore(ByVal INTind_cal_TAB As Int32) As Boolean

            If AppState.GridStates(INTind_cal_TAB).richiesta_esplicita_di_caricamento Then
                Return False
            Else
                ' Comparison colours are refreshed for this tab, then for its comparison tab, then
                ' the reference comparison, all before the descriptors are reloaded.
                CompareLogic.RefreshCompareColors(INTind_cal_TAB, True, False)

                ' -1 in finestra_confronto means no comparison window.
                If Not (AppState.GridStates(INTind_cal_TAB).finestra_confronto = -1) Then
                    CompareLogic.RefreshCompareColors(AppState.GridStates(INTind_cal_TAB).finestra_confronto, True, False)
                End If

                CompareLogic.RefreshReferenceCompare(INTind_cal_TAB, True)

                ' Reloads the node descriptors starting from the tree's first root node.
                MemoryBlockReader.LoadNodeDescriptors(INTind_cal_TAB, AppState.CalibEditors(INTind_cal_TAB).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)

                If CalibrationLoader.IsVectorFlagSet(INTind_cal_TAB) Then
                    Return CaricaVettoreSelezionato(INTind_cal_TAB)
                Else
                    Return True
                End If

            End If

        End Function

#Region "-----------------------> Text box di edit TEXT Change"

        ''' <summary>
        ''' Keeps the 3D chart's cursor in step with the grid. It is skipped during cell-enter
        ''' handling, before the form is loaded, or when the current cell is the (0, 0) corner.
        ''' </summary>
        Public Sub Props_Grid_ValueChanged(ByVal controlInt32 As Int32, ByRef controlInt32_object As DalmeTra.CalibC)

            Dim Indice_oggetto As Integer = AppState.GridStates(controlInt32).indice_oggetto

            If Indice_oggetto = 0 Then Exit Sub
            If AppState.GridStates(controlInt32).Dentro_Grid_EnterCell Then Exit Sub
            If AppState.GridStates(controlInt32).FormLoaded = False Then Exit Sub

            ' Runs before the corner check, so the filter selection is refreshed even when the (0,
            ' 0) cell is current.
            CalibrationLoader.RefreshFilterSelection(controlInt32)

            Dim Grid_BP2_Base1_Coord As Int32
            Dim Grid_BP1_Base1_Coord As Int32

            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(Grid_BP2_Base1_Coord, Grid_BP1_Base1_Coord)

            If Grid_BP2_Base1_Coord = 0 And Grid_BP1_Base1_Coord = 0 Then Exit Sub

            ' Indexes are taken relative to the first visible breakpoint. Example: current Bp1 7
            ' with first visible 3 gives x index 4.
            AppState.CalibEditors(controlInt32).extern_current_x_index = Grid_BP1_Base1_Coord - CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto)
            ' Same offset for Bp2. Example: current Bp2 2 with first visible Bp2 2 gives z index
            ' 0.
            AppState.CalibEditors(controlInt32).extern_current_z_index = Grid_BP2_Base1_Coord - CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto)

            ' Repaints the 3D chart with the new cursor indexes.
            AppState.CalibEditors(controlInt32).Chart3d.Refresh()

            ' Correction values are updated only for a single-cell selection.
            If AppState.CalibEditors(controlInt32).Grid_Filter.GetOnlyOneSelected() Then
                CalibrationLoader.UpdateCorrectionValues(controlInt32)
            End If

        End Sub

#End Region

        ''' <summary>
        ''' Handles Enter on the grid. Outside breakpoint editing, it first moves a current cell
        ''' that lies before the first visible breakpoint onto it.
        ''' </summary>
        Public Sub TastoPremutoEditor(ByVal Chiave As Keys, ByVal controlInt32 As Int32)

            Dim Index_Original_Oggetto As Int32

            Index_Original_Oggetto = AppState.GridStates(controlInt32).indice_oggetto

            ' No object selected means there is nothing to edit, and focus is not moved either.
            If Index_Original_Oggetto = 0 Then Return

            Dim Index_BP2_current_Base1 As Int32
            Dim Index_BP1_current_Base1 As Int32

            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(Index_BP2_current_Base1, Index_BP1_current_Base1)

            ' On the corner cell (0, 0) the routine ends before the focus reset at the bottom.
            If Index_BP2_current_Base1 = 0 And Index_BP1_current_Base1 = 0 Then Exit Sub

            If Not CalibrationLoader.IsInBpEditPhase(controlInt32) Then

                ' Example: first visible Bp2 3 with the current Bp2 at 1 moves the cell to Bp2 3
                ' and keeps its Bp1.
                If Index_BP2_current_Base1 < CalibrationLoader.GetFirstBp2Visible(controlInt32, Index_Original_Oggetto) Then
                    AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Index_Original_Oggetto, CalibrationLoader.GetFirstBp2Visible(controlInt32, Index_Original_Oggetto), Index_BP1_current_Base1)
                End If

                ' The same correction for Bp1, against the first visible Bp1.
                If Index_BP1_current_Base1 < CalibrationLoader.GetFirstBp1Visible(controlInt32, Index_Original_Oggetto) Then
                    AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Index_Original_Oggetto, Index_BP2_current_Base1, CalibrationLoader.GetFirstBp1Visible(controlInt32, Index_Original_Oggetto))
                End If
            End If

            ' Enter edits the grid only when none of the three value boxes has focus. A focused
            ' box handles its own Enter.
            If Not AppState.CalibEditors(controlInt32).Valore_input_diretto.Focused And
               Not AppState.CalibEditors(controlInt32).correzione_assoluta_valore.Focused And
               Not AppState.CalibEditors(controlInt32).correzione_percentuale_valore.Focused Then

                ' Only Enter is handled. Any other key reaches just the focus reset.
                Select Case Chiave

                    Case Keys.Enter

                        Dim Index_Bp2 As Int32
                        Dim Index_Bp1 As Int32
                        Dim off_min_bp1 As Double
                        Dim off_max_bp1 As Double
                        Dim off_min_bp2 As Double
                        Dim off_max_bp2 As Double
                        Dim Min_Edit As Double
                        Dim Max_Edit As Double
                        Dim Valore_Primo_Selezionato As Double
                        Dim Valore_Ultimo_Selezionato As Double

                        Dim NoBpValueChangeForNow As OggettoDescrittoreClass = Nothing
                        Dim VarName As String = ""
                        Dim VarFormat As String = ""
                        Dim VarUnita As String = ""
                        Dim VarGridBp_indexes_selezionati As New List(Of GridBPsIndexes)

                        Dim Prima_stringa_Bp1 As String = ""
                        Dim Seconda_stringa_Bp1 As String = ""
                        Dim Terza_stringa_Bp1 As String = ""
                        Dim PrimoDato_Bp1() As Double
                        ReDim PrimoDato_Bp1(-1)
                        Dim Prima_stringa_Bp2 As String = ""
                        Dim Seconda_stringa_Bp2 As String = ""
                        Dim Terza_stringa_Bp2 As String = ""
                        Dim SecondoDato_Bp2() As Double
                        ReDim SecondoDato_Bp2(-1)

                        ' Same edit sequence as the toolbar paths in
                        ' BottoniToolBarComandoFunzione, but this routine does not check or take
                        ' the IsTreeLoaded guard.
                        MemorizzaSelezioneCorrente(controlInt32)

                        ' Works on the grid's current cell, which the corrections above may have
                        ' moved.
                        If EstraiDatiSelezione(controlInt32, Index_Original_Oggetto, NoBpValueChangeForNow, -1, -1, Index_Bp2, Index_Bp1,
                                               off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                               VarName, VarFormat, VarUnita, VarGridBp_indexes_selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                               Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                               Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2) Then

                            ' Blocks PrimoValoreDel while the Enter edit runs.
                            AppState.GridStates(controlInt32).selchange_proibito = True

                            ' One online-state read shared by the setup and the read-back.
                            Dim bool_varCHANGE As Boolean = AppState.GetOnlineState(controlInt32)

                            ' Same DataManager setup as the toolbar edits, with this tab's object
                            ' and first visible breakpoints.
                            VectorDisplayHost.DataManager.InizializzaDati(controlInt32,
                                   AppState.GridStates(controlInt32).Base,
                                   AppState.GridStates(controlInt32).StepChangedBufferInfo,
                                   AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj,
                                   AppState.CalibEditors(controlInt32).CalibECTDevicesXMLClassObj,
                                   AppState.CalibEditors(controlInt32),
                                   NoBpValueChangeForNow,
                                   VectorDisplayHost.MessagesTable,
                                   VectorDisplayHost.LanguageId,
                                   AppState.AppTitle,
                                   AppState.SessionData,
                                   VectorDisplayHost.VectorDisplayService,
                                   AppState.ModifiedBuffer,
                                   bool_varCHANGE,
                                   AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(controlInt32).Base.Devicename).LSBMSB,
                                   CalibrationLoader.ByteOffsetLow,
                                   CalibrationLoader.ByteOffsetHigh,
                                   CalibrationLoader.GetFirstBp2Visible(controlInt32, Index_Original_Oggetto),
                                   CalibrationLoader.GetFirstBp1Visible(controlInt32, Index_Original_Oggetto),
                                   NoBpValueChangeForNow.Bp2Count,
                                   NoBpValueChangeForNow.Bp1Count,
                                   AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente,
                                   CalibrationLoader.ByteOffsetSetup,
                                   AppState.GridStates(controlInt32).SessionDataLocalCopy)

                            ' Mode 7 is passed for Enter. The rest matches the toolbar edit paths.
                            If VectorDisplayHost.DataManager.Grid_key_filter(AppShell.MainWindowHolder.frmMDI, AppState.GridStates(controlInt32).BPsInFaseEditazione, 7,
                                   Index_Bp2, Index_Bp1, off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, Min_Edit, Max_Edit,
                                   VarName, VarFormat, VarUnita, VarGridBp_indexes_selezionati, Valore_Primo_Selezionato, Valore_Ultimo_Selezionato,
                                   Prima_stringa_Bp1, Seconda_stringa_Bp1, Terza_stringa_Bp1, PrimoDato_Bp1,
                                   Prima_stringa_Bp2, Seconda_stringa_Bp2, Terza_stringa_Bp2, SecondoDato_Bp2,
                                   AppState.CalibEditors(controlInt32).correzione_assoluta_valore,
                                   AppState.CalibEditors(controlInt32).correzione_percentuale_valore,
                                   AppState.CalibEditors(controlInt32).Valore_input_diretto) Then

                                ' The read-back happens only when Grid_key_filter accepted the
                                ' edit.
                                VectorDisplayHost.DataManager.RecuperaDatiModificati(VectorDisplayHost.VectorDisplayService, AppState.ModifiedBuffer, bool_varCHANGE, AppState.GridStates(controlInt32).StepChangedBufferInfo)

                                ' Records the object as last modified, reloads it and restores the
                                ' saved selection.
                                AggiornaVettoreModificato(controlInt32, Index_Original_Oggetto, True)

                            End If
                            ' Cleared after the edit attempt, whatever Grid_key_filter returned.
                            AppState.GridStates(controlInt32).selchange_proibito = False

                        End If

                End Select

            End If

            ' Focus always returns to the grid. A failure to set it is ignored.
            Try
                ' Makes Grid_New the editor's active control.
                AppState.CalibEditors(controlInt32).ActiveControl = AppState.CalibEditors(controlInt32).Grid_New
            Catch
            End Try

        End Sub

        ''' <summary>
        ''' Fills every ByRef output for an edit of the current selection. Returns False, leaving
        ''' later outputs untouched, when the table is read-only, no object is selected, the BP-edit
        ''' slot rule rejects the cell, the descriptor type is not 1 or 2, or the computed range is
        ''' all zero. Valori_Bp1 and Valori_Bp2 are resized only for a contiguous selection and
        ''' otherwise keep what the caller passed.
        ''' </summary>
        Function EstraiDatiSelezione(ByVal controlInt32_tabindex As Int32,
                            ByVal Indice_Oggetto_Corrente As Int32,
                            ByRef Oggetto_Corrente As OggettoDescrittoreClass,
                            ByVal Indice_Base1_forcing_Bp2 As Int32,
                            ByVal Indice_Base1_forcing_Bp1 As Int32,
                            ByRef Index_Bp2_Base1 As Int32,
                            ByRef Index_Bp1_Base1 As Int32,
                            ByRef off_min_bp1 As Double,
                            ByRef off_max_bp1 As Double,
                            ByRef off_min_bp2 As Double,
                            ByRef off_max_bp2 As Double,
                            ByRef min_Descritt As Double,
                            ByRef max_Descritt As Double,
                            ByRef VarName_Descritt As String,
                            ByRef Format_Descritt As String,
                            ByRef Unita_Descritt As String,
                            ByRef VarGridBp_indexes_selezionati As List(Of GridBPsIndexes),
                            ByRef Valore_Primo_Selezionato As Double,
                            ByRef Valore_Ultimo_Selezionato As Double,
                            ByRef Prima_stringa_Bp1 As String,
                            ByRef Seconda_stringa_Bp1 As String,
                            ByRef Terza_stringa_Bp1 As String,
                            ByRef Valori_Bp1() As Double,
                            ByRef Prima_stringa_Bp2 As String,
                            ByRef Seconda_stringa_Bp2 As String,
                            ByRef Terza_stringa_Bp2 As String,
                            ByRef Valori_Bp2() As Double) As Boolean

            ' Range results of MinMaxIngCalcolato. They are used only for the all-zero check.
            Dim QBit_calc As ULong
            Dim Mask_calc As ULong
            Dim Min_calc As Double
            Dim Max_calc As Double

            ' Both checks run before Oggetto_Corrente is assigned, so on these returns it keeps
            ' whatever the caller passed.
            If AppState.GridStates(controlInt32_tabindex).Base.ReadOnlyFlag Then Return False
            If Indice_Oggetto_Corrente = 0 Then Return False

            ' Assigned before the later checks that can fail, so a caller sees the descriptor even
            ' when a later check returns False.
            Oggetto_Corrente = AppState.CalibrationParams(controlInt32_tabindex, Indice_Oggetto_Corrente)

            ' Only the Bp2 forcing value is tested. A caller that forces must pass both indexes,
            ' because the Bp1 value is taken as given. Passing -1 for both uses the grid's current
            ' cell.
            If Indice_Base1_forcing_Bp2 > -1 Then
                Index_Bp2_Base1 = Indice_Base1_forcing_Bp2
                Index_Bp1_Base1 = Indice_Base1_forcing_Bp1
            Else
                ' No forcing: the working cell is the grid's current cell, in (Bp2, Bp1) order.
                AppState.CalibEditors(controlInt32_tabindex).Grid_Filter.GetCurrentCellBPsIndexes(Index_Bp2_Base1, Index_Bp1_Base1)
            End If

            ' Fills the ByRef selection list that the caller later hands to Grid_key_filter.
            AppState.CalibEditors(controlInt32_tabindex).Grid_Filter.GetSelectedCells(VarGridBp_indexes_selezionati)

            Dim IndexSelectionBufferedState As Int32

            ' If the current cell is part of the selection it is kept. Otherwise the first cell in
            ' the order GetSelectedCells returns is used, before RiordinaSelezione reorders the
            ' list below.
            If VarGridBp_indexes_selezionati.Count > 0 Then

                Dim selection_is_escape_corrent As Boolean = False

                ' Example, in (Bp2, Bp1) order: current cell (2, 5) with selection (2, 4), (2, 5)
                ' keeps (2, 5). With selection (3, 1), (3, 2) the working cell becomes (3, 1), the
                ' first item listed.
                For Each dato As GridBPsIndexes In VarGridBp_indexes_selezionati
                    If dato.Bp1Index_Base1 = Index_Bp1_Base1 And dato.Bp2Index_Base1 = Index_Bp2_Base1 Then
                        selection_is_escape_corrent = True
                        Exit For
                    End If
                Next

                If Not selection_is_escape_corrent Then
                    If VarGridBp_indexes_selezionati.Count > 0 Then
                        Index_Bp1_Base1 = VarGridBp_indexes_selezionati(0).Bp1Index_Base1
                        Index_Bp2_Base1 = VarGridBp_indexes_selezionati(0).Bp2Index_Base1
                    End If
                End If

            End If

            ' The descriptor row (riga) for the chosen cell. Its ParaDes1 to ParaDes4, limits,
            ' name, format and unit are copied to the ByRef outputs.
            IndexSelectionBufferedState = CalibrationLoader.ResolveValueSlot(controlInt32_tabindex, Indice_Oggetto_Corrente, Index_Bp2_Base1, Index_Bp1_Base1)

            ' During breakpoint editing, a cell whose ResolveValueSlot result is 2 gives no edit
            ' data. The caller then skips the whole edit.
            If CalibrationLoader.IsInBpEditPhase(controlInt32_tabindex) Then
                ' Only slot 2 is rejected. Any other slot goes on even during breakpoint editing.
                If IndexSelectionBufferedState = 2 Then
                    Return False
                End If
            End If

            With Oggetto_Corrente

                ' Only tipondim 1 and 2 can be edited here. Any other descriptor type returns
                ' False before any output is filled.
                Select Case .tipondim
                    Case 1, 2
                    Case Else
                        Return False
                End Select

                ' ParaDes1 to ParaDes4 of the resolved row become the four off_ outputs, in that
                ' order.
                off_min_bp1 = .riga(IndexSelectionBufferedState).ParaDes1
                off_max_bp1 = .riga(IndexSelectionBufferedState).ParaDes2
                off_min_bp2 = .riga(IndexSelectionBufferedState).ParaDes3
                off_max_bp2 = .riga(IndexSelectionBufferedState).ParaDes4

                ' Edit limits, name, format and unit also come from the resolved row.
                min_Descritt = .riga(IndexSelectionBufferedState).MinEdit
                max_Descritt = .riga(IndexSelectionBufferedState).MaxEdit
                VarName_Descritt = .riga(IndexSelectionBufferedState).VarName
                Format_Descritt = .riga(IndexSelectionBufferedState).Format
                Unita_Descritt = .riga(IndexSelectionBufferedState).Unita

                ' Takes the four ParaDes values, the byte width per value, QBit, and the signed
                ' and float flags. Min_calc, Max_calc, QBit_calc and Mask_calc are read after the
                ' call.
                MinMaxIngCalcolato(off_min_bp1, off_max_bp1, off_min_bp2, off_max_bp2, .BytesSingolaVar, .lunghezza_in_bytes.QBit, .Signed, .FloatValue, Min_calc, Max_calc, QBit_calc, Mask_calc)

                ' MinMaxIngCalcolato returning zero for min, max, QBit and mask is treated as an
                ' unusable range, and nothing is edited.
                If Min_calc = 0 And Max_calc = 0 And QBit_calc = 0 And Mask_calc = 0 Then Return False

            End With

            ' Set by RiordinaSelezione. While it is False, the breakpoint strings and arrays keep
            ' what the caller passed.
            Dim Selezione_Contiguo_selezionato As Boolean = False

            ' Reorders the selection so that items 0 and Count - 1 below are its first and last
            ' cells. It also reports whether the selection is contiguous. The breakpoint lists are
            ' built only for a contiguous selection.
            VectorDisplayHost.DataManager.RiordinaSelezione(VarGridBp_indexes_selezionati, Selezione_Contiguo_selezionato)

            ' An empty selection skips all value conversion, leaving Valore_Primo_Selezionato and
            ' Valore_Ultimo_Selezionato as passed, and the function still returns True.
            If VarGridBp_indexes_selezionati.Count > 0 Then

                With Oggetto_Corrente

                    Dim dati_byte_Griglia_singolo As Byte
                    Dim dati_Griglia As ULong

                    ' After RiordinaSelezione, item 0 is the first cell and the last item the last
                    ' cell. These four indexes bound the breakpoint loops below.
                    Dim Index_Bp2_is_Selected As Int32 = VarGridBp_indexes_selezionati(0).Bp2Index_Base1
                    Dim Index_Bp1_is_Selected As Int32 = VarGridBp_indexes_selezionati(0).Bp1Index_Base1
                    Dim Last_Bp2_is_Selected As Int32 = VarGridBp_indexes_selezionati(VarGridBp_indexes_selezionati.Count - 1).Bp2Index_Base1
                    Dim Last_Bp1_is_Selected As Int32 = VarGridBp_indexes_selezionati(VarGridBp_indexes_selezionati.Count - 1).Bp1Index_Base1

                    ' The first and last selected values are converted with descriptor row 3 when
                    ' AsseCondiviso is set, otherwise row 2. This is not the row resolved for the
                    ' current cell above.
                    Dim INDEX_TO_ASSUME_FOR_BP2 As Int32 = 2
                    If Oggetto_Corrente.AsseCondiviso Then
                        INDEX_TO_ASSUME_FOR_BP2 = 3
                    Else
                        INDEX_TO_ASSUME_FOR_BP2 = 2
                    End If

                    ' The four parameters of the chosen row feed every Bintoing_X call for the
                    ' first and last selected values.
                    Dim off_min_bp1_controparte As Double = .riga(INDEX_TO_ASSUME_FOR_BP2).ParaDes1
                    Dim off_max_bp1_controparte As Double = .riga(INDEX_TO_ASSUME_FOR_BP2).ParaDes2
                    Dim off_min_bp2_controparte As Double = .riga(INDEX_TO_ASSUME_FOR_BP2).ParaDes3
                    Dim off_max_bp2_controparte As Double = .riga(INDEX_TO_ASSUME_FOR_BP2).ParaDes4

                    ' A one-byte value is converted through Byte. Any other width is masked to its
                    ' low 32 bits first.
                    If .BytesSingolaVar = 1 Then
                        ' CByte throws OverflowException for values outside 0 to 255, and CULng
                        ' throws for negative values. The displayed value must already fit the
                        ' width chosen by BytesSingolaVar.
                        dati_byte_Griglia_singolo = CByte(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Index_Bp2_is_Selected, Index_Bp1_is_Selected))
                        Valore_Primo_Selezionato = Bintoing_X(dati_byte_Griglia_singolo, off_min_bp1_controparte, off_max_bp1_controparte, off_min_bp2_controparte, off_max_bp2_controparte, .BytesSingolaVar, .Signed)
                    Else
                        ' And &HFFFFFFFFL keeps the low 32 bits before CULng. Example: an integer
                        ' displayed value of -1 becomes 4294967295.
                        dati_Griglia = CULng(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Index_Bp2_is_Selected, Index_Bp1_is_Selected) And &HFFFFFFFFL)
                        Valore_Primo_Selezionato = Bintoing_X(dati_Griglia, off_min_bp1_controparte, off_max_bp1_controparte, off_min_bp2_controparte, off_max_bp2_controparte, .BytesSingolaVar, .Signed)
                    End If

                    ' Last selected cell, with the same width rule and the same descriptor row as
                    ' the first.
                    If .BytesSingolaVar = 1 Then
                        dati_byte_Griglia_singolo = CByte(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Last_Bp2_is_Selected, Last_Bp1_is_Selected))
                        Valore_Ultimo_Selezionato = Bintoing_X(dati_byte_Griglia_singolo, off_min_bp1_controparte, off_max_bp1_controparte, off_min_bp2_controparte, off_max_bp2_controparte, .BytesSingolaVar, .Signed)
                    Else
                        dati_Griglia = CULng(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Last_Bp2_is_Selected, Last_Bp1_is_Selected) And &HFFFFFFFFL)
                        Valore_Ultimo_Selezionato = Bintoing_X(dati_Griglia, off_min_bp1_controparte, off_max_bp1_controparte, off_min_bp2_controparte, off_max_bp2_controparte, .BytesSingolaVar, .Signed)
                    End If

                    If Selezione_Contiguo_selezionato Then

                        ' With a shared axis or virtual breakpoints, breakpoint values are
                        ' replaced by 1-based positions within the selection, formatted "#0".
                        If Oggetto_Corrente.AsseCondiviso Or Oggetto_Corrente.BpVirtuali Then

                            ' Format "#0" shows whole numbers, and both name strings are set to
                            ' "#".
                            Terza_stringa_Bp1 = "#0"
                            Prima_stringa_Bp1 = "#"
                            Seconda_stringa_Bp1 = "#"

                            ' ReDim takes the upper bound, so the array has |last - first| + 1
                            ' elements. Example: Bp1 3 to 6 gives ReDim(3), four elements holding
                            ' 1, 2, 3, 4.
                            ReDim Valori_Bp1(Math.Abs(Last_Bp1_is_Selected - Index_Bp1_is_Selected))

                            For Selezzionati_Needed_Indx As Int32 = Index_Bp1_is_Selected To Last_Bp1_is_Selected
                                Valori_Bp1(Selezzionati_Needed_Indx - Index_Bp1_is_Selected) = Selezzionati_Needed_Indx -
                                                                                              Index_Bp1_is_Selected + 1
                            Next

                            ' Only tipondim 2 has a Bp2 axis. For tipondim 1 the Bp2 outputs keep
                            ' what the caller passed.
                            If Oggetto_Corrente.tipondim = 2 Then

                                Terza_stringa_Bp2 = "#0"
                                Prima_stringa_Bp2 = "#"
                                Seconda_stringa_Bp2 = "#"

                                ' Same position numbering for Bp2. Example: Bp2 2 to 4 gives three
                                ' elements holding 1, 2 and 3.
                                ReDim Valori_Bp2(Math.Abs(Last_Bp2_is_Selected - Index_Bp2_is_Selected))

                                For Selezzionati_Needed_Indx As Int32 = Index_Bp2_is_Selected To Last_Bp2_is_Selected
                                    Valori_Bp2(Selezzionati_Needed_Indx - Index_Bp2_is_Selected) = Selezzionati_Needed_Indx -
                                                                                                  Index_Bp2_is_Selected + 1
                                Next

                            End If

                        Else

                            ' Bp1 breakpoints are read from the Bp2 = 0 line of the displayed
                            ' array. Each is converted with the descriptor row resolved for cell
                            ' (0, first selected Bp1), not with the cell's own row.
                            Dim Index_Col_0_is_Selected As Int32 = CalibrationLoader.ResolveValueSlot(controlInt32_tabindex, Indice_Oggetto_Corrente, 0, Index_Bp1_is_Selected)

                            ' These limits come from the row resolved for (0, first selected Bp1)
                            ' and apply to every Bp1 breakpoint in the loop.
                            Dim off_min_bp1_CELLA_CONTIGUA_AL_VETTORE As Double = .riga(Index_Col_0_is_Selected).ParaDes1
                            Dim off_max_bp1_CELLA_CONTIGUA_AL_VETTORE As Double = .riga(Index_Col_0_is_Selected).ParaDes2
                            Dim off_min_bp2_CELLA_CONTIGUA_AL_VETTORE As Double = .riga(Index_Col_0_is_Selected).ParaDes3
                            Dim off_max_bp2_CELLA_CONTIGUA_AL_VETTORE As Double = .riga(Index_Col_0_is_Selected).ParaDes4

                            ' That row's format and name label the Bp1 axis, and the first and
                            ' second strings both get its VarName.
                            Terza_stringa_Bp1 = .riga(Index_Col_0_is_Selected).Format

                            Prima_stringa_Bp1 = Oggetto_Corrente.riga(Index_Col_0_is_Selected).VarName
                            Seconda_stringa_Bp1 = Oggetto_Corrente.riga(Index_Col_0_is_Selected).VarName

                            ' One element per selected Bp1 position, using the same size rule as
                            ' the positional branch.
                            ReDim Valori_Bp1(Math.Abs(Last_Bp1_is_Selected - Index_Bp1_is_Selected))

                            For Selezzionati_Needed_Indx As Int32 = Index_Bp1_is_Selected To Last_Bp1_is_Selected
                                ' valore_passo_deb has no initializer inside the loop, so VB keeps
                                ' its value from the previous iteration. If the header read below
                                ' throws, the previous breakpoint's value is stored again, or 0 on
                                ' the first pass.
                                Dim valore_passo_deb As Double

                                ' For equispaced tables or arrays with shared axes, the breakpoint
                                ' is parsed from the grid header text instead of being converted
                                ' from the displayed array.
                                If .Equispaziato Or .ArrayConAssiCondivisi Then

                                    Try
                                        ' Val reads only the leading number and always uses a
                                        ' period as the decimal separator, whatever the culture.
                                        ' It gives 0 for text that does not start with a number.
                                        ' Examples: "2.5 bar" gives 2.5 and "1,5" gives 1.
                                        valore_passo_deb = Val(AppState.CalibEditors(controlInt32_tabindex).Grid_Filter.GetBp1HeaderText(Selezzionati_Needed_Indx))
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                    End Try

                                Else

                                    If .BytesSingolaVar = 1 Then

                                        ' Bp2 index 0 addresses the header line, which holds the
                                        ' Bp1 breakpoint values.
                                        dati_byte_Griglia_singolo = CByte(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, 0, Selezzionati_Needed_Indx))
                                        valore_passo_deb = Bintoing_X(dati_byte_Griglia_singolo,
                                                       off_min_bp1_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_max_bp1_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_min_bp2_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_max_bp2_CELLA_CONTIGUA_AL_VETTORE,
                                                       .BytesSingolaVar,
                                                       .Signed)
                                    Else

                                        ' Wider values are masked to 32 bits, the same as for the
                                        ' selected cells.
                                        dati_Griglia = CULng(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, 0, Selezzionati_Needed_Indx) And &HFFFFFFFFL)
                                        valore_passo_deb = Bintoing_X(dati_Griglia,
                                                       off_min_bp1_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_max_bp1_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_min_bp2_CELLA_CONTIGUA_AL_VETTORE,
                                                       off_max_bp2_CELLA_CONTIGUA_AL_VETTORE,
                                                       .BytesSingolaVar,
                                                       .Signed)

                                    End If

                                End If

                                ' Example: first selected Bp1 4 stores breakpoint 4 in element 0
                                ' and breakpoint 6 in element 2.
                                Valori_Bp1(Selezzionati_Needed_Indx - Index_Bp1_is_Selected) = valore_passo_deb

                            Next

                            If Oggetto_Corrente.tipondim = 2 Then

                                ' Bp2 breakpoints mirror the Bp1 case, read from the Bp1 = 0
                                ' column with the row resolved for cell (first selected Bp2, 0).
                                Dim Index_Riga_0_is_Selected As Int32 = CalibrationLoader.ResolveValueSlot(controlInt32_tabindex, Indice_Oggetto_Corrente, Index_Bp2_is_Selected, 0)

                                ' Limits from the (first selected Bp2, 0) row serve every Bp2
                                ' breakpoint in the loop.
                                Dim off_min_bp1_riga_zero As Double = .riga(Index_Riga_0_is_Selected).ParaDes1
                                Dim off_max_bp1_riga_zero As Double = .riga(Index_Riga_0_is_Selected).ParaDes2
                                Dim off_min_bp2_riga_zero As Double = .riga(Index_Riga_0_is_Selected).ParaDes3
                                Dim off_max_bp2_riga_zero As Double = .riga(Index_Riga_0_is_Selected).ParaDes4

                                ' That row's format and VarName label the Bp2 axis.
                                Terza_stringa_Bp2 = .riga(Index_Riga_0_is_Selected).Format

                                Prima_stringa_Bp2 = Oggetto_Corrente.riga(Index_Riga_0_is_Selected).VarName
                                Seconda_stringa_Bp2 = Oggetto_Corrente.riga(Index_Riga_0_is_Selected).VarName

                                ReDim Valori_Bp2(Math.Abs(Last_Bp2_is_Selected - Index_Bp2_is_Selected))

                                For Selezzionati_Needed_Indx As Int32 = Index_Bp2_is_Selected To Last_Bp2_is_Selected
                                    ' Same carry-over as in the Bp1 loop: with no initializer, a
                                    ' failed header read keeps the value from the previous pass.
                                    Dim valore_passo_deb As Double

                                    If .Equispaziato Or .ArrayConAssiCondivisi Then
                                        Try
                                            ' Val reads only the leading number of the Bp2 header
                                            ' text, as in the Bp1 loop.
                                            valore_passo_deb = Val(AppState.CalibEditors(controlInt32_tabindex).Grid_Filter.GetBp2HeaderText(Selezzionati_Needed_Indx))
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                        End Try

                                    Else

                                        If .BytesSingolaVar = 1 Then
                                            ' Bp1 index 0 addresses the column that holds the Bp2
                                            ' breakpoint values.
                                            dati_byte_Griglia_singolo = CByte(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Selezzionati_Needed_Indx, 0))
                                            valore_passo_deb = Bintoing_X(dati_byte_Griglia_singolo,
                                                                          off_min_bp1_riga_zero,
                                                                          off_max_bp1_riga_zero,
                                                                          off_min_bp2_riga_zero,
                                                                          off_max_bp2_riga_zero,
                                                                          .BytesSingolaVar,
                                                                          .Signed)
                                        Else

                                            dati_Griglia = CULng(VectorDisplayHost.VectorDisplayService.vettore_visualizzato(controlInt32_tabindex, Selezzionati_Needed_Indx, 0) And &HFFFFFFFFL)
                                            valore_passo_deb = Bintoing_X(dati_Griglia,
                                                                          off_min_bp1_riga_zero,
                                                                          off_max_bp1_riga_zero,
                                                                          off_min_bp2_riga_zero,
                                                                          off_max_bp2_riga_zero,
                                                                          .BytesSingolaVar,
                                                                          .Signed)
                                        End If

                                    End If

                                    If .AsseCondiviso Then
                                        Valori_Bp2(Selezzionati_Needed_Indx - Index_Bp2_is_Selected) = Index_Bp2_is_Selected
                                    Else
                                        Valori_Bp2(Selezzionati_Needed_Indx - Index_Bp2_is_Selected) = valore_passo_deb
                                    End If

                                Next
                            End If
                        End If
                    End If

                End With

            End If

            ' Also reached for an empty selection. True means every descriptor output above has
            ' been filled.
            Return True

        End Function

        ''' <summary>
        ''' Reacts to a change of the grid selection on the tab. It ends an in-progress cell edit,
        ''' sets BUTTON03's visibility and enabled state from the selection, and refreshes the
        ''' filter selection and correction values. It does nothing when no object is selected,
        ''' while selchange_proibito is set, or while the vector flag is clear.
        ''' </summary>
        Public Sub PrimoValoreDel(ByVal controlInt32 As Int32, ByVal controlInt32_object As DalmeTra.CalibC)

            Dim Index_Original_Oggetto As Int32
            Index_Original_Oggetto = AppState.GridStates(controlInt32).indice_oggetto
            If Index_Original_Oggetto = 0 Then Return

            ' Set while a value edit is in progress, so selection changes caused by that edit are
            ' ignored.
            If AppState.GridStates(controlInt32).selchange_proibito Then Exit Sub
            ' Selection changes matter only while the vector flag is set.
            If Not CalibrationLoader.IsVectorFlagSet(controlInt32) Then Exit Sub

            ' The current cell's ReadOnly is set True and then False, so the cell ends writable.
            ' The pair runs only while the cell is in edit mode.
            If AppState.CalibEditors(controlInt32).Grid_Filter.IsCurrentCellInEditMode() Then

                AppState.CalibEditors(controlInt32).Grid_Filter.CurrentCell_ReadOnly = True
                AppState.CalibEditors(controlInt32).Grid_Filter.CurrentCell_ReadOnly = False

                ' The toolbar is enabled again whenever a cell was in edit mode at this point.
                AppState.CalibEditors(controlInt32).ToolStripVettore.Enabled = True

            End If

            ' BUTTON03's state changes only outside breakpoint editing.
            If Not AppState.GridStates(controlInt32).BPsInFaseEditazione Then

                Dim One_Selected As Boolean = False

                ' One_Selected receives RiordinaSelezione's second result, the same value
                ' EstraiDatiSelezione calls Selezione_Contiguo_selezionato. With a single selected
                ' cell it stays False, so BUTTON03 is disabled then.
                If Not AppState.CalibEditors(controlInt32).Grid_Filter.GetOnlyOneSelected() Then
                    Dim selectedOriginalStateCells As New List(Of GridBPsIndexes)
                    ' Fills a local list that is used only to work out contiguity, so the grid's
                    ' selection is left as it is.
                    AppState.CalibEditors(controlInt32).Grid_Filter.GetSelectedCells(selectedOriginalStateCells)

                    VectorDisplayHost.DataManager.RiordinaSelezione(selectedOriginalStateCells, One_Selected)
                Else
                    One_Selected = False
                End If

                ' BUTTON03 is shown unless the table is read-only. It is enabled only for a
                ' multi-cell contiguous selection.
                AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON03"), Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag)

                AppState.CalibEditors(controlInt32).SetToolbarItemEnable(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON03"), One_Selected)

            End If

            ' Runs on every path past the early exits, inside or outside breakpoint editing.
            CalibrationLoader.RefreshFilterSelection(controlInt32)

            CalibrationLoader.UpdateCorrectionValues(controlInt32)

        End Sub

        ''' <summary>
        ''' Returns -1 when no tree node is selected or its DataKey is not a NodeTag.
        ''' </summary>
        Function GetSelectedNodeIndex(ByVal controlInt32_object As DalmeTra.CalibC) As Int32

            ' The default return is set before the Try, so a failed cast caught below still yields
            ' -1.
            GetSelectedNodeIndex = -1
            Try
                If controlInt32_object.ElencoGruppiEOggettiTreeDEV.SelectedNode IsNot Nothing Then
                    Dim sezioneItem As MemoryBlockReader.NodeTag = CType(controlInt32_object.ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, MemoryBlockReader.NodeTag)

                    ' The result comes from the tag's VBcwohkhnO field. CaricaVettoreSelezionato
                    ' reads ManagementIndex from the same tag type instead.
                    GetSelectedNodeIndex = sezioneItem.VBcwohkhnO
                End If

            Catch ex As Exception
                SuperDebugPrint(ex.Message)

            End Try

        End Function

#Region "------------------> open / close Canvas Graphic System For Editors"

        Public Sub ResetUneGridEAsCanvas(ByVal INTindcallED As Int32)

        End Sub

        ''' <summary>
        ''' Lets the user edit the tab's notes in an external program. The notes are written to a
        ''' temporary .RTF file, the program runs on it, and the file is read back when it ends. The
        ''' table is marked modified only if the text changed. The main window is disabled for the
        ''' duration.
        ''' </summary>
        Public Sub ApriNotes(ByVal controlInt32 As Int32)

            ' Notes are edited only for a loaded calibration. Nothing happens if the external
            ' editor executable is missing.
            If Not AppState.GridStates(controlInt32).CalibrazioneCaricata Then Exit Sub

            Dim StringaNotes As String = AppState.GridStates(controlInt32).Notes

            ' The program is looked for in the Bin folder under Directory_Base_ECT.
            If System.IO.File.Exists(Directory_Base_ECT() & "\Bin\MelvaFen.exe") Then

                ' Disabled before the Try blocks and enabled again after them. Both blocks catch
                ' their own exceptions, so a caught failure does not leave the window disabled.
                AppShell.MainWindowHolder.frmMDI.Enabled = False

                ' Stays empty if GetTempFileName throws, and the empty name skips the whole edit.
                Dim TempfileName As String = ""

                Try
                    ' GetTempFileName creates an empty .tmp file. That file is deleted once its
                    ' base name has been reused for the .RTF name.
                    TempfileName = System.IO.Path.GetTempFileName()
                    Dim FileTemporaneoVuoto As String = TempfileName
                    ' The .RTF name reuses the unique base name that GetTempFileName produced, in
                    ' the same temp directory.
                    TempfileName = System.IO.Path.GetDirectoryName(TempfileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(TempfileName) & ".RTF"
                    ' If this delete throws, TempfileName already holds the .RTF name, so the edit
                    ' still goes ahead.
                    System.IO.File.Delete(FileTemporaneoVuoto)

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

                If TempfileName <> "" Then

                    Try

                        ' WriteAllText writes UTF-8 without a byte order mark. ReadAllText below
                        ' detects one if the editor adds it.
                        System.IO.File.WriteAllText(TempfileName, StringaNotes)

                        ' Reading the file right after this call requires ExecProcess to return
                        ' only once the editor has exited.
                        ExecProcess(Directory_Base_ECT() & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & TempfileName & """", True)

                        ' The edited notes are read back from the same file that was handed to the
                        ' editor.
                        Dim StringReadEDITTED As String = System.IO.File.ReadAllText(TempfileName)
                        ' Deleted here and again in Finally. File.Delete does not throw for a file
                        ' that is already gone, so the second call does no harm.
                        System.IO.File.Delete(TempfileName)

                        ' VB string comparison treats Nothing and "" as equal. Empty notes that
                        ' come back empty are therefore not marked as changed.
                        If Not (StringReadEDITTED = StringaNotes) Then
                            AppState.GridStates(controlInt32).Notes = StringReadEDITTED
                            ' The table is marked modified only when the notes really changed.
                            AppState.SetTableModified(controlInt32, True)
                        End If

                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    Finally
                        Try
                            System.IO.File.Delete(TempfileName)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                    End Try

                End If

                AppShell.MainWindowHolder.frmMDI.Enabled = True

            End If
        End Sub

#End Region

        ''' <summary>
        ''' Keyboard handler for an editor tab. Escape leaves the table through FiltraInit. Plus and
        ''' minus run BUTTON01 and BUTTON02 with a step that grows while the key is held. Arrow keys
        ''' move the header selection during breakpoint editing, and L runs BUTTON303. Function
        ''' keys, Delete, Insert and the backslash key run toolbar or 2D-menu commands after
        ''' checking the target item. Indice_oggetto comes from the caller.
        ''' </summary>
        Public Sub KeyJustPushedInEditor(ByVal controlInt32 As Int32, ByVal Indice_oggetto As Int32, ByVal Chiave As Keys, ByVal xy_flag As Int32)

            ' These Static timestamps live once for the whole module, not per editor tab. Holding
            ' + in one tab and then pressing it in another within 100 ticks continues the same
            ' acceleration.
            Static LastTimePressedScaleRange_UP As Long
            Static LastTimePressedPlus As Long
            Static LastTimePressedScaleRange_Down As Long
            Static LastTimePressedMinus As Long

            ' Inside this With block, .Valore_input_diretto, .ToolStripVettore and
            ' .GetToolbarItemVisibility refer to this tab's editor.
            With AppState.CalibEditors(controlInt32)

                Dim MASKED_EDITOR As Boolean

                Select Case Chiave
                    ' Escape is handled before every other check, including the open panel and
                    ' focused input boxes. It leaves the table through FiltraInit.
                    Case Keys.Escape
                        FiltraInit(controlInt32)
                        Exit Sub
                End Select

                MASKED_EDITOR = False

                ' A non-zero row 0 height or column 0 width means a breakpoint panel from
                ' Passa_Mode_Point_To_Point is open. Value stepping and arrow navigation are then
                ' skipped, while function keys still work.
                If AppState.CalibEditors(controlInt32).Grid_layout.RowStyles(0).Height > 0 Or
                   AppState.CalibEditors(controlInt32).Grid_layout.ColumnStyles(0).Width > 0 Then
                    MASKED_EDITOR = True
                End If

                ' When one of the three value boxes has focus, + and - belong to that box and are
                ' not turned into grid steps.
                If Not MASKED_EDITOR And Not .Valore_input_diretto.Focused And Not .correzione_assoluta_valore.Focused And Not .correzione_percentuale_valore.Focused Then

                    Dim timeNow As Long = AppShell.Computer.Clock.TickCount
                    ' Width of one acceleration band. Seven bands lead up to the cap of 128.
                    Dim MSECS_PER_STEP As Int32 = 500

                    Select Case Chiave
                        Case Keys.Add, Keys.Oemplus
                            ' Plus acts only while BUTTON01 is visible, as it would on the
                            ' toolbar.
                            If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON01"))) Then

                                ' xy_flag 0 is the plain key with acceleration. Any other value
                                ' takes the Else branch with a fixed ByteOffsetLow.
                                If xy_flag = 0 Then

                                    ' Keyboard auto-repeat arrives in gaps of 100 ticks or less,
                                    ' so the hold timer keeps its start while the key is down. A
                                    ' longer gap counts as a new press and restarts the
                                    ' acceleration at factor 1.
                                    If ((timeNow - LastTimePressedPlus) > 100) Then
                                        LastTimePressedScaleRange_UP = timeNow
                                    End If

                                    Dim coeff_razionale As Int32 = 1

                                    ' The step grows with how long the key has been held. Each
                                    ' 500-tick band doubles it, capped at 128. Example: held 1200
                                    ' ticks gives elapsed > 1000 but not > 1500, so the factor is
                                    ' 4. Past 3500 ticks it stays 128.
                                    If (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 7) Then
                                        coeff_razionale = 128
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 6) Then
                                        coeff_razionale = 64
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 5) Then
                                        coeff_razionale = 32
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 4) Then
                                        coeff_razionale = 16
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 3) Then
                                        coeff_razionale = 8
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 2) Then
                                        coeff_razionale = 4
                                    ElseIf (timeNow - LastTimePressedScaleRange_UP > MSECS_PER_STEP * 1) Then
                                        coeff_razionale = 2
                                    Else
                                        coeff_razionale = 1
                                    End If

                                    ' ByteOffsetLow and ByteOffsetHigh are the step values that
                                    ' BUTTON01 and BUTTON02 hand to InizializzaDati. They must be
                                    ' set before BottoniToolBarComandoFunzione is called below.
                                    CalibrationLoader.ByteOffsetLow = 0
                                    CalibrationLoader.ByteOffsetHigh = coeff_razionale

                                    ' Stamped after the factor is worked out, so the next press
                                    ' measures its gap from this one.
                                    LastTimePressedPlus = timeNow

                                Else
                                    ' With xy_flag other than 0 only ByteOffsetLow changes.
                                    ' ByteOffsetHigh keeps whatever the last plain + or - press
                                    ' left in it.
                                    CalibrationLoader.ByteOffsetLow = 12
                                End If

                                BottoniToolBarComandoFunzione(controlInt32, "BUTTON01")

                            End If

                        ' Mirror of the plus case for BUTTON02. It has its own timestamps, so
                        ' holding minus never reuses the plus acceleration.
                        Case Keys.Subtract, Keys.OemMinus
                            If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON02"))) Then

                                If xy_flag = 0 Then

                                    ' Example: a gap of 250 since the last minus restarts the hold
                                    ' timer, so the elapsed time is 0 and the factor is 1.
                                    If ((timeNow - LastTimePressedMinus) > 100) Then
                                        LastTimePressedScaleRange_Down = timeNow
                                    End If

                                    Dim coeff_razionale As Int32 = 1

                                    ' Example: held for 600 gives an elapsed time above 500 but
                                    ' not above 1000, so the factor is 2.
                                    If (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 7) Then
                                        coeff_razionale = 128
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 6) Then
                                        coeff_razionale = 64
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 5) Then
                                        coeff_razionale = 32
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 4) Then
                                        coeff_razionale = 16
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 3) Then
                                        coeff_razionale = 8
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 2) Then
                                        coeff_razionale = 4
                                    ElseIf (timeNow - LastTimePressedScaleRange_Down > MSECS_PER_STEP * 1) Then
                                        coeff_razionale = 2
                                    Else
                                        coeff_razionale = 1
                                    End If

                                    CalibrationLoader.ByteOffsetLow = 0
                                    CalibrationLoader.ByteOffsetHigh = coeff_razionale

                                    LastTimePressedMinus = timeNow
                                Else
                                    ' Same fixed ByteOffsetLow as the plus case when xy_flag is
                                    ' not 0. ByteOffsetHigh is left as it was.
                                    CalibrationLoader.ByteOffsetLow = 12
                                End If

                                ' Runs the minus edit through the toolbar handler, which reads the
                                ' offsets set just above.
                                BottoniToolBarComandoFunzione(controlInt32, "BUTTON02")

                            End If

                    End Select
                End If

                ' The arrow cases act only while no breakpoint panel is open and, inside each
                ' case, only during breakpoint editing.
                If Not MASKED_EDITOR Then

                    Select Case Chiave
                        Case Keys.Left

                            ' Left moves along Bp1, and only while the selection is on the Bp1
                            ' header line (Bp2 selection 0).
                            If AppState.GridStates(controlInt32).BPsInFaseEditazione Then
                                If AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 = 0 Then
                                    ' Nothing happens when the selection is already at or before
                                    ' the first visible Bp1.
                                    If AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 > CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto) Then

                                        Dim Index_Last_Column_Selected_Base1 As Int32 = AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1
                                        Dim Selezionati As List(Of GridBPsIndexes)
                                        Dim MarkAsSelected As GridBPsIndexes

                                        ' Moves the single header selection to the nearest visible
                                        ' breakpoint on the left, not below the first visible one.
                                        ' If none is visible, the current breakpoint is selected
                                        ' again.
                                        For Index As Int32 = AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 - 1 To CalibrationLoader.GetFirstBp1Visible(controlInt32, Indice_oggetto) Step -1
                                            If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsVisible(Index) Then
                                                Index_Last_Column_Selected_Base1 = Index
                                                Exit For
                                            End If
                                        Next

                                        Selezionati = New List(Of GridBPsIndexes)

                                        ' Bp2 0 keeps the new selection on the Bp1 header line.
                                        MarkAsSelected.Bp2Index_Base1 = 0
                                        MarkAsSelected.Bp1Index_Base1 = Index_Last_Column_Selected_Base1

                                        Selezionati.Add(MarkAsSelected)

                                        ' Replaces the grid selection with this single header
                                        ' cell.
                                        AppState.CalibEditors(controlInt32).Grid_Filter.SetSelectedCells(Indice_oggetto, Selezionati)

                                    End If
                                End If
                            End If

                        Case Keys.Right

                            If AppState.GridStates(controlInt32).BPsInFaseEditazione Then
                                If AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 = 0 Then
                                    ' The upper bound is Bp1Count. The search below skips hidden
                                    ' breakpoints on the way.
                                    If AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 < AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count Then

                                        Dim Index_Last_Column_Selected_Base1 As Int32 = AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1
                                        Dim Selezionati As List(Of GridBPsIndexes)
                                        Dim MarkAsSelected As GridBPsIndexes

                                        ' Same as Left, searching right up to Bp1Count.
                                        For Index As Int32 = AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 + 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                                            If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1IsVisible(Index) Then
                                                Index_Last_Column_Selected_Base1 = Index
                                                Exit For
                                            End If
                                        Next

                                        Selezionati = New List(Of GridBPsIndexes)

                                        MarkAsSelected.Bp2Index_Base1 = 0
                                        MarkAsSelected.Bp1Index_Base1 = Index_Last_Column_Selected_Base1

                                        Selezionati.Add(MarkAsSelected)

                                        AppState.CalibEditors(controlInt32).Grid_Filter.SetSelectedCells(Indice_oggetto, Selezionati)

                                    End If
                                End If
                            End If

                        Case Keys.Up

                            If AppState.GridStates(controlInt32).BPsInFaseEditazione Then
                                ' Up and Down move along Bp2, and only while the selection is on
                                ' the Bp2 header column (Bp1 selection 0).
                                If AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 = 0 Then
                                    If AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 > CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto) Then

                                        Dim Index_Last_Row_Selected_Base1 As Int32 = AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1
                                        Dim Selezionati As List(Of GridBPsIndexes)
                                        Dim MarkAsSelected As GridBPsIndexes

                                        ' Searches upward for the nearest visible Bp2, no further
                                        ' than the first visible one. If none is found, the
                                        ' current Bp2 is selected again.
                                        For Index As Int32 = AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 - 1 To CalibrationLoader.GetFirstBp2Visible(controlInt32, Indice_oggetto) Step -1
                                            If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsVisible(Index) Then
                                                Index_Last_Row_Selected_Base1 = Index
                                                Exit For
                                            End If
                                        Next

                                        Selezionati = New List(Of GridBPsIndexes)

                                        MarkAsSelected.Bp2Index_Base1 = Index_Last_Row_Selected_Base1
                                        MarkAsSelected.Bp1Index_Base1 = 0

                                        Selezionati.Add(MarkAsSelected)

                                        AppState.CalibEditors(controlInt32).Grid_Filter.SetSelectedCells(Indice_oggetto, Selezionati)

                                    End If
                                End If
                            End If

                        Case Keys.Down

                            If AppState.GridStates(controlInt32).BPsInFaseEditazione Then
                                If AppState.CalibEditors(controlInt32).Bp1_Selezionato_Base1 = 0 Then
                                    If AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 < AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count Then

                                        Dim Index_Last_Row_Selected_Base1 As Int32 = AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1
                                        Dim Selezionati As List(Of GridBPsIndexes)
                                        Dim MarkAsSelected As GridBPsIndexes

                                        ' Example: selection at Bp2 2, with breakpoint 3 hidden
                                        ' and 4 visible, moves the selection to Bp2 4.
                                        For Index As Int32 = AppState.CalibEditors(controlInt32).Bp2_Selezionato_Base1 + 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                                            If AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2IsVisible(Index) Then
                                                Index_Last_Row_Selected_Base1 = Index
                                                Exit For
                                            End If
                                        Next

                                        Selezionati = New List(Of GridBPsIndexes)

                                        MarkAsSelected.Bp2Index_Base1 = Index_Last_Row_Selected_Base1
                                        MarkAsSelected.Bp1Index_Base1 = 0

                                        Selezionati.Add(MarkAsSelected)

                                        AppState.CalibEditors(controlInt32).Grid_Filter.SetSelectedCells(Indice_oggetto, Selezionati)

                                    End If
                                End If
                            End If
                    End Select
                End If

                ' L runs the BUTTON303 edit only outside breakpoint editing.
                If Not AppState.GridStates(controlInt32).BPsInFaseEditazione Then

                    Select Case Chiave
                        Case Keys.L
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON303")
                    End Select
                End If

                ' These keys act even with a panel open or a value box focused. Each one checks
                ' its target item first: F8 and F11 check the enabled state, the others check
                ' visibility.
                Select Case Chiave

                    Case Keys.F6
                        If (.GetToolbarItemVisibility(.MenuStrip2d.Items("BUTTON16"))) Then
                            BottoniMenu2DComandoFunzione(controlInt32, "BUTTON16")
                        End If

                    Case Keys.F7
                        If (.GetToolbarItemVisibility(.MenuStrip2d.Items("BUTTON17"))) Then
                            BottoniMenu2DComandoFunzione(controlInt32, "BUTTON17")
                        End If

                    Case Keys.F9
                        If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON04"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON04")
                        End If

                    Case Keys.F8
                        If (.GetToolbarItemEnable(.ToolStripVettore.Items("BUTTON08"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON08")
                        End If

                    Case Keys.F11
                        If (.GetToolbarItemEnable(.ToolStripVettore.Items("BUTTON09"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON09")
                        End If

                    Case Keys.F12
                        If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON20"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON20")
                        End If

                    Case Keys.Delete
                        If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON07"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON07")
                        End If

                    Case Keys.Insert
                        If (.GetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON05"))) Then
                            BottoniToolBarComandoFunzione(controlInt32, "BUTTON05")
                        End If

                    ' xy_flag chooses the direction. 0 runs BUTTON18 and any other value runs
                    ' BUTTON19, only while the 2D view is shown.
                    Case Keys.OemBackslash
                        If (xy_flag = 0) Then
                            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                                BottoniMenu2DComandoFunzione(controlInt32, "BUTTON18")
                            End If
                        Else
                            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                                BottoniMenu2DComandoFunzione(controlInt32, "BUTTON19")
                            End If
                        End If

                End Select

            End With
        End Sub

        ''' <summary>
        ''' Saves a loaded calibration. It passes True to SendCalibrationCommand, where VerificaSalvataggio
        ''' passes False.
        ''' </summary>
        Public Sub SalvaCalibrazioneCorrente(ByVal index_tab_var As Int32)

            ' Tabs without a loaded calibration are ignored.
            If AppState.GridStates(index_tab_var).CalibrazioneCaricata Then

                Dim Indice_oggetto As Int32 = AppState.GridStates(index_tab_var).indice_oggetto

                ' Pending table edits are confirmed before the type-specific save step.
                CalibrationLoader.ConfirmAndEditTable(AppShell.MainWindowHolder.frmMDI, index_tab_var, Indice_oggetto)

                ' TabelType 0 prompts for a save and TabelType 1 goes through SendCalibrationCommand. Other
                ' types save nothing.
                Select Case AppState.GridStates(index_tab_var).Base.TabelType
                    Case 0
                        CalibrationLoader.PromptSaveCalibration(index_tab_var, AppState.GridStates(index_tab_var).Base.TabelType)
                    Case 1
                        CalibrationLoader.SendCalibrationCommand(index_tab_var, True)
                End Select

            End If

        End Sub

        ''' <summary>
        ''' Toggles the 2D chart in StripRC 1 mode. While the grid is hidden, the 2D chart is the
        ''' only view and stays open.
        ''' </summary>
        Public Sub RigaFuncCode(ByVal controlInt32 As Int32)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            ' Grid hidden and 2D chart shown: the 2D chart is the last view left, so BUTTON11 is
            ' checked again and nothing else changes.
            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                If Not CalibrationLoader.IsGridVisible(controlInt32) Then
                    ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))
                    Exit Sub
                End If
            Else
                ' The 2D chart opens only when ChartViewService's IsChartAreaVisible returns True.
                If Not ChartViewService.ChartModeManager.IsChartAreaVisible(controlInt32) Then
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))
                    Exit Sub
                End If
            End If

            ' StripRC is set before the toggle, so this also runs when the call ends up closing
            ' the 2D chart.
            AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 1

            ' 2D chart hidden: it opens in StripRC 1 mode, and the other two mode buttons are
            ' unchecked.
            If Not CalibrationLoader.Is2dViewVisible(controlInt32) Then

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = True

                ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                ' BUTTON04 is hidden while the 2D chart is shown.
                AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), False)

            Else

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False

                ' BUTTON04 comes back only when breakpoints are editable in this vector, and only
                ' if the table is not read-only.
                If AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente Then
                    AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag)
                End If

            End If

            ' A negative index hides the data views. Otherwise the view visibility for the object
            ' is applied.
            If Indice_oggetto < 0 Then
                CalibrationLoader.HideDataViews(controlInt32)
            Else
                CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
            End If

            ' The chart tool is activated and the chart redrawn only when the 2D chart ended up
            ' shown.
            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                ChartViewService.ChartModeManager.ActivateChartTool(controlInt32, MouseButtons.Left)
                ChartViewService.ChartModeManager.RedrawChart(controlInt32)
            End If

        End Sub

        ''' <summary>
        ''' Opens the 2D chart in StripRC 2 mode, or switches to it from another mode. It closes the
        ''' chart only when StripRC 2 is already shown. Opening it always hides the 3D view.
        ''' </summary>
        Public Sub ColonnaFuncCode(ByVal controlInt32 As Int32)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            ' With the grid hidden, the 2D chart cannot be closed from StripRC 2 mode, because it
            ' would leave no view.
            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                If Not CalibrationLoader.IsGridVisible(controlInt32) Then
                    ' Leaving StripRC 3 is allowed even with the grid hidden, because the chart
                    ' stays open in the new mode.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 3 Then
                        ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                        If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False
                    Else
                        ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                        Exit Sub
                    End If
                Else
                    ' With the grid visible, BUTTON13 is unchecked when StripRC 3 is being left.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 3 Then
                        ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                        If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False
                    End If
                End If
            Else
                ' The 2D chart opens only while the chart area reports as visible. Otherwise
                ' BUTTON12 is unchecked and nothing changes.
                If Not ChartViewService.ChartModeManager.IsChartAreaVisible(controlInt32) Then
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                    Exit Sub
                End If
            End If

            ' Opening, switching or closing here always unchecks BUTTON14 and clears the 3D flag.
            ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON14"))

            If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).ThreeDChartIsVisible = False

            ' Switches to StripRC 2 when the 2D chart is hidden or shows another mode. Otherwise
            ' the chart is closed.
            If Not CalibrationLoader.Is2dViewVisible(controlInt32) Or Not (AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 2) Then

                ' Example: with StripRC 3 shown the test is True and the mode becomes 2. With
                ' StripRC 2 shown both sides are False and the chart closes.
                AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 2

                ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = True

                ' BUTTON04 is hidden while the 2D chart is shown.
                AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), False)

            Else

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False

                ' Closing the chart brings BUTTON04 back only for editable breakpoints on a
                ' writable table.
                If AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente Then
                    AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag)
                End If

            End If

            If Indice_oggetto < 0 Then
                CalibrationLoader.HideDataViews(controlInt32)
            Else
                CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
            End If

            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                ChartViewService.ChartModeManager.ActivateChartTool(controlInt32, MouseButtons.Left)
                ChartViewService.ChartModeManager.RedrawChart(controlInt32)
            End If

        End Sub

        ''' <summary>
        ''' Same logic as ColonnaFuncCode for StripRC 3.
        ''' </summary>
        Public Sub Bp1_P_BPFuncCode(ByVal controlInt32 As Int32)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                If Not CalibrationLoader.IsGridVisible(controlInt32) Then
                    ' Leaving StripRC 2 with the grid hidden: BUTTON12 is unchecked and the switch
                    ' to StripRC 3 goes ahead.
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 2 Then
                        ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                        If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False
                    Else
                        ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                        Exit Sub
                    End If
                Else
                    If AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 2 Then
                        ' With the grid visible and StripRC 2 shown, the switch branch below then
                        ' unchecks BUTTON12 and checks BUTTON13.
                        ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                        If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False
                    End If
                End If
            Else
                ' The chart area must be visible before the 2D chart can open. Otherwise BUTTON13
                ' is unchecked.
                If Not ChartViewService.ChartModeManager.IsChartAreaVisible(controlInt32) Then
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))
                    Exit Sub
                End If
            End If

            ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON14"))

            If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).ThreeDChartIsVisible = False

            ' Opens the chart or switches it to StripRC 3, unless StripRC 3 is already shown, in
            ' which case the chart closes.
            If Not CalibrationLoader.Is2dViewVisible(controlInt32) Or Not (AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 3) Then

                AppState.CalibrationParams(controlInt32, Indice_oggetto).StripRC = 3

                ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON11"))
                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON12"))
                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = True

                ' BUTTON04 is hidden while the 2D chart is shown.
                AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), False)

            Else

                ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON13"))

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False

                If AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente Then
                    AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag)
                End If

            End If

            If Indice_oggetto < 0 Then
                CalibrationLoader.HideDataViews(controlInt32)
            Else
                CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
            End If

            If CalibrationLoader.Is2dViewVisible(controlInt32) Then
                ChartViewService.ChartModeManager.ActivateChartTool(controlInt32, MouseButtons.Left)
                ChartViewService.ChartModeManager.RedrawChart(controlInt32)
            End If

        End Sub

        ''' <summary>
        ''' Toggles the 3D chart. Opening it hides the 2D chart and needs two visible breakpoints on
        ''' each axis, as checked by CercaBpRiferimentoHeaderGrid.
        ''' </summary>
        Public Sub Bp2_P_BPFuncCode(ByVal controlInt32 As Int32)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            ' 3D chart shown: it is closed, and BUTTON04 returns when breakpoints are editable and
            ' the table is writable.
            If CalibrationLoader.Is3dViewVisible(controlInt32) Then

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).ThreeDChartIsVisible = False

                If AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente Then
                    AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag)
                End If

            Else

                ' A refusal unchecks BUTTON14 and leaves every view as it was.
                If Not CercaBpRiferimentoHeaderGrid(controlInt32, Indice_oggetto) Then
                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON14"))
                    Exit Sub
                End If

                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).TwoDChartIsVisible = False
                If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).ThreeDChartIsVisible = True

                ' Reloads the 3D data after both chart flags have been set.
                Chart3D.Chart3DModule.ReloadAndRefresh(controlInt32, True)

                AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), False)

            End If

            If Indice_oggetto < 0 Then
                CalibrationLoader.HideDataViews(controlInt32)
            Else
                CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
            End If

        End Sub

        ''' <summary>
        ''' Toggles the grid. When the grid is the only view shown, it stays visible and only the
        ''' button state is applied again.
        ''' </summary>
        Public Sub GriglieFuncCode(ByVal controlInt32 As Int32)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

            ' Example: with only the grid shown, BUTTON10 is checked again and nothing changes.
            ' With the grid and the 2D chart shown, the grid is hidden.
            If CalibrationLoader.IsGridVisible(controlInt32) And Not CalibrationLoader.Is2dViewVisible(controlInt32) And Not CalibrationLoader.Is3dViewVisible(controlInt32) Then

                ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON10"))

            Else

                If CalibrationLoader.IsGridVisible(controlInt32) Then

                    ToolbarItemHelper.UncheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON10"))

                    ' The found cell is highlighted before the last-found indexes are cleared.
                    CalibrationLoader.HighlightFoundCell(controlInt32, Indice_oggetto)

                    AppState.GridStates(controlInt32).LastBp2_trovato = 0
                    AppState.GridStates(controlInt32).LastBp1_trovato = 0

                    If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).GridIsVisible = False

                    AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"), False)

                    CalibrationLoader.UpdateToolbarVisibility()

                Else

                    ToolbarItemHelper.CheckItem(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON10"))

                    If Not (Indice_oggetto < 0) Then AppState.CalibrationParams(controlInt32, Indice_oggetto).GridIsVisible = True

                    ' Forces a full grid redraw on the next refresh after the grid is shown again.
                    AppState.GridStates(controlInt32).MandatoryGridRefresh = True

                    If AppState.GridStates(controlInt32).BPModificabileNelVettoreCorrente Then
                        ' BUTTON04 returns only when the grid becomes the sole view: neither chart
                        ' shown and the table writable.
                        AppState.CalibEditors(controlInt32).SetToolbarItemVisibility(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"),
                                                                                       Not AppState.GridStates(controlInt32).Base.ReadOnlyFlag And Not CalibrationLoader.Is2dViewVisible(controlInt32) And Not CalibrationLoader.Is3dViewVisible(controlInt32))
                    End If

                    CalibrationLoader.UpdateToolbarVisibility()

                End If

                If Indice_oggetto < 0 Then
                    CalibrationLoader.HideDataViews(controlInt32)
                Else
                    CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Closes with the save check, but does not touch splitter, tabs or communication objects.
        ''' The editor path is saved only when the close is not cancelled.
        ''' </summary>
        Public Sub ChiudiCalibrazioneSemplice(ByVal controlInt32 As Int32)

            ' Starts False. VerificaSalvataggio sets it True only when a save is already running.
            Dim Annulla As Boolean

            VerificaSalvataggio(controlInt32, Annulla, False)

            Dim StatoMenu As Boolean

            If Not Annulla Then

                AppState.GridStates(controlInt32).AlberoDescrittoreCaricato = False

                ' Comparison menus are hidden and toolbar visibility recomputed only for a
                ' completed close.
                CompareLogic.UpdateMenuVisibility(False)
                CalibrationLoader.UpdateToolbarVisibility()

                VectorDisplayHost.SharedData.Salva_Settaggi(VectorDisplayHost.DeviceManager,
                                                            MessageBoxer.ColourSectionName,
                                                            "Editor",
                                                            "Path",
                                                            AppState.GridStates(controlInt32).DIRTROVATA_EDITOR, False, False)
            End If

            StatoMenu = AppShell.MainWindowHolder.frmMDI.SideMenuShortCut().Enabled

            ' Menus, main menu state and the status bar are refreshed whether or not the close was
            ' cancelled.
            HookRunner.UpdateCalibrationMenus()
            HookRunner.UpdateMainMenuState()
            CalibrationCloser.StatusBarUpdater.UpdateServerIpStatus()

        End Sub

        ''' <summary>
        ''' Fully closes an editor tab. It runs the save check, closes any tied reference
        ''' calibration, and takes the editor out of the splitter or tab control. It then resizes
        ''' the main window, resets communication, disposes the communication objects, and closes
        ''' the server when no other device table uses it. A cancelled close still resets
        ''' communication but keeps the objects.
        ''' </summary>
        Public Sub ChiudiCalibrazione(ByVal controlInt32 As Int32, ByVal Annulla As Boolean, Optional ByVal NonChiudereMDI As Boolean = False)

            ' Annulla is ByVal here, so the value VerificaSalvataggio writes is local. It comes
            ' back True only when a save is already running; otherwise it keeps the value passed
            ' in.
            VerificaSalvataggio(controlInt32, Annulla, False)

            Dim StatoMenu As Boolean
            Dim ComunicazioneAncoraUsata As Boolean

            If Not Annulla Then

                ' The reference calibration tied to this tab is closed first, through the same
                ' routine.
                If AppState.GridStates(controlInt32).ReferenceCalibrationLoaded Then
                    ' Recursive call for the reference tab. Its own reference flag decides whether
                    ' it closes a further reference.
                    ChiudiCalibrazione(AppState.GridStates(controlInt32).ReferenceCalibrationIndex, False, False)
                End If

                ' The editor is hidden and marked unloaded, and its reference link cleared.
                ' ReferenceCalibrationIndex -1 means no reference.
                AppState.CalibEditors(controlInt32).Visible = False
                AppState.GridStates(controlInt32).FormLoaded = False
                AppState.GridStates(controlInt32).ReferenceCalibrationLoaded = False
                AppState.GridStates(controlInt32).ReferenceCalibrationType = False
                AppState.GridStates(controlInt32).ReferenceCalibrationIndex = -1
                AppState.GridStates(controlInt32).AlberoDescrittoreCaricato = False

                CompareLogic.UpdateMenuVisibility(False)
                CalibrationLoader.UpdateToolbarVisibility()

                If AppState.CalibEditors(controlInt32).Parent IsNot Nothing Then
                    ' When CalibrationLayoutMode is 0, editors sit in the two panels of CalibSplitter;
                    ' otherwise they sit in CalibTab pages.
                    If CalibrationEvents.AppState.CalibrationLayoutMode = 0 Then
                        ' The editor's Parent decides which splitter panel is cleared.
                        If AppState.CalibEditors(controlInt32).Parent.Equals(AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel1) Then

                            AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel1.Controls.Clear()

                            ' If the other editor was in Panel2, it is moved into Panel1 so the
                            ' remaining editor always uses Panel1, and Panel2 is collapsed.
                            If AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2.Controls.Count = 1 Then
                                AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel1.Controls.Add(AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2.Controls(0))
                                AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2.Controls.Clear()
                                AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2Collapsed = True
                            Else
                                AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel1Collapsed = True
                            End If

                        Else
                            ' Editor in Panel2: Panel2 is cleared and collapsed, and Panel1 keeps
                            ' the other editor.
                            AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2.Controls.Clear()
                            AppShell.MainWindowHolder.frmMDI.CalibSplitter.Panel2Collapsed = True
                        End If
                    Else
                        ' With two pages, the page holding this editor is removed. With one page,
                        ' it is emptied and the tab control hidden.
                        If AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages.Count = 2 Then
                            ' Parent equality picks page 0 or page 1 for removal.
                            If AppState.CalibEditors(controlInt32).Parent.Equals(AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0)) Then
                                AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages.RemoveAt(0)
                            Else
                                AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages.RemoveAt(1)
                            End If
                        Else
                            AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0).Controls.Clear()
                            AppShell.MainWindowHolder.frmMDI.CalibTab.Visible = False
                        End If
                    End If
                End If

                ' Recomputes the minimum width from the number of editors left open.
                AggiornaDimensioneMinimaMDI()

                ' The start panel appears only when no editor is left and NonChiudereMDI is False.
                If CalibrationEvents.AppState.CountLoadedEditorWindows() = 0 And Not NonChiudereMDI Then
                    VectorDisplayHost.ShowStartPanel()
                End If

                ' The editor path is saved only for a completed close.
                VectorDisplayHost.SharedData.Salva_Settaggi(VectorDisplayHost.DeviceManager,
                                                            MessageBoxer.ColourSectionName,
                                                            "Editor",
                                                            "Path",
                                                            AppState.GridStates(controlInt32).DIRTROVATA_EDITOR, False, False)
            End If

            ' The menu is disabled while ResetCommunication runs. Its earlier enabled state is then
            ' restored, not forced to True.
            StatoMenu = AppShell.MainWindowHolder.frmMDI.SideMenuShortCut().Enabled
            AppShell.MainWindowHolder.frmMDI.SideMenuShortCut().Enabled = False
            DeviceViewController.ResetCommunication(controlInt32)
            AppShell.MainWindowHolder.frmMDI.SideMenuShortCut().Enabled = StatoMenu

            ' A cancelled close keeps the editor's communication objects and the server open.
            If Annulla Then Exit Sub

            ' Disposed only when the close goes ahead, after communication has been reset.
            AppState.CalibEditors(controlInt32).servernodeslist(0).ECTCommObj.Dispose()
            AppState.CalibEditors(controlInt32).CalibECTDevicesXMLClassObj.Dispose()

            ComunicazioneAncoraUsata = False

            ' The communication server is closed only if no other loaded device table (TabelType
            ' 1) still has communication initialised. CalibEditors is indexed with GridStates'
            ' bounds, so both arrays must be sized alike.
            For Index_Tab As Int32 = 0 To CShort(UBound(AppState.GridStates, 1))
                ' This tab is skipped because it is the one being closed.
                If Not (Index_Tab = controlInt32) Then
                    If AppState.GridStates(Index_Tab).FormLoaded Then
                        If AppState.GridStates(Index_Tab).Base.TabelType = 1 Then
                            If AppState.GridStates(Index_Tab).ComunicazioneInizializzata Then
                                ComunicazioneAncoraUsata = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            ' Closes the server through every editor that still holds a communication object,
            ' checking each level for Nothing.
            If Not ComunicazioneAncoraUsata Then
                For Index_Tab As Int32 = 0 To CShort(UBound(AppState.GridStates, 1))
                    If AppState.CalibEditors(Index_Tab) IsNot Nothing Then
                        If AppState.CalibEditors(Index_Tab).servernodeslist IsNot Nothing Then
                            If AppState.CalibEditors(Index_Tab).servernodeslist(0) IsNot Nothing Then
                                If AppState.CalibEditors(Index_Tab).servernodeslist(0).ECTCommObj IsNot Nothing Then
                                    AppState.CalibEditors(Index_Tab).servernodeslist(0).ECTCommObj.SCO_ChiudiServerComunicazione()
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Runs the same three calls as a simple close, then re-applies the array view on every
        ''' loaded tab.
        ''' </summary>
        Public Sub AggiornaTuttiGliEditor()

            HookRunner.UpdateCalibrationMenus()
            HookRunner.UpdateMainMenuState()
            CalibrationCloser.StatusBarUpdater.UpdateServerIpStatus()

            ' Each loaded tab's array view is set from that tab's own vector flag.
            For Index_Tab As Int32 = 0 To UBound(AppState.GridStates, 1)
                If AppState.GridStates(Index_Tab).FormLoaded Then
                    CalibrationLoader.SetArrayCalibrationView(Index_Tab, CalibrationLoader.IsVectorFlagSet(Index_Tab))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Runs the save prompt or device step for the table type. It then clears
        ''' StatoDatiModificati whatever the user chose, and resets the tab's view state. Exceptions
        ''' are only logged and leave Annulla as passed.
        ''' </summary>
        Public Sub VerificaSalvataggio(ByVal controlInt32 As Int32, ByRef Annulla As Boolean, Optional ByVal Forza As Boolean = False)

            Try
                ' A save already in progress cancels the caller's close.
                If CalibrationLoader.IsSaving Then
                    Annulla = True
                    Exit Sub
                End If

                Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto

                ' Pending table edits are confirmed before the type-specific save step.
                CalibrationLoader.ConfirmAndEditTable(AppShell.MainWindowHolder.frmMDI, controlInt32, Indice_oggetto)

                Select Case AppState.GridStates(controlInt32).Base.TabelType
                    Case 0
                        CalibrationLoader.PromptSaveCalibration(controlInt32, AppState.GridStates(controlInt32).Base.TabelType)
                    Case 1
                        CalibrationLoader.SendCalibrationCommand(controlInt32, False)
                End Select

                ' Cleared after either branch, so the tab is no longer counted as modified once
                ' this routine has run.
                AppState.GridStates(controlInt32).StatoDatiModificati = False

                ' Window display settings are saved before the views are hidden and reset.
                CalibrationEvents.AppState.SaveWindowDisplaySettings(controlInt32)

                CalibrationLoader.HideDataViews(controlInt32)

                ' The pair leaves IsAscending False.
                CalibrationLoader.IsAscending = True
                CalibrationLoader.IsAscending = False

                TableSession.ResetCalibrationView(controlInt32)

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Saves the current cell as (Bp2, Bp1) and the selected cells into
        ''' SituazioneArrayCalibrazione, for AggiornaVettoreModificato to restore.
        ''' </summary>
        Public Sub MemorizzaSelezioneCorrente(ByVal controlInt32 As Int32)

            ' Called before each value edit and table reopen in this module, and by
            ' CaricaVettoreSelezionato before it reloads.
            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.Currow, AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.CurCol)
            AppState.CalibEditors(controlInt32).Grid_Filter.GetSelectedCells(AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.Selezionati)

        End Sub

        ''' <summary>
        ''' Reloads the display after a change to Indice_oggetto. It then restores the current cell
        ''' and the selection that MemorizzaSelezioneCorrente saved, so that call must precede the
        ''' edit.
        ''' </summary>
        Public Sub AggiornaVettoreModificato(ByVal controlInt32 As Int32, ByVal Indice_oggetto As Int32, ByVal AggiornaTabella As Boolean)

            ' Recorded first, even when the vector flag is clear. BUTTON08 and the breakpoint
            ' buttons read it later.
            AppState.GridStates(controlInt32).MEMO_indice_oggetto_modificato = Indice_oggetto

            Dim VettoreValido As Boolean = CalibrationLoader.IsVectorFlagSet(controlInt32)

            ' The grid rebuild and the breakpoint-visibility update run whatever the flag, and the
            ' flag is passed on to both.
            CalibrationTreeBuilder.RebuildSortedGrid(controlInt32, Indice_oggetto, VettoreValido, False)
            CalibrationTreeBuilder.UpdateBreakpointVisibility(controlInt32, Indice_oggetto, VettoreValido, False)

            If VettoreValido Then

                ' The rest of the display refresh runs only while the vector flag is set.
                CalibrationLoader.ProcessBlockPoints(controlInt32, Indice_oggetto)
                CalibrationLoader.SetSelectionSilently(controlInt32)

                AppState.CalibEditors(controlInt32).Grid_Filter.AzzeraColoreBpSelezionato(Indice_oggetto)

                AppState.GridStates(controlInt32).MandatoryGridRefresh = True
                ' Clears slots 1 and 2 of LastDatoX_Grid, the same pair DisabilitaAssiY clears.
                AppState.GridStates(controlInt32).LastDatoX_Grid(1) = ""
                AppState.GridStates(controlInt32).LastDatoX_Grid(2) = ""

                CalibrationLoader.UpdateSelectionView(controlInt32)
                ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                Chart3D.Chart3DModule.RefreshIfValid(controlInt32)
                CalibrationLoader.UpdateToolbarButtons(controlInt32, Indice_oggetto)
                CalibrationLoader.UpdateCorrectionValues(controlInt32)

                ' Currow holds the Bp2 index and CurCol the Bp1 index, matching the (Bp2, Bp1)
                ' order of GetCurrentCellBPsIndexes.
                AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto, AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.Currow, AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.CurCol)

                ' Read after the cell is restored, so it refers to the restored cell, or is
                ' Nothing when no cell could be set.
                Dim CellaCorrente As DataGridViewCell = AppState.CalibEditors(controlInt32).Grid_Filter.CurrentCell

                ' The selection is cleared and only the current cell is reselected. The saved
                ' multi-cell selection is then applied on top.
                AppState.CalibEditors(controlInt32).Grid_Filter.ClearSelection()

                If Not IsNothing(CellaCorrente) Then
                    CellaCorrente.Selected = True
                    AppState.CalibEditors(controlInt32).Grid_Filter.CurrentCell = CellaCorrente
                End If

                AppState.CalibEditors(controlInt32).Grid_Filter.SetSelectedCells(Indice_oggetto, AppState.CalibEditors(controlInt32).SituazioneArrayCalibrazione.Selezionati)

            End If

            ' The table editor is refreshed only on request, but the checksum and reference
            ' comparison always are.
            If AggiornaTabella Then AggiornaTabellaEditor(controlInt32, VettoreValido)

            AggiornaChecksum(controlInt32)

            ' Compares using the tab's current indice_oggetto, not the Indice_oggetto parameter.
            CompareLogic.CompareWithReference(controlInt32, AppState.GridStates(controlInt32).indice_oggetto, True)

        End Sub

        ''' <summary>
        ''' Reopens the table editor for the tab's current object when needed. If VettoreValido is
        ''' True, it then reselects silently and refreshes the toolbar buttons. It reads the object
        ''' index itself instead of taking one as a parameter.
        ''' </summary>
        Public Sub AggiornaTabellaEditor(ByVal controlInt32 As Int32, ByVal VettoreValido As Boolean)

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto
            If Indice_oggetto = 0 Then Exit Sub

            ' The table editor is reopened only when ConfigFlags is off for this table type and
            ' the vector is out of sync with it.
            If Not CalibrationLoader.ConfigFlags(AppState.GridStates(controlInt32).Base.TabelType) Then
                If Not CalibrationLoader.IsVectorSynchronized(controlInt32, Indice_oggetto) Then
                    ' Only a positive index opens the editor, since index 0 has already returned
                    ' above.
                    If Indice_oggetto > 0 Then

                        CalibrationLoader.OpenTableEditor(AppShell.MainWindowHolder.frmMDI, controlInt32, Indice_oggetto, False)

                        If VettoreValido Then CalibrationLoader.SetSelectionSilently(controlInt32)
                        If VettoreValido Then CalibrationLoader.UpdateToolbarButtons(controlInt32, Indice_oggetto)

                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Copies the texts typed in the breakpoint panel, which Passa_Mode_Point_To_Point opened,
        ''' into Grid_Filter's headers. It then rebuilds the grid, tree and views and restores the
        ''' current cell. Finally it writes the resulting headers back into the panel and refreshes
        ''' the table editor and checksum. The current cell picks the axis: Bp2 0 for Bp1 and Bp1 0
        ''' for Bp2. When neither is 0, no header is copied, but the rebuild still runs.
        ''' </summary>
        Public Sub ApplicaIntestazioniBp(ByVal controlInt32 As Int32)

            ' When SuppressGridRefresh is True, the panel's values are not copied into the headers
            ' at all.
            If SuppressGridRefresh Then Exit Sub

            Dim Index_Bp2 As Int32
            Dim Index_Bp1 As Int32

            Dim Indice_oggetto As Int32 = AppState.GridStates(controlInt32).indice_oggetto
            If Indice_oggetto = 0 Then Exit Sub

            ' The current cell decides which axis's panel is read, so it has to be on the header
            ' line that was used to open the panel.
            AppState.CalibEditors(controlInt32).Grid_Filter.GetCurrentCellBPsIndexes(Index_Bp2, Index_Bp1)

            ' Copies the text edited in the breakpoint panel into Grid_Filter's headers. The panel
            ' used for each axis follows the ProtonicReversal mapping of
            ' Passa_Mode_Point_To_Point.
            If Index_Bp2 = 0 Then
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        ' Example: Bp1Count 3 reads rows 0 to 2 into headers 1 to 3. CStr turns an
                        ' empty cell value into an empty string.
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetBp1HeaderText(Index_BP, CStr(CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_BP - 1).Cells(0).Value))
                    Next
                Else
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        ' Row panel: cell Index_BP - 1 of the single row holds breakpoint
                        ' Index_BP.
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetBp1HeaderText(Index_BP, CStr(CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_BP - 1).Value))
                    Next
                End If
            ElseIf Index_Bp1 = 0 Then
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetBp2HeaderText(Index_BP, CStr(CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_BP - 1).Value))
                    Next
                Else
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        AppState.CalibEditors(controlInt32).Grid_Filter.SetBp2HeaderText(Index_BP, CStr(CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_BP - 1).Cells(0).Value))
                    Next
                End If
            End If

            ' The current cell sits at (1, 1) while the grid, tree and views are rebuilt. It is
            ' then put back at the indexes saved above.
            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto, 1, 1)

            ' Cell normalisation, breakpoint visibility, view visibility and silent reselection
            ' all run with the current cell at (1, 1).
            CalibrationLoader.NormalizeGridCells(controlInt32)
            CalibrationTreeBuilder.UpdateBreakpointVisibility(controlInt32, Indice_oggetto, True, False)
            CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)
            CalibrationLoader.SetSelectionSilently(controlInt32)

            ' Back to the saved (Bp2, Bp1), then view visibility is applied again for that cell.
            AppState.CalibEditors(controlInt32).Grid_Filter.SetCurrentCellCoordinates(Indice_oggetto, Index_Bp2, Index_Bp1)

            CalibrationLoader.ApplyViewVisibility(controlInt32, Indice_oggetto)

            ' Clears the flag set by value edits, so PrimoValoreDel handles selection changes
            ' again.
            AppState.GridStates(controlInt32).selchange_proibito = False

            If CalibrationLoader.IsVectorFlagSet(controlInt32) Then
                CalibrationLoader.UpdateSelectionView(controlInt32)
                ChartViewService.ChartModeManager.Chart2DSyncGraph(controlInt32)
                Chart3D.Chart3DModule.RefreshIfValid(controlInt32)
                CalibrationLoader.UpdateToolbarButtons(controlInt32, Indice_oggetto)
            End If

            ' Writes Grid_Filter's header text back into the panel, so the panel shows what
            ' Grid_Filter now holds.
            If Index_Bp2 = 0 Then
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        ' Reverse of the copy above, using the same ProtonicReversal mapping of
                        ' axis to panel.
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_BP - 1).Cells(0).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1HeaderText(Index_BP)
                    Next
                Else
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp1Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_BP - 1).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp1HeaderText(Index_BP)
                    Next
                End If
            ElseIf Index_Bp1 = 0 Then
                If AppState.CalibEditors(controlInt32).Grid_Filter.ProtonicReversal Then
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Row0, DataGridView).Rows(0).Cells(Index_BP - 1).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2HeaderText(Index_BP)
                    Next
                Else
                    For Index_BP As Int32 = 1 To AppState.CalibrationParams(controlInt32, Indice_oggetto).Bp2Count
                        CType(AppState.CalibEditors(controlInt32).BPGrid_Column0, DataGridView).Rows(Index_BP - 1).Cells(0).Value = AppState.CalibEditors(controlInt32).Grid_Filter.GetBp2HeaderText(Index_BP)
                    Next
                End If
            End If

            ' Reopens the table editor if needed and refreshes the checksum after the headers
            ' change.
            AggiornaTabellaEditor(controlInt32, True)
            AggiornaChecksum(controlInt32)

        End Sub

        ''' <summary>
        ''' Recomputes and shows the checksum label from a fresh descriptor filled by
        ''' LoadChecksumValues.
        ''' </summary>
        Public Sub AggiornaChecksum(ByVal controlInt32 As Int32)

            Dim index_primo_Bp1Displayed As Int32
            Dim index_primo_Bp2Displayed As Int32
            ' A new descriptor on every call, so nothing from an earlier checksum carries over.
            Dim Descrittore As New OggettoDescrittoreClass

            ' Fills the descriptor and the first displayed Bp1 and Bp2 indexes, which are then
            ' handed to ShowChecksumLabel.
            CalibrationLoader.LoadChecksumValues(controlInt32, Descrittore, index_primo_Bp1Displayed, index_primo_Bp2Displayed, False)
            CalibrationLoader.ShowChecksumLabel(controlInt32, Descrittore, index_primo_Bp1Displayed, index_primo_Bp2Displayed)

        End Sub

        ''' <summary>
        ''' Reloads the vector for the tree's selected node. For device tables (TabelType 1) it
        ''' reads the block from the device first. It then reruns cell-enter handling, keeps
        ''' BUTTON20 and BUTTON04 in step, and calls AggiornaVettoreModificato. Returns False when
        ''' no node is selected, the node's ManagementIndex is 0, the vector flag is clear or the
        ''' device read fails.
        ''' </summary>
        Public Function CaricaVettoreSelezionato(ByVal controlInt32 As Int32) As Boolean

            Dim Annulla As Boolean

            If AppState.CalibEditors(controlInt32).ElencoGruppiEOggettiTreeDEV.SelectedNode Is Nothing Then
                CaricaVettoreSelezionato = False
            Else
                Dim Nodo As MemoryBlockReader.NodeTag = CType(AppState.CalibEditors(controlInt32).ElencoGruppiEOggettiTreeDEV.SelectedNode.DataKey, MemoryBlockReader.NodeTag)
                ' The node tag's ManagementIndex is used as the object index. 0 returns False.
                Dim Indice_oggetto As Int32 = Nodo.ManagementIndex

                If Indice_oggetto = 0 Then
                    CaricaVettoreSelezionato = False
                Else
                    ' Returns the default False without loading when the vector flag is not set.
                    If Not CalibrationLoader.IsVectorFlagSet(controlInt32) Then Exit Function

                    MemorizzaSelezioneCorrente(controlInt32)

                    ' For device tables the block is read from the device first. A failed read
                    ' returns False before any state changes.
                    If AppState.GridStates(controlInt32).Base.TabelType = 1 Then
                        If Not DeviceAccessor.FkO0neeMQ(controlInt32,
                                                        AppState.GridStates(controlInt32).Base.Devicename,
                                                        AppState.GridStates(controlInt32).Base.Calibration1BasedIndex,
                                                        AppState.GridStates(controlInt32).Base.ContenutoCampoPerAperturaMappa,
                                                        AppState.GridStates(controlInt32).Base.IndirizzoAssolutoWwTabSelezionata,
                                                        Annulla, False) Then
                            CaricaVettoreSelezionato = False
                            Exit Function
                        End If
                    End If

                    CaricaVettoreSelezionato = True

                    ' GiaLetto is cleared for the object before cell-enter handling runs.
                    AppState.CalibrationParams(controlInt32, Indice_oggetto).GiaLetto = False

                    ' BUTTON20 and BUTTON04 states are captured before HandleCellEnter, which can
                    ' change them.
                    Dim Button20Attivo As Boolean = ToolbarItemHelper.IsItemChecked(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON20"))
                    Dim Button04Attivo As Boolean = ToolbarItemHelper.IsItemChecked(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON04"))

                    CalibrationLoader.SyncReferenceSelectedIndex(controlInt32)
                    CalibrationLoader.HandleCellEnter(controlInt32, AppState.CalibEditors(controlInt32).ElencoGruppiEOggettiTreeDEV.SelectedNode, True)

                    ' If HandleCellEnter changed BUTTON20's state, DisabilitaAssiY toggles
                    ' WordValidFlags once more.
                    If Not (Button20Attivo = ToolbarItemHelper.IsItemChecked(AppState.CalibEditors(controlInt32).ToolStripVettore.Items("BUTTON20"))) Then
                        DisabilitaAssiY(controlInt32)
                    End If

                    ' ApplyToolbarState runs again when BUTTON04 was checked before
                    ' HandleCellEnter.
                    If Button04Attivo Then CalibrationLoader.ApplyToolbarState(controlInt32)

                    ' Records the object, restores the selection saved above, and reopens the
                    ' table editor if the vector is out of sync.
                    AggiornaVettoreModificato(controlInt32, Indice_oggetto, True)

                    CaricaVettoreSelezionato = True
                End If
            End If

        End Function

        ''' <summary>
        ''' Sets the main window's minimum width from the number of open editors. The minimum height
        ''' is kept as it is.
        ''' </summary>
        Public Sub AggiornaDimensioneMinimaMDI()

            If CalibrationEvents.AppState.CountLoadedEditorWindows() > 0 Then
                Dim Dimensione As System.Drawing.Size = AppShell.MainWindowHolder.frmMDI.MinimumSize
                ' The minimum width is 350 per open editor, and never below 350. Example: 3
                ' editors give 1050. Only the width changes.
                Dimensione.Width = CalibrationEvents.AppState.CountLoadedEditorWindows() * 350
                AppShell.MainWindowHolder.frmMDI.MinimumSize = Dimensione
            Else
                Dim Dimensione As System.Drawing.Size = AppShell.MainWindowHolder.frmMDI.MinimumSize
                ' With no editor open, the width falls back to the floor of 350.
                Dimensione.Width = 350
                AppShell.MainWindowHolder.frmMDI.MinimumSize = Dimensione
            End If

        End Sub

    End Module

End Namespace
