' Reads calibration limits and formula variables byte by byte from a device's RAM calibration
' table and turns them into scaled numbers. The two *_on_line entry points load the device XML
' into a private DataSet, resolve device properties, then call GetCalibrationInfo_RAM to find
' where the selected editable table starts. Leggi_2_valori_per_limite and Leggi_1_valori_online
' fetch bytes at table start plus offset through Leggi_byte_da_tabella and RICEVI_BYTE, and store
' them low byte first using the device's LSBMSB flag. Calcola_limite or the formula loop then
' decodes those arrays. The collaborators come from the constructor and are shared by every call,
' and each entry point disposes its own DataSet on every exit path.
Imports DorroLio.ZenbeDor
Imports DorroLio, DorroLio.EvmeLor


Public Class ECTLimitsClass : Implements IDisposable

    Protected disposed As Boolean = False
    ''' <summary>
    ''' Built once in the constructor and handed to each device-properties lookup in this class.
    ''' </summary>
    Dim SupportedProtocolList As List(Of String)

    Dim ECTCommObj As SyneBex
    Dim ECTDevicesXMLClassObj As EvmeLor
    ''' <summary>
    ''' The two *_on_line methods take a parameter with this same name, which hides this field
    ''' inside them, so the reads use the caller's interface and not this one.
    ''' </summary>
    Dim MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Dim ECTCalibrationModifier As CalibrationModifier
    Dim CommonMenu As DataSet
    Dim LinguaSel As String

    ''' <summary>
    ''' References are stored as given, with no checks; ECTCommObj and ECTDevicesXMLClassObj are
    ''' dereferenced by every read path, so passing Nothing for either fails at the first call that
    ''' uses it.
    ''' </summary>
    Public Sub New(ByVal in_ECTCommObj As SyneBex, _
                    ByVal in_ECTDevicesXMLClassObj As EvmeLor, _
                    in_MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                    ByVal in_ECTCalibrationModifier As CalibrationModifier, _
                    ByVal in_CommonMenu As DataSet, _
                    ByVal in_LinguaSel As String)
        ECTCommObj = in_ECTCommObj
        ECTDevicesXMLClassObj = in_ECTDevicesXMLClassObj
        MyRemotableInterface = in_MyRemotableInterface
        ECTCalibrationModifier = in_ECTCalibrationModifier
        CommonMenu = in_CommonMenu
        LinguaSel = in_LinguaSel

        SupportedProtocolList = New System.Collections.Generic.List(Of String) From {"CAN", "K-LINE", "ETHERNET"}

    End Sub


    ''' <summary>
    ''' Fills Base for the editable table at 1-based position IndiceCalibrazioneBase1 among the
    ''' MemoryMap rows of CalibrationType TipoCalibrazioneBase1. It returns True only when every
    ''' lookup succeeds. On any failure it jumps to EXT_REALTIME and returns False, and the Base
    ''' fields written before that point keep their new values.
    ''' </summary>
    Public Function GetCalibrationInfo_RAM(modulename As String, moduleCodedTitle As String, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal db As DataSet, ByVal deviceIsEncrypted As Boolean, ByVal TipoCalibrazioneBase1 As Integer, ByVal IndiceCalibrazioneBase1 As Integer, ByRef Base As CalneZa.CalibrationInfoType) As Boolean
        Dim ContenutoCampoPerApertura As String
        Dim ContenutoCampoDcp As String
        Dim scalatoreindiceinf As Integer
        Dim device_name1 As String
        Dim Check_PasswordOk_requested As Boolean
        Dim found_miss As Boolean
        Dim scostamentoWw As Long
        Dim RevFileInutile As Boolean
        ' Cleared first so that a Base reused from an earlier call cannot keep a stale True when
        ' this call fails.
        Base.DeviceParametersOk = False
        Dim read_table_done As Boolean

        Dim multipledevidpresence As Boolean = False
        read_table_done = False

        device_name1 = ""

        ' device_name1 starts empty and goes into the lookup; every later address, length and
        ' password call uses whatever value it holds after this line.
        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, SupportedProtocolList, False, multipledevidpresence, False, False, db, deviceIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, device_name1)

        ContenutoCampoPerApertura = ECTCommObj.ContenutoCampoGetPassSt(db)
        ContenutoCampoDcp = ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(db)


        Base.ContenutoCampoPerAperturaMappa = ContenutoCampoPerApertura
        Base.ContenutoCampoMapDcp = ContenutoCampoDcp

        Base.DescriptorCategory = TipoCalibrazioneBase1


        ' Str$ puts a leading space before positive numbers, so a category of 2 gives the filter
        ' "CalibrationType= 2", which the DataTable expression parser reads as a number. Sorting
        ' by Counter fixes the order that IndiceCalibrazioneBase1 counts in.
        Dim sel_MemoryMapRowsCompleteTable As DataRow() = db.Tables("MemoryMap").Select("CalibrationType=" & Str$(Base.DescriptorCategory), "Counter ASC")
        Dim sel_table_download_type() As DataRow = New DataRow() {}
        Dim sel_table_editable_type() As DataRow = New DataRow() {}
        Dim sel_table_upload_type() As DataRow = New DataRow() {}
        Dim sel_table_exportable_type() As DataRow = New DataRow() {}


        ' The four empty arrays are only defaults; the split fills them from the sorted rows, so
        ' the editable rows keep Counter order.
        ECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(sel_MemoryMapRowsCompleteTable, Base.DescriptorCategory, _
            sel_table_download_type, sel_table_upload_type, sel_table_editable_type, sel_table_exportable_type)

        '------------------------------------------------------------------------------------------
        'inizio start address tabelle modificabili
        If sel_table_editable_type.Length = 0 Then
            GoTo EXT_REALTIME
        End If
        ' Always the first editable table, whatever index was asked for; it is kept apart from the
        ' selected table's start address, which is resolved further down.
        Base.IndirizzoAssolutoInizioTab1 = ECTCommObj.Get_XA_AMMStartAddress(True, device_name1, sel_table_editable_type(0), "XA_AMMStartAddress")
        If Not Base.IndirizzoAssolutoInizioTab1.IsOK Then
            GoTo EXT_REALTIME
        End If
        '------------------------------------------------------------------------------------------

        If sel_table_editable_type.Length < IndiceCalibrazioneBase1 Then
            Dim message4(0) As String
            message4(0) = Str(IndiceCalibrazioneBase1)
            ' The index is 1-based, so the row used is IndiceCalibrazioneBase1 - 1: with 3
            ' editable tables, index 3 selects row 2 and index 4 stops here.
            GoTo EXT_REALTIME
        End If

        'esempio di variabile pausaFlag che e' nella tabella SETUP1.
        'pertanto, la trovo per ogni tabella di setup1 nel database xml perche' e' propergata alle altre tabelle
        '------------------------------------------------------------------
        Base.DD_PageSize = PageSizeFromOpenedDatabase(sel_table_editable_type(IndiceCalibrazioneBase1 - 1), "", found_miss)

        ' PausaFlag takes whatever PageSizeFromOpenedDatabase left in its third argument.
        Base.PausaFlag = found_miss


        ' CInt throws if the column is missing or holds DBNull, so unlike ReadOnly below,
        ' MaxDownloadBuffer must be present in the row.
        Base.MaxDownloadBuffer = CInt(sel_table_editable_type(IndiceCalibrazioneBase1 - 1).Item("MaxDownloadBuffer"))
        ' ReadOnly is an optional column; a table without it is treated as writable.
        If sel_table_editable_type(IndiceCalibrazioneBase1 - 1).Table.Columns.Contains("ReadOnly") Then
            Base.ReadOnlyFlag = CBool(sel_table_editable_type(IndiceCalibrazioneBase1 - 1).Item("ReadOnly"))
        Else
            Base.ReadOnlyFlag = False
        End If
        Base.DD_ByteUpdateDelay = CLng(ByteUpdateDelayFromOpenedDatabase(sel_table_editable_type(IndiceCalibrazioneBase1 - 1), ""))
        '------------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------------
        'inizio start address tabella selezionata
        Base.IndirizzoAssolutoInizioTabSelezionata = ECTCommObj.Get_XA_AMMStartAddress(True, device_name1, sel_table_editable_type(IndiceCalibrazioneBase1 - 1), "XA_AMMStartAddress")

        ' When IndiceCalibrazioneBase1 is 1 this is the same row as IndirizzoAssolutoInizioTab1,
        ' so both addresses come out equal.
        If Not Base.IndirizzoAssolutoInizioTabSelezionata.IsOK Then
            GoTo EXT_REALTIME
        End If
        '------------------------------------------------------------------------------------------
        'END del calcolo di: LIFO,indirizzo assoluto inizio tabella, tabella start , stop e size
        If ECTCommObj.GetLunghezzaTabella(True, sel_table_editable_type(IndiceCalibrazioneBase1 - 1), device_name1, "XA_AMMStartAddress", _
                                "XA_AMMStopAddress", "XAV_SizeValue", Base.num_bytes_tabella) = False Then
            ' GetLunghezzaTabella works out num_bytes_tabella from the row's start address, stop
            ' address and size columns; a False result aborts with DeviceParametersOk still False.
            GoTo EXT_REALTIME
        End If
        '-----------------------------------------------------------------------------

        '------------------------------------------------------------------------------
        'inizio password selezionata
        'password solo se abilitate tramite variabile nella tabella TABSEL (menu tabelle)
        Check_PasswordOk_requested = False
        If Check_PasswordOk_requested Then

            Base.IndirizzoAssolutoWwTab1 = ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, device_name1, "", "", CalneZa.EvneZa.ContenutoCampoStpp(Base.ContenutoCampoMapDcp), scalatoreindiceinf)
            If Not Base.IndirizzoAssolutoWwTab1.IsOK Then
                GoTo EXT_REALTIME
            End If

            scostamentoWw = CLng(Base.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue()) - CLng(Base.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue())
            If Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() >= scostamentoWw Then
                Base.IndirizzoAssolutoWwTabSelezionata.SetAddress(CULng(Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() - scostamentoWw))
            Else
                Base.IndirizzoAssolutoWwTabSelezionata.Initialize()
            End If

        End If

        If Check_PasswordOk_requested Then

            Dim Password_Has_Been_Changed As Boolean = False
            If ECTCalibrationModifier.Check_Parola_Tabelle(modulename, True, ECTCommObj, device_name1, Base.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue, IndiceCalibrazioneBase1, _
                           CommonMenu, LinguaSel, False, RevFileInutile, Password_Has_Been_Changed) Then
                ECTCommObj.ApriMappa(device_name1, Base.ContenutoCampoPerAperturaMappa, IndiceCalibrazioneBase1, True)
                If Password_Has_Been_Changed Then
                    CalneZa.ProcessAndWindowModule.CalibrationPasswordHasChanged(Base.DescriptorCategory, IndiceCalibrazioneBase1, moduleCodedTitle)
                End If
            End If
            '------------------------------------------------------------------------------------------

        End If 'fine check parola richiesto
        ' Reached only when none of the GoTo jumps fired, so these two flags are set together and
        ' only on full success.
        Base.DeviceParametersOk = True
        read_table_done = True
