' Implements the calibration-array editor's grid and edit-options handlers: applying an edit to
' the grid's array, handling Enter in the grid, validating the increment inputs, keeping the Abs
' and Perc check boxes opposite, and saving or restoring layout settings. Both edit paths follow
' the same sequence. Each calls PrimaDiModificaSu_Grid_New, then Grid_Key_Filter_Edit_Data_ready,
' then AppContext.AppContext.GridFilterService.InizializzaDati with a fresh byte table and an
' empty change vector, and finally reads the results back through RecuperaDatiModificati.
' FormStates(_currentIndex).selchange_proibito is held True for the whole sequence. Most handlers
' return early until FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE is set for the current index.
Imports System.ComponentModel
Imports TalvaLor
Imports GallaNor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports CalneZa.EvneZa
Imports ECTColorPicker
Imports System.Data.OleDb
Imports DevComponents.Editors
Imports DorroLio
Imports ECTSCLibrary
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStop
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    Private _descriptor As CalneZa.OggettoDescrittoreClass
    ''' <summary>
    ''' Array content shared with GridFilterService: it is passed to InizializzaDati and then to
    ''' RecuperaDatiModificati in both edit paths.
    ''' </summary>
    Private _arrayContent As TalvaLor.ContenutoArray

#Region "Calibrationarray"
    ''' <summary>
    ''' Applies the pending edit without going through Grid_key_filter and without calling
    ''' DopoModificaSu_Grid_New. It writes the changed parts to the device only when the service
    ''' reports the change vector as altered. In that case it also summarises the changed address
    ''' range and sends it to the main menu.
    ''' </summary>
    Public Sub scrivi_ARRAY_MACRO()

        ' These locals are only handed to Grid_Key_Filter_Edit_Data_ready here. The Enter path in
        ' Grid_KeyPress_codice declares the same set and also forwards it to Grid_key_filter.
        Dim RIGA_COLONNA_RAPIDO As Integer
        Dim RIGA_COLONNA_LENTO As Integer
        Dim CONVERTER_VALORI As New ScaleConverter
        Dim VALORE_INGEGNERISTICO_RAPIDO As Double
        Dim VALORE_INGEGNERISTICO_LENTO As Double
        Dim NOME_VARIABILE_H_RAPIDO As String = ""
        Dim NOME_VARIABILE_H_LENTO As String = ""
        Dim CHIAVE_BREAKPOINT_RAPIDO As String = ""
        Dim TABELLA_INDICI_BREAKPOINT_RAPIDO As New List(Of EvneZa.GridBPsIndexes)
        Dim TEMPO_RAPIDO As Double
        Dim TEMPO_LENTO As Double
        Dim NOME_VARIABILE_X_RAPIDO As String = ""
        Dim NOME_VARIABILE_X_LENTO As String = ""
        Dim CHIAVE_GRUPPO_RAPIDO As String = ""
        Dim TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO(-1) As Double
        Dim NOME_VARIABILE_Y_RAPIDO As String = ""
        Dim NOME_VARIABILE_Y_LENTO As String = ""
        Dim CHIAVE_RIGA_RAPIDO As String = ""
        Dim TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO(-1) As Double

        ' Must run before the readiness check, matching the order used by the Enter path.
        PrimaDiModificaSu_Grid_New()

        ' The two -1 arguments are passed unchanged. When the check returns False, nothing below
        ' runs and selchange_proibito is left untouched.
        If (Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, RIGA_COLONNA_RAPIDO, RIGA_COLONNA_LENTO, CONVERTER_VALORI, VALORE_INGEGNERISTICO_RAPIDO, VALORE_INGEGNERISTICO_LENTO, NOME_VARIABILE_H_RAPIDO, NOME_VARIABILE_H_LENTO, CHIAVE_BREAKPOINT_RAPIDO, TABELLA_INDICI_BREAKPOINT_RAPIDO, TEMPO_RAPIDO, TEMPO_LENTO, NOME_VARIABILE_X_RAPIDO, NOME_VARIABILE_X_LENTO, CHIAVE_GRUPPO_RAPIDO, TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO, NOME_VARIABILE_Y_RAPIDO, NOME_VARIABILE_Y_LENTO, CHIAVE_RIGA_RAPIDO, TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO) = True) Then


            ' Raised for the whole edit and lowered again only at the end of this branch.
            MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True

            Dim tabellaOUT(-1) As Byte 'tabella che viene alla fine salvata nel DB
            ' The output table is sized to num_bytes_tabella of the current form state before the
            ' service receives it.
            CreaTabella0Based(tabellaOUT, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)
            Dim vettoreModifiche(-1) As EvneZa.ModifiedByteInfo 'tabella che viene alla fine trasmessa alla centralina
            Dim BooleanaModificaPC As Boolean

            ' Snapshot of the modified flag, handed to the service and copied back into
            ' _dataModified after RecuperaDatiModificati.
            BooleanaModificaPC = _dataModified


            ' Always uses Devices(0). The byte order (LSBMSB) is looked up by the Devicename of
            ' the current form state. Grid size and breakpoint counts come from the control and
            ' tipo_oggetto_descrittore at call time.
            AppContext.AppContext.GridFilterService.InizializzaDati(0, MelriZaCommonModule.FormStates(_currentIndex).Base, vettoreModifiche, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MelriZaCommonModule.ThresholdLevel, _arrayContent, tabellaOUT, BooleanaModificaPC, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, HeaderHeight, Me.GetRowCount2(), Me.GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, MelriZaCommonModule.NextIndex, MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio)
            Dim OperazioniSuSpecificheParti As Boolean = False


            ' The device write, and the address summary after it, happen only when
            ' Vettore_immutato reports a change.
            If (Not AppContext.AppContext.GridFilterService.Vettore_immutato()) Then
                SCRIVI_IN_CENTRALINA_PARTI_ARRAY_MODIFICATE(My.Forms.frmMDI)
                'segno d'aver effettuato operazioni sulle parti in gestore array
                OperazioniSuSpecificheParti = True
            End If

            ' ripresa tabellaOUT e vettoreModifiche
            ' insieme alle varie variabili utili per capire se ci sono state modifiche
            AppContext.AppContext.GridFilterService.RecuperaDatiModificati(_arrayContent, tabellaOUT, BooleanaModificaPC, vettoreModifiche)
            ' The value table is rebuilt from tabellaOUT as left by RecuperaDatiModificati, so the
            ' grid reflects what the service produced.
            RiCreaTabellaValori(tabellaOUT)
            _dataModified = BooleanaModificaPC


            ' Without a device write, the address range is not computed and nothing is sent to the
            ' main menu.
            If (OperazioniSuSpecificheParti = True) Then

                ' The minimum starts at the largest UInt32 and the maximum at 0, so the first
                ' change sets both.
                Dim IndirizzoMinimo As UInt32 = &HFFFFFFFFUI
                Dim indirizzoMassimo As UInt32 = 0

                ' The start address is stored before the loop because every change offset is added
                ' to it to form an absolute address.
                MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.CalibrationStartAddress = MelriZaCommonModule.FormStates(_currentIndex).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue

                ' With an empty change vector, the range fields are not updated and no
                ' notification is sent.
                If (vettoreModifiche.Length > 0) Then


                    ' One pass finds the lowest and highest absolute address touched, whatever
                    ' order the changes come in.
                    For indice As Integer = 0 To vettoreModifiche.Length - 1

                        Dim info As EvneZa.ModifiedByteInfo = vettoreModifiche(indice)

                        If (IndirizzoMinimo > CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset, UInt32)) Then
                            IndirizzoMinimo = CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset, UInt32)
                        End If

                        If (indirizzoMassimo < CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset, UInt32)) Then
                            indirizzoMassimo = CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.CalibrationStartAddress + info.offset, UInt32)
                        End If

                    Next

                    ' Example: start &H1000 with offsets 4, 10 and 7 gives minimum &H1004 and
                    ' maximum &H100A, so the size below is 7 bytes, inclusive of both ends.
                    MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.ChangedMemoryAreaStartAddress = IndirizzoMinimo
                    MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio.ChangedMemoryAreaSize = indirizzoMassimo - IndirizzoMinimo + 1

                    ' The whole change vector is forwarded together with the address range just
                    ' stored. The literal 1300 is passed as given.
                    CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio, 1300, vettoreModifiche)

                End If

            End If

            ' Re-enables selection handling once the edit and any notification are finished.
            MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False

        End If

    End Sub

    ''' <summary>
    ''' Grid key presses are funnelled into Grid_KeyPress_codice by character code.
    ''' </summary>
    Private Sub OnGridKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Grid_New.KeyPress


        ' Marking the carriage return handled stops the grid from processing that character
        ' further.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
        End If


        Dim index As Integer
        index = _currentIndex
        ' AscW(Chr(13)) is 13, which equals Keys.Enter, so a Return key press reaches the Enter
        ' case below. Other characters map to Keys values that the Select there ignores.
        Call Grid_KeyPress_codice(CType(AscW(e.KeyChar), Keys))


    End Sub
    ''' <summary>
    ''' Public, so callers other than the grid's KeyPress handler can trigger the same Enter
    ''' processing by passing Keys.Enter.
    ''' </summary>
    Public Sub Grid_KeyPress_codice(ByVal KeyCode As Keys)

        Dim RIGA As Integer
        Dim colonna As Integer

        GetCurrentCell(RIGA, colonna)

        ' Keys are ignored when the current cell is at row 0 and column 0.
        If (RIGA = 0 And colonna = 0) Then
            Return
        End If


        ' When the grid is not dirty, the current cell is pushed to at least row GetRowCount2 and
        ' column GetColumnCount2. Each SetCurrentCell call uses the row and column read before
        ' either move.
        If (IsDirty = False) Then
            If (RIGA < Me.GetRowCount2) Then
                SetCurrentCell(Me.GetRowCount2, colonna)
            End If

            If (colonna < Me.GetColumnCount2) Then
                SetCurrentCell(RIGA, Me.GetColumnCount2)
            End If
        End If


        ' While one of the three value input boxes has focus, Enter is left to that box and the
        ' grid edit is skipped.
        If (Valore_input_diretto.Focused = False And correzione_assoluta_valore.Focused = False And correzione_percentuale_valore.Focused = False) Then

            Dim RIGA_COLONNA_RAPIDO As Integer
            Dim RIGA_COLONNA_LENTO As Integer
            Dim CONVERTER_VALORI As ScaleConverter
            Dim VALORE_INGEGNERISTICO_RAPIDO As Double
            Dim VALORE_INGEGNERISTICO_LENTO As Double
            Dim NOME_VARIABILE_H_RAPIDO As String
            Dim NOME_VARIABILE_H_LENTO As String
            Dim CHIAVE_BREAKPOINT_RAPIDO As String
            Dim TABELLA_INDICI_BREAKPOINT_RAPIDO As List(Of EvneZa.GridBPsIndexes)
            Dim TEMPO_RAPIDO As Double
            Dim TEMPO_LENTO As Double
            Dim NOME_VARIABILE_X_RAPIDO As String
            Dim NOME_VARIABILE_X_LENTO As String
            Dim CHIAVE_GRUPPO_RAPIDO As String
            Dim TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO() As Double
            Dim NOME_VARIABILE_Y_RAPIDO As String
            Dim NOME_VARIABILE_Y_LENTO As String
            Dim CHIAVE_RIGA_RAPIDO As String
            Dim TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO() As Double

            Select Case KeyCode

                Case Keys.Enter

                    ' These locals have no initialiser, so the Enter case sets them to empty
                    ' values before they are passed by name to the two filter calls.
                    CONVERTER_VALORI = New ScaleConverter
                    NOME_VARIABILE_H_RAPIDO = ""
                    NOME_VARIABILE_H_LENTO = ""
                    CHIAVE_BREAKPOINT_RAPIDO = ""
                    TABELLA_INDICI_BREAKPOINT_RAPIDO = New List(Of EvneZa.GridBPsIndexes)
                    NOME_VARIABILE_X_RAPIDO = ""
                    NOME_VARIABILE_X_LENTO = ""
                    CHIAVE_GRUPPO_RAPIDO = ""
                    TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO = New Double(-1) {}
                    NOME_VARIABILE_Y_RAPIDO = ""
                    NOME_VARIABILE_Y_LENTO = ""
                    CHIAVE_RIGA_RAPIDO = ""
                    TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO = New Double(-1) {}

                    ' Same preparation step as scrivi_ARRAY_MACRO, done before the readiness
                    ' check.
                    PrimaDiModificaSu_Grid_New()

                    ' Same readiness check as scrivi_ARRAY_MACRO. The values it sees in these
                    ' locals are later forwarded to Grid_key_filter.
                    If (Grid_Key_Filter_Edit_Data_ready(_currentIndex, -1, -1, RIGA_COLONNA_RAPIDO, RIGA_COLONNA_LENTO, CONVERTER_VALORI, VALORE_INGEGNERISTICO_RAPIDO, VALORE_INGEGNERISTICO_LENTO, NOME_VARIABILE_H_RAPIDO, NOME_VARIABILE_H_LENTO, CHIAVE_BREAKPOINT_RAPIDO, TABELLA_INDICI_BREAKPOINT_RAPIDO, TEMPO_RAPIDO, TEMPO_LENTO, NOME_VARIABILE_X_RAPIDO, NOME_VARIABILE_X_LENTO, CHIAVE_GRUPPO_RAPIDO, TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO, NOME_VARIABILE_Y_RAPIDO, NOME_VARIABILE_Y_LENTO, CHIAVE_RIGA_RAPIDO, TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO) = True) Then


                        MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = True

                        Dim tabellaOUT(-1) As Byte 'tabella che viene alla fine salvata nel DB
                        CreaTabella0Based(tabellaOUT, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)
                        Dim vettoreModifiche(-1) As EvneZa.ModifiedByteInfo 'tabella che viene alla fine trasmessa alla centralina
                        Dim BooleanaModificaPC As Boolean

                        BooleanaModificaPC = _dataModified


                        ' The service is primed with exactly the same arguments as in
                        ' scrivi_ARRAY_MACRO before Grid_key_filter uses it.
                        AppContext.AppContext.GridFilterService.InizializzaDati(0, MelriZaCommonModule.FormStates(_currentIndex).Base, vettoreModifiche, AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, Me, tipo_oggetto_descrittore, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MelriZaCommonModule.ThresholdLevel, _arrayContent, tabellaOUT, BooleanaModificaPC, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(_currentIndex).Base.Devicename).LSBMSB, PendingCount, HeaderHeight, Me.GetRowCount2(), Me.GetColumnCount2(), tipo_oggetto_descrittore.Bp2Count, tipo_oggetto_descrittore.Bp1Count, IsRefreshing, MelriZaCommonModule.NextIndex, MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio)


                        ' Grid_key_filter receives the main form, IsDirty, the literal 7, the
                        ' prepared locals and the three edit boxes. Results are read back only
                        ' when it returns True.
                        If (AppContext.AppContext.GridFilterService.Grid_key_filter(AppContext.AppContext.MainForm, IsDirty, 7, RIGA_COLONNA_RAPIDO, RIGA_COLONNA_LENTO, CONVERTER_VALORI, VALORE_INGEGNERISTICO_RAPIDO, VALORE_INGEGNERISTICO_LENTO, NOME_VARIABILE_H_RAPIDO, NOME_VARIABILE_H_LENTO, CHIAVE_BREAKPOINT_RAPIDO, TABELLA_INDICI_BREAKPOINT_RAPIDO, TEMPO_RAPIDO, TEMPO_LENTO, NOME_VARIABILE_X_RAPIDO, NOME_VARIABILE_X_LENTO, CHIAVE_GRUPPO_RAPIDO, TABELLA_INDICI_BPGRUPPO_NUOVO_RAPIDO, NOME_VARIABILE_Y_RAPIDO, NOME_VARIABILE_Y_LENTO, CHIAVE_RIGA_RAPIDO, TABELLA_INDICI_BPRIGA_NUOVO_RAPIDO, correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) = True) Then

                            ' ripresa tabellaOUT e vettoreModifiche
                            ' insieme alle varie variabili utili per capire se ci sono state modifiche
                            AppContext.AppContext.GridFilterService.RecuperaDatiModificati(_arrayContent, tabellaOUT, BooleanaModificaPC, vettoreModifiche)
                            ' The table is rebuilt and _dataModified updated only after a
                            ' successful filter, in the same order as scrivi_ARRAY_MACRO.
                            RiCreaTabellaValori(tabellaOUT)
                            _dataModified = BooleanaModificaPC


                            ' The post-edit step runs only in this path, not in
                            ' scrivi_ARRAY_MACRO.
                            DopoModificaSu_Grid_New()


                        End If

                        ' Reset whether or not Grid_key_filter succeeded, since it was raised
                        ' before that call.
                        MelriZaCommonModule.FormStates(_currentIndex).selchange_proibito = False

                    End If

            End Select

        End If


    End Sub

    ''' <summary>
    ''' Forwards key-downs from editor controls to Form_Editor_KeyDown once the form has fully
    ''' loaded.
    ''' </summary>
    Private Sub OnEditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim index As Integer
        Dim numerotastoCR As Integer
        Dim numerotastoSH As Integer
        numerotastoCR = e.KeyCode
        ' KeyData keeps the modifier flags above bit 16, so dividing by 65536 leaves only them.
        ' Example: Shift+Enter is &H1000D (65549), giving 1; Ctrl alone gives 2 and Alt alone 4.
        numerotastoSH = e.KeyData \ 65536
        index = _currentIndex

        ' The control name is upper-cased, so a sender named "Parti" or "parti" is skipped as
        ' well.
        Select Case CType(sender, Control).Name.ToUpper

            Case "PARTI"
                Exit Sub
        End Select

        If (MelriZaCommonModule.FormStates(index).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub
        ' e.KeyCode carries the key without modifiers, while numerotastoSH carries the modifier
        ' bits computed above.
        Call Form_Editor_KeyDown(e, e.KeyCode, numerotastoSH)

    End Sub

    ''' <summary>
    ''' Switches the grid/3D-chart split to horizontal, redraws the chart, and records the choice
    ''' both in AppContext.AppContext.Chart3DVertical and in the saved settings.
    ''' </summary>
    Private Sub OnSplitHorizontalClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonALH.Click
        SplitGridE3d.Orientation = Orientation.Horizontal
        Call Chart3D_aggiorna_grafico3d(False)
        AppContext.AppContext.Chart3DVertical = False
        Call RegolaSplitteDistance3d()

        ' Stores "0" under Editor_3DChart_Alignment/Vertical, matching Chart3DVertical = False set
        ' above.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor_3DChart_Alignment", "Vertical", "0", False, False)

    End Sub

    ''' <summary>
    ''' Mirror of OnSplitHorizontalClick for the vertical layout.
    ''' </summary>
    Private Sub OnSplitVerticalClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonALV.Click
        SplitGridE3d.Orientation = Orientation.Vertical
        Call Chart3D_aggiorna_grafico3d(False)
        AppContext.AppContext.Chart3DVertical = True
        Call RegolaSplitteDistance3d()

        ' Stores "1", matching Chart3DVertical = True set above.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor_3DChart_Alignment", "Vertical", "1", False, False)

    End Sub

    ''' <summary>
    ''' Persists the edit-options panel state whenever it is expanded or collapsed after loading.
    ''' </summary>
    Private Sub OnEditOptionsExpandedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs) Handles GridExpandableSplitter.ExpandedChanged

        ' Guards against running before a form index exists or while the form is still loading,
        ' when the splitter may be toggled programmatically.
        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub

        EditOptions.Refresh()

        ' Read back by CaricaSettaggioDiDefaultDiGridExpandableSplitter, which opens the panel
        ' only when the stored value is 1.
        AppContext.AppContext.DeviceCatalog.Salva_Settaggi(
            AppContext.AppContext.RemoteDeviceManager,
            AppContext.AppContext.AlterDeviceMode,
            ClientHelpers.ClientUtilityModule.LastDeviceName,
            "Editor",
            "EditOptionsVisible",
            BoolToInt01(GridExpandableSplitter.Expanded),
            False,
            False)

    End Sub

    Private Sub OnSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles GridExpandableSplitter.SplitterMoved

        EditOptions.Refresh()

    End Sub
    Private Sub OnAbsIncKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then ' Carriage Return
            Call ValidateAbsIncDI()
        End If
    End Sub

    Private Sub OnAbsIncValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Call ValidateAbsIncDI()
    End Sub


    ''' <summary>
    ''' Snaps AbsIncDI to a value the array element can actually store. It converts the input to its
    ''' binary form using the element's byte count and sign, then converts it back to engineering
    ''' units.
    ''' </summary>
    Sub ValidateAbsIncDI()
        'Verifico che il controllo sia caricato
        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub

        Dim Valid As Double, l As ULong
        Dim INDICE As Integer = _currentIndex
        Dim Dvg As DataGridViewCell = Grid_New.CurrentCell

        'individuo la riga e la colonna correntemente selezionata
        Dim RIGA As Integer
        Dim colonna As Integer
        GetCurrentCell(RIGA, colonna)

        'Get the current input value in the control
        Valid = AbsIncDI.Value

        Dim CONVERTER_di_decodifica_in_ingegneristico As New ScaleConverter
        CONVERTER_di_decodifica_in_ingegneristico = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone()
        With tipo_oggetto_descrittore
            ' Round trip through the scaling object: engineering value to binary, then binary back
            ' to engineering value. A value between two storable steps therefore comes back as one
            ' of them.
            l = CONVERTER_di_decodifica_in_ingegneristico.Ingtobin_X(Valid, .BytesSingolaVar, .Signed, False)
            Valid = CONVERTER_di_decodifica_in_ingegneristico.Bintoing_X(l, .BytesSingolaVar, .Signed)
        End With

        'modifica serve a forzare taglio decimali con la stessa precisione del valore che andrà in memoria
        'serve ad evitare problemi di modifiche non percepite di un bin su JSon
        AbsIncDI.Value = Valid
    End Sub

    Private Sub OnAbsShiftIncKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then ' Carriage Return
            Call ValidateAbsShiftincDI()
        End If
    End Sub

    Private Sub OnAbsShiftIncValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Call ValidateAbsShiftincDI()
    End Sub

    ''' <summary>
    ''' Same storable-value snapping as ValidateAbsIncDI, applied to AbsShiftIncDI.
    ''' </summary>
    Sub ValidateAbsShiftincDI()
        'Verifico che il controllo sia caricato
        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub

        Dim Valid As Double, l As ULong

        Dim INDICE As Integer = _currentIndex
        Dim Dvg As DataGridViewCell = Grid_New.CurrentCell

        'individuo la riga e la colonna correntemente selezionata
        Dim RIGA As Integer
        Dim colonna As Integer
        GetCurrentCell(RIGA, colonna)

        'Get the current input value in the control
        Valid = AbsShiftIncDI.Value

        Dim CONVERTER_di_decodifica_in_ingegneristico As New ScaleConverter
        CONVERTER_di_decodifica_in_ingegneristico = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone()
        With tipo_oggetto_descrittore
            l = CONVERTER_di_decodifica_in_ingegneristico.Ingtobin_X(Valid, .BytesSingolaVar, .Signed, False)
            Valid = CONVERTER_di_decodifica_in_ingegneristico.Bintoing_X(l, .BytesSingolaVar, .Signed)
        End With

        AbsShiftIncDI.Value = Valid

    End Sub

    ''' <summary>
    ''' Keeps the two check boxes opposite. Setting the other box triggers its handler, which
    ''' assigns the value it already has, so no further change event follows and the pair does not
    ''' loop.
    ''' </summary>
    Private Sub OnAbsCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub
        Dim INDICE As Integer = _currentIndex
        ' During loading this sync is skipped, which is why
        ' CaricaParametriDiModificaInEditParameters sets both boxes explicitly.
        PercCheckBox.Checked = Not (AbsCheckBox.Checked)

    End Sub
    Private Sub OnPercCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub
        Dim INDICE As Integer = _currentIndex
        AbsCheckBox.Checked = Not (PercCheckBox.Checked)

    End Sub
    Private Sub OnPercKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If (e.KeyCode = Keys.Enter) Then ' Carriage Return
            Call ValidatePercDI()
        End If
    End Sub

    Private Sub OnPercValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Call ValidatePercDI()
    End Sub
    ''' <summary>
    ''' Snaps PercDI onto the grid MinValue + k * Increment, where k is rounded by CLng (nearest,
    ''' with ties to even).
    ''' </summary>
    Sub ValidatePercDI()
        'Verifico che il controllo sia caricato
        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub

        Dim Valid As Double 'dichiarazione di variabile valida in double
        Dim l As Long 'dichiarazione di un intero chiamato l

        'prendo il valore di PercDi e lo metto in valid
        Valid = PercDI.Value

        'serve a limitare le cifre dopo la virgola al passo dell'incremento
        l = CLng((Valid - PercDI.MinValue) / PercDI.Increment)
        ' Example: MinValue 0.5 and Increment 0.5 with input 1.8 gives (1.3 / 0.5) = 2.6, rounded
        ' to 3, so the result is 0.5 + 1.5 = 2.0. An input of 1.25 gives 1.5, rounded to 2, so the
        ' result is 1.5.
        Valid = PercDI.MinValue + l * PercDI.Increment

        'qua setto value di PercDi con il valore preso prima
        PercDI.Value = Valid
    End Sub
    Private Sub OnPercShiftKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then ' Carriage Return
            Call ValidatePercShiftDI()
        End If
    End Sub

    Private Sub OnPercShiftValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Call ValidatePercShiftDI()
    End Sub

    ''' <summary>
    ''' Same step snapping as ValidatePercDI, applied to PercShiftDI.
    ''' </summary>
    Sub ValidatePercShiftDI()
        'Verifico che il controllo sia caricato
        If (_currentIndex < 0) Then Exit Sub
        If (MelriZaCommonModule.FormStates(_currentIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False) Then Exit Sub

        Dim Valid As Double
        Dim l As Long

        Valid = PercShiftDI.Value

        ' Calculate the discrete resolution
        l = CLng((Valid - PercShiftDI.MinValue) / PercShiftDI.Increment)
        ' Increment must be non-zero, since it divides the offset from MinValue above.
        Valid = PercShiftDI.MinValue + l * PercShiftDI.Increment
        PercShiftDI.Value = Valid
    End Sub

    ''' <summary>
    ''' Loads the descriptor's change settings into the edit-option controls. For each input,
    ''' MinValue equals Increment, so every snapped value is a whole multiple of the minimum
    ''' increment.
    ''' </summary>
    Public Sub CaricaParametriDiModificaInEditParameters()

        ' Both boxes are set directly because the sync handlers do nothing while the form is still
        ' loading.
        AbsCheckBox.Checked = Not (tipo_oggetto_descrittore.PercentChange)
        PercCheckBox.Checked = tipo_oggetto_descrittore.PercentChange

        AbsIncDI.Value = tipo_oggetto_descrittore.IncrementoIngBase
        AbsIncDI.Increment = tipo_oggetto_descrittore.IncrementoIngMinimo
        AbsIncDI.MinValue = tipo_oggetto_descrittore.IncrementoIngMinimo
        ' The "0.####" format shows up to four decimals and drops trailing zeros.
        AbsIncDI.DisplayFormat = "0.####"

        AbsShiftIncDI.Value = tipo_oggetto_descrittore.IncrementoIngShift
        AbsShiftIncDI.Increment = tipo_oggetto_descrittore.IncrementoIngMinimo
        AbsShiftIncDI.MinValue = tipo_oggetto_descrittore.IncrementoIngMinimo
        AbsShiftIncDI.DisplayFormat = "0.####"

        PercDI.Value = tipo_oggetto_descrittore.IncrementoPercBase
        PercDI.Increment = tipo_oggetto_descrittore.IncrementoPercMinimo
        PercDI.MinValue = tipo_oggetto_descrittore.IncrementoPercMinimo
        ' Only the percentage inputs get an upper bound; the absolute ones have no MaxValue set
        ' here.
        PercDI.MaxValue = 100
        PercDI.DisplayFormat = "0.####"

        PercShiftDI.Value = tipo_oggetto_descrittore.IncrementoPercShift
        PercShiftDI.Increment = tipo_oggetto_descrittore.IncrementoPercMinimo
        PercShiftDI.MinValue = tipo_oggetto_descrittore.IncrementoPercMinimo
        PercShiftDI.MaxValue = 100
        PercShiftDI.DisplayFormat = "0.####"

    End Sub


    ''' <summary>
    ''' Restores the edit-options panel from the saved Editor/EditOptionsVisible setting written by
    ''' OnEditOptionsExpandedChanged.
    ''' </summary>
    Public Sub CaricaSettaggioDiDefaultDiGridExpandableSplitter()

        ' Stays 0 when loading fails, so the panel falls back to collapsed.
        Dim stato_istituzionale As Integer = 0 '1=aperto, altrimenti chiuso

        Try

            stato_istituzionale = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Editor", "EditOptionsVisible", False)

        Catch ex As Exception
            ' Load errors are only printed; execution continues with the default value.
            SuperDebugPrint(ex.Message)
        End Try

        ' Only a stored value of exactly 1 opens the panel. Visibility and expansion are set
        ' together in both branches.
        If (stato_istituzionale = 1) Then
            GridExpandableSplitter.ExpandableControl.Visible = True
            GridExpandableSplitter.Expanded = True
        Else
            GridExpandableSplitter.ExpandableControl.Visible = False
            GridExpandableSplitter.Expanded = False
        End If

    End Sub
#End Region


End Class
End Namespace
