Imports CalneZa
Imports App.Calibration
Imports TalvaLor.Calibration

Namespace DalmeTra
''' <summary>
''' A calibration window: its toolbars (built by ConfiguraBarra), the filters on its grids, its
''' tooltips and the handlers that pass its events to the editor's modules.
''' </summary>
Partial Public Class CalibC

    ''' <summary>What a toolbar item is meant to show, kept in its Tag (the item's own Visible also
    ''' reads False while its toolbar is hidden).</summary>
    Private Class ToolbarItemAuxInfo
        Public Visible As Boolean = True
        Public Enabled As Boolean = True
    End Class

    Public BPGrid_Row0_Filter As GridFilter
    Public BPGrid_Column0_Filter As GridFilter

    Public Bp1_Selezionato_Base1 As Integer
    Public Bp2_Selezionato_Base1 As Integer
    Public SituazioneArrayCalibrazione As EvneZa.SituazioneArrayCalibrazioneType
    Public MemoDatiPrimaDellaConferma(,) As Integer
    Public MemoDatiPrimaDellaConfermaValidi As Boolean
    Public extern_inibisci_evento_modifica_selezione As Boolean
    Public eventEnabled As Boolean = True
    Public Sto_Evidenziando_Differenze As Boolean
    Public Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso As Boolean

    ' The value fields of the grid toolbar (ConfiguraBarra puts them on ToolStripVettore).
    Public WithEvents correzione_percentuale_valore As New ToolStripTextBox("correzione_percentuale_valore")
    Public correzione_percentuale_valore_etichetta As New ToolStripLabel("%")
    Public correzione_percentuale_valore_separatore As New ToolStripSeparator
    Public WithEvents correzione_assoluta_valore As New ToolStripTextBox("correzione_assoluta_valore")
    Public correzione_assoluta_valore_etichetta As New ToolStripLabel("+/-")
    Public correzione_assoluta_valore_separatore As New ToolStripSeparator
    Public WithEvents Valore_input_diretto As New ToolStripTextBox("Valore_input_diretto")
    Public Valore_input_diretto_separatore As New ToolStripSeparator
    Public BP3D_Label As New ToolStripLabel
    Public BP3D_TEXT As New ToolStripTextBox("BP3D_TEXT")
    Public BP3D_Separator As New ToolStripSeparator

    Private toolTipComponent As ToolTip
    Private superTooltipComponent As DevComponents.DotNetBar.SuperTooltip

    Public Sub New(ByVal windowIndex As Integer, ByVal host As Control)
        InitializeComponent()
        myWindowIndex = windowIndex
        Grid_Filter = New GridFilter(Grid_New)
        BPGrid_Row0_Filter = New GridFilter(BPGrid_Row0)
        BPGrid_Column0_Filter = New GridFilter(BPGrid_Column0)
    End Sub

#Region "Tooltips"
    Private Sub SetToolTipComponent(ByVal value As ToolTip)
        toolTipComponent = value
    End Sub
    Private Function GetToolTipComponent() As ToolTip
        Return toolTipComponent
    End Function
    Private Sub SetSuperTooltip(ByVal value As DevComponents.DotNetBar.SuperTooltip)
        superTooltipComponent = value
    End Sub
    Private Function GetSuperTooltip() As DevComponents.DotNetBar.SuperTooltip
        Return superTooltipComponent
    End Function
    Private Sub SetUpdateTimer(ByVal value As Timer)
        UpdateTimer = value
    End Sub
    Private Sub SetPrimaryNodeConnector(ByVal value As DevComponents.Tree.NodeConnector)
        PrimaryNodeConnector = value
    End Sub
    Private Function GetPrimaryNodeConnector() As DevComponents.Tree.NodeConnector
        Return PrimaryNodeConnector
    End Function
    Private Sub SetSecondaryNodeConnector(ByVal value As DevComponents.Tree.NodeConnector)
        SecondaryNodeConnector = value
    End Sub
    Private Function GetSecondaryNodeConnector() As DevComponents.Tree.NodeConnector
        Return SecondaryNodeConnector
    End Function
    Private Function GetUpdateTimer() As Timer
        Return UpdateTimer
    End Function
    Public ReadOnly Property ToolTip1 As ToolTip
        Get
            Return toolTipComponent
        End Get
    End Property
    Public ReadOnly Property ToolTip_main As ToolTip
        Get
            Return toolTipComponent
        End Get
    End Property
    Public Function ToolTipManager() As ToolTip
        Return toolTipComponent
    End Function
    Public Function GetToolTip() As ToolTip
        Return toolTipComponent
    End Function
    Public Function SuperTooltipProvider() As DevComponents.DotNetBar.SuperTooltip
        Return superTooltipComponent
    End Function
