' Keeps the project's Channels table in step with the ECU and with the current table layout, and
' reads single channel values from the ECU for the form returned by rduQClBtri.
' RefreshChannelByteSizes, GetChannelDesignedSize and ReadChannelValue start communication,
' resolve the static table start address and then a channel's real address and designed size
' through ECTCommObj, and stop communication again. UpgradeChannelsSchema adds, removes and
' re-defaults columns. AssignMissingTabAddresses then passes every row through ValidateChannelRow,
' which calls FixLoggerByteCount, ApplyChannelDefaultFormat and UpdateChannelMinMax in that order.
' Row edits raise IsChanged and append to ChangeLog, and schema edits raise SchemaChanged and
' append to SchemaChangeLog. The batch methods commit once, with AcceptChanges between
' F5X0hqS8bd(True) and yClWGi7pyA.
Namespace EcuChannelConfig
Module ChannelTableHelper

    ''' <summary>
    ''' Compares each Channels row with the sizes the ECU reports for the same static table index
    ''' and rewrites NByte and NByteSingleValue where they differ. The row's position i, not its
    ''' TabAdr, is passed as StaticTableIndex, so the row order must match the ECU static table.
    ''' Every row, reachable or not, still has its range recomputed by UpdateChannelMinMax.
    ''' Communication is stopped in the Finally block, so an exception inside the loop still closes
    ''' it.
    ''' </summary>
    Public Sub RefreshChannelByteSizes()
        ' One CtrlWinClass serves all rows. On each pass the device, the address type and the
        ' index are set again before the lookup, so no row depends on what the previous lookup
        ' left in it.
        Dim StandardAddressObj As New TalvaLor.CtrlWinClass
        Dim CurAddress As CalneZa.AddressS
        Dim HasLoggerColumn As Boolean
        ' Once set, this flag stays set for the rest of the loop. It decides whether the table is
        ' committed after the loop. It is also passed by reference to FixLoggerByteCount, which
        ' sets it when it changes LoggerNBytes.
        Dim CanaleDeviSegnato As Boolean
        Dim i As Integer

        ' Communication starts before the Try block and is paired with the StopCommunication in
        ' Finally. If StartCommunication itself throws, the Finally block is not entered.
        DeviceControl.DeviceCommands.StartCommunication()
        Try

        ' The device's stored start address is initialized before the start address is requested.
        ' GetChannelDesignedSize and the non-ELF path of ReadChannelValue make the same Initialize
        ' call before they resolve addresses.
        ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).StaticTableStartAddress.Initialize()

        CurAddress = New CalneZa.AddressS
        CurAddress = ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(ApplicationHost.CalibrationSession.OnLineMode, ProjectSession.AppDataContainer.DeviceName, False)
        ' When the start address does not resolve, a message (code 999, OK only, with the device
        ' name as its parameter) is shown and no row is touched. The Finally block still stops
        ' communication.
        If Not CurAddress.IsOK() Then
            abyiUSQMbqu39lb9tj.IdGenerator.tL68pbkutR(MessageCaptions.ExportMessages.mfGLOlB3o5, MessageCaptions.ExportMessages.p1lLpD5nbr, Constants.ExportOptions.lB34hilJn2, MsgBoxStyle.OkOnly, 999, New String() {ProjectSession.AppDataContainer.DeviceName})
        Else
            ' LoggerNBytes is one of the columns UpgradeChannelsSchema adds when it is missing.
            ' FixLoggerByteCount reads it with CInt, so it is called below only when the column
            ' exists.
            HasLoggerColumn = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("LoggerNBytes")
            CanaleDeviSegnato = False
            For i = 0 To ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows.Count - 1
                Dim CurRow As DataRow = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows(i)
                StandardAddressObj.DbMisBasePuro_set(ProjectSession.AppDataContainer.DeviceName)
                StandardAddressObj.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTableAddress
                StandardAddressObj.VarAddressAndSize.VarSource.StaticTableIndex = i
                ' The lookup writes the real address and designed size into StandardAddressObj.
                ' Success is judged afterwards by FullAddressProperty(OnLineMode).IsOK() rather
                ' than by a return value.
                ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(ApplicationHost.CalibrationSession.OnLineMode, StandardAddressObj)

                ' A row whose address does not resolve keeps its byte counts and logger byte
                ' count. It still reaches UpdateChannelMinMax below.
                If StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).IsOK() Then
                    ' Example: a row stored with NByte 6 whose ECU designed size is 4 gets NByte
                    ' 4, and the table is marked for commit.
                    If Not CInt(CurRow("NByte")) = StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode) Then
                        'Exageration for planning a future possible protocol change.
                        CanaleDeviSegnato = True
                        CurRow("NByte") = StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
                    End If
                    ' NByteSingleValue follows the ECU size only for the widths 1, 2, 4 and 8, and
                    ' any other width, such as 3 or 16, gives 1. Examples: size 4 with Type 0
                    ' gives 4, size 4 with Type 1024 gives 1, and size 16 gives 1.
                    Select Case StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
                        Case 1, 2, 4, 8
                            Dim GotNBsv As Integer

                            ' The test compares the whole Type value, so only a Type of exactly
                            ' 1024 takes the 1-byte branch. Type 1025 has the same conversion code
                            ' but takes the size branch.
                            If Not CInt(CurRow("Type")) = 1024 Then
                                GotNBsv = StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
                            Else
                                GotNBsv = 1
                            End If
                            If Not CInt(CurRow("NByteSingleValue")) = GotNBsv Then
                                'Exageration for planning a future possible protocol change.
                                CanaleDeviSegnato = True
                                CurRow("NByteSingleValue") = GotNBsv
                            End If
                        Case Else
                            If Not CInt(CurRow("NByteSingleValue")) = 1 Then
                                'Exageration for planning a future possible protocol change.
                                CanaleDeviSegnato = True
                                CurRow("NByteSingleValue") = 1
                            End If
                    End Select

                    ' This call comes after NByteSingleValue has been settled, because
                    ' FixLoggerByteCount derives LoggerNBytes from that value.
                    If HasLoggerColumn Then
                        FixLoggerByteCount(CurRow, CanaleDeviSegnato)
                    End If
                End If

                ' The current device's ELF flag controls how MinGraph and MaxGraph are bounded.
                ' Changed is not passed, so range edits made here do not trigger the commit below.
                ' They stay pending unless a size also changed.
                UpdateChannelMinMax(ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).ElfOriented, CurRow, ProjectSession.AppDataContainer.ISDLBDARvQ)
            Next

            ' The commit runs only when a byte count changed. AcceptChanges then makes the
            ' corrected values the rows' original values.
            If CanaleDeviSegnato Then
                ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
                ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
                ChangeTracker.CalibrationSession.yClWGi7pyA()
            End If

        End If
        Finally
            DeviceControl.DeviceCommands.StopCommunication()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ECU's designed size in bytes for one static table index. It follows the
    ''' start-address and lookup steps of RefreshChannelByteSizes, but for a single index and
    ''' without touching any row.
    ''' </summary>
    Public Function GetChannelDesignedSize(ByVal ChannelTableIndex As Integer) As Integer
        ' GotSize stays -1 unless both the start address and the channel address resolve, so -1 is
        ' the result for any failed lookup.
        Dim GotSize As Integer = -1
        Dim StandardAddressObj As New TalvaLor.CtrlWinClass
        Dim CurAddress As CalneZa.AddressS

        DeviceControl.DeviceCommands.StartCommunication()

        ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).StaticTableStartAddress.Initialize()

        CurAddress = New CalneZa.AddressS
        CurAddress = ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(ApplicationHost.CalibrationSession.OnLineMode, ProjectSession.AppDataContainer.DeviceName, False)
        If CurAddress.IsOK() Then
            StandardAddressObj.DbMisBasePuro_set(ProjectSession.AppDataContainer.DeviceName)
            StandardAddressObj.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTableAddress
            StandardAddressObj.VarAddressAndSize.VarSource.StaticTableIndex = ChannelTableIndex
            ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(ApplicationHost.CalibrationSession.OnLineMode, StandardAddressObj)
            If StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).IsOK() Then
                GotSize = StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
            End If

        End If

        DeviceControl.DeviceCommands.StopCommunication()

        GetChannelDesignedSize = GotSize
    End Function

    ''' <summary>
    ''' Reads one channel from the ECU using the values typed into the form returned by rduQClBtri.
    ''' It writes the address, the ECU byte count and the converted value back into the form's text
    ''' boxes, and any input that cannot be resolved shows "#" in those three boxes. In ELF-oriented
    ''' projects a typed address and size take priority. Otherwise the address comes from the static
    ''' table index alone.
    ''' </summary>
    Public Sub ReadChannelValue()
        Dim StandardAddressObj As New TalvaLor.CtrlWinClass
        Dim ValoreSingoloFiscoECU_Num As ULong = 0
        Dim NewIngValue As Double = 0
        Dim ValoreSingoloStringa As String
        Dim CurAddress As CalneZa.AddressS
        Dim BytesSentFromECU As Byte()
        Dim BytesSentFromECU_LastIndex As Integer
        Dim ValoreSingoloNumericoIngByInput As Boolean

        DeviceControl.DeviceCommands.StartCommunication()

        StandardAddressObj.DbMisBasePuro_set(ProjectSession.AppDataContainer.DeviceName)
        ' DtbELFVarType is 3 for the float option, 2 for signed and 1 otherwise. Float wins when
        ' both boxes are checked, and a value of 3 later selects the float decoding path.
        If ApplicationHost.CalibrationSession.rduQClBtri().float.Checked Then
            StandardAddressObj.DtbELFVarType = 3
        ElseIf ApplicationHost.CalibrationSession.rduQClBtri().signed.Checked Then
            StandardAddressObj.DtbELFVarType = 2
        Else
            StandardAddressObj.DtbELFVarType = 1
        End If
        StandardAddressObj.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTableAddress
        ' Empty or non-numeric text in CanDatiStIndex cannot be converted, so nothing is read.
        If Not IsNumeric(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiStIndex.Text) Then
            ApplicationHost.CalibrationSession.rduQClBtri().Indirizzo.Text = "#"
            ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = "#"
            ApplicationHost.CalibrationSession.rduQClBtri().CanDatiNByteECU.Text = "#"
            ' Communication was already started above, so this early exit has to stop it itself.
            DeviceControl.DeviceCommands.StopCommunication()
            Exit Sub
        End If
        ' IsNumeric also accepts text such as "2.5". CInt rounds that to the nearest integer, with
        ' halves going to the even one, so "2.5" gives index 2 and "3.5" gives 4.
        StandardAddressObj.VarAddressAndSize.VarSource.StaticTableIndex = CInt(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiStIndex.Text)

        If ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).ElfOriented Then
            ' A blank address box re-initializes the source instead of taking an address from the
            ' form. The IsOK check further down then decides whether anything is read.
            If Trim(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiAddress.Text) = "" Then
                StandardAddressObj.VarAddressAndSize.VarSource.initialize()
            Else
                ' The address text is parsed by ValEsa, while CanDatiNByte is read with Val, so
                ' blank or non-numeric size text gives 0. The custom size is set equal to the
                ' designed size.
                StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).SetAddress(CalneZa.StringModule.ValEsa(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiAddress.Text))
                StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode) = CInt(Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiNByte.Text))
                StandardAddressObj.VarAddressAndSize.VarSource.CustomSize(ApplicationHost.CalibrationSession.OnLineMode) = StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
            End If

            CurAddress = New CalneZa.AddressS
            ' Even with a typed address, the static table start address must resolve. If it does
            ' not, the source is re-initialized.
            CurAddress = ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(ApplicationHost.CalibrationSession.OnLineMode, ProjectSession.AppDataContainer.DeviceName, False)
            If Not CurAddress.IsOK() Then
                StandardAddressObj.VarAddressAndSize.VarSource.initialize()
            End If
        Else
            ' In this branch the address and size come only from the static table index. No
            ' start-address query is made here, unlike in RefreshChannelByteSizes.
            ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).StaticTableStartAddress.Initialize()

            ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(ApplicationHost.CalibrationSession.OnLineMode, StandardAddressObj)
        End If

        If Not StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).IsOK() Then
            ApplicationHost.CalibrationSession.rduQClBtri().Indirizzo.Text = "#"
            ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = "#"
            ApplicationHost.CalibrationSession.rduQClBtri().CanDatiNByteECU.Text = "#"
        Else
            ' The address is shown with an "0x" prefix through FixedSizeHex. The byte count shown
            ' is the designed size just resolved, not the size typed in the form.
            ApplicationHost.CalibrationSession.rduQClBtri().Indirizzo.Text = "0x" & CalneZa.StringModule.FixedSizeHex(StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).ReadOnlyAddressValue())
            ApplicationHost.CalibrationSession.rduQClBtri().CanDatiNByteECU.Text = CStr(StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode))

            ' The buffer starts as an empty array. It goes to SCO_ReadDataCAN together with the
            ' raw-number and last-index variables. The decoding below reads the byte array for
            ' text output and the ULong for numeric scaling.
            ReDim BytesSentFromECU(-1)

            ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.SCO_ReadDataCAN(ApplicationHost.CalibrationSession.OnLineMode, ProjectSession.AppDataContainer.DeviceName, StandardAddressObj.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationHost.CalibrationSession.OnLineMode).ReadOnlyAddressValue(), StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), BytesSentFromECU_LastIndex, ValoreSingoloFiscoECU_Num, BytesSentFromECU)

            ' The selected node's Tag is a conversion code, and multiplying it by 256 puts it on
            ' the same scale as the high byte of a row's Type. Tag 5 gives 1280, 2 gives 512, 3
            ' gives 768 and 4 gives 1024. Any other tag, including 0 and 1, falls to numeric
            ' scaling.
            Select Case CInt(ApplicationHost.CalibrationSession.rduQClBtri().SelConvType.SelectedNode.Tag) * 256
                Case 1280
                    ' Code 1280 builds hex text with the device's LSBMSB flag, while 512, 768 and
                    ' 1024 pass False. Codes 768 and 1024 then turn that hex text into
                    ' BIN_FROM_HEX or STRING_FROM_HEX output.
                    ValoreSingoloStringa = CalneZa.StringModule.FromOneBasedByteArrayToHexString(StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).LSBMSB, BytesSentFromECU)
                    ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = "0x" & ValoreSingoloStringa
                Case 512
                    ValoreSingoloStringa = CalneZa.StringModule.FromOneBasedByteArrayToHexString(StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), False, BytesSentFromECU)
                    ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = "0x" & ValoreSingoloStringa
                Case 768
                    ValoreSingoloStringa = CalneZa.StringModule.FromOneBasedByteArrayToHexString(StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), False, BytesSentFromECU)
                    ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = CalneZa.StringModule.BIN_FROM_HEX(ValoreSingoloStringa)
                Case 1024
                    ValoreSingoloStringa = CalneZa.StringModule.FromOneBasedByteArrayToHexString(StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), False, BytesSentFromECU)
                    ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = CalneZa.StringModule.STRING_FROM_HEX(ValoreSingoloStringa, StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode))
                Case Else
                    ' When the float option was chosen, only designed sizes 4 and 8 are decoded as
                    ' floating point. Any other size gives 0 before scaling.
                    If StandardAddressObj.DtbELFVarType = 3 Then
                        Dim flTempo As Double

                        Select Case StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode)
                            Case 4, 8
                                flTempo = ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.GeneralReadFloatDataFromBuffer(BytesSentFromECU, StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).LSBMSB, ValoreSingoloNumericoIngByInput)
                            Case Else
                                flTempo = 0
                        End Select

                        ' The decoded value is narrowed to Single by CSng before scaling. G1, O1,
                        ' G2 and O2 are read with Val, so empty boxes count as 0.
                        flTempo = CalneZa.EvneZa.IngOrigToScaledIng_X_Single(CSng(flTempo), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiG1.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiO1.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiG2.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiO2.Text))
                        ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = CalneZa.StringModule.VB6_Formatxx(flTempo, ApplicationHost.CalibrationSession.rduQClBtri().CanDatiFormato.Text)
                    Else
                        ' The last argument is True only for Tag 1, that is conversion code 256.
                        ' UpdateChannelMinMax also treats code 256 as signed when it computes a
                        ' channel's range.
                        NewIngValue = CalneZa.EvneZa.Bintoing_X(ValoreSingoloFiscoECU_Num, Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiG1.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiO1.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiG2.Text), Val(ApplicationHost.CalibrationSession.rduQClBtri().CanDatiO2.Text), StandardAddressObj.VarAddressAndSize.VarSource.VariableDesignedSize(ApplicationHost.CalibrationSession.OnLineMode), CInt(ApplicationHost.CalibrationSession.rduQClBtri().SelConvType.SelectedNode.Tag) * 256 = 256)
                        ApplicationHost.CalibrationSession.rduQClBtri().CanDatiDato.Text = CalneZa.StringModule.VB6_Formatxx(NewIngValue, ApplicationHost.CalibrationSession.rduQClBtri().CanDatiFormato.Text)
                    End If
            End Select
        End If

        DeviceControl.DeviceCommands.StopCommunication()
    End Sub

    ''' <summary>
    ''' Maps the scaling values 5, 10, 20, 40, 80, 160, 320 and 640 to the codes 0 to 7, each value
    ''' being 5 times 2 to the power of its code, and any other value gives -1. CInt rounds first,
    ''' with halves going to the even integer, so 10.4 gives code 1, while 4.5 rounds to 4 and gives
    ''' -1. ScaleValue is passed ByRef but is only read.
    ''' </summary>
    Public Function ScalingValueToCode(ByRef ScaleValue As Single) As Short
        Select Case CInt(ScaleValue)
            Case 5
                ScalingValueToCode = 0
            Case 10
                ScalingValueToCode = 1
            Case 20
                ScalingValueToCode = 2
            Case 40
                ScalingValueToCode = 3
            Case 80
                ScalingValueToCode = 4
            Case 160
                ScalingValueToCode = 5
            Case 320
                ScalingValueToCode = 6
            Case 640
                ScalingValueToCode = 7
            Case Else
                ScalingValueToCode = -1
        End Select
    End Function

    ''' <summary>
    ''' Reverses ScalingValueToCode for the codes 0 to 7, so code 3 gives 40. A code outside that
    ''' range assigns nothing, so the function returns the Short default 0, not -1.
    ''' </summary>
    Public Function ScalingCodeToValue(ByRef ScaleCode As Short) As Short
        Select Case ScaleCode
            Case 0
                ScalingCodeToValue = 5
            Case 1
                ScalingCodeToValue = 10
            Case 2
                ScalingCodeToValue = 20
            Case 3
                ScalingCodeToValue = 40
            Case 4
                ScalingCodeToValue = 80
            Case 5
                ScalingCodeToValue = 160
            Case 6
                ScalingCodeToValue = 320
            Case 7
                ScalingCodeToValue = 640
        End Select
    End Function

    ''' <summary>
    ''' Brings the Channels table up to the current layout. It adds or removes per-language columns,
    ''' adds columns introduced by later project versions, and normalises column default values.
    ''' Schema changes set SchemaChanged and append a line to SchemaChangeLog. Everything is committed once
    ''' at the end.
    ''' </summary>
    Public Sub UpgradeChannelsSchema()
        Dim ColIndex As Integer
        Dim Lang As Integer
        Dim FieldName As String
        Dim Found As Boolean
        Dim UpgradeDone As Boolean = False
        Dim CheckVersion As CalneZa.VersionModule.MyVersion
        Dim PrevFieldName As String

        ' For every language up to LastLanguageIndex, both a VarNameL and a DescL column must
        ' exist. A new column for language n above 0 is filled from language n-1 of the same row,
        ' so adding languages 2 and 3 in one run copies 1 into 2 and then 2 into 3. A new language
        ' 0 column starts empty.
        For Lang = 0 To ApplicationHost.CalibrationSession.LastLanguageIndex
            ' Str puts a leading space before positive numbers, so Str(3) gives " 3" and Trim is
            ' needed to form "VarNameL3".
            FieldName = "VarNameL" & Trim(Str(Lang))
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains(FieldName) Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo(FieldName, 10, Nothing))
                If Lang > 0 Then
                    PrevFieldName = "VarNameL" & Trim(Str(Lang - 1))
                    For Each CurRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
                        CurRow(FieldName) = CurRow(PrevFieldName)
                        UpgradeDone = True
                    Next
                End If
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field " & FieldName
            End If

            FieldName = "DescL" & Trim(Str(Lang))
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains(FieldName) Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo(FieldName, 10, Nothing))
                If Lang > 0 Then
                    PrevFieldName = "DescL" & Trim(Str(Lang - 1))
                    For Each CurRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
                        CurRow(FieldName) = CurRow(PrevFieldName)
                        UpgradeDone = True
                    Next
                End If
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field " & FieldName
            End If
        Next

        ' Language columns above LastLanguageIndex, up to index 10, are dropped together with their text.
        For Lang = ApplicationHost.CalibrationSession.LastLanguageIndex + 1 To 10
            FieldName = "VarNameL" & Trim(Str(Lang))
            If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains(FieldName) Then
                Found = False
                ' The column is found again by a 1-based scan only to get its position. After Exit
                ' For, ColIndex - 1 is the zero-based index that RemoveAt needs.
                For ColIndex = 1 To ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Count
                    If FieldName = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns(ColIndex - 1).ColumnName Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found Then
                    ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.RemoveAt(ColIndex - 1)
                    UpgradeDone = True
                    ChangeTracker.CalibrationSession.SchemaChanged = True
                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels remove field " & FieldName
                End If
            End If

            FieldName = "DescL" & Trim(Str(Lang))
            If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains(FieldName) Then
                Found = False
                For ColIndex = 1 To ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Count
                    If FieldName = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns(ColIndex - 1).ColumnName Then
                        Found = True
                        Exit For
                    End If
                Next
                If Found Then
                    ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.RemoveAt(ColIndex - 1)
                    UpgradeDone = True
                    ChangeTracker.CalibrationSession.SchemaChanged = True
                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels remove field " & FieldName
                End If
            End If
        Next

        ' The Oscilloscope column follows the TabOscilloscope table. When that table exists, the
        ' column is added with default False, or its default is set back to False if it is null or
        ' True. When the table is absent, the column is dropped.
        If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables.Contains("TabOscilloscope") Then
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Oscilloscope") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Oscilloscope", 1, False))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Oscilloscope"
            Else
                If IsDBNull(ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Oscilloscope").DefaultValue) OrElse CBool(ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Oscilloscope").DefaultValue) Then
                    ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Oscilloscope").DefaultValue = False
                    UpgradeDone = True
                    ChangeTracker.CalibrationSession.SchemaChanged = True
                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels field default value Oscilloscope"
                End If
            End If
        Else
            If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Oscilloscope") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Remove("Oscilloscope")
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels remove field Oscilloscope"
            End If
        End If

        ' Each version block compares DpgLAho8Jh with a fixed version through
        ' VersioneMinore_COMPLETA, joined by Or to Not xeOLbmLoQ9, so the block also runs whenever
        ' that flag is False. Or does not short-circuit, so the version call is always evaluated.
        CheckVersion.Major = 4
        CheckVersion.Minor = 11
        CheckVersion.Build = 11
        CheckVersion.Revision = 0
        If CalneZa.VersionModule.VersioneMinore_COMPLETA(ProjectSession.AppDataContainer.DpgLAho8Jh, CheckVersion) Or Not ProjectSession.AppDataContainer.xeOLbmLoQ9 Then
            ' An existing Exportable column has its default set to True when the default is null
            ' or False, so rows added later start exportable.
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Exportable") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Exportable"
            Else
                If IsDBNull(ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Exportable").DefaultValue) OrElse Not CBool(ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Exportable").DefaultValue) Then
                    ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns("Exportable").DefaultValue = True
                    UpgradeDone = True
                    ChangeTracker.CalibrationSession.SchemaChanged = True
                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels field default value Exportable"
                End If
            End If
            ' The columns below are added only when missing, and existing ones are left as they
            ' are. LoggerNBytes and NByteSingleValue must exist before ValidateChannelRow and
            ' FixLoggerByteCount read them with CInt.
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("LoggerMaxPer") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("LoggerMaxPer", 7, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field LoggerMaxPer"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("LoggerNBytes") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("LoggerNBytes", 3, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field LoggerNBytes"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Logger") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Logger", 1, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Logger"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Signed") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Signed"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("NByteSingleValue") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field NByteSingleValue"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Channel_ScalingID") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Channel_ScalingID", 10, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Channel_ScalingID"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Min") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Min", 7, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Min"
            End If
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Max") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Max", 7, Nothing))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Max"
            End If

            ' Every column then gets a fixed default by type. FactoryName, Unit and other string
            ' columns get "", Format gets "0.###" and other non-Boolean types get 0. Boolean
            ' columns are changed only when their default is null, so the True default given to
            ' Exportable above is kept.
            For Each CurColumn As DataColumn In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns
                ' DataType.ToString gives the full type name, such as "System.String", which is
                ' why the cases are written with the namespace.
                Select Case CurColumn.DataType.ToString()
                    Case "System.String"
                        Select Case CurColumn.ColumnName
                            Case "FactoryName"
                                If IsDBNull(CurColumn.DefaultValue) Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                ElseIf CStr(CurColumn.DefaultValue) <> "" Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                End If
                            Case "Format"
                                If IsDBNull(CurColumn.DefaultValue) Then
                                    CurColumn.DefaultValue = "0.###"
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                ElseIf CStr(CurColumn.DefaultValue) <> "0.###" Then
                                    CurColumn.DefaultValue = "0.###"
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                End If
                            Case "Unit"
                                If IsDBNull(CurColumn.DefaultValue) Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                ElseIf CStr(CurColumn.DefaultValue) <> "" Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                End If
                            Case Else
                                If IsDBNull(CurColumn.DefaultValue) Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                ElseIf CStr(CurColumn.DefaultValue) <> "" Then
                                    CurColumn.DefaultValue = ""
                                    UpgradeDone = True
                                    ChangeTracker.CalibrationSession.SchemaChanged = True
                                    ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                                End If
                        End Select
                    Case "System.Boolean"
                        If IsDBNull(CurColumn.DefaultValue) Then
                            CurColumn.DefaultValue = False
                            UpgradeDone = True
                            ChangeTracker.CalibrationSession.SchemaChanged = True
                            ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                        End If
                    Case Else
                        If IsDBNull(CurColumn.DefaultValue) Then
                            CurColumn.DefaultValue = 0
                            UpgradeDone = True
                            ChangeTracker.CalibrationSession.SchemaChanged = True
                            ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                        ElseIf Not CDbl(CurColumn.DefaultValue) = 0 Then
                            CurColumn.DefaultValue = 0
                            UpgradeDone = True
                            ChangeTracker.CalibrationSession.SchemaChanged = True
                            ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels changed default value for field " & CurColumn.ColumnName
                        End If
                End Select
            Next
        End If

        CheckVersion.Major = 4
        CheckVersion.Minor = 11
        CheckVersion.Build = 12
        CheckVersion.Revision = 0
        ' This block uses VersioneMinoreOUguale_COMPLETA with 4.11.12, while the three other
        ' version blocks use VersioneMinore_COMPLETA.
        If CalneZa.VersionModule.VersioneMinoreOUguale_COMPLETA(ProjectSession.AppDataContainer.DpgLAho8Jh, CheckVersion) Or Not ProjectSession.AppDataContainer.xeOLbmLoQ9 Then
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("IsArray") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field IsArray"
                ' IsArray is derived from FactoryName for the existing rows, so "Speed[3]" gives
                ' True and "Speed" gives False. Rows added later take the column default True.
                For Each CurRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
                    Dim RowFactoryName As String = CStr(CurRow("FactoryName"))
                    CurRow("IsArray") = RowFactoryName.EndsWith("]")
                Next
            End If
            ' UseMaxSize is filled after IsArray because its fill reads IsArray. Example: an array
            ' row with Type 1030 gives ((1030 \ 256) And 255) * 256 = 1024, so it gets True. Array
            ' rows with other codes get False, and so does every non-array row.
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("UseMaxSize") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field UseMaxSize"
                For Each CurRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
                    If CBool(CurRow("IsArray")) Then
                        Select Case ((CInt(CurRow("Type")) \ 256) And 255) * 256
                            Case 1024
                                CurRow("UseMaxSize") = True
                            Case Else
                                CurRow("UseMaxSize") = False
                        End Select
                    Else
                        CurRow("UseMaxSize") = False
                    End If
                Next
            End If
        End If

        CheckVersion.Major = 4
        CheckVersion.Minor = 11
        CheckVersion.Build = 15
        CheckVersion.Revision = 0
        If CalneZa.VersionModule.VersioneMinore_COMPLETA(ProjectSession.AppDataContainer.DpgLAho8Jh, CheckVersion) Or Not ProjectSession.AppDataContainer.xeOLbmLoQ9 Then
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("Open") Then
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field Open"
            End If
        End If

        CheckVersion.Major = 4
        CheckVersion.Minor = 12
        CheckVersion.Build = 134
        CheckVersion.Revision = 0
        If CalneZa.VersionModule.VersioneMinore_COMPLETA(ProjectSession.AppDataContainer.DpgLAho8Jh, CheckVersion) Or Not ProjectSession.AppDataContainer.xeOLbmLoQ9 Then
            If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("ELFVarType") Then
                ' ELFVarType is added with a default of 0 cast to ELFVarTypeS. ApplyDefaultFormats
                ' and UpdateChannelMinMax treat 0 as "no ELF type" and fall back to Signed or skip
                ' their work.
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, CType(0, CalneZa.CommonModuleAC.ELFVarTypeS)))
                UpgradeDone = True
                ChangeTracker.CalibrationSession.SchemaChanged = True
                ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field ELFVarType"
            End If
        End If

        ' A single commit covers every schema step above, so cells filled during the upgrade
        ' become part of the rows' original values.
        If UpgradeDone Then
            ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
            ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
            ChangeTracker.CalibrationSession.yClWGi7pyA()
        End If
    End Sub

    Public Sub ValidateVirtualChannels()
        ' A data set without a VirtualChannels table is left untouched.
        If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables.Contains("VirtualChannels") Then Exit Sub

        Dim UpgradeDone As Boolean = False

        If UpgradeDone Then
            ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
            ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
            ChangeTracker.CalibrationSession.yClWGi7pyA()
        End If
    End Sub

    ''' <summary>
    ''' Builds a row for Table, fills it, appends it and returns its index. Each column first gets
    ''' "" if it holds strings and 0 otherwise, so no DBNull is left. The table name then picks the
    ''' fields: VirtualChannels, Channels, or any other table, which is filled as a calibration row
    ''' with scaling, breakpoint and range columns. Columns written without a Columns.Contains test
    ''' must exist, since the DataRow indexer throws for an unknown name.
    ''' </summary>
    Public Function AddChannelRow(ByVal Table As DataTable, Optional ByVal Name As String = "", Optional ByVal Address As String = "", Optional ByVal VarName As String = "", Optional ByVal Description As String = "", Optional ByVal FormatText As String = "", Optional ByVal NByteSingleValue As Integer = 1, Optional ByVal NByte As Integer = 1, Optional ByVal ScalingID As String = "", Optional ByVal Unit As String = "", Optional ByVal ChannelType As Integer = 0, Optional ByVal DefaultValue As Double = 0, Optional ByVal ASAPName As String = "", Optional ByVal LoggerMaxPer As Integer = 0, Optional ByVal LoggerNBytes As Integer = 1, Optional ByVal Logger As Boolean = False, Optional ByVal ElfVarType As Byte = 0, Optional ByVal Exportable As Boolean = True, Optional ByVal VarFormat As String = "", Optional ByVal IsArray As Boolean = False, Optional ByVal UseMaxSize As Boolean = False, Optional ByVal IsOpen As Boolean = False, Optional ByVal Oscilloscope As Boolean = False) As Integer
        Dim NewRow As DataRow = Table.NewRow()
        Dim CurColumn As DataColumn
        For Each CurColumn In Table.Columns
            If CurColumn.DataType.Name.Equals("String") Then
                NewRow(CurColumn.ColumnName) = ""
            Else
                NewRow(CurColumn.ColumnName) = 0
            End If
        Next

        Dim NextTabAdr As Integer
        Dim VarMin As Double
        Dim VarMax As Double
        Dim VarMinEdit As Double
        Dim VarMaxEdit As Double

        If Table.TableName = "VirtualChannels" Then
            If Name = "" Then
                ' An empty Name gives the virtual channel a new GUID string as its ID. The Address
                ' argument is stored as the Formula.
                NewRow("ID") = Guid.NewGuid().ToString()
            Else
                NewRow("ID") = Name
            End If
            NewRow("Formula") = Address
            ' The name and description go to language M2x4TkFFBH and also to languages 0 and 1, so
            ' all three pairs of language columns must exist in the table.
            NewRow("VarNameL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = VarName
            NewRow("DescL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = Description
            NewRow("VarNameL0") = VarName
            NewRow("DescL0") = Description
            NewRow("VarNameL1") = VarName
            NewRow("DescL1") = Description
            ' An empty ScalingID is replaced by the session's mVk0ocjBxh() result before it is
            ' stored. The same replacement happens in the other two branches.
            If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
            NewRow("Format") = FormatText
            NewRow("VirtualChannel_ScalingID") = ScalingID
            NewRow("Unit") = Unit
            If Table.Columns.Contains("ASAPName") Then NewRow("ASAPName") = ASAPName
            NewRow("Open") = IsOpen
            ' Table.NewRow() already links the row to its table, so NewRow.Table.DataSet is
            ' available before the row is added.
            UpdateVirtualChannelMinMax(ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).ElfOriented, NewRow, NewRow.Table.DataSet)
        ElseIf Table.TableName = "Channels" Then
            NextTabAdr = 0
            ' The next TabAdr is the highest TabAdr in the table plus 1, null values skipped.
            ' A highest value of 7 gives 8, and an unnamed channel is then called "-- 8".
            ' An empty table starts at 0.
            If Table.Columns.Contains("TabAdr") Then
                For Each TabRow As DataRow In Table.Rows
                    ' Deleted rows are skipped because reading a field of a deleted DataRow
                    ' throws. Null TabAdr values are skipped because CInt cannot convert DBNull.
                    If TabRow.RowState <> DataRowState.Deleted AndAlso Not IsDBNull(TabRow("TabAdr")) Then NextTabAdr = Math.Max(NextTabAdr, CInt(TabRow("TabAdr")) + 1)
                Next
            End If
            If Name = "" Then
                NewRow("FactoryName") = "-- " & Trim(Str(NextTabAdr))
            Else
                NewRow("FactoryName") = Name
            End If
            NewRow("VarNameL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = VarName
            NewRow("DescL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = Description
            NewRow("VarNameL0") = VarName
            NewRow("DescL0") = Description
            NewRow("VarNameL1") = VarName
            NewRow("DescL1") = Description
            If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
            NewRow("Format") = FormatText
            NewRow("TabAdr") = CStr(NextTabAdr)
            NewRow("NByte") = NByte
            NewRow("NByteSingleValue") = NByteSingleValue
            NewRow("Channel_ScalingID") = ScalingID
            NewRow("Unit") = Unit
            NewRow("Type") = ChannelType
            NewRow("Default") = DefaultValue
            If Table.Columns.Contains("ASAPName") Then NewRow("ASAPName") = ASAPName
            ' The LoggerNBytes argument is replaced: it is derived from NByteSingleValue and
            ' capped at 2, so 1 gives 1 and 4 gives 2, matching FixLoggerByteCount.
            LoggerNBytes = NByteSingleValue
            If LoggerNBytes > 2 Then LoggerNBytes = 2
            NewRow("LoggerMaxPer") = LoggerMaxPer
            NewRow("LoggerNBytes") = LoggerNBytes
            NewRow("Logger") = Logger
            NewRow("Signed") = ChangeTracker.CalibrationSession.b7VZINpdq1(ElfVarType)
            If Table.Columns.Contains("ELFVarType") Then NewRow("ELFVarType") = ElfVarType
            NewRow("Exportable") = Exportable
            NewRow("Open") = IsOpen
            If Table.Columns.Contains("Oscilloscope") Then NewRow("Oscilloscope") = Oscilloscope
            NewRow("Address") = Address
            If Table.Columns.Contains("IsArray") Then NewRow("IsArray") = IsArray
            If Table.Columns.Contains("UseMaxSize") Then NewRow("UseMaxSize") = UseMaxSize
            If Table.Columns.Contains("TabAdr") Then NewRow("TabAdr") = CStr(NextTabAdr)
            ' The range is computed for the new row before it is added, using the current device's
            ' ELF flag and the row's own data set for scaling look-ups.
            UpdateChannelMinMax(ApplicationHost.CalibrationSession.SeRCCv0mNg(0).ECTCommObj.DevIDVAR(ProjectSession.AppDataContainer.DeviceName).ElfOriented, NewRow, NewRow.Table.DataSet)
        Else
            ' Any other table is filled as a calibration row. Its CalibrationTypeID comes from the
            ' ExportOptions constant, and its scaling and breakpoint columns are set only where
            ' they exist.
            NewRow("FactoryName") = Name
            NewRow("CalibrationTypeID") = Constants.ExportOptions.mET4qhmY9q
            NewRow("NByteSingleValue") = NByteSingleValue
            NewRow("NByte") = NByte
            NewRow("Signed") = ChangeTracker.CalibrationSession.b7VZINpdq1(ElfVarType)
            If Table.Columns.Contains("ELFVarType") Then NewRow("ELFVarType") = ElfVarType
            NewRow("Exportable") = Exportable
            NewRow("Open") = IsOpen
            NewRow("Address") = Address
            NewRow("Type") = ChannelType
            If Table.Columns.Contains("IsArray") Then NewRow("IsArray") = IsArray
            If Table.Columns.Contains("UseMaxSize") Then NewRow("UseMaxSize") = UseMaxSize
            ' Once an empty ScalingID has been replaced, the new value is kept in the argument, so
            ' every scaling column set below gets the same ID.
            If Table.Columns.Contains("Var_ScalingID") Then
                If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
                NewRow("Var_ScalingID") = ScalingID
            End If
            If NewRow.Table.Columns.Contains("Var_Format") Then NewRow("Var_Format") = VarFormat
            If Table.Columns.Contains("BreakPoint1_ScalingID") Then
                If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
                NewRow("BreakPoint1_ScalingID") = ScalingID
            End If
            ' The monotonicity columns start at 0 from the fill loop, so in practice a new row
            ' always gets 1 here.
            If Table.Columns.Contains("BreakPoint1_Monotonicity") Then
                If CInt(NewRow("BreakPoint1_Monotonicity")) = 0 Then NewRow("BreakPoint1_Monotonicity") = 1
            End If
            If Table.Columns.Contains("BreakPoint2_Monotonicity") Then
                If CInt(NewRow("BreakPoint2_Monotonicity")) = 0 Then NewRow("BreakPoint2_Monotonicity") = 1
            End If
            If Table.Columns.Contains("BreakPoint2_ScalingID") Then
                If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
                NewRow("BreakPoint2_ScalingID") = ScalingID
            End If
            If Table.Columns.Contains("BreakPoint3_ScalingID") Then
                If ScalingID = "" Then ScalingID = ChangeTracker.CalibrationSession.mVk0ocjBxh()
                NewRow("BreakPoint3_ScalingID") = ScalingID
            End If
            ' MKC1euEv73 fills the range columns of the row, and the four Var_ values are kept so
            ' that BreakPoint3 can copy them. It is called again for each of BreakPoint1_Min and
            ' BreakPoint2_Min that exists.
            If NewRow.Table.Columns.Contains("Var_Min") Then
                ChangeTracker.CalibrationSession.MKC1euEv73(NewRow)
                VarMin = CDbl(NewRow("Var_Min"))
                VarMax = CDbl(NewRow("Var_Max"))
                VarMinEdit = CDbl(NewRow("Var_MinEdit"))
                VarMaxEdit = CDbl(NewRow("Var_MaxEdit"))
            End If
            If NewRow.Table.Columns.Contains("BreakPoint1_Min") Then ChangeTracker.CalibrationSession.MKC1euEv73(NewRow)
            If NewRow.Table.Columns.Contains("BreakPoint2_Min") Then ChangeTracker.CalibrationSession.MKC1euEv73(NewRow)
            ' Without a Var_Min column, the four local values keep their initial 0, so the
            ' BreakPoint3 range columns become 0.
            If NewRow.Table.Columns.Contains("BreakPoint3_Min") Then
                NewRow("BreakPoint3_Min") = VarMin
                NewRow("BreakPoint3_Max") = VarMax
                NewRow("BreakPoint3_MinEdit") = VarMinEdit
                NewRow("BreakPoint3_MaxEdit") = VarMaxEdit
            End If
            NewRow("VarNameL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = VarName
            NewRow("DescL" & Trim(Str(Constants.ExportOptions.M2x4TkFFBH))) = Description
            NewRow("VarNameL0") = VarName
            NewRow("DescL0") = Description
            NewRow("VarNameL1") = VarName
            NewRow("DescL1") = Description
        End If

        ' Rows.Add appends at the end, so Rows.Count - 1 is the new row's position. The row stays
        ' in the Added state until the next AcceptChanges.
        Table.Rows.Add(NewRow)
        AddChannelRow = Table.Rows.Count - 1
    End Function

    ''' <summary>
    ''' Asks for confirmation and then removes the Channels row shown at position RowIndex in the
    ''' CHANNELS_ALL grid. Nothing happens when the table is empty. The question is message 3 with
    ''' No as the default button, with "1" as its parameter.
    ''' </summary>
    Public Sub RemoveChannelRow(ByVal RowIndex As Integer)
        If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows.Count > 0 Then
            Dim MsgParams() As String = {""}
            Dim RowText As String = ""
            Dim GridIndex As Integer = RowIndex
            ' The prompt row comes from the grid, and the same row is removed below, whatever the
            ' grid order.
            Dim CurRow As DataRow = CType(ApplicationHost.CalibrationSession.rduQClBtri().CHANNELS_ALL.Rows(GridIndex).DataBoundItem, DataRowView).Row
            If CurRow.Table.Columns.Contains("Tabadr") Then RowText = RowText & vbCrLf & "[" & CStr(CurRow("TabAdr")) & "] "
            RowText &= CStr(CurRow("FactoryName"))
            RowText &= vbCrLf
            MsgParams = New String(0) {}
            MsgParams(0) = "1"
            If abyiUSQMbqu39lb9tj.IdGenerator.tL68pbkutR(MessageCaptions.ExportMessages.mfGLOlB3o5, MessageCaptions.ExportMessages.p1lLpD5nbr, Constants.ExportOptions.lB34hilJn2, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, MsgParams) = MsgBoxResult.Yes Then
                ' Remove takes the row out of the collection instead of marking it Deleted, so
                ' no deleted row is left for RejectChanges or for a later AcceptChanges.
                ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows.Remove(CurRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills empty format columns of a calibration row (Var_, BreakPoint1_ and BreakPoint2_) with
    ''' the text DeterminaFormatDefaultVarCalibrazione gives for the row's Type, ELFVarType and
    ''' NByteSingleValue. A format that is null or "" is replaced, and with ForceDefault any format
    ''' is replaced. Changed, IsChanged and a ChangeLog line are set only when the stored text
    ''' really changes.
    ''' </summary>
    Public Sub ApplyDefaultFormats(ByRef CurRow As DataRow, Optional ByRef Changed As Boolean = False, Optional ByVal ForceDefault As Boolean = False)
        Dim MustSet As Boolean = False
        Dim ElfType As Byte = 0

        If CurRow.Table.Columns.Contains("ELFVarType") Then ElfType = CByte(CurRow("ELFVarType"))
        ' A row without an ELFVarType column, or with 0 in it, gets no default formats at all.
        If ElfType = 0 Then Exit Sub

        Dim NBSV As Integer = CInt(CurRow("NByteSingleValue"))
        Dim VarType As Integer = CInt(CurRow("Type"))
        Dim DefaultFormat As String = CalneZa.EvneZa.DeterminaFormatDefaultVarCalibrazione(VarType, ElfType, NBSV)
        Dim Prefix As String = "Var_"
        Dim Applies As Boolean

        If CurRow.Table.Columns.Contains(Prefix & "Format") Then
            Dim HasFormat As Boolean = False
            ' Types 6, 10 and 50 are left without a Var_ format.
            Select Case VarType
                Case 6, 10, 50
                    HasFormat = False
                Case Else
                    HasFormat = True
            End Select
            If HasFormat Then
                If IsDBNull(CurRow(Prefix & "Format")) Then
                    CurRow(Prefix & "Format") = ""
                    MustSet = True
                Else
                    ' With ForceDefault the column is first cleared and then compared with the
                    ' default. Example: "0.00" with default "0.0" is cleared and then set to "0.0"
                    ' and logged. If the default is "", the column stays cleared without being
                    ' logged.
                    If CStr(CurRow(Prefix & "Format")) = "" Or ForceDefault Then
                        CurRow(Prefix & "Format") = ""
                        MustSet = True
                    End If
                End If
                If MustSet Then
                    If DefaultFormat <> CStr(CurRow(Prefix & "Format")) Then
                        CurRow(Prefix & "Format") = DefaultFormat
                        Changed = True
                        ChangeTracker.CalibrationSession.IsChanged = True
                        ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " " & Prefix & "Format"
                    End If
                End If
            End If
        End If

        MustSet = False
        Prefix = "BreakPoint1_"
        Applies = False
        ' A breakpoint format is filled only when the breakpoint's FactoryName is null or "", or
        ' when the table has no FactoryName column for it. Types 72 to 75 are excluded even when
        ' the name is empty.
        If CurRow.Table.Columns.Contains(Prefix & "Format") Then
            If CurRow.Table.Columns.Contains(Prefix & "FactoryName") Then
                Applies = CalneZa.StringModule.StringaNonNull(CurRow(Prefix & "FactoryName")) = ""
                If Applies Then
                    Select Case VarType
                        Case 72 To 75
                            Applies = False
                    End Select
                End If
            Else
                Applies = True
            End If
        Else
            Applies = False
        End If
        If Applies Then
            If IsDBNull(CurRow(Prefix & "Format")) Then
                CurRow(Prefix & "Format") = ""
                MustSet = True
            Else
                If CStr(CurRow(Prefix & "Format")) = "" Or ForceDefault Then MustSet = True
            End If
            If MustSet Then
                If DefaultFormat <> CStr(CurRow(Prefix & "Format")) Then
                    CurRow(Prefix & "Format") = DefaultFormat
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " " & Prefix & "Format"
                End If
            End If
        End If

        MustSet = False
        ' BreakPoint2_ follows the same rules. All three columns use one DefaultFormat, so a row
        ' that qualifies for all three gets the same text in each.
        Prefix = "BreakPoint2_"
        Applies = False
        If CurRow.Table.Columns.Contains(Prefix & "Format") Then
            If CurRow.Table.Columns.Contains(Prefix & "FactoryName") Then
                Applies = CalneZa.StringModule.StringaNonNull(CurRow(Prefix & "FactoryName")) = ""
                If Applies Then
                    Select Case VarType
                        Case 72 To 75
                            Applies = False
                    End Select
                End If
            Else
                Applies = True
            End If
        Else
            Applies = False
        End If
        If Applies Then
            If IsDBNull(CurRow(Prefix & "Format")) Then
                CurRow(Prefix & "Format") = ""
                MustSet = True
            Else
                If CStr(CurRow(Prefix & "Format")) = "" Or ForceDefault Then MustSet = True
            End If
            If MustSet Then
                If DefaultFormat <> CStr(CurRow(Prefix & "Format")) Then
                    CurRow(Prefix & "Format") = DefaultFormat
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " " & Prefix & "Format"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Format of a Channels row, in ELF-oriented projects only. The name test is a
    ''' substring test that VirtualChannels also passes, so the NByteSingleValue column check
    ''' decides. Codes 512, 768, 1024 and 1280 always get the format DeterminaFormatDefaultCanale
    ''' gives for ELFVarType, the code and NByte. Other codes are filled only when the format is
    ''' null or "", or when ForceDefault is set.
    ''' </summary>
    Public Sub ApplyChannelDefaultFormat(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, Optional ByRef Changed As Boolean = False, Optional ByVal ForceDefault As Boolean = False)
        If ElfOriented Then
            If CurRow.Table.TableName.Contains("Channels") Then
                If CurRow.Table.Columns.Contains("NByteSingleValue") Then
                    Dim ElfType As Byte
                    If CurRow.Table.Columns.Contains("ELFVarType") Then
                        ElfType = CByte(CurRow("ELFVarType"))
                    Else
                        ElfType = 0
                    End If
                    ' The conversion code is the high byte of Type times 256. Example: Type 770
                    ' gives (770 \ 256) And 255 = 3, times 256 = 768, which is a fixed-format
                    ' case.
                    Dim ConvType As Integer = ((CInt(CurRow("Type")) \ 256) And 255) * 256
                    Select Case ConvType
                        Case 512, 768, 1024, 1280
                            Dim FixedFormat As String = CalneZa.EvneZa.DeterminaFormatDefaultCanale(ElfType, ConvType, CInt(CurRow("NByte")))
                            If FixedFormat <> CStr(CurRow("Format")) Then
                                CurRow("Format") = FixedFormat
                                Changed = True
                                ChangeTracker.CalibrationSession.IsChanged = True
                                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Format"
                            End If
                        Case Else
                            Dim DefaultFormat As String = CalneZa.EvneZa.DeterminaFormatDefaultCanale(ElfType, ConvType, CInt(CurRow("NByte")))
                            Dim MustSet As Boolean = False
                            If IsDBNull(CurRow("Format")) Then
                                CurRow("Format") = ""
                                MustSet = True
                            Else
                                If CStr(CurRow("Format")) = "" Or ForceDefault Then MustSet = True
                            End If
                            If MustSet Then
                                If DefaultFormat <> CStr(CurRow("Format")) Then
                                    CurRow("Format") = DefaultFormat
                                    Changed = True
                                    ChangeTracker.CalibrationSession.IsChanged = True
                                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Format"
                                End If
                            End If
                    End Select
                End If
            End If
        End If
    End Sub

    Public Sub ApplyVirtualChannelFormat(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, Optional ByRef Changed As Boolean = False, Optional ByVal ForceDefault As Boolean = False)
        If CurRow.Table.TableName.Contains("VirtualChannels") Then
        End If
    End Sub

    ''' <summary>
    ''' Recomputes Min and Max of a Channels row from its scaling and byte size, then keeps MinGraph
    ''' and MaxGraph consistent with them. Each value that changes sets Changed, IsChanged and a
    ''' ChangeLog line. Rows that fail the size test, and codes 512, 768, 1024 and 1280, end with
    ''' both Min and Max at 0.
    ''' </summary>
    Public Sub UpdateChannelMinMax(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, ByVal ds As DataSet, Optional ByRef Changed As Boolean = False)
        Dim MinValue As Double = 0
        Dim MaxValue As Double = 0

        If Not CurRow.Table.TableName.Contains("Channels") Then Exit Sub

        Dim IsSigned As Boolean = False
        Dim IsFloatType As Boolean = False
        Dim ElfType As Byte = 0

        ' A non-zero ELFVarType decides the stored Signed flag. IsFloatType is set only here, so
        ' it stays False for rows with ELFVarType 0 or without the column.
        If CurRow.Table.Columns.Contains("ELFVarType") Then
            If CByte(CurRow("ELFVarType")) > 0 Then
                ElfType = CByte(CurRow("ELFVarType"))
                IsFloatType = CalneZa.EvneZa.IsFloat(ElfType)
                IsSigned = ChangeTracker.CalibrationSession.b7VZINpdq1(ElfType)
                If Not CBool(CurRow("Signed")) = IsSigned Then
                    CurRow("Signed") = IsSigned
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Signed"
                End If
            End If
        End If

        If CurRow.Table.Columns.Contains("NByteSingleValue") Then
            ' And binds tighter than Or, so the test reads ElfOriented Or (NByteSingleValue > 0
            ' And NByte >= NByteSingleValue). Example: a non-ELF row with NByteSingleValue 2 and
            ' NByte 1 fails and gets the range 0 to 0, while NByteSingleValue 2 with NByte 4
            ' passes.
            If ElfOriented Or CByte(CurRow("NByteSingleValue")) > 0 And CInt(CurRow("NByte")) >= CByte(CurRow("NByteSingleValue")) Then
                IsSigned = False
                ElfType = 1
                If CurRow.Table.Columns.Contains("ELFVarType") Then
                    If CByte(CurRow("ELFVarType")) > 0 Then
                        ElfType = CByte(CurRow("ELFVarType"))
                        IsSigned = ChangeTracker.CalibrationSession.b7VZINpdq1(ElfType)
                    Else
                        IsSigned = CBool(CurRow("Signed"))
                        If IsSigned Then
                            ElfType = 2
                        Else
                            ElfType = 1
                        End If
                    End If
                Else
                    IsSigned = CBool(CurRow("Signed"))
                    If IsSigned Then
                        ElfType = 2
                    Else
                        ElfType = 1
                    End If
                End If

                Dim ConvType As Integer = (CInt(CurRow("Type")) \ 256) And 255
                Dim ScalingParam1 As Double
                Dim ScalingParam2 As Double
                Dim ScalingParam3 As Double
                Dim ScalingParam4 As Double

                ' The ElfType and IsSigned chosen above are replaced here. Only conversion code
                ' 256 counts as signed, so Type 258 is signed and Type 2 is not. ELFVarType 3
                ' replaces this again below through b7VZINpdq1.
                Select Case ConvType * 256
                    Case 256
                        IsSigned = True
                    Case Else
                        IsSigned = False
                End Select

                ScalingParam1 = 0
                ScalingParam3 = 0
                ScalingParam2 = 0
                ScalingParam4 = 0

                Select Case ((CInt(CurRow("Type")) \ 256) And 255) * 256
                    Case 512, 768, 1024, 1280
                    Case Else
                        If CurRow.Table.Columns.Contains("ELFVarType") Then
                            ElfType = CByte(CurRow("ELFVarType"))
                        Else
                            ElfType = 0
                        End If
                        If ElfType = 3 Then
                            IsSigned = ChangeTracker.CalibrationSession.b7VZINpdq1(ElfType)
                            ' GetScalingParameters looks up Channel_ScalingID in
                            ' CalibrationScalings, and when it fails, Min and Max stay 0.
                            ' MinMaxIngCalcolato returns the scaled range for NByteSingleValue
                            ' bytes, and its raw limits are not used.
                            If CalneZa.EvneZa.GetScalingParameters(CurRow, ds.Tables("CalibrationScalings"), "Channel_ScalingID", ScalingParam1, ScalingParam2, ScalingParam3, ScalingParam4) Then
                                Dim NBSV As Byte = CByte(CurRow("NByteSingleValue"))
                                Dim MinRaw As ULong = 0
                                Dim MaxRaw As ULong = 0
                                CalneZa.EvneZa.MinMaxIngCalcolato(ScalingParam1, ScalingParam2, ScalingParam3, ScalingParam4, NBSV, 0, IsSigned, IsFloatType, MinValue, MaxValue, MinRaw, MaxRaw)
                            End If
                        Else
                            If CalneZa.EvneZa.GetScalingParameters(CurRow, ds.Tables("CalibrationScalings"), "Channel_ScalingID", ScalingParam1, ScalingParam2, ScalingParam3, ScalingParam4) Then
                                Dim NBSV As Byte = CByte(CurRow("NByteSingleValue"))
                                Dim MinRaw As ULong = 0
                                Dim MaxRaw As ULong = 0
                                CalneZa.EvneZa.MinMaxIngCalcolato(ScalingParam1, ScalingParam2, ScalingParam3, ScalingParam4, NBSV, 0, IsSigned, IsFloatType, MinValue, MaxValue, MinRaw, MaxRaw)
                            End If
                        End If
                End Select

                ' Only a real difference is written, so running the method twice on the same row
                ' logs nothing the second time.
                If Not CDbl(CurRow("Min")) = MinValue Then
                    CurRow("Min") = MinValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Min"
                End If
                If Not CDbl(CurRow("Max")) = MaxValue Then
                    CurRow("Max") = MaxValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Max"
                End If
            Else
                MinValue = 0
                MaxValue = 0
                If Not CDbl(CurRow("Min")) = MinValue Then
                    CurRow("Min") = MinValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Min"
                End If
                If Not CDbl(CurRow("Max")) = MaxValue Then
                    CurRow("Max") = MaxValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Max"
                End If
            End If
        End If

        ' MinGraph and MaxGraph are taken from the range when they are null. In ELF-oriented
        ' projects they are clamped into Min to Max, so with a range of 0 to 100, a MinGraph of -5
        ' and a MaxGraph of 150 become 0 and 100. Non-ELF projects keep values outside the range.
        If IsDBNull(CurRow("MinGraph")) Then
            CurRow("MinGraph") = MinValue
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MinGraph"
        Else
            If ElfOriented Then
                If CDbl(CurRow("MinGraph")) < MinValue Then
                    CurRow("MinGraph") = MinValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MinGraph"
                End If
                If CDbl(CurRow("MinGraph")) > MaxValue Then
                    CurRow("MinGraph") = MaxValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
                End If
            End If
        End If

        If IsDBNull(CurRow("MaxGraph")) Then
            CurRow("MaxGraph") = MaxValue
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
        Else
            If ElfOriented Then
                If CDbl(CurRow("MaxGraph")) < MinValue Then
                    CurRow("MaxGraph") = MinValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
                End If
                If CDbl(CurRow("MaxGraph")) > MaxValue Then
                    CurRow("MaxGraph") = MaxValue
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
                End If
            End If
        End If

        ' An inverted pair is repaired. ELF projects reset both to the range, while other projects
        ' raise MaxGraph to MinGraph, so 50 and 10 become 50 and 50.
        If CDbl(CurRow("MaxGraph")) < CDbl(CurRow("MinGraph")) Then
            If ElfOriented Then
                CurRow("MaxGraph") = MaxValue
                CurRow("MinGraph") = MinValue
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MinGraph"
            Else
                CurRow("MaxGraph") = CurRow("MinGraph")
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
            End If
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
        End If

        ' In ELF projects a collapsed pair such as 20 and 20 is widened back to Min and Max,
        ' unless the range is itself a single point, as with the 0 to 0 fallback.
        If ElfOriented Then
            If CDbl(CurRow("MaxGraph")) = CDbl(CurRow("MinGraph")) And Not MinValue = MaxValue Then
                CurRow("MaxGraph") = MaxValue
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MaxGraph"
                CurRow("MinGraph") = MinValue
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  MinGraph"
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
            End If
        End If
    End Sub

    Public Sub UpdateVirtualChannelMinMax(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, ByVal ds As DataSet, Optional ByRef Changed As Boolean = False)
        If Not CurRow.Table.TableName.Contains("VirtualChannels") Then Exit Sub
    End Sub

    ''' <summary>
    ''' Gives every Channels row with a null TabAdr a number above the current highest, then passes
    ''' each row through ValidateChannelRow and commits once if anything changed. Example: TabAdr
    ''' values 0, 3, null, null give the nulls 4 and 5 in row order. MaxTabAdr starts at 0, so a
    ''' table with only negative or null values numbers from 1.
    ''' </summary>
    Public Sub AssignMissingTabAddresses(ByVal ElfOriented As Boolean)
        Dim Changed As Boolean = False
        Dim MaxTabAdr As Integer = 0
        Dim CurRow As DataRow

        ' The highest TabAdr is found over all rows before any is assigned, so new numbers cannot
        ' repeat a value stored further down the table.
        For Each CurRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
            If Not IsDBNull(CurRow("TabAdr")) Then
                If CInt(CurRow("TabAdr")) > MaxTabAdr Then MaxTabAdr = CInt(CurRow("TabAdr"))
            End If
        Next

        For Each ChannelRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Rows
            If IsDBNull(ChannelRow("TabAdr")) Then
                MaxTabAdr += 1
                ChannelRow("TabAdr") = MaxTabAdr
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & "Channels TabAdr null"
            End If
            ' Changed is shared by reference across rows, so a correction in any single row makes
            ' the whole table commit.
            ValidateChannelRow(ElfOriented, ChannelRow, Changed)
        Next

        If Changed Then
            ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
            ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
            ChangeTracker.CalibrationSession.yClWGi7pyA()
        End If
    End Sub

    ''' <summary>
    ''' Runs ValidateVirtualChannelRow on every VirtualChannels row and commits once when any row
    ''' changed. A data set without that table is left alone.
    ''' </summary>
    Public Sub ValidateVirtualChannelRows(ByVal ElfOriented As Boolean)
        If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables.Contains("VirtualChannels") Then Exit Sub

        Dim Changed As Boolean = False

        For Each CurRow As DataRow In ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("VirtualChannels").Rows
            ValidateVirtualChannelRow(ElfOriented, CurRow, Changed)
        Next

        If Changed Then
            ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
            ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()
            ChangeTracker.CalibrationSession.yClWGi7pyA()
        End If
    End Sub

    ''' <summary>
    ''' Normalises one Channels row. It fills nulls with defaults, repairs Type, derives byte
    ''' counts, applies the default format and recomputes the range. Each correction sets IsChanged
    ''' and appends a line to ChangeLog. The one schema change, CorrectionType, uses SchemaChanged and
    ''' SchemaChangeLog as UpgradeChannelsSchema does.
    ''' </summary>
    Public Sub ValidateChannelRow(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, ByRef Changed As Boolean)
        ' These null fixes come first because the CInt calls below throw on DBNull. A
        ' null NByteSingleValue is set to 0 here. In non-ELF projects it is then replaced by a
        ' size derived from NByte.
        If IsDBNull(CurRow("NByteSingleValue")) Then
            CurRow("NByteSingleValue") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  NByteSingleValue null"
        End If
        If IsDBNull(CurRow("Type")) Then
            CurRow("Type") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Type null"
        End If
        If IsDBNull(CurRow("NByte")) Then
            CurRow("NByte") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " NByte null"
        End If
        If IsDBNull(CurRow("LoggerNBytes")) Then
            CurRow("LoggerNBytes") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " LoggerNBytes null"
        End If

        ' Type holds a low byte and a conversion code in its second byte. The mask keeps the code
        ' between 0 and 255, so codes 6 to 255 are reset to 0 while the low byte is kept. Example:
        ' Type 1800 has code 7 and becomes 1800 And 255 = 8.
        Dim TypeValue As Integer = CInt(CurRow("Type"))
        Dim LowByte As Integer = TypeValue And 255
        Dim ConvType As Integer = (TypeValue \ 256) And 255
        If ConvType < 0 Or ConvType > 5 Then
            ConvType = 0
            TypeValue = LowByte
            TypeValue = TypeValue And 255
            TypeValue = TypeValue Or ConvType * 256
            CurRow("Type") = TypeValue
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  Type"
        End If

        Dim NoAddress As Boolean
        Dim NByteCount As Integer
        Dim NewNBSV As Integer

        ' Only non-ELF projects derive NByteSingleValue from NByte. The counts 1, 2, 4 and 8 are
        ' kept, any other count gives 1, and a Type of exactly 1024 always gives 1, so NByte 4
        ' gives 4 and NByte 6 gives 1. A stored 0 is always rewritten and logged, and a non-zero
        ' value only when it differs.
        If Not ElfOriented Then
            If CInt(CurRow("NByteSingleValue")) = 0 Then
                NByteCount = CInt(CurRow("NByte"))
                NewNBSV = NByteCount
                If TypeValue = 1024 Then
                    NewNBSV = 1
                Else
                    Select Case NByteCount
                        Case 1, 2, 4, 8
                            NewNBSV = NByteCount
                        Case Else
                            NewNBSV = 1
                    End Select
                End If
                CurRow("NByteSingleValue") = NewNBSV
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  NByteSingleValue"
            Else
                NByteCount = CInt(CurRow("NByte"))
                NewNBSV = CInt(CurRow("NByteSingleValue"))
                If TypeValue = 1024 Then
                    NewNBSV = 1
                Else
                    Select Case NByteCount
                        Case 1, 2, 4, 8
                            NewNBSV = NByteCount
                        Case Else
                            NewNBSV = 1
                    End Select
                End If
                If Not CInt(CurRow("NByteSingleValue")) = NewNBSV Then
                    CurRow("NByteSingleValue") = NewNBSV
                    Changed = True
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & "  NByteSingleValue"
                End If
            End If
        End If

        ' This comes after the null repairs, because FixLoggerByteCount converts both
        ' NByteSingleValue and LoggerNBytes with CInt.
        FixLoggerByteCount(CurRow, Changed)

        ' The column is added to the Channels table during the first row's validation, and that
        ' row is set to 0 right away. Every later row takes the Else branch.
        If Not ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("CorrectionType") Then
            ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CorrectionType", 4, Nothing))
            CurRow("CorrectionType") = 0
            Changed = True
            ChangeTracker.CalibrationSession.SchemaChanged = True
            ChangeTracker.CalibrationSession.SchemaChangeLog &= vbCrLf & "Channels add field CorrectionType"
        Else
            If IsDBNull(CurRow("CorrectionType")) Then
                CurRow("CorrectionType") = 0
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " CorrectionType null"
            End If
        End If

        ' This needs DescL0..DescLn and VarNameL0..VarNameLn for n = LastLanguageIndex, the columns that
        ' UpgradeChannelsSchema creates. The DataRow indexer throws ArgumentException for a
        ' missing column.
        For Lang As Integer = 0 To ApplicationHost.CalibrationSession.LastLanguageIndex
            If IsDBNull(CurRow("DescL" & Trim(Str(Lang)))) Then
                CurRow("DescL" & Trim(Str(Lang))) = "--"
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " DescL" & Trim(Str(Lang)) & " null"
            End If
            If IsDBNull(CurRow("VarNameL" & Trim(Str(Lang)))) Then
                CurRow("VarNameL" & Trim(Str(Lang))) = "--"
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " VarNameL" & Trim(Str(Lang)) & " null"
            End If
        Next

        ' A null FactoryName becomes "--", the same text given to null language texts.
        ' AddChannelRow instead names unnamed channels "-- n".
        If IsDBNull(CurRow("FactoryName")) Then
            CurRow("FactoryName") = "--"
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " FactoryName null"
        End If
        If IsDBNull(CurRow("Default")) Then
            CurRow("Default") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Default null"
        End If

        ' The format is chosen after Type and NByte have been repaired, since
        ' DeterminaFormatDefaultCanale uses both.
        ApplyChannelDefaultFormat(ElfOriented, CurRow, Changed, False)

        If IsDBNull(CurRow("Unit")) Then
            CurRow("Unit") = ""
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Unit null"
        End If

        ' In ELF-oriented projects a row with no address (null or "") has both byte counts set to
        ' 0. This comes after FixLoggerByteCount and the format step, so LoggerNBytes and Format
        ' still reflect the old counts. UpdateChannelMinMax, which runs later, sees the zeroed
        ' counts.
        NoAddress = False
        If ElfOriented Then
            If CalneZa.StringModule.StringaNonNull(CurRow, "Address") = "" Then NoAddress = True
        End If
        If NoAddress Then
            If CalneZa.StringModule.Int32NonNull(CurRow, "NByteSingleValue") <> 0 Then
                CurRow("NByteSingleValue") = 0
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " NByteSingleValue reset"
            End If
            If CalneZa.StringModule.Int32NonNull(CurRow, "NByte") <> 0 Then
                CurRow("NByte") = 0
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " NByte reset"
            End If
        End If

        If IsDBNull(CurRow("Address")) Then
            CurRow("Address") = ""
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Address null"
        End If
        If IsDBNull(CurRow("LoggerMaxPer")) Then
            CurRow("LoggerMaxPer") = 0
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " LoggerMaxPer null"
        End If
        If IsDBNull(CurRow("Logger")) Then
            CurRow("Logger") = False
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Logger null"
        End If

        ' The range is recomputed last among the value repairs. Its scaling look-up goes to
        ' CalibrationScalings in the session data set, not in the row's own data set.
        UpdateChannelMinMax(ElfOriented, CurRow, ProjectSession.AppDataContainer.ISDLBDARvQ, Changed)

        ' ASAPName is optional, so the null repair runs only when the column is present.
        If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("Channels").Columns.Contains("ASAPName") Then
            If IsDBNull(CurRow("ASAPName")) Then
                CurRow("ASAPName") = ""
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " ASAPName null"
            End If
        End If

        ' UseMaxSize may stay True only for conversion codes 512, 768, 1024 and 1280. Any other
        ' code, for example Type 5 with code 0, has it cleared and logged.
        Select Case ((CInt(CurRow("Type")) \ 256) And 255) * 256
            Case 512, 768, 1024, 1280
            Case Else
                If CurRow.Table.Columns.Contains("UseMaxSize") Then
                    Dim UsesMaxSize As Boolean = CBool(CurRow("UseMaxSize"))
                    If UsesMaxSize Then
                        CurRow("UseMaxSize") = False
                        Changed = True
                        ChangeTracker.CalibrationSession.IsChanged = True
                        ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " UseMaxSize must be false for decimal channels"
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fills nulls in a VirtualChannels row. Language texts become "--", a missing ID becomes a new
    ''' GUID, Formula and Unit become "", and ASAPName becomes "" when that column exists. Each
    ''' repair sets Changed, IsChanged and a ChangeLog line. Like ValidateChannelRow, it needs the
    ''' language columns up to LastLanguageIndex.
    ''' </summary>
    Public Sub ValidateVirtualChannelRow(ByVal ElfOriented As Boolean, ByRef CurRow As DataRow, ByRef Changed As Boolean)
        For Lang As Integer = 0 To ApplicationHost.CalibrationSession.LastLanguageIndex
            If IsDBNull(CurRow("DescL" & Trim(Str(Lang)))) Then
                CurRow("DescL" & Trim(Str(Lang))) = "--"
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " DescL" & Trim(Str(Lang)) & " null"
            End If
            If IsDBNull(CurRow("VarNameL" & Trim(Str(Lang)))) Then
                CurRow("VarNameL" & Trim(Str(Lang))) = "--"
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " VarNameL" & Trim(Str(Lang)) & " null"
            End If
        Next

        If IsDBNull(CurRow("ID")) Then
            CurRow("ID") = Guid.NewGuid().ToString()
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " ID null"
        End If
        If IsDBNull(CurRow("Formula")) Then
            CurRow("Formula") = ""
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Formula null"
        End If

        ApplyVirtualChannelFormat(ElfOriented, CurRow, Changed, False)

        If IsDBNull(CurRow("Unit")) Then
            CurRow("Unit") = ""
            Changed = True
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " Unit null"
        End If

        UpdateVirtualChannelMinMax(ElfOriented, CurRow, ProjectSession.AppDataContainer.ISDLBDARvQ, Changed)

        If ProjectSession.AppDataContainer.ISDLBDARvQ.Tables("VirtualChannels").Columns.Contains("ASAPName") Then
            If IsDBNull(CurRow("ASAPName")) Then
                CurRow("ASAPName") = ""
                Changed = True
                ChangeTracker.CalibrationSession.IsChanged = True
                ChangeTracker.CalibrationSession.ChangeLog &= vbCrLf & CurRow.Table.TableName & " ASAPName null"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the leftmost index of a name such as "x[0][2]" is 0. Each pass drops the
    ''' last index, such as "[2]" or "[12]". The last pass, on the leftmost
    ''' index, decides. Examples: "x[0][2]" gives True, "x[2][0]" gives False, and a name without
    ''' "]" gives False.
    ''' </summary>
    Public Function IsFirstArrayElement(ByVal VarName As String) As Boolean
        Dim IsFirst As Boolean = False
        Do While VarName.EndsWith("]")
            IsFirst = VarName.EndsWith("[0]")
            ' Math.Max covers a name that ends in "]" but has no "[". LastIndexOf then returns -1,
            ' the name becomes "", and the loop ends, so "x0]" gives False after one pass.
            VarName = VarName.Substring(0, Math.Max(0, VarName.LastIndexOf("[")))
        Loop
        IsFirstArrayElement = IsFirst
    End Function

    ''' <summary>
    ''' Keeps LoggerNBytes at 1 or 2, following NByteSingleValue where it can. A differing
    ''' NByteSingleValue of 1 or 2 is copied, and a larger one gives 2. The second step clamps
    ''' whatever remains, so NByteSingleValue 0 with LoggerNBytes 0 ends at 1, and NByteSingleValue
    ''' 0 with LoggerNBytes 5 ends at 2. The flag is set only when a value really changes. Both
    ''' columns must be non-null, since they are read with CInt.
    ''' </summary>
    Public Sub FixLoggerByteCount(rowch As DataRow, ByRef VariableDataStructureChangedCh As Boolean)

        Dim intSingval As Integer

        'NByteSingleValue as NByteDiLoggerPrecedente
        If Not CInt(rowch("LoggerNBytes")) = CInt(rowch("NByteSingleValue")) Then
            Select Case CInt(rowch("NByteSingleValue"))
                Case 1, 2
                    VariableDataStructureChangedCh = True
                    rowch("LoggerNBytes") = CInt(rowch("NByteSingleValue"))
                Case Is > 2
                    If Not CInt(rowch("LoggerNBytes")) = 2 Then
                        VariableDataStructureChangedCh = True
                        rowch("LoggerNBytes") = 2
                    End If
            End Select
        End If

        intSingval = CInt(rowch("LoggerNBytes"))
        ' Case Is < 1 covers 0 and negative counts and raises them to 1. Values 1 and 2 pass
        ' unchanged.
        Select Case intSingval
            Case 1, 2
            Case Is > 2
                VariableDataStructureChangedCh = True
                rowch("LoggerNBytes") = 2
            Case Is < 1
                VariableDataStructureChangedCh = True
                rowch("LoggerNBytes") = 1
        End Select
    End Sub

End Module
End Namespace
