' Keeps the kernel CAN identifier settings of the device editor in step with the chosen kernel
' line and frame format, and refills the application and kernel bit-rate lists.
' ApplyKernelFrameFormat writes the new extended flag and the converted kernel ID boxes into the
' "CAN_Id" row of DeviceDataSet and through CanbaseECTIDEFI. It then calls CaricaDeviceSettings,
' reads the address from DeviceSettingsList(DeviceKey), and runs ValidateCanIDKernel, the limit
' check, formatting and RefreshBitRateLists before marking the data changed. Both
' RefreshBitRateLists and ValidateCanIDKernel read the extended flags from
' DeviceSettingsList(DeviceKey) rather than from the combo boxes.
Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the extension value from the last extended-ID check in ValidateCanIDKernel and keeps it
    ''' between calls.
    ''' </summary>
    Private KernelEcuIdExtension As Integer

    ''' <summary>
    ''' Applies the kernel frame-format choice. When it differs from the stored flag, the method
    ''' stores the new flag, converts both kernel ID boxes to the new format and writes them to
    ''' CanbaseECTIDEFI. It then refreshes the address box and re-runs the checks.
    ''' </summary>
    Public Sub ApplyKernelFrameFormat()
        ' Nothing happens until StartupModule.ApplicationReady is set, so selection changes made
        ' before then leave the dataset and boxes untouched.
        If StartupModule.ApplicationReady = False Then
            Exit Sub
        End If

        Dim IsCanExtendedKerFrame As Boolean = False
        Dim CanIDEsaEstesoPossibile_Int As Integer
        ' Only index 1 selects extended frames. Index 0, no selection (-1) or any other index all
        ' mean standard.
        If CANFRAMEFORMATLIST_KER.SelectedIndex >= 0 Then
            Select Case CANFRAMEFORMATLIST_KER.SelectedIndex
                Case 0
                    IsCanExtendedKerFrame = False
                Case 1
                    IsCanExtendedKerFrame = True
                Case Else
                    IsCanExtendedKerFrame = False
            End Select
        End If
        ' The conversion runs only when the choice differs from the flag stored in the dataset.
        ' Re-selecting the current format leaves the IDs, the dataset and the change markers as
        ' they are.
        If Not IsCanExtendedKerFrame = CBool(DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag")) Then
            Dim AskBaseCanId_ECU_Kernel_String As String, AskBaseCanId_ECU_Kernel_String_Splitted() As String
            Dim AskBaseCanId_ECU_Kernel_Int, AskBaseCanId_ECU_App_Int, AskBaseCanId_Kernel_Int, AskBaseCanId_Extended_Int As Integer
            Dim IsValid As Boolean
            If IsCanExtendedKerFrame Then
                AskBaseCanId_ECU_Kernel_String = "0x3FFFF"
                AskBaseCanId_ECU_Kernel_String_Splitted = New String() {}
                ' The parsed value 0x3FFFF is 262143, the largest extension ValidateCanIDKernel
                ' accepts, so every extension bit is set.
                AskBaseCanId_ECU_Kernel_Int = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((AskBaseCanId_ECU_Kernel_String), False))
                AskBaseCanId_ECU_App_Int = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToEcu_App.Text), False))

                DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = IsCanExtendedKerFrame
                ' Shifting by 11 puts the extension above the 11 low bits of the base ID: 0x3FFFF
                ' << 11 = 0x1FFFF800, giving a 29-bit identifier.
                AskBaseCanId_Extended_Int = AskBaseCanId_ECU_Kernel_Int << 11

                ' OR keeps the existing low bits. For example, "0x7E0" becomes 0x1FFFF800 Or 0x7E0
                ' = 0x1FFFFFE0, shown as "0x1FFFFFE0" because Hex gives uppercase digits without
                ' leading zeros.
                AskBaseCanId_Kernel_Int = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToEcu_Kernel.Text), False)) Or AskBaseCanId_Extended_Int
                CanIDBaseToEcu_Kernel.Text = "0x" & Hex(AskBaseCanId_Kernel_Int)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2) = CanIDBaseToEcu_Kernel.Text
                ' The receive box gets the same extension bits as the transmit box, so both kernel
                ' IDs share the extension.
                AskBaseCanId_Kernel_Int = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToPC_Kernel.Text), False)) Or AskBaseCanId_Extended_Int
                CanIDBaseToPC_Kernel.Text = "0x" & Hex(AskBaseCanId_Kernel_Int)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4) = CanIDBaseToPC_Kernel.Text
            Else
                DeviceDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = IsCanExtendedKerFrame
                ' Masking with &H7FF keeps only the 11-bit standard part, so "0x1FFFFFE0" goes
                ' back to 0x7E0. Any extension bits are dropped, not stored elsewhere.
                Dim AskBaseCanId_Standard_Int As Integer = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToEcu_Kernel.Text), False)) And &H7FF
                CanIDBaseToEcu_Kernel.Text = "0x" & Hex(AskBaseCanId_Standard_Int)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2) = CanIDBaseToEcu_Kernel.Text
                AskBaseCanId_Standard_Int = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToPC_Kernel.Text), False)) And &H7FF
                CanIDBaseToPC_Kernel.Text = "0x" & Hex(AskBaseCanId_Standard_Int)
                CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT4) = CanIDBaseToPC_Kernel.Text
            End If
            ' CaricaDeviceSettings runs after both boxes are written to the dataset and before
            ' DeviceSettingsList(DeviceKey) is read for the address box.
            CaricaDeviceSettings(IsValid)
            ' Shows the address in decimal and then in hex. Trim removes the leading space Str
            ' adds to positive numbers, giving e.g. "2016 (0x7E0)".
            CanAdrBox.Text = Trim(Str(DeviceSettingsList(DeviceKey).AskBaseCANId_Kernel_IDEFI)) & " (0x" & Hex(DeviceSettingsList(DeviceKey).AskBaseCANId_Kernel_IDEFI) & ")"

            ' Each ValidateCanIDKernel(True) call also ends with its own Formattazione call, in
            ' addition to the explicit ones below.
            ValidateCanIDKernel(True)
            ControlloEstremi_Kernel(True)
            Formattazione()
            ValidateCanIDKernel(True)
            ControlloEstremi_Kernel(True)
            Formattazione()
            ' Refreshing the lists re-applies the kernel ID tooltips for the new extended flag.
            RefreshBitRateLists()
            SetChangedflag(True)
            FixedInternalNameModified = True
            ' Table names pile up one per line in DataModification, so each format change appends
            ' "CAN_Id" again.
            DataModification &= vbCrLf & "CAN_Id"
            MakeSaveButtonsAvailable(False)
        End If
    End Sub
    Public Sub UpdateKernelCombo()
        Dim kerLine As String

        kerLine = SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)

        ' The combo is enabled only for CAN or ETHERNET kernel lines. Any other line, K-LINE
        ' included, disables it.
        KernelCombo.Enabled = (kerLine = "CAN") Or (kerLine = "ETHERNET")

        ' On K-LINE the combo is disabled, but index 0 is still moved to 1 in code. Other indices
        ' are kept.
        If kerLine = "K-LINE" Then
            If KernelCombo.SelectedIndex = 0 Then
                KernelCombo.SelectedIndex = 1
            End If
        End If
    End Sub
    Public Sub RefreshBitRateLists()

        ' Application line indices 0 and 2 both get the CAN bit-rate list, and index 1 gets the
        ' K-line rates. Any other index leaves the list and tooltips as they are.
        If LineApp.SelectedIndex = 0 Then
            Dim LISTP As New List(Of String)


            If Not SharedVars.MyRemotable32AgentInterfaceObj Is Nothing Then
                ' The agent's list replaces the empty one. If it comes back empty, Count - 1 is -1
                ' and the combo ends with no selection.
                LISTP = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList()
            Else
                ' These fallback rates are used only when SharedVars.MyRemotable32AgentInterfaceObj is Nothing.
                LISTP.Add("125")
                LISTP.Add("250")
                LISTP.Add("500")
                LISTP.Add("1000")
            End If

            BitRateApp.Items.Clear()
            BitRateApp.Items.AddRange(LISTP.ToArray)
            ' The last entry is selected, which is "1000" with the fallback list.
            BitRateApp.SelectedIndex = BitRateApp.Items.Count - 1

            ' The tooltips follow the stored App_Extended_CAN_Id_Flag, not the frame-format combo.
            If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag = True Then
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANEXTENDEDID", Nothing))
            Else
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANID", Nothing))
            End If
        ElseIf LineApp.SelectedIndex = 1 Then

            ' Items 0 to 3 are overwritten in place, so the list must already hold at least four
            ' entries. The selected index is not changed here.
            BitRateApp.Items(0) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K9600))
            BitRateApp.Items(1) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K19200))
            BitRateApp.Items(2) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K38400))
            BitRateApp.Items(3) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K57600))
            ' Only the fifth entry is removed, so a five-item CAN list (such as the fallback list
            ' plus one) ends with exactly the four K-line rates.
            If BitRateApp.Items.Count > 4 Then
                BitRateApp.Items.RemoveAt(4)
            End If

            ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "KLINEID", Nothing))
            ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "KLINEID", Nothing))
        ElseIf LineApp.SelectedIndex = 2 Then
            Dim LISTP As New List(Of String)


            If Not SharedVars.MyRemotable32AgentInterfaceObj Is Nothing Then
                LISTP = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList()
            Else
                LISTP.Add("125")
                LISTP.Add("250")
                LISTP.Add("500")
                LISTP.Add("1000")
            End If

            BitRateApp.Items.Clear()
            BitRateApp.Items.AddRange(LISTP.ToArray)
            BitRateApp.SelectedIndex = BitRateApp.Items.Count - 1

            If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag = True Then
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANEXTENDEDID", Nothing))
            Else
                ToolTip1.SetToolTip(CanIDBaseToEcu_App, GetLangItem("ToolTip", "TXAPPCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_App, GetLangItem("ToolTip", "RXAPPCANID", Nothing))
            End If
        Else

        End If

        ' The debug-utility colour is refreshed once after the application list and again after
        ' the kernel list.
        AggiornaColoreDebugUtilityBitRate()


        ' The kernel list follows the same rules as the application list above, keyed on LineKer
        ' and Kernel_Extended_CAN_Id_Flag.
        If LineKer.SelectedIndex = 0 Then
            Dim LISTP As New List(Of String)
            If Not SharedVars.MyRemotable32AgentInterfaceObj Is Nothing Then
                LISTP = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList()

            Else
                LISTP.Add("125")
                LISTP.Add("250")
                LISTP.Add("500")
                LISTP.Add("1000")
            End If
            BitRateKer.Items.Clear()
            BitRateKer.Items.AddRange(LISTP.ToArray)
            BitRateKer.SelectedIndex = BitRateKer.Items.Count - 1

            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag = True Then
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANEXTENDEDID", Nothing))
            Else
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANID", Nothing))
            End If
        ElseIf LineKer.SelectedIndex = 1 Then

            ' As with the application list, entries 0 to 3 must already exist and only the fifth
            ' entry is removed.
            BitRateKer.Items(0) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K9600))
            BitRateKer.Items(1) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K19200))
            BitRateKer.Items(2) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K38400))
            BitRateKer.Items(3) = Trim(Str(DorroLio.SharedConstants.K_BITRATE.K57600))
            If BitRateKer.Items.Count > 4 Then
                BitRateKer.Items.RemoveAt(4)
            End If

            ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "KLINEID", Nothing))
            ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "KLINEID", Nothing))
        ElseIf LineKer.SelectedIndex = 2 Then
            Dim LISTP As New List(Of String)
            If Not SharedVars.MyRemotable32AgentInterfaceObj Is Nothing Then
                LISTP = SharedVars.MyRemotable32AgentInterfaceObj.GetCANBitRateList()

            Else
                LISTP.Add("125")
                LISTP.Add("250")
                LISTP.Add("500")
                LISTP.Add("1000")
            End If
            BitRateKer.Items.Clear()
            BitRateKer.Items.AddRange(LISTP.ToArray)
            BitRateKer.SelectedIndex = BitRateKer.Items.Count - 1

            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag = True Then
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANEXTENDEDID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANEXTENDEDID", Nothing))
            Else
                ToolTip1.SetToolTip(CanIDBaseToEcu_Kernel, GetLangItem("ToolTip", "TXKERCANID", Nothing))
                ToolTip1.SetToolTip(CanIDBaseToPC_Kernel, GetLangItem("ToolTip", "RXKERCANID", Nothing))
            End If
        End If

        AggiornaColoreDebugUtilityBitRate()

    End Sub
    ''' <summary>
    ''' Checks the kernel transmit ID box for the current kernel line. A red background means the ID
    ''' is invalid or equal to the receive ID, and white means it is valid. Blue text means the
    ''' value changed from the stored one. Pass e as False to skip the trailing Formattazione call.
    ''' </summary>
    Public Sub ValidateCanIDKernel(Optional ByVal e As Boolean = True)
        Dim CanIDBaseToEcu_Kernel_BaseId_Int As Integer
        ' The outer choice comes from the kernel line stored in DeviceDataSet, not from LineKer.
        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
            Case "CAN", "ETHERNET"
                Dim CanIDBaseToEcu_Kernel_IdxByteOthers As Integer
                Dim CanIDEsaEstesoPossibile_Int As Integer
                Dim EsaString As String
                Dim IsVal As Boolean

                ' The comparison is numeric, so "0x7e0" and "2016" against a stored 0x7E0 both
                ' keep black text. Only a different value turns it blue.
                If CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2), False) <> CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToEcu_Kernel.Text), False) Then
                    CanIDBaseToEcu_Kernel.ForeColor = Drawing.Color.Blue
                Else
                    CanIDBaseToEcu_Kernel.ForeColor = Drawing.Color.Black
                End If

                EsaString = CanIDBaseToEcu_Kernel.Text
                IsVal = True
                If CalneZa.StringModule.ValidEsa0x(EsaString) Then
                    ' "0x" plus eight hex digits is ten characters, so any longer text is rejected
                    ' before CInt can overflow.
                    If Len(EsaString) > 10 Then
                        IsVal = False

                    Else
                        CanIDEsaEstesoPossibile_Int = CInt(CalneZa.StringModule.ValEsa(EsaString))
                        ' Zero and negative results are rejected, so "0x0" is invalid.
                        IsVal = CanIDEsaEstesoPossibile_Int > 0

                        If IsVal Then
                            CanIDBaseToEcu_Kernel_IdxByteOthers = 11
                            If DeviceSettingsList(DeviceKey).Kernel_Extended_CAN_Id_Flag Then
                                ' In extended mode the value is split into base and extension, and
                                ' the extension lands in the shared KernelEcuIdExtension field.
                                CalneZa.EvneZa.EstrapolaDatiDaIdEstesoSingolo(CanIDEsaEstesoPossibile_Int, CanIDBaseToEcu_Kernel_BaseId_Int, KernelEcuIdExtension)
                                ' 262143 is 0x3FFFF, the same extension ApplyKernelFrameFormat
                                ' sets when switching to extended.
                                IsVal = KernelEcuIdExtension <= 262143
                                CanIDBaseToEcu_Kernel_IdxByteOthers = 29
                            Else
                                CanIDBaseToEcu_Kernel_BaseId_Int = CanIDEsaEstesoPossibile_Int
                            End If

                            If IsVal Then

                                Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_Kernel(DeviceDataSet)
                                    Case "CAN"
                                        ' And binds tighter than Or, so extended IDs (29) pass
                                        ' without a base check, while standard IDs need a base of
                                        ' 0 to 65535.
                                        IsVal = ((CanIDBaseToEcu_Kernel_IdxByteOthers = 29)) Or CanIDBaseToEcu_Kernel_BaseId_Int >= 0 And CanIDBaseToEcu_Kernel_BaseId_Int <= 65535
                                    Case "ETHERNET"
                                        ' On ETHERNET the base must lie in 0..65535 even when the
                                        ' extended flag is set. Combined with the check above,
                                        ' that means 1..65535.
                                        IsVal = CanIDBaseToEcu_Kernel_BaseId_Int >= 0 And CanIDBaseToEcu_Kernel_BaseId_Int <= 65535

                                    Case "K-LINE"
                                        IsVal = (CanIDBaseToEcu_Kernel_BaseId_Int >= 0 And CanIDBaseToEcu_Kernel_BaseId_Int <= 255)

                                    Case Else
                                End Select

                            End If
                        End If
                    End If
                End If

                ' Matching is on trimmed, uppercased text, so "0x7e0" and " 0x7E0" clash, while
                ' "0x7E0" and "0x07E0" do not.
                If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                    CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.Red
                    CanIDBaseToPC_Kernel.BackColor = Drawing.Color.Red
                    IsVal = False
                End If

                ' Text that is not valid "0x" hex leaves IsVal True from its initial value, so
                ' this second ValidEsa0x test is what turns such text red.
                If CalneZa.StringModule.ValidEsa0x(CanIDBaseToEcu_Kernel.Text) And IsVal Then
                    Try
                        CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.White
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.Red
                    End Try


                Else
                    CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.Red

                End If
            Case "K-LINE"

                If CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2), False) <> CalneZa.StringModule.ValTollerante_EsaDecSeparatori((CanIDBaseToEcu_Kernel.Text), False) Then
                    CanIDBaseToEcu_Kernel.ForeColor = Drawing.Color.Blue
                Else
                    CanIDBaseToEcu_Kernel.ForeColor = Drawing.Color.Black
                End If
                Dim EsaString As String
                Dim IsVal As Boolean
                EsaString = CanIDBaseToEcu_Kernel.Text
                IsVal = True
                If CalneZa.StringModule.ValidEsa0x(EsaString) Then
                    ' Four characters allow "0x" plus at most two hex digits.
                    If Len(EsaString) > 4 Then
                        IsVal = False

                    Else
                        Dim CanIDBaseToEcu_AppK As Integer
                        CanIDBaseToEcu_AppK = CInt(CalneZa.StringModule.ValEsa(EsaString))
                        ' The K-line ID must be 1 to 255: "0xFF" passes, while "0x00" fails.
                        IsVal = (CanIDBaseToEcu_AppK > 0 And CanIDBaseToEcu_AppK <= 255)
                    End If
                Else
                    IsVal = False
                End If

                If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                    CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.Red
                    CanIDBaseToPC_Kernel.BackColor = Drawing.Color.Red
                    IsVal = False
                End If

                If CalneZa.StringModule.ValidEsa0x(CanIDBaseToEcu_Kernel.Text) And IsVal Then
                    CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.White

                Else
                    CanIDBaseToEcu_Kernel.BackColor = Drawing.Color.Red

                End If
        End Select

        ' Callers passing False skip the formatting step here.
        If e Then Formattazione()

    End Sub

End Class
End Namespace