#End Region

#Region "Toolbars"
    Private Shared Function AuxInfo(ByVal item As ToolStripItem) As ToolbarItemAuxInfo
        If TypeOf item.Tag Is ToolbarItemAuxInfo Then Return DirectCast(item.Tag, ToolbarItemAuxInfo)
        Dim info As New ToolbarItemAuxInfo
        item.Tag = info
        Return info
    End Function

    Public Sub SetToolbarItemVisibility(ByVal item As ToolStripItem, ByVal visible As Boolean)
        If item Is Nothing Then Exit Sub
        AuxInfo(item).Visible = visible
        item.Visible = visible
    End Sub

    Public Function GetToolbarItemVisibility(ByVal item As ToolStripItem) As Boolean
        If item Is Nothing Then Return False
        Return AuxInfo(item).Visible
    End Function

    Public Sub SetToolbarItemEnable(ByVal item As ToolStripItem, ByVal enabled As Boolean)
        If item Is Nothing Then Exit Sub
        AuxInfo(item).Enabled = enabled
        item.Enabled = enabled
    End Sub

    Public Function GetToolbarItemEnable(ByVal item As ToolStripItem) As Boolean
        If item Is Nothing Then Return False
        Return AuxInfo(item).Enabled
    End Function

    ''' <summary>
    ''' Puts the grid's commands on ToolStripVettore and the 2D chart's on MenuStrip2d: each button's
    ''' key is BUTTON and its number, which is also its picture's index in ToolbarImages where there
    ''' is one; its tooltip is its text of the calibration window's menu table.
    ''' </summary>
    Public Sub ConfiguraBarra()
        ToolStripVettore.Items.Clear()
        ToolStripVettore.ImageList = CalibrationEditor.ApplicationModule.ToolbarImages
        For Each number As Integer In {1, 2, 3, 4, 5, 6, 7, 8, 9, 24, 10, 11, 12, 13, 14, 20, 201, 21, 23, 26, 40}
            AddToolbarButton(ToolStripVettore, number)
        Next
        ToolStripVettore.Items.Add(New ToolStripSeparator With {.Name = "SEPARATOREMODIFICHE"})
        ToolStripVettore.Items.AddRange(New ToolStripItem() {correzione_percentuale_valore_etichetta, correzione_percentuale_valore, correzione_percentuale_valore_separatore,
                                                           correzione_assoluta_valore_etichetta, correzione_assoluta_valore, correzione_assoluta_valore_separatore,
                                                           Valore_input_diretto, Valore_input_diretto_separatore, BP3D_Label, BP3D_TEXT, BP3D_Separator})
        For Each box As ToolStripTextBox In {correzione_percentuale_valore, correzione_assoluta_valore, Valore_input_diretto, BP3D_TEXT}
            box.AutoSize = False
            box.Width = 60
            ' Mono lays a tool strip's text box out at its text's width, whatever its AutoSize.
            box.TextBox.MinimumSize = New Size(60, 0)
        Next

        MenuStrip2d.Items.Clear()
        MenuStrip2d.ImageList = CalibrationEditor.ApplicationModule.ToolbarImages
        For Each number As Integer In {15, 16, 17, 18, 19, 32}
            AddToolbarButton(MenuStrip2d, number)
        Next
        MenuStrip2d.Items.Add(New ToolStripButton With {.Name = "BALV", .Image = My.Resources.allinea_dx, .CheckOnClick = False})
        MenuStrip2d.Items.Add(New ToolStripButton With {.Name = "BALH", .Image = My.Resources.allinea_basso, .CheckOnClick = False})
        For Each item As ToolStripItem In MenuStrip2d.Items
            ToolbarHelpers.ToolbarItemHelper.settabletooltipstexts(item)
        Next
    End Sub

    Private Sub AddToolbarButton(ByVal toolbar As ToolStrip, ByVal number As Integer)
        Dim button As New ToolStripButton
        button.Name = "BUTTON" & number.ToString("00")
        button.DisplayStyle = ToolStripItemDisplayStyle.Image
        If toolbar.ImageList IsNot Nothing AndAlso number < toolbar.ImageList.Images.Count Then button.ImageIndex = number
        toolbar.Items.Add(button)
        ToolbarHelpers.ToolbarItemHelper.settabletooltipstexts(button)
        AuxInfo(button)
    End Sub

    Private Sub ToolStripVettore_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles ToolStripVettore.ItemClicked
        If e.ClickedItem.Name.StartsWith("BUTTON") Then CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(myWindowIndex, e.ClickedItem.Name)
    End Sub

    ''' <summary>The grid's keys: Enter asks the current cell's new value; + and - step the selected cells,
    ''' Insert and Delete add and remove breakpoints, the arrows and function keys as the editor's key map says.</summary>
    Private Sub Grid_New_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Grid_New.KeyDown
        CalibrationEditor2.CalibrationFormHelper.HandleGridKeyDown(e.KeyCode, myWindowIndex)
        CalibrationEditor2.CalibrationFormHelper.HandleCalibrationKey(myWindowIndex, AppState.CalibrationGlobals.Calibrations(myWindowIndex).indice_oggetto, e.KeyCode, 0)
    End Sub

    ''' <summary>Enter in a value box of the grid's tool bar applies it to the selected cells: the +/- box
    ''' adds its value (offset), the % box its percent (gain), the value box sets its value.</summary>
    Private Sub ValueBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles correzione_assoluta_valore.KeyDown, correzione_percentuale_valore.KeyDown, Valore_input_diretto.KeyDown
        If e.KeyCode = Keys.Enter Then CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(myWindowIndex, CType(sender, ToolStripTextBox).Name)
    End Sub

    Private Sub MenuStrip2d_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles MenuStrip2d.ItemClicked
        CalibrationEditor2.CalibrationFormHelper.HandleToolbarCommand(myWindowIndex, e.ClickedItem.Name)
    End Sub
#End Region

#Region "Called by the editor's modules"
    ''' <summary>The compare with the other window or the reference calibration is evaluated again.</summary>
    Public Sub ValutaCompare()
        Calibration.Comparison.ComparisonHelpers.RefreshCompareView(myWindowIndex, False, False)
    End Sub

    ''' <summary>The search menu shows only when a calibration is loaded in this window.</summary>
    Public Sub VerificaVisiblityRicerca()
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            RICERCATO_Channel.Visible = .FormLoaded And .CalibrazioneCaricata
            Ricercato_Separator.Visible = RICERCATO_Channel.Visible
        End With
    End Sub

    ''' <summary>The edit menu shows for a loaded map whose breakpoints are not being edited.</summary>
    Public Sub VerificaVisiblityModificaMenu()
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            modificamenu.Visible = .FormLoaded And .CalibrazioneCaricata And .Vettoreflag And Not .BPsInFaseEditazione
        End With
    End Sub

    ''' <summary>Selects the object objectIndex in the tree of groups and objects.</summary>
    Public Sub RicercaVariabilePerIndice(ByVal objectIndex As Integer)
        AppState.CalibrationGlobals.Calibrations(myWindowIndex).indice_oggetto = objectIndex
        CalibrationEditor2.CalibrationFormHelper.TrySelectTreeObject(myWindowIndex)
    End Sub

    ''' <summary>The object chosen in the tree shows in the grid, and its relations in the relations map.</summary>
    Public Sub ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
        CalibrationGridHelper.OnTreeNodeSelected(myWindowIndex, False, True)
        If AppState.CalibrationGlobals.Calibrations(myWindowIndex).indice_oggetto > 0 Then CalibrationGridHelper.RebuildRelationsTree(myWindowIndex, AppState.CalibrationGlobals.Calibrations(myWindowIndex).indice_oggetto)
    End Sub

    Private Sub ElencoGruppiEOggettiTreeDEV_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles ElencoGruppiEOggettiTreeDEV.AfterSelect
        If extern_inibisci_evento_modifica_selezione Then Exit Sub
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
    End Sub

    ''' <summary>The 2D chart's series take the colours of the grid's rows.</summary>
    Public Sub ColoriGrafico2d()
        StripGrafico.Refresh()
    End Sub

    ''' <summary>
    ''' The info bar shows whether this window's calibration is on line: an ECU page while the
    ''' editor is on line (RefreshCommunicationHighlights calls this for each loaded window).
    ''' </summary>
    Public Sub EvidenziaComunicazioneInInfoBar_finestra()
        InfoStatusStrip.BackColor = If(AppState2.CalibrationEditorModule.IsOnline And AppState.CalibrationGlobals.Calibrations(myWindowIndex).BasicCalibrationInfo.TabelType = 1, Color.PaleGreen, SystemColors.Control)
    End Sub

    ''' <summary>A sort of the tree's columns: the selection is shown again.</summary>
    Public Sub Treenodecellsorted(ByVal sender As Object, ByVal e As EventArgs)
        If ElencoGruppiEOggettiTreeDEV.SelectedNode IsNot Nothing Then ElencoGruppiEOggettiTreeDEV.SelectedNode.EnsureVisible()
    End Sub

    Public Sub MainSplitContainer1_SplitterMoved(ByVal sender As Object, ByVal e As SplitterEventArgs)
        CalibrationWorkspace.WorkspaceStorage.ExportWorkspace()
    End Sub

    ''' <summary>An on-line calibration window closes its communication.</summary>
    Public Sub ChiusuraComunicazioneFinestra()
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            If .FormLoaded AndAlso AppState2.CalibrationEditorModule.IsOnline Then .CloseCommunication()
        End With
    End Sub

    ''' <summary>The split between the grid and the 3D chart is halved along its orientation.</summary>
    Public Sub RegolaSplitteDistance3d()
        Try
            If SplitGridE3d.Orientation = Orientation.Vertical Then
                SplitGridE3d.SplitterDistance = CInt(SplitGridE3d.Width / 2)
            Else
                SplitGridE3d.SplitterDistance = CInt(SplitGridE3d.Height / 2)
            End If
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub
#End Region

