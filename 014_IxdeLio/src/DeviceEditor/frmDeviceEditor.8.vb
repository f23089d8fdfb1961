' Validation, colouring and data-sync logic for the device editor form. ControlloEstremi_Kernel
' range-checks the kernel PC base ID for the device's line type, and the debug utility methods
' flag mismatched line and bit-rate fields. SetELFKernelCheckVariable sets two flags from the
' state of the kernel ELF file. The ELFData handlers copy text box and checkbox values into row 0
' of the "ELFData" table in DeviceDataSet, adding the column first if it is missing. RemoveID
' deletes a "CAN_Id_List" row and rebuilds IDGrid from the table. Handlers that change data or
' colours finish by calling MakeSaveButtonsAvailable(False).
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports ECTSCLibrary2.Data

Namespace DeviceEditor
    Partial Friend Class frmDeviceEditor
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Extension part of an extended kernel ID, filled by EstrapolaDatiDaIdEstesoSingolo. It
        ''' must stay at or below 262143 (2^18 - 1) for the ID to pass.
        ''' </summary>
        Private KernelPcIdExtension As Integer

        ''' <summary>Card field contents management</summary>
        Public Sub ControlloEstremi_Kernel(Optional ByVal e As Boolean = True)
            Dim m As Integer
            ' Only "CAN", "ETHERNET" and "K-LINE" are checked. For any other line value the
            ' colours are left unchanged and only the save-button step at the end runs.
            Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
                Case "CAN", "ETHERNET"
                    ' Foreground turns blue when the typed value differs from the value
                    ' CanbaseECTIDEFI returns for VIRT4, and black when they match, so an edited
                    ' value stands out.
                    If ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4), False) = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then
                        CanIDBaseToPC_Kernel.ForeColor = Color.Black
                    Else
                        CanIDBaseToPC_Kernel.ForeColor = Color.Blue
                    End If
                    ' Text rejected by ValidEsa0x goes straight to red, and neither the range
                    ' check nor the duplicate check runs.
                    If ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
                        Try
                            Dim z As Integer = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False)

                            Dim j As Boolean = True
                            ' With the extended flag set, z is split into m and
                            ' KernelPcIdExtension, and the ID fails if the extension exceeds
                            ' 262143. Otherwise m is the whole value.
                            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then
                                Call EstrapolaDatiDaIdEstesoSingolo(z, m, KernelPcIdExtension)
                                j = KernelPcIdExtension <= 262143
                            Else
                                m = z
                            End If

                            Dim nNumberOfBitsEcuAddress As Integer = 11
                            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then nNumberOfBitsEcuAddress = 29
                            If j Then
                                Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
                                    Case "CAN"
                                        ' With a 29-bit address, m is not range-limited here and
                                        ' only the 2^29 bound below applies. An 11-bit CAN ID must
                                        ' also fall within 0..65535.
                                        j = nNumberOfBitsEcuAddress = 29 Or (m >= 0 And m <= 65535)
                                    Case "ETHERNET"
                                        j = m >= 0 And m <= 65535
                                    Case "K-LINE"
                                        j = m >= 0 And m <= &HFF
                                End Select
                            End If
                            ' The whole value z must stay below 2^bits. Example: with 11 bits,
                            ' 0x7FF (2047) passes and 0x800 (2048) is red. With 29 bits the limit
                            ' is 536870912.
                            If Not j Or z >= 2 ^ nNumberOfBitsEcuAddress Then
                                CanIDBaseToPC_Kernel.BackColor = Color.Red
                            Else
                                CanIDBaseToPC_Kernel.BackColor = Color.White
                            End If
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            CanIDBaseToPC_Kernel.BackColor = Color.Red
                        End Try
                        ' This runs after the range check, so identical PC and ECU texts turn both
                        ' boxes red even when the value is in range. The comparison is textual and
                        ' ignores case and outer spaces: "0x7e0" equals "0X7E0 ", but "0x7E0" does
                        ' not equal "2016".
                        If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                            CanIDBaseToEcu_Kernel.BackColor = Color.Red
                            CanIDBaseToPC_Kernel.BackColor = Color.Red
                        End If
                    Else
                        CanIDBaseToPC_Kernel.BackColor = Color.Red
                    End If
                Case "K-LINE"
                    If ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4), False) = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then
                        CanIDBaseToPC_Kernel.ForeColor = Color.Black
                    Else
                        CanIDBaseToPC_Kernel.ForeColor = Color.Blue
                    End If
                    If ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
                        Try
                            Dim nCanIDBaseToPC As Integer = ValTollerante_EsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False)
                            ' K-LINE IDs must fit in one byte, 0..255.
                            If nCanIDBaseToPC < 0 Or nCanIDBaseToPC > 255 Then
                                CanIDBaseToPC_Kernel.BackColor = Color.Red
                            Else
                                CanIDBaseToPC_Kernel.BackColor = Color.White
                            End If
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            CanIDBaseToPC_Kernel.BackColor = Color.Red
                        End Try
                        If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                            CanIDBaseToEcu_Kernel.BackColor = Color.Red
                            CanIDBaseToPC_Kernel.BackColor = Color.Red
                        End If
                    Else
                        CanIDBaseToPC_Kernel.BackColor = Color.Red
                    End If
            End Select
            ' Callers pass False to recolour the fields without touching the save buttons.
            If e Then MakeSaveButtonsAvailable(False)

        End Sub

        Public Sub AggiornaColoreDebugUtilityBitRate()
            ' Orange only when both lines match but the bit rates differ. Different lines are
            ' reported by AggiornaColoreDebugUtilityLine instead.
            If LineApp.Text = LineKer.Text And BitRateApp.Text <> BitRateKer.Text Then
                BitRateApp.BackColor = Color.Orange
                BitRateKer.BackColor = Color.Orange
            Else
                BitRateApp.BackColor = Color.White
                BitRateKer.BackColor = Color.White
            End If
        End Sub

        Public Sub AggiornaColoreDebugUtilityLine()
            If LineApp.Text <> LineKer.Text Then
                LineApp.BackColor = Color.Orange
                LineKer.BackColor = Color.Orange
            Else
                LineApp.BackColor = Color.White
                LineKer.BackColor = Color.White
            End If
        End Sub

        Private Sub MSBLSB_CheckedChanged(ByVal e As Object, ByVal m As EventArgs) Handles MSBLSB.CheckedChanged

        End Sub

        Public Sub SetELFKernelCheckVariable()
            ' Both flags are cleared first, so after each call they reflect only this check, and
            ' both stay False when no ELF is loaded.
            MustSetELFKernelFlag = False
            MustSetKernelFlag = False
            If Not ElfCaricato Then Exit Sub
            Dim d As DateTime
            Dim ELFFileInexistentOrNotReadable0 As Boolean
            Dim sFileELF_Kernel As String
            ' GetELFName returns the kernel ELF path and fills d by reference with the date it
            ' compares against.
            sFileELF_Kernel = GetELFName(d)
            If CalneZa.BriraLix.ELFExists(sFileELF_Kernel, d, ELFFileInexistentOrNotReadable0, SharedVars.extern_CheckELFDateEnable) Then
                ' A positive second count means the file on disk is newer than d. Example: d at
                ' 10:00:00 and a file time of 10:00:05 give 5, which sets MustSetELFKernelFlag.
                If DateDiff(DateInterval.Second, d, FileDateTime(sFileELF_Kernel)) > 0 Then MustSetELFKernelFlag = True
            Else
                ' When ELFExists fails, MustSetKernelFlag is set only if it reported the file as
                ' missing or unreadable.
                If ELFFileInexistentOrNotReadable0 Then MustSetKernelFlag = True
            End If
        End Sub

        Private Sub ELFDateBox_TextChanged(ByVal e As Object, ByVal m As EventArgs) Handles ELFDateBox.TextChanged

        End Sub



#Region "GRAFICA"
        Private Sub CANFRAMEFORMATLIST_APP_SelectedIndexChanged(ByVal e As Object, ByVal m As EventArgs) Handles CANFRAMEFORMATLIST_APP.SelectedIndexChanged
            ApplyAppFrameFormat()
        End Sub

        Private Sub CANFRAMEFORMATLIST_KER_SelectedIndexChanged(ByVal e As Object, ByVal m As EventArgs) Handles CANFRAMEFORMATLIST_KER.SelectedIndexChanged
            ApplyKernelFrameFormat()
        End Sub

        Private Sub ASAP2ToolStripMenuItem_Click(ByVal e As Object, ByVal m As EventArgs) Handles ASAP2ToolStripMenuItem.Click
            ' The editor is disabled and hidden while the modal export dialog runs.
            ' RestoreAfterCompare, subscribed to ExportFinished, brings it back.
            Enabled = False
            Visible = False
            With New Asap2Export.ExportForm(AppSettings.ExportMode.Export)
                AddHandler .ExportFinished, AddressOf RestoreAfterCompare
                .ShowDialog(Me)
            End With
        End Sub

        Private Sub HTMLToolStripMenuItem_Click(ByVal e As Object, ByVal m As EventArgs) Handles HTMLToolStripMenuItem.Click
            Enabled = False
            Visible = False
            With New Asap2Export.ExportForm(AppSettings.ExportMode.Exporthtml)
                AddHandler .ExportFinished, AddressOf RestoreAfterCompare
                .ShowDialog(Me)
            End With
        End Sub
#End Region

#Region "ELFParsing"
        ''' <summary>
        ''' Restores the form in this order: show and enable it, refresh the save buttons, redisplay
        ''' the channel at the navigator's current position, then call StartThread.
        ''' </summary>
        Private Sub RestoreAfterCompare()
            Visible = True
            Enabled = True
            MakeSaveButtonsAvailable(False)
            Call GetChannelsControl().VisualizzaCanale(GetChannelsControl().ChannelsNavigator.BindingSource.Position, False)
            StartThread()
        End Sub


        Private Sub DeviceEditor_Deactivate(ByVal e As Object, ByVal m As EventArgs)
            ' Acts only while the form is enabled, exactly two forms are open and CTSP_Running is
            ' set. Both flags are cleared before Close and put back if Close throws.
            If Not Enabled Then Exit Sub
            If Application.OpenForms.Count = 2 Then
                If CTSP_Running Then
                    Dim q As Boolean = NOREAD_DB
                    Try
                        CTSP_Running = False
                        NOREAD_DB = False
                        Close()
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        CTSP_Running = True
                        NOREAD_DB = q
                    End Try
                End If
            End If
        End Sub

        Private Sub AutomaticValidationIsEnabled_CheckedChanged(ByVal e As Object, ByVal m As EventArgs)
            Dim f As DateTime
            ' Exits when the flag already matches the checkbox, so setting the same value again
            ' does nothing. Only switching validation on registers the kernel ELF path through
            ' addAppInFileChangedDictionary.
            If EnableAutomaticValidation = AutomaticValidationIsEnabled.Checked Then Exit Sub
            EnableAutomaticValidation = AutomaticValidationIsEnabled.Checked
            If Not EnableAutomaticValidation Then Exit Sub
            Dim sFileELF_Kernel As String = GetELFName(f)
            addAppInFileChangedDictionary(sFileELF_Kernel, False, False, "", True, True)
        End Sub
#End Region

#Region "XVALUE"
#Region "ExcludeAddRangesWhenGeneratingX"

        Private Sub ExcludedPrefixes_TextChanged(ByVal e As Object, ByVal m As EventArgs) Handles ExcludedPrefixes.TextChanged
            ' Nothing is written until StartupModule.ApplicationReady. After that, row 0 of
            ' "ELFData" must exist, because the value is read and written there.
            If StartupModule.ApplicationReady Then
                If DeviceDataSet.Tables("ELFData").Columns.Contains("ExcludedPrefixes") = False Then
                    DeviceDataSet.Tables("ELFData").Columns.Add(AggiungiCampo("ExcludedPrefixes", 10, Nothing))
                    SetChangedflag(True)
                    MakeSaveButtonsAvailable(False)
                End If
                ' The row is written only when the text actually differs, so repeated identical
                ' events do not refresh the save buttons again.
                If Not CStr(DeviceDataSet.Tables("ELFData").Rows(0).Item("ExcludedPrefixes")) = ExcludedPrefixes.Text Then
                    DeviceDataSet.Tables("ELFData").Rows(0).Item("ExcludedPrefixes") = ExcludedPrefixes.Text
                    MakeSaveButtonsAvailable(False)
                End If
            End If
        End Sub

#End Region

#Region "UseThisSectionForGeneratingX"

        Private Sub IncludedAddressRanges_TextChanged(ByVal e As Object, ByVal m As EventArgs) Handles IncludedAddressRanges.TextChanged
            AddressRangeCheck()
        End Sub

        ''' <summary>Verify the validity of the textbox information 'IncludedAddressRanges'</summary>
        Public Sub AddressRangeCheck()
            ' Performs the same column-add and row-0 sync as ExcludedPrefixes before validating.
            ' The validation below runs even before the application is ready.
            If StartupModule.ApplicationReady Then
                If DeviceDataSet.Tables("ELFData").Columns.Contains("IncludedAddressRanges") = False Then
                    DeviceDataSet.Tables("ELFData").Columns.Add(AggiungiCampo("IncludedAddressRanges", 10, Nothing))
                    SetChangedflag(True)
                    MakeSaveButtonsAvailable(False)
                End If
                If Not CStr(DeviceDataSet.Tables("ELFData").Rows(0).Item("IncludedAddressRanges")) = IncludedAddressRanges.Text Then
                    DeviceDataSet.Tables("ELFData").Rows(0).Item("IncludedAddressRanges") = IncludedAddressRanges.Text
                    MakeSaveButtonsAvailable(False)
                End If
            End If

            ' ParseIncludedAddressRanges sets m by reference. Together with an empty result, m
            ' marks the text as invalid.
            Dim m As Boolean = False

            ' Red when the text parses to no ranges or the parser sets m, but only while the box
            ' is enabled. A disabled box always keeps the window colour.
            If (ParseIncludedAddressRanges(m).Count = 0 Or m) And IncludedAddressRanges.Enabled Then

                IncludedAddressRanges.BackColor = Color.Red
            Else
                IncludedAddressRanges.BackColor = SystemColors.Window
            End If

        End Sub

        Private Sub useIncludedAddresses_CheckedChanged(ByVal e As Object, ByVal m As EventArgs) Handles useIncludedAddresses.CheckedChanged
            If StartupModule.ApplicationReady Then
                If DeviceDataSet.Tables("ELFData").Columns.Contains("UseIncludedAddressRanges") = False Then
                    DeviceDataSet.Tables("ELFData").Columns.Add(AggiungiCampo("UseIncludedAddressRanges", 1, Nothing))
                    SetChangedflag(True)
                    MakeSaveButtonsAvailable(False)
                End If
                ' Converts the stored value with CBool and writes it only when it differs from the
                ' checkbox state.
                If Not CBool(DeviceDataSet.Tables("ELFData").Rows(0).Item("UseIncludedAddressRanges")) = useIncludedAddresses.Checked Then
                    DeviceDataSet.Tables("ELFData").Rows(0).Item("UseIncludedAddressRanges") = useIncludedAddresses.Checked
                    MakeSaveButtonsAvailable(False)
                End If
            End If
            ' The label and the range box follow the checkbox, and AddressRangeCheck then runs
            ' again so the colour matches the new enabled state.
            LABEL_V_ADDRESSRANGESINCLUDEDINVALIDATION.Enabled = useIncludedAddresses.Checked
            IncludedAddressRanges.Enabled = useIncludedAddresses.Checked
            AddressRangeCheck()
        End Sub

