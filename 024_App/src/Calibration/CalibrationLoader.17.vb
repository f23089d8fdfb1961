' Fills a per-window calibration grid with a one-dimensional vector read from a RAM image.
' InitializeVectorView shows one value column. LoadSharedAxesView adds an axis column read from a
' second descriptor, the one at Bp1SharedAxes_Index. Both follow the same path: load the vector
' with LoadVectorFromRam, size and label the grid, read each raw value and convert it with
' ConvertRawToValue, store the raw value in vettore_visualizzato and vettore_default, and write
' the converted value into its cell. After that they reset toolbar, animation and search state.
' All state lives in module-level arrays indexed by the window index pIndiceWnd, and
' pDoBpFullCreate lets a caller skip the final memo and toolbar refresh.
Imports CalneZa
Imports System.Data.OleDb
Imports DevComponents.DotNetBar
Imports AppContext.AppState
Imports AppConstants.VectorDisplayHost.VectorDisplayService
Imports ToolStripHelper.ToolbarItemHelper
Imports CalibrationGrid.CalibrationGridCommands
Imports CalibrationViewService.CalibrationTreeBuilder

Namespace Calibration
Partial Module CalibrationLoader

#Region "MEMORY BP"

    ''' <summary>
    ''' Shows a vector as one value column (column 1), with row numbers in column 0. pIndiceWnd
    ''' selects the editor window and its GridStates entry, and pIndiceFromZoom selects the
    ''' descriptor inside CalibrationParams. The descriptor is flagged with GiaLetto once its values
    ''' are on screen.
    ''' </summary>
    Public Sub InitializeVectorView(ByVal pIndiceWnd As Integer _
                          , ByVal pIndiceFromZoom As Integer _
                          , Optional ByVal pDoBpFullCreate As Boolean = False)


        Dim rowindex As Integer 'Integer
        Dim er As String 'String
        Dim J As Integer
        Dim richiestaLascio As Boolean
        Dim indDaUtente As Boolean = True
        Dim VarStrutturaByte As Byte

        Dim valoreReale As Double

        ' The global flag must equal exactly 1 to reverse the grid; any other value leaves it
        ' unreversed.
        CalibEditors(pIndiceWnd).Grid_Filter.ProtonicReversal = (Grid_filter_reversed = 1)

        HideDataViews(pIndiceWnd)

        ' Hides the third-breakpoint separator, label and text box and empties their text.
        SetBp3dLabelAndText(pIndiceWnd, False, "", "")

        ' Height 0 collapses the top row of the vector layout; LoadSharedAxesView sets it to 25
        ' instead.
        CalibEditors(pIndiceWnd).LayOutVettore.RowStyles.Item(0).Height = 0
        CalibEditors(pIndiceWnd).LayOutVettore.Refresh()

        ' Fills the RAM image that RamBytes reads in the loop below, so it has to run before that
        ' loop.
        LoadVectorFromRam(pIndiceWnd, pIndiceFromZoom)
        ClearAnimationChannelTitles(pIndiceWnd)

        With CalibrationParams(pIndiceWnd, pIndiceFromZoom)

            ' Sets the axis-1 breakpoint count to Bp1Count, using the display format of descriptor
            ' row 2, without raising change events.
            UpdateBpCountWithoutEvents(pIndiceWnd, 1, .Bp1Count, .riga(2).Format) '' RAPPRESENTAZIONE ESTERNA DEL CONTENUTO DELLA CELLA 

            ResetGridHeaderHeight(pIndiceWnd)

            CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)
            ' lettura nome Array
            er = " " & Trim(.riga(3).VarName) & " "
            ' The column 1 header shows the row 3 variable name with one space on each side; the
            ' column 0 header is left blank.
            CalibEditors(pIndiceWnd).Grid_Filter.SetCelltext(1, 0, er, "")
            CalibEditors(pIndiceWnd).Grid_Filter.SetCelltext(0, 0, "", "")

            ' Sizes the displayed vector for Bp1Count rows. The second argument is 0 here and 1 in
            ' LoadSharedAxesView.
            Call dimensioni_vettore_visualizzato(pIndiceWnd, 0, .Bp1Count, GridStates(pIndiceWnd).GridTotRows, GridStates(pIndiceWnd).GridTotCols) 'asse y

            ResetCellValues(pIndiceWnd)

            Call ApplyHeaderColors(pIndiceWnd, pIndiceFromZoom)

            CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON04"), False)
            ' Refreshes BUTTON04 right after hiding it so the change is drawn at once.
            RefreshToolbarItem(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON04"))

            GridStates(pIndiceWnd).BPModificabileNelVettoreCorrente = False

            ' lettura valori su schermo
            J = 0
            ' The loop counts from 0, but grid rows and vettore indices count from 1 because row 0
            ' is the header. A Bp1Count of 0 runs no iteration.
            For rowindex = 0 To .Bp1Count - 1

                CalibEditors(pIndiceWnd).Grid_Filter.SetCelltext(0, rowindex + 1, Trim$(Str$(rowindex + 1)), "")
                ' leggo byte ram
                Try
                    ' Reads one byte per row at byte_inizio.QByte + rowindex, because J stays 0.
                    ' For example, with a start of 100, row 2 reads byte 102. Any exception is
                    ' logged and the row shows a raw 0, so one bad address does not stop the load.
                    VarStrutturaByte = RamBytes(pIndiceWnd, .byte_inizio.QByte + rowindex + J)

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    VarStrutturaByte = 0


                End Try

                ' Converts the raw byte to a displayed value using descriptor row 3 together with
                ' the element size and sign flag.
                valoreReale = ConvertRawToValue(VarStrutturaByte, .riga(3), .BytesSingolaVar, .Signed)

                ' inizializza vettore visualizzato con default

                vettore_visualizzato(pIndiceWnd, 1, rowindex + 1) = VarStrutturaByte
                ' Both arrays receive the same raw byte, so right after loading the displayed
                ' vector equals its default.
                vettore_default(pIndiceWnd, 1, rowindex + 1) = VarStrutturaByte

                ' Writes into column 1. The last argument, 3, names the same descriptor row that
                ' was used for the conversion above.
                WriteRangeCell(pIndiceWnd, 1, rowindex + 1, valoreReale, pIndiceFromZoom, 3)

            Next

            'CAMBIO COLORE COSTANTE DI FONDO 1

            For rowindex = 1 To .Bp1Count
                ' Colours rows 1 to Bp1Count, which is the same range the read loop filled,
                ' shifted past the header.
                CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(1, rowindex, COLORE_VALORI)
            Next

            .GiaLetto = True

        End With 'CalibrationParams(pindicewnd, pindicefromzoom)


        SetBpEditPhase(pIndiceWnd, False)

        ' The Then branch is empty, so SetArrayCalibrationView(True) runs only when
        ' IsVectorFlagSet returns False.
        If IsVectorFlagSet(pIndiceWnd) Then Else SetArrayCalibrationView(pIndiceWnd, True)

        ' Runs again further down, after the toolbar and animation state have been reset.
        ApplyViewVisibility(pIndiceWnd, pIndiceFromZoom)
        SetGroupBoxText(pIndiceWnd, pIndiceFromZoom)


        'togliamo il controllo di commento condiviso

        CalibEditors(pIndiceWnd).InfoAssiCondivisi.Text = ""

        ' Scrolls the grid back to the first breakpoint row.
        CalibEditors(pIndiceWnd).Grid_Filter.SetFirstDisplayedBp1(1)

        ' Resets the modified-object marker, so no edit is pending for the freshly loaded vector.
        GridStates(pIndiceWnd).MEMO_indice_oggetto_modificato = 0

        Call UpdateToolbarVisibility(pIndiceWnd, pIndiceFromZoom)

        ' PANNELLO USCITA NON VISIBILE IN QUESTO VETTORE
        ' NASCOSTO FINQUANTO CI SI PORTI NELLA TABELLA SUCCESSIVA

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON11"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON12"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON13"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON14"), False)

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is visible only when the table is not read-only, and it always starts disabled.
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON03"), Not GridStates(pIndiceWnd).Base.ReadOnlyFlag)
        CalibEditors(pIndiceWnd).SetToolbarItemEnable(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON03"), False)

        'cambia size componente
        CalibEditors(pIndiceWnd).Grid_layout.RowStyles.Item(0).Height = 0
        ' Zero height and width collapse the first row and first column of Grid_layout.
        CalibEditors(pIndiceWnd).Grid_layout.ColumnStyles.Item(0).Width = 0

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON26"), False)

        ' Animation stays off in this view, and button 20 is hidden and set to match.
        AnimationEnabled(pIndiceWnd) = False 'default

        SetButton20Visibility(pIndiceWnd, False)

        ApplyButton20State(pIndiceWnd, False)

        RefreshGridCommands(pIndiceWnd)

        ' Clears the last-found breakpoint indices and both animation channel sources, so values
        ' from a previously shown table are not reused.
        GridStates(pIndiceWnd).LastBp2_trovato = 0
        GridStates(pIndiceWnd).LastBp1_trovato = 0

        GridStates(pIndiceWnd).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        GridStates(pIndiceWnd).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()


        ApplyViewVisibility(pIndiceWnd, pIndiceFromZoom)


        ' lettura valori su schermo
        Call ApplyComparisonColors(pIndiceWnd, True, richiestaLascio, False)


        ' Empties the last X data for both grid channels.
        GridStates(pIndiceWnd).LastDatoX_Grid(1) = ""
        GridStates(pIndiceWnd).LastDatoX_Grid(2) = ""

        ' Restores the value colour of cell (0,0) in the colour array.
        vettore_colori(pIndiceWnd, 0, 0) = COLORE_VALORI

        ' When pDoBpFullCreate is True, the method stops here and leaves ClearMemoData and
        ' UpdateToolbarButtons to the caller.
        If pDoBpFullCreate Then
            Return
        End If

        ClearMemoData(pIndiceWnd)

        UpdateToolbarButtons(pIndiceWnd, pIndiceFromZoom)

    End Sub

    ''' <summary>
    ''' Label and text are assigned even when pVisibile is False, and the text box is set read-only
    ''' in every case.
    ''' </summary>
    Public Sub SetBp3dLabelAndText(ByVal pIndiceWnd As Integer, ByVal pVisibile As Boolean, Optional ByVal pLabel As String = "", Optional ByVal pTestoTextBox As String = "")
        CalibEditors(pIndiceWnd).BP3D_Separator.Visible = pVisibile
        CalibEditors(pIndiceWnd).BP3D_Label.Text = pLabel
        CalibEditors(pIndiceWnd).BP3D_Label.Visible = pVisibile

        CalibEditors(pIndiceWnd).BP3D_TEXT.ReadOnly = True
        CalibEditors(pIndiceWnd).BP3D_TEXT.Text = pTestoTextBox
        CalibEditors(pIndiceWnd).BP3D_TEXT.Visible = pVisibile

    End Sub


    ''' <summary>
    ''' Shows the vector with two columns. Column 0 holds axis values read from the descriptor at
    ''' Bp1SharedAxes_Index. Column 1 holds this vector's own bytes. Animation is enabled only when
    ''' the table-type check below passes.
    ''' </summary>
    Public Sub LoadSharedAxesView(ByVal pIndiceWnd As Integer _
                          , ByVal pIndiceFromZoom As Integer _
                          , Optional ByVal pDoBpFullCreate As Boolean = False)


        Dim rowindex As Integer 'Integer
        Dim er As String 'String
        Dim J As Integer
        Dim richiestaLascio As Boolean
        Dim indDaUtente As Boolean = True
        Dim VarStrutturaByte As Byte

        Dim valoreReale As Double

        CalibEditors(pIndiceWnd).Grid_Filter.ProtonicReversal = (Grid_filter_reversed = 1)

        HideDataViews(pIndiceWnd)

        SetBp3dLabelAndText(pIndiceWnd, False, "", "")

        CalibEditors(pIndiceWnd).LayOutVettore.RowStyles.Item(0).Height = 25
        CalibEditors(pIndiceWnd).LayOutVettore.Refresh()

        ' The shared-axis descriptor is loaded only when this vector's own load returns True and
        ' the index is not negative.
        If LoadVectorFromRam(pIndiceWnd, pIndiceFromZoom) Then
            If CalibrationParams(pIndiceWnd, pIndiceFromZoom).Bp1SharedAxes_Index > -1 Then
                Call LoadVectorFromRam(pIndiceWnd, CalibrationParams(pIndiceWnd, pIndiceFromZoom).Bp1SharedAxes_Index)
            End If

        End If

        ' This descriptor feeds column 0, the shared-axes info text and the animation check.
        Dim oggettoAssiCondivisi As OggettoDescrittoreClass = CalibrationParams(pIndiceWnd, CalibrationParams(pIndiceWnd, pIndiceFromZoom).Bp1SharedAxes_Index)


        With CalibrationParams(pIndiceWnd, pIndiceFromZoom)

            UpdateBpCountWithoutEvents(pIndiceWnd, 1, .Bp1Count, .riga(2).Format) '' RAPPRESENTAZIONE ESTERNA DEL CONTENUTO DELLA CELLA 

            ReservedFlagHandlerOne(pIndiceWnd, True)
            ' Both reserved handlers receive True. InitializeVectorView does not call them.
            ReservedFlagHandlerTwo(pIndiceWnd, True)
            ResetGridHeaderHeight(pIndiceWnd)

            CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(0, 0, COLORE_VALORI)
            ' lettura nome Array
            er = " " & Trim(.riga(3).VarName) & " "
            ' Column 0 takes the row 3 name as its header and column 1 takes the row 2 name, each
            ' padded with spaces.
            CalibEditors(pIndiceWnd).Grid_Filter.SetCelltext(0, 0, er, "")
            CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(1, 0, COLORE_VALORI)

            er = " " & Trim(.riga(2).VarName) & " "

            CalibEditors(pIndiceWnd).Grid_Filter.SetCelltext(1, 0, er, "")

            Call dimensioni_vettore_visualizzato(pIndiceWnd, 1, .Bp1Count, GridStates(pIndiceWnd).GridTotRows, GridStates(pIndiceWnd).GridTotCols) 'asse y

            ResetCellValues(pIndiceWnd)

            Call ApplyHeaderColors(pIndiceWnd, pIndiceFromZoom)
            CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON04"), False)
            RefreshToolbarItem(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON04"))


            GridStates(pIndiceWnd).BPModificabileNelVettoreCorrente = False


            SetBp3dLabelAndText(pIndiceWnd, False, "", "")
            CalibEditors(pIndiceWnd).LayOutVettore.RowStyles.Item(0).Height = 25
            CalibEditors(pIndiceWnd).LayOutVettore.Refresh()
            ' Repeats the label hiding and the 25-pixel layout row after the grid is sized, then
            ' places the grid at GPaneltop, converted from twips to pixels.
            CalibEditors(pIndiceWnd).Grid_Filter.Top = TwipsToPixelsY(CalibEditors(pIndiceWnd), GridStates(pIndiceWnd).GPaneltop)


            ' lettura valori su schermo
            For rowindex = 0 To oggettoAssiCondivisi.Bp1Count - 1

                Dim valore As ULong
                ' Address steps by the element size: start 40, 2 bytes per value, row 3 reads from
                ' 46. A failed read leaves that row unfilled.
                If Not ReadUnsignedValue(pIndiceWnd, oggettoAssiCondivisi, oggettoAssiCondivisi.byte_inizio.QByte + rowindex * (oggettoAssiCondivisi.BytesSingolaVar), GridStates(pIndiceWnd).Base.Devicename, GridStates(pIndiceWnd).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, valore, indDaUtente) Then
                    Continue For
                End If

                ' Converts with the shared descriptor's row 3, element size and sign flag.
                valoreReale = ConvertRawToValue(valore, oggettoAssiCondivisi.riga(3), oggettoAssiCondivisi.BytesSingolaVar, oggettoAssiCondivisi.Signed)

                ' inizializza vettore visualizzato con default

                vettore_visualizzato(pIndiceWnd, 0, rowindex + 1) = RawToInt32(valore)
                ' The ULong raw value is narrowed with RawToInt32 before it is stored in both
                ' arrays.
                vettore_default(pIndiceWnd, 0, rowindex + 1) = RawToInt32(valore)

                WriteRangeCell(pIndiceWnd, 0, rowindex + 1, valoreReale, pIndiceFromZoom, 3)

            Next

            J = 0
            For rowindex = 0 To .Bp1Count - 1

                ' leggo byte ram
                Try
                    ' Same single-byte read as in InitializeVectorView. A failure is logged and
                    ' gives a raw 0.
                    VarStrutturaByte = RamBytes(pIndiceWnd, .byte_inizio.QByte + rowindex + J)

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    VarStrutturaByte = 0


                End Try

                ' Unlike InitializeVectorView, the value column here is converted and written with
                ' descriptor row 2.
                valoreReale = ConvertRawToValue(VarStrutturaByte, .riga(2), .BytesSingolaVar, .Signed)

                ' inizializza vettore visualizzato con default

                vettore_visualizzato(pIndiceWnd, 1, rowindex + 1) = VarStrutturaByte
                vettore_default(pIndiceWnd, 1, rowindex + 1) = VarStrutturaByte

                WriteRangeCell(pIndiceWnd, 1, rowindex + 1, valoreReale, pIndiceFromZoom, 2)

            Next

            'CAMBIO COLORE COSTANTE DI FONDO 0
            For rowindex = 1 To .Bp1Count
                ' Axis cells in column 0 take the header colour, while value cells in column 1
                ' take the value colour.
                CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(0, rowindex, COLORE_INTESTAZIONI)
            Next


            'CAMBIO COLORE COSTANTE DI FONDO 1
            For rowindex = 1 To .Bp1Count
                CalibEditors(pIndiceWnd).Grid_Filter.SetFilteredCellBackColor(1, rowindex, COLORE_VALORI)
            Next

            .GiaLetto = True

        End With 'CalibrationParams(pindicewnd, pindicefromzoom)


        SetBpEditPhase(pIndiceWnd, False)

        If IsVectorFlagSet(pIndiceWnd) Then Else SetArrayCalibrationView(pIndiceWnd, True)

        ApplyViewVisibility(pIndiceWnd, pIndiceFromZoom)
        SetGroupBoxText(pIndiceWnd, pIndiceFromZoom)

        ' The info text reads name=identifier, where the identifier is taken from the shared
        ' descriptor at Rigacorrente + 1.
        CalibEditors(pIndiceWnd).InfoAssiCondivisi.Text = Trim(CalibrationParams(pIndiceWnd, pIndiceFromZoom).riga(3).VarName) & "=" & oggettoAssiCondivisi.DisplayIdentifierOggetto(Rigacorrente + 1)

        CalibEditors(pIndiceWnd).Grid_Filter.SetFirstDisplayedBp1(1)

        ' This view refreshes the tree; InitializeVectorView does not.
        UpdateTreeView(pIndiceWnd, pIndiceFromZoom, True, False)

        GridStates(pIndiceWnd).MEMO_indice_oggetto_modificato = 0

        Call UpdateToolbarVisibility(pIndiceWnd, pIndiceFromZoom)

        ' PANNELLO USCITA NON VISIBILE IN QUESTO VETTORE
        ' NASCOSTO FINQUANTO CI SI PORTI NELLA TABELLA SUCCESSIVA

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON11"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON12"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON13"), False)
        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON14"), False)

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON21"), False)

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON03"), Not GridStates(pIndiceWnd).Base.ReadOnlyFlag)
        CalibEditors(pIndiceWnd).SetToolbarItemEnable(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON03"), False)

        'cambia size componente
        CalibEditors(pIndiceWnd).Grid_layout.RowStyles.Item(0).Height = 0
        CalibEditors(pIndiceWnd).Grid_layout.ColumnStyles.Item(0).Width = 0

        CalibEditors(pIndiceWnd).SetToolbarItemVisibility(CalibEditors(pIndiceWnd).ToolStripVettore.Items("BUTTON26"), False)

        Dim txt As String
        ' The shared axis's factory name is passed to the validity check when TabelType is 1.
        txt = oggettoAssiCondivisi.riga(3).StatTabOFactoryName
        ' OrElse/AndAlso short-circuit, so servernodeslist.item(0) and StoElfNameValidoRigido
        ' are evaluated only when TabelType is 1.
        If GridStates(pIndiceWnd).Base.TabelType = 0 OrElse _
         (GridStates(pIndiceWnd).Base.TabelType = 1 AndAlso CalibEditors(pIndiceWnd).servernodeslist.item(0).ECTCommObj.StoElfNameValidoRigido(GridStates(pIndiceWnd).CanaliAnimazioni(1).DbMisBasePuro_get, txt) = True) Then

            ' Copies the shared axis's row 3 into this descriptor. This happens after the read
            ' loops, so it changes later conversions, not the values already on screen.
            CalibrationParams(pIndiceWnd, pIndiceFromZoom).riga(3) = oggettoAssiCondivisi.riga(3)

            AnimationEnabled(pIndiceWnd) = True

            SetButton20Visibility(pIndiceWnd, True)
            ApplyButton20State(pIndiceWnd, True)
            RefreshGridCommands(pIndiceWnd)

        Else


            ' If the check fails, or TabelType is neither 0 nor 1, animation stays off and button
            ' 20 is hidden.
            AnimationEnabled(pIndiceWnd) = False 'default
            SetButton20Visibility(pIndiceWnd, False)
            ApplyButton20State(pIndiceWnd, False)
            RefreshGridCommands(pIndiceWnd)

        End If

        GridStates(pIndiceWnd).LastBp2_trovato = 0
        GridStates(pIndiceWnd).LastBp1_trovato = 0

        ' Both animation channel sources are reset even after animation has just been enabled
        ' above.
        GridStates(pIndiceWnd).CanaliAnimazioni(1).VarAddressAndSize.VarSource.initialize()
        GridStates(pIndiceWnd).CanaliAnimazioni(2).VarAddressAndSize.VarSource.initialize()


        ApplyViewVisibility(pIndiceWnd, pIndiceFromZoom)


        ' lettura valori su schermo
        Call ApplyComparisonColors(pIndiceWnd, True, richiestaLascio, False)


        GridStates(pIndiceWnd).LastDatoX_Grid(1) = ""
        GridStates(pIndiceWnd).LastDatoX_Grid(2) = ""


        vettore_colori(pIndiceWnd, 0, 0) = COLORE_VALORI

        ' When pDoBpFullCreate is True, the method returns before memo data is cleared and before
        ' the toolbar buttons are updated.
        If pDoBpFullCreate Then
            Return
        End If

        ClearMemoData(pIndiceWnd)


        UpdateToolbarButtons(pIndiceWnd, pIndiceFromZoom)


    End Sub

#End Region

End Module
End Namespace
