' Fills the vector editor grid for a calibration object whose breakpoints come from a separate
' shared-axis object. Row 0 gets the axis values read from that object, row 1 gets the object's
' own values, and column 0 holds the two row names. PopulateCalibrationGrid first loads both
' descriptors and stops if the object has no shared-axis index. It then sizes the grid and view
' buffers and reads each packed raw value through ReadPackedValue. Each value's low 32 bits go
' into Vettore_visualizzato and Vettore_default, and the converted number goes into the grid cell.
' Afterwards it sets toolbar visibility, layout and labels, decides from the table type and the
' axis table name whether animation is available, and resets the per-calibration animation and
' lookup state kept in AppState.CalibrationGlobals.
Imports DevComponents.DotNetBar
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary2
Imports ECTTabOrder
Imports RemotableChartValueGetSetInterface
Imports RemotableChartValueGetSetStartStop

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' i_cal indexes both Calibrations and CalibrationMenus, and i_oggetto indexes that
    ''' calibration's OGGETTI_ARRAY. The grid, view buffers, flags and toolbar set here stay in the
    ''' shared AppState for later handlers.
    ''' </summary>
    Public Sub PopulateCalibrationGrid(ByVal i_cal As Integer, ByVal i_oggetto As Integer, Optional ByVal bInterpolateUnsupportedValue4F4 As Boolean = False)

        ' Set to 0 before both loops and never changed, so it never shifts a read offset.
        Dim k_NO_BASE As Integer
        Dim value As ULong
        Dim click As Boolean = True
        Dim str As String
        Dim valore_riga_intervallo_2 As Double
        Dim valore_riga_intervallo1 As Double
        Dim v_userCalClass2 As OggettoDescrittoreClass
        Dim v_user_cal_class1 As OggettoDescrittoreClass
        Dim ii As Integer

        ' ProtonicReversal becomes True only when the global RowCount is exactly 1, and it is set
        ' before the grid is reset below.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.ProtonicReversal = (AppState.CalibrationGlobals.RowCount = 1)

        HideFilterGrid(i_cal)
        SetBp3dPanel(i_cal, False, "", "") '--- inizializza grid , valori iniziali ..

        ' Fixes the first row of the vector layout at height 25 before the grid is filled.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).LayOutVettore.RowStyles(0).Height = 25

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).LayOutVettore.Refresh()

        '--- 2 assi in 1 grafico
        If LoadObjectDescriptor(i_cal, i_oggetto) Then
            ' The shared-axis descriptor is loaded only when the object's own descriptor loaded.
            ' The index is still checked below even if neither load ran.
            If (AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).Bp1SharedAxes_Index > -1) Then
                LoadObjectDescriptor(i_cal, AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).Bp1SharedAxes_Index)
            End If
        End If

        ' A negative Bp1SharedAxes_Index means there is no shared axis, so the method returns with
        ' only the reset and layout height above applied.
        If AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).Bp1SharedAxes_Index < 0 Then
            Exit Sub
        End If

        v_user_cal_class1 = AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).Bp1SharedAxes_Index) '--- asse y

        Dim NomeTab As String

        v_userCalClass2 = AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto) '--- numerosità assi

        ' Breakpoint count and format come from the vector object, so the grid width follows the
        ' vector's Bp1Count, not the axis object's.
        SetBreakpointCount(i_cal, 1, DirectCast(v_userCalClass2, OggettoDescrittoreClass).Bp1Count, DirectCast(v_userCalClass2.riga(2), RigaClass).Format)
        PlaceholderHookA(i_cal, True)
        PlaceholderHookB(i_cal, True)
        ResetFilterHeaderHeight(i_cal)

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

        ' Row names are padded with one space on each side. Row 0 takes riga(3)'s name and row 1
        ' takes riga(2)'s.
        str = " " & Trim(v_userCalClass2.riga(3).VarName) & " "

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetCelltext(0, 0, str, "")

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)
        str = " " & Trim(v_userCalClass2.riga(2).VarName) & " "
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetCelltext(1, 0, str, "")

        '' ------------------ limiti vettore visualizzato ------------------------
        CalibrationEditor.ApplicationModule.VectorView.Dimensioni_vettore_visualizzato(1, DirectCast(v_userCalClass2, OggettoDescrittoreClass).Bp1Count, AppState.CalibrationGlobals.Calibrations(i_cal).GridTotRows, AppState.CalibrationGlobals.Calibrations(i_cal).GridTotCols)
        ResetVectors(i_cal)
        ColorTableHeaders(i_cal, i_oggetto)

        ' Breakpoints are read from the shared-axis object, so the move button is hidden and
        ' BPModificabileNelVettoreCorrente is set False for this vector.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON04"), False) ' button moving up
        ToolbarHelpers.ToolbarItemHelper.ApplyToolbarItemStyle(DirectCast(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON04"), System.Windows.Forms.ToolStripItem))
        AppState.CalibrationGlobals.Calibrations(i_cal).BPModificabileNelVettoreCorrente = False

        k_NO_BASE = 0

        Dim value_shared As ULong
        ' This loop runs to the axis object's own Bp1Count, while the grid and buffers were sized
        ' from the vector's Bp1Count above.
        For ii = 0 To DirectCast(v_user_cal_class1, OggettoDescrittoreClass).Bp1Count - 1

            ' The offset is the axis start byte plus ii times its element size; for example, QByte
            ' 100 with 4 bytes per value and ii = 3 gives 112. A failed read sets the breakpoint
            ' to 0 and the loop goes on.
            If Not ReadPackedValue(i_cal, v_user_cal_class1, DirectCast(v_user_cal_class1, OggettoDescrittoreClass).byte_inizio.QByte + ii * DirectCast(v_user_cal_class1, OggettoDescrittoreClass).BytesSingolaVar, AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, value_shared, click) Then
                value_shared = 0
            End If

            ' Conversion uses the axis object's riga(3) together with its own element size and
            ' signedness.
            valore_riga_intervallo1 = ConvertRawValue(value_shared, v_user_cal_class1.riga(3), DirectCast(v_user_cal_class1, OggettoDescrittoreClass).BytesSingolaVar, DirectCast(v_user_cal_class1, OggettoDescrittoreClass).Signed)

            ' Column 0 holds the row names, so breakpoint ii goes to column ii + 1. Row 0 is the
            ' axis and row 1 holds the values. The low 32 bits of the raw value are kept as an
            ' Integer.
            CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(i_cal, 0, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(value_shared), 0)
            CalibrationEditor.ApplicationModule.VectorView.Vettore_default(i_cal, 0, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(value_shared), 0)
            ' Passes 3 here and 2 for the value row, the same riga indices used for each row's
            ' conversion.
            SetCellDisplayValue(i_cal, 0, ii + 1, valore_riga_intervallo1, i_oggetto, 3)

        Next ii

        k_NO_BASE = 0
        For ii = 0 To DirectCast(v_userCalClass2, OggettoDescrittoreClass).Bp1Count - 1

            ' Values are read at a stride of BytesSingolaVar. With QByte 200, 2 bytes per value
            ' and ii = 4 the offset is 208. k_NO_BASE is 0 here, so it adds nothing.
            If Not ReadPackedValue(i_cal, AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto), DirectCast(v_userCalClass2, OggettoDescrittoreClass).byte_inizio.QByte + ((ii + k_NO_BASE) * DirectCast(v_userCalClass2, OggettoDescrittoreClass).BytesSingolaVar), AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.Devicename, AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, value, click) Then value = 0

            valore_riga_intervallo_2 = ConvertRawValue(value, v_userCalClass2.riga(2), DirectCast(v_userCalClass2, OggettoDescrittoreClass).BytesSingolaVar, DirectCast(v_userCalClass2, OggettoDescrittoreClass).Signed)

            ' Same 32-bit storage as row 0, and Vettore_default gets the identical value, so both
            ' buffers match right after loading.
            CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(i_cal, 1, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
            CalibrationEditor.ApplicationModule.VectorView.Vettore_default(i_cal, 1, ii + 1) = BitConverter.ToInt32(BitConverter.GetBytes(value), 0)

            SetCellDisplayValue(i_cal, 1, ii + 1, valore_riga_intervallo_2, i_oggetto, 2)

        Next ii


        ' Header color covers columns 1 to Bp1Count of row 0. Column 0 of both rows was colored
        ' earlier with COLORE_VALORI.
        For ii = 1 To DirectCast(v_userCalClass2, OggettoDescrittoreClass).Bp1Count
            AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetFilteredCellBackColor(0, ii, ECTConst.COLORE_INTESTAZIONI)
        Next

        For ii = 1 To DirectCast(v_userCalClass2, OggettoDescrittoreClass).Bp1Count
            AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetFilteredCellBackColor(1, ii, ECTConst.COLORE_VALORI)
        Next


        ' Marks the vector object as read. The next line clears only the local reference, so the
        ' array entry keeps this flag.
        DirectCast(v_userCalClass2, OggettoDescrittoreClass).GiaLetto = True


        v_userCalClass2 = Nothing

        '-------------------------------------------------
        PlaceholderHookB(i_cal, False)
        ' Layout mode is forced on only when the vector flag is not already set.
        If Not IsVectorFlagSet(i_cal) Then
            SetLayoutMode(i_cal, True)
        End If

        UpdateGroupBoxText(i_cal, i_oggetto)
        '--------------------------------------------------

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).InfoAssiCondivisi.Text = Trim(AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).riga(3).VarName) & "=" & DirectCast(v_user_cal_class1, OggettoDescrittoreClass).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
        ' Scrolls to breakpoint column 1, since column 0 holds the row names.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_Filter.SetFirstDisplayedBp1(1)

        CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(i_cal, i_oggetto, True, False)


        AppState.CalibrationGlobals.Calibrations(i_cal).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarAvailability(i_cal, i_oggetto)

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON11"), True) ' button WMF
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON12"), False) ' button variations
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON13"), False) ' button add CMP 
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON14"), False) ' button add CMP + WMF
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON21"), False) ' button di setup metro

        ' Write stays visible unless the calibration is read-only, but it starts disabled because
        ' nothing has been edited yet.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON03"), Not (AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.ReadOnlyFlag)) ' write
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemEnable(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON03"), False) ' write


        ' A zero height and zero width hide the first row and first column of Grid_layout.
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_layout.RowStyles(0).Height = 0
        AppState.CalibrationGlobals.CalibrationMenus(i_cal).Grid_layout.ColumnStyles(0).Width = 0


        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON26"), False)

        AppState.CalibrationGlobals.CalibrationMenus(i_cal).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(i_cal).ToolStripVettore.Items.Item("BUTTON40"), False)

        NomeTab = v_user_cal_class1.riga(3).StatTabOFactoryName
        ' VB's Or and And do not short-circuit, so StoElfNameValidoRigido runs for every table
        ' type. Animation is enabled for EcuWellKnownBinary, or for EcuReadedBinary when that
        ' check accepts the axis table name.
        If AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.TabelType = TabelType.EcuWellKnownBinary Or (AppState.CalibrationGlobals.Calibrations(i_cal).BasicCalibrationInfo.TabelType = TabelType.EcuReadedBinary And AppState.CalibrationGlobals.Calibrations(i_cal).ECTCommObj.StoElfNameValidoRigido(AppState.CalibrationGlobals.Calibrations(i_cal).CanaliAnimazioni(1).DbMisBasePuro_get(), NomeTab)) Then
            ' The vector's riga(3) is replaced by the axis object's, so later code reading this
            ' object's riga(3) sees the axis descriptor.
            AppState.CalibrationGlobals.Calibrations(i_cal).OGGETTI_ARRAY(i_oggetto).riga(3) = v_user_cal_class1.riga(3)
            AppState.CalibrationGlobals.Calibrations(i_cal).extern_animation_referenceOK = True
            SetAnimationActive(i_cal, True)
            SetAnimationRequested(i_cal, True)

            ' The toolbar button is refreshed in both branches, after the animation flags are set.
            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(i_cal)

        Else
            AppState.CalibrationGlobals.Calibrations(i_cal).extern_animation_referenceOK = False
            SetAnimationActive(i_cal, False)
            SetAnimationRequested(i_cal, False)

            CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(i_cal)

        End If

        ' Chart visibility is updated here and again after the animation channels are
        ' re-initialized.
        UpdateChartVisibility(i_cal, i_oggetto)

        ' Both last-found breakpoint indices return to 0 for the newly loaded vector.
        AppState.CalibrationGlobals.Calibrations(i_cal).LastBp2_trovato = 0
        AppState.CalibrationGlobals.Calibrations(i_cal).LastBp1_trovato = 0

        ' Animation channels 1 and 2 both have their variable source re-initialized.
        AppState.CalibrationGlobals.Calibrations(i_cal).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        AppState.CalibrationGlobals.Calibrations(i_cal).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
        '------------------------------------
        UpdateChartVisibility(i_cal, i_oggetto)

        Dim locCompareFlag As Boolean = False
        ApplyComparisonHighlight(i_cal, True, locCompareFlag, False)

        ' Entries 1 and 2 of LastDatoX_Grid are cleared to empty strings.
        AppState.CalibrationGlobals.Calibrations(i_cal).LastDatoX_Grid(1) = ""
        AppState.CalibrationGlobals.Calibrations(i_cal).LastDatoX_Grid(2) = ""

        ' Sets the color entry for cell 0,0 in the view buffer to COLORE_VALORI.
        CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(i_cal, 0, 0) = ECTConst.COLORE_VALORI

        ' With the optional flag True, the pre-confirm memo and the toolbar state are left
        ' untouched. With the default False, both are reset here.
        If Not bInterpolateUnsupportedValue4F4 Then
            ResetPreConfirmMemo(i_cal)
            UpdateToolbarState(i_cal, i_oggetto)
        End If

    End Sub


End Module
End Namespace
