' Finds which child descriptor of a known device loads cleanly onto that device's communication
' entry, and decodes calibration selector variables to tell which calibration types are active.
' ScanForDevices2 reloads the device list and tries the child descriptor indices that follow the
' device's base index. It stops at the first child that leaves SourceError at 0 with a valid
' static table address, then reloads the base descriptor onto the same entry.
' GetCurrentDescriptorECU reads each selector from ECU memory at an absolute address that starts
' from IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore. GetCurrentDescriptorFILE
' decodes the same selectors from a calibration byte buffer. The device database interface stored
' by the constructor is handed to every loader call.
Imports CalneZa

Public Class ECTScanForDevice : Implements IDisposable

    'Dichiarazione variabili 

    ' Flag: has Dispose already been called? 
    Protected disposed As Boolean = False

    ' Insieme delle interfacce comunicazione disponibili
    Private MySparesLinkInterfaces As List(Of String)

    'Interface con il Data Base dei devices
    Private MyXMLDBServer As RemotableInterfaceLib.RemoteDeviceManagementInterface

    ' applicativo padre
    Private MyMDIParent As Form


    ''' <summary>
    ''' Returns True only when a child descriptor was applied successfully, and then
    ''' FoundSourceIDValue and FoundDeviceIndex describe that child. FoundDeviceIndex is left
    ''' untouched on failure. EcuInfoIsValid keeps the result for the last child that was read. The
    ''' frmMDI and CommonMenu arguments are not read here.
    ''' </summary>
    Public Function ScanForDevices2(ByVal frmMDI As Form, _
                                    ByVal CommonMenu As DataSet, _
                                    ByVal ECTCommObj As SyneBex, _
                                    ByVal ECTDevicesXMLClassObj As EvmeLor, _
                                    ByVal MyTitle As String, _
                                    ByVal devicename As String, _
                                    ByRef FoundSourceIDValue As String, ByRef FoundDeviceIndex As Integer, ByRef EcuInfoIsValid As Boolean) As Boolean


        ' Progress window, created only when there are more than two children; it stays Nothing
        ' otherwise, and every use checks for that.
        Dim CanaliDisponibili As BarForm = Nothing

        Dim BaseDatabasePathfile As String
        Dim CIndex As Integer
        Dim ChildrenCount As Integer
        Dim BaseDeviceIndex As Integer
        Dim ECTDescriptorDataSet As DataSet = Nothing

        Dim ChildIndex As Integer
        Dim ChildDataSet As DataSet

        Dim ChildDeviceIndex As Integer

        Dim devinfo As Boolean

        ' The interface list is rebuilt on each call with the same three link names and passed to
        ' every properties load below.
        MySparesLinkInterfaces = New List(Of String)
        MySparesLinkInterfaces.Add("CAN")
        MySparesLinkInterfaces.Add("K-LINE")
        MySparesLinkInterfaces.Add("ETHERNET")


        ' Stays False unless a child passes both checks after its properties are loaded.
        Dim ret As Boolean = False
        'Azzero l'ID della sorgente di programmazione 
        FoundSourceIDValue = ""

        ' ricarico la lista dei devices

        ECTDevicesXMLClassObj.LoadDeviceList(MyMDIParent, MyXMLDBServer, MyTitle, False, False, False)


        ' An empty name or one missing from DevIDVAR skips all work, so the method returns False
        ' with FoundSourceIDValue already cleared.
        If devicename <> "" AndAlso ECTCommObj.DevIDVAR.ContainsKey(devicename) Then

            ' The descriptor file is the device path, a backslash, the extended name and ".XML".
            Dim PrimaryDeviceDescriptorXMLPathFile = ECTCommObj.DevIDVAR(devicename).GetDevicepath() + "\" + ECTCommObj.DevIDVAR(devicename).GetDeviceExtendedName() + ".XML"

            Dim EcuInfo2 As String = ECTCommObj.DevIDVAR(devicename).EcuInfo

            ' ottiene informazione prima periferica

            CIndex = ECTDevicesXMLClassObj.GetDevice_BaseIndex(PrimaryDeviceDescriptorXMLPathFile)

            ' A negative base index means the descriptor is not in the loaded list, so nothing is
            ' scanned.
            If CIndex >= 0 Then

                ' compone il nome del database di base

                BaseDatabasePathfile = GetPath(PrimaryDeviceDescriptorXMLPathFile) + "\" + ECTDevicesXMLClassObj.GetDevice_BaseName(CIndex) + "." + ECTCommObj.DevIDVAR(devicename).SourceName + ".XML"
                ' The base database name joins the base name with the device's SourceName. If that
                ' file is missing, Return Nothing yields False for this Boolean function.
                If Not System.IO.File.Exists(BaseDatabasePathfile) Then
                    Return Nothing
                End If
                ' ottiene l'indice della periferica

                BaseDeviceIndex = ECTDevicesXMLClassObj.GetDevice_Index(BaseDatabasePathfile)
                '==========================================================================================================================
                'Carico la lista delle periferiche "figlie" della periferica prescelta
                '==========================================================================================================================

                If BaseDeviceIndex >= 0 Then

                    ' The children occupy the indices right after CIndex. For example, CIndex 10
                    ' with 3 children gives the candidates 11, 12 and 13.
                    ChildrenCount = ECTDevicesXMLClassObj.GetDevice_ChildrenCount(CIndex)

                    ' With exactly one child the whole block is skipped, including the final
                    ' reload of the base descriptor. With zero children the loop does nothing, but
                    ' the base descriptor is still reloaded.
                    If ChildrenCount <> 1 Then


                        ' sono molte le periferiche

                        If ChildrenCount > 2 Then
                            ' The window's maximum is the child count, and each child read
                            ' successfully sets the bar to its 1-based position. DoEvents lets the
                            ' window paint before the loop starts.
                            CanaliDisponibili = New BarForm(ECTDevicesXMLClassObj.GetDevice_BaseName(CIndex))
                            CanaliDisponibili.Show()
                            CanaliDisponibili.Refresh()
                            CanaliDisponibili.SetMax(ChildrenCount, False)
                            CanaliDisponibili.MyMessageVisibility(True)
                            CanaliDisponibili.SetMessage("")
                            CanaliDisponibili.MyNumberVisibility(True)
                            Application.DoEvents()
                        End If

                        ' se sono per esempio sette rifaccio la lista

                        For ChildIndex = 1 To ChildrenCount ' VARIABILE locale che serve per interare su tutti i child

                            ChildDataSet = New DataSet

                            ' calcola l'indice della periferica

                            ChildDeviceIndex = CIndex + ChildIndex

                            ' The base database may itself sit inside the child range. Its index
                            ' is skipped, so with CIndex 10 and BaseDeviceIndex 12, only 11 and 13
                            ' are tried.
                            If ChildDeviceIndex <> BaseDeviceIndex Then

                                ' prende la descrizione XML della periferica figlia

                                If ECTDevicesXMLClassObj.MyReadXML_device_MACRO(MyMDIParent, MyXMLDBServer, ChildDataSet, ChildDeviceIndex, _
                                                 False, _
                                                 0, _
                                                 False, False, 0, 0, _
                                                 True, False, False, False) = True Then

                                    ' Shows the child's file name and its position, and pumps
                                    ' messages so the cancel request checked below can be seen.
                                    If CanaliDisponibili IsNot Nothing Then
                                        CanaliDisponibili.SetMessage(IO.Path.GetFileName(ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(ChildDeviceIndex)))
                                        CanaliDisponibili.UpdateNumber(ChildIndex, -1)
                                        Application.DoEvents()
                                    End If

                                    ' Reset for each child so the value never comes from an
                                    ' earlier candidate.
                                    EcuInfoIsValid = False
                                    ' verify the comparability of the selected path reagrding the old one
                                    If ChildDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                        ' Compares only row 0 of PrgProgrammerHeader, with a null
                                        ' value converted by StringaNonNull, against the EcuInfo
                                        ' stored on the device. A descriptor without that table
                                        ' counts as compatible.
                                        EcuInfoIsValid = CalneZa.StringModule.StringaNonNull(ChildDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")) = EcuInfo2
                                    Else
                                        EcuInfoIsValid = True
                                    End If


                                    ' lo ricarico perchè sul canale viene caricato sempre l'activated selector
                                    ECTCommObj.DevIDVAR(devicename).SourceError = 1 ' reset
                                    ' SourceError is set to 1 just before this call. A later 0 can
                                    ' therefore only come from this load, which is what the
                                    ' success test relies on.
                                    DeviceProperties.GetMainDevicePropertiesByDeviceIndex(ECTDevicesXMLClassObj, ECTCommObj, MySparesLinkInterfaces, True, False, True, True, ChildDataSet, devinfo, devicename, ChildDeviceIndex)

                                    ' Both operands of And are always evaluated. Success needs a
                                    ' cleared error and a usable static table start address.
                                    If (ECTCommObj.DevIDVAR(devicename).SourceError = 0) And _
                                        (ECTCommObj.DevIDVAR(devicename).StaticTableStartAddress.IsOK) Then

                                        ret = True

                                        ' The first qualifying child wins, and the loop ends
                                        ' without trying the higher indices.
                                        FoundSourceIDValue = ECTCommObj.DevIDVAR(devicename).SourceIDValue
                                        FoundDeviceIndex = ChildDeviceIndex
                                        Exit For
                                    End If

                                End If

                                ' dispose dell'oggetto non più usato
                                ChildDataSet.Dispose()

                                ' ritorna false in caso di cancellamento
                                If (CanaliDisponibili IsNot Nothing) AndAlso CanaliDisponibili.EscapeInProgressBar Then
                                    ' Cancelling from the progress window ends the scan with ret
                                    ' still False, although the base descriptor is still reloaded
                                    ' below.
                                    Exit For
                                End If
                            End If

                        Next

                        ' dispose finestra
                        If (CanaliDisponibili IsNot Nothing) Then
                            ' The window is closed before the base descriptor reload, whether the
                            ' loop finished, succeeded or was cancelled.
                            CanaliDisponibili.Close()
                            CanaliDisponibili.Dispose()
                            CanaliDisponibili = Nothing
                        End If

                        ' Prendo il Descrittore dell'ECU
                        ECTDescriptorDataSet = New DataSet

                        ' prende la descrizione XML della periferica

                        If ECTDevicesXMLClassObj.MyReadXML_device_MACRO(MyMDIParent, MyXMLDBServer, ECTDescriptorDataSet, BaseDeviceIndex, _
                                          False, _
                                          0, _
                                          False, False, 0, 0, _
                                           True, devinfo, False, False) = True Then
                            ' Carico sul canale 2 il descrittore dell'ECU
                            DeviceProperties.GetMainDevicePropertiesByDeviceIndex(ECTDevicesXMLClassObj, ECTCommObj, MySparesLinkInterfaces, True, False, True, True, ECTDescriptorDataSet, devinfo, devicename, BaseDeviceIndex)
                        End If


                        ' The base descriptor reload runs after every scan, successful or not. Its
                        ' devinfo comes from the last child load and is passed both to the read
                        ' and to the properties call.
                        ECTDescriptorDataSet.Dispose()

                    End If

                End If
            End If

        End If

        ' The return value reflects only the child scan, not whether the base descriptor reload
        ' succeeded.
        Return ret

    End Function

    ''' <summary>
    ''' Collects, in upper case, the ID of every CalibrationTypes row of the category whose selector
    ''' value read from the ECU equals the row's SelectorVariableValue. SelectorIsEnabled turns True
    ''' once any selector read succeeds. If the table has no SelectorVariableOffset column, the list
    ''' is empty.
    ''' </summary>
    Public Function GetCurrentDescriptorECU(ByVal on_line_mode As Boolean, _
                                            ByVal ECTCommObj As SyneBex, _
                                            ByVal ECTDevicesXMLClassObj As EvmeLor, _
                                            ByVal DeviceBaseName As String, _
                                            ByVal db As DataSet, ByVal category As Integer, ByVal Calibration1basedIndex As Integer, _
                                            ByRef SelectorIsEnabled As Boolean) As List(Of String)

        ' vaiablili di lavoro del ciclo FOR
        Dim localarray() As DataRow
        Dim i As Integer
        Dim localRow As DataRow

        Dim ActiveCaliId As String
        Dim ActiveCaliOffset As String

        Dim AMM_SelectorOffset As CalneZa.AddressS
        Dim AMM_InstanceStartAddress As CalneZa.AddressS
        Dim selectorByteSize As Integer
        Dim selectorByteValue As Integer

        SelectorIsEnabled = False

        ' Assigning the function name sets the return value, so the new list is what callers
        ' receive even when nothing matches.
        GetCurrentDescriptorECU = New List(Of String)

        If (db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset")) Then
            ' The category is joined into a DataTable filter expression, so a category of 3 gives
            ' "Category=3".
            localarray = db.Tables("CalibrationTypes").Select("Category=" & category)
            For i = 0 To localarray.Length - 1


                localRow = localarray(i)
                ActiveCaliId = CStr(localRow.Item("ID"))

                Try
                    ActiveCaliOffset = CStr(localRow.Item("SelectorVariableOffset"))
                    selectorByteSize = CInt(localRow.Item("SelectorVariableSize"))
                    selectorByteValue = CInt(localRow.Item("SelectorVariableValue"))
                    ' And evaluates both sides. Rows with an empty offset or a size of 0 are
                    ' skipped without any read. A DBNull in any of the three selector columns
                    ' makes the conversion throw, which is logged and the row skipped.
                    If ActiveCaliOffset <> "" And selectorByteSize > 0 Then
                        AMM_SelectorOffset = New CalneZa.AddressS
                        ' This start address comes from the selected downloadable calibration and
                        ' does not depend on localRow, so every row of the loop recomputes the
                        ' same value.
                        AMM_SelectorOffset = Me.IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore(on_line_mode, ECTCommObj, ECTDevicesXMLClassObj, DeviceBaseName, db, category, Calibration1basedIndex)
                        If AMM_SelectorOffset.IsOK Then

                            ' Resolves the row's selector offset. The address actually read is the
                            ' sum of both values, for example 0x8000 + 0x10 = 0x8010.
                            AMM_InstanceStartAddress = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, localRow, "SelectorVariableOffset")

                            If AMM_InstanceStartAddress.IsOK Then

                                Dim actiVariableCaliName As Integer
                                Dim activariablevalue As UInt64
                                Dim memobj() As Byte = {}


                                ' Reads selectorByteSize bytes at the summed address. The decoded
                                ' value comes back in activariablevalue.
                                If ECTCommObj.SCO_ReadDataCAN(on_line_mode, DeviceBaseName, _
                                    AMM_SelectorOffset.ReadOnlyAddressValue + AMM_InstanceStartAddress.ReadOnlyAddressValue, _
                                    selectorByteSize, _
                                    actiVariableCaliName, _
                                    activariablevalue, memobj) Then

                                    ' A successful read enables selector handling even when the
                                    ' value does not match.
                                    SelectorIsEnabled = True
                                    If activariablevalue = selectorByteValue Then
                                        GetCurrentDescriptorECU.Add(ActiveCaliId.ToUpper)
                                    End If

                                End If

                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An exception in one row, including an out-of-range calibration index from
                    ' the address lookup, is logged and the loop moves on to the next row.
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try

            Next

        End If
    End Function

    ''' <summary>
    ''' Returns the AMM start address of the Calibration1basedIndex-th downloadable MemoryMap entry
    ''' of the category. The entries are ordered by Counter. On any early exit the freshly
    ''' initialized address is returned instead.
    ''' </summary>
    Public Function IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittore(ByVal on_line_mode As Boolean, _
                                            ByVal ECTCommObj As SyneBex, _
                                            ByVal ECTDevicesXMLClassObj As EvmeLor, _
                                            ByVal DeviceBaseName As String, _
                                            ByVal db As DataSet, ByVal category As Integer, ByVal Calibration1basedIndex As Integer) As CalneZa.AddressS

        ' Initialized up front so every early return has a defined value for IsOK to test.
        Dim SelectedCalibrationAbsoluteAddressS As New CalneZa.AddressS
        SelectedCalibrationAbsoluteAddressS.Initialize()



        Dim XA_AMMStartAddress As CalneZa.AddressS = New CalneZa.AddressS
        Dim XA_StaticTableStartAddress As CalneZa.AddressS = New CalneZa.AddressS
        Dim XA_MinAddres As CalneZa.AddressS = New CalneZa.AddressS

        Dim eolcodtext As String

        Dim bE_status_text As String
        Dim cpversion As String

        eolcodtext = ECTCommObj.ContenutoCampoGetPassSt(db)
        cpversion = ECTCommObj.DevIDVAR(DeviceBaseName).CpVersion

        bE_status_text = ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(db)

        ' direct access variable named definition
        Dim aDT As DataTable = db.Tables("MemoryMap")
        Dim ECTEcuLocalDBCallibrModelArray() As DataRow

        ' Str puts a leading space before positive numbers, giving "CalibrationType= 3". The
        ' filter still parses, and the sort by Counter fixes which entry a given 1-based index
        ' means.
        ECTEcuLocalDBCallibrModelArray = db.Tables("MemoryMap").Select("CalibrationType=" & Str(category), "Counter ASC")

        ' inizializzazione insieme calibrazioni
        Dim ClibrDownload(-1) As DataRow
        ' An upper bound of -1 makes each array start empty, with Length 0.
        Dim ClibrUpload(-1) As DataRow
        Dim ClibrEdit(-1) As DataRow
        Dim ClibrExp(-1) As DataRow


        ' calcola gli insiemi come somma di altri
        ECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(ECTEcuLocalDBCallibrModelArray, category, ClibrDownload, ClibrUpload, ClibrEdit, ClibrExp)

        ' With no downloadable entry there is nothing to index, so the initialized address is
        ' returned.
        If ClibrDownload.Length = 0 Then
            Return SelectedCalibrationAbsoluteAddressS
        End If


        ' ottiene l'indirizzo linea e costruisce il lookup

        If ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(on_line_mode, DeviceBaseName, False).IsOK = False Then
            Return SelectedCalibrationAbsoluteAddressS
        End If


        If aDT.Columns.Contains("XA_AMMStartAddress") Then


            ' The 1-based index maps to element index - 1, so 1 picks the first downloadable
            ' entry. An index of 0 or above the entry count throws IndexOutOfRangeException.
            SelectedCalibrationAbsoluteAddressS = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, ClibrDownload(Calibration1basedIndex - 1), "XA_AMMStartAddress")
            If SelectedCalibrationAbsoluteAddressS.IsOK = False Then
            End If

        End If
        ' Without an XA_AMMStartAddress column in MemoryMap, the initialized address is returned.
        Return SelectedCalibrationAbsoluteAddressS


    End Function

    ''' <summary>
    ''' Works offline: it returns the ID, in its original case, of the first category row whose
    ''' selector decoded from CalibrationBuffer matches SelectorVariableValue. It returns "" when
    ''' none matches or the column is absent.
    ''' </summary>
    Public Function GetCurrentDescriptorFILE(ByVal on_line_mode As Boolean, _
                                        ByVal ECTCommObj As SyneBex, _
                                        ByVal ECTDevicesXMLClassObj As EvmeLor, _
                                        ByVal DeviceBaseName As String, _
                                        ByVal db As DataSet, ByVal category As Integer, ByVal CalibrationBuffer() As Byte, _
                                        ByRef SelectorIsEnabled As Boolean) As String

        Dim localarray() As DataRow
        Dim i As Integer
        Dim localRow As DataRow

        Dim ActiveCaliId As String
        Dim ActiveCaliOffset As String

        Dim AMM_SelectorOffset As CalneZa.AddressS

        Dim selectorByteSize As Integer
        Dim selectorByteValue As Integer

        Dim actiVariableCaliName As UInt64

        SelectorIsEnabled = False

        If (db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset")) Then
            localarray = db.Tables("CalibrationTypes").Select("Category=" & category)
            For i = 0 To localarray.Length - 1


                localRow = localarray(i)
                ActiveCaliId = CStr(localRow.Item("ID"))

                Try
                    ActiveCaliOffset = CStr(localRow.Item("SelectorVariableOffset"))
                    selectorByteSize = CInt(localRow.Item("SelectorVariableSize"))
                    selectorByteValue = CInt(localRow.Item("SelectorVariableValue"))

                    ' Same filter as the ECU variant. A row with an empty offset or zero size is
                    ' never decoded.
                    If ActiveCaliOffset <> "" And selectorByteSize > 0 Then

                        ' Here the row's resolved selector offset is used directly as a byte
                        ' offset into the buffer, with no calibration start address added.
                        AMM_SelectorOffset = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, localRow, "SelectorVariableOffset")

                        If AMM_SelectorOffset.IsOK Then

                            ' estrapola su un array la variabile dell'attiva

                            Dim DescriptorSelectorByteBuffer() As Byte = New Byte(selectorByteSize) {}
                            ' The work buffer has selectorByteSize + 1 elements, and the copy
                            ' starts at element 1, so element 0 is never used. ConstrainedCopy
                            ' throws when the source range runs past the buffer; the outer handler
                            ' logs this and the row is skipped.
                            Array.ConstrainedCopy(CalibrationBuffer, CType(AMM_SelectorOffset.ReadOnlyAddressValue(), Integer), DescriptorSelectorByteBuffer, 1, selectorByteSize)


                            ' Calcola il descrittore attivo  
                            Try
                                actiVariableCaliName = 0
                                Dim ijk As Integer
                                ' When LSBMSB is set, the selector is decoded with buffer element
                                ' 1 as the least significant byte. Otherwise element 1 is the most
                                ' significant byte.
                                If ECTCommObj.DevIDVAR(DeviceBaseName).LSBMSB Then
                                    ijk = selectorByteSize


                                    ' The loop runs from the highest element down to element 2,
                                    ' shifting left by 8 bits each time. With size 2, elements
                                    ' [1]=0x34 and [2]=0x12 give 0x12, then 0x1200, then 0x1234
                                    ' once element 1 is added below.
                                    Do While ijk >= 2
                                        actiVariableCaliName += DescriptorSelectorByteBuffer(ijk)
                                        actiVariableCaliName = actiVariableCaliName * 256
                                        ijk -= 1
                                    Loop

                                    actiVariableCaliName += DescriptorSelectorByteBuffer(ijk)
                                Else


                                    ' This is the big-endian order. After a completed For loop,
                                    ' ijk equals selectorByteSize. With size 2, [1]=0x12 and
                                    ' [2]=0x34 give 0x1200, then 0x1234.
                                    For ijk = 1 To CShort(selectorByteSize - 1)
                                        actiVariableCaliName += DescriptorSelectorByteBuffer(ijk)
                                        actiVariableCaliName = actiVariableCaliName * 256
                                    Next
                                    ' With size 1 the For loop body never runs and ijk stays 1, so
                                    ' the single byte is the whole value in both byte orders.
                                    actiVariableCaliName += DescriptorSelectorByteBuffer(ijk)

                                End If

                                ' SelectorIsEnabled turns True only after the decode succeeds. A
                                ' selector wider than 8 bytes overflows the UInt64, lands in the
                                ' inner Catch and leaves this flag unchanged.
                                SelectorIsEnabled = True
                                If actiVariableCaliName = selectorByteValue Then
                                    Return ActiveCaliId
                                End If
                            Catch ex As Exception
                                ' avoid overflow in case of mismatch between calibration variable size and eolcod descriptor size
                                actiVariableCaliName = 0
                            End Try

                        End If
                    End If
                Catch ex As Exception
                    ' Errors from the column conversions or the buffer copy are logged, and the
                    ' next row is tried.
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try

            Next

        End If
        ' Reached when no row matched, including when the column is absent.
        Return ""
    End Function

#Region "startup-shutdown"

    ''' <summary>
    ''' Only the database interface is kept. ApplicationId is not stored.
    ''' </summary>
    Public Sub New(ByVal ApplicationId As String, ByVal MyXMLDBServer_in As RemotableInterfaceLib.RemoteDeviceManagementInterface)
        ' Update the pointer to the Interface con il Data Base
        MyXMLDBServer = MyXMLDBServer_in
    End Sub

    ' Public implementation of Dispose pattern callable by consumers. 
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The finalizer is suppressed because the class defines no finalizer work.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Protected implementation of Dispose pattern. 
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Holds no resources of its own, so disposing only sets the flag, and any later call
        ' returns at once.
        If disposed Then Return

        disposed = True
    End Sub
#End Region


End Class
