' Manages the memory-map editing control. It edits the current row of the "MemoryMap" table in
' DeviceDataSet and colours text boxes red or white to mark input as invalid or valid. Text box
' events pass the sender, Current_Memory_Pos and the table name to shared CommonModule1 routines.
' Check boxes and the learn grid write straight into the row at the navigator's position. The
' navigator buttons add or remove rows and reload the controls. Most handlers return at once while
' CommonModule1.AbilitaGestioneEventi is False or myLockGrid is True, and add and delete set
' myLockGrid while they reload the controls so that loading does not write back into the table.
#Region "Imports"

Imports CalneZa.CommonModuleAC.FileFolderOperationModule
Imports CalneZa.CommonModuleAC

Imports DorroLio.CommonModuleDB.CommonModuleDB
Imports DorroLio.CommonModuleDB.Repository
Imports DorroLio.CommonModuleDB.Extensions.Mapping

Imports CargaVarIncapsulatoCargaVar = RemoteDeviceManagementInterface.CommonInterface.CargaVarIncapsulato
Imports IxdeLio.SharedMethods

#End Region

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits UserControl

#Region "Variables"


#End Region

#Region "TextBox Events"

    ''' <summary>
    ''' Each text box handler below uses one pattern: check the two guard flags, then hand the event
    ''' to CommonModule1 with Current_Memory_Pos and "MemoryMap", so the same routine serves every
    ''' field of the record.
    ''' </summary>
    Private Sub FlashCodeStart_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles FlashCodeStart.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        ' The sender is cast to TextBox, so these handlers only suit TextBox controls. The
        ' KeyEventArgs goes through unchanged, so the shared routine sees the pressed key.
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub FlashCodeStart_LostFocus(sender As System.Object, e As System.EventArgs) Handles FlashCodeStart.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub FlashCodeStart_TextChanged(sender As System.Object, e As System.EventArgs) Handles FlashCodeStart.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub FlashCodeSize_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles FlashCodeSize.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub FlashCodeSize_LostFocus(sender As System.Object, e As System.EventArgs) Handles FlashCodeSize.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub FlashCodeSize_TextChanged(sender As System.Object, e As System.EventArgs) Handles FlashCodeSize.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' ByteUpdateDelay and its PermanentWrite twin follow the same pattern as the flash code boxes,
    ''' with no field-specific handling here.
    ''' </summary>
    Private Sub ByteUpdateDelay_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ByteUpdateDelay.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ByteUpdateDelay_LostFocus(sender As System.Object, e As System.EventArgs) Handles ByteUpdateDelay.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ByteUpdateDelay_TextChanged(sender As System.Object, e As System.EventArgs) Handles ByteUpdateDelay.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ByteUpdateDelay_PermanentWrite_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles ByteUpdateDelay_PermanentWrite.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ByteUpdateDelay_PermanentWrite_LostFocus(sender As System.Object, e As System.EventArgs) Handles ByteUpdateDelay_PermanentWrite.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ByteUpdateDelay_PermanentWrite_TextChanged(sender As System.Object, e As System.EventArgs) Handles ByteUpdateDelay_PermanentWrite.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' Like every handler in this region, this one passes no field name, so the shared routine has
    ''' to work out the target column from the TextBox itself.
    ''' </summary>
    Private Sub MaxDownloadBuffer_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles MaxDownloadBuffer.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub MaxDownloadBuffer_LostFocus(sender As System.Object, e As System.EventArgs) Handles MaxDownloadBuffer.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub MaxDownloadBuffer_TextChanged(sender As System.Object, e As System.EventArgs) Handles MaxDownloadBuffer.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub OutputMode_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles OutputMode.KeyDown
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub OutputMode_LostFocus(sender As System.Object, e As System.EventArgs) Handles OutputMode.LostFocus
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub OutputMode_TextChanged(sender As System.Object, e As System.EventArgs) Handles OutputMode.TextChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

#End Region

#Region "Subs Memory Upload"

    ''' <summary>
    ''' Makes the upload range accept exactly one of stop address or size once a start address is
    ''' set. For example, start "1000" with stop and size both empty turns both boxes red. Filling
    ''' only the size turns the stop box white and checks the size. Filling both turns both red.
    ''' With no start address, both boxes are white only while empty.
    ''' </summary>
    Public Sub VerificaAbilitazioneCampiSubordinatiAStartAddress()
        XAV_SizeBox.Enabled = True
        XA_AMMStopAddress.Enabled = True

        ' Mem1_en means the size box is the one that must carry the range length. Mem2_en means
        ' the stop box must carry it.
        Dim Mem1_en As Boolean = (XA_AMMStartAddress.Text <> "") And (XA_AMMStopAddress.Text = "")
        Dim Mem2_en As Boolean = (XA_AMMStartAddress.Text <> "") And (XAV_SizeBox.Text = "")
        If Mem1_en Then
            If (XAV_SizeBox.Text = "") Then
                XAV_SizeBox.BackColor = Color.Red
            Else
                ' The flags match the call in VerificaCorrettezzaIndirizzo (text, IsMemMap,
                ' IsAddress, IsValue, IsSize, ...), so the size is checked as a value and a size.
                If checkValueRule(XAV_SizeBox.Text, False, False, True, True, False, "") Then
                    XAV_SizeBox.BackColor = Color.White
                Else
                    XAV_SizeBox.BackColor = Color.Red
                End If
            End If
        Else
            If XAV_SizeBox.Text = "" Then
                XAV_SizeBox.BackColor = Color.White
            Else
                XAV_SizeBox.BackColor = Color.Red
            End If
        End If

        If Mem2_en Then
            If (XA_AMMStopAddress.Text = "") Then
                XA_AMMStopAddress.BackColor = Color.Red
            Else
                ' Here the stop address is checked with only IsAddress set.
                If checkValueRule(XA_AMMStopAddress.Text, False, True, False, False, False, "") Then
                    XA_AMMStopAddress.BackColor = Color.White
                Else
                    XA_AMMStopAddress.BackColor = Color.Red
                End If
            End If
        Else
            If XA_AMMStopAddress.Text = "" Then
                XA_AMMStopAddress.BackColor = Color.White
            Else
                XA_AMMStopAddress.BackColor = Color.Red
            End If
        End If

    End Sub

#End Region

#Region "Subs Memory Permanent Write"

    ''' <summary>
    ''' Same rule as VerificaAbilitazioneCampiSubordinatiAStartAddress, applied to the
    ''' PermanentWrite boxes. A change to one of the two subs must be mirrored in the other to keep
    ''' the forms consistent.
    ''' </summary>
    Public Sub VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite()
        XAV_SizeBox_PermanentWrite.Enabled = True
        XA_AMMStopAddress_PermanentWrite.Enabled = True

        Dim Mem1_en As Boolean = (XA_AMMStartAddress_PermanentWrite.Text <> "") And (XA_AMMStopAddress_PermanentWrite.Text = "")
        Dim Mem2_en As Boolean = (XA_AMMStartAddress_PermanentWrite.Text <> "") And (XAV_SizeBox_PermanentWrite.Text = "")
        If Mem1_en Then
            If (XAV_SizeBox_PermanentWrite.Text = "") Then
                XAV_SizeBox_PermanentWrite.BackColor = Color.Red
            Else
                If checkValueRule(XAV_SizeBox_PermanentWrite.Text, False, False, True, True, False, "") Then
                    XAV_SizeBox_PermanentWrite.BackColor = Color.White
                Else
                    XAV_SizeBox_PermanentWrite.BackColor = Color.Red
                End If
            End If
        Else
            If XAV_SizeBox_PermanentWrite.Text = "" Then
                XAV_SizeBox_PermanentWrite.BackColor = Color.White
            Else
                XAV_SizeBox_PermanentWrite.BackColor = Color.Red
            End If
        End If

        If Mem2_en Then
            If (XA_AMMStopAddress_PermanentWrite.Text = "") Then
                XA_AMMStopAddress_PermanentWrite.BackColor = Color.Red
            Else
                If checkValueRule(XA_AMMStopAddress_PermanentWrite.Text, False, True, False, False, False, "") Then
                    XA_AMMStopAddress_PermanentWrite.BackColor = Color.White
                Else
                    XA_AMMStopAddress_PermanentWrite.BackColor = Color.Red
                End If
            End If
        Else
            If XA_AMMStopAddress_PermanentWrite.Text = "" Then
                XA_AMMStopAddress_PermanentWrite.BackColor = Color.White
            Else
                XA_AMMStopAddress_PermanentWrite.BackColor = Color.Red
            End If
        End If

    End Sub