#End Region
#End Region

#Region "DEBUG"

        Private Sub TestButton_Click(ByVal e As Object, ByVal m As EventArgs) Handles TestButton.Click
            ' Shows the OS platform name in a message box.
            MessageBox.Show(Environment.OSVersion.Platform.ToString())
        End Sub

#Region "RemoveRowButton"
        Private Sub RemoveID_Click(ByVal e As Object, ByVal m As EventArgs) Handles RemoveID.Click
            If IDGrid.Rows.Count > 0 Then
                If IDGrid.SelectedRows.Count > 0 Then
                    ' The selected grid index is used as the table row index, so grid rows must
                    ' stay in the same order as the "CAN_Id_List" rows. The rebuild below keeps
                    ' them in that order.
                    Dim y As Integer = IDGrid.SelectedRows(0).Index

                    DeviceDataSet.Tables("CAN_Id_List").Rows.RemoveAt(y)
                    SetChangedflag(True)
                    ' The grid is cleared and rebuilt from the table, not edited in place.
                    ' Clearing raises RowsRemoved.
                    Me.IDGrid.Rows.Clear()

                    Dim i1 As Integer
                    Dim i2 As Integer
                    For Each row As DataRow In DeviceDataSet.Tables("CAN_Id_List").Rows
                        ' The ECU-bound application ID is divided by 8, and the Double result is
                        ' rounded into an Integer half-to-even. Examples: "0x100" gives 32 and is
                        ' shown as "32 (0x20)"; 260 / 8 = 32.5 gives 32.
                        i1 = ValTollerante_EsaDecSeparatori(row.Item("ToEcu_App_CAN_Id"), False) / 8
                        i2 = Me.IDGrid.Rows.Add(1)
                        Me.IDGrid.Rows(i2).Cells("APP_EFI_ID").Value = i1 & " (" & "0x" & Hex(i1) & ")"
                        Me.IDGrid.Rows(i2).Cells("APP_PC_ECU").Value = row.Item("ToEcu_App_CAN_Id")
                        Me.IDGrid.Rows(i2).Cells("APP_ECU_PC").Value = row.Item("App_CAN_Id")
                        Me.IDGrid.Rows(i2).Cells("KER_PC_ECU").Value = row.Item("ToEcu_Kernel_CAN_Id")
                        Me.IDGrid.Rows(i2).Cells("KER_ECU_PC").Value = row.Item("Kernel_CAN_Id")

                    Next
                    ' Set again after the rebuild, because the RowsRemoved event fired by Clear
                    ' saw an empty grid.
                    RemoveID.Enabled = IDGrid.Rows.Count > 0
                    MakeSaveButtonsAvailable(False)
                End If
            End If
        End Sub

        Private Sub IDGrid_RowsRemoved(ByVal e As Object, ByVal m As DataGridViewRowsRemovedEventArgs) Handles IDGrid.RowsRemoved
            ' Keeps the remove button disabled whenever the grid has no rows.
            RemoveID.Enabled = IDGrid.Rows.Count > 0
        End Sub
#End Region
#End Region

    End Class
End Namespace
