' When a row of the calibration tree is entered, this module loads the matching object into the
' editor and prepares the layout around it. EnterGridCell takes the object index from the node's
' GridRowKey and returns early for re-entry or for non-zero row kinds. It resets the panel and
' toolbar layout, then chooses a loader from the object's numeric type code. For one- and
' two-dimensional objects it then places the filter cursor, computes edit limits and fills the
' increment controls through LoadIncrementControls and ApplyEditOptionsVisibility.
' RefreshSelectionWithoutEvents reapplies the comparison highlight while selchange_proibito is
' raised.
Imports CalneZa.FormAndControlModule
Imports CalneZa
Imports DorroLio
Imports RemotableChartValueGetSetStartStop
Imports RemotableChartValueGetSetInterface
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevComponents.AdvTree
Imports ECTTabOrder
Imports ExpandableGridView
Imports DevComponents.DotNetBar.Layout
Imports DalmeTra
Imports AppState.CalibrationGlobals
Imports CalibrationEditor
Imports FileChangeNotifier
Imports CalibrationUi
Imports DescriptorReader.DescriptorLookup

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' calIndex indexes both Calibrations and CalibrationMenus, so both must hold an entry for it.
    ''' selectedNode.DataKey must be a GridRowKey, or the CType conversions throw. forceReload is
    ''' only handed on to the per-type loaders.
    ''' </summary>
    Sub EnterGridCell(ByVal calIndex As Integer, ByVal selectedNode As Node, Optional ByVal forceReload As Boolean = False)
        ' tpg and ptpidx start at zero. They go to LoadAndVerifyChecksum and then to
        ' ShowChecksumLabels, and only in the shared-type branch.
        Dim tpg As Integer
        Dim ptpidx As Integer

        ' non permettiamo ulteriori cambi di DataGRidviewRow se ciò accade in grid_enter_Cell
        ' per non andare in loop infinito
        Dim objectIndex As Integer = -1

        ' The flag is raised at 63 and lowered at 211 and 228. While it is up, a nested call made
        ' during loading returns here instead of reloading the same grid.
        If Calibrations(calIndex).Dentro_Grid_EnterCell = True Then Exit Sub

        ' Only rows whose RowKind is 0 are processed. Any other kind returns before any
        ' calibration state or control is touched.
        If CInt(CType(selectedNode.DataKey, GridRowKey).RowKind) <> 0 Then Exit Sub

        ' 12/12/2012 riportato da versione 0220 (dove ho corretto baco troblesgrid che poi ho portato in tutte le versioni)
        If objectIndex = -1 Then objectIndex = CType(selectedNode.DataKey, GridRowKey).ObjectIndex

        ' The stored setting is read again only when the entered row belongs to a different object
        ' than last time. Moving between rows of the same object skips this block.
        If Calibrations(calIndex).indice_oggetto <> objectIndex Then
            ' 5/12/2012 memorizzo visualizzazione dettaglio setpoint abilitandolo da menu asdd/properties/calibration data/dynamic edit visualizations
            ' come settaggio locale
            Dim mystring As String
            ' "1" turns dynamic point editing on and "0" turns it off. Any other value, including
            ' a missing one, counts as off, and "0" is written back so the next read finds a
            ' definite value.
            mystring = ApplicationModule.SharedData.Carica_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice,
                           AppSettingsKeys.SettingsPath, "Editor_Dynamic_Edit_Point", "Enabled", False)
            If mystring = "1" Then
                DynamicEditPointEnabled = True
            ElseIf mystring = "0" Then
                DynamicEditPointEnabled = False
            Else
                ' valore di default = disabilitato
                DynamicEditPointEnabled = False
                ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice,
                           AppSettingsKeys.SettingsPath, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
            End If
            ' Recording the index here is what lets the check at 40 skip the settings read on the
            ' next entry for this object.
            Calibrations(calIndex).indice_oggetto = objectIndex
        End If

        ' 9/07/2012
        Dim tipo_dato As Integer = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).tipo
        ' tipondim decides at 206 whether the cursor, edit-limit and increment-control block runs
        ' after loading.
        Dim ndim As Byte = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).tipondim

        ' The flag is raised only after the early exits, so those paths leave it as it was.
        Calibrations(calIndex).Dentro_Grid_EnterCell = True

        ' GPaneltop holds a twip value, and it is converted to pixels for the menu form before it
        ' positions the filter grid.
        CalibrationMenus(calIndex).Grid_Filter.Top = TwipsToPixelsY(CalibrationMenus(calIndex), Calibrations(calIndex).GPaneltop)

        ' 22/01/2013
        UpdateGridPanelVisibility(calIndex, objectIndex)

        ' 23/08/2012
        If Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).AsseCondiviso = True Then
            ' Both branches call SetBp3dPanel with False and empty strings. They differ only in
            ' the height of LayOutVettore's first row.
            SetBp3dPanel(calIndex, False, "", "")

            ' 18/12/2017
            CalibrationMenus(calIndex).LayOutVettore.RowStyles(0).Height = 0
            CalibrationMenus(calIndex).LayOutVettore.Refresh()

        Else
            ' Versione 0330 per avere un comportamento corretto nella gestione delle label real time prendo decisione 
            ' di reimpostare sempre sta zona e non a seconda se array con assi condivisi o meno
            SetBp3dPanel(calIndex, False, "", "")

            If Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).ArrayConAssiCondivisi = True Then
                ' The 25-pixel first row appears only for arrays that have shared axes. Objects
                ' with their own shared axis, or plain arrays, get a zero-height row.
                CalibrationMenus(calIndex).LayOutVettore.RowStyles(0).Height = 25
            Else
                CalibrationMenus(calIndex).LayOutVettore.RowStyles(0).Height = 0
            End If
            CalibrationMenus(calIndex).LayOutVettore.Refresh()
        End If
        ' 22/10/2012 ora devo mettere sempre altezza 0, poichè avrò il Label1 completamente differente, 
        ' eliminato la label sopra il filtro

        CalibrationMenus(calIndex).Grid_layout.RowStyles(0).Height = 0
        ' The first row and first column of Grid_layout are collapsed on every entry, whatever the
        ' object type.
        CalibrationMenus(calIndex).Grid_layout.ColumnStyles(0).Width = 0


        ' PULSANTE TRASFERISCI
        CalibrationMenus(calIndex).SetToolbarItemVisibility(CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON26"), False)
        ' BUTTON26 and BUTTON40 are hidden on each entry, before the type dispatch runs.
        CalibrationMenus(calIndex).SetToolbarItemVisibility(CalibrationMenus(calIndex).ToolStripVettore.Items("BUTTON40"), False)

        ' Type codes not listed in any Case load nothing. They still go through the ndim block
        ' below.
        Select Case tipo_dato

            ' This shared group loads nothing into Grid_New and does not reset its state. When
            ' ReferenceCalibrationType is True, the group does nothing at all.
            Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30

                ' 29/04/2013
                If Calibrations(calIndex).ReferenceCalibrationType = False Then
                    ' 28/08/2012
                    ' se prima ero in seleziona la tabella e adesso invece no, sistemo comunque per bene la view dei litsbox..
                    If IsVectorFlagSet(calIndex) = True Then
                        SetLayoutMode(calIndex, False)
                        ' metto qua cosi i filtri che comprendono molte colonne hanno meno spazio a sinistra
                        ' 02/07/2013
                        ' lo faccio qua piuttosto..
                        AggiornaColumnWidthGridAssi()
                    End If

                    ' The value is written with the "cvalue" key and all three trailing flags off.
                    WriteObjectValue(calIndex, objectIndex, selectedNode, "cvalue", False, "", False)

                    ' 24/07/2012
                    ' mettiamola qua..rimaneva deselezionato il valore di default nel combobox
                    Dim t As New CalneZa.OggettoDescrittoreClass
                    ' A new descriptor instance is filled by LoadAndVerifyChecksum and then
                    ' passed, with tpg and ptpidx, to ShowChecksumLabels.
                    LoadAndVerifyChecksum(calIndex, t, tpg, ptpidx, False)
                    ' in entrambi i casi, sono single tabel  o bin search, è indifferente, ho messaggio di warning aggiuntivo perchè la grid è pro rata
                    ShowChecksumLabels(calIndex, t, tpg, ptpidx)

                End If

            Case 7
                ' Every single-code case follows the same pattern. It calls its loader with
                ' forceReload and then resets Grid_New's state, so no state is left over from the
                ' previous object.
                LoadObjectGrid(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 8
                LoadObjectGrid2(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 2
                LoadObjectTable(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 3
                SetupObjectView(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 4
                ' Codes 2 and 4 go through the same loader, LoadObjectTable.
                LoadObjectTable(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 5
                LoadObjectTable2(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 60
                LoadVectorFromTable(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 61
                LoadVectorFromDevice(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 67
                LoadCalibrationTable(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 68
                LoadSharedAxesTable(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 62
                LoadObjectIntoGrid(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 63
                LoadTableView(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 64
                PopulateCalibrationGrid(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 65
                LoadCalibrationTable2(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 72
                LoadSequenceIntoGrid(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 73
                InitializeTableView(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 74
                ShowReadOnlyObject(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

            Case 75
                PrepareObjectGrid(calIndex, objectIndex, forceReload)
                CalibrationStateReset.ResetGridState(CalibrationMenus(calIndex).Grid_New)

        End Select

        ' 1/08/2012
        ' in all types where objects have only vertical axis and we display bargraph on the right
        ' vertical layout becomes available ( paragraph and column )

        Select Case ndim
            ' Only objects with one or two dimensions get the cursor placement, edit-limit
            ' recalculation and increment-control refresh. Other ndim values skip all of it.
            Case 1, 2

                ' 30/07/2012
                CalibrationMenus(calIndex).Grid_Filter.SetCurrentCellCoordinates(objectIndex, GetFirstBp2Visible(calIndex, objectIndex), GetFirstBp1Visible(calIndex, objectIndex))
                ' The guard is lowered here, so any nested EnterGridCell triggered by the calls
                ' below runs in full.
                Calibrations(calIndex).Dentro_Grid_EnterCell = False
                ' 16/05/2012
                PreparaLayoutGraficoVettore(calIndex)
                AggiornaColumnWidthGridAssi()
                ' 16/05/2012
                ResetCorrectionInputs(calIndex)
                ' myidx is the data type code of the first visible cell, found from the first
                ' visible bp2 and bp1 indexes. It selects the riga entry whose Scaling, MinEdit,
                ' MaxEdit and Format feed the edit parameters.
                Dim myidx As Integer = GetDataTypeCode(calIndex, objectIndex, GetFirstBp2Visible(calIndex, objectIndex), GetFirstBp1Visible(calIndex, objectIndex))
                ' DirectCast requires riga(myidx) to be a RigaClass instance, and any other
                ' element type throws InvalidCastException.
                Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).CalcolaParametriBasePerModifiche(Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).riga(myidx).Scaling, DirectCast(Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).riga(myidx), RigaClass).MinEdit, DirectCast(Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).riga(myidx), RigaClass).MaxEdit, DirectCast(Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).riga(myidx), RigaClass).Format)

                ' inserito qua il codice seguente per risolvere baco 
                ' background non impostato correttamente dopo spostamento con alert vettoriale 
                ' selezioni alert con offset costante e poi provavi a spostarlo
                LoadIncrementControls(calIndex, objectIndex)

                ApplyEditOptionsVisibility(calIndex)

        End Select
        ' This second reset covers paths that skip the ndim block. For one- and two-dimensional
        ' objects, the flag is already down.
        Calibrations(calIndex).Dentro_Grid_EnterCell = False
    End Sub

    ''' <summary>
    ''' Copies the object's stored increment settings into the absolute and percentage spin inputs.
    ''' PercentChange picks which checkbox is ticked, and exactly one of the two ends up checked.
    ''' </summary>
    Sub LoadIncrementControls(calIndex As Integer, objectIndex As Integer)
        CalibrationMenus(calIndex).AbsCheckBox.Checked = Not Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).PercentChange
        CalibrationMenus(calIndex).PercCheckBox.Checked = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).PercentChange
        CalibrationMenus(calIndex).AbsIncDI.Value = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngBase
        CalibrationMenus(calIndex).AbsIncDI.Increment = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngMinimo
        ' The minimum equals the step, so the absolute inputs cannot go below one minimum
        ' increment.
        CalibrationMenus(calIndex).AbsIncDI.MinValue = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngMinimo
        ' "0.####" shows up to four decimals and drops trailing zeros: 2.25 displays as "2.25" and
        ' 3 as "3".
        CalibrationMenus(calIndex).AbsIncDI.DisplayFormat = "0.####"
        CalibrationMenus(calIndex).AbsShiftIncDI.Value = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngShift
        CalibrationMenus(calIndex).AbsShiftIncDI.Increment = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngMinimo
        CalibrationMenus(calIndex).AbsShiftIncDI.MinValue = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoIngMinimo
        CalibrationMenus(calIndex).AbsShiftIncDI.DisplayFormat = "0.####"

        CalibrationMenus(calIndex).PercDI.Value = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercBase
        CalibrationMenus(calIndex).PercDI.Increment = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercMinimo
        CalibrationMenus(calIndex).PercDI.MinValue = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercMinimo
        ' Percentage inputs are capped at 100, with a floor equal to their minimum step.
        CalibrationMenus(calIndex).PercDI.MaxValue = 100
        CalibrationMenus(calIndex).PercDI.DisplayFormat = "0.####"
        CalibrationMenus(calIndex).PercShiftDI.Value = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercShift
        CalibrationMenus(calIndex).PercShiftDI.Increment = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercMinimo
        CalibrationMenus(calIndex).PercShiftDI.MinValue = Calibrations(calIndex).OGGETTI_ARRAY(objectIndex).IncrementoPercMinimo
        CalibrationMenus(calIndex).PercShiftDI.MaxValue = 100
        CalibrationMenus(calIndex).PercShiftDI.DisplayFormat = "0.####"
    End Sub

    ''' <summary>
    ''' Reads the Editor/EditOptionsVisible setting to decide whether the expandable edit-options
    ''' pane is shown and expanded.
    ''' </summary>
    Sub ApplyEditOptionsVisibility(calIndex As Integer)
        Dim myval As Integer = 0
        Try
            Dim mystring As String
            mystring = ApplicationModule.SharedData.Carica_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice,
                           AppSettingsKeys.SettingsPath, "Editor", "EditOptionsVisible", False)
            ' An empty setting counts as 0. Non-numeric text makes CInt throw, the message is
            ' printed, and myval stays 0.
            If mystring = "" Then
                myval = 0
            Else
                myval = CInt(mystring)
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' Only exactly 1 shows and expands the pane. Any other number, such as 0, 2 or -1, hides
        ' and collapses it.
        If myval = 1 Then
            CalibrationMenus(calIndex).GridExpandableSplitter.ExpandableControl.Visible = True
            CalibrationMenus(calIndex).GridExpandableSplitter.Expanded = True
        Else
            CalibrationMenus(calIndex).GridExpandableSplitter.ExpandableControl.Visible = False
            CalibrationMenus(calIndex).GridExpandableSplitter.Expanded = False
        End If

    End Sub

    ''' <summary>
    ''' Raises selchange_proibito for the duration of ApplyComparisonHighlight, so selection-change
    ''' handlers that check this flag can tell the change comes from here.
    ''' </summary>
    Sub RefreshSelectionWithoutEvents(calIndex As Integer)

        Calibrations(calIndex).selchange_proibito = True
        Dim highlightChanged As Boolean
        ' highlightChanged is a local that only receives the call's output.
        ApplyComparisonHighlight(calIndex, True, highlightChanged, False)

        Calibrations(calIndex).selchange_proibito = False

    End Sub

End Module
End Namespace
