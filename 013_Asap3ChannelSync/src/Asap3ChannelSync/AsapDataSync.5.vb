' Builds a device's live-data model from an opened configuration DataSet and the ECU.
' EnableCalibration links each calibration type to its memory-map row and to descriptor rows that
' carry an ASAP name, and marks it Enabled; LoadCalibrations then works only on enabled types.
' LoadChannels fills Device.channelsDictionary with one channel per named row of the Channels
' table. For each enabled calibration, LoadCalibrations resolves addresses and settings, checks
' the table password, picks a descriptor, reads the E2ROM and RAM images through DownloadRange and
' DownloadBlocks, and fills Device.calibrationItemsDictionary. Failures are reported through ByRef
' flags that are only ever set to False.
Imports Asap3ClassLibrary
Imports TalvaLor, DorroLio
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa

Namespace Asap3ChannelSync
Partial Module AsapDataSync


    ''' <summary>
    ''' Map password handed to ApriMappa when a protected table is opened; whether it is non-empty
    ''' is also passed to the password-flag lookup in LoadCalibrations. It is not assigned in this
    ''' module.
    ''' </summary>
    Private MapPassword As String

    ''' <summary>
    ''' Returns True only when a memory-map row exists for IDcalib and at least one CalibrationTypes
    ''' row of that category has a named ASAP entry. The memory-map row is stored even when the
    ''' result is False, and AsapDescriptors is appended to, never cleared.
    ''' </summary>
    Public Function EnableCalibration(ByVal dbDataSet As System.Data.DataSet, ByVal IDcalib As Integer) As Boolean
        ' Result flag; it turns True once any descriptor row qualifies.
        Dim QFCalibration_Found As Boolean = False
        Dim Address_Found As Boolean = False                                                        'Address fo XA_AMMStartAddress and XA_AMMStopAddress has been found
        ' Only the first MemoryMap row whose CalibrationType matches is kept; later matches are
        ' ignored.
        For Each row As System.Data.DataRow In dbDataSet.Tables("MemoryMap").Rows                   'looks for calibration name into the memory map table
            If CInt(row("CalibrationType")) = IDcalib Then                                          'in file it found the right calibration addwes
                Device.Calibration(IDcalib).CalibrationMemoryMapRow = row
                Address_Found = True
                Exit For
            End If
        Next
        ' Without a memory-map row the descriptor search is skipped, and the calibration stays
        ' disabled.
        If Address_Found = False Then                                                               'in file it DIDN'T found the right calibration addwes
            Return QFCalibration_Found
        Else

            For Each row_ctrptr As System.Data.DataRow In dbDataSet.Tables("CalibrationTypes").Rows       'looks for calibration type

                ' A category can own several CalibrationTypes rows; each may become a descriptor,
                ' and LoadCalibrations later asks the user to choose when there is more than one.
                If CInt(row_ctrptr.Item("Category")) = IDcalib Then

                    ' Any table whose name begins with "Calibration" and has an ASAPName column is
                    ' searched, so the lookup does not depend on one fixed table name.
                    For Each table As System.Data.DataTable In dbDataSet.Tables                         'looks if ASAPName has been set into the Calibration table

                        If table.TableName.StartsWith("Calibration") And table.Columns.Contains("ASAPName") Then

                            ' The filter compares CalibrationTypeID with the row's ID written as a
                            ' quoted literal.
                            Dim righe() As System.Data.DataRow = table.Select("CalibrationTypeID = '" & CStr(row_ctrptr.Item("ID")) & "'")

                            For Each riga_trovata As System.Data.DataRow In righe                               'There should be only one
                                ' A descriptor counts only when its ASAPName is non-empty after
                                ' StringaNonNull; the first such row is enough.
                                If StringaNonNull(riga_trovata.Item("ASAPName")) <> "" Then
                                    Device.Calibration(IDcalib).AsapDescriptors.Add(row_ctrptr)
                                    QFCalibration_Found = True
                                    Exit For
                                End If
                            Next

                            ' Once this type row has been added, the remaining tables are skipped,
                            ' so each CalibrationTypes row is added at most once.
                            If Device.Calibration(IDcalib).AsapDescriptors.Contains(row_ctrptr) Then
                                Exit For
                            End If

                        End If

                    Next

                End If

            Next

            ' Enabled is only ever set to True here and never reset to False, so a calibration
            ' that was enabled earlier stays enabled.
            If QFCalibration_Found Then
                Device.Calibration(IDcalib).Enabled = True
            End If

            Return QFCalibration_Found

        End If

    End Function

    '''<summary> 
    ''' It gets the channel variables
    ''' </summary>
    Public Sub LoadChannels(ByVal dbDataSet As System.Data.DataSet, ByVal il_device As String, ByRef VarCount As Integer, ByRef nostante_il_controllo_sul_dominio_in_precedenza_non_sono_riuscito_a_trovare_il_valore_minimo As Boolean)
        ' Low and high engineering references copied from the scaling and passed to
        ' MinMaxIngCalcolato.
        Dim Ing_inf_per_richieste_esa As Double
        Dim Ing_sup_per_richieste_esa As Double
        Dim tabella_dei_canali As System.Data.DataTable = dbDataSet.Tables("Channels")

        Dim il_device_base As String = Device.basename

        ' Only rows with a non-empty ASAPName become channels.
        Dim righe() As System.Data.DataRow = tabella_dei_canali.Select("ASAPName <> ''")
        ' VarCount grows by every selected row, including names already in channelsDictionary that
        ' are skipped below.
        VarCount += righe.Length

        For Each riga_trovata As System.Data.DataRow In righe
            Dim ASAPname As String = riga_trovata("ASAPName")
            ' On a duplicate ASAP name the first channel is kept and the later row is ignored
            ' without a message.
            If Not Device.channelsDictionary.ContainsKey(ASAPname) Then
                Dim FactoryName As String = ""
                Dim TabAdr As Integer = -1
                ' ELF-oriented devices address a channel by FactoryName, the others by a
                ' static-table index in TabAdr. Each read is wrapped in Try, so a missing or
                ' unreadable column leaves "" or -1.
                If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(il_device).ElfOriented Then
                    Try
                        FactoryName = riga_trovata("FactoryName")
                    Catch
                    End Try
                Else
                    Try
                        TabAdr = Val(riga_trovata("TabAdr"))
                    Catch

                    End Try

                End If

                ' Unit is optional; it stays "" when the column is absent or the value cannot be
                ' read as a string.
                Dim UnitString As String = ""

                Try
                    UnitString = riga_trovata("Unit")
                Catch

                End Try


                ' Format is optional and defaults to "" in the same way as Unit.
                Dim format As String = ""
                Try
                    format = riga_trovata("Format")
                Catch

                End Try

                ' Scaling references and slopes, filled ByRef from the CalibrationScalings row
                ' selected by Channel_ScalingID.
                Dim byterifa As Double = 0
                Dim slebyterifa As Double = 0
                Dim bytesca As Double = 0
                Dim slebytesca As Double = 0


                EvneZa.GetScalingParameters(riga_trovata, dbDataSet.Tables("CalibrationScalings"), "Channel_ScalingID", byterifa, bytesca, slebyterifa, slebytesca)

                Dim ElfVar As New MyVarAddressAndSize
                ' This branch checks il_device_base, not il_device, to choose the ELF single-value
                ' source or the static-table source.
                If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(il_device_base).ElfOriented Then
                    ElfVar.VarSource.FactoryName = FactoryName
                    ElfVar.VarSource.Type = ECTConst.AddressType.ELF_SingleValue
                Else
                    ElfVar.VarSource.StaticTableIndex = TabAdr
                    ElfVar.VarSource.Type = ECTConst.AddressType.ECU_StaticTable_simple
                End If

                ' The address and size must be recalculated before FullAddressProperty and
                ' VariableDesignedSize are read for the current block layout.
                ElfVar.RicalcolaIndirizzoASize(DeviceSession.AppContext.CommChannels(0).ECTCommObj, il_device_base, True)
                Dim IndirizzoVeroVariabile_long As ULong = ElfVar.VarSource.FullAddressProperty(DeviceSession.AppContext.blockLayout).ReadOnlyAddressValue
                Dim VarSize As Integer = ElfVar.VarSource.VariableDesignedSize(DeviceSession.AppContext.blockLayout)

                ' A bad address or a zero size does not stop loading. The channel is still added,
                ' and the ByRef flag is set to False; since it is never set True here, the caller
                ' must preset it.
                If Not ElfVar.VarSource.FullAddressProperty(DeviceSession.AppContext.blockLayout).IsOK Or VarSize = 0 Then
                    nostante_il_controllo_sul_dominio_in_precedenza_non_sono_riuscito_a_trovare_il_valore_minimo = False
                End If

                MathModule.MAXINTERO(ElfVar.VarSource.VariableDesignedSize(DeviceSession.AppContext.blockLayout))
                ' These columns are read without Try, so a row lacking Type, signed or ELFVarType
                ' raises an exception out of LoadChannels.
                Dim tipoASAP As Short = Val(riga_trovata("Type"))
                Dim myCanReadSigned As Boolean = riga_trovata("signed")
                Dim ElfVarType As Byte = riga_trovata("ELFVarType")
                Dim myCanReadFloat As Boolean = EvneZa.IsFloat(ElfVarType)

                Dim Bsize As Integer = 0
                If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(il_device_base).ElfOriented Then
                    Bsize = riga_trovata("NByteSingleValue")
                Else
                    ' For non-ELF devices the ASAP types 512, 768, 1024 and 1280 are treated as
                    ' 1-byte elements; every other type uses the designed size.
                    Select Case tipoASAP
                        Case 512, 768, 1024, 1280 ' no, 40 bytes ascii
                            Bsize = 1
                        Case Else
                            Bsize = VarSize
                    End Select
                End If

                Ing_inf_per_richieste_esa = byterifa
                Ing_sup_per_richieste_esa = bytesca

                Dim VarMin As Double, VarMax As Double, Vmin As ULong = 0, Vmax As ULong = 0
                ' Fills VarMin/VarMax (engineering range) and Vmin/Vmax (raw range) from the
                ' scaling, Bsize, signedness and float flag; only VarMin and VarMax are stored in
                ' the channel.
                EvneZa.MinMaxIngCalcolato(Ing_inf_per_richieste_esa, Ing_sup_per_richieste_esa, slebyterifa, slebytesca, Bsize, 0, myCanReadSigned, myCanReadFloat, VarMin, VarMax, Vmin, Vmax)
                ' Resolution is the engineering value of raw 1 minus that of raw 0, the size of
                ' one raw count. For example, a linear scaling giving 0 at raw 0 and 0.5 at raw 1
                ' yields 0.5.
                Dim resol As Single = EvneZa.Bintoing_X(1, byterifa, bytesca, slebyterifa, slebytesca, ElfVar.VarSource.VariableDesignedSize(DeviceSession.AppContext.blockLayout), myCanReadSigned) - EvneZa.Bintoing_X(0, byterifa, bytesca, slebyterifa, slebytesca, ElfVar.VarSource.VariableDesignedSize(DeviceSession.AppContext.blockLayout), myCanReadSigned)

                Dim tmpAsap3Channel As New Asap3Channel(ASAPname, _
                            UnitString, _
                            CULng(IndirizzoVeroVariabile_long), _
                            CInt(VarSize), _
                            Bsize, _
                            CBool(myCanReadSigned), CBool(myCanReadFloat), _
                            byterifa, bytesca, slebyterifa, slebytesca, _
                            CSng(VarMin), CSng(VarMax), _
                            CSng(resol), _
                            format)

                ' The key is the ASAP name, which is the same key checked by ContainsKey above.
                Device.channelsDictionary.Add(ASAPname, tmpAsap3Channel)

            End If
        Next

    End Sub

    '''<summary> 
    ''' Set and enables all Calibration table found
    ''' </summary>
    Public Sub LoadCalibrations(ByVal MDIMainForm As System.Windows.Forms.Form, ByVal dbDataSet As System.Data.DataSet, ByVal il_device As String, ByRef VarCount As Integer, ByRef FailedCalibrationMemoryMap As Boolean)
        ' Index 0 of Device.Calibration is never processed; types run from 1 upward.
        For tipocalib = 1 To Device.Calibration.Length - 1
            If Device.Calibration(tipocalib).Enabled Then
                ' Any failure from here on sets FailedCalibrationMemoryMap to False and leaves
                ' with Exit Sub, so later calibration types are not loaded at all.
                Device.Calibration(tipocalib).e4startAddress = DeviceSession.AppContext.CommChannels(0).ECTCommObj.Get_XA_AMMStartAddress(DeviceSession.AppContext.blockLayout, il_device, Device.Calibration(tipocalib).CalibrationMemoryMapRow, "XA_AMMStartAddress")
                If Not Device.Calibration(tipocalib).e4startAddress.IsOK Then
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                Dim elements As Integer = 0
                ' Gets the number of elements between the start and stop addresses of the
                ' memory-map row, using the XAV_SizeValue field; this count sets both
                ' CalibrationSize and the download length.
                If Not DeviceSession.AppContext.CommChannels(0).ECTCommObj.GetLunghezzaTabella(DeviceSession.AppContext.blockLayout, Device.Calibration(tipocalib).CalibrationMemoryMapRow, il_device, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", elements) Then
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                Device.Calibration(tipocalib).CalibrationSize = elements

                Dim QFPageEraseSize_temp As Boolean
                Device.Calibration(tipocalib).DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(Device.Calibration(tipocalib).CalibrationMemoryMapRow, "", QFPageEraseSize_temp)
                Device.Calibration(tipocalib).PausaFlag = QFPageEraseSize_temp
                ' MaxDownloadBuffer passes to DownloadRange, where a value of zero or less picks a
                ' default block size.
                Device.Calibration(tipocalib).MaxDownloadBuffer = Device.Calibration(tipocalib).CalibrationMemoryMapRow("MaxDownloadBuffer")
                ' Older memory maps with no ReadOnly column are treated as writable.
                If Device.Calibration(tipocalib).CalibrationMemoryMapRow.Table.Columns.Contains("ReadOnly") Then
                    Device.Calibration(tipocalib).ReadOnlyFlag = Device.Calibration(tipocalib).CalibrationMemoryMapRow("ReadOnly")
                Else
                    Device.Calibration(tipocalib).ReadOnlyFlag = False
                End If

                Device.Calibration(tipocalib).DD_ByteUpdateDelay = ZenbeDor.ByteUpdateDelayFromOpenedDatabase(Device.Calibration(tipocalib).CalibrationMemoryMapRow, "")

                Dim passwordAddress As New AddressS
                ' Reports whether this table is protected by a password word and, if so, fills
                ' passwordAddress with its location.
                Dim QFthereIsParola As Boolean = DeviceSession.AppContext.CommChannels(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(Device.Calibration(tipocalib).CalibrationMemoryMapRow, il_device, EvneZa.ContenutoCampoStpp(CsiData), MapPassword <> "", passwordAddress)

                If QFthereIsParola Then
                    ' A protected table whose password address cannot be resolved shows message 32
                    ' and aborts the load.
                    If Not passwordAddress.IsOK Then
                        Dim testopercaratteri(-1) As String
                        Utilities.AppHelpers.ShowDataSetMessage(MDIMainForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 32, testopercaratteri)
                        FailedCalibrationMemoryMap = False
                        Exit Sub
                    End If

                    Dim CalibrationWordAddressDifference As Long = CLng(Device.Calibration(tipocalib).e4startAddress.ReadOnlyAddressValue) - CLng(passwordAddress.ReadOnlyAddressValue)
                End If


                If QFthereIsParola Then
                    Dim passwordOK As Boolean = False
                    Dim PasswordChanged As Boolean
                    ' Access is granted only when Check_Parola_Tabelle returns True; the map is
                    ' then opened with MapPassword, and a password change is passed on through
                    ' CalibrationPasswordHasChanged.
                    If DeviceSession.AppContext.PasswordChecker.Check_Parola_Tabelle(Asap3MainForm.Text, DeviceSession.AppContext.blockLayout, DeviceSession.AppContext.CommChannels(0).ECTCommObj, il_device, passwordAddress.ReadOnlyAddressValue, 1, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, False, passwordOK, PasswordChanged) Then
                        DeviceSession.AppContext.CommChannels(0).ECTCommObj.ApriMappa(il_device, MapPassword, 1, DeviceSession.AppContext.blockLayout)
                        If PasswordChanged Then
                            Call CalibrationPasswordHasChanged(1, 1, Asap3.ClsWindowMessaging.ManagerName)
                        End If
                    Else
                        FailedCalibrationMemoryMap = False
                        Exit Sub
                    End If
                End If


                Dim selectedID As String = ""
                Dim selectedAddress As ULong = 0
                ' With several descriptors the user picks one from a list of ID and Address;
                ' closing the dialog without a choice leaves My_Record Nothing and aborts the
                ' load.
                If Device.Calibration(tipocalib).AsapDescriptors.Count > 1 Then
                    Dim descrizionitabelle As New frmListaStringhePlain
                    EvneZa.Carico_lingua_form(DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.LanguageCode, descrizionitabelle, "frmListaStringhePlain", False)

                    descrizionitabelle.My_MultiSelectFlag = False
                    descrizionitabelle.My_RecordsCount = 0
                    descrizionitabelle.My_Record = Nothing
                    descrizionitabelle.My_List = New DataTable
                    descrizionitabelle.My_Rowfilter = ""
                    descrizionitabelle.My_List.Columns.Clear()
                    descrizionitabelle.My_List.Columns.Add(AggiungiCampo("ID", 10, Nothing))
                    descrizionitabelle.My_List.Columns.Add(AggiungiCampo("Address", 10, Nothing))
                    descrizionitabelle.Text = DeviceSession.AppContext.Lng("frmWinEditor", "DESCRIPTOR_NAME", Nothing)

                    For j As Integer = 0 To Device.Calibration(tipocalib).AsapDescriptors.Count - 1
                        Dim nr As DataRow = descrizionitabelle.My_List.NewRow
                        nr.Item("ID") = Device.Calibration(tipocalib).AsapDescriptors(j).Item("ID")
                        nr.Item("Address") = Device.Calibration(tipocalib).AsapDescriptors(j).Item("Address")
                        descrizionitabelle.My_List.Rows.Add(nr)
                    Next

                    ' A 1×2 array describes a single visible column: the ID field, with "ID" as
                    ' its caption.
                    descrizionitabelle.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                    descrizionitabelle.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                    descrizionitabelle.My_ColumnNamesToShowInTheVariableList(0, 1) = "ID"
                    descrizionitabelle.CaricaValori()
                    descrizionitabelle.ShowDialog(Asap3MainForm)
                    If Not descrizionitabelle.My_Record Is Nothing Then
                        selectedID = descrizionitabelle.My_Record(0).Item("ID")
                        ' The descriptor's Address is read as hexadecimal text through ValEsa and
                        ' becomes the RAM start address below.
                        selectedAddress = ValEsa(descrizionitabelle.My_Record(0).Item("Address"))
                    Else
                        descrizionitabelle.Dispose()
                        FailedCalibrationMemoryMap = False
                        Exit Sub
                    End If
                    descrizionitabelle.Dispose()
                ElseIf Device.Calibration(tipocalib).AsapDescriptors.Count = 1 Then
                    selectedID = Device.Calibration(tipocalib).AsapDescriptors(0).Item("ID")
                    selectedAddress = ValEsa(Device.Calibration(tipocalib).AsapDescriptors(0).Item("Address"))
                Else
                    Dim testopercaratteri(-1) As String
                    Utilities.AppHelpers.ShowDataSetMessage(MDIMainForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 43, testopercaratteri)
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                Device.Calibration(tipocalib).ramstartAddress.SetAddress(selectedAddress)

                'Download completo modo strutturato
                'Read E2ROM
                If Not DownloadRange(il_device, Device.Calibration(tipocalib).e4startAddress.ReadOnlyAddressValue, Device.Calibration(tipocalib).CalibrationSize, 0, elements - 1, Device.Calibration(tipocalib).MaxDownloadBuffer, Device.Calibration(tipocalib).e4Data) Then
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                'Read RAM
                If Not DownloadRange(il_device, Device.Calibration(tipocalib).ramstartAddress.ReadOnlyAddressValue, Device.Calibration(tipocalib).CalibrationSize, 0, elements - 1, Device.Calibration(tipocalib).MaxDownloadBuffer, Device.Calibration(tipocalib).ramData) Then
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                ' LoadCalibration builds OGGETTI_ARRAY for the selected descriptor ID; it needs
                ' both images already downloaded.
                If Not LoadCalibration(Asap3MainForm, il_device, dbDataSet, selectedID, tipocalib) Then
                    FailedCalibrationMemoryMap = False
                    Exit Sub
                End If

                ' Element 0 of OGGETTI_ARRAY is skipped; only entries with an ASAP name become
                ' calibration items.
                For jj = 1 To Device.Calibration(tipocalib).OGGETTI_ARRAY.Length - 1
                    If Device.Calibration(tipocalib).OGGETTI_ARRAY(jj).ASAPName <> "" Then
                        ' VarCount is incremented before the duplicate check, so a duplicated name
                        ' is still counted.
                        VarCount += 1
                        Dim tmpAsap3CalibrationItem As New Asap3CalibrationItem(tipocalib, _
                                                Device.Calibration(tipocalib).e4startAddress.ReadOnlyAddressValue, Device.Calibration(tipocalib).OGGETTI_ARRAY(jj))
                        ' On a duplicate name the first item is kept and a warning naming the key
                        ' is shown; loading goes on.
                        If Not Device.calibrationItemsDictionary.ContainsKey(Device.Calibration(tipocalib).OGGETTI_ARRAY(jj).ASAPName) Then
                            Device.calibrationItemsDictionary.Add(Device.Calibration(tipocalib).OGGETTI_ARRAY(jj).ASAPName, tmpAsap3CalibrationItem)
                        Else
                            Utilities.AppHelpers.ShowMessage(Asap3MainForm, "The key " & Device.Calibration(tipocalib).OGGETTI_ARRAY(jj).ASAPName & " is duplicated!", MsgBoxStyle.Exclamation, "")
                        End If

                    End If
                Next
            End If
        Next

    End Sub

    '''<summary> 
    ''' It's a compleate downloader
    ''' </summary>
    Public Function DownloadRange(ByVal nbid As String, ByVal start_add As ULong, ByVal tabsize As Integer, ByVal minele As Long, ByVal maxele As Long, ByVal max_byte_per_msg As Integer, ByRef riga_valori() As Byte) As Boolean
        ' Element count from an inclusive range; for example, minele 0 and maxele 299 gives 300
        ' bytes. Only the count is passed on; start_add is used as given.
        Dim nele As Integer = maxele - minele + 1
        ' An empty range succeeds at once without touching riga_valori.
        If nele = 0 Then Return True
        ' With no configured buffer, tables over 4096 bytes are read in one message and smaller
        ' ones in 128-byte blocks. For example, tabsize 300 with max 0 gives blocks of 128.
        If max_byte_per_msg <= 0 Then
            If (tabsize > 4096) Then
                max_byte_per_msg = nele
            Else
                max_byte_per_msg = 128 'era 20
            End If
        End If
        Return DownloadBlocks(nbid, start_add, nele, max_byte_per_msg, True, riga_valori)
    End Function

    ''' <summary>
    ''' Reads nele bytes from start_add into riga_valori as full blocks of max_byte_per_msg followed
    ''' by one remainder block. It returns False on the first failed call or short read, so
    ''' riga_valori then holds only the blocks copied so far.
    ''' </summary>
    Public Function DownloadBlocks(ByVal nbid As String, ByVal start_add As ULong, ByVal nele As Integer, ByVal max_byte_per_msg As Integer, ByVal ValsStructured As Boolean, ByRef riga_valori() As Byte) As Boolean

        Dim QF_ret_code_temp As Boolean

        Dim nlett_parziali As Integer
        Dim index As Integer = 0                                                                            'contatore generico, mi serve per tenere traccia di dove sono riuscito a leggere
        Dim QFStato As Boolean = False
        Dim riga_come_letta() As Byte = {}

        ' riga_valori is resized to exactly nele bytes before any read.
        ReDim Preserve riga_valori(nele - 1)

        If max_byte_per_msg = 0 Then
            Return False
        End If

        If start_add < 0 Or nele <= 0 Then
            Return False
        End If

        Dim restanti As Integer
        Dim nmax_temp As Integer
        Dim np As Integer
        Dim resto As Integer
        nmax_temp = max_byte_per_msg 'Era 32
        ' Number of full blocks and the bytes left over. For example, nele 300 with 128 per
        ' message gives np 2 and resto 44.
        np = CInt(Int(nele / nmax_temp))
        resto = nele - (nmax_temp * np)
        For i = 1 To np
            ' A return code of 1 means success; any other code stops the download.
            QF_ret_code_temp = DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(ValsStructured, nbid, start_add, nmax_temp, riga_come_letta) = 1
            If Not QF_ret_code_temp Then
                QFStato = False
                Return QFStato
            End If
            nlett_parziali = riga_come_letta.Length
            ' A block shorter than requested counts as failure, so riga_valori never gets a
            ' partial block.
            If nlett_parziali = nmax_temp Then
                'Copio i dati letti nella riga generale.
                'NB uso ConstrainedCopy per assicurare l'atomicita'
                System.Array.ConstrainedCopy(riga_come_letta, 0, riga_valori, index, nlett_parziali)
                index += nlett_parziali                                                   'va mantenuto, lo usero' al prossimo giro di riga
                ' The ECU address advances by the block size, so the three reads in the example
                ' start at start_add, +128 and +256 and fill bytes 0–127, 128–255 and 256–299.
                start_add += nmax_temp                                    'Idem
            Else
                QFStato = False
                Return QFStato
            End If
        Next
        ' The remainder block is read only when nele is not an exact multiple of the block size.
        If resto > 0 Then
            QF_ret_code_temp = DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(ValsStructured, nbid, start_add, resto, riga_come_letta) = 1
            If Not QF_ret_code_temp Then
                QFStato = False
                Return QFStato
            End If
            nlett_parziali = riga_come_letta.Length
            If nlett_parziali = resto Then
                'Copio i dati letti nella riga generale.
                'NB uso ConstrainedCopy per assicurare l'atomicita'
                System.Array.ConstrainedCopy(riga_come_letta, 0, riga_valori, index, nlett_parziali)
                index += nlett_parziali                                                  'va mantenuto, lo usero' al prossimo giro di riga
            Else
                QFStato = False
                Return QFStato
            End If
        End If
        ' Every failure returns early, so reaching this line means the last call succeeded.
        QFStato = QF_ret_code_temp
        Return QFStato
    End Function


End Module
End Namespace
