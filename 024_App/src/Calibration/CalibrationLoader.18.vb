' Builds the vector-calibration view of one editor, picked by le_index, for the descriptor at
' px_index: a two-row grid whose row 0 holds the breakpoint axis and row 1 the values.
' ShowValueGrid reads both rows from the editor's own calibration buffer, while ShowSharedAxesGrid
' takes the axis from another descriptor named by Bp1SharedAxes_Index and only the values from the
' own buffer. Both follow the same order: reset the views and load the descriptor, write headers,
' then fill the display vector, the default vector and the grid cells together, then set up
' panels, toolbar, animation and comparison colours. Sub_call decides whether memo data and
' toolbar buttons are refreshed at the end.
Imports CalneZa
Imports AppContext
Imports AppConstants
Imports CalibrationViewService
Imports ToolStripHelper
Imports CalibrationGrid

Namespace Calibration
Partial Module CalibrationLoader

    Public Sub ShowValueGrid(
             ByVal le_index As Integer,
             ByVal px_index As Integer,
            Optional ByVal Sub_call As Boolean = False)
        ' Reversal is on only when the global ReversalMode equals 1, and it is set before any cell
        ' is written.
        AppState.CalibEditors(le_index).Grid_Filter.ProtonicReversal = (AppState.ReversalMode = 1)
        HideDataViews(le_index)
        SetBp3dLabelAndText(le_index, False, "", "")
        ' A height of zero collapses the top row of the vector layout, which hides the shared-axes
        ' caption; the shared-axes view sets it to 25 instead.
        AppState.CalibEditors(le_index).LayOutVettore.RowStyles(0).Height = 0
        AppState.CalibEditors(le_index).LayOutVettore.Refresh()
        LoadDescriptorData(le_index, px_index)
        ClearAnimationChannelTitles(le_index)
        Dim Title$
        Dim imacrovar%
        Dim updown As Byte
        Dim valeu As Double
        Dim vectorsingleverlength%
        Dim False_rem As Boolean
        Dim ElfNametxt$
        '
        ' Inserimento dati nella griglia
        '
        With AppState.CalibrationParams(le_index, px_index)
            ' Sets the breakpoint count to Bp1Count without raising change events, so the grid
            ' does not react while it is still half built.
            UpdateBpCountWithoutEvents(le_index, 1, .Bp1Count, .riga(2).Format)
            ReservedFlagHandlerOne(le_index, True)
            ReservedFlagHandlerTwo(le_index, True)
            ResetGridHeaderHeight(le_index)
            AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
            ' Row 0 carries the axis variable name (riga(3)) and row 1 the value variable name
            ' (riga(2)), padded with a space each side, in column 0.
            Title = " " & Trim(.riga(3).VarName) & " "
            AppState.CalibEditors(le_index).Grid_Filter.SetCelltext(0, 0, Title, "")
            AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)
            Title = " " & Trim(.riga(2).VarName) & " "
            AppState.CalibEditors(le_index).Grid_Filter.SetCelltext(1, 0, Title, "")
            ' Sizes the displayed vector to one axis by Bp1Count before the loops below write
            ' elements 1..Bp1Count into it.
            VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(le_index, 1, .Bp1Count, AppState.GridStates(le_index).GridTotRows, AppState.GridStates(le_index).GridTotCols)
            ResetCellValues(le_index)
            ApplyHeaderColors(le_index, px_index)
            ' The BP edit button shows only when the table is not read-only; the shared-axes view
            ' always hides it.
            AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON04"), Not AppState.GridStates(le_index).Base.ReadOnlyFlag)
            ToolbarItemHelper.ApplyToolbarColor(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON04"))
            AppState.GridStates(le_index).BPModificabileNelVettoreCorrente = True
            SetBp3dLabelAndText(le_index, False, "", "")
            AppState.CalibEditors(le_index).LayOutVettore.RowStyles(0).Height = 0
            AppState.CalibEditors(le_index).LayOutVettore.Refresh()
            ' GPaneltop is held in twips and is converted to pixels for the grid position.
            AppState.CalibEditors(le_index).Grid_Filter.Top = FormAndControlModule.TwipsToPixelsY(AppState.CalibEditors(le_index), AppState.GridStates(le_index).GPaneltop)
            '
            '*PRIMO VETTORIALE
            '
            For imacrovar = 0 To .Bp1Count - 1
                ' An index past the end of the buffer is logged and read as 0, so a short buffer
                ' still gives a full row, with zeros in the missing cells.
                Try
                    updown = AppState.CalibrationBuffer(le_index, .byte_inizio.QByte + imacrovar)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    updown = 0
                End Try
                ' One buffer entry per element, converted with the axis row's format and sign.
                ' Example: Bp1Count 4 and QByte 100 read axis entries 100..103 into grid columns
                ' 1..4, because column 0 holds the title.
                valeu = CDbl(ConvertRawToValue(updown, .riga(3), .BytesSingolaVar, .Signed))
                ' The same raw value goes to both the displayed and the default vector, so both
                ' start equal and a later edit can be compared with the loaded value.
                Call VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(le_index, 0, imacrovar + 1, updown)
                Call VectorDisplayHost.VectorDisplayService.set_vettore_default(le_index, 0, imacrovar + 1, updown)
                Call WriteRangeCell(le_index, 0, imacrovar + 1, valeu, px_index, 3)
            Next
            ' The value row starts right after the axis row. In the example above it reads entries
            ' 104..107.
            vectorsingleverlength = .Bp1Count
            '
            '*SECONDO VETTORIALE
            '
            For imacrovar = 0 To .Bp1Count - 1
                Try
                    updown = AppState.CalibrationBuffer(le_index, .byte_inizio.QByte + imacrovar + vectorsingleverlength)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    updown = 0
                End Try
                valeu = CDbl(ConvertRawToValue(updown, .riga(2), .BytesSingolaVar, .Signed))
                Call VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(le_index, 1, imacrovar + 1, updown)
                Call VectorDisplayHost.VectorDisplayService.set_vettore_default(le_index, 1, imacrovar + 1, updown)
                Call WriteRangeCell(le_index, 1, imacrovar + 1, valeu, px_index, 2)
            Next
            '
            For imacrovar = 1 To .Bp1Count
                ' Axis cells get the header colour and value cells the value colour, over columns
                ' 1..Bp1Count only, so column 0 keeps the colours set with the titles.
                AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(0, imacrovar, ECTConst.COLORE_INTESTAZIONI)
            Next
            '
            For imacrovar = 1 To .Bp1Count
                AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(1, imacrovar, ECTConst.COLORE_VALORI)
            Next
            '
            .GiaLetto = True
        End With
        '
        Call SetBpEditPhase(le_index, False)
        ' Switches to the array-calibration view only when the vector flag is not already set.
        If Not IsVectorFlagSet(le_index) Then
            Call SetArrayCalibrationView(le_index, True)
        End If
        '
        Call ApplyViewVisibility(le_index, px_index)
        ' Shows the grid panel and collapses the second panel of both split containers, so no 3D
        ' or 2D chart area stays open for a vector.
        AppState.CalibEditors(le_index).SplitGridE3d.Panel1Collapsed = False
        AppState.CalibEditors(le_index).SplitGridE3d.Panel2Collapsed = True
        AppState.CalibEditors(le_index).SplitGridE2D.Panel1Collapsed = False
        AppState.CalibEditors(le_index).SplitGridE2D.Panel2Collapsed = True

        Call SetGroupBoxText(le_index, px_index)
        AppState.CalibEditors(le_index).InfoAssiCondivisi.Text = ""
        ' Scrolls back to the first breakpoint column, so a previous table's scroll position is
        ' not kept.
        AppState.CalibEditors(le_index).Grid_Filter.SetFirstDisplayedBp1(1)
        Call CalibrationTreeBuilder.FillCellGrid(le_index, px_index, True, False)
        ' Resets the modified-object memo index, so the freshly loaded table starts as unmodified.
        AppState.GridStates(le_index).MEMO_indice_oggetto_modificato = 0
        Call UpdateToolbarVisibility(le_index, px_index)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON11"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON12"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON13"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON14"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON21"), False)
        'se readonly allora disabilitare anche il tasto salva ECT
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON03"), Not AppState.GridStates(le_index).Base.ReadOnlyFlag)
        AppState.CalibEditors(le_index).SetToolbarItemEnable(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON03"), False)
        '
        AppState.CalibEditors(le_index).Grid_layout.RowStyles(0).Height = 0
        AppState.CalibEditors(le_index).Grid_layout.ColumnStyles(0).Width = 0
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON26"), False)
        ' The animation check uses the factory name of the axis row.
        ElfNametxt = AppState.CalibrationParams(le_index, px_index).riga(3).StatTabOFactoryName
        ' And binds tighter than Or, so this reads as Padre, or else Figlio together with a valid
        ' name. Both operators evaluate both sides, so StoElfNameValidoRigido is called even for a
        ' Padre table.
        If AppState.GridStates(le_index).Base.TabelType = ECTTipoTab.EFI_MisureCorrPadre Or AppState.GridStates(le_index).Base.TabelType = ECTTipoTab.EFI_MisureCorrFiglio And AppState.CalibEditors(le_index).ServerNodesList(0).ECTCommObj.StoElfNameValidoRigido(AppState.GridStates(le_index).CanaliAnimazioni(1).DbMisBasePuro_get, ElfNametxt) = True Then
            AnimationEnabled(le_index) = True
            SetButton20Visibility(le_index, True)
            ApplyButton20State(le_index, True)
            ' The chart is refreshed on both branches, after the animation state and button 20
            ' have been set.
            CalibrationGridCommands.RefreshChart(le_index)
        Else
            AnimationEnabled(le_index) = False
            SetButton20Visibility(le_index, False)
            ApplyButton20State(le_index, False)
            CalibrationGridCommands.RefreshChart(le_index)
        End If
        ' Clears the last breakpoints found and reinitialises both animation channel sources, so
        ' tracking from the previous table does not carry over.
        AppState.GridStates(le_index).LastBp2_trovato = 0
        AppState.GridStates(le_index).LastBp1_trovato = 0
        AppState.GridStates(le_index).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        AppState.GridStates(le_index).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()
        ' Applied again because animation state and button visibility changed after the first
        ' call.
        ApplyViewVisibility(le_index, px_index)
        ' False_rem is never assigned, so it is passed as False.
        ApplyComparisonColors(le_index, True, False_rem, False)
        '
        AppState.GridStates(le_index).LastDatoX_Grid(1) = ""
        AppState.GridStates(le_index).LastDatoX_Grid(2) = ""
        VectorDisplayHost.VectorDisplayService.set_vettore_colori(le_index, 0, 0, ECTConst.COLORE_VALORI)
        ' A nested call (Sub_call True) leaves memo data and toolbar buttons as they were.
        If Sub_call = False Then
            Call ClearMemoData(le_index)
            Call UpdateToolbarButtons(le_index, px_index)
        End If
        '
    End Sub
    '
    Public Sub ShowSharedAxesGrid(
             ByVal le_index As Integer,
             ByVal px_index As Integer,
            Optional ByVal Sub_call As Boolean = False)
        Dim Title$
        Dim imacrovar%
        Dim updown As Byte
        Dim valeu As Double
        Dim vectorsingleverlength%
        Dim False_rem As Boolean
        ' Passed on each axis read below; it starts as True.
        Dim bolla_richiamata As Boolean = True
        AppState.CalibEditors(le_index).Grid_Filter.ProtonicReversal = (AppState.ReversalMode = 1)
        HideDataViews(le_index)
        SetBp3dLabelAndText(le_index, False, "", "")
        ' A height of 25 shows the top layout row that holds the InfoAssiCondivisi caption set
        ' further down.
        AppState.CalibEditors(le_index).LayOutVettore.RowStyles(0).Height = 25
        AppState.CalibEditors(le_index).LayOutVettore.Refresh()
        ' The shared descriptor is loaded only when loading the own descriptor succeeds and the
        ' shared index is not negative.
        If LoadDescriptorData(le_index, px_index) Then
            If AppState.CalibrationParams(le_index, px_index).Bp1SharedAxes_Index > -1 Then
                LoadDescriptorData(le_index, AppState.CalibrationParams(le_index, px_index).Bp1SharedAxes_Index)
            End If
        End If
        '
        Dim SharedDescriptor As OggettoDescrittoreClass = AppState.CalibrationParams(le_index, AppState.CalibrationParams(le_index, px_index).Bp1SharedAxes_Index)
        Dim ElfNametxt$
        '
        ' Inserimento dati nella griglia
        '
        With AppState.CalibrationParams(le_index, px_index)
            UpdateBpCountWithoutEvents(le_index, 1, .Bp1Count, .riga(2).Format)
            ReservedFlagHandlerOne(le_index, True)
            ReservedFlagHandlerTwo(le_index, True)
            ResetGridHeaderHeight(le_index)
            AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(0, 0, ECTConst.COLORE_VALORI)
            Title = " " & Trim(.riga(3).VarName) & " "
            AppState.CalibEditors(le_index).Grid_Filter.SetCelltext(0, 0, Title, "")
            AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(1, 0, ECTConst.COLORE_VALORI)
            Title = " " & Trim(.riga(2).VarName) & " "
            AppState.CalibEditors(le_index).Grid_Filter.SetCelltext(1, 0, Title, "")
            VectorDisplayHost.VectorDisplayService.dimensioni_vettore_visualizzato(le_index, 1, .Bp1Count, AppState.GridStates(le_index).GridTotRows, AppState.GridStates(le_index).GridTotCols)
            ResetCellValues(le_index)
            ApplyHeaderColors(le_index, px_index)
            ' Breakpoints come from another table here, so the BP edit button is hidden and
            ' BPModificabileNelVettoreCorrente is False.
            AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON04"), False)
            ToolbarItemHelper.ApplyToolbarColor(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON04"))
            AppState.GridStates(le_index).BPModificabileNelVettoreCorrente = False
            '
            '*PRIMO VETTORIALE
            '
            vectorsingleverlength = 0
            Dim Chiave As ULong
            For imacrovar = 0 To SharedDescriptor.Bp1Count - 1
                ' Axis elements are read from the shared descriptor with a stride of
                ' BytesSingolaVar, for example QByte 200 and 2 bytes per variable give offsets
                ' 200, 202, 204. A failed read skips the element, so that cell keeps the value
                ' left by ResetCellValues.
                If Not ReadUnsignedValue(le_index, SharedDescriptor, SharedDescriptor.byte_inizio.QByte + (imacrovar * SharedDescriptor.BytesSingolaVar), AppState.GridStates(le_index).Base.Devicename, AppState.GridStates(le_index).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), Chiave, bolla_richiamata) Then
                    Continue For
                End If
                ' Converts with the shared descriptor's axis format and sign, while the cell is
                ' still written under px_index.
                valeu = CDbl(ConvertRawToValue(Chiave, SharedDescriptor.riga(3), SharedDescriptor.BytesSingolaVar, SharedDescriptor.Signed))
                ' The display and default vectors take the raw value through RawToInt32, since
                ' Chiave is a ULong.
                VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(le_index, 0, imacrovar + 1, RawToInt32(Chiave))
                VectorDisplayHost.VectorDisplayService.set_vettore_default(le_index, 0, imacrovar + 1, RawToInt32(Chiave))
                Call WriteRangeCell(le_index, 0, imacrovar + 1, valeu, px_index, 3)
            Next
            '
            '*SECONDO VETTORIALE
            '
            vectorsingleverlength = 0
            ' This loop runs to the own Bp1Count while the axis loop runs to the shared Bp1Count;
            ' the grid was sized from the own count.
            For imacrovar = 0 To .Bp1Count - 1
                Try
                    updown = AppState.CalibrationBuffer(le_index, .byte_inizio.QByte + imacrovar + vectorsingleverlength)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    updown = 0
                End Try
                valeu = CDbl(ConvertRawToValue(updown, .riga(2), .BytesSingolaVar, .Signed))
                VectorDisplayHost.VectorDisplayService.set_vettore_visualizzato(le_index, 1, imacrovar + 1, updown)
                VectorDisplayHost.VectorDisplayService.set_vettore_default(le_index, 1, imacrovar + 1, updown)
                Call WriteRangeCell(le_index, 1, imacrovar + 1, valeu, px_index, 2)
            Next
            For imacrovar = 1 To .Bp1Count
                AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(0, imacrovar, ECTConst.COLORE_INTESTAZIONI)
            Next
            For imacrovar = 1 To .Bp1Count
                AppState.CalibEditors(le_index).Grid_Filter.SetFilteredCellBackColor(1, imacrovar, ECTConst.COLORE_VALORI)
            Next

            .GiaLetto = True
        End With
        '
        Call SetBpEditPhase(le_index, False)
        If Not IsVectorFlagSet(le_index) Then
            Call SetArrayCalibrationView(le_index, True)
        End If
        '
        Call ApplyViewVisibility(le_index, px_index)
        Call SetGroupBoxText(le_index, px_index)
        ' The caption pairs the axis name with the shared table's identifier at
        ' DisplayIdentifierIndex + 1. Example: axis name "RPM" and identifier "TAB_X" give
        ' "RPM=TAB_X".
        AppState.CalibEditors(le_index).InfoAssiCondivisi.Text = Trim(AppState.CalibrationParams(le_index, px_index).riga(3).VarName) & "=" & SharedDescriptor.DisplayIdentifierOggetto(AppState.DisplayIdentifierIndex + 1)
        '
        AppState.CalibEditors(le_index).Grid_Filter.SetFirstDisplayedBp1(1)
        Call CalibrationTreeBuilder.FillCellGrid(le_index, px_index, True, False)
        AppState.GridStates(le_index).MEMO_indice_oggetto_modificato = 0
        Call UpdateToolbarVisibility(le_index, px_index)
        ' BUTTON11 is shown only in the shared-axes view; the plain view hides it.
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON11"), True)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON12"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON13"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON14"), False)
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON21"), False)
        'se readonly allora disabilitare anche il tasto salva ECT
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON03"), Not AppState.GridStates(le_index).Base.ReadOnlyFlag)
        AppState.CalibEditors(le_index).SetToolbarItemEnable(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON03"), False)
        '
        AppState.CalibEditors(le_index).Grid_layout.RowStyles(0).Height = 0
        AppState.CalibEditors(le_index).Grid_layout.ColumnStyles(0).Width = 0
        AppState.CalibEditors(le_index).SetToolbarItemVisibility(AppState.CalibEditors(le_index).ToolStripVettore.Items("BUTTON26"), False)
        ' The animation check here uses the shared descriptor's factory name, because the axis
        ' belongs to that table.
        ElfNametxt = SharedDescriptor.riga(3).StatTabOFactoryName
        ' The same precedence as in the plain view applies: Padre alone is enough, while Figlio
        ' also needs a valid name.
        If AppState.GridStates(le_index).Base.TabelType = ECTTipoTab.EFI_MisureCorrPadre Or AppState.GridStates(le_index).Base.TabelType = ECTTipoTab.EFI_MisureCorrFiglio And AppState.CalibEditors(le_index).ServerNodesList(0).ECTCommObj.StoElfNameValidoRigido(AppState.GridStates(le_index).CanaliAnimazioni(1).DbMisBasePuro_get, ElfNametxt) = True Then
            ' When animation is enabled, the current descriptor's axis row is replaced with the
            ' shared one, so later animation work reads the shared axis definition. This happens
            ' after the grid has been filled.
            AppState.CalibrationParams(le_index, px_index).riga(3) = SharedDescriptor.riga(3)
            AnimationEnabled(le_index) = True
            SetButton20Visibility(le_index, True)
            ApplyButton20State(le_index, True)
            CalibrationGridCommands.RefreshChart(le_index)
        Else
            AnimationEnabled(le_index) = False
            SetButton20Visibility(le_index, False)
            ApplyButton20State(le_index, False)
            CalibrationGridCommands.RefreshChart(le_index)
        End If
        AppState.GridStates(le_index).LastBp2_trovato = 0
        AppState.GridStates(le_index).LastBp1_trovato = 0
        AppState.GridStates(le_index).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        AppState.GridStates(le_index).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()
        ApplyViewVisibility(le_index, px_index)
        ApplyComparisonColors(le_index, True, False_rem, False)
        AppState.GridStates(le_index).LastDatoX_Grid(1) = ""
        AppState.GridStates(le_index).LastDatoX_Grid(2) = ""
        VectorDisplayHost.VectorDisplayService.set_vettore_colori(le_index, 0, 0, ECTConst.COLORE_VALORI)
        '
        If Sub_call = False Then
            Call ClearMemoData(le_index)
            Call UpdateToolbarButtons(le_index, px_index)
        End If
        '
    End Sub


End Module
End Namespace
