' Per-form helpers for the calibration editor: each takes a form index that selects both the data
' in CalibrationGlobals.Calibrations and the window in CalibrationGlobals.CalibrationMenus, so
' both arrays must hold entries at that index. Cell values are read from
' ApplicationModule.ContentArray.Vettore_visualizzato, masked to 32 bits and turned into formatted
' physical values through the row's Scaling, either to compare two calibrations or to build cell
' tooltips. Other routines drive the grid filter (colours, enabling, header heights, breakpoint
' counts, selection) and the split-container layout. Selection changes made in code are wrapped in
' extern_inibisci_evento_modifica_selezione and followed by a toolbar refresh.
Imports System.Data.OleDb
Imports CalneZa
Imports GallaNor.GridFilter
Imports DevComponents.DotNetBar
Imports DevSkin
Imports TagCalulator
Imports ECTClass
Imports CalibrationEditor
Imports System.Math
Imports CalibrationEditor2
Imports AppState
Imports ApplicationState
Imports CalibrationFiles


Namespace App.Calibration
Partial Module CalibrationGridHelper


    ''' <summary>
    ''' Compares the same cell in two calibration forms, ind_form and i_curva1; the compare mode is
    ''' always taken from ind_form.
    ''' </summary>
    Public Function AreCellValuesEqual(ByVal ind_form As Integer, ByVal i_curva1 As Integer, ByVal dataRow As Integer, ByVal dataCol As Integer) As Boolean

        ' Only memberValue and memberPhysical are handled; with the compare off every cell counts as
        ' equal, for any other compare mode the function returns False.
        If CalibrationGlobals.Calibrations(ind_form).memberCompareMode = ComparisonModes.COMPARE_OFF Then Return True
        If CalibrationGlobals.Calibrations(ind_form).memberCompareMode = ECTClassFORM.MemberCompareEnum.memberValue Then

            ' Raw stored values are compared directly, so no scaling or formatting is applied.
            Return ApplicationModule.ContentArray.Vettore_visualizzato(ind_form, dataRow, dataCol) = ApplicationModule.ContentArray.Vettore_visualizzato(i_curva1, dataRow, dataCol)

        End If

        If CalibrationGlobals.Calibrations(ind_form).memberCompareMode = ECTClassFORM.MemberCompareEnum.memberPhysical Then

            Dim col1 As Integer
            Dim col2 As Integer
            Dim col1_phy_value As Double
            Dim col2_phy_value As Double
            Dim col1_str_value As String
            Dim col2_str_value As String

            Dim elemento_array1 As Integer
            Dim elemento_array2 As Integer

            col1_str_value = ""
            col2_str_value = ""

            ' Each side uses its own form's last selected object index, so the two cells can be
            ' scaled with different rows, byte widths and signedness.
            elemento_array1 = CalibrationGlobals.Calibrations(ind_form).indice_ultimo_oggetto_selezionato
            col1 = GetDataTypeCode(ind_form, elemento_array1, dataRow, dataCol)
            With CalibrationGlobals.Calibrations(ind_form).OGGETTI_ARRAY(elemento_array1)
                ' The mask keeps the low 32 bits as an unsigned value: a stored -1 becomes
                ' 4294967295 before Bintoing_X reinterprets it with the object's byte width and
                ' sign.
                col1_phy_value = .riga(col1).Scaling.Bintoing_X(CType(ApplicationModule.ContentArray.Vettore_visualizzato(ind_form, dataRow, dataCol) And &HFFFFFFFFL, UInt64), .BytesSingolaVar, .Signed)
                col1_str_value = FORMATTA_VALORE(col1_phy_value, .riga(col1).Format)
            End With


            elemento_array2 = CalibrationGlobals.Calibrations(i_curva1).indice_ultimo_oggetto_selezionato
            col2 = GetDataTypeCode(i_curva1, elemento_array2, dataRow, dataCol)
            With CalibrationGlobals.Calibrations(i_curva1).OGGETTI_ARRAY(elemento_array2)
                col2_phy_value = .riga(col2).Scaling.Bintoing_X(CType(ApplicationModule.ContentArray.Vettore_visualizzato(i_curva1, dataRow, dataCol) And &HFFFFFFFFL, UInt64), .BytesSingolaVar, .Signed)
                col2_str_value = FORMATTA_VALORE(col2_phy_value, .riga(col2).Format)
            End With


            ' The check is an exact, case-sensitive text comparison of the formatted values, so
            ' two different raw values that display the same text count as equal.
            Return StrComp(TOGLI_ZERI_INIZIALI_E_FINALI(col1_str_value), TOGLI_ZERI_INIZIALI_E_FINALI(col2_str_value), CompareMethod.Binary) = 0

        End If

    End Function


    ''' <summary>
    ''' Thin wrapper over the row's Scaling.Bintoing_X, used by UpdateCellToolTip for both the old
    ''' and the new value.
    ''' </summary>
    Public Function ConvertRawValue(ByVal Valore As UInt64, ByVal RigaClass As RigaClass, ByVal BytesSingolaVar As Integer, ByVal Signed As Boolean) As Double
        Return (RigaClass.Scaling.Bintoing_X(Valore, BytesSingolaVar, Signed))
    End Function


    ''' <summary>
    ''' Paints the main filter grid cell white on black; bpflag is not read or written here.
    ''' </summary>
    Public Sub HighlightFilteredCell(ByVal ind_form As Integer, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByRef bpflag As Boolean)

        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetFilteredCellForeColor(rowIndex, colIndex, System.Drawing.Color.White)
        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetFilteredCellBackColor(rowIndex, colIndex, System.Drawing.Color.Black)
        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetFilteredCellForeColor(rowIndex, colIndex, System.Drawing.Color.White)

    End Sub

    Public Sub SetFilterEnabled(ByVal ind_form As Integer, ByVal visiblityState As Boolean)
        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetEnabled(visiblityState)
    End Sub

    Public Function GetFilterEnabled(ByVal ind_form As Integer) As Boolean

        Return (CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.GetEnabled())

    End Function

    ''' <summary>
    ''' eventEnabled is cleared only while SetBPsCount runs and is then set to True, not restored to
    ''' its earlier value.
    ''' </summary>
    Public Sub SetBreakpointCount(ByVal ind_form As Integer, ByVal cordinateX As Integer, ByVal cycles As Integer, ByVal info As String)

        CalibrationGlobals.CalibrationMenus(ind_form).eventEnabled = False
        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetBPsCount(cordinateX, cycles, info)
        CalibrationGlobals.CalibrationMenus(ind_form).eventEnabled = True

    End Sub
    Public Sub PlaceholderHookA(ByVal ind_form As Integer, ByVal enabled As Boolean)

    End Sub

    Public Sub PlaceholderHookB(ByVal ind_form As Integer, ByVal enabled As Boolean)


    End Sub

    ''' <summary>
    ''' These three routines reset the header height on the main grid, the row-zero breakpoint grid
    ''' and the column-zero breakpoint grid respectively.
    ''' </summary>
    Public Sub ResetFilterHeaderHeight(ByVal ind_form As Integer)

        CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetStandardColumnHeaderHeight()

    End Sub

    Public Sub ResetRowZeroHeaderHeight(ByVal ind_form As Integer)

        CalibrationGlobals.CalibrationMenus(ind_form).BPGrid_Row0_Filter.SetStandardColumnHeaderHeight()

    End Sub

    Public Sub ResetColumnZeroHeaderHeight(ByVal ind_form As Integer)

        CalibrationGlobals.CalibrationMenus(ind_form).BPGrid_Column0_Filter.SetStandardColumnHeaderHeight()

    End Sub

    ''' <summary>
    ''' Sets the tooltip of a main grid cell to its physical value, and adds the old value in
    ''' parentheses when it differs.
    ''' </summary>
    Public Sub UpdateCellToolTip(ByVal ind_form As Integer, ByVal ind_x As Integer, ByVal ind_y As Integer, ByVal indice_riga As Integer)

        Dim indice_oggetto As Integer
        Dim str1 As String
        Dim str2 As String
        Dim vecchio_valore As UInt64
        Dim phVal1 As Double
        Dim phVal2 As Double

        'D1001 10-2009
        If ind_x = 0 Or ind_y = 0 Then Exit Sub

        indice_oggetto = CalibrationGlobals.Calibrations(ind_form).indice_oggetto
        ' With no current object (index 0), the tooltip is left untouched.
        If indice_oggetto = 0 Then Exit Sub

        str1 = ""
        str2 = ""
        With CalibrationGlobals.Calibrations(ind_form).OGGETTI_ARRAY(indice_oggetto)


            ' The old value is read from the reference calibration when one is loaded, otherwise
            ' from this form's stored content. The new value always comes from
            ' Vettore_visualizzato, whose Integer holds the raw value's low 32 bits.
            If CalibrationGlobals.Calibrations(ind_form).ReferenceCalibrationLoaded Then
                vecchio_valore = (ApplicationModule.ContentArray.Vettore_visualizzato(CalibrationGlobals.Calibrations(ind_form).ReferenceCalibrationIndex, ind_x, ind_y) And &HFFFFFFFFL)
            Else
                vecchio_valore = (ApplicationModule.ContentArray.Vettore_visualizzato(ind_form, ind_x, ind_y) And &HFFFFFFFFL) ' V6.5.001 29/04/2013	
            End If


            ' Old and new values are converted with the same row and variable layout, so any
            ' difference comes only from the raw values.
            phVal1 = ConvertRawValue(vecchio_valore, .riga(indice_riga), .BytesSingolaVar, .Signed)
            phVal2 = ConvertRawValue((ApplicationModule.ContentArray.Vettore_visualizzato(ind_form, ind_x, ind_y) And &HFFFFFFFFL), .riga(indice_riga), .BytesSingolaVar, .Signed)
            str1 = FORMATTA_VALORE(phVal1, .riga(indice_riga).Format)
            str2 = FORMATTA_VALORE(phVal2, .riga(indice_riga).Format)

            ' Without a reference calibration, both values come from the same cell and are always
            ' equal, so only the new value is shown. With raw values giving 12.5 and 10, the
            ' tooltip reads "12.5 (10)".
            If phVal1 = phVal2 Then

                CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetCellToolTipText(ind_x, ind_y, str2)

            Else

                CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.SetCellToolTipText(ind_x, ind_y, str2 & " (" & str1 & ")")

            End If

        End With

    End Sub

	' 16/07/2010
	Public Function IsEditingBPs(ByVal indForm As Integer) As Boolean

		Return CalibrationGlobals.Calibrations(indForm).BPsInFaseEditazione

	End Function

	''' <summary>
	''' Stores the breakpoint editing flag and recomputes the modify menu and its separator. They
	''' are visible only when the form is loaded, a calibration is loaded, Vettoreflag is set and
	''' editing is off.
	''' </summary>
	Public Sub SET_STATO_FASE_EDITAZIONE(ByVal ind_form As Integer, ByVal fase_editazione As Boolean)

		CalibrationGlobals.Calibrations(ind_form).BPsInFaseEditazione = fase_editazione
		CalibrationGlobals.CalibrationMenus(ind_form).modificamenu_separator.Visible = CalibrationGlobals.Calibrations(ind_form).FormLoaded And CalibrationGlobals.Calibrations(ind_form).CalibrazioneCaricata And CalibrationGlobals.Calibrations(ind_form).Vettoreflag And Not CalibrationGlobals.Calibrations(ind_form).BPsInFaseEditazione
		CalibrationGlobals.CalibrationMenus(ind_form).modificamenu.Visible = CalibrationGlobals.Calibrations(ind_form).FormLoaded And CalibrationGlobals.Calibrations(ind_form).CalibrazioneCaricata And CalibrationGlobals.Calibrations(ind_form).Vettoreflag And Not CalibrationGlobals.Calibrations(ind_form).BPsInFaseEditazione

	End Sub


	''' <summary>
	''' Keeps the selection consistent with the first visible breakpoints of the given object, then
	''' refreshes the toolbar in both branches.
	''' </summary>
	Public Sub UpdateCellSelection(ByVal ind_form As Integer, ByVal array As Integer)

		Dim bp1_val_x As Integer
		Dim bp2_val_x As Integer

		bp2_val_x = GetFirstBp2Visible(ind_form, array)
		bp1_val_x = GetFirstBp1Visible(ind_form, array)

		If CalibrationGlobals.Calibrations(ind_form).BPsInFaseEditazione = True Then

			' While editing, each selected breakpoint is raised to at least the first visible one:
			' Bp1_Selezionato_Base1 = 2 with Primo_Bp1_Visibile = 5 becomes 5. A larger selection
			' is left unchanged.
			If CalibrationGlobals.CalibrationMenus(ind_form).Bp2_Selezionato_Base1 < bp2_val_x Then CalibrationGlobals.CalibrationMenus(ind_form).Bp2_Selezionato_Base1 = bp2_val_x
			If CalibrationGlobals.CalibrationMenus(ind_form).Bp1_Selezionato_Base1 < bp1_val_x Then CalibrationGlobals.CalibrationMenus(ind_form).Bp1_Selezionato_Base1 = bp1_val_x

			CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.VerificaSoloUnBpSelezionato(array)


		Else

			' Outside editing, cells at coordinates that are not visible are deselected while the
			' selection-change flag is raised, then the flag is lowered. Note that bp2 is passed
			' before bp1.
			CalibrationGlobals.CalibrationMenus(ind_form).extern_inibisci_evento_modifica_selezione = True
			CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.DeselectCellsOnInvisibleCoordinates(bp2_val_x, bp1_val_x)
			CalibrationGlobals.CalibrationMenus(ind_form).extern_inibisci_evento_modifica_selezione = False

		End If

		CalibrationFormHelper.RefreshToolbarState(ind_form, CalibrationGlobals.CalibrationMenus(ind_form))

	End Sub
	''' <summary>
	''' Both getters read the first visible breakpoint stored on the object at i_oggetto of this
	''' form.
	''' </summary>
	Public Function GetFirstBp1Visible(ByVal ind_form As Integer, ByVal i_oggetto As Integer) As Integer

		Return CalibrationGlobals.Calibrations(ind_form).OGGETTI_ARRAY(i_oggetto).Primo_Bp1_Visibile

	End Function
	Public Function GetFirstBp2Visible(ByVal ind_form As Integer, ByVal i_oggetto As Integer) As Integer

		Return CalibrationGlobals.Calibrations(ind_form).OGGETTI_ARRAY(i_oggetto).Primo_Bp2_Visibile

	End Function

	Public Sub ClearGridSelection(ByVal ind_form As Integer)

		' The flag stays raised only for the duration of ClearSelection and is then set back to
		' False.
		CalibrationGlobals.CalibrationMenus(ind_form).extern_inibisci_evento_modifica_selezione = True

		CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.ClearSelection()
		CalibrationGlobals.CalibrationMenus(ind_form).extern_inibisci_evento_modifica_selezione = False

		CalibrationFormHelper.RefreshToolbarState(ind_form, CalibrationGlobals.CalibrationMenus(ind_form))

	End Sub

	''' <summary>
	''' stato True switches the form to array mode: FixArrays is disabled, the main array group box
	''' is shown and Vettoreflag is set, and False reverses each of these.
	''' </summary>
	Public Sub SetLayoutMode(ByVal ind_form As Integer, ByVal stato As Boolean)

		CalibrationGlobals.CalibrationMenus(ind_form).FixArrays.Enabled = Not stato

		' With more than one editor window, or PendingCalibrationIndex = 1, only one panel is
		' shown: panel 2 in array mode, panel 1 otherwise. In both cases the navigation pane
		' cannot collapse.
		If CountLoadedEditorWindows() > 1 Or PendingCalibrationIndex = 1 Then
			If stato Then
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel1Collapsed = True
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel2Collapsed = False
				CalibrationGlobals.CalibrationMenus(ind_form).MainNavigationPane.CanCollapse = False
			Else
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel1Collapsed = False
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel2Collapsed = True
				CalibrationGlobals.CalibrationMenus(ind_form).MainNavigationPane.CanCollapse = False
			End If
		Else
			CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel1Collapsed = False
			' The splitter is recomputed only when panel 2 was collapsed, so an already open
			' layout keeps its position. For example, a width of 800 and a stored setting of "30"
			' give CInt(800 * 0.3) = 240.
			If CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel2Collapsed Then
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Panel2Collapsed = False
				Dim percentage As String = ApplicationModule.GpsSettings.GetGeneralSetting("MainSplitContainer_SplitterPercentage", 50).settingValue
				Dim n_percentage As Integer = CInt(percentage)
				Dim Larghezza_pannello As Integer = CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.Width
				CalibrationGlobals.CalibrationMenus(ind_form).MainSplitContainer1.SplitterDistance = CInt(Larghezza_pannello * (n_percentage / 100))
			End If
			CalibrationGlobals.CalibrationMenus(ind_form).MainNavigationPane.CanCollapse = True
		End If
		ResizeNavigationPane(ind_form)

		CalibrationGlobals.CalibrationMenus(ind_form).GroupBoxPrincipaleArrayCalibrazione.Visible = stato
		CalibrationGlobals.CalibrationMenus(ind_form).Refresh()

		' Vettoreflag is set before UpdateGetBackButton and the two visibility checks below run,
		' so any of them that reads it sees the new mode.
		CalibrationGlobals.Calibrations(ind_form).Vettoreflag = stato

		CalibrationLoader.UpdateGetBackButton(ind_form)

		' 22/02/2010 controlla se deve visualizzare il tasto ricerca bp
		CalibrationGlobals.CalibrationMenus(ind_form).VerificaVisiblityRicerca()

		' 20/09/2006 adegua menu' modifica
		CalibrationGlobals.CalibrationMenus(ind_form).VerificaVisiblityModificaMenu()

	End Sub

	Public Function IsVectorFlagSet(ByVal ind_form As Integer) As Boolean

		Return (CalibrationGlobals.Calibrations(ind_form).Vettoreflag)

	End Function

	Public Function Is3DView(ByVal ind_form As Integer) As Boolean

		Return CalibrationGlobals.Calibrations(ind_form).Visualizzazione3d

	End Function

	''' <summary>
	''' Hides Grid_Filter directly and through SetGridFilterVisible, and also hides the SplitGridE2D
	''' container.
	''' </summary>
	Public Sub HideFilterGrid(ByVal ind_form As Integer)

		CalibrationGlobals.CalibrationMenus(ind_form).Grid_Filter.Visible = False
		SetGridFilterVisible(ind_form, False)
		CalibrationGlobals.CalibrationMenus(ind_form).SplitGridE2D.Visible = False

	End Sub

End Module
End Namespace