#End Region

#Region "MemoryMapGrid Events"

    ''' <summary>
    ''' Mirrors the check box into the TestIdDevice column of the row at the navigator position.
    ''' This relies on BindingSource.Position matching the DataTable row index.
    ''' </summary>
    Private Sub TestIdDevice_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles TestIdDevice.CheckStateChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim Position As Integer = MemoryMapNavigator.BindingSource.Position
        ' A VB Boolean True converts to Integer -1, so Math.Abs brings the stored value to 0 or 1
        ' before comparing it with CheckState (Unchecked 0, Checked 1). Only a real difference
        ' writes the row and raises the changed flag.
        If Math.Abs(CType(DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("TestIdDevice"), Integer)) <> TestIdDevice.CheckState Then
            ' -1 * CheckState gives -1 for Checked and 0 for Unchecked, and CBool turns these into
            ' True and False.
            DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("TestIdDevice") = CBool(-1 * TestIdDevice.CheckState)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Appends a MemoryMap row with the next Counter value and moves the navigator to it.
    ''' </summary>
    Private Sub BindingNavigatorAddNewItem_Click(sender As System.Object, e As System.EventArgs) Handles BindingNavigatorAddNewItem.Click
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim NewRow As System.Data.DataRow
        NewRow = DeviceDataSet.Tables("MemoryMap").NewRow
        ' Counter follows the highest one in the table, e.g. counters 1, 2 and 4 give the new row 5.
        Dim maxCounter As Object = DeviceDataSet.Tables("MemoryMap").Compute("Max(Counter)", "")
        ' An empty table makes Max return DBNull, so the first row gets Counter 1.
        NewRow("Counter") = If(IsDBNull(maxCounter), 0, CInt(maxCounter)) + 1
        DeviceDataSet.Tables("MemoryMap").Rows.Add(NewRow)
        ' Rows.Add places the new row last, so Count - 1 is its index.
        MemoryMapNavigator.BindingSource.Position = DeviceDataSet.Tables("MemoryMap").Rows.Count - 1
        SetDirtyThings(False)
        ' The lock is held while the record is loaded into the controls. The handlers here
        ' return early while myLockGrid is set.
        myLockGrid = True
        SetChangedflag(True)
        LeggiValoriRecordMemoryMap()
        myLockGrid = False
        ' Button visibility is refreshed after the lock is released, once the controls show the
        ' new record.
        VerificaVisibilityButtonsMemoryControl()
    End Sub

    ''' <summary>
    ''' Deletes the navigator's current row and reloads the controls on the record that the
    ''' navigator lands on.
    ''' </summary>
    Private Sub BindingNavigatorDeleteItem_Click(sender As System.Object, e As System.EventArgs) Handles BindingNavigatorDeleteItem.Click
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        ' An empty list has no Current item, so the delete steps only run when at least one row
        ' exists.
        If MemoryMapNavigator.BindingSource.List.Count > 0 Then
            Dim rowV As DataRowView
            rowV = CType(MemoryMapNavigator.BindingSource.Current(), DataRowView)
            Dim row As DataRow = rowV.Row
            ' AcceptChanges on a deleted row removes it from the table at once, so Rows.Count and
            ' the navigator list shrink immediately instead of keeping a row marked Deleted. A row
            ' added since the last save leaves the table at Delete already.
            row.Delete()
            If row.RowState = DataRowState.Deleted Then row.AcceptChanges()
            SetDirtyThings(False)
            ' Same lock-and-reload order as in the add handler, so that filling the controls for
            ' the new position does not write back into the table.
            myLockGrid = True
            SetChangedflag(True)
            LeggiValoriRecordMemoryMap()
            myLockGrid = False
        End If
        ' This check runs whether or not a row was deleted, so an already empty table also hides
        ' the tab.
        If MemoryMapNavigator.BindingSource.List.Count = 0 Then MainTab.Visible = False

        VerificaVisibilityButtonsMemoryControl()
    End Sub

#End Region

#Region "LearnDataGrid Events"

    ''' <summary>
    ''' Same write-on-difference logic as TestIdDevice_CheckStateChanged, applied to the Comparison
    ''' column.
    ''' </summary>
    Private Sub Comparison_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles Comparison.CheckStateChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim Position As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CType(DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("Comparison"), Integer)) <> Comparison.CheckState Then
            DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("Comparison") = CBool(-1 * Comparison.CheckState)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Stores the LearnEnable state like the other check boxes, then shows or hides the learn
    ''' group.
    ''' </summary>
    Private Sub LearnEnable_CheckStateChanged(sender As System.Object, e As System.EventArgs) Handles LearnEnable.CheckStateChanged
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim Position As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CType(DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("LearnEnable"), Integer)) <> LearnEnable.CheckState Then
            DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("LearnEnable") = CBool(-1 * LearnEnable.CheckState)
            SetChangedflag(True)
        End If
        ' Visibility is read back from the row rather than from the check box, so the group
        ' follows the stored value even when nothing was written. It is shown only when both
        ' LearnEnable and VersioneEnabledLearn are True.
        learnGB.Visible = CType(DeviceDataSet.Tables("MemoryMap").Rows(Position).Item("LearnEnable"), Boolean) And VersioneEnabledLearn
    End Sub

    ''' <summary>
    ''' Copies an edited learn grid cell into the MemoryMap column that has the same name as the
    ''' grid column. Grid columns must therefore be named after MemoryMap columns.
    ''' </summary>
    Private Sub LearnDataGrid_CellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles LearnDataGrid.CellEndEdit
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim Position As Integer = MemoryMapNavigator.BindingSource.Position
        Dim r As DataRow = DeviceDataSet.Tables("MemoryMap").Rows(Position)
        Dim fieldname As String = LearnDataGrid.Columns(e.ColumnIndex).Name
        Try
            ' Only grid row 0 is read, because the grid holds the single current record.
            DeviceDataSet.Tables("MemoryMap").Rows(Position).Item(fieldname) = LearnDataGrid.Rows(0).Cells(e.ColumnIndex).Value
            SetChangedflag(True)
        Catch
            SuperDebugPrint("catch")
            LearnDataGrid.Rows(0).Cells(e.ColumnIndex).Value = DeviceDataSet.Tables("MemoryMap").Rows(Position).Item(fieldname)
        End Try
    End Sub

#End Region

#Region "Verifiche Indirizzi memoria"

    ''' <summary>
    ''' Forwards a generic address box's change event to the shared validation.
    ''' </summary>
    Private Sub Indirizzo_Changed(sender As System.Object, e As System.EventArgs)
        VerificaCorrettezzaIndirizzo(sender)
    End Sub

    ''' <summary>
    ''' The S-record start address, maximum size and fill byte are checked together, so a change to
    ''' one refreshes the colouring of the other two.
    ''' </summary>
    Private Sub SRecordStartAddress_Changed(sender As System.Object, e As System.EventArgs)
        VerificaCorrettezzaIndirizzo(sender)
        VerificaCorrettezzaSRecordPureAddress(SRecordMaxSize)
        VerificaCorrettezzaSRecordFillByte(SRecordFill)
    End Sub

    ''' <summary>
    ''' Same three checks as SRecordStartAddress_Changed, with the sender and the start address box
    ''' swapping roles.
    ''' </summary>
    Private Sub SRecordMaxSize_Changed(sender As System.Object, e As System.EventArgs)
        VerificaCorrettezzaSRecordPureAddress(sender)
        VerificaCorrettezzaIndirizzo(SRecordStartAddress)
        VerificaCorrettezzaSRecordFillByte(SRecordFill)
    End Sub

    ''' <summary>
    ''' Picks the checkValueRule flags from the text box name. It then colours the box and, when the
    ''' text is valid, forwards the change to the shared text-changed routine.
    ''' </summary>
    Public Sub VerificaCorrettezzaIndirizzo(sender As Object)
        If Not CommonModule1.AbilitaGestioneEventi Then Exit Sub
        If myLockGrid Then Exit Sub
        Dim txt As String = CType(sender, TextBox).Text
        Dim IsMemMap As Boolean = False
        Dim IsAddress As Boolean = False
        Dim IsValue As Boolean = False
        Dim IsSize As Boolean = False
        Select Case (CType(sender, TextBox).Name)
            Case "XA_FlashStartAddress"
                IsMemMap = True
                IsAddress = True
            Case "XAV_SizeBox"
                IsValue = True
                IsSize = True
            Case "XAV_SizeBox_PermanentWrite"
                IsValue = True
                IsSize = True
            Case "XAV_PageSizeValue"
                IsValue = True
            Case "XAV_PageSizeValue_PermanentWrite"
                IsValue = True
            Case "XA_AMMStartAddress"
                ' With ModeComboBox at index 2 the start box is checked as an address, a value and
                ' a size all at once. Otherwise it is checked as a plain address. The
                ' PermanentWrite case below reads the same combo box.
                If (ModeComboBox.SelectedIndex = 2) Then
                    IsValue = True
                    IsSize = True
                    IsAddress = True
                Else
                    IsAddress = True
                End If
            Case "XA_AMMStartAddress_PermanentWrite"
                If (ModeComboBox.SelectedIndex = 2) Then
                    IsValue = True
                    IsSize = True
                    IsAddress = True
                Else
                    IsAddress = True
                End If

            Case "XA_AMMStopAddress"
                IsAddress = True
            Case "XA_AMMStopAddress_PermanentWrite"
                IsAddress = True
            Case "XA_ShutDownTimeAddressBox"
                IsAddress = True
            Case "XA_ResetECUAddress"
                IsAddress = True
            Case "SRecordStartAddress"
                IsAddress = True
            Case Else
                ' Any name starting with "Value_XA" is checked as an address. Any other unlisted
                ' name goes to checkValueRule with every flag False.
                If (CType(sender, TextBox).Name.StartsWith("Value_XA")) Then IsAddress = True
        End Select
        If Not checkValueRule(txt, IsMemMap, IsAddress, IsValue, IsSize, False, "") Then
            ' An empty XA_ResetECUAddress is allowed. For example, "" that fails the rule stays
            ' white there, while "ZZ" turns it red. Any other box that fails the rule turns red,
            ' even when empty.
            If (CType(sender, TextBox).Name <> "XA_ResetECUAddress") Or (CType(sender, TextBox).Name = "XA_ResetECUAddress" And txt <> "") Then
                CType(sender, TextBox).BackColor = Color.Red
            Else
                CType(sender, TextBox).BackColor = Color.White
            End If
        Else
            CType(sender, TextBox).BackColor = Color.White
            ' Only text that passes the rule reaches TextBoxTextChangedHandler. A rejected entry
            ' is just coloured and goes no further.
            CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), Current_Memory_Pos, "MemoryMap")
        End If
    End Sub

#End Region
End Class
End Namespace
