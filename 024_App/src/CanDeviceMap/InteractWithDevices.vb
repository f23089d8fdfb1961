' Builds a DeviceMapClass for the calibration device at a given index and stores a clone of it in
' the DevIDVAR dictionary of servernodeslist(0), keyed by device name. ConfigureCanDevice works
' from a device DataSet: it adds missing tables and columns with computed defaults, writes them
' back into that DataSet, and then reads the settings into the map. RegisterDeviceFromXml reads
' the same kinds of values directly from the editor's device XML object and also sets the ELF and
' address-map fields. Both methods use the editor at index serv and overwrite any existing entry
' with the same name.
Imports CalneZa.CommonModuleAC
Imports Nevron.Chart
Imports TalvaLor, DorroLio
Imports System.Data.SqlClient
Imports DevComponents.TreeGX
Imports CalneZa
Imports CalneZa.StringModule
Imports AppContext
Imports MainApp
Imports MessageHelpers

Namespace CanDeviceMap
Module InteractWithDevices

#Region "Update Device list"

#Region "Map devices"
    ' Update the calibration device list
    Public Sub ConfigureCanDevice(ByVal serv As Int32, ByRef buildclass As System.Data.DataSet, ByVal PreserveKernelId As Boolean, ByRef devname As String, ByVal index As Integer)

        ' The results are the DevIDVAR entry, the name returned through devname, and the new
        ' tables, columns and values added to buildclass. The CAN_Id defaults must be in place
        ' before they are read into DevID further down, so the order of steps matters.
        Dim bitratetemp As Integer
        Dim bittemp As Integer
        Dim CanAdr As Integer
        Dim bitrateapplied_app As Integer
        Dim bitrateapplied_ker As Integer

        Dim linestring_app As String
        Dim linestring_ker As String

        linestring_app = ""
        linestring_ker = ""


        Dim prendiInizio As Long
        prendiInizio = AppShell.fMain.Clock.TickCount


        Dim devidstr As String
        Dim DevID As DeviceMapClass
        Dim tablename As String


        devidstr = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(index)

        devname = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_BaseName(index)

        DevID = New DeviceMapClass
        DevID.SetDevice(devidstr)


        ' The name returned through devname, which is also the registry key, is the one
        ' DeviceMapClass reports after SetDevice. It replaces the base name assigned above.
        devname = DevID.GetDevicename

        DevID.StRequestedLocation = 0

        ' CanAdr stays 0 when TabCan is absent, and Val also gives 0 for a non-numeric cell. In
        ' that case the App ask default below becomes "0x0".
        If buildclass.Tables.Contains("TabCan") Then
            CanAdr = CInt(Val(buildclass.Tables("TabCan").Rows(0)("CanAdr")))
        End If


        bitratetemp = 0
        bittemp = 0

        tablename = "CommunicationLineSettings"

        If Not EFIDbModule.VerificoEsistenzaCanlineSettings(buildclass) Then
        End If

        Dim ResetLinestringVariables As Boolean


        ResetLinestringVariables = False
        ' The bit-rate, applied bit-rate and line-string locals start at 0 and "". DevID receives
        ' whatever this call leaves in them.
        AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.Carica_BitRate(buildclass, bitratetemp, bittemp, MessageBoxer.UseDeviceBitrateAppToSetKernelBitrate, linestring_app, linestring_ker, bitrateapplied_app, bitrateapplied_ker, ResetLinestringVariables)

        If (ResetLinestringVariables) Then
        End If

        DevID.LineState_Application = True
        DevID.LIneState_Kernel = True

        DevID.BitRate_Application = bitratetemp
        DevID.BitRate_Kernel = bittemp

        DevID.BitRateState_Application = True
        DevID.BitRateState_Kernel = True

        DevID.Applied_BitRate_Application = bitrateapplied_app
        DevID.Applied_BitRate_Kernel = bitrateapplied_ker

        DevID.LineString_Application = linestring_app
        DevID.LineString_Kernel = linestring_ker


        Dim dtrow As DataRow
        ' This creates a one-row CAN_Id table so that the later Rows(0) reads and writes on CAN_Id
        ' have a row to work with.
        If Not buildclass.Tables.Contains("CAN_Id") Then
            buildclass.Tables.Add("CAN_Id")
            dtrow = buildclass.Tables("CAN_Id").NewRow()
            buildclass.Tables("CAN_Id").Rows.Add(dtrow)
        End If

        Dim askidfrombaseaddress As String
        Dim OkCanPrgAddingMethod As Boolean

        askidfrombaseaddress = "0x7a0"
        ' The default is CanAdr times 8 in hex. For example, CanAdr 10 gives 80, which is written
        ' as "0x50".
        If Not EFIDbModule.check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(buildclass, "CAN_Id", "ToEcu_App_CAN_Id", 10, 255, "0x" & Hex(CanAdr * 8)) Then
        End If

        Dim autoaddress As Integer

        ' The address derivation runs only when CommunicationLineSettings lacks this column.
        ' Otherwise autoaddress stays 0 and the answer default stays "0x7a0".
        If Not buildclass.Tables("CommunicationLineSettings").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
            autoaddress = CanAdr * 8
            If buildclass.Tables.Contains("TabCan") Then
                If (buildclass.Tables("TabCan").Columns.Contains("CanAdrProg")) Then
                    ' CanAdrProg overrides the CanAdr*8 default. For example, CanAdrProg 12 gives
                    ' 96, written as "0x60".
                    autoaddress = CInt(Val(buildclass.Tables("TabCan").Rows(0)("CanAdrProg"))) * 8
                    ' After the rename, a later call no longer finds CanAdrProg and falls back to
                    ' CanAdr*8 unless KernelID applies.
                    buildclass.Tables("TabCan").Columns("CanAdrProg").ColumnName = "OLD_CanAdrProg"
                End If
            End If
            ' KernelID, when present, overrides both earlier defaults for the kernel ask ID and
            ' also sets the kernel answer ID.
            If buildclass.Tables.Contains("PrgProgrammerHeader") Then
                OkCanPrgAddingMethod = True
                If buildclass.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    ' KernelID is stored as the CAN ID minus 80. For example, KernelID 3 gives 83
                    ' ("0x53") and an answer ID of "0x7a3".
                    autoaddress = CInt(Val(buildclass.Tables("PrgProgrammerHeader").Rows(0)("KernelID"))) + 80
                    ' ToLower makes the text match the lower-case literals used for the other
                    ' answer defaults.
                    askidfrombaseaddress = "0x" & Hex(&H7A0 + CInt(Val(buildclass.Tables("PrgProgrammerHeader").Rows(0)("KernelID")))).ToLower
                End If
            Else
                OkCanPrgAddingMethod = False
                ' With no programmer header, the kernel answer default is chosen from CanAdr
                ' alone: 10 and 14 give "0x7a1", and every other value gives "0x7a0".
                Select Case (CanAdr)
                    Case 10, 14
                        askidfrombaseaddress = "0x7a1"
                    Case Else
                        askidfrombaseaddress = "0x7a0"
                End Select
            End If
        End If

        If buildclass.Tables.Contains("PrgProgrammerHeader") Then

            ' A missing KernelID column is added with default 0 and back-filled from the stored
            ' kernel ask ID by subtracting the same 80 that is added when deriving autoaddress.
            If Not buildclass.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                Dim ColKernelID As DataColumn
                ColKernelID = New DataColumn("KernelID", Type.GetType("System.Int32"))
                ColKernelID.DefaultValue = 0
                buildclass.Tables("PrgProgrammerHeader").Columns.Add(ColKernelID)


                If buildclass.Tables.Contains("CAN_Id") Then
                    If buildclass.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                        buildclass.Tables("PrgProgrammerHeader").Rows(0)("KernelID") = ValEsa(CStr(buildclass.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))) - 80
                    End If
                End If

            End If

            ' A missing EcuInfo column is filled from the first MemoryMap row whose EcuInfo is
            ' non-empty. If there is no such row, or MemoryMap lacks the column, it gets "".
            If Not buildclass.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") Then
                Dim ColKernelID As DataColumn
                ColKernelID = New DataColumn("EcuInfo", Type.GetType("System.String"))
                ColKernelID.DefaultValue = ""
                buildclass.Tables("PrgProgrammerHeader").Columns.Add(ColKernelID)

                Dim EcuInfostr As String
                EcuInfostr = ""

                If buildclass.Tables.Contains("MemoryMap") Then


                    If buildclass.Tables("MemoryMap").Columns.Contains("EcuInfo") Then
                        For Each dter_C As System.Data.DataRow In buildclass.Tables("MemoryMap").Rows
                            Dim itm As String

                            itm = StringaNonNull(dter_C, "EcuInfo")
                            If itm <> "" Then
                                EcuInfostr = itm
                                Exit For
                            End If
                        Next
                    End If

                End If

                buildclass.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo") = EcuInfostr

            End If
            ' KernelID and PhysicalLayer are converted with CType to Byte, so values outside 0–255
            ' make the conversion throw an OverflowException.
            DevID.KernelID = CType(buildclass.Tables("PrgProgrammerHeader").Rows(0)("KernelID"), Byte)
            DevID.ProtocolType = CType(buildclass.Tables("PrgProgrammerHeader").Rows(0)("PhysicalLayer"), Byte)
            DevID.FrameDelay = CType(buildclass.Tables("PrgProgrammerHeader").Rows(0)("FrameDelay"), Integer)
            DevID.EcuInfo = CStr(buildclass.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo"))

            ' NewKernel is True only when a PrgProgrammerHeader table exists. Without one, the
            ' kernel fields are zeroed in the Else branch.
            DevID.NewKernel = True
        Else
            DevID.KernelID = 0
            DevID.ProtocolType = 0
            DevID.FrameDelay = 0
            DevID.EcuInfo = ""
            DevID.NewKernel = False
        End If

        ' These calls supply the defaults computed above for the three remaining CAN_Id columns:
        ' the kernel ask ID from autoaddress, the App answer ID as "0x7a0", and the kernel answer
        ' ID from askidfrombaseaddress.
        If Not EFIDbModule.check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(buildclass, "CAN_Id", "ToEcu_Kernel_CAN_Id", 10, 255, "0x" & Hex(autoaddress)) Then
        End If

        If Not EFIDbModule.check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(buildclass, "CAN_Id", "App_CAN_Id", 10, 255, "0x7a0") Then
        End If

        If Not EFIDbModule.check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(buildclass, "CAN_Id", "Kernel_CAN_Id", 10, 255, askidfrombaseaddress) Then
        End If

        Dim creatoleAICEstese As Boolean
        creatoleAICEstese = False

        ' The extended-ID flag columns read below come from buildclass, so these two calls must
        ' run before those reads.
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.AggiungiCampiIdEsteso(buildclass, creatoleAICEstese)
        If creatoleAICEstese Then
        End If

        creatoleAICEstese = False
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.AssegnaFlagIDEsteso(buildclass, DevID, linestring_app, linestring_ker, creatoleAICEstese)
        If creatoleAICEstese Then
        End If


        DevID.App_Extended_CAN_Id_Flag = CType(buildclass.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag"), Boolean)
        DevID.Kernel_Extended_CAN_Id_Flag = CType(buildclass.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag"), Boolean)

        ' All four IDs are read back from the CAN_Id row rather than from the local defaults, so a
        ' value already stored there is what DevID receives.
        DevID.AskBaseCANId_Application = CInt(ValEsa(CStr(buildclass.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))))
        DevID.AskBaseCANId_Kernel = CInt(ValEsa(CStr(buildclass.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))))
        DevID.AnswerBaseCANId_Application = CInt(ValEsa(CStr(buildclass.Tables("CAN_Id").Rows(0)("App_CAN_Id"))))
        DevID.AnswerBaseCANId_Kernel = CInt(ValEsa(CStr(buildclass.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"))))


        ' This runs after all four base IDs and both extended flags are set on DevID, and before
        ' the IDEFI values are derived from the ask IDs.
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.EstrapolaDatiDaIdEsteso(DevID)

        ' Both the App and Kernel IDEFI values are chosen by the application line string only.
        Select Case (DevID.LineString_Application)
            Case "CAN", "ETHERNET"
                ' "/" is floating-point division, and CType rounds the result to the nearest
                ' integer. For example, 80 gives 10, 83 gives 10.375 and so 10, and 2048 gives
                ' 256, which the check below resets to 0.
                DevID.AskBaseCANId_Application_IDEFI = CType(DevID.AskBaseCANId_Application / 8, Integer)
                DevID.AskBaseCANId_Kernel_IDEFI = CType(DevID.AskBaseCANId_Kernel / 8, Integer)
                If DevID.AskBaseCANId_Application_IDEFI > 255 Then DevID.AskBaseCANId_Application_IDEFI = 0
                If DevID.AskBaseCANId_Kernel_IDEFI > 255 Then DevID.AskBaseCANId_Kernel_IDEFI = 0
            ' On K-LINE the ask IDs are used unchanged, and a failed conversion sets the IDEFI
            ' value to 0.
            Case "K-LINE"
                Try
                    DevID.AskBaseCANId_Application_IDEFI = CType(DevID.AskBaseCANId_Application, Integer)
                Catch ex9 As Exception
                    DevID.AskBaseCANId_Application_IDEFI = 0
                End Try
                Try
                    DevID.AskBaseCANId_Kernel_IDEFI = CType(DevID.AskBaseCANId_Kernel, Integer)
                Catch ex10 As Exception
                    DevID.AskBaseCANId_Kernel_IDEFI = 0
                End Try
            ' Any other line string leaves both IDEFI values as DeviceMapClass sets them.
            Case Else
        End Select


        If CanAdr = CType(DevID.AskBaseCANId_Application_IDEFI, Integer) Then
        Else
            CanAdr = CType(DevID.AskBaseCANId_Application_IDEFI, Integer)
        End If


        If Not EvneZa.Verifica_LSBMSB(buildclass) Then
        End If

        ' The Microchip row is read after Verifica_LSBMSB has been called on the same DataSet.
        DevID.LSBMSB = CType(buildclass.Tables("Microchip").Rows(0)("MC_LSBMSB"), Boolean)
        DevID.ForceTSAddressToMSBLSB = CType(buildclass.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB"), Boolean)

        ' The shared display data receives the fully populated DevID together with the
        ' PreserveKernelId choice before DevID is stored.
        AppConstants.VectorDisplayHost.SharedData.DefineSourceRelatedParameters(buildclass, PreserveKernelId, DevID)

        ' For a new name, a fresh entry is added first. The assignment after this block replaces
        ' it with a clone of DevID, so the registry never holds the local DevID object itself.
        If Not (AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR.ContainsKey(devname)) Then
            Dim clsADV As DeviceMapClass
            clsADV = New DeviceMapClass
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR.Add(devname, clsADV)
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).StaticTableStartAddress.Initialize()
        End If
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname) = CType(DevID.Clone(), DeviceMapClass)
        ' Initialize is called again on the stored clone's StaticTableStartAddress, not on DevID.
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).StaticTableStartAddress.Initialize()


    End Sub

    ' Update the calibration device list
    Public Sub RegisterDeviceFromXml(ByVal serv As Int32, ByRef devname As String, ByVal index As Integer)

        ' This fills the same DeviceMapClass fields from the XML object at index, with no DataSet,
        ' no defaults and no extended-ID step. It then stores a clone in DevIDVAR under the name
        ' from GetDevicename.
        Dim devidstr As String
        Dim DevID As DeviceMapClass

        devidstr = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(index)

        DevID = New DeviceMapClass
        DevID.SetDevice(devidstr)

        devname = DevID.GetDevicename

        DevID.StRequestedLocation = 0

        DevID.LineState_Application = CType(True, Boolean)
        DevID.LIneState_Kernel = CType(True, Boolean)

        DevID.LineString_Application = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_LineString_Application(index)
        DevID.LineString_Kernel = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_LineString_Kernel(index)

        DevID.BitRateState_Application = CType(True, Boolean)
        DevID.BitRateState_Kernel = CType(True, Boolean)

        DevID.BitRate_Application = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_BitRate(index)
        DevID.BitRate_Kernel = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_BitRate_Kernel(index)


        DevID.Applied_BitRate_Application = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_Applied_BitRate(index)
        DevID.Applied_BitRate_Kernel = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_Applied_BitRate_Kernel(index)

        DevID.AskBaseCANId_Application = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_ToEcu_App_CAN_Id(index)
        DevID.AskBaseCANId_Kernel = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_ToEcu_Kernel_CAN_Id(index)

        ' This uses the same IDEFI derivation as ConfigureCanDevice, including the rounding after
        ' division by 8 and the reset to 0 above 255. Here it runs before the answer IDs are set,
        ' which the derivation does not use.
        Select Case (DevID.LineString_Application)
            Case "CAN", "ETHERNET"
                DevID.AskBaseCANId_Application_IDEFI = CType(DevID.AskBaseCANId_Application / 8, Integer)
                DevID.AskBaseCANId_Kernel_IDEFI = CType(DevID.AskBaseCANId_Kernel / 8, Integer)
                If DevID.AskBaseCANId_Application_IDEFI > 255 Then DevID.AskBaseCANId_Application_IDEFI = 0
                If DevID.AskBaseCANId_Kernel_IDEFI > 255 Then DevID.AskBaseCANId_Kernel_IDEFI = 0
            Case "K-LINE"
                Try
                    DevID.AskBaseCANId_Application_IDEFI = CType(DevID.AskBaseCANId_Application, Integer)
                Catch ex9 As Exception
                    ' A failed K-LINE conversion is logged through SuperDebugPrint, and the IDEFI
                    ' value falls back to 0.
                    SuperDebugPrint(ex9.Message)
                    DevID.AskBaseCANId_Application_IDEFI = 0
                End Try
                Try
                    DevID.AskBaseCANId_Kernel_IDEFI = CType(DevID.AskBaseCANId_Kernel, Integer)
                Catch ex10 As Exception
                    SuperDebugPrint(ex10.Message)
                    DevID.AskBaseCANId_Kernel_IDEFI = 0
                End Try
            Case Else
        End Select

        DevID.AnswerBaseCANId_Application = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_App_CAN_Id(index)
        DevID.AnswerBaseCANId_Kernel = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_Kernel_CAN_Id(index)
        DevID.LSBMSB = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_MC_LSBMSB(index)
        DevID.ForceTSAddressToMSBLSB = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_MC_ForceTSAddressToMSBLSB(index)

        If Not (AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR.ContainsKey(devname)) Then
            Dim clsADV As DeviceMapClass
            clsADV = New DeviceMapClass
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR.Add(devname, clsADV)
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).StaticTableStartAddress.Initialize()
        End If

        ' This is the same store step as in ConfigureCanDevice: a clone replaces any existing
        ' entry, and its StaticTableStartAddress is initialized.
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname) = CType(DevID.Clone(), DeviceMapClass)
        AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).StaticTableStartAddress.Initialize()

        ' The ELF fields are set on the stored clone, not on DevID. A non-empty ELF name marks the
        ' entry ELF-oriented and copies both validation flags from the XML.
        If AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_ElfEstNameDevice(index) <> "" Then
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).ElfOriented = True
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).ElfIsFullyValidated = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_ELFIsFullyValidated(index)

            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).DescriptorsAreValidated = AppState.CalibEditors(serv).CalibECTDevicesXMLClassObj.GetDevice_DescriptorsAreValidated(index)
        Else
            ' ElfOriented is not set here, so it keeps the value the clone carried over from
            ' DevID.
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).ElfIsFullyValidated = False
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).DescriptorsAreValidated = False
        End If


        ' ELF-oriented entries map addresses through EnterpriseTable, and all others map them
        ' through StaticTable.
        If AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).ElfOriented Then
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).AddressMapLocation = LocationType.EnterpriseTable
        Else
            AppState.CalibEditors(serv).servernodeslist(0).ECTCommObj.DevIDVAR(devname).AddressMapLocation = LocationType.StaticTable
        End If


    End Sub
#End Region

#End Region


End Module
End Namespace
