Imports CalneZa
Public Module DeviceProperties

    Sub GetMainDevicePropertiesByDeviceIndex(ByVal ECTDevicesXMLClassObj As EvmeLor, ByVal ECTCommObj As SyneBex, ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, ByRef LocalDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean, ByRef devicename As String, ByVal DeviceListindex As Integer)
        ' A negative index, such as -1 for no selection, returns at once, so the ByRef devicename,
        ' SalvaFlagOut and LocalDataSet keep the caller's values.
        If DeviceListindex < 0 Then Return
        Dim NomeCompletoDeviceTarget = ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(DeviceListindex)
        GetMainDevicePropertiesByDeviceFullName(ECTDevicesXMLClassObj, ECTCommObj, mylines, On_Line_mode, SalvaFlagOut, ReadStaticTableStartAddress, ForceStaticTableRead, LocalDataSet, DeviceIsEncrypted, devicename, NomeCompletoDeviceTarget)
    End Sub

    Sub GetMainDevicePropertiesByDeviceFullName(ByVal ECTDevicesXMLClassObj As EvmeLor, ByVal ECTCommObj As SyneBex, ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, ByRef LocalDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean, ByRef devicename As String, ByVal NomeCompletoDeviceTarget As String)

        Dim tmpstr_Line = ""
        Dim tmpstr_kline = ""

        Dim BitRate_Application, BitRate_Kernel, appliedBRAPP, appliedBRKER As Integer
        Dim CanAdr As Integer
        Dim AskBaseCANIdKernel As Integer
        Dim DMX As DeviceMapClass
        Dim SalvaFlag As Boolean

        ' SalvaFlag gathers every save request and is copied to SalvaFlagOut only at the very end,
        ' so an exception part way through leaves SalvaFlagOut untouched.
        SalvaFlag = False
        DMX = New DeviceMapClass
        DMX.SetDevice(NomeCompletoDeviceTarget)

        ' devicename is also the key used for DevIDVAR further down, so it must be set before the
        ' cache update.
        devicename = DMX.GetDevicename

        'DMXstorage location è deprecata
        DMX.StRequestedLocation = 0

        If LocalDataSet.Tables.Contains("TabCan") Then
            ' Only the first TabCan row is read. When the table is absent, CanAdr stays 0, and the
            ' default ToEcu_App_CAN_Id becomes "0x0".
            CanAdr = Val(LocalDataSet.Tables("TabCan").Rows(0)("CanAdr"))
        End If

        'FORZATURA PER chiamate da MappaDispositiviForm per dispositivi senza scheda canlinesettings
        'DEVO FARLO IMPROROGABILMENTE PRIMA DELLA CHIAMATA A Carica_BitRate
        If Not VerificoEsistenzaCanlineSettings(LocalDataSet) Then SalvaFlag = True

        Dim displayErrorAndDoItNoMoreV4 As Boolean = False
        ' Carica_BitRate fills the bit rates, applied rates and both line strings by reference;
        ' its flag reports that it had to change the DataSet.
        ECTDevicesXMLClassObj.Carica_BitRate(LocalDataSet, BitRate_Application, BitRate_Kernel, mylines, tmpstr_Line, tmpstr_kline, appliedBRAPP, appliedBRKER, displayErrorAndDoItNoMoreV4)
        If displayErrorAndDoItNoMoreV4 Then SalvaFlag = True 'caricare modifiche se non ero in online!!!

        DMX.LineState_Application = True
        DMX.LIneState_Kernel = True

        DMX.BitRate_Application = BitRate_Application
        DMX.BitRate_Kernel = BitRate_Kernel

        DMX.BitRateState_Application = True
        DMX.BitRateState_Kernel = True

        DMX.Applied_BitRate_Application = appliedBRAPP
        DMX.Applied_BitRate_Kernel = appliedBRKER

        DMX.LineString_Application = tmpstr_Line
        DMX.LineString_Kernel = tmpstr_kline


        'impostiamo subito AskBaseCANIdApp default per poi eventualmente modificarlo    
        If LocalDataSet.Tables.Contains("CAN_Id") = False Then
            ' The new table gets one empty row because every later read uses Rows(0); its columns
            ' are added afterwards by the field checks.
            LocalDataSet.Tables.Add("CAN_Id")
            SalvaFlag = True
            Dim NewRowLineCanID As DataRow = LocalDataSet.Tables("CAN_Id").NewRow
            LocalDataSet.Tables("CAN_Id").Rows.Add(NewRowLineCanID)
        End If

        ' Fallback kernel answer id, used when the block below is skipped or cannot refine it.
        Dim Kernel_CAN_Id = "0x7a0"

        ' The default application ask id is CanAdr times 8 in hex, for example CanAdr 10 gives 80,
        ' which is "0x50". The flag is raised when the check returns False.
        If check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "ToEcu_App_CAN_Id", 10, 255, "0x" & Hex(CanAdr * 8)) = False Then SalvaFlag = True

        'nella versione precedente sovrascrivevo ogni volta dentro if lSettingstable non contiene ToEcu_Kernel_can_id
        'adesso rendo il codice solo piu leggibile senza modificarlo funzionalmente:
        If LocalDataSet.Tables("CommunicationLineSettings").Columns.Contains("ToEcu_Kernel_CAN_Id") = False Then
            ' The kernel ask id starts at CanAdr times 8. CanAdrProg overrides it (3 gives 24),
            ' then KernelID overrides it again, so the last source found wins.
            AskBaseCANIdKernel = CanAdr * 8

            If LocalDataSet.Tables.Contains("TabCan") Then
                If LocalDataSet.Tables("TabCan").Columns.Contains("CanAdrProg") Then
                    AskBaseCANIdKernel = CInt(Val(LocalDataSet.Tables("TabCan").Rows(0)("CanAdrProg"))) * 8
                    ' Renaming the column means CanAdrProg is consumed only once; on later calls
                    ' Contains no longer finds it.
                    LocalDataSet.Tables("TabCan").Columns("CanAdrProg").ColumnName = "OLD_CanAdrProg"
                End If
            End If

            If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    ' KernelID plus 80, for example 3 gives 83, which becomes "0x53" when written
                    ' at the kernel ask-id check.
                    AskBaseCANIdKernel = CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID"))) + 80
                    ' KernelID 3 gives "0x7a3".
                    Kernel_CAN_Id = "0x" & Hex(&H7A0 + CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")))).ToLower
                End If
            Else
                ' With no programmer header, the answer id is chosen from CanAdr alone: 10 or 14
                ' map to "0x7a1", everything else to "0x7a0".
                If CanAdr = 10 OrElse CanAdr = 14 Then
                    Kernel_CAN_Id = "0x7a1"
                Else
                    Kernel_CAN_Id = "0x7a0"
                End If
            End If
        End If

        If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then
            'Aggiunta KernelID se manca
            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") = False Then

                SalvaFlag = True 'caricare modifiche se non ero in online!!!

                ' The column defaults to 0, so header rows with no stored kernel id read as 0.
                Dim NewColToAdd As New DataColumn("KernelID", Type.GetType("System.Int32"))
                NewColToAdd.DefaultValue = 0
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(NewColToAdd)

                If LocalDataSet.Tables.Contains("CAN_Id") Then
                    If LocalDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        ' This reverses the +80 used above: a stored ToEcu_Kernel_CAN_Id of 0x53
                        ' (83) gives KernelID 3.
                        LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID") = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id")) - 80
                    End If
                End If
            End If
            'Aggiunta EcuInfo se manca
            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") = False Then

                SalvaFlag = True 'caricare modifiche se non ero in online!!!

                Dim NewColToAdd As New DataColumn("EcuInfo", Type.GetType("System.String"))
                NewColToAdd.DefaultValue = ""
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(NewColToAdd)

                Dim EcuInfoStr = ""
                If LocalDataSet.Tables.Contains("MemoryMap") Then
                    If LocalDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                        ' The first MemoryMap row with a non-empty EcuInfo wins; if none has one,
                        ' the header gets an empty string.
                        For Each row As DataRow In LocalDataSet.Tables("MemoryMap").Rows
                            Dim InfoStr = StringaNonNull(row, "EcuInfo")
                            If InfoStr <> "" Then
                                EcuInfoStr = InfoStr
                                Exit For
                            End If
                        Next
                    End If
                End If
                LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo") = EcuInfoStr
            End If

            ' These reads expect the header to have a first row and PhysicalLayer and FrameDelay
            ' columns.
            DMX.KernelID = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")
            DMX.ProtocolType = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("PhysicalLayer")
            DMX.FrameDelay = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("FrameDelay")
            DMX.EcuInfo = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo")

            DMX.NewKernel = True
        Else
            DMX.KernelID = 0
            DMX.ProtocolType = 0
            DMX.FrameDelay = 0
            DMX.EcuInfo = ""

            ' Without a programmer header, the kernel fields are zeroed and NewKernel marks the
            ' device as lacking that header.
            DMX.NewKernel = False
        End If


        ' The default uses AskBaseCANIdKernel, which stays 0 when CommunicationLineSettings
        ' already had ToEcu_Kernel_CAN_Id. It only matters when the CAN_Id field is missing.
        If check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "ToEcu_Kernel_CAN_Id", 10, 255, "0x" & Hex(AskBaseCANIdKernel)) = False Then SalvaFlag = True
        If check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "App_CAN_Id", 10, 255, "0x7a0") = False Then SalvaFlag = True
        If check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "Kernel_CAN_Id", 10, 255, Kernel_CAN_Id) = False Then SalvaFlag = True

        Dim displayError As Boolean = False

        ' The extended-id fields must exist before AssegnaFlagIDEsteso sets them and before the
        ' two flag reads that follow.
        ECTCommObj.AggiungiCampiIdEsteso(LocalDataSet, displayError)
        If displayError Then SalvaFlag = True 'caricare modifiche se non ero in online!!!

        displayError = False
        ECTCommObj.AssegnaFlagIDEsteso(LocalDataSet, DMX, tmpstr_Line, tmpstr_kline, displayError)
        If displayError Then SalvaFlag = True 'caricare modifiche se non ero in online!!!

        'inizializzazione flags
        DMX.App_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag")
        ' Both flags are read from the CAN_Id row only after AssegnaFlagIDEsteso has written them.
        DMX.Kernel_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_Extended_CAN_Id_Flag")

        ' ValEsa turns the stored id strings into the numeric base ids held on DMX.
        DMX.AskBaseCANId_Application = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
        DMX.AskBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))
        DMX.AnswerBaseCANId_Application = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("App_CAN_Id"))
        DMX.AnswerBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"))

        ' The extended-id data is derived here, after the four base ids above are already on DMX.
        ECTCommObj.EstrapolaDatiDaIdEsteso(DMX)

        Select Case DMX.LineString_Application
            Case "CAN", "ETHERNET"

                ' For CAN and ETHERNET, the IDEFI value is the ask id divided by 8, for example
                ' 0x50 (80) gives 10. A result above 255, such as 0x800 giving 256, is replaced by
                ' 0.
                DMX.AskBaseCANId_Application_IDEFI = DMX.AskBaseCANId_Application / 8

                DMX.AskBaseCANId_Kernel_IDEFI = DMX.AskBaseCANId_Kernel / 8 'l'id esteso dev'essere sempre 16 bit per un get ecu info

                If DMX.AskBaseCANId_Application_IDEFI > 255 Then DMX.AskBaseCANId_Application_IDEFI = 0

                If DMX.AskBaseCANId_Kernel_IDEFI > 255 Then DMX.AskBaseCANId_Kernel_IDEFI = 0

            Case "K-LINE"
                'on line la verità è nel server
                'de fatto per la kline chiede ai canadr
                Try
                    ' K-LINE uses the ask ids as they are; a failing assignment falls back to 0.
                    DMX.AskBaseCANId_Application_IDEFI = DMX.AskBaseCANId_Application
                Catch
                    DMX.AskBaseCANId_Application_IDEFI = 0
                End Try

                Try
                    DMX.AskBaseCANId_Kernel_IDEFI = DMX.AskBaseCANId_Kernel
                Catch
                    DMX.AskBaseCANId_Kernel_IDEFI = 0
                End Try
        End Select

        If DMX.AskBaseCANId_Application_IDEFI <> CanAdr Then ' le due grandezze erano dichiarate identiche
            'aggiorno canadr per chiamate successive
            CanAdr = DMX.AskBaseCANId_Application_IDEFI
        End If

        'nella verifica di ecu specific computati questo valore
        If Verifica_LSBMSB(LocalDataSet) = False Then SalvaFlag = True
        ' Verifica_LSBMSB runs first so the Microchip row holds the byte-order fields read here.
        DMX.LSBMSB = LocalDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")
        DMX.ForceTSAddressToMSBLSB = LocalDataSet.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB")

        ' Source-related parameters go onto DMX before caching, so every stored copy includes
        ' them.
        ECTDevicesXMLClassObj.DefineSourceRelatedParameters(LocalDataSet, DeviceIsEncrypted, DMX)

        ' For a first-seen device, DMX itself is stored and its start address is reset.
        If ECTCommObj.DevIDVAR.ContainsKey(devicename) = False Then
            ECTCommObj.DevIDVAR.Add(devicename, DMX) 'add probabilmente ricostruisce tutto
            ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.Initialize()
        ElseIf (ECTCommObj.DevIDVAR(devicename).BitRate_Application <> DMX.BitRate_Application) Or _
            (ECTCommObj.DevIDVAR(devicename).LineString_Application <> DMX.LineString_Application) Or _
            (ECTCommObj.DevIDVAR(devicename).AskBaseCANId_Application_IDEFI <> DMX.AskBaseCANId_Application_IDEFI) Or _
            (ECTCommObj.DevIDVAR(devicename).AnswerBaseCANId_Application <> DMX.AnswerBaseCANId_Application) Or _
            (ECTCommObj.DevIDVAR(devicename).Extended_CAN_Id_MS18BITS_Application <> DMX.Extended_CAN_Id_MS18BITS_Application) Then

            ' A change in any of these five application settings replaces the entry with a clone
            ' and resets the start address. Kernel settings are not compared.
            ECTCommObj.DevIDVAR(devicename) = DMX.Clone 'settings / connate modificati devo riinizializzare e ripartire

            ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.Initialize()
        Else 'data in memory map potrebbe aver variato a fronte di default change per intervals ecu e altro
            'è valido, inizializzo solo flags
            ' e londa e canadash e ecusrecificcomputati,
            'e EcuInfo

            'tanto non ho ancora riscritto nulla sul dispositivo

            If ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.IsOK Then
                Dim tmpstartaddr As New AddressS
                ' With unchanged settings and a valid cached address, the address is kept across
                ' the replacement so it need not be read again.
                tmpstartaddr = ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.Clone
                ECTCommObj.DevIDVAR(devicename) = DMX.Clone
                ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress = tmpstartaddr.Clone
            Else 'il dev che era cached non aveva proceduto alla seconda parte del processo e  aveva initialized in starta 65535
                ' The cached address was not valid, so the fresh entry starts with a reset
                ' address.
                ECTCommObj.DevIDVAR(devicename) = DMX.Clone
                ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.Initialize()
            End If
        End If

        If On_Line_mode Then
            If ReadStaticTableStartAddress Then
                Dim tmpaddr As New AddressS
                ' Only a result whose IsOK is true overwrites the cached address, so a failed read
                ' keeps the address already set above.
                tmpaddr = ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(On_Line_mode, devicename, ForceStaticTableRead)
                If tmpaddr.IsOK Then
                    ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress = tmpaddr
                End If
            End If
        Else
            'vuol dire che sono connessi con flash utility !!!
        End If

        'SALVATAGGI DEVONO AVVENIRE DIRETTAMENTE SU DATASET deve essere uno gia bello aperto

        SalvaFlagOut = SalvaFlag
    End Sub

End Module
