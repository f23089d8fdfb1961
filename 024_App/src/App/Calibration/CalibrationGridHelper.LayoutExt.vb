Imports CalneZa

Namespace App.Calibration
Partial Module CalibrationGridHelper

  ''' <summary>
  ''' Read-only view of a vector. Row 0 holds generated indices and row 1 the values read from the
  ''' device. Breakpoints cannot be edited and animation is always switched off. With
  ''' pPasso2_solo_carica_chart True the device is still read and the grid rebuilt; only the
  ''' pre-confirm memo reset and the last toolbar update are skipped.
  ''' </summary>
  Public Sub ShowReadOnlyObject(ByVal eIndiceTabella As Integer, ByVal mIndiceOggetto As Integer, Optional ByVal pPasso2_solo_carica_chart As Boolean = False)
    '****************************************
    'mappa vettore monodim con ausilio KeyBoard

    Dim i As Integer
    Dim addr As ULong
    Dim dvalue As Double
    Dim EsitoConfronto As Boolean
    Dim LeggiBytePotenzaDiDueFlag As Boolean
    Dim LetturaRiuscita As Boolean = True


    LeggiBytePotenzaDiDueFlag = True


    'inserito qui perchè viene lanciato da qui anche a cambio linguaggio
    'e comunque serve
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.RowCount = 1)

    HideFilterGrid(eIndiceTabella)

    'esegue a livello programmatico le stesse azioni che si farebbero se fosse
    'premuta la toolbar
    SetBp3dPanel(eIndiceTabella, False, "", "")

    '***************************************
    'layout
    '***************************************
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).LayOutVettore.RowStyles(0).Height = 25
    ' The top row is 25 high only in the read-only view; ShowEditableObject collapses it to 0.
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).LayOutVettore.Refresh()

    ' The method carries on whether LoadObjectDescriptor returns True or False.
    If LoadObjectDescriptor(eIndiceTabella, mIndiceOggetto) Then

    End If


    'capire alcune caratteristiche della tabella per poter procedere...
    With AppState.CalibrationGlobals.Calibrations(eIndiceTabella)

      'stabilisce la dimensione del vettore
      SetBreakpointCount(eIndiceTabella, 1, .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count, .OGGETTI_ARRAY(mIndiceOggetto).riga(2).Format)

      PlaceholderHookA(eIndiceTabella, True)
      PlaceholderHookB(eIndiceTabella, True)

      '***************************************
      'asse delle y (verticale)*************
      '***************************************
      'inserisce solo interna con unità di misura generica

      ResetFilterHeaderHeight(eIndiceTabella)

      'setto formati , riutilizzava a suo tempo la sampler...
      'ho bisogno di per settaggiattribs
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

      Dim cellText As String = " #"
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetCelltext(0, 0, cellText, "")

      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

      cellText = " " + Trim(.OGGETTI_ARRAY(mIndiceOggetto).riga(2).VarName) + " "
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetCelltext(1, 0, cellText, "")


      '***************************************
      'asse delle x (vettore orizzontale)*************
      '***************************************
      'inserisce solo interna con unità di misura generica

      'alloca  collezione array per riservare memoria

      CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count, .GridTotRows, .GridTotCols)
      ResetVectors(eIndiceTabella)

      ColorTableHeaders(eIndiceTabella, mIndiceOggetto)

      ' BUTTON04 is always hidden for read-only objects. Editable objects show it unless
      ' ReadOnlyFlag is set.
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON04"), False)
      ToolbarHelpers.ToolbarItemHelper.GestioneTAADisabilitataCambioLingua(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON04"))

      ' Breakpoints of the current vector are not editable here; ShowEditableObject sets this
      ' True.
      .BPModificabileNelVettoreCorrente = False

      '###########################################################
      'indice_punto_dati è 0 based ovvero 0 , 1 ....

      Dim Indice_punto_dati2 As Integer = 0
      Dim valoreAsse As ULong
      ' With Bp1Count = 0 this loop and the ones below run no times, leaving only the captions in
      ' column 0.
      For Indice_punto_dati As Integer = 0 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count - 1
        ' Axis values are not read from the device. They are the point index shifted by ZoomLevel:
        ' with ZoomLevel = 0 and Bp1Count = 4 the header row shows 0, 1, 2, 3. CULng throws
        ' OverflowException if the sum is negative, and CInt below throws if it is above
        ' Integer.MaxValue.
        valoreAsse = CULng(Indice_punto_dati + AppState.CalibrationGlobals.ZoomLevel)
        dvalue = valoreAsse

        ' Grid column 0 holds the row captions, so point k goes in column k + 1.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(eIndiceTabella, 0, Indice_punto_dati + 1) = CInt(valoreAsse)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(eIndiceTabella, 0, Indice_punto_dati + 1) = CInt(valoreAsse)

        SetCellDisplayValue(eIndiceTabella, 0, Indice_punto_dati + 1, dvalue, mIndiceOggetto, 3)
      Next
      '###########################################################

      '###########################################################
      'indice_punto_dati è 0 based ovvero 0 , 1 ....
      Indice_punto_dati2 = 0
      ' Indice_punto_dati2 is 0 here, so the values start right at QByte and take 2 bytes each:
      ' with QByte = 40 the reads go to 40, 42, 44 ... A failed read shows 0 for that point and
      ' leaves the object unread.
      For Indice_punto_dati As Integer = 0 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count - 1


        'valore pescato dal pc remoto
        If Not (ReadPackedValue(eIndiceTabella, .OGGETTI_ARRAY(mIndiceOggetto), .OGGETTI_ARRAY(mIndiceOggetto).byte_inizio.QByte + (Indice_punto_dati + Indice_punto_dati2) * 2, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, addr, LeggiBytePotenzaDiDueFlag)) Then
          addr = 0
          LetturaRiuscita = False
        End If
        ' The value row is scaled with the format of riga(2), the same row the caption name comes
        ' from.
        dvalue = ConvertRawValue(addr,
               .OGGETTI_ARRAY(mIndiceOggetto).riga(2),
            .OGGETTI_ARRAY(mIndiceOggetto).BytesSingolaVar, .OGGETTI_ARRAY(mIndiceOggetto).Signed)

        ' The raw addr goes into the content arrays, not the scaled dvalue, and displayed and
        ' default copies start equal. The low 32 bits of the raw value are kept.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(eIndiceTabella, 1, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(eIndiceTabella, 1, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)

        SetCellDisplayValue(eIndiceTabella, 1, Indice_punto_dati + 1, dvalue, mIndiceOggetto, 2)
      Next


      ' Only columns 1..Bp1Count are recoloured; column 0 keeps the COLORE_VALORI set with the
      ' captions.
      For i = 1 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count
        AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
      Next i

      For i = 1 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count
        AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
      Next i
      'è già stato letto
      ' Only when every point was read, so a failed read is tried again the next time.
      If LetturaRiuscita Then .OGGETTI_ARRAY(mIndiceOggetto).GiaLetto = True

    End With

    PlaceholderHookB(eIndiceTabella, False)

    If Not (IsVectorFlagSet(eIndiceTabella)) Then
      SetLayoutMode(eIndiceTabella, True)
    End If

    'deve stare prima oppure insieme alla setti label descrizione assieeme
    UpdateGroupBoxText(eIndiceTabella, mIndiceOggetto)

    ' The display identifier is taken at LanguageId + 1, so LanguageId 0 picks entry 1.
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).InfoAssiCondivisi.Text = Trim(AppState.CalibrationGlobals.Calibrations(eIndiceTabella).OGGETTI_ARRAY(mIndiceOggetto).riga(3).VarName) & "=" & CType(AppState.CalibrationGlobals.Calibrations(eIndiceTabella).OGGETTI_ARRAY(mIndiceOggetto).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1), String)

    'forzo a disegnare il chart dallo primo punto
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFirstDisplayedBp1(1)

    CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(eIndiceTabella, mIndiceOggetto, True, False)

    'attivo se stesso ......
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).MEMO_indice_oggetto_modificato = 0 ' questo per fermare il brush che magari avevo
    UpdateToolbarAvailability(eIndiceTabella, mIndiceOggetto)

    'editing memoria scalare sempre abilitato in lettura
    'se è abilitata la calibrazione su remoto
    'e superata una verifica che faccio

    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON11"), True) ' linguaggio
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON12"), False) ' splitta in canale animazione
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON13"), False) ' ID_RECORD
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON14"), False) 'lista protetta

    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON21"), False) 'chiave calibrazione-editing celle memoria scalare

    'POSSIBILITA DI SAVXESETTARE PER OGNI TABELLA SEPARATAMENTE
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON03"), Not (AppState.CalibrationGlobals.Calibrations(eIndiceTabella).BasicCalibrationInfo.ReadOnlyFlag))

    'comunque da disabilitare l altro se e' un group va per forza fuori linea
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON03"), False)

    ' Row 0 and column 0 of Grid_layout are collapsed only in the read-only view;
    ' ShowEditableObject leaves them as they are.
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_layout.RowStyles(0).Height = 0
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_layout.ColumnStyles(0).Width = 0

    'bottone disattivazione singolo punto
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON26"), False)
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON40"), False)

    Dim StatTabOFactoryName As String
    StatTabOFactoryName = AppState.CalibrationGlobals.Calibrations(eIndiceTabella).OGGETTI_ARRAY(mIndiceOggetto).riga(3).StatTabOFactoryName

    ' Animation is always off in the read-only view, whatever TabelType says.
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).extern_animation_referenceOK = False '20090128
    SetAnimationActive(eIndiceTabella, False)
    SetAnimationRequested(eIndiceTabella, False)
    CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(eIndiceTabella)

    '################################################
    UpdateChartVisibility(eIndiceTabella, mIndiceOggetto)

    'da impostare la prima volta per quando ci si sposta con il mouse sopra senza spostare il cursore....
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastBp2_trovato = 0
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastBp1_trovato = 0
    ' Second call on purpose: the first one still sees the old LastBp1/LastBp2, this one runs with
    ' both reset to 0.
    UpdateChartVisibility(eIndiceTabella, mIndiceOggetto)

    ApplyComparisonHighlight(eIndiceTabella, True, EsitoConfronto, False)

    'SOLO PER PULIRE , RIF NUM 21
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastDatoX_Grid(1) = ""
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastDatoX_Grid(2) = ""
    '################################

    CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(eIndiceTabella, 0, 0) = ECTConst.COLORE_VALORI

    ' When only the chart is loaded, the pre-confirm memo and the toolbar state keep their
    ' previous values.
    If Not (pPasso2_solo_carica_chart) Then
      ResetPreConfirmMemo(eIndiceTabella)
      UpdateToolbarState(eIndiceTabella, mIndiceOggetto)
    End If
  End Sub

  ''' <summary>
  ''' Editable view of a vector whose breakpoints are stored on the device. Row 0 holds the
  ''' breakpoints, scaled with riga(3), and row 1 the values, scaled with riga(2).
  ''' pPasso2_solo_carica_chart works as in ShowReadOnlyObject.
  ''' </summary>
  Public Sub ShowEditableObject(ByVal eIndiceTabella As Integer, ByVal mIndiceOggetto As Integer, Optional ByVal pPasso2_solo_carica_chart As Boolean = False)
    '****************************************
    'che comprende i valori dell eseA

    Dim i As Integer
    Dim addr As ULong
    Dim dvalue As Double
    Dim EsitoConfronto As Boolean
    Dim LeggiBytePotenzaDiDueFlag As Boolean
    Dim LetturaRiuscita As Boolean = True


    LeggiBytePotenzaDiDueFlag = True


    'inserito qui perchè viene lanciato da qui anche a cambio linguaggio
    'e comunque serve
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.RowCount = 1)

    HideFilterGrid(eIndiceTabella)

    'esegue a livello programmatico le stesse azioni che si farebbero se fosse
    'premuta la toolbar
    SetBp3dPanel(eIndiceTabella, False, "", "")

    '***************************************
    'layout
    '***************************************
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).LayOutVettore.RowStyles(0).Height = 0
    ' Top row collapsed here, unlike the 25 set by ShowReadOnlyObject.
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).LayOutVettore.Refresh()

    LoadObjectDescriptor(eIndiceTabella, mIndiceOggetto)

    ClearAnimationChannelTitles(eIndiceTabella)

    Dim StatTabOFactoryName As String

    'capire alcune caratteristiche della tabella per poter procedere...
    With AppState.CalibrationGlobals.Calibrations(eIndiceTabella)

      'stabilisce la dimensione del vettore
      SetBreakpointCount(eIndiceTabella, 1, .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count, .OGGETTI_ARRAY(mIndiceOggetto).riga(2).Format)

      PlaceholderHookA(eIndiceTabella, True)
      PlaceholderHookB(eIndiceTabella, True)

      '***************************************
      'asse delle y (verticale)*************
      '***************************************
      'inserisce solo interna con unità di misura generica

      ResetFilterHeaderHeight(eIndiceTabella)

      'setto formati , riutilizzava a suo tempo la sampler...
      'ho bisogno di per settaggiattribs
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

      ' The row 0 caption is the breakpoint name from riga(3), in place of the " #" used for
      ' generated indices.
      Dim cellText As String = " " + Trim(.OGGETTI_ARRAY(mIndiceOggetto).riga(3).VarName) + " "
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetCelltext(0, 0, cellText, "")

      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

      cellText = " " + Trim(.OGGETTI_ARRAY(mIndiceOggetto).riga(2).VarName) + " "
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetCelltext(1, 0, cellText, "")


      '***************************************

      'asse delle x (vettore orizzontale)*************
      '***************************************
      'inserisce solo interna con unità di misura generica

      'alloca  collezione array per riservare memoria

      CalibrationEditor.ApplicationModule.ContentArray.Dimensioni_vettore_visualizzato(1, .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count, .GridTotRows, .GridTotCols)

      ResetVectors(eIndiceTabella)
      ColorTableHeaders(eIndiceTabella, mIndiceOggetto)

      ' BUTTON04 shows only when the table is not ReadOnlyFlag.
      AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON04"), Not (.BasicCalibrationInfo.ReadOnlyFlag))
      ToolbarHelpers.ToolbarItemHelper.GestioneTAADisabilitataCambioLingua(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON04"))

      .BPModificabileNelVettoreCorrente = True

      '###########################################################
      'indice_punto_dati è 0 based ovvero 0 , 1 ....

      For Indice_punto_dati As Integer = 0 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count - 1

        'valore pescato dal pc remoto
        If Not (ReadPackedValue(eIndiceTabella, .OGGETTI_ARRAY(mIndiceOggetto), .OGGETTI_ARRAY(mIndiceOggetto).byte_inizio.QByte + Indice_punto_dati * 2, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, addr, LeggiBytePotenzaDiDueFlag)) Then
          addr = 0
          LetturaRiuscita = False
        End If

        ' Breakpoints come first in the device block, 2 bytes each from QByte, and are scaled with
        ' the format of riga(3).
        dvalue = ConvertRawValue(addr,
              .OGGETTI_ARRAY(mIndiceOggetto).riga(3),
            .OGGETTI_ARRAY(mIndiceOggetto).BytesSingolaVar, .OGGETTI_ARRAY(mIndiceOggetto).Signed)

        ' Same as the value row: raw value stored twice as its low 32 bits, scaled value only
        ' shown.
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(eIndiceTabella, 0, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(eIndiceTabella, 0, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)

        SetCellDisplayValue(eIndiceTabella, 0, Indice_punto_dati + 1, dvalue, mIndiceOggetto, 3)
      Next
      '###########################################################

      '###########################################################
      'indice_punto_dati è 0 based ovvero 0 , 1 ....
      Dim Indice_punto_dati2 As Integer = .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count
      ' Values follow the Bp1Count breakpoints in the same block. With QByte = 40 and Bp1Count =
      ' 8, breakpoints take 40..54 and values 56..70. The stride is a fixed 2 bytes per point;
      ' BytesSingolaVar is only passed on to ConvertRawValue.
      For Indice_punto_dati As Integer = 0 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count - 1

        'valore pescato dal pc remoto
        If Not (ReadPackedValue(eIndiceTabella, .OGGETTI_ARRAY(mIndiceOggetto), .OGGETTI_ARRAY(mIndiceOggetto).byte_inizio.QByte + (Indice_punto_dati + Indice_punto_dati2) * 2, .BasicCalibrationInfo.Devicename, .BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, addr, LeggiBytePotenzaDiDueFlag)) Then
          addr = 0
          LetturaRiuscita = False
        End If
        dvalue = ConvertRawValue(addr,
               .OGGETTI_ARRAY(mIndiceOggetto).riga(2),
            .OGGETTI_ARRAY(mIndiceOggetto).BytesSingolaVar, .OGGETTI_ARRAY(mIndiceOggetto).Signed)

        CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(eIndiceTabella, 1, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)
        CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(eIndiceTabella, 1, Indice_punto_dati + 1) = BitConverter.ToInt32(BitConverter.GetBytes(addr), 0)


        SetCellDisplayValue(eIndiceTabella, 1, Indice_punto_dati + 1, dvalue, mIndiceOggetto, 2)


      Next

      For i = 1 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count
        AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
      Next i

      For i = 1 To .OGGETTI_ARRAY(mIndiceOggetto).Bp1Count
        AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
      Next i

      'è già stato letto
      ' Only when every point was read, so a failed read is tried again the next time.
      If LetturaRiuscita Then .OGGETTI_ARRAY(mIndiceOggetto).GiaLetto = True

    End With

    PlaceholderHookB(eIndiceTabella, False)

    If Not (IsVectorFlagSet(eIndiceTabella)) Then
      SetLayoutMode(eIndiceTabella, True)
    End If

    'deve stare prima oppure insieme alla setti label descrizione assieeme
    UpdateGroupBoxText(eIndiceTabella, mIndiceOggetto)

    ' The shared-axes text is cleared here; only the read-only view fills it.
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).InfoAssiCondivisi.Text = ""

    'forzo a disegnare il chart dallo primo punto
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).Grid_Filter.SetFirstDisplayedBp1(1)

    CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(eIndiceTabella, mIndiceOggetto, True, False)

    'attivo se stesso ......
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).MEMO_indice_oggetto_modificato = 0 ' questo per fermare il brush che magari avevo
    UpdateToolbarAvailability(eIndiceTabella, mIndiceOggetto)

    'editing memoria scalare sempre abilitato in lettura
    'se è abilitata la calibrazione su remoto
    'e superata una verifica che faccio

    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON11"), True) ' linguaggio
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON12"), False) ' splitta in canale animazione
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON13"), False) ' ID_RECORD
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON14"), False) 'lista protetta

    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON21"), False) 'chiave calibrazione-editing celle memoria scalare

    'POSSIBILITA DI SAVXESETTARE PER OGNI TABELLA SEPARATAMENTE
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON03"), Not (AppState.CalibrationGlobals.Calibrations(eIndiceTabella).BasicCalibrationInfo.ReadOnlyFlag))

    'comunque da disabilitare l altro se e' un group va per forza fuori linea
    AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(eIndiceTabella).ToolStripVettore.Items("BUTTON03"), False)


    StatTabOFactoryName = AppState.CalibrationGlobals.Calibrations(eIndiceTabella).OGGETTI_ARRAY(mIndiceOggetto).riga(3).StatTabOFactoryName

    ' Or and And here do not short-circuit, so StoElfNameValidoRigido is called and
    ' CanaliAnimazioni(1) is read even when TabelType = 0. Animation is on for TabelType 0, or for
    ' TabelType 1 when that check passes. Any other TabelType turns it off.
    If AppState.CalibrationGlobals.Calibrations(eIndiceTabella).BasicCalibrationInfo.TabelType = 0 Or (AppState.CalibrationGlobals.Calibrations(eIndiceTabella).BasicCalibrationInfo.TabelType = 1 And AppState.CalibrationGlobals.Calibrations(eIndiceTabella).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(eIndiceTabella).CanaliAnimazioni(1).DbMisBasePuro_get, StatTabOFactoryName)) Then
      'per tabelle da pannello antenna non fare controlli 
      AppState.CalibrationGlobals.Calibrations(eIndiceTabella).extern_animation_referenceOK = True '20090128
      SetAnimationActive(eIndiceTabella, True)
      SetAnimationRequested(eIndiceTabella, True)
      CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(eIndiceTabella)
    Else
      AppState.CalibrationGlobals.Calibrations(eIndiceTabella).extern_animation_referenceOK = False '20090128
      SetAnimationActive(eIndiceTabella, False)
      SetAnimationRequested(eIndiceTabella, False)
      CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(eIndiceTabella)
    End If

    UpdateChartVisibility(eIndiceTabella, mIndiceOggetto)

    'da impostare la prima volta per quando ci si sposta con il mouse sopra senza spostare il cursore....
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastBp2_trovato = 0
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastBp1_trovato = 0
    ' Both channel sources are reinitialised between the two UpdateChartVisibility calls, so only
    ' the second call sees them reset along with the LastBp values.
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

    UpdateChartVisibility(eIndiceTabella, mIndiceOggetto)

    '################################################
    ApplyComparisonHighlight(eIndiceTabella, True, EsitoConfronto, False)

    'SOLO PER PULIRE , RIF NUM 21
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastDatoX_Grid(1) = ""
    AppState.CalibrationGlobals.Calibrations(eIndiceTabella).LastDatoX_Grid(2) = ""
    '################################

    CalibrationEditor.ApplicationModule.ContentArray.Vettore_colori(eIndiceTabella, 0, 0) = ECTConst.COLORE_VALORI

    ' Same rule as the read-only view: skipped when only the chart is loaded.
    If Not (pPasso2_solo_carica_chart) Then
      ResetPreConfirmMemo(eIndiceTabella)
      UpdateToolbarState(eIndiceTabella, mIndiceOggetto)
    End If
  End Sub

End Module

End Namespace