' Every failure path lands here with read_table_done still False.
EXT_REALTIME:


        '----------------------------------------------------
        Return read_table_done
    End Function
    ''' <summary>
    ''' Reads one byte at absolute address POSIZIONE with a length-1 request. A return code of 1 is
    ''' success, and the byte is then taken from element 1 of the filled buffer. Any other code sets
    ''' morso to 0 and returns False, so a caller must check the return value, because 0 alone
    ''' cannot tell a failure from a real zero byte.
    ''' </summary>
    Public Function RICEVI_BYTE(ByVal devicename As String, ByVal POSIZIONE As ULong, ByRef morso As Byte) As Boolean
        Dim block_byte_array() As Byte = New Byte() {}
        Dim Ret_Ext1 As Integer
        Dim result As Boolean

        Ret_Ext1 = ECTCommObj.SCO_ReadCAN_versioni(True, devicename, POSIZIONE, 1, block_byte_array, False)
        If Ret_Ext1 = 1 Then
            morso = CByte(block_byte_array(1))
            result = True
        Else
            morso = 0
            result = False
        End If

        Return result
    End Function
    ''' <summary>
    ''' Adds the table start and the offset, so a start of &amp;H1000 with offset 5 reads
    ''' &amp;H1005. The Short result holds 0 to 255 on success and -1 on failure, which lets callers
    ''' test success and value in one test (&gt;= 0).
    ''' </summary>
    Public Function Leggi_byte_da_tabella(devicename As String, iniziotabella As ULong, posizione_assoluta As ULong) As Short
        Dim pben As Byte
        If RICEVI_BYTE(devicename, iniziotabella + posizione_assoluta, pben) Then
            Return pben
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Reads two adjacent values of BytesSingolaVar bytes each, starting at iniziotabella +
    ''' OffsetLimite + OFFSETESTERNO. Each is stored low byte first, so callers can compute (1)*256
    ''' + (0). For example, with 2-byte values, offset 10 and the LSBMSB flag off, address 10 goes
    ''' to valore1(1), 11 to valore1(0), 12 to valore2(1) and 13 to valore2(0). Both arrays need at
    ''' least two elements. Any failed byte read returns False at once.
    ''' </summary>
    Public Function Leggi_2_valori_per_limite(BytesSingolaVar As Integer, OffsetLimite As Integer, ByRef valore1() As Byte, ByRef valore2() As Byte, _
                       devicename As String, iniziotabella As ULong, OFFSETESTERNO As Long) As Boolean
        Dim result As Boolean = False
        Dim counter As Integer
        Dim countersupermain As Integer
        Dim StartMainCycleIN, StartMainCycleOUT As Integer
        Dim EndMainCycleIN, EndMainCycleOUT As Integer
        Dim IncMainCycleIN As Integer
        Dim CurrentoffsetExternVar As Integer
        Dim byteByByteCounterOffset As Integer
        Dim scarto_addr As Long

        If BytesSingolaVar = 2 Then
            ' The second value starts this many bytes after the first, that is, directly after it.
            CurrentoffsetExternVar = 2

            ' With LSBMSB set, the lower address already holds the low byte, so the loop fills
            ' index 0 then 1. Otherwise the loop runs from 1 down to 0, so the first byte read
            ' lands in the high slot.
            If ECTCommObj.DevIDVAR(devicename).LSBMSB = True Then
                StartMainCycleIN = 0 : EndMainCycleIN = 1 : StartMainCycleOUT = 0 : EndMainCycleOUT = 1 : IncMainCycleIN = 1
            Else
                StartMainCycleIN = 1 : EndMainCycleIN = 0 : StartMainCycleOUT = 1 : EndMainCycleOUT = 0 : IncMainCycleIN = -1
            End If
        Else
            ' Any size other than 2 is read as one byte per value. The first goes to valore1(0)
            ' and the second, read one address later, to valore2(0). So a caller computing (1)*256
            ' + (0) sees each byte unscaled.
            CurrentoffsetExternVar = 1
            IncMainCycleIN = 1 'parto da 0 e arrivo a 1 (max), oppure parto a 0 e tomo a zero.
            StartMainCycleIN = 0
            EndMainCycleIN = 0
            StartMainCycleOUT = 0
            EndMainCycleOUT = 0
        End If


        ' Clearing first leaves the unused high elements at 0, so the 256-weighted sums in
        ' Calcola_limite stay correct when only one byte is read.
        Array.Clear(valore1, 0, valore1.Length)

        counter = -1
        For countersupermain = StartMainCycleIN To EndMainCycleIN Step IncMainCycleIN
            counter += 1
            ' counter rises 0, 1 in address order even when countersupermain counts down, which
            ' separates the read address from the slot the byte is stored in.
            scarto_addr = OffsetLimite + counter + OFFSETESTERNO
            Dim tolong As Short = Leggi_byte_da_tabella(devicename, iniziotabella, CLng(scarto_addr))
            If tolong >= 0 Then
                valore1(countersupermain) = CByte(tolong)
            Else
                Exit Function
            End If
        Next

        ' valore2 is cleared only once valore1 has been read in full; if the first loop fails,
        ' valore2 keeps whatever it held before.
        Array.Clear(valore2, 0, valore2.Length)
        counter = -1
        For countersupermain = StartMainCycleOUT To EndMainCycleOUT Step IncMainCycleIN

            counter += 1
            ' Same walk as the first loop, shifted by CurrentoffsetExternVar bytes.
            byteByByteCounterOffset = counter + CurrentoffsetExternVar
            scarto_addr = OffsetLimite + byteByByteCounterOffset + OFFSETESTERNO
            Dim tolong2 As Short = Leggi_byte_da_tabella(devicename, iniziotabella, scarto_addr)
            If tolong2 >= 0 Then
                valore2(countersupermain) = CByte(tolong2)
            Else
                Exit Function

            End If
        Next
        result = True

        Return result
    End Function
    ''' <summary>
    ''' Decodes one limit of kind Tipo from the pair of values at OffsetLimite and stores it in
    ''' limiticalcolati(Tipo), so the array must have an element at index Tipo. XD1 chooses how the
    ''' sign is read, XD2 gives the decimal places, and ZN1 and ZN2 feed the scaling helpers. It
    ''' returns False on a failed read or an unknown Tipo, and then nothing is written.
    ''' </summary>
    Public Function Calcola_limite(Tipo As Integer, NByteSingleValue As Integer, OffsetLimite As Integer, _
             XD1 As Double, XD2 As Double, ZN1 As Double, ZN2 As Double, _
             devicename As String, iniziotabella As ULong, ByRef limiticalcolati() As Double) As Boolean
        Dim res As Double
        Dim num1 As Double
        Dim den2 As Double

        Dim datobyte(3) As Byte
        Dim datobyte2(3) As Byte

        Dim num2 As Double

        Dim num1int As Integer
        Dim num2int As Integer

        Dim seg_addr As Double
        Dim fondo_scala_ext As Double

        Dim ub As ULong

        Select Case Tipo
            Case CalneZa.LIMIT.TNOM
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If
                ' num1 comes from the helper over all four elements of datobyte, while num2 is the
                ' second value read as an unsigned 16-bit number.
                num1 = CalneZa.MathModule.CalcolavaloreDaArray(datobyte)
                num2 = CDbl(datobyte2(1) * 256 + datobyte2(0))
                res = CalneZa.MathModule.TnomUpdate(num1, num2, ZN1, ZN2)


            Case CalneZa.LIMIT.MIN 'minimo
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                ' Both values are read as unsigned 16-bit numbers: datobyte {&H10, &H27} gives
                ' &H2710 = 10000. Only the ZN factors passed to MinUpdate or MaxUpdate change them
                ' further.
                num1int = CDbl(datobyte(1) * 256 + datobyte(0))
                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))

                num1 = num1int
                num2 = num2int
                res = CalneZa.MathModule.MinUpdate(num1, num2, ZN1, ZN2)



            Case CalneZa.LIMIT.MAX 'maximo
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                num1int = CDbl(datobyte(1) * 256 + datobyte(0))
                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))

                num1 = num1int
                num2 = num2int
                res = CalneZa.MathModule.MaxUpdate(num1, num2, ZN1, ZN2)


            Case CalneZa.LIMIT.SEGN 'valor segnale max e valore segnale minimo codificati con bit MSB--------------
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If
                num1 = datobyte2(1) * 256 + datobyte2(0)
                ' Joins three bytes: the second value makes the upper two and datobyte(0) the
                ' lowest. For example, datobyte2 {&H34, &H12} and datobyte(0) = &H56 give &H123456
                ' = 1193046, and datobyte(1) is not used.
                num1 = num1 * 256 + datobyte(0)
                res = num1


            Case CalneZa.LIMIT.XASSOLUTO_ZERO
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                ' Only the second value is used, returned raw as an unsigned 16-bit number with no
                ' scaling.
                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))
                seg_addr = num2int

                res = seg_addr


            Case CalneZa.LIMIT.XD1, CalneZa.LIMIT.XD2, CalneZa.LIMIT.YD1, CalneZa.LIMIT.YD2, CalneZa.LIMIT.YD3, CalneZa.LIMIT.YD4, CalneZa.LIMIT.YD5

                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                ' Only the second value of the pair is decoded; the first value read is discarded
                ' in this case.
                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))

                ' The XD1 argument here is a sign mode, not the limit kind: 0 forces the value
                ' negative, 1 keeps it positive, 2 hands it to the two's-complement helper with a
                ' 16-bit bound, and any other value leaves it unchanged.
                Select Case XD1
                    Case 0
                        num2int = (Math.Abs(num2int)) * -1
                    Case 1
                        num2int = Math.Abs(num2int)
                    Case 2
                        ub = CULng((2 ^ 16) - 1) 'esempio, a seconda del numero.
                        CalneZa.MathModule.CONV_COMP2_Limite_con_segno(num2int, ub)
                End Select

                num2 = num2int
                den2 = ZN2
                ' A ZN2 of 0 is replaced by 1 so that the division below cannot be by zero.
                If den2 = 0 Then
                    den2 = 1
                End If

                fondo_scala_ext = (((((&HE4E1C0)) * num2) / ((CalneZa.MathModule.common_mult_zn1(ZN1)) * den2)))

                ' XD2 shifts the decimal point: with XD2 = 2 the scaled value is divided by 100.
                res = fondo_scala_ext / (10 ^ XD2)

            Case CalneZa.LIMIT.XD1K, CalneZa.LIMIT.XD2K, CalneZa.LIMIT.YD1K, CalneZa.LIMIT.YD2K, CalneZa.LIMIT.YD3K, CalneZa.LIMIT.YD4K, CalneZa.LIMIT.YD5K 'fondo scala esteso
                'fondo_scala: xd1k, xd2k, yd1k, yd2k, yd3k, yd4k e yd5k

                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))

                Select Case XD1
                    Case 0 'il bit MSB non  cnsiderato e negativa a priori
                        num2int = (Math.Abs(num2int)) * -1
                    Case 1 'il MSB e considerato e positivo a priori
                        num2int = Math.Abs(num2int)
                    Case 2 'il bit MSB e rqpresentativo della codifica complemeto a 2 che puo variare in funzione del numero di bit utilizzato per la
                        'codifica
                        ub = CULng((2 ^ 16) - 1) 'esempio, a seconda del numero.
                        CalneZa.MathModule.CONV_COMP2_Limite_con_segno(num2int, ub)
                End Select

                num2 = num2int

                ' The extended full-scale kinds skip the constant and ZN scaling above and only
                ' apply the sign mode and XD2.
                fondo_scala_ext = num2
                res = fondo_scala_ext / 10 ^ XD2

            Case CalneZa.LIMIT.XL1, CalneZa.LIMIT.XL2, CalneZa.LIMIT.YL1, CalneZa.LIMIT.YL2, CalneZa.LIMIT.YL3, CalneZa.LIMIT.YL4, CalneZa.LIMIT.YL5
                If Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, datobyte, datobyte2, devicename, iniziotabella, 0) = False Then
                    Calcola_limite = False
                    Exit Function
                End If

                num2int = CDbl(datobyte2(1) * 256 + datobyte2(0))

                Select Case XD1
                    Case 0 'il bit MSB non  cnsiderato e negativa a priori
                        num2int = (Math.Abs(num2int)) * -1
                    Case 1 'il MSB e considerato e positivo a priori
                        num2int = Math.Abs(num2int)
                    Case 2 'il bit MSB e rqpresentativo della codifica complemeto a 2 che puo variare in funzione del numero di bit utilizzato per la
                        'codifica
                        ub = CULng((2 ^ 16) - 1) 'esempio, a seconda del numero.
                        CalneZa.MathModule.CONV_COMP2_Limite_con_segno(num2int, ub)
                End Select


                num2 = num2int

                ' For example, datobyte2 {&HD2, &H04} gives 1234; with XD1 = 0 it becomes -1234,
                ' and XD2 = 2 turns it into -12.34.
                res = num2 / (10 ^ XD2)

            Case Else
                ' An unmatched Tipo returns False without writing to limiticalcolati, and the
                ' caller treats that as a failure of the whole read.
                Return False

        End Select

        ' The limit kind itself is the slot index, so each kind has a fixed position in the result
        ' array.
        limiticalcolati(Tipo) = res

        Return True
    End Function
    ''' <summary>
    ''' Fills LimitiCalcolati with every limit listed in CalibrationLimits for
    ''' descriptor_complete_name, read from the first editable table of calibration type
    ''' calibrationtype_1based. It returns False as soon as opening the XML, resolving the table or
    ''' decoding any one limit fails. Limits decoded before that failure stay in the array.
    ''' </summary>
    Public Function Leggi_limiti_on_line(modulename As String, modulecodedtitle As String, ownerform As Windows.Forms.Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, AlterParameter As DorroLio.EvmeLor.AlterDeviceEnum, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal descriptor_complete_name As String, ByVal calibrationtype_1based As Integer, ByRef LimitiCalcolati() As Double) As Boolean


        Dim Base As New CalneZa.CalibrationInfoType
        ' Resizing gives 31 zeroed slots, 0 to 30, which matches the highest row Type handled
        ' below; kinds not listed for this descriptor stay 0.
        ReDim LimitiCalcolati(30)

        Dim XD1, XD2, ZN1, ZN2 As Double
        Dim device_name As String
        device_name = ECTDevicesXMLClassObj.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(DeviceFileFullPathWithMultiDeviceIDIFRequired)

        Dim dbclock As New DataSet

        Dim multipledevidpresence As Boolean
        Dim DeviceIsCoded As Boolean

        'inizio lo step di apertura database (qui usato in modo passivo).

        Dim myresult = ECTDevicesXMLClassObj.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, AlterParameter, dbclock, DeviceFileFullPathWithMultiDeviceIDIFRequired, multipledevidpresence, 0, False, False, 0, 0, True, DeviceIsCoded, False, False)

        ' The DataSet is disposed on each path out of this method, including the early returns.
        If myresult = True Then

            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, SupportedProtocolList, False, False, False, False, dbclock, DeviceIsCoded, DeviceFileFullPathWithMultiDeviceIDIFRequired, device_name)


            ' Position 1 is passed, so limits are always read from the first editable table of
            ' this calibration type.
            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, DeviceFileFullPathWithMultiDeviceIDIFRequired, dbclock, DeviceIsCoded, calibrationtype_1based, 1, Base) = True Then

                Dim NByteSingleValue As Integer

                ' Single quotes are doubled so a name such as O'Neil cannot end the string literal
                ' in the Select filter.
                Dim selrows As DataRow() = dbclock.Tables("CalibrationLimits").Select("CalibrationTypeID = '" + Replace(descriptor_complete_name, "'", "''") + "'")
                For ContSingleCalibValue As Integer = 0 To UBound(selrows)

                    ' Val reads only a leading number, so a Type that is empty or not numeric
                    ' becomes 0, and rows with a Type outside both lists below are skipped.
                    Dim res As Integer = CInt(Val(CStr(selrows(ContSingleCalibValue).Item("Type"))))

                    Dim OffsetLimite As Integer

                    Select Case res
                        Case 12, 13, 14, 15, 16, 17, 18, 19, 20
                            ' For types 12 to 20, the pair is read from OffsetByte onward.
                            OffsetLimite = selrows(ContSingleCalibValue).Item("OffsetByte")
                            NByteSingleValue = selrows(ContSingleCalibValue).Item("NByte")
                            XD1 = selrows(ContSingleCalibValue).Item("XD1")
                            XD2 = selrows(ContSingleCalibValue).Item("XD2")
                            ZN1 = selrows(ContSingleCalibValue).Item("ZN1")
                            ZN2 = selrows(ContSingleCalibValue).Item("ZN2")

                            If Not Calcola_limite(res, NByteSingleValue, OffsetLimite, XD1, XD2, ZN1, ZN2, device_name, Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), LimitiCalcolati) Then
                                dbclock.Dispose()
                                Return False

                            End If
                        Case 22, 23, 24, 25, 26, 27, 28, 29, 30
                            '1) schede successive, la stessa routine...
                            NByteSingleValue = selrows(ContSingleCalibValue).Item("NByte") 'numero di byte della singola variabile
                            ' For types 22 to 30 the read starts one value earlier. With
                            ' OffsetByte 20 and NByte 2, bytes 18 and 19 form the first value and
                            ' 20 and 21 the second, so the value at OffsetByte ends up in
                            ' datobyte2, which is the one these cases decode.
                            OffsetLimite = selrows(ContSingleCalibValue).Item("OffsetByte") - NByteSingleValue 'offset al 
                            'limite inferiore.
                            XD1 = selrows(ContSingleCalibValue).Item("XD1")
                            XD2 = selrows(ContSingleCalibValue).Item("XD2")
                            ZN1 = selrows(ContSingleCalibValue).Item("ZN1")
                            ZN2 = selrows(ContSingleCalibValue).Item("ZN2")

                            If Not Calcola_limite(res, NByteSingleValue, OffsetLimite, XD1, XD2, ZN1, ZN2, device_name, Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), LimitiCalcolati) Then
                                dbclock.Dispose()
                                Return False
                            End If

                    End Select

                Next

            Else
                dbclock.Dispose()
                Return False
            End If


        Else
            dbclock.Dispose()
            Return False
        End If

        ' Reached only when every listed limit was decoded.
        dbclock.Dispose()

        Return True
    End Function

    ''' <summary>
    ''' Reads the current value of every entry in ListaVariabiliFormule from the first editable
    ''' table of the given calibration type and stores it in the entry's Value. It returns False if
    ''' opening, resolving or any single read fails, and stops at the first failed read. Entries
    ''' before that failure keep their new values.
    ''' </summary>
    Public Function Leggi_valori_formula_on_line(modulename As String, modulecodedtitle As String, ownerform As Windows.Forms.Form, MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, AlterParameter As DorroLio.EvmeLor.AlterDeviceEnum, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal calibrationtype_1based As Integer, ByRef ListaVariabiliFormule As Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)) As Boolean

        Dim result As Boolean
        Dim Base As New CalneZa.CalibrationInfoType

        Dim index As Integer = ECTDevicesXMLClassObj.GetDevice_Index(DeviceFileFullPathWithMultiDeviceIDIFRequired)
        Dim device_name As String
        device_name = ECTDevicesXMLClassObj.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(DeviceFileFullPathWithMultiDeviceIDIFRequired)

        Dim dbclock As New DataSet

        Dim multipledevidpresence As Boolean
        Dim DeviceIsCoded As Boolean

        'inizio lo step di apertura database (qui usato in modo passivo).

        Dim myresult = ECTDevicesXMLClassObj.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, AlterParameter, dbclock, DeviceFileFullPathWithMultiDeviceIDIFRequired, multipledevidpresence, 0, False, False, 0, 0, True, DeviceIsCoded, False, False)

        If myresult Then

            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(ECTDevicesXMLClassObj, ECTCommObj, SupportedProtocolList, False, False, False, False, dbclock, DeviceIsCoded, DeviceFileFullPathWithMultiDeviceIDIFRequired, device_name)

            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, DeviceFileFullPathWithMultiDeviceIDIFRequired, dbclock, DeviceIsCoded, calibrationtype_1based, 1, Base) Then

                ' Work goes on only if the static table start resolves. Without that, result stays
                ' False even when the earlier steps succeeded.
                Dim null_address As CalneZa.AddressS = ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, device_name, False, True)
                If null_address.IsOK Then

                    Dim OffsetLimite, NByteSingleValue As Integer
                    Dim Signed As Boolean

                    ' Set before the loop, so an empty dictionary returns True.
                    result = True
                    For Each calibrationstruct In ListaVariabiliFormule.Values
                        ' Each entry's Valuerow must have OffsetByte, NByteSingleValue and Signed
                        ' columns; a missing or null column throws here and does not return False.
                        OffsetLimite = CInt(calibrationstruct.Valuerow("OffsetByte"))
                        NByteSingleValue = CInt(calibrationstruct.Valuerow("NByteSingleValue"))
                        Signed = CBool(calibrationstruct.Valuerow("Signed"))

                        ' Four zeroed bytes, of which Leggi_1_valori_online fills at most two, so
                        ' the upper two always stay 0 in the UInt32 below.
                        Dim dati(3) As Byte

                        If Leggi_1_valori_online(NByteSingleValue, OffsetLimite, dati, device_name, Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()) Then

                            ' BitConverter follows the machine's byte order; on a little-endian
                            ' machine dati {&H34, &H12, 0, 0} gives &H1234 = 4660, which matches
                            ' the low-byte-first filling.
                            Dim uintvalue = BitConverter.ToUInt32(dati, 0)


                            Dim tempint As Double

                            Dim trascaler As New GallaNor.ScaleConverter

                            If NByteSingleValue >= 2 Then
                                tempint = trascaler.Bintoing_X(uintvalue, NByteSingleValue, Signed)
                            Else
                                ' For sizes below 2 only dati(0) was filled, so the value is at
                                ' most 255 and CByte cannot overflow.
                                Dim byteunsigned As Byte = CByte(uintvalue)
                                tempint = trascaler.Bintoing_X(byteunsigned, NByteSingleValue, Signed)
                            End If

                            ' CLng rounds to the nearest whole number and sends halves to the even
                            ' one, so a converted 2.5 is stored as 2.
                            calibrationstruct.Value = CLng(tempint)

                        Else

                            ' The first failed read ends the loop, and the remaining entries keep
                            ' their old values.
                            result = False
                            Exit For

                        End If

                    Next

                End If

            End If

        End If

        ' Runs on every path, because this method returns only at the end.
        dbclock.Dispose()

        Return result
    End Function

    ''' <summary>
    ''' Reads one value at iniziotabella + OffsetVariabile into valore, low byte first, in the same
    ''' way as the first half of Leggi_2_valori_per_limite but with no external offset. Only size 2
    ''' reads two bytes; any other size reads just the byte at the offset into valore(0). It returns
    ''' False on the first failed byte.
    ''' </summary>
    Public Function Leggi_1_valori_online(BytesSingolaVar As Integer, OffsetVariabile As Integer, _
                    ByRef valore() As Byte, _
                       devicename As String, iniziotabella As ULong) As Boolean
        Dim result As Boolean = False
        Dim counter As Integer
        Dim countersupermain As Integer
        Dim StartMainCycleIN As Integer
        Dim EndMainCycleIN As Integer
        Dim IncMainCycleIN As Integer
        Dim scarto_addr As Integer

        Dim tolong As Short
        If BytesSingolaVar = 2 Then
            ' With LSBMSB off, the byte at the lower address goes to valore(1), so &H12 then &H34
            ' in memory gives valore {&H34, &H12}.
            If ECTCommObj.DevIDVAR(devicename).LSBMSB = True Then
                StartMainCycleIN = 0 : EndMainCycleIN = 1 : IncMainCycleIN = 1
            Else
                StartMainCycleIN = 1 : EndMainCycleIN = 0 : IncMainCycleIN = -1
            End If
        Else
            IncMainCycleIN = 1 'parto da 0 e arrivo a 1 (max), oppure parto a 0 e tomo a zero.
            StartMainCycleIN = 0
            EndMainCycleIN = 0
        End If


        ' Clearing first keeps the unread high elements at 0 for the UInt32 conversion in the
        ' caller.
        Array.Clear(valore, 0, valore.Length)

        counter = -1
        For countersupermain = StartMainCycleIN To EndMainCycleIN Step IncMainCycleIN
            counter += 1
            scarto_addr = OffsetVariabile + counter
            tolong = Leggi_byte_da_tabella(devicename, iniziotabella, CLng(scarto_addr))
            If tolong >= 0 Then
                valore(countersupermain) = CByte(tolong)
            Else
                Exit Function
            End If
        Next

        result = True

        Return result
    End Function
#Region "IDisposable Support"

    ''' <summary>
    ''' No resources are released: the injected collaborators are not disposed here, so they remain
    ''' the responsibility of whoever supplied them, and only the disposed flag changes.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
            End If
        End If

        Me.disposed = True
    End Sub

    ''' <summary>
    ''' SuppressFinalize has no finalizer to skip in this class, but it follows the standard
    ''' IDisposable pattern for subclasses that add one.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
