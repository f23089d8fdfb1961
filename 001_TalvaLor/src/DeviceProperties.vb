' Builds the communication description of one device from its configuration DataSet and caches it
' in ECTCommObj.DevIDVAR under the device key. The three outer entry points only resolve a device
' index or path, and all of them converge on Get_Properties_ByDeviceName. That routine first fills
' any missing CAN identifier, header and extended-ID fields in the DataSet, recording each change
' in a save flag, and only then reads those fields into a DeviceMapClass. Fields must be added
' before they are read, so the order of steps matters. Finally it merges the new map into the
' cache and, in online mode, may read the static table start address from the device.
Imports DorroLio
Imports CalneZa

Public Module DeviceProperties


    ''' <summary>
    ''' Normalises the incoming path with GetDevice_MainDevice_CompleteFormFullPath_FromUnknown
    ''' before delegating, so a caller holding any form of the path gets the main-device entry;
    ''' every output comes from Get_Properties_ByDeviceName.
    ''' </summary>
    Public Sub Get_MainDevice_Properties_ByDeviceName(ByVal ECTDevicesXMLClassObj As DorroLio.EvmeLor,
                                                      ByVal ECTCommObj As SyneBex,
                                                      ByVal mylines As List(Of String),
                                                      ByVal On_Line_mode As Boolean,
                                                      ByRef SalvaFlagOut As Boolean, 'restituisce un Boolean true se la mappa è stata modificata e va salvata
                                                      ByVal ReadStaticTableStartAddress As Boolean,
                                                      ByVal ForceStaticTableRead As Boolean,
                                                      ByRef LocalDataSet As DataSet,
                                                      ByVal DeviceIsEncrypted As Boolean,
                                                      ByVal IN_DeviceFileFullPathWithMultiDeviceIDIFRequired As String,
                                                      ByRef DeviceKeyWithOrWithoutMultiDeviceID As String)

        Dim DeviceFileFullPath As String
        DeviceFileFullPath = ECTDevicesXMLClassObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(IN_DeviceFileFullPathWithMultiDeviceIDIFRequired)

        Get_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, mylines, On_Line_mode, SalvaFlagOut, ReadStaticTableStartAddress, ForceStaticTableRead,
                                    LocalDataSet,
                                    DeviceIsEncrypted,
                                    DeviceFileFullPath,
                                    DeviceKeyWithOrWithoutMultiDeviceID)

    End Sub

    ''' <summary>
    ''' Preconditions: LocalDataSet must hold CommunicationLineSettings and Microchip tables, and
    ''' Microchip needs a row 0; TabCan and PrgProgrammerHeader need a row 0 whenever they exist.
    ''' DeviceKeyWithOrWithoutMultiDeviceID is written early, but SalvaFlagOut only at the very end,
    ''' so an exception leaves the caller's save flag unchanged.
    ''' </summary>
    Public Sub Get_Properties_ByDeviceName(ByVal ECTDevicesXMLClassObj As DorroLio.EvmeLor,
                                           ByVal ECTCommObj As SyneBex,
                                           ByVal mylines As List(Of String),
                                           ByVal On_Line_mode As Boolean,
                                           ByRef SalvaFlagOut As Boolean, 'restituisce un Boolean true se la mappa è stata modificata e va salvata
                                           ByVal ReadStaticTableStartAddress As Boolean,
                                           ByVal ForceStaticTableRead As Boolean,
                                           ByRef LocalDataSet As DataSet,
                                           ByVal DeviceIsEncrypted As Boolean,
                                           ByVal IN_DeviceFileFullPathWithMultiDeviceIDIFRequired As String,
                                           ByRef DeviceKeyWithOrWithoutMultiDeviceID As String)


        ' Holds the application request ID divided by 8, e.g. 160 for 0x500; every conversion
        ' between it and the stored hex text multiplies or divides by 8.
        Dim AskBaseCANId_Application As Integer
        Dim Applied_BitRate_Application As Integer
        Dim Applied_BitRate_Kernel As Integer
        Dim BitRate_Application As Integer
        Dim BitRate_Kernel As Integer
        ' Stays 0 when CommunicationLineSettings already has ToEcu_Kernel_CAN_Id, so the later
        ' default offered for that CAN_Id field is then "0x0".
        Dim KernelBase As Integer
        Dim ValoreDefaultKernelCanId As String
        Dim LineString_Application As String = ""
        Dim LineString_Kernel As String = ""
        ' Collects every reason to save: each helper that reports a change sets it, and nothing in
        ' the routine clears it again.
        Dim SalvaFlag As Boolean
        SalvaFlag = False

        Dim DeviceCompleteFilePathWithMultiDeviceID As String
        Dim DevMapCl As DeviceMapClass
        DeviceCompleteFilePathWithMultiDeviceID = IN_DeviceFileFullPathWithMultiDeviceIDIFRequired
        DevMapCl = New DeviceMapClass
        DevMapCl.SetDevice(DeviceCompleteFilePathWithMultiDeviceID)
        ' This key is both the ByRef output and the DevIDVAR dictionary key used for the cache
        ' update at the end.
        DeviceKeyWithOrWithoutMultiDeviceID = DevMapCl.GetDeviceKeyWithOrWithoutMultiDeviceId()
        Dim MultiDeviceSpec As String
        ' A non-empty spec selects the multi-device branch; it is cleared below when no matching
        ' row is found, which sends the device down the fixed-ID reads.
        MultiDeviceSpec = DevMapCl.GetMultiDeviceSpec()

        ' richiedi le ram statiche
        DevMapCl.StRequestedLocation = 0
        If LocalDataSet.Tables.Contains("TabCan") AndAlso LocalDataSet.Tables("TabCan").Columns.Contains("CanAdr") Then
            ' Val reads CanAdr as a decimal number, unlike the ValEsa reads of the CAN_Id text
            ' fields.
            AskBaseCANId_Application = Val(LocalDataSet.Tables("TabCan").Rows(0)("CanAdr"))
        End If


        '   caso MULTI-DEVICE
        '   --------------------
        If MultiDeviceSpec <> "" Then
            If LocalDataSet.Tables.Contains("CAN_Id_List") Then
                Dim query() As Data.DataRow
                ' The spec is lowercased and quoted into the filter, so the stored
                ' ToEcu_App_CAN_Id text must be lowercase to match.
                query = LocalDataSet.Tables("CAN_Id_List").Select("ToEcu_App_CAN_Id = '" & MultiDeviceSpec.ToLower & "'")
                ' Both zero matches and several matches are treated as "not found".
                If query.Length = 1 Then
                    DevMapCl.AskBaseCANId_Application = ValEsa(query(0)("ToEcu_App_CAN_Id"))
                    DevMapCl.AnswerBaseCANId_Application = ValEsa(query(0)("App_CAN_Id"))
                    If LocalDataSet.Tables("CAN_Id_List").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        DevMapCl.AskBaseCANId_Kernel = ValEsa(query(0)("ToEcu_Kernel_CAN_Id"))
                        DevMapCl.AnswerBaseCANId_Kernel = ValEsa(query(0)("Kernel_CAN_Id"))
                    Else
                        ' When the list has no kernel columns, the kernel IDs come from CAN_Id row
                        ' 0, which must already exist because that table is only created further
                        ' down.
                        DevMapCl.AskBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))
                        DevMapCl.AnswerBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"))
                    End If

                    ' Brings the matched ID to the divided-by-8 scale: 0x500 (1280) gives 160. The
                    ' implicit Integer conversion rounds any fraction rather than truncating it.
                    AskBaseCANId_Application = DevMapCl.AskBaseCANId_Application / 8

                Else
                    'MultiDeviceSpec non trovato: il device è ancora visibile ma il suo formato è cambiato
                    MultiDeviceSpec = ""
                End If
            Else
                'MultiDeviceSpec non trovato: il device è ancora visibile ma il suo formato è cambiato
                MultiDeviceSpec = ""
            End If
        End If

        '   caso FIXED ID
        '   -------------------

        If Not VerificoEsistenzaCanlineSettings(LocalDataSet) Then SalvaFlag = True
        Dim BitRateIrregular As Boolean = False
        ' Carica_BitRate returns the bit rates, line strings and BitRateIrregular through its
        ' ByRef arguments; an irregular bit rate counts as a change that must be saved.
        ECTDevicesXMLClassObj.Carica_BitRate(LocalDataSet,
                                             BitRate_Application, BitRate_Kernel,
                                             mylines, LineString_Application, LineString_Kernel, Applied_BitRate_Application, Applied_BitRate_Kernel, BitRateIrregular)

        If BitRateIrregular Then SalvaFlag = True

        DevMapCl.LineState_Application = True ' per ora nella mappa tale flag è sempre true
        DevMapCl.LIneState_Kernel = True ' per ora nella mappa tale flag è sempre true

        DevMapCl.BitRate_Application = BitRate_Application
        DevMapCl.BitRate_Kernel = BitRate_Kernel
        DevMapCl.BitRateState_Application = True ' per ora nella mappa tale flag è sempre true
        DevMapCl.BitRateState_Kernel = True ' per ora nella mappa tale flag è sempre true
        DevMapCl.Applied_BitRate_Application = Applied_BitRate_Application
        DevMapCl.Applied_BitRate_Kernel = Applied_BitRate_Kernel

        DevMapCl.LineString_Application = LineString_Application
        DevMapCl.LineString_Kernel = LineString_Kernel


        ' A newly created CAN_Id table has no columns but one empty row, so the field checks below
        ' have a row 0 to work on.
        If Not LocalDataSet.Tables.Contains("CAN_Id") Then
            LocalDataSet.Tables.Add("CAN_Id")
            SalvaFlag = True
            Dim nr As DataRow
            nr = LocalDataSet.Tables("CAN_Id").NewRow
            LocalDataSet.Tables("CAN_Id").Rows.Add(nr)
        End If

        ' Starting default for Kernel_CAN_Id; the legacy branch below may replace it.
        ValoreDefaultKernelCanId = "0x7a0" 'errore comunicazione con cpu danneggiata (CRC errata)

        ' With a known application ID, the request field defaults to that ID times 8 in hex, e.g.
        ' 160 gives "0x500". Here and in the later checks, a False result marks the map for
        ' saving.
        If AskBaseCANId_Application > 0 Then
            If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet,
                                                      "CAN_Id",
                                                      "ToEcu_App_CAN_Id", 10, 255, "0x" & Hex(AskBaseCANId_Application * 8)) Then
            Else
                SalvaFlag = True
            End If
        Else
            If LocalDataSet.Tables.Contains("CAN_Id") AndAlso LocalDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                ' Without a TabCan address, the scale-8 value is recovered from the stored field
                ' instead, e.g. "0x500" gives 160.
                Dim StringaAppCanId As String = Convert.ToString(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
                Dim ret As Boolean = False
                AskBaseCANId_Application = ValTollerante_EsaDecSeparatori(StringaAppCanId, ret) / 8
            End If
        End If

        ''   PER COMPATIBILITa CON VECCHIE ECT's E IMPORTATORE PD
        ''   ----------------------------------------------------

        If LocalDataSet.Tables("CommunicationLineSettings").Columns.Contains("ToEcu_Kernel_CAN_Id") = False Then

            ' Legacy branch, taken only when CommunicationLineSettings lacks ToEcu_Kernel_CAN_Id.
            ' The kernel base starts from the application ID, e.g. 160 gives 1280.
            KernelBase = AskBaseCANId_Application * 8

            ' A TabCan CanAdrProg value overrides the kernel base on the same ×8 scale. Renaming
            ' the column to OLD_CanAdrProg stops this DataSet from matching it again.
            If LocalDataSet.Tables.Contains("TabCan") AndAlso LocalDataSet.Tables("TabCan").Columns.Contains("CanAdrProg") Then
                KernelBase = CInt(Val(LocalDataSet.Tables("TabCan").Rows(0)("CanAdrProg"))) * 8
                LocalDataSet.Tables("TabCan").Columns("CanAdrProg").ColumnName = "OLD_CanAdrProg"
            End If

            If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    ' A header KernelID wins over both: KernelID 1 gives KernelBase 81 ("0x51")
                    ' and a default kernel answer ID of "0x7a1". If the header exists but has no
                    ' KernelID, the default stays "0x7a0".
                    KernelBase = CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID"))) + 80

                    ValoreDefaultKernelCanId = "0x" & Hex(&H7A0 + CInt(Val(LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")))).ToLower

                End If
            Else
                ' Without a programmer header, the default answer ID depends only on the
                ' application ID: 10 or 14 give "0x7a1", any other value gives "0x7a0".
                If AskBaseCANId_Application = 10 OrElse AskBaseCANId_Application = 14 Then
                    ValoreDefaultKernelCanId = "0x7a1" 'errore comunicazione con cpu danneggiata (CRC errata)
                Else
                    ValoreDefaultKernelCanId = "0x7a0" 'errore comunicazione con cpu danneggiata (CRC errata)
                End If
            End If

        End If


        If LocalDataSet.Tables.Contains("PrgProgrammerHeader") Then
            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") = False Then
                SalvaFlag = True
                Dim KernelIDCol As DataColumn
                KernelIDCol = New DataColumn("KernelID", System.Type.GetType("System.Int32"))
                KernelIDCol.DefaultValue = 0
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(KernelIDCol)
                ' The new KernelID is back-filled as ToEcu_Kernel_CAN_Id − 80, the inverse of the
                ' +80 above: 81 gives 1. This happens only if that CAN_Id field already existed,
                ' since it is added further down.
                If LocalDataSet.Tables.Contains("CAN_Id") AndAlso LocalDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                    LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("KernelID") = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id")) - 80
                End If
            End If

            If LocalDataSet.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") = False Then
                SalvaFlag = True
                Dim EcuInfoCol As DataColumn
                EcuInfoCol = New DataColumn("EcuInfo", System.Type.GetType("System.String"))
                EcuInfoCol.DefaultValue = ""
                LocalDataSet.Tables("PrgProgrammerHeader").Columns.Add(EcuInfoCol)
                Dim CalculatedEcuInfoValue As String = ""
                ' EcuInfo is taken from the first MemoryMap row with a non-empty value; if there
                ' is none, the new field is set to "".
                If LocalDataSet.Tables.Contains("MemoryMap") AndAlso LocalDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                    For Each dr As DataRow In LocalDataSet.Tables("MemoryMap").Rows
                        Dim tmp As String = StringaNonNull(dr, "EcuInfo")
                        If tmp <> "" Then
                            CalculatedEcuInfoValue = tmp
                            Exit For
                        End If
                    Next
                End If
                LocalDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo") = CalculatedEcuInfoValue
            End If

            ' These are read straight from row 0, so PhysicalLayer and FrameDelay must already be
            ' in the header; only KernelID and EcuInfo are added above.
            DevMapCl.KernelID = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("KernelID")
            DevMapCl.ProtocolType = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("PhysicalLayer")
            DevMapCl.FrameDelay = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("FrameDelay")
            DevMapCl.EcuInfo = LocalDataSet.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo")
            DevMapCl.NewKernel = True

        Else

            ' Without a programmer header, the kernel fields are zeroed and NewKernel is False.
            DevMapCl.KernelID = 0
            DevMapCl.ProtocolType = 0
            DevMapCl.FrameDelay = 0
            DevMapCl.EcuInfo = ""
            DevMapCl.NewKernel = False

        End If

        ' These three checks run after the defaults are final, so the kernel request default uses
        ' KernelBase and the kernel answer default uses ValoreDefaultKernelCanId as settled above.
        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet,
                                                      "CAN_Id",
                                                      "ToEcu_Kernel_CAN_Id", 10, 255, "0x" & Hex(KernelBase)) Then
        Else
            SalvaFlag = True
        End If

        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet,
                                                          "CAN_Id",
                                                          "App_CAN_Id", 10, 255, "0x7a0") Then
        Else
            SalvaFlag = True
        End If


        If Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet,
                                                          "CAN_Id",
                                                          "Kernel_CAN_Id", 10, 255, ValoreDefaultKernelCanId) Then
        Else
            SalvaFlag = True
        End If

        Dim idesteziNonModificato As Boolean = False

        ' A True out value from either extended-ID helper marks the map for saving; the flag is
        ' reset between the calls so the second result is judged on its own.
        DorroLio.ZenbeDor.AggiungiCampiIdEsteso(LocalDataSet, idesteziNonModificato)
        If idesteziNonModificato Then
            SalvaFlag = True
        End If
        idesteziNonModificato = False
        DorroLio.ZenbeDor.AssegnaFlagIDEsteso(LocalDataSet, DevMapCl, LineString_Application, LineString_Kernel, idesteziNonModificato)
        If idesteziNonModificato Then
            SalvaFlag = True
        End If
        ' Read directly from CAN_Id row 0, so both flag columns must exist once the two helpers
        ' have run.
        DevMapCl.App_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag")
        DevMapCl.Kernel_Extended_CAN_Id_Flag = LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag")

        ' Fixed-ID devices, and multi-device specs that were not found, take all four IDs from
        ' CAN_Id row 0; IDs from a matched CAN_Id_List row are kept.
        If MultiDeviceSpec = "" Then
            DevMapCl.AskBaseCANId_Application = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
            DevMapCl.AnswerBaseCANId_Application = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("App_CAN_Id"))

            DevMapCl.AskBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))
            DevMapCl.AnswerBaseCANId_Kernel = ValEsa(LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"))
        End If

        ' Called only once all four IDs and both extended flags are set on DevMapCl.
        EstrapolaDatiDaIdEsteso(DevMapCl)

        Select Case DevMapCl.LineString_Application

            Case "CAN", "ETHERNET"

                ' For CAN and ETHERNET the ID is divided by 8 and capped at 255: 0x7E0 (2016)
                ' gives 252, while 0x800 (2048) gives 256 and is reset to 0.
                DevMapCl.AskBaseCANId_Application_IDEFI = DevMapCl.AskBaseCANId_Application / 8
                DevMapCl.AskBaseCANId_Kernel_IDEFI = DevMapCl.AskBaseCANId_Kernel / 8

                If DevMapCl.AskBaseCANId_Application_IDEFI > 255 Then
                    DevMapCl.AskBaseCANId_Application_IDEFI = 0
                End If
                If DevMapCl.AskBaseCANId_Kernel_IDEFI > 255 Then
                    DevMapCl.AskBaseCANId_Kernel_IDEFI = 0
                End If


            Case "K-LINE"

                Try
                    ' K-LINE copies the raw IDs; any exception during the assignment leaves 0
                    ' instead.
                    DevMapCl.AskBaseCANId_Application_IDEFI = DevMapCl.AskBaseCANId_Application
                Catch
                    DevMapCl.AskBaseCANId_Application_IDEFI = 0
                End Try
                Try
                    DevMapCl.AskBaseCANId_Kernel_IDEFI = DevMapCl.AskBaseCANId_Kernel
                Catch
                    DevMapCl.AskBaseCANId_Kernel_IDEFI = 0
                End Try

            ' Any other line string leaves both IDEFI values as DevMapCl already held them.
            Case Else
        End Select

        ' Allinea l'informazione con la riga di comando se divese allora usa quella della riga di comando
        If AskBaseCANId_Application <> DevMapCl.AskBaseCANId_Application_IDEFI Then
            AskBaseCANId_Application = DevMapCl.AskBaseCANId_Application_IDEFI
        End If

        ' A False result marks the map for saving. The Microchip row 0 read next must exist with
        ' both columns.
        If CalneZa.EvneZa.Verifica_LSBMSB(LocalDataSet) = False Then
            SalvaFlag = True
        End If
        DevMapCl.LSBMSB = LocalDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")
        DevMapCl.ForceTSAddressToMSBLSB = LocalDataSet.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB")


        ECTDevicesXMLClassObj.DefineSourceRelatedParameters(LocalDataSet, DeviceIsEncrypted, DevMapCl)

        '   Update or add entry with aligned id

        If Not ECTCommObj.DevIDVAR.ContainsKey(DeviceKeyWithOrWithoutMultiDeviceID) Then
            '   Add entry 
            ECTCommObj.DevIDVAR.Add(DeviceKeyWithOrWithoutMultiDeviceID, DevMapCl)
            ' The cache keeps one DeviceMapClass per key. A new key stores DevMapCl itself, not a
            ' clone, and starts with an initialised static table address.
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()
        ElseIf (ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).BitRate_Application <> DevMapCl.BitRate_Application) Or (ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).LineString_Application <> DevMapCl.LineString_Application) Or
            (ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).AskBaseCANId_Application_IDEFI <> DevMapCl.AskBaseCANId_Application_IDEFI) Or (ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).AnswerBaseCANId_Application <> DevMapCl.AnswerBaseCANId_Application) Or (ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).Extended_CAN_Id_MS18BITS_Application <> DevMapCl.Extended_CAN_Id_MS18BITS_Application) Then
            ' se il bit rate (o altra info engineering) non corrisponde allora la cache non è valida
            ' Cancello la tabella statica com'era all'ultima lettura, ne aggiungo una nuova con i dati appena caricati dalla ecuconfigtable
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = DevMapCl.Clone()
            ' A change in bit rate, line string, application IDEFI, answer ID or the extended 18
            ' bits makes the cached static table address stale, so it is reset.
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()
        ElseIf ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.IsOK Then    ' se la taballa statica non è stata cancellata (le informazioni di configurazione vedi sopra) allora mantengo l'indirizzo
            ' Aggiorno il valore di "StaticTableStartAddress" sovrascrivendo
            Dim staddressValue As AddressS = ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Clone
            ' With the settings unchanged and a valid address, the entry is refreshed from a clone
            ' but keeps a copy of the old address, so no new device read is needed.
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = DevMapCl.Clone()
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress = staddressValue.Clone
        Else                                                                                                    ' come se mi fosse arrivato un nuovo file
            ' With the settings unchanged but no valid cached address, the device is handled like
            ' a newly loaded file.
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID) = DevMapCl.Clone()
            ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress.Initialize()
        End If

        '   ********************************************************
        '           acquisizione indirizzo tabella statica
        '   ********************************************************

        '   leggi l'indirizzo della tabella statica se non è già stato acquisito.

        If On_Line_mode Then
            ' The device is queried only when it is online and the read was requested;
            ' ForceStaticTableRead is passed through to SCO_get_indirizzo_inizio_tab_statica.
            If ReadStaticTableStartAddress Then
                Dim LocalAddress As AddressS
                LocalAddress = ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(On_Line_mode, DeviceKeyWithOrWithoutMultiDeviceID, ForceStaticTableRead, True)
                ' A failed read keeps whatever address the cache update above left in place.
                If LocalAddress.IsOK Then
                    ECTCommObj.DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceID).StaticTableStartAddress = LocalAddress
                End If
            End If

        End If


        ' Published only here, after every step has contributed to SalvaFlag.
        SalvaFlagOut = SalvaFlag

    End Sub


    Sub GetMainDevicePropertiesByDeviceIndex(ByVal ECTDevicesXMLClassObj As EvmeLor, ByVal ECTCommObj As SyneBex, ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, ByRef LocalDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean, ByRef devicename As String, ByVal DeviceListindex As Integer)
        ' A negative index returns before any work, so the ByRef outputs and the cache stay
        ' untouched.
        If DeviceListindex < 0 Then Return
        Dim NomeCompletoDeviceTarget = ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(DeviceListindex)
        GetMainDevicePropertiesByDeviceFullName(ECTDevicesXMLClassObj, ECTCommObj, mylines, On_Line_mode, SalvaFlagOut, ReadStaticTableStartAddress, ForceStaticTableRead, LocalDataSet, DeviceIsEncrypted, devicename, NomeCompletoDeviceTarget)
    End Sub

    ' The older callers' form of Get_Properties_ByDeviceName: devicename gets the DevIDVAR key.
    Sub GetMainDevicePropertiesByDeviceFullName(ByVal ECTDevicesXMLClassObj As EvmeLor, ByVal ECTCommObj As SyneBex, ByVal mylines As List(Of String), ByVal On_Line_mode As Boolean, ByRef SalvaFlagOut As Boolean, ByVal ReadStaticTableStartAddress As Boolean, ByVal ForceStaticTableRead As Boolean, ByRef LocalDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean, ByRef devicename As String, ByVal NomeCompletoDeviceTarget As String)
        ' The name is passed on unchanged, without the main-device normalisation that
        ' Get_MainDevice_Properties_ByDeviceName applies.
        Get_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, mylines, On_Line_mode, SalvaFlagOut, ReadStaticTableStartAddress, ForceStaticTableRead, LocalDataSet, DeviceIsEncrypted, NomeCompletoDeviceTarget, devicename)
    End Sub

End Module
