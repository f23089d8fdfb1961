Imports TalvaLor.CommonModule
Imports System.Math
Imports System.Windows
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports TalvaLor
Imports DevComponents.TreeGX
Imports System.Linq.Expressions
Imports AppState.CalibrationGlobals
Imports CalibrationEditor.ApplicationModule

Namespace App.Calibration
Partial Module CalibrationGridHelper

	''' <summary>
	''' Shows vector k of device Devi in the grid. Row 0 holds the shared-axis breakpoints and row 1
	''' the vector's values, with column 0 holding the names. With sola_ricostruzione set, the sub
	''' returns before the pre-confirm memo and the toolbar state are updated.
	''' </summary>
	Public Sub LoadCalibrationTable(ByVal Devi As Integer, ByVal k As Integer, Optional ByVal sola_ricostruzione As Boolean = False)
		'----------------------------------------------
		'Visualizzazione vettore statico numerico con comando precedenti semplificato
		'----------------------------------------------
		Dim s As String
		Dim v2 As Double
		Dim i As Integer
		Dim HexDato As ULong
		Dim DatoByte As Byte
		Dim usa_flag_condivisa As Boolean
		Dim esitoConfronto As Boolean
		Dim datox As Integer
		Dim BpShared As OggettoDescrittoreClass
		Dim LibDesc As OggettoDescrittoreClass

		usa_flag_condivisa = True

		' ProtonicReversal is true only when RowCount is 1.
		CalibrationMenus(Devi).Grid_Filter.ProtonicReversal = (RowCount = 1)

		HideFilterGrid(Devi)
		SetBp3dPanel(Devi, False, "", "")

		'INIT alcune properties del filtro
		CalibrationMenus(Devi).LayOutVettore.RowStyles.Item(0).Height = 25
		CalibrationMenus(Devi).LayOutVettore.Refresh()

		' The sub returns here unless the vector's own descriptor loads and its shared-axis index is
		' above -1; only then is the shared-axis descriptor loaded.
		If Not (LoadObjectDescriptor(Devi, k) AndAlso Calibrations(Devi).OGGETTI_ARRAY(k).Bp1SharedAxes_Index > -1) Then Exit Sub
		Call LoadObjectDescriptor(Devi, Calibrations(Devi).OGGETTI_ARRAY(k).Bp1SharedAxes_Index)
		BpShared = Calibrations(Devi).OGGETTI_ARRAY(Calibrations(Devi).OGGETTI_ARRAY(k).Bp1SharedAxes_Index)

		LibDesc = Calibrations(Devi).OGGETTI_ARRAY(k)

		Call SetBreakpointCount(Devi, 1, LibDesc.Bp1Count, LibDesc.riga(2).Format)

		Call PlaceholderHookA(Devi, True)

		Call PlaceholderHookB(Devi, True)
		Call ResetFilterHeaderHeight(Devi)

		CalibrationMenus(Devi).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)

		s = " " + Trim(LibDesc.riga(3).VarName) + " "

		CalibrationMenus(Devi).Grid_Filter.SetCelltext(0, 0, s, "")

		CalibrationMenus(Devi).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)

		s = " " + Trim(LibDesc.riga(2).VarName) + " "

		CalibrationMenus(Devi).Grid_Filter.SetCelltext(1, 0, s, "")

		Call VectorView.Dimensioni_vettore_visualizzato(1, LibDesc.Bp1Count, Calibrations(Devi).GridTotRows, Calibrations(Devi).GridTotCols)

		Call ResetVectors(Devi)
		Call ColorTableHeaders(Devi, k)

		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON04"), False)
		Call ToolbarHelpers.ToolbarItemHelper.RefreshToolbarItem(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON04"))

		Calibrations(Devi).BPModificabileNelVettoreCorrente = False

		SetBp3dPanel(Devi, False, "", "")

		'INIT alcune properties del filtro
		CalibrationMenus(Devi).LayOutVettore.RowStyles.Item(0).Height = 25
		CalibrationMenus(Devi).LayOutVettore.Refresh()

		CalibrationMenus(Devi).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(CalibrationMenus(Devi), Calibrations(Devi).GPaneltop)

		For i = 0 To BpShared.Bp1Count - 1
			' Breakpoint i sits at start + i * BytesSingolaVar. For example, with 2 bytes per
			' value, breakpoint 3 starts at byte offset 6.
			If Not ReadPackedValue(Devi, BpShared, BpShared.byte_inizio.QByte + i * BpShared.BytesSingolaVar, Calibrations(Devi).BasicCalibrationInfo.Devicename, Calibrations(Devi).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), HexDato, usa_flag_condivisa) Then
				HexDato = 0
			End If

			v2 = ConvertRawValue(HexDato, BpShared.riga(3), BpShared.BytesSingolaVar, BpShared.Signed)
			' The low 32 bits of the raw value are kept as an Integer.
			VectorView.Vettore_visualizzato(Devi, 0, i + 1) = BitConverter.ToInt32(BitConverter.GetBytes(HexDato), 0)
			' The default takes the same raw value as the displayed one, so no cell starts out as
			' changed.
			VectorView.Vettore_default(Devi, 0, i + 1) = BitConverter.ToInt32(BitConverter.GetBytes(HexDato), 0)
			Call SetCellDisplayValue(Devi, 0, i + 1, v2, k, 3)
		Next i

		datox = 0

		For i = 0 To LibDesc.Bp1Count - 1
			Try
				' Each vector value is one byte at start + i, since datox stays 0. Any failure
				' reading it is logged and the cell shows 0.
				DatoByte = Calibrations(Devi).Tabella_array_0based(LibDesc.byte_inizio.QByte + i + (datox))
			Catch ex As Exception
				CommonModuleAC.SuperDebugPrint(ex.Message)
				DatoByte = 0
			End Try

			' Values are scaled with the format of row 2, while breakpoints use row 3.
			v2 = ConvertRawValue(DatoByte, LibDesc.riga(2), LibDesc.BytesSingolaVar, LibDesc.Signed)
			VectorView.Vettore_visualizzato(Devi, 1, i + 1) = DatoByte
			VectorView.Vettore_default(Devi, 1, i + 1) = DatoByte
			Call SetCellDisplayValue(Devi, 1, i + 1, v2, k, 2)

		Next i

		'----------------------------------------------
		For i = 1 To LibDesc.Bp1Count
			' Row 0 is coloured over LibDesc.Bp1Count columns, but it was filled from
			' BpShared.Bp1Count.
			CalibrationMenus(Devi).Grid_Filter.SetFilteredCellBackColor(0, i, ECTConst.COLORE_INTESTAZIONI)
		Next i

		For i = 1 To LibDesc.Bp1Count
			CalibrationMenus(Devi).Grid_Filter.SetFilteredCellBackColor(1, i, ECTConst.COLORE_VALORI)
		Next i
		'----------------------------------------------
		LibDesc.GiaLetto = True
		' This clears only the local reference. Later lines go through OGGETTI_ARRAY(k) directly.
		LibDesc = Nothing

		Call PlaceholderHookB(Devi, False)
		If Not IsVectorFlagSet(Devi) Then Call SetLayoutMode(Devi, True)

		Call UpdateChartVisibility(Devi, k)
		Call UpdateGroupBoxText(Devi, k)

		CalibrationMenus(Devi).InfoAssiCondivisi.Text = Trim(Calibrations(Devi).OGGETTI_ARRAY(k).riga(3).VarName) + "=" + BpShared.DisplayIdentifierOggetto(LanguageId + 1)

		CalibrationMenus(Devi).Grid_Filter.SetFirstDisplayedBp1(1)

		Call CalibrationGridEditor.BreakpointGridEditor.UpdateBreakpointVisibility(Devi, k, True, False)

		Calibrations(Devi).MEMO_indice_oggetto_modificato = 0
		Call UpdateToolbarAvailability(Devi, k)

		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON11"), False)
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON12"), False)
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON13"), False)
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON14"), False)
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON21"), False)
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON03"), Not Calibrations(Devi).BasicCalibrationInfo.ReadOnlyFlag)

		CalibrationMenus(Devi).SetToolbarItemEnable(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON03"), False)

		' Zero height and width hide the first row and column of Grid_layout.
		CalibrationMenus(Devi).Grid_layout.RowStyles(0).Height = 0
		CalibrationMenus(Devi).Grid_layout.ColumnStyles(0).Width = 0
		'----------------------------------------------
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON26"), False) 'Imposta robot
		CalibrationMenus(Devi).SetToolbarItemVisibility(CalibrationMenus(Devi).ToolStripVettore.Items("BUTTON40"), False) 'Inserimento testo
		'----------------------------------------------
		'Patch animazione condivisa basicInfo:
		'dopo aver verificato che PID.StatTabOFactoryName contiene il nome dell'elf variante ( !!!! HO DOVUTO METTER SU ELENCO ELF CON 3 STELLE PRIMA di $ (in SF6->Elenco elf e in AggiornaModellodibase)
		'PER RISOLVERE IL BUG DEL DOPO CARICAMENTO RICETTA)) CHE PROVIENE DAL WD DA ECTControl, confrontando l'indice all'interno di un array
		'che contiene targhette delle animazioni, qui posso sostituire temoraneamente il contenuto di PID desctiption con quello dell'elf
		'variante. SE non è configurassi l'elenco elf aspetto la conferma dall'aggiornamento base. Infine se non concorda coll'elenco elf
		'forzo la sostituzione.  Per verificare questa patch abilitato il linput di base condiviso su 2 vettore che hanno delle animazioni condivise.
		Dim PSNS As String
		PSNS = BpShared.riga(3).StatTabOFactoryName

		' And binds tighter than Or, so a NON_STATISTICA table always enables the shared
		' animation. An ELFVIP table enables it only when the name check passes.
		If Calibrations(Devi).BasicCalibrationInfo.TabelType = TemplaType.NON_STATISTICA _
		Or Calibrations(Devi).BasicCalibrationInfo.TabelType = TemplaType.ELFVIP And Calibrations(Devi).ECTCommObj.StoElfNameValidoRigido(Calibrations(Devi).CanaliAnimazioni(1).DbMisBasePuro_get(), PSNS) Then
			' The vector's row 3 is replaced by the shared axis's row 3, so the animation follows
			' the axis description.
			Calibrations(Devi).OGGETTI_ARRAY(k).riga(3) = BpShared.riga(3)
			Calibrations(Devi).extern_animation_referenceOK = True
			Call SetAnimationActive(Devi, True)
			Call SetAnimationRequested(Devi, True)
			Call CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(Devi)
		Else
			Calibrations(Devi).extern_animation_referenceOK = False
			Call SetAnimationActive(Devi, False)
			Call SetAnimationRequested(Devi, False)
			Call CalibrationEditor2.CalibrationFormHelper.UpdateToolbarButton(Devi)
		End If

		'----------------------------------------------
		Calibrations(Devi).LastBp2_trovato = 0
		Calibrations(Devi).LastBp1_trovato = 0

		Calibrations(Devi).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
		Calibrations(Devi).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

		Call UpdateChartVisibility(Devi, k)

		'per abblitare o disabilitare il pulsante in toolbar
		Call ApplyComparisonHighlight(Devi, True, esitoConfronto, False)

		Calibrations(Devi).LastDatoX_Grid(1) = ""
		Calibrations(Devi).LastDatoX_Grid(2) = ""
		VectorView.Vettore_colori(Devi, 0, 0) = ECTConst.COLORE_VALORI
		' A rebuild stops here and keeps the existing pre-confirm memo and toolbar state.
		If sola_ricostruzione Then Exit Sub

		Call ResetPreConfirmMemo(Devi)

		Call UpdateToolbarState(Devi, k)
	End Sub

End Module
End Namespace
