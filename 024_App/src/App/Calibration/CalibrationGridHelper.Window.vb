Imports CalneZa
Imports DevComponents.AdvTree
Imports AppState.CalibrationGlobals

Namespace App.Calibration
''' <summary>
''' What the grid code asks of a calibration window beyond loading its objects: the grid's state,
''' its selection marks, the prompt for a limit value and the lookups in the compare window.
''' </summary>
Partial Module CalibrationGridHelper

    ''' <summary>The multiplier of the add/subtract step (CalibrationModifier's algeSubMultiplier).</summary>
    Public DisplayMode As Integer = 1
    ''' <summary>How held arrow keys repeat on the grid (0: no repeat).</summary>
    Public KeyRepeatMode As Integer

    ''' <summary>The headers of the current cell's row and column in red, the others plain.</summary>
    Public Sub HighlightSelectedRowColumn(ByVal calIndex As Integer)
        With CalibrationMenus(calIndex).Grid_Filter
            Dim bp1 As Integer, bp2 As Integer
            .AzzeraColoreBpSelezionato(Calibrations(calIndex).indice_oggetto)
            For col As Integer = 1 To .Grid.ColumnCount
                .SetBp1ForeColor(col, Color.Black)
            Next
            .GetCurrentCellBPsIndexes(bp1, bp2)
            If bp1 > 0 Then .SetBp1ForeColor(bp1, Color.Red)
            If bp2 > 0 Then .Grid.Rows(bp2 - 1).HeaderCell.Style.ForeColor = Color.Red
        End With
    End Sub

    ''' <summary>The breakpoint grids take the widths of the value grid's columns.</summary>
    Public Sub AggiornaColumnWidthGridAssi()
        If CalibrationMenus Is Nothing Then Exit Sub
        For Each window As DalmeTra.CalibC In CalibrationMenus
            If window Is Nothing Then Continue For
            For col As Integer = 0 To Math.Min(window.Grid_New.ColumnCount, window.BPGrid_Row0.ColumnCount) - 1
                window.BPGrid_Row0.Columns(col).Width = window.Grid_New.Columns(col).Width
            Next
        Next
    End Sub

    ''' <summary>The active window's commands (toolbars) are shown again.</summary>
    Public Sub PopolaFormComandi()
        If ActiveIndex < 0 OrElse CalibrationMenus(ActiveIndex) Is Nothing Then Exit Sub
        CalibrationMenus(ActiveIndex).ToolStripVettore.Refresh()
        CalibrationMenus(ActiveIndex).MenuStrip2d.Refresh()
    End Sub

    Public Sub PreparaLayoutGraficoVettore(ByVal calIndex As Integer)
        ChartVisibilityHelpers.ChartVisibilityService.RefreshChartVisibility(calIndex)
    End Sub

    ''' <summary>
    ''' A value changed: the charts and the compare marks show the objects again. True when other
    ''' objects carry the same factory name (linked to it), so the menus must follow.
    ''' </summary>
    Public Function UpdateLinkedObjects(ByVal calIndex As Integer, ByVal objectName As String) As Boolean
        ChartLayoutHelpers.ChartModeManager.RedrawChart(calIndex)
        CalibrationMenus(calIndex).ValutaCompare()
        If Trim(objectName) = "" Then Return False
        Dim count As Integer = 0
        For i As Integer = 1 To Calibrations(calIndex).num_oggetti
            If String.Equals(Trim(StringModule.StringaNonNull(Calibrations(calIndex).OGGETTI_ARRAY(i).FactoryName)), Trim(objectName), StringComparison.OrdinalIgnoreCase) Then count += 1
        Next
        Return count > 1
    End Function

    ''' <summary>
    ''' Asks for a value between minimum and maximum (scaled as the object shows it); cancelled is
    ''' True when the box is closed without one. newText holds what was typed.
    ''' </summary>
    Public Sub PromptForDoubleValue(ByVal owner As DalmeTra.CalibC, ByRef value As Double, ByVal prompt As String, ByVal title As String, ByVal descriptor As OggettoDescrittoreClass, ByVal varName As String, ByVal format As String, ByVal unit As String, ByVal scaling As GallaNor.ScaleConverter, ByVal minimum As Double, ByVal maximum As Double, ByRef cancelled As Boolean, ByVal offTable As Boolean, ByRef newText As String)
        Do
            newText = CommonModuleAC.CustomInputBox(owner, CalibrationEditor.ApplicationModule.SettingsDataSet, LanguageCode, varName & " [" & unit & "] (" & FORMATTA_VALORE(minimum, format) & " : " & FORMATTA_VALORE(maximum, format) & ")", title, prompt, FORMATTA_VALORE(value, format), cancelled, False, False)
            If cancelled Then Exit Sub
            Dim typed As Double = Val(Replace(newText, ",", "."))
            If typed >= minimum AndAlso typed <= maximum Then
                value = typed
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>The up/down step inputs beside the grid follow whether the grid's cells can be edited
    ''' (the grid itself stays enabled: its cells are chosen for the commands while they are read-only).</summary>
    Public Sub UpDwnEnableDisable()
        If ActiveIndex < 0 OrElse CalibrationMenus(ActiveIndex) Is Nothing Then Exit Sub
        CalibrationMenus(ActiveIndex).EditOptions.Enabled = Not CalibrationMenus(ActiveIndex).Grid_New.ReadOnly
    End Sub

    ''' <summary>The grid's corner header loses the title of the last object shown.</summary>
    Public Sub ClearGridTitleReference()
        If ActiveIndex < 0 OrElse CalibrationMenus(ActiveIndex) Is Nothing Then Exit Sub
        CalibrationMenus(ActiveIndex).Grid_New.TopLeftHeaderCell.Value = ""
    End Sub

    Public Sub UpdateStatusMessage(ByVal calIndex As Integer, ByVal text As String)
        CalibrationMenus(calIndex).InfoStatusStrip_Name.Text = text
    End Sub

    ''' <summary>One cell is selected: its row and column are marked and the charts follow it.</summary>
    Public Sub UpdateSingleSelection(ByVal calIndex As Integer)
        HighlightSelectedRowColumn(calIndex)
        ChartVisibilityHelpers.ChartVisibilityService.RefreshChartVarPoint(calIndex)
    End Sub

    ''' <summary>A time-diagram table changed: the ECU is told (on line) and the window shows it.</summary>
    Public Sub ShowTimeDiagramTable(ByVal calIndex As Integer, ByVal tableType As Integer, ByVal changed As Boolean, ByVal refreshOnly As Boolean)
        If changed AndAlso Not refreshOnly Then SendCalibrationCommand(calIndex, True)
        RefreshObjectDisplay(calIndex)
    End Sub

    ''' <summary>The selected table's start address is taken again for the window's table number.</summary>
    Public Sub SearchIndexesAndCoordinates(ByVal calIndex As Integer)
        With Calibrations(calIndex).BasicCalibrationInfo
            .Calibration1BasedIndex = Calibrations(calIndex).tabella_selezionata
        End With
    End Sub

    Public Sub RefreshStatusInfo(ByVal calIndex As Integer)
        CalibrationMenus(calIndex).InfoStatusStrip.Refresh()
    End Sub

    ''' <summary>The object shown is drawn again: grid and charts.</summary>
    Public Sub RefreshObjectDisplay(ByVal calIndex As Integer)
        CalibrationMenus(calIndex).Grid_New.Refresh()
        ChartLayoutHelpers.ChartModeManager.RedrawChart(calIndex)
    End Sub

    Public Sub RefreshGrid()
        If CalibrationMenus Is Nothing Then Exit Sub
        For Each window As DalmeTra.CalibC In CalibrationMenus
            If window IsNot Nothing Then window.Grid_New.Refresh()
        Next
    End Sub

    ''' <summary>The tree node of the object under root (Nothing when the object is not listed).</summary>
    Public Function FindNodeByObjectIndex(ByVal calIndex As Integer, ByVal root As Node, ByVal objectIndex As Integer) As Node
        If root Is Nothing Then Return Nothing
        If TypeOf root.DataKey Is DescriptorReader.DescriptorLookup.GridRowKey Then
            Dim key As DescriptorReader.DescriptorLookup.GridRowKey = CType(root.DataKey, DescriptorReader.DescriptorLookup.GridRowKey)
            If key.Kind = DescriptorReader.DescriptorLookup.NodeKind.ObjectNode AndAlso key.ObjectIndex = objectIndex Then Return root
        End If
        For Each child As Node In root.Nodes
            Dim found As Node = FindNodeByObjectIndex(calIndex, child, objectIndex)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The edited values of an off-line table (TabelType 0) are kept in the table: the table is
    ''' marked changed and the window no longer shows them as pending. failed stays False.
    ''' </summary>
    Public Sub Azioni_ChangeFromFantocci_To_Distribuzione(ByVal calIndex As Integer, ByVal tableType As Integer, ByRef failed As Boolean, ByVal objectIndex As Integer)
        failed = False
        IsTableModified(calIndex) = True
        RefreshObjectDisplay(calIndex)
    End Sub
