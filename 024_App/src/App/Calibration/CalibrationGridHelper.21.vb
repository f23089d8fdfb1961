Imports AppState.CalibrationGlobals
Imports CalneZa

Namespace App.Calibration
Partial Module CalibrationGridHelper

  ''' <summary>
  ''' Fills the value grid of a one-row table from the stored calibration image. Apart from how each
  ''' element is read, this matches LoadVectorFromDevice step for step, so a change here usually
  ''' belongs in both. With Chiamata_da_sblocco set, the pre-confirm memo and the final toolbar
  ''' refresh are left untouched.
  ''' </summary>
  Public Sub LoadVectorFromTable(ByVal key_gruppo As Integer, ByVal indice_oggetto As Integer, Optional ByVal Chiamata_da_sblocco As Boolean = False)
    Dim Testo_stringa As String
    Dim CicloContatore As Integer
    Dim byte_temp As Byte
    Dim CaricatoComeDouble As Double
    Dim RaggruppaBp2 As Integer
    Dim FlagValoreTemp As Boolean

    Dim SistemaNumerazione As Boolean = True

    CalibrationMenus(key_gruppo).Grid_Filter.ProtonicReversal = (RowCount = 1)

    HideFilterGrid(key_gruppo)
    SetBp3dPanel(key_gruppo, False)
    ' A 0% height collapses the first layout row, so only the value grid stays visible.
    CalibrationMenus(key_gruppo).LayOutVettore.RowStyles(0).Height = 0%
    CalibrationMenus(key_gruppo).LayOutVettore.Refresh()

    '---------- RIEMPIE LE PROPERTY PER LA GESTIONE FILTER (BP2 - BP1...) --------------------

    LoadObjectDescriptor(key_gruppo, indice_oggetto)

    ClearAnimationChannelTitles(key_gruppo)
    With Calibrations(key_gruppo).OGGETTI_ARRAY(indice_oggetto)

      ' Inizializza la griglia con la numerazione di default e svuota le caselle da testo, le riempie dopo uno ad uno
      ' nella routine chiamante
      SetBreakpointCount(key_gruppo, 1, .Bp1Count, .riga(2).Format)

      ResetFilterHeaderHeight(key_gruppo)
      ' Only column 0 of the value row is coloured here. The loop further down colours columns 1
      ' to Bp1Count, so the whole row ends up in COLORE_VALORI.
      CalibrationMenus(key_gruppo).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

      Testo_stringa = " " + Trim(.riga(3).VarName) + " "
      ' Column 0 holds the variable name, so element i goes into grid column i + 1.
      CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(1, 0, Testo_stringa, "")
      CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(0, 0, "", "")

      ' ---------- RIEMPIE LA VETTORE PER LA GESTIONE INTERNA -------------------
      CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, Calibrations(key_gruppo).GridTotRows, Calibrations(key_gruppo).GridTotCols)

      ResetVectors(key_gruppo)
      ColorTableHeaders(key_gruppo, indice_oggetto)

      With CalibrationMenus(key_gruppo)
        .SetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON04"), False)
        ToolbarHelpers.ToolbarItemHelper.ImpostaToolTipPerEsportaExcel(.ToolStripVettore.Items("BUTTON04"))
      End With

      Calibrations(key_gruppo).BPModificabileNelVettoreCorrente = False

      ' RaggruppaBp2 is always 0 here, so element i sits at QByte + i.
      RaggruppaBp2 = 0 ' 1 per numero voce dell'STL
      ' When Bp1Count is 0 the loop does not run and the row keeps only its name cell.
      For CicloContatore = 0 To (.Bp1Count - 1)
        ' numerazione di default. sarà sovrascritta da caricav2
        CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(0, CicloContatore + 1, Trim(Str((CicloContatore + 1))), "")
        ' memorizza default
        Try
          ' One byte per element. For example, with QByte = 10, element 3 is read from index 13.
          ' An exception, such as an index past the end of the image, is logged and the element
          ' shows as 0 instead of stopping the load.
          byte_temp = Calibrations(key_gruppo).Tabella_array_0based(.byte_inizio.QByte + CicloContatore + RaggruppaBp2)
        Catch exc As Exception
          CommonModuleAC.SuperDebugPrint(exc.Message)
          byte_temp = 0
        End Try
        ' The converted value is used only for display. The vectors keep the raw byte.
        CaricatoComeDouble = CDbl(ConvertRawValue(byte_temp, .riga(3), .BytesSingolaVar, .Signed))
        ' 1 indica che è una word, quindi tutta la lunghezza della riga (.Bp1Count)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(key_gruppo, 1, CicloContatore + 1) = byte_temp
        ' Displayed and default vectors get the same raw value, so right after loading no cell
        ' differs from its default.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(key_gruppo, 1, CicloContatore + 1) = byte_temp
        SetCellDisplayValue(key_gruppo, 1, CicloContatore + 1, CaricatoComeDouble, indice_oggetto, 3)
      Next

      For CicloContatore = 1 To .Bp1Count
        CalibrationMenus(key_gruppo).Grid_Filter.SetFilteredCellBackColor(1, CicloContatore, ECTConst.COLORE_VALORI)
      Next
      ' Set only once every cell is filled. If anything earlier throws, the object stays marked as
      ' not read.
      .GiaLetto = True
    End With
    PlaceholderHookB(key_gruppo, False)


    ' azzera eventuale messaggio sugli assemblies condivisi e mette 1 in prima posizione
    If Not IsVectorFlagSet(key_gruppo) Then SetLayoutMode(key_gruppo, True)
    ' in teoria posso richiamare sia la load che l'unload qui, tanto c'è già dentro la verifica della gravità (lo stato)
    ' il test è outofdate, faccio entrare anche se l'immagine è già caricata per ricaricare la summary
    UpdateChartVisibility(key_gruppo, indice_oggetto)
    UpdateGroupBoxText(key_gruppo, indice_oggetto)
    CalibrationMenus(key_gruppo).InfoAssiCondivisi.Text = ""
    ' Scrolls the grid back to the first element after the reload.
    CalibrationMenus(key_gruppo).Grid_Filter.SetFirstDisplayedBp1(1)
    ' serve per simulare la perdita del focus e il cambiamento di oggetto, così da richiamare tutte le routine automatiche
    Calibrations(key_gruppo).MEMO_indice_oggetto_modificato = 0
    UpdateToolbarAvailability(key_gruppo, indice_oggetto)

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON11"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON12"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON13"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON14"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON21"), False)


    ' ========================FINE INIT TEMPORANEO===========================
    ' questo fa riscattare la griglia dopo il no visible

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON03"), Not Calibrations(key_gruppo).BasicCalibrationInfo.ReadOnlyFlag)
    ' BUTTON03 is shown unless the calibration is read-only, but it always starts disabled.
    CalibrationMenus(key_gruppo).SetToolbarItemEnable(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON03"), False)
    CalibrationMenus(key_gruppo).Grid_layout.RowStyles(0).Height = 0%
    CalibrationMenus(key_gruppo).Grid_layout.ColumnStyles(0).Width = 0%


    ' -------------------- toolbar

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON26"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON40"), False)
    Calibrations(key_gruppo).extern_animation_referenceOK = False


    ' ------------------  toolbar 2

    ' TOOLBAR1 (PRINCIPALE)
    SetAnimationActive(key_gruppo, False)
    SetAnimationRequested(key_gruppo, False)
    ' --------------------- fine toolbar 2
    ' con l'init si pulisce l'ultimo bp1/bp2 trovato, forzando un nuovo trova/filtra/invertilayout alla prossima chiamata
    CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(key_gruppo)
    Calibrations(key_gruppo).LastBp2_trovato = 0
    Calibrations(key_gruppo).LastBp1_trovato = 0

    ' per essere sicuro, inizializza esplicitamente le vars di animazione a nullstring anch
    Calibrations(key_gruppo).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
    Calibrations(key_gruppo).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

    ' Runs a second time, now after the animation flags and channel sources have been cleared.
    UpdateChartVisibility(key_gruppo, indice_oggetto)

    ' FlagValoreTemp is never assigned, so it is passed with its default False.
    ApplyComparisonHighlight(key_gruppo, True, FlagValoreTemp, False)

    Calibrations(key_gruppo).LastDatoX_Grid(1) = ""
    Calibrations(key_gruppo).LastDatoX_Grid(2) = ""

    CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(key_gruppo, 0, 0) = ECTConst.COLORE_VALORI

    ' Skipped when called from unlock, so the memo and toolbar state set before the unlock survive
    ' the reload.
    If Not Chiamata_da_sblocco Then
      ResetPreConfirmMemo(key_gruppo)
      ' riscattamento griglia
      UpdateToolbarState(key_gruppo, indice_oggetto)
    End If


  End Sub
  ''' <summary>
  ''' The text box is always made read-only. Label and box texts are written even when hiding, so
  ''' the default empty strings clear them.
  ''' </summary>
  Public Sub SetBp3dPanel(ByVal key_gruppo As Integer, ByVal enable As Boolean, Optional ByVal TestoLabel As String = "", Optional ByVal TestoCasella As String = "")

    CalibrationMenus(key_gruppo).BP3D_Separator.Visible = enable
    CalibrationMenus(key_gruppo).BP3D_Label.Text = TestoLabel
    CalibrationMenus(key_gruppo).BP3D_Label.Visible = enable

    CalibrationMenus(key_gruppo).BP3D_TEXT.ReadOnly = True
    CalibrationMenus(key_gruppo).BP3D_TEXT.Text = TestoCasella

    CalibrationMenus(key_gruppo).BP3D_TEXT.Visible = enable

  End Sub

  ''' <summary>
  ''' Fills the value grid of a one-row table by reading each element from the connected device
  ''' instead of the stored image.
  ''' </summary>
  Public Sub LoadVectorFromDevice(ByVal key_gruppo As Integer, ByVal indice_oggetto As Integer, Optional ByVal Chiamata_da_sblocco As Boolean = False)
    Dim Testo_stringa As String
    Dim CicloContatore As Integer
    Dim byte_temp As UInt64
    Dim CaricatoComeDouble As Double
    Dim RaggruppaBp2 As Integer
    Dim FlagValoreTemp As Boolean

    Dim SistemaNumerazione As Boolean = True

    CalibrationMenus(key_gruppo).Grid_Filter.ProtonicReversal = (RowCount = 1)

    HideFilterGrid(key_gruppo)
    SetBp3dPanel(key_gruppo, False)
    CalibrationMenus(key_gruppo).LayOutVettore.RowStyles(0).Height = 0%
    CalibrationMenus(key_gruppo).LayOutVettore.Refresh()

    '---------- RIEMPIE LE PROPERTY PER LA GESTIONE FILTER (BP2 - BP1...) --------------------

    LoadObjectDescriptor(key_gruppo, indice_oggetto)

    ClearAnimationChannelTitles(key_gruppo)
    With Calibrations(key_gruppo).OGGETTI_ARRAY(indice_oggetto)

      ' inizializza la griglia con la numerazione di default e svuota le caselle da testo, le riempie dopo uno ad uno
      ' nella routine chiamante
      SetBreakpointCount(key_gruppo, 1, .Bp1Count, .riga(2).Format)

      ResetFilterHeaderHeight(key_gruppo)
      CalibrationMenus(key_gruppo).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

      Testo_stringa = " " + Trim(.riga(3).VarName) + " "
      CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(1, 0, Testo_stringa, "")
      CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(0, 0, "", "")


      ' ---------- RIEMPIE LA VETTORE PER LA GESTIONE INTERNA -------------------
      CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .Bp1Count, Calibrations(key_gruppo).GridTotRows, Calibrations(key_gruppo).GridTotCols)

      ResetVectors(key_gruppo)
      ColorTableHeaders(key_gruppo, indice_oggetto)

      With CalibrationMenus(key_gruppo)
        .SetToolbarItemVisibility(.ToolStripVettore.Items("BUTTON04"), False)
        ToolbarHelpers.ToolbarItemHelper.ImpostaToolTipPerEsportaExcel(.ToolStripVettore.Items("BUTTON04"))
      End With

      Calibrations(key_gruppo).BPModificabileNelVettoreCorrente = False

      RaggruppaBp2 = 0 ' 1 per numero voce dell'STL
      ' Elements are two bytes apart on the device. For example, with QByte = 10, element 3 is
      ' read at offset 10 + 3 * 2 = 16.
      For CicloContatore = 0 To (.Bp1Count - 1)
        ' numerazione di default. sarà sovrascritta da caricav2
        CalibrationMenus(key_gruppo).Grid_Filter.SetCelltext(0, CicloContatore + 1, Trim(Str((CicloContatore + 1))), "")
        ' memorizza default
        If Not ReadPackedValue(key_gruppo, Calibrations(key_gruppo).OGGETTI_ARRAY(indice_oggetto), .byte_inizio.QByte + (CicloContatore + RaggruppaBp2) * 2, Calibrations(key_gruppo).BasicCalibrationInfo.Devicename, Calibrations(key_gruppo).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), byte_temp, SistemaNumerazione) Then
          byte_temp = 0
        End If
        ' When ReadPackedValue fails, the element is converted and stored as 0, as in the table
        ' loader.
        CaricatoComeDouble = CDbl(ConvertRawValue(byte_temp, .riga(3), .BytesSingolaVar, .Signed))
        '' memorizza dato numerico nel vettore
        ' 1 indica che è una word, quindi tutta la lunghezza della riga (.Bp1Count)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(key_gruppo, 1, CicloContatore + 1) = BitConverter.ToInt32(BitConverter.GetBytes(byte_temp), 0)
        ' Displayed and default vectors get the same raw value, so right after loading no cell
        ' differs from its default.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(key_gruppo, 1, CicloContatore + 1) = BitConverter.ToInt32(BitConverter.GetBytes(byte_temp), 0)

        SetCellDisplayValue(key_gruppo, 1, CicloContatore + 1, CaricatoComeDouble, indice_oggetto, 3)
      Next

      For CicloContatore = 1 To .Bp1Count
        CalibrationMenus(key_gruppo).Grid_Filter.SetFilteredCellBackColor(1, CicloContatore, ECTConst.COLORE_VALORI)
      Next
      ' Set only once every cell is filled. If a read or an overflow throws earlier, the object
      ' stays marked as not read.
      .GiaLetto = True
    End With
    PlaceholderHookB(key_gruppo, False)


    ' azzera eventuale messaggio sugli assemblies condivisi e mette 1 in prima posizione
    If Not IsVectorFlagSet(key_gruppo) Then SetLayoutMode(key_gruppo, True)
    ' in teoria posso richiamare sia la load che l'unload qui, tanto c'è già dentro la verifica della gravità (lo stato)
    ' il test è outofdate, faccio entrare anche se l'immagine è già caricata per ricaricare la summary
    UpdateChartVisibility(key_gruppo, indice_oggetto)
    UpdateGroupBoxText(key_gruppo, indice_oggetto)

    CalibrationMenus(key_gruppo).InfoAssiCondivisi.Text = ""
    CalibrationMenus(key_gruppo).Grid_Filter.SetFirstDisplayedBp1(1)
    ' serve per simulare la perdita del focus e il cambiamento di oggetto, così da richiamare tutte le routine automatiche
    Calibrations(key_gruppo).MEMO_indice_oggetto_modificato = 0
    UpdateToolbarAvailability(key_gruppo, indice_oggetto)

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON11"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON12"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON13"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON14"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON21"), False)


    ' ========================FINE INIT TEMPORANEO===========================
    ' questo fa riscattare la griglia dopo il no visible

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON03"), Not Calibrations(key_gruppo).BasicCalibrationInfo.ReadOnlyFlag)
    ' BUTTON03 is shown unless the calibration is read-only, but it always starts disabled.
    CalibrationMenus(key_gruppo).SetToolbarItemEnable(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON03"), False)
    CalibrationMenus(key_gruppo).Grid_layout.RowStyles(0).Height = 0%
    CalibrationMenus(key_gruppo).Grid_layout.ColumnStyles(0).Width = 0%


    ' -------------------- toolbar

    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON26"), False)
    CalibrationMenus(key_gruppo).SetToolbarItemVisibility(CalibrationMenus(key_gruppo).ToolStripVettore.Items("BUTTON40"), False)
    Calibrations(key_gruppo).extern_animation_referenceOK = False


    ' ------------------  toolbar 2

    ' TOOLBAR1 (PRINCIPALE)
    SetAnimationActive(key_gruppo, False)
    SetAnimationRequested(key_gruppo, False)

    ' --------------------- fine toolbar 2
    ' con l'init si pulisce l'ultimo bp1/bp2 trovato, forzando un nuovo trova/filtra/invertilayout alla prossima chiamata
    CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(key_gruppo)
    Calibrations(key_gruppo).LastBp2_trovato = 0
    Calibrations(key_gruppo).LastBp1_trovato = 0


    ' per essere sicuro, inizializza esplicitamente le vars di animazione a nullstring anch
    Calibrations(key_gruppo).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
    Calibrations(key_gruppo).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()


    ' Runs a second time, now after the animation flags and channel sources have been cleared.
    UpdateChartVisibility(key_gruppo, indice_oggetto)


    ' FlagValoreTemp is never assigned, so it is passed with its default False.
    ApplyComparisonHighlight(key_gruppo, True, FlagValoreTemp, False)

    Calibrations(key_gruppo).LastDatoX_Grid(1) = ""
    Calibrations(key_gruppo).LastDatoX_Grid(2) = ""

    CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(key_gruppo, 0, 0) = ECTConst.COLORE_VALORI


    ' Skipped when called from unlock, so the memo and toolbar state set before the unlock survive
    ' the reload.
    If Not Chiamata_da_sblocco Then
      ResetPreConfirmMemo(key_gruppo)
      ' riscattamento griglia
      UpdateToolbarState(key_gruppo, indice_oggetto)
    End If

  End Sub
End Module
End Namespace
