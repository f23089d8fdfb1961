' Keeps this user control's memory-map editor in step with the current MemoryMap row. Selection
' and check-box events update which panels are shown and write changed values back into the
' "MemoryMap" table of DeviceDataSet. Choosing a transmission target maps the combo index through
' CalibProtocolArray to a ClientEnum and shows the matching flashing panel. Choosing a mode
' updates ModeBox, checks the row's defaults, resynchronises when needed and then sets which
' calibration flag boxes are shown and enabled. Every handler first tests MMReadyToWork and
' DuranteInizializzazione, so controls filled during setup do not write back into the table.
#Region "IMPORT"

Imports CalneZa
Imports IxdeLio.DevexModule
Imports CalneZa.MathModule
Imports CalneZa.FormAndControlModule
Imports DorroLio
Imports GallaNor.ElfFuzioni
Imports MathParserTK


#End Region

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Current_Memory_Pos is handed to every text-box helper in this region, so all the memory-map boxes
    ''' share it.
    ''' </summary>
    Private Current_Memory_Pos As Integer

#Region "MEMORYMAP"
    ''' <summary>
    ''' Runs three steps in a fixed order. First the panels are shown or hidden for the new target.
    ''' Then the file name and parameters are checked, and last the automatic S19 creation is
    ''' offered.
    ''' </summary>
    Private Sub ToDeviceViaComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ToDeviceViaComboBox.SelectedIndexChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        EvidenziaPannelloCorrispondenteATipoTrasmissione()
        VerificaNomeFileEParametri()
        VerificaSeProporreCreazioneAutomaticaS19()
    End Sub

    ''' <summary>
    ''' Public, so it can be called outside this handler as well. It returns at once while
    ''' DuranteInizializzazione is set. If the MemoryMap list is empty, it hides the whole tab
    ''' control and changes nothing else.
    ''' </summary>
    Public Sub EvidenziaPannelloCorrispondenteATipoTrasmissione()
        If DuranteInizializzazione Then Exit Sub
        If MemoryMapNavigator.BindingSource.List.Count = 0 Then
            MM_tabControl.Visible = False
            Exit Sub
        End If

        ' With no selection, SelectedIndex is -1, and indexing CalibProtocolArray with it would
        ' fail, so the method stops here.
        If ToDeviceViaComboBox.SelectedIndex() < 0 Then Exit Sub
        ' The combo position is not the protocol value itself. CalibProtocolArray turns the
        ' position into the number that is compared against ClientEnum below.
        Dim ValoreChecklist As Integer = CalibProtocolArray(ToDeviceViaComboBox.SelectedIndex)

        Dim NomeCliente As ClientEnum
        ' A negative protocol value hides all three flashing panels. FlashingLayout row 0 holds
        ' NKPanel, row 1 OKPanel and row 2 APPPanel. Each panel is hidden and its row height is
        ' set to 0, so no empty row is left behind.
        If ValoreChecklist < 0 Then
            NKPanel.Visible = False
            Me.FlashingLayout.RowStyles(0).Height = 0
            OKPanel.Visible = False
            Me.FlashingLayout.RowStyles(1).Height = 0
            APPPanel.Visible = False
            Me.FlashingLayout.RowStyles(2).Height = 0
        Else
            NomeCliente = ValoreChecklist

            ' Assigning the enum to a String property stores its numeric value as text. Because
            ' the guards are already passed, this fires ToDeviceViaBox_TextChanged, which hands
            ' the box to the CommonModule1 helper.
            ToDeviceViaBox.Text = NomeCliente
            ' In each case a panel's Visible flag is paired with its FlashingLayout row height:
            ' 100 for the panel that is shown and 0 for the rest. A ClientEnum value with no case
            ' here leaves every control as the previous call set it.
            Select Case NomeCliente
                Case ClientEnum.NK_APP_NONE
                    NKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(0).Height = 0

                    OKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(1).Height = 0

                    APPPanel.Visible = True
                    Me.FlashingLayout.RowStyles(2).Height = 100
                    ' For this client, the transmission group and the flashing tab depend on the
                    ' mode selection. They are shown for ModeComboBox indexes 1, 2 and 3, and
                    ' hidden for 0 or no selection (-1).
                    Select Case ModeComboBox.SelectedIndex
                        Case 1, 2, 3
                            MMTransmissionGB.Visible = True
                            FlashingTab.Visible = True
                        Case Else
                            MMTransmissionGB.Visible = False
                            FlashingTab.Visible = False
                    End Select

                Case ClientEnum.WITHOUT_NK
                    NKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(0).Height = 0

                    OKPanel.Visible = True
                    Me.FlashingLayout.RowStyles(1).Height = 100
                    APPPanel.Visible = False
                    Me.FlashingLayout.RowStyles(2).Height = 0

                    MMTransmissionGB.Visible = True
                    FlashingTab.Visible = True

                ' NK shows NKPanel with its variable layout. It uses the tooltip keys ending in
                ' "_HDR". Inside NK_layout, row 0 gets height 40 and rows 1 and 2 are collapsed.
                Case ClientEnum.NK
                    APPPanel.Visible = False
                    Me.FlashingLayout.RowStyles(2).Height = 0

                    OKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(1).Height = 0

                    NK_var_layout.Visible = True

                    ExternalApplicationLayout.Visible = True
                    ExternalApplicationParametersLayout.Visible = True

                    ToolTip1.SetToolTip(ExternalApplicationFileName, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONFILENAME_HDR", Nothing))
                    ToolTip1.SetToolTip(ExternalApplicationParameters, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONPARAMETERS_HDR", Nothing))

                    NK_layout.RowStyles(0).Height = 40
                    NK_layout.RowStyles(1).Height = 0
                    NK_layout.RowStyles(2).Height = 0

                    NKPanel.Visible = True
                    Me.FlashingLayout.RowStyles(0).Height = 100

                    MMTransmissionGB.Visible = True
                    FlashingTab.Visible = True

                ' Siemens and IAV_EES25_BOOT hide every flashing panel and the transmission
                ' controls. A later call to CalibrationFlagsCheckBasedOnCalibrationType shows
                ' MMTransmissionGB and FlashingTab again.
                Case ClientEnum.Siemens
                    NKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(0).Height = 0

                    OKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(1).Height = 0

                    APPPanel.Visible = False
                    Me.FlashingLayout.RowStyles(2).Height = 0

                    MMTransmissionGB.Visible = False
                    FlashingTab.Visible = False
                ' IAV_EES25 reuses NKPanel. Unlike NK, it hides NK_var_layout, collapses NK_layout
                ' row 0 and docks the panel to Fill. It also uses the tooltip keys without the
                ' "_HDR" suffix.
                Case ClientEnum.IAV_EES25
                    APPPanel.Visible = False
                    Me.FlashingLayout.RowStyles(2).Height = 0

                    OKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(1).Height = 0

                    ExternalApplicationLayout.Visible = True
                    ExternalApplicationParametersLayout.Visible = True

                    ToolTip1.SetToolTip(ExternalApplicationFileName, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONFILENAME", Nothing))
                    ToolTip1.SetToolTip(ExternalApplicationParameters, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EXTERNALAPPLICATIONPARAMETERS", Nothing))

                    NK_var_layout.Visible = False
                    NK_layout.RowStyles(0).Height = 0

                    NKPanel.Dock = DockStyle.Fill
                    NKPanel.Visible = True
                    Me.FlashingLayout.RowStyles(0).Height = 100

                    MMTransmissionGB.Visible = True
                    FlashingTab.Visible = True
                Case ClientEnum.IAV_EES25_BOOT
                    APPPanel.Visible = False
                    Me.FlashingLayout.RowStyles(2).Height = 0

                    OKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(1).Height = 0

                    NKPanel.Visible = False
                    Me.FlashingLayout.RowStyles(0).Height = 0

                    MMTransmissionGB.Visible = False
                    FlashingTab.Visible = False
            End Select
        End If
        ' The S-record controls follow FILE_S19. The empty-list case has already returned at the
        ' top, so inside this branch the count test comes out True.
        If FILE_S19 Then
            SRecordGroup.Visible = MemoryMapNavigator.BindingSource.List.Count > 0
            MSRecordTab.Visible = MemoryMapNavigator.BindingSource.List.Count > 0
        Else
            SRecordGroup.Visible = False
            MSRecordTab.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Mode is the combo position. Index 1 shows the main calibration parameters, and index 3 shows
    ''' the reset address field and its label. This method then checks the current row's defaults
    ''' and refreshes the calibration flag boxes.
    ''' </summary>
    Private Sub ModeComboBox_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ModeComboBox.SelectedIndexChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        Dim Mode As Short
        If ModeComboBox.SelectedIndex() >= 0 Then
            Mode = ModeComboBox.SelectedIndex()
            ' Writing the number into ModeBox fires ModeBox_TextChanged. That handler passes the
            ' box to the CommonModule1 lost-focus helper, together with the navigator position.
            ModeBox.Text = Mode
            MainCalibrationParametersGroup.Visible = (Mode = 1)
        End If

        If ModeComboBox.SelectedIndex = 3 Then
            XA_ResetECUAddress.Visible = True
            LabelReset.Visible = True
        Else
            XA_ResetECUAddress.Visible = False
            LabelReset.Visible = False
        End If

        ' The method expects the navigator to have a current row, because each call casts
        ' BindingSource.Current to DataRowView. The plain Or evaluates all three Default checks
        ' even when the first already returns False. If any of them returns False, the row is
        ' marked changed, resynchronised and read back into the controls.
        If Not DefaultMemoryMapMode(CType(MemoryMapNavigator.BindingSource.Current, DataRowView).Row) Or Not DefaultMemoryMapCalibrationType(CType(MemoryMapNavigator.BindingSource.Current, DataRowView).Row) Or Not DefaultMemoryMapFlags(CType(MemoryMapNavigator.BindingSource.Current, DataRowView).Row) Then
            SetChangedflag(True)
            ReSyncMemoryMap()
            LeggiValoriRecordMemoryMap()
        End If
        ' This call comes last, so its visibility choices win over those made by
        ' EvidenziaPannelloCorrispondenteATipoTrasmissione. In particular it leaves
        ' MMTransmissionGB and FlashingTab visible.
        CalibrationFlagsCheckBasedOnCalibrationType(CType(MemoryMapNavigator.BindingSource.Current, DataRowView).Row)

    End Sub

    ''' <summary>
    ''' Sets which flag boxes are shown and enabled from the row's CalibrationType and from
    ''' ModeComboBox. Convert.ToByte throws if the stored value is outside 0 to 255 or cannot be
    ''' converted.
    ''' </summary>
    Sub CalibrationFlagsCheckBasedOnCalibrationType(rigadella As DataRow)
        Dim CalibrationType As Byte = Convert.ToByte(rigadella("CalibrationType"))
        ' The first pass sorts types 1 to 3 apart from all others. For types 1 to 3 the ID box is
        ' locked and the read-only, binary, readable and editable boxes are shown. Any other type
        ' frees the ID box and hides those boxes. Both branches show the transmission group and
        ' the flashing tab.
        Select Case CalibrationType
            Case 1, 2, 3

                IDBox.Enabled = False
                ReadOnlyBox.Visible = True
                ReadOnlyBox.Enabled = True
                BinaryBox.Visible = True
                ReadableByApplicationCheck.Visible = True
                EditableBox.Visible = True
                EditableBox.Enabled = True
                MMTransmissionGB.Visible = True
                FlashingTab.Visible = True
            Case Else
                IDBox.Enabled = True
                ReadOnlyBox.Visible = False
                ReadOnlyBox.Enabled = False
                BinaryBox.Visible = False
                ReadableByApplicationCheck.Visible = False
                EditableBox.Visible = False
                MMTransmissionGB.Visible = True
                FlashingTab.Visible = True
        End Select
        ' Set the BoxState correspondingly to a custom ComboBox mode value
        ReadableByApplicationCheck.Enabled = (ModeComboBox.SelectedIndex > 0)
        ' This overrides the EditableBox.Enabled = True set in the first pass. With mode index 0
        ' or no selection, the editable box stays disabled even when it is visible.
        EditableBox.Enabled = (ModeComboBox.SelectedIndex > 0)

        ' The second pass narrows type 2 further: the read-only box is unchecked and then
        ' disabled. Worked example: type 2 with mode 0 ends with IDBox disabled, ReadOnlyBox
        ' unchecked and disabled, and EditableBox visible but disabled. Types 1 and 3 keep what
        ' the first pass set.
        Select Case Convert.ToByte(rigadella("CalibrationType"))
            Case 1, 3
                Exit Select
            Case 2
                IDBox.Enabled = False
                If ReadOnlyBox.Checked Then ReadOnlyBox.Checked = False
                ReadOnlyBox.Enabled = False
                Exit Select
            Case Else
                IDBox.Enabled = True
        End Select
    End Sub
    ''' <summary>
    ''' Unlike the other text boxes here, ModeBox passes the navigator's Position to the helper, not
    ''' Current_Memory_Pos.
    ''' </summary>
    Private Sub ModeBox_TextChanged(sender As Object, e As EventArgs) Handles ModeBox.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(ModeBox, MemoryMapNavigator.BindingSource.Position, "MemoryMap")
    End Sub
    ''' <summary>
    ''' A Boolean in the column converts with CInt to -1 for True, and Math.Abs turns that into 1.
    ''' It can then be compared with CheckState, where Checked is 1 and Unchecked is 0. The row is
    ''' written and resynchronised only when the two differ, so setting the box from the row does
    ''' not mark it again.
    ''' </summary>
    Private Sub BinaryBox_CheckStateChanged(sender As Object, e As EventArgs) Handles BinaryBox.CheckStateChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        Dim pos As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(pos)("Binary_Format"))) <> BinaryBox.CheckState Then
            ' A CheckState of Checked gives -1, and -1 <> 0 stores True. Unchecked gives 0, which
            ' stores False.
            DeviceDataSet.Tables("MemoryMap").Rows(pos)("Binary_Format") = ((-1 * BinaryBox.CheckState) <> 0)
            ReSyncMemoryMap()
        End If

    End Sub
    ''' <summary>
    ''' This follows the same compare-then-write pattern as BinaryBox, but stores BoolToInt01 of the
    ''' check. Math.Abs lets a stored -1 compare equal to a result of 1.
    ''' </summary>
    Private Sub SendStartAddressAndSize_CheckedChanged(sender As Object, e As EventArgs) Handles SendStartAddressAndSize.CheckedChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        Dim pos As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendStartAddressAndSize"))) <> BoolToInt01(SendStartAddressAndSize.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendStartAddressAndSize") = BoolToInt01(SendStartAddressAndSize.Checked)
            ReSyncMemoryMap()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern for the SendSizeAfterACK column. The row is written and
    ''' ReSyncMemoryMap runs only when the stored value and the check box disagree.
    ''' </summary>
    Private Sub SendSizeAfterACK_CheckedChanged(sender As Object, e As EventArgs) Handles SendSizeAfterACK.CheckedChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        Dim pos As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendSizeAfterACK"))) <> BoolToInt01(SendSizeAfterACK.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendSizeAfterACK") = BoolToInt01(SendSizeAfterACK.Checked)
            ReSyncMemoryMap()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern for the SendStartAddressAndSizeAfterACK column. The row is left
    ''' untouched when the values already agree.
    ''' </summary>
    Private Sub SendStartAddressAndSizeAfterACK_CheckedChanged(sender As Object, e As EventArgs) Handles SendStartAddressAndSizeAfterACK.CheckedChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        Dim pos As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendStartAddressAndSizeAfterACK"))) <> BoolToInt01(SendStartAddressAndSizeAfterACK.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(pos)("SendStartAddressAndSizeAfterACK") = BoolToInt01(SendStartAddressAndSizeAfterACK.Checked)
            ReSyncMemoryMap()
        End If
    End Sub

    Private Sub mSecPauseAfterACK_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles mSecPauseAfterACK.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        ' Each text box below is wired the same way. KeyDown goes to ScatenaTimerNavigator,
        ' LostFocus to ForzaScatenaTimerNavigator and TextChanged to TextBoxTextChaged, all with
        ' Current_Memory_Pos and the "MemoryMap" table.
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' This pause value goes through the same helper trio as the boxes that follow, against the row
    ''' index held in Current_Memory_Pos.
    ''' </summary>
    Private Sub mSecPauseAfterACK_LostFocus(sender As Object, e As EventArgs) Handles mSecPauseAfterACK.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub mSecPauseAfterACK_TextChanged(sender As Object, e As EventArgs) Handles mSecPauseAfterACK.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' CalibrationFlagsCheckBasedOnCalibrationType enables IDBox only for calibration types other
    ''' than 1, 2 and 3. For those three types the user cannot type into this box.
    ''' </summary>
    Private Sub IDBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles IDBox.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub IDBox_LostFocus(sender As Object, e As EventArgs) Handles IDBox.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub IDBox_TextChanged(sender As Object, e As EventArgs) Handles IDBox.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' The description box has no enable logic in this region. Its three events go straight to the
    ''' CommonModule1 helpers with Current_Memory_Pos.
    ''' </summary>
    Private Sub MemoryItemDescription_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MemoryItemDescription.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub MemoryItemDescription_LostFocus(sender As Object, e As EventArgs) Handles MemoryItemDescription.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub MemoryItemDescription_TextChanged(sender As Object, e As EventArgs) Handles MemoryItemDescription.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' EvidenziaPannelloCorrispondenteATipoTrasmissione also fills this box with the numeric
    ''' ClientEnum code. Its change events therefore run both for user typing and for a new combo
    ''' choice.
    ''' </summary>
    Private Sub ToDeviceViaBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ToDeviceViaBox.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub ToDeviceViaBox_LostFocus(sender As Object, e As EventArgs) Handles ToDeviceViaBox.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    ''' <summary>
    ''' The text-change event goes to the same TextBoxLostFocusHandler that the LostFocus event
    ''' above uses.
    ''' </summary>
    Private Sub ToDeviceViaBox_TextChanged(sender As Object, e As EventArgs) Handles ToDeviceViaBox.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' These handlers pass the packet interval box to the same helpers, with the same row index and
    ''' table name.
    ''' </summary>
    Private Sub PacketPacketuSecInterval_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles PacketPacketuSecInterval.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub PacketPacketuSecInterval_LostFocus(sender As Object, e As EventArgs) Handles PacketPacketuSecInterval.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub PacketPacketuSecInterval_TextChanged(sender As Object, e As EventArgs) Handles PacketPacketuSecInterval.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' These handlers pass the checksum timeout box to the same helpers, with the same row index
    ''' and table name.
    ''' </summary>
    Private Sub TimeOutToCheckSum_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TimeOutToCheckSum.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub TimeOutToCheckSum_LostFocus(sender As Object, e As EventArgs) Handles TimeOutToCheckSum.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub TimeOutToCheckSum_TextChanged(sender As Object, e As EventArgs) Handles TimeOutToCheckSum.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub


    ''' <summary>
    ''' These handlers pass the MaxSize box to the same helpers. Each handler first checks
    ''' MMReadyToWork and DuranteInizializzazione.
    ''' </summary>
    Private Sub MaxSize_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MaxSize.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub MaxSize_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxSize.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub MaxSize_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MaxSize.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' These handlers pass the TogetherWith box to the same helpers, against the "MemoryMap" table
    ''' and the row held in Current_Memory_Pos.
    ''' </summary>
    Private Sub TogetherWith_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TogetherWith.KeyDown
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub TogetherWith_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TogetherWith.LostFocus
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub
    Private Sub TogetherWith_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TogetherWith.TextChanged
        If Not MMReadyToWork Then Exit Sub
        If DuranteInizializzazione Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

#End Region
End Class
End Namespace