End Module
End Namespace

Namespace Calibration.Comparison
Partial Module ComparisonHelpers
    ''' <summary>The object of the compare window that matches objectIndex (-1 when none); True when there is one.</summary>
    Public Function FindComparedObject(ByVal calIndex As Integer, ByVal silent As Boolean, ByVal objectIndex As Integer, ByRef matchIndex As Integer) As Boolean
        matchIndex = -1
        If AppState.CalibrationGlobals.Calibrations(calIndex).finestra_confronto < 0 Then Return False
        matchIndex = FindMatchingObjectIndex(calIndex, objectIndex)
        Return matchIndex > -1
    End Function
    Public Function TROVA_finestra_in_uso(ByVal calIndex As Integer, ByVal silent As Boolean, ByVal objectIndex As Integer, ByRef matchIndex As Integer) As Boolean
        Return FindComparedObject(calIndex, silent, objectIndex, matchIndex)
    End Function
    ''' <summary>True when the object equals its match in the compare window (matchIndex: the match, -1 none).</summary>
    Public Function CercaOggettoCorrispondente_e_Save_in_temp(ByVal calIndex As Integer, ByVal silent As Boolean, ByVal objectIndex As Integer, ByRef matchIndex As Integer) As Boolean
        matchIndex = -1
        Return CompareObjectValues(calIndex, objectIndex, matchIndex)
    End Function
    Public Function ConfrontaOggetto(ByVal calIndex As Integer, ByVal silent As Boolean, ByVal objectIndex As Integer, ByRef matchIndex As Integer) As Boolean
        Return CercaOggettoCorrispondente_e_Save_in_temp(calIndex, silent, objectIndex, matchIndex)
    End Function
    ''' <summary>Both windows' trees show their compare marks again after their cells were coloured
    ''' (the cells themselves are coloured by the caller, so this calls no refresh of the cells).</summary>
    Public Sub UpdateChangeMarkers(ByVal calIndex As Integer, ByVal compareIndex As Integer, ByVal objectIndex As Integer, ByVal changed As Boolean)
        For Each index As Integer In {calIndex, compareIndex}
            If index > -1 AndAlso Global.Calibration.Comparison.ComparisonHelpers.HasComparison(index) AndAlso CalibrationMenus(index).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
                Global.Calibration.Comparison.ComparisonHelpers.ColorMatchingNodes(index, CalibrationMenus(index).ElencoGruppiEOggettiTreeDEV.Nodes(0), True)
            End If
        Next
    End Sub
End Module
End Namespace
