' Wires a data grid, a 3D chart, a toolbar and a 2D menu strip into a user control for viewing and
' editing a calibration array. Grid, chart and menu events are routed to shared helpers, and
' per-form state is kept in MelriZaCommonModule.FormStates at _currentIndex. A cell edit runs in a
' fixed order: prepare the data, initialise the GridFilterService, run its key filter, then read
' the changed data back and rebuild the value table. Each toolbar item keeps its visibility and
' enabled flags in a ToolbarItemAuxInfo held in its Tag. Many handlers exit at once when
' EventsHandling is false. Copy and paste convert decimal separators between the dot and
' StringModule.SeparatoreDecimali.
Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports ECTSCLibrary
Imports ECTSCLibrary2
Imports System.ComponentModel
Imports Nevron.Chart.WinForm
Imports Nevron.Chart
Imports Nevron.Presentation
Imports Nevron.System
Imports App.DeviceStatus
Imports MelriZaCommon

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl

    Private mObjectDescriptor As CalneZa.OggettoDescrittoreClass
    ''' <summary>
    ''' Array content handed to the GridFilterService when an edit starts, and filled again by
    ''' RecuperaDatiModificati once the edit is accepted.
    ''' </summary>
    Private mArrayContent As TalvaLor.ContenutoArray

    ''' <summary>
    ''' A missing item counts as hidden. Otherwise the item's Tag must hold a ToolbarItemAuxInfo, or
    ''' the cast fails.
    ''' </summary>
    Public Function GetToolbarItemVisibility(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        If ToolstripItemVariable Is Nothing Then
            Return False
        End If
        Return CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo).Visible
    End Function

    ''' <summary>
    ''' The aux info is read from Tag, changed, and written back, so the stored copy is updated
    ''' whether ToolbarItemAuxInfo is a structure or a class. The item's own Enabled is set to the
    ''' same value so both stay in step.
    ''' </summary>
    Public Sub SetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem, ByVal Enabled As Boolean)
        Dim DataVar As ToolbarItemAuxInfo
        DataVar = CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo)
        DataVar.Enabled = Enabled
        ToolstripItemVariable.Tag = DataVar
        ToolstripItemVariable.Enabled = Enabled
    End Sub

    ''' <summary>
    ''' Reads the stored flag rather than ToolStripItem.Enabled. Unlike the visibility getter, there
    ''' is no Nothing check, so the item and its Tag must both be present.
    ''' </summary>
    Public Function GetToolbarItemEnable(ByVal ToolstripItemVariable As ToolStripItem) As Boolean
        Return CType(ToolstripItemVariable.Tag, ToolbarItemAuxInfo).Enabled
    End Function

    ''' <summary>
    ''' Builds a key code from index that is padded to at least two digits. For example, index 5
    ''' gives Str " 5", trimmed to "5", prefixed to "05", giving "BUTTON05". Index 123 keeps three
    ''' digits and gives "BUTTON123". itemIndex returns the new item's position in ToolStripVettore.
    ''' </summary>
    Private Function AddToolbarButton(ByVal key As String, ByVal index As Integer, ByRef itemIndex As Integer, Optional ByVal ToolTipMessage As String = "") As ToolStripItem
        Dim NumberOfDig As Integer
        Dim item As ToolStripItem

        NumberOfDig = Trim(index).Length
        If NumberOfDig < 2 Then NumberOfDig = 2
        Dim key_code As String = "BUTTON" & Strings.Right("0" & LTrim(Str(index)), NumberOfDig)
        Dim newkey = key_code
        Dim used_default As Boolean
        ' When the lookup sets used_default, its returned string becomes the label and tooltip.
        ' Otherwise the bare key code is used.
        Dim LocalString As String = EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, key, MelriZaCommonModule.OperatorName, key_code, "", Nothing, used_default)
        If used_default Then newkey = LocalString
        item = ToolStripVettore.Items.Add("")
        itemIndex = ToolStripVettore.Items.Count - 1
        If ToolTipMessage = "" Then
            ToolStripVettore.Items.Item(itemIndex).ToolTipText = newkey
        Else
            ToolStripVettore.Items.Item(itemIndex).ToolTipText = ToolTipMessage
        End If
        ToolStripVettore.Items.Item(itemIndex).DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolStripVettore.Items.Item(itemIndex).Name = key_code
        ' Indexes below 15 or above 20 take an image at index - 1; for example, button 3 uses
        ' image 2. Of these, only 12 and 13 also show text. Buttons 15 to 20 get text and no image
        ' index.
        If index < 15 Or index > 20 Then
            ToolStripVettore.Items.Item(itemIndex).ImageIndex = index - 1
            If index = 12 Or index = 13 Then
                ToolStripVettore.Items.Item(itemIndex).Text = newkey
            End If
        Else
            ToolStripVettore.Items.Item(itemIndex).Text = newkey
        End If
        ' Every new toolbar button starts hidden; callers must reveal it later through the aux
        ' info.
        SetToolbarItemVisibility(ToolStripVettore.Items.Item(itemIndex), False)
        Return item
    End Function

    ''' <summary>
    ''' Menu keys always use exactly two digits; for example, 16 gives "BUTTON16". This is the name
    ''' UpdateMenuButtonStates and OnToolbarItemClicked look items up by. Each item shows text only
    ''' and starts hidden.
    ''' </summary>
    Private Sub AddMenuButton(ByVal key As String, ByVal index As Integer, ByRef itemIndex As Integer)
        Dim key_code As String = "BUTTON" & Strings.Right("0" & Trim(Str(index)), 2)
        Dim newkey = key_code
        Dim used_default As Boolean
        Dim LocalString As String = EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, key, MelriZaCommonModule.OperatorName, key_code, "", Nothing, used_default)

        If used_default Then newkey = LocalString
        MenuStrip2d.Items.Add(newkey)
        itemIndex = MenuStrip2d.Items.Count - 1
        MenuStrip2d.Items.Item(itemIndex).DisplayStyle = ToolStripItemDisplayStyle.Text
        MenuStrip2d.Items.Item(itemIndex).Name = key_code
        MenuStrip2d.Items.Item(itemIndex).Visible = False

    End Sub

    ''' <summary>
    ''' Header clicks report a row or column index of -1 and are ignored. Only real cells reach
    ''' HandleCurrentCell.
    ''' </summary>
    Private Sub Grid_New_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellClick
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            Dim LocalCell As DataGridViewCell
            LocalCell = Grid_New.Rows(e.RowIndex).Cells(e.ColumnIndex)
            HandleCurrentCell(LocalCell)
        End If
    End Sub

    ''' <summary>
    ''' Only reacts when events are enabled, the grid has focus, and IsChartReady is false.
    ''' </summary>
    Private Sub OnGridCellSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid_New.CellEnter
        Dim DeltaXGridPoints As Integer
        Dim DeltaYGridPoints As Integer

        If Not EventsHandling Then Exit Sub

        If Not HasFocusOnGrid Then Exit Sub

        If IsChartReady Then Exit Sub

        ' GetCurrentCell returns the row position first, then the column. Position (0,0) is
        ' ignored, as in IsAtOrigin.
        GetCurrentCell(DeltaYGridPoints, DeltaXGridPoints)
        If DeltaYGridPoints = 0 And DeltaXGridPoints = 0 Then Exit Sub
        ' Converts grid positions to the chart's external indexes by subtracting GetColumnCount2
        ' and GetRowCount2. For example, column 5 with a count of 2 gives x index 3.
        extern_current_x_index = DeltaXGridPoints - GetColumnCount2()
        extern_current_z_index = DeltaYGridPoints - GetRowCount2()

        Chart3d.Refresh()

        configura_strip(True)

        ' While Shift is held the stored CurrentCell is left alone, so the cell recorded before a
        ' shift-extended selection is kept.
        If Not My.Computer.Keyboard.ShiftKeyDown Then
            If Grid_New.CurrentCell IsNot Nothing Then
                CurrentCell = Grid_New.CurrentCell
            End If
        End If
    End Sub

    ''' <summary>
    ''' Double-click edit flow. The ready check fills the by-reference locals below. The filter
    ''' service is then initialised, run as a dialog, and only on acceptance asked for the changed
    ''' data, which is turned back into the value table.
    ''' </summary>
    Private Sub OnGridEditRequested(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles Grid_New.CellDoubleClick
        Dim local_controller As Integer = _currentIndex
        Dim local_i, local_j As Integer
        Dim sf As New GallaNor.ScaleConverter
        Dim current_min As Double
        Dim current_max As Double
        Dim YnoEnter As String = ""
        Dim codice1 As String = ""
        Dim testomemo As String = ""
        Dim campi_ecplus As New List(Of CalneZa.EvneZa.GridBPsIndexes)

        ' These hold the breakpoint axis settings as they were before the edit. They are filled by
        ' the ready check and passed unchanged into Grid_key_filter.
        Dim before_bp1_min As Double
        Dim before_bp1_max As Double
        Dim before_bp1_measure_unit As String = ""
        Dim before_bp1_format As String = ""
        Dim before_bp1_description As String = ""
        Dim before_bp1_values() As Double = {}
        Dim before_bp2_measure_unit As String = ""
        Dim before_bp2_format As String = ""
        Dim before_bp2_description As String = ""
        Dim before_bp2_values() As Double = {}

        ' Called before the ready check, whether or not an edit follows; DopoModificaSu_Grid_New
        ' is reached only when the edit is accepted.
        PrimaDiModificaSu_Grid_New()


        If Grid_Key_Filter_Edit_Data_ready( _
            local_controller, _
            -1, -1, _
            local_i, local_j, _
            sf, _
            current_min, _
            current_max, _
            YnoEnter, _
            codice1, _
            testomemo, _
            campi_ecplus, _
            before_bp1_min, _
            before_bp1_max, _
            before_bp1_measure_unit, _
            before_bp1_format, _
            before_bp1_description, _
            before_bp1_values, _
            before_bp2_measure_unit, _
            before_bp2_format, _
            before_bp2_description, _
            before_bp2_values _
            ) Then

            ' Blocks selection-change handling for this form while the edit dialog is open. It is
            ' cleared again whether or not the edit is accepted.
            MelriZaCommonModule.FormStates(local_controller).selchange_proibito = True

            Dim debug_matrix As Byte() = {}
            ' Builds a zero-based byte table of num_bytes_tabella bytes for the service to modify
            ' in place.
            CreaTabella0Based(debug_matrix, MelriZaCommonModule.FormStates(_currentIndex).Base.num_bytes_tabella)
            Dim local_modified_bytes As CalneZa.EvneZa.ModifiedByteInfo()
            local_modified_bytes = {}

            Dim local_localupdategrid As Boolean
            ' Works on a copy of _dataModified, so the flag only changes if the edit is accepted.
            local_localupdategrid = _dataModified

            AppContext.AppContext.GridFilterService.InizializzaDati( _
                0, _
                MelriZaCommonModule.FormStates(local_controller).Base, _
                local_modified_bytes, _
                AppContext.AppContext.Devices(0).ECTCommObj, _
                AppContext.AppContext.DeviceCatalog, _
                Me, _
                tipo_oggetto_descrittore, _
                AppContext.AppContext.LanguageData, _
                AppContext.AppContext.CommonMenu, _
                MelriZaCommonModule.OperatorName, _
                MelriZaCommonModule.ThresholdLevel, _
                mArrayContent, _
                debug_matrix, _
                local_localupdategrid, _
                AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(MelriZaCommonModule.FormStates(local_controller).Base.Devicename).LSBMSB, _
                PendingCount, _
                HeaderHeight, _
                GetRowCount2(), _
                GetColumnCount2(), _
                tipo_oggetto_descrittore.Bp2Count, _
                tipo_oggetto_descrittore.Bp1Count, _
                IsRefreshing, _
                MelriZaCommonModule.NextIndex, _
                MelriZaCommonModule.FormStates(_currentIndex).CalibrazionePassaggio _
            )

            If AppContext.AppContext.GridFilterService.Grid_key_filter( _
                AppContext.AppContext.MainForm, _
                IsDirty, _
                7, _
                local_i, local_j, _
                sf, _
                current_min, current_max, _
                YnoEnter, codice1, testomemo, _
                campi_ecplus, _
                before_bp1_min, before_bp1_max, _
                before_bp1_measure_unit, _
                before_bp1_format, before_bp1_description, _
                before_bp1_values, _
                before_bp2_measure_unit, before_bp2_format, _
                before_bp2_description, before_bp2_values, _
                correzione_assoluta_valore, correzione_percentuale_valore, Valore_input_diretto) Then

                ' Pulls back the edited array content, byte table, update flag and list of
                ' modified bytes that the service produced.
                AppContext.AppContext.GridFilterService.RecuperaDatiModificati( _
                    mArrayContent, _
                    debug_matrix, _
                    local_localupdategrid, _
                    local_modified_bytes _
                )


                ' Rebuilds the grid values from the edited byte table before the modified flag is
                ' committed and the after-edit hook runs.
                RiCreaTabellaValori(debug_matrix)

                _dataModified = local_localupdategrid

                DopoModificaSu_Grid_New()
            End If
            MelriZaCommonModule.FormStates(local_controller).selchange_proibito = False
        End If

    End Sub


    ''' <summary>
    ''' Moves focus to the grid before forwarding the mouse-down, so later key presses go to the
    ''' grid.
    ''' </summary>
    Private Sub OnGridMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Grid_New.MouseDown
        If Not EventsHandling Then Exit Sub

        Grid_New.Select()
        RaiseEvent CalibrationArray_MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' Scrolling only marks the form state for a forced grid refresh; the redraw happens elsewhere.
    ''' </summary>
    Private Sub OnGridScrolled(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Grid_New.Scroll
        MelriZaCommonModule.FormStates(_currentIndex).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Copies the selection without header text. The clipboard text is then read back, each dot is
    ''' replaced with the configured decimal separator, and the text is written again. SetText
    ''' replaces the whole clipboard content, so only plain text remains. Errors are only logged.
    ''' </summary>
    Private Sub CopyGridToClipboard()
        Try
            Grid_New.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            ' Copy to clipboard
            Dim oDataObj As DataObject = Grid_New.GetClipboardContent()
            Clipboard.SetDataObject(oDataObj)

            ' Get it back
            Dim s As String = Clipboard.GetText(TextDataFormat.Text)

            CalneZa.StringModule.SostituisciStringa(s, ".", CalneZa.StringModule.SeparatoreDecimali)
            Clipboard.SetText(s, TextDataFormat.Text)

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes tab- and line-separated clipboard text into the selected cells. This works only for
    ''' the grid named "Grid_New"; any other grid is left untouched.
    ''' </summary>
    Public Sub Grid_Incolla_Codice(ByVal LocalGrid As DevComponents.DotNetBar.Controls.DataGridViewX)
        Dim Context_Index As Integer

        Context_Index = _currentIndex

        If LocalGrid.SelectedCells.Count = 0 Then Exit Sub

        If LocalGrid.Name = "Grid_New" Then
            Dim Riga_Inizio As Integer
            Dim Colonna_Inizio As Integer
            ' The first editable row and column are the counts from GetRowCount2 and
            ' GetColumnCount2 minus one, clamped to zero.
            Riga_Inizio = GetRowCount2() - 1
            If Riga_Inizio < 0 Then Riga_Inizio = 0
            Colonna_Inizio = GetColumnCount2() - 1
            If Colonna_Inizio < 0 Then Colonna_Inizio = 0
            Dim Riga_Fine As Integer
            Dim Colonna_Fine As Integer
            Riga_Fine = LocalGrid.Rows.Count - 1
            Colonna_Fine = LocalGrid.Columns.Count - 1

            ' controllo nuovamente le celle selezionate, posso inciollare solo sopra
            For Each SelectedCell As DataGridViewCell In LocalGrid.SelectedCells
                If SelectedCell.RowIndex < Riga_Fine And SelectedCell.RowIndex >= Riga_Inizio Then
                    Riga_Fine = SelectedCell.RowIndex
                End If
                If SelectedCell.ColumnIndex < Colonna_Fine And SelectedCell.ColumnIndex >= Colonna_Inizio Then
                    Colonna_Fine = SelectedCell.ColumnIndex
                End If
            Next

            Dim ClipboardText As String = ""
            Dim DataObj As IDataObject

            ' Lettura Incolla da clipboard
            Try
                DataObj = Clipboard.GetDataObject()
                ' Si e' qualcosa di compatibile?
                If DataObj.GetDataPresent(DataFormats.Text) Then
                    ' Incolla
                    ClipboardText = DataObj.GetData(DataFormats.Text)
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                ' If the clipboard cannot be read, the paste is abandoned without changing any
                ' cell.
                Exit Sub
            End Try

            Dim ClipboardRows() As String
            Dim ColumnText As String

            ' Normalises both commas and the configured decimal separator to dots before the
            ' values are converted.
            CalneZa.StringModule.SostituisciStringa(ClipboardText, ",", ".")  ' controllo e inverto il separatore dei decimali virgola-punto
            CalneZa.StringModule.SostituisciStringa(ClipboardText, CalneZa.StringModule.SeparatoreDecimali, ".")  ' controllo e inverto il separatore dei decimali virgola-punto
            ' Rows are split on carriage return only.
            ClipboardRows = ClipboardText.Split(Chr(13))

            ' Per ogni riga incollata
            For Each ColumnText In ClipboardRows
                ' Se le righe coinvolte nell'incolla sono ancora tutte all'interno della griglia
                If Riga_Fine < LocalGrid.RowCount Then
                    ' Se c'e' qualcosa da incollare in questa riga
                    If ColumnText.Length > 0 Then
                        Dim Elements() As String
                        Dim NumberOfColumns As Integer
                        Dim ColonnaCorrente As Integer
                        ' Each tab-separated element goes to column Colonna_Fine + k of the
                        ' current row, and blank elements are skipped.
                        Elements = ColumnText.Split(Chr(9))
                        NumberOfColumns = Elements.GetLength(0) - 1

                        For ColonnaCorrente = 0 To NumberOfColumns
                            If CalneZa.StringModule.PULISCI_STRINGA(Elements(ColonnaCorrente), False) <> "" Then
                                Try
                                    ' controllo che la cella che aggiungo ID nelle sue coordinate
                                    If LocalGrid.SelectedCells.Contains(LocalGrid(Colonna_Fine + ColonnaCorrente, Riga_Fine)) Then
                                        ' Converts the cleaned text to the cell's ValueType. A
                                        ' failed conversion, or a column past the grid's edge, is
                                        ' logged and that element is skipped.
                                        LocalGrid(Colonna_Fine + ColonnaCorrente, Riga_Fine).Value = Convert.ChangeType(CalneZa.StringModule.PULISCI_STRINGA(Elements(ColonnaCorrente), False), LocalGrid(Colonna_Fine + ColonnaCorrente, Riga_Fine).ValueType)
                                    Else
                                        ' non esce mai dall'incolla non aggiorno piu'
                                        Exit For
                                    End If
                                Catch ex As Exception
                                    CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        Next
                    End If

                    ' The row advances even for an empty clipboard line, so blank lines keep their
                    ' place in the pasted block.
                    Riga_Fine += 1
                Else
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True when GetCurrentCell reports row 0 and column 0, the same position the cell-enter
    ''' handler ignores.
    ''' </summary>
    Private Function IsAtOrigin() As Boolean
        Dim local_x As Integer
        Dim local_z As Integer

        GetCurrentCell(local_z, local_x)

        IsAtOrigin = (local_z = 0 And local_x = 0)
    End Function

    Private Sub HandleNoOpEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Draws the breakpoint values first, then the breakpoint lines.
    ''' </summary>
    Private Sub OnChart3DRefresh(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not EventsHandling Then Exit Sub

        Chart3D_MostraValoriDeiBP_Controllo()
        Chart3D_MostraLineeDeiBP_Controllo()
    End Sub

    ''' <summary>
    ''' Copies the chart's current elevation and rotation into the control settings found by
    ''' CtrlWinKey, writing each only when it differs. If the lookup throws, the move is ignored.
    ''' </summary>
    Private Sub SyncChartViewAngles(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart3d.MouseMove
        Dim LocalpCTX As CtrlWinClass

        Try
            LocalpCTX = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        If LocalpCTX.ThreeDChartElevation <> Chart3d.Charts(0).Projection.Elevation Then LocalpCTX.ThreeDChartElevation = Chart3d.Charts(0).Projection.Elevation
        If LocalpCTX.ThreeDChartRotation <> Chart3d.Charts(0).Projection.Rotation Then LocalpCTX.ThreeDChartRotation = Chart3d.Charts(0).Projection.Rotation

    End Sub

    ''' <summary>
    ''' Redraws the 3D chart only for a valid form index whose editor has been flagged as fully
    ''' loaded, so resizes during start-up are ignored.
    ''' </summary>
    Private Sub Chart_Controllo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
     Handles Chart3d.Resize
        Dim local_controller As Integer = _currentIndex

        If local_controller < 0 Then
            Exit Sub
        End If

        Dim foglio As Integer = _currentIndex

        If Not MelriZaCommonModule.FormStates(foglio).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then
            Exit Sub
        End If

        Chart3D_aggiorna_grafico3d(False)

    End Sub

    Private Sub OnProportionsUpdated(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not EventsHandling Then Exit Sub

        AggiornaPorporzioniGrafico2d()
    End Sub

    Private Sub OnBlankEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Sets AppContext.testoobby to True only while the modal graph-properties dialog is open, then
    ''' restores the earlier value and reconfigures the strip.
    ''' </summary>
    Public Sub colori2d()
        If EventsHandling Then
            Dim OldTestoobby As Boolean
            OldTestoobby = AppContext.AppContext.testoobby
            AppContext.AppContext.testoobby = True
            My.Forms.frmGraphProp.ShowDialog(My.Forms.frmMDI)
            AppContext.AppContext.testoobby = OldTestoobby
            configura_strip(False)
        End If
    End Sub

    ''' <summary>
    ''' Checks the selection state of buttons 16 to 19 in order and dispatches only the first one
    ''' found. Selecting 16 or 17 runs BUTTON16, and selecting 18 or 19 runs BUTTON18.
    ''' </summary>
    Private Sub UpdateMenuButtonStates(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedItem As ToolStripItem
        If Not EventsHandling Then Exit Sub

        selectedItem = MenuStrip2d.Items("BUTTON16")
        If DSCM_Module.isSel(selectedItem) Then
            selectedItem = MenuStrip2d.Items("BUTTON16")
            HandleMenuButton(selectedItem.Name)
            Exit Sub
        End If
        selectedItem = MenuStrip2d.Items("BUTTON17")
        If DSCM_Module.isSel(selectedItem) Then
            selectedItem = MenuStrip2d.Items("BUTTON16")
            HandleMenuButton(selectedItem.Name)
            Exit Sub
        End If
        selectedItem = MenuStrip2d.Items("BUTTON18")
        If DSCM_Module.isSel(selectedItem) Then
            selectedItem = MenuStrip2d.Items("BUTTON18")
            HandleMenuButton(selectedItem.Name)
            Exit Sub
        End If
        selectedItem = MenuStrip2d.Items("BUTTON19")
        If DSCM_Module.isSel(selectedItem) Then
            selectedItem = MenuStrip2d.Items("BUTTON18")
            HandleMenuButton(selectedItem.Name)
            Exit Sub
        End If
    End Sub

    Private Sub OnSpareEvent(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OnGraphMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not EventsHandling Then Exit Sub

        ' Resets the graph's last-value marker to "no" when the mouse is released.
        MelriZaCommonModule.FormStates(_currentIndex).LastDato_Graph = "no"
    End Sub

    Private Sub OnGraphMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not EventsHandling Then Exit Sub

        StripGrafico_mousedown_secco(e)
    End Sub

    Private Sub OnGraphMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not EventsHandling Then Exit Sub

        HandleMouseClick(e.Button)
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked item's Name, which is the two-digit key code set in AddMenuButton.
    ''' </summary>
    Private Sub OnToolbarItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles MenuStrip2d.ItemClicked
        Dim key As String
        If Not EventsHandling Then Exit Sub

        key = e.ClickedItem.Name
        HandleMenuButton(key)
    End Sub

    ''' <summary>
    ''' Returns the unit in brackets with a leading space, for example " [bar]" for "bar". An empty
    ''' unit gives an empty string.
    ''' </summary>
    Private Function FormatUnitSuffix(ByVal rowr As DataRow) As String
        Dim varunit As String
        If CStr(rowr("Var_Unit")) = "" Then
            FormatUnitSuffix = ""
        Else
            varunit = " [" & CStr(rowr("Var_Unit")) & "]"
            FormatUnitSuffix = varunit
        End If
    End Function

    ''' <summary>
    ''' Dato is updated only when the grid is visible and the channel's last read succeeded;
    ''' otherwise the caller's value is left as it was. If the control settings cannot be found, the
    ''' call is abandoned.
    ''' </summary>
    Public Sub AnalizzaCanaleAnimazione(ByVal on_line_mode As Boolean, ByVal bpindex As Integer, ByVal ReferenceChannel As OnTheFlyChannel, ByRef Dato As Double)
        Dim risultato As String
        Dim LocalpCTX As CtrlWinClass
        Dim varid As String

        Try
            LocalpCTX = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Sub
        End Try


        risultato = ""
        varid = ""

        varid = ReferenceChannel.TemporaryChannelID

        If MelriZaCommonModule.IsGridVisible And ReferenceChannel.EsitoUltimaLettura Then
            Dato = ReferenceChannel.GetUltimoValoreNumericoLetto()

            ' The 2D working point is moved only when a 2D chart type is set and this channel is
            ' the form's graph reference channel.
            If LocalpCTX.TwoDChartType > 0 And ReferenceChannel.TemporaryChannelID = MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph.TemporaryChannelID Then
                ' Types 1 and 2 take the pending "C" animation values, and type 3 takes the "R"
                ' ones. The breakpoint value is copied only when the breakpoint itself changed.
                Select Case LocalpCTX.TwoDChartType
                    Case 1, 2
                        If ChartVar_animated_2D_Val <> ChartVar_animated_pre_C_Val Then
                            ChartVar_animated_2D_Val = ChartVar_animated_pre_C_Val
                        End If
                        If ChartVar_animated_2D_BP <> ChartVar_animated_pre_C_BP Then
                            ChartVar_animated_2D_BP = ChartVar_animated_pre_C_BP
                            ChartVar_animated_2D_BP_Val = ChartVar_animated_pre_C_BP_Val
                        End If
                    Case 3
                        If ChartVar_animated_2D_Val <> ChartVar_animated_pre_R_Val Then
                            ChartVar_animated_2D_Val = ChartVar_animated_pre_R_Val
                        End If
                        If ChartVar_animated_2D_BP <> ChartVar_animated_pre_R_BP Then
                            ChartVar_animated_2D_BP = ChartVar_animated_pre_R_BP
                            ChartVar_animated_2D_BP_Val = ChartVar_animated_pre_R_BP_Val
                        End If
                End Select
                Aggiorna_grafico_working_point(bpindex, Dato, ReferenceChannel.MinEdit, ReferenceChannel.MaxEdit)
            End If

            ' Clears the "no" markers on the grid's last values so they are treated as empty on
            ' the next update.
            If MelriZaCommonModule.FormStates(_currentIndex).LastDato1_Grid = "no" Then MelriZaCommonModule.FormStates(_currentIndex).LastDato1_Grid = ""
            If MelriZaCommonModule.FormStates(_currentIndex).LastDato2_Grid = "no" Then MelriZaCommonModule.FormStates(_currentIndex).LastDato2_Grid = ""

        Else
        End If
    End Sub

End Class

End Namespace