#Region "CDFX and ECSX import"
    ''' <summary>The key field of CDFX or ECSX imports, kept in the profile (read back by LoadSettings) and marked in the menu.</summary>
    Private Sub SaveKeyField(ByVal section As String, ByVal keyField As KeyFieldEnum)
        CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, section, "KeyField", CStr(CInt(keyField)), False, False)
        If section = "CDFX" Then
            CDFX_UseFactoryNameAsSearchKeyMenu.Checked = (keyField = KeyFieldEnum.FactoryName)
        Else
            ECSX_UseFactoryNameAsSearchKeyMenu.Checked = (keyField = KeyFieldEnum.FactoryName)
            ECSX_UseDisplayIdentifierAsSearchKeyMenu.Checked = (keyField = KeyFieldEnum.DisplayId_Field)
        End If
    End Sub

    ''' <summary>
    ''' Imports the values of a CDFX or ECSX file (kind "|CDFX|" or "|ECSX|") chosen by the user into
    ''' this window's calibration, matching objects on the key field (0 index/factory name,
    ''' 1 display identifier, 2 name).
    ''' </summary>
    Public Sub CDFXManagement(ByVal keyField As Integer, ByVal kind As String)
        Dim extension As String = Trim(Replace(kind, "|", ""))
        Using dialog As New OpenFileDialog
            dialog.Filter = extension & " file (*." & extension & ")|*." & extension
            dialog.Title = Localization.LanguageStrings.GetText("OPEN_XCALIBRATION_TITLE", "STANDARD_OPEN")
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ImportValues(keyField, kind, dialog.FileName)
        End Using
    End Sub

    ''' <summary>The values of a CDFX file (kind "|CDFX|", read as File open reads one, the table kept) or of an ECSX file into this window's calibration, shown again in the tree and the grid.</summary>
    Public Sub ImportValues(ByVal keyField As Integer, ByVal kind As String, ByVal fileName As String)
        If kind = "|CDFX|" Then
            With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
                Dim device As New DataSet
                Dim flags(3) As Boolean, encrypted, pp As Boolean, checksumHigh, checksumLow As Byte
                Dim counts(4) As Integer
                If Not .CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppForms.AppRoot.MainForms.MainWindow, CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, device, .Device_selezionato_fullPathDeviceName, flags(0), 0, flags(1), flags(2), checksumHigh, checksumLow, Not CalibrationEditor.ApplicationModule.IsDirty, encrypted, pp, False) Then Exit Sub
                If Not .ReadCdfx(AppState2.CalibrationEditorModule.IsOnline, CalibrationEditor.ApplicationModule.IsDirty, AppForms.AppRoot.MainForms.MainWindow, tutti.Text, myWindowIndex, device, fileName, False, CType(keyField, KeyFieldEnum), counts(0), counts(1), counts(2), counts(3), counts(4)) Then Exit Sub
            End With
            AppState.CalibrationGlobals.SetTableModified(myWindowIndex, True)
        Else
            CalibrationFiles.CalibrationLoader.ApplyCalibrationFromXml(myWindowIndex, fileName, CType(keyField, KeyFieldEnum))
        End If
        ' The tree's values (as it shows them when built) and the grid.
        For objectIndex As Integer = 1 To AppState.CalibrationGlobals.Calibrations(myWindowIndex).num_oggetti
            CalibrationGridHelper.UpdateGroupCells(myWindowIndex, objectIndex, "cvalue", CalibrationGridHelper.GetObjectTypeLabel(myWindowIndex, objectIndex))
        Next
        ElencoGruppiEOggettiTreeDEV_SelectionChanged_Code()
    End Sub
#End Region

#Region "File open and save"
    ''' <summary>Open: a calibration file of the window's device into the window, a changed calibration offered for saving first.</summary>
    Private Sub loadfromfilemenu2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loadfromfilemenu2.Click
        Dim cancelled As Boolean
        CalibrationGridHelper.AskSaveModifiedCalibration(myWindowIndex, 0, cancelled, False)
        If cancelled Then Exit Sub
        AppState.CalibrationGlobals.Calibrations(myWindowIndex).BasicCalibrationInfo.TabelType = 0
        CalibrationFiles.CalibrationLoader.OpenCalibrationFile(myWindowIndex, "", False)
    End Sub

    ''' <summary>Save: back to the calibration's file in its format (a new one through Save as), as the question on closing saves it.</summary>
    Private Sub Savetofilemenu2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Savetofilemenu2.Click
        Dim done As Boolean
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            If .NewToBeSaved OrElse .file_tabella = "" Then
                CalibrationGridHelper.SaveCalibrationFile(AppForms.AppRoot.MainForms.MainWindow, myWindowIndex, False, done)
            Else
                CalibrationGridHelper.SaveCalibrationTableToFile(myWindowIndex, .file_tabella, False, done)
            End If
        End With
    End Sub

    ''' <summary>Reload: the window's calibration again from its file (or ECU page), as the workspace opens an entry into a window, a changed one offered for saving first.</summary>
    Private Sub Reloadmenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Reloadmenu.Click
        Dim cancelled As Boolean
        CalibrationGridHelper.AskSaveModifiedCalibration(myWindowIndex, 0, cancelled, False)
        If cancelled Then Exit Sub
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            CalibrationWorkspace.WorkspaceStorage.AddCalibrationEntry(myWindowIndex, .file_tabella, .Device_selezionato_DeviceKey, .device_selezionato_descrizione_IDSymbol, .Requested_Calibration_Type, .BasicCalibrationInfo.TabelType, .nome_descrittore, .BasicCalibrationInfo.Calibration1BasedIndex, .indice_oggetto)
        End With
    End Sub

    ''' <summary>Close: the calibration window closes, as the main window closes each on exit.</summary>
    Private Sub Closemenu2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Closemenu2.Click
        CalibrationEditor2.CalibrationFormHelper.HideCalibrationForm(myWindowIndex, False)
        CalibrationEditor2.CalibrationFormHelper.RefreshAllForms()
    End Sub
#End Region

#Region "Events of the 3D chart and the map"
    ''' <summary>Vertical 3D alignment: saved as Editor_3DChart_Alignment Vertical = "1".</summary>
    Private Sub ButtonALV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonALV.Click
        SetAlignment3d(Orientation.Vertical, True, "1")
    End Sub

    ''' <summary>Horizontal 3D alignment: saved as Editor_3DChart_Alignment Vertical = "0".</summary>
    Private Sub ButtonALH_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonALH.Click
        SetAlignment3d(Orientation.Horizontal, False, "0")
    End Sub

    Private Sub SetAlignment3d(ByVal orientation As Orientation, ByVal vertical As Boolean, ByVal setting As String)
        SplitGridE3d.Orientation = orientation
        CalibrationEditor.ApplicationModule.Vertical3DAlignment = vertical
        ChartVisibilityHelpers.ChartVisibilityService.GeneraGrafico3d(myWindowIndex, False)
        RegolaSplitteDistance3d()
        CalibrationEditor.ApplicationModule.SharedData.Salva_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.CurrentUserName, "Editor_3DChart_Alignment", "Vertical", setting, False, False)
    End Sub

    ''' <summary>Once the window is loaded, the 3D chart's panels are laid out again and, with valid
    ''' data, the chart is refreshed.</summary>
    Private Sub Chart3d_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Chart3d.Resize
        If myWindowIndex < 0 OrElse AppState.CalibrationGlobals.Calibrations Is Nothing Then Exit Sub
        With AppState.CalibrationGlobals.Calibrations(myWindowIndex)
            If Not .FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
            ChartVisibilityHelpers.ChartVisibilityService.ArrangeChart3d(myWindowIndex)
            If .CalibrazioneCaricata Then Chart3d.Refresh()
        End With
    End Sub

    ''' <summary>The zoom label shows the value in percent and the map tree is zoomed to it.</summary>
    Private Sub trackBarZoom_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles trackBarZoom.ValueChanged
        labelZoom.Text = trackBarZoom.Value & "%"
        AlberoMappa.Zoom = CSng(trackBarZoom.Value / 100)
    End Sub
#End Region

End Class
End Namespace
