' Reads calibration limits and formula variables from a device's memory and turns them into
' numbers. leggi_limiti_on_line and leggi_valori_formula_on_line each load the device description
' into a fresh DataSet. They call GetCalibrationInfo_RAM to find the start address of the first
' editable table of the requested calibration type, then read bytes at offsets from that address.
' Bytes are read one at a time through leggi_2_valori_per_limite or leggi_1_valori_online, which
' call leggi_byte_da_tabella and RICEVI_BYTE and order the bytes so index 0 holds the low byte.
' calcola_limite then turns a limit's two read values into a Double with a formula chosen by the
' limit type.
Imports CalneZa
Imports CalneZa.EvneZa
Imports CalneZa.MathModule
Imports CalneZa.ProcessAndWindowModule
Imports RemotableInterfaceLib

Public Class ECTLimitsClass : Implements IDisposable

    'For dispose
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Interface names built once in the constructor and passed to
    ''' DeviceProperties.GetMainDevicePropertiesByDeviceIndex on every device lookup.
    ''' </summary>
    Private possible_interface_list As List(Of String)

    ''' <summary>
    ''' Collaborators handed in by the constructor and shared by all methods; this class neither
    ''' creates nor disposes them.
    ''' </summary>
    Dim ECTCommObj As SyneBex
    Dim ECTDevicesXMLClassObj As EvmeLor
    Dim MyRemotableInterface As RemoteDeviceManagementInterface
    Dim ECTCalibrationModifier As CalibrationModifier
    Dim CommonMenu As DataSet
    Dim LinguaSel As String

#Region " Costructor "
    '*****************************************************************************
    'Inizializza l'oggetto.
    'INPUT:
    'in_LinguaSel:numero della lingua selezionata
    '*****************************************************************************
    Public Sub New(ByVal in_ECTCommObj As SyneBex, ByVal in_ECTDevicesXMLClassObj As EvmeLor, ByVal in_MyRemotableInterface As RemoteDeviceManagementInterface, ByVal in_ECTCalibrationModifier As CalibrationModifier, ByVal in_CommonMenu As DataSet, ByVal in_LinguaSel As String)

        ECTCommObj = in_ECTCommObj
        ECTDevicesXMLClassObj = in_ECTDevicesXMLClassObj
        MyRemotableInterface = in_MyRemotableInterface
        ECTCalibrationModifier = in_ECTCalibrationModifier
        CommonMenu = in_CommonMenu
        LinguaSel = in_LinguaSel

        possible_interface_list = New List(Of String)
        possible_interface_list.Add("CAN")
        possible_interface_list.Add("K-LINE")
        possible_interface_list.Add("ETHERNET")
    End Sub

#End Region

    ''' <summary>
    ''' Fills Base for the table at 1-based position IndiceCalibrazioneBase1 among the editable rows
    ''' of calibration type TipoCalibrazioneBase1. It returns False at the first lookup that fails.
    ''' DeviceParametersOk is set False at entry and True only on the last step, so every early exit
    ''' leaves it False.
    ''' </summary>
    Public Function GetCalibrationInfo_RAM(ByVal modulename As String, ByVal moduleCodedTitle As String, ByVal IndiceDevice As Integer, ByVal db As DataSet, ByVal deviceIsEncrypted As Boolean, ByVal TipoCalibrazioneBase1 As Integer, ByVal IndiceCalibrazioneBase1 As Integer, ByRef Base As CalibrationInfoType) As Boolean
        GetCalibrationInfo_RAM = False

        Dim pausaflag, flagparolapresente, flagAttivoPerApprendimento, PasswordExpired As Boolean
        Base.DeviceParametersOk = False

        Dim tiporisultato As Boolean
        Dim checksum As Integer

        Dim device_filename_base As String = ""
        Dim Device_tot_length As UInt32
        Dim IndirizzoWwTab1 As Int64

        Dim tipo_calibrazione As Long

        Dim CalibrationMainInfoFound As Boolean = False
        DeviceProperties.GetMainDevicePropertiesByDeviceIndex(ECTDevicesXMLClassObj, ECTCommObj, possible_interface_list, False, CalibrationMainInfoFound, False, False, db, deviceIsEncrypted, device_filename_base, IndiceDevice)

        Base.ContenutoCampoPerAperturaMappa = ECTCommObj.ContenutoCampoGetPassSt(db)
        Base.ContenutoCampoMapDcp = ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(db)
        Base.DescriptorCategory = TipoCalibrazioneBase1

        ' MemoryMap rows of the requested calibration type, ordered by Counter so that position 1
        ' of the editable set below is stable.
        Dim rowsCommonMenuTable As DataRow() = db.Tables("MemoryMap").Select("CalibrationType=" & Str(Base.DescriptorCategory), "Counter ASC")


        Dim rowsCompleteMenuTable_ON_LINE = New DataRow() {}
        Dim rowsCompleteMenuTable_OFF_LINE = New DataRow() {}

        Dim rowsCompleteMenuTable_editable = New DataRow() {}
        Dim rowsCompleteMenuTable_exportable = New DataRow() {}


        ' Fills four row arrays from the MemoryMap rows; only the editable array is read
        ' afterwards.
        ECTDevicesXMLClassObj.ricavaInsiemi_download_upload_editable_exportable(rowsCommonMenuTable, Base.DescriptorCategory, _
                                                                                rowsCompleteMenuTable_ON_LINE, rowsCompleteMenuTable_OFF_LINE, rowsCompleteMenuTable_editable, rowsCompleteMenuTable_exportable)

        ' With no editable table there is no start address, so the call fails before any row is
        ' indexed.
        If rowsCompleteMenuTable_editable.Length = 0 Then Return False
        ' The start address of the first editable table is always resolved, whichever table is
        ' selected, and must be valid for the call to go on.
        Base.IndirizzoAssolutoInizioTab1 = ECTCommObj.Get_XA_AMMStartAddress(True, device_filename_base, rowsCompleteMenuTable_editable(0), "XA_AMMStartAddress")

        If Base.IndirizzoAssolutoInizioTab1.IsOK() = False Then Return False
        ' The index is 1-based, so a value equal to Length is still accepted; this check guards
        ' only the upper bound, and the caller must pass at least 1.
        If rowsCompleteMenuTable_editable.Length < IndiceCalibrazioneBase1 Then
            Dim tabs_detected(0) As String
            tabs_detected(0) = Str(IndiceCalibrazioneBase1)
            Return False
        End If

        ' pausaflag comes back through the call and is copied into Base on the next line.
        Base.DD_PageSize = ECTCommObj.PageSizeFromOpenedDatabase(rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1), "", pausaflag)
        Base.PausaFlag = pausaflag
        Base.MaxDownloadBuffer = CInt(rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1)("MaxDownloadBuffer"))
        ' ReadOnly is an optional column; when the table has no such column the selected table
        ' counts as writable.
        If rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1).Table.Columns.Contains("ReadOnly") Then
            Base.ReadOnlyFlag = CBool(rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1)("ReadOnly"))
        Else
            Base.ReadOnlyFlag = False
        End If
        Base.DD_ByteUpdateDelay = CLng(ECTCommObj.ByteUpdateDelayFromOpenedDatabase(rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1), ""))

        ' The start address of the selected table; callers use it as the base for every byte
        ' offset they read.
        Base.IndirizzoAssolutoInizioTabSelezionata = ECTCommObj.Get_XA_AMMStartAddress(True, device_filename_base, rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1), "XA_AMMStartAddress")

        If Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() = False Then Return False

        ' Stores the selected table's length in Base.num_bytes_tabella, taken from the start, stop
        ' and size fields named here.
        Dim ret_bool As Boolean = ECTCommObj.GetLunghezzaTabella(True, rowsCompleteMenuTable_editable(IndiceCalibrazioneBase1 - 1), device_filename_base, _
                    "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", Base.num_bytes_tabella)
        If ret_bool = False Then Return False

        tiporisultato = False

        If tiporisultato = True Then
            Base.IndirizzoAssolutoWwTab1 = ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, device_filename_base, "", "", ContenutoCampoStpp(Base.ContenutoCampoMapDcp), checksum)

            If Base.IndirizzoAssolutoWwTab1.IsOK() = False Then Return False

            IndirizzoWwTab1 = CLng(Base.IndirizzoAssolutoInizioTab1.ReadOnlyAddressValue()) - CLng(Base.IndirizzoAssolutoWwTab1.ReadOnlyAddressValue())
            If CDec(Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()) >= CDec(IndirizzoWwTab1) Then
                Base.IndirizzoAssolutoWwTabSelezionata.SetAddress(CULng(CDec(Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()) - CDec(IndirizzoWwTab1)))
            Else
                Base.IndirizzoAssolutoWwTabSelezionata.Initialize()
            End If
        End If

        If tiporisultato = True Then

            Dim encrypt As Boolean
            Dim PasswordChanged As Boolean = False

            If ECTCalibrationModifier.Check_Parola_Tabelle(modulename, True, ECTCommObj, device_filename_base, Base.IndirizzoAssolutoWwTabSelezionata.ReadOnlyAddressValue(), CShort(IndiceCalibrazioneBase1), CommonMenu, LinguaSel, False, encrypt, PasswordChanged) = True Then
                flagparolapresente = ECTCommObj.ApriMappa(device_filename_base, Base.ContenutoCampoPerAperturaMappa, CShort(IndiceCalibrazioneBase1), True)
                If PasswordChanged Then
                    CalibrationPasswordHasChanged(Base.DescriptorCategory, IndiceCalibrazioneBase1, moduleCodedTitle)
                End If
            Else
            End If
        End If

        flagAttivoPerApprendimento = False

        Base.DeviceParametersOk = True
        Return True

    End Function


    ''' <summary>
    ''' Reads one byte at absolute address POSIZIONE. It succeeds only when the read call returns 1,
    ''' and then takes the byte from element 1 of the reply. On any other result morso is set to 0
    ''' and the function returns False.
    ''' </summary>
    Public Function RICEVI_BYTE(ByVal devicename As String, ByVal POSIZIONE As UInt64, ByRef morso As Byte) As Boolean
        Dim reply(-1) As Byte
        Dim flag_lettura As Boolean

        If ECTCommObj.SCO_ReadCAN_versioni(True, devicename, POSIZIONE, 1, reply, flag_lettura) = 1 Then
            morso = reply(1)
            Return True
        End If

        morso = 0
        Return False

    End Function


    ''' <summary>
    ''' The result is a Short so that -1 can mean a failed read while 0 to 255 carry the byte;
    ''' callers test for a negative value.
    ''' </summary>
    Public Function leggi_byte_da_tabella(ByVal devicename As String, ByVal iniziotabella As UInt64, ByVal posizione_assoluta As UInt64) As Short
        Dim byte_letto As Byte

        If RICEVI_BYTE(devicename, CULng(iniziotabella + posizione_assoluta), byte_letto) = True Then
            Return byte_letto
        End If

        Return -1

    End Function

    ''' <summary>
    ''' Reads two consecutive values of a limit into valore1 and valore2, which must have at least
    ''' two elements. For 2-byte values with LSBMSB True, offsets +0,+1 go to valore1(0),(1) and
    ''' +2,+3 go to valore2(0),(1). With LSBMSB False the loops run backwards, so offset +0 lands in
    ''' index 1, and index 0 always holds the low byte. For any other size, offset +0 goes to
    ''' valore1(0) and offset +1 goes to valore2(1).
    ''' </summary>
    Public Function leggi_2_valori_per_limite(ByVal BytesSingolaVar As Integer, ByVal OffsetLimite As Integer, ByRef valore1 As Byte(), ByRef valore2 As Byte(), ByVal devicename As String, ByVal iniziotabella As UInt64, ByVal OFFSETESTERNO As Long) As Boolean
        leggi_2_valori_per_limite = False


        Dim XD1min As Integer, XD1Max As Integer, XD2min As Integer, XD2Max As Integer, Posizionamento As Integer, CrescendoDecrescendo As Integer
        Dim j As Integer, current_value, OffsetValue As Integer, byte_letto As Short

        If BytesSingolaVar = 2 Then
            OffsetValue = 2

            If ECTCommObj.DevIDVAR(devicename).LSBMSB = True Then

                XD1min = 0
                XD1Max = 1
                XD2min = 0
                XD2Max = 1

                Posizionamento = 1
            Else
                XD1min = 1
                XD1Max = 0
                XD2min = 1
                XD2Max = 0

                Posizionamento = -1
            End If

        Else
            OffsetValue = +1

            Posizionamento = 1
            XD1min = 0
            XD1Max = 0
            XD2min = 1
            XD2Max = 1

        End If

        ' Clearing first keeps the unread upper bytes at zero, because only one or two indices are
        ' written.
        Array.Clear(valore1, 0, valore1.Length)
        j = -1
        For current_value = XD1min To XD1Max Step Posizionamento
            j += 1

            ' j counts bytes in device order while current_value picks the array slot, which
            ' separates reading order from storage order.
            byte_letto = leggi_byte_da_tabella(devicename, iniziotabella, CULng(OffsetLimite + j + OFFSETESTERNO))

            If byte_letto < 0 Then Return False
            valore1(current_value) = CByte(byte_letto)
        Next

        Array.Clear(valore2, 0, valore2.Length)
        j = -1
        For current_value = XD2min To XD2Max Step Posizionamento
            j += 1

            byte_letto = leggi_byte_da_tabella(devicename, iniziotabella, CULng(OffsetLimite + j + OffsetValue + OFFSETESTERNO))

            If byte_letto < 0 Then Return False
            valore2(current_value) = CByte(byte_letto)
        Next

        Return True

    End Function


    ''' <summary>
    ''' Reads the limit at OffsetLimite and writes one Double to limiticalcolati(Tipo), so the array
    ''' must reach index Tipo. An unknown Tipo returns False and writes nothing. Any failed read
    ''' also returns False before the array is touched.
    ''' </summary>
    Public Function calcola_limite(ByVal Tipo As Integer, ByVal NByteSingleValue As Integer, ByVal OffsetLimite As Integer, _
                                   ByVal XD1 As Double, ByVal XD2 As Double, ByVal ZN1 As Double, ByVal ZN2 As Double, _
                                   ByVal devicename As String, ByVal iniziotabella As UInt64, ByRef limiticalcolati As Double()) As Boolean
        calcola_limite = False

        Dim NByteFirstValue As Integer


        Dim var_letta(3) As Byte
        Dim var_letta_(3) As Byte

        Dim ris As Double = 0
        Dim temp_CALCOLATO1 As Double, temp_CALCOLATO2 As Double, temp_FORMULA As Double
        Dim temp_UD1 As Double, temp_UD2 As Double, temp_CHECK1 As Double, temp_CHECK2 As Double

        Select Case Tipo
            ' Result is 1.5E7*UD2/(UD1*2^ZN1)/ZN2, and a ZN2 of 0 counts as 1. For example,
            ' UD1=1000, UD2=2000, ZN1=2, ZN2=1 gives 3E10/4000 = 7 500 000.
            Case 22
                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CalcolavaloreDaArray(var_letta)
                temp_CALCOLATO2 = CDbl(CInt(var_letta_(1)) * 256 + CInt(var_letta_(0)))


                temp_UD1 = temp_CALCOLATO1
                temp_UD2 = temp_CALCOLATO2
                temp_FORMULA = ZN2
                temp_CHECK1 = ZN1

                ' Both values zero gives 0. A zero UD1 with a nonzero UD2 makes a Double division
                ' by zero, which gives an infinite value rather than an exception.
                If (temp_UD1 = 0) And (temp_UD2 = 0) Then
                    ris = 0
                Else
                    If temp_FORMULA = 0 Then temp_FORMULA = 1

                    ris = CDbl(1.5E+007) * CDbl(temp_UD2) / (CDbl(temp_UD1) * CDbl((2 ^ temp_CHECK1))) / (CDbl(temp_FORMULA))
                End If

            ' Same formula as type 22, but the first value is read directly as little-endian
            ' bytes, and 3.84E9/(UD1*2^ZN1)/ZN2 is added. With UD1=1000, UD2=2000, ZN1=2, ZN2=1
            ' this is 7 500 000 + 960 000 = 8 460 000.
            Case 12
                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CDbl(CInt(var_letta(1)) * 256 + CInt(var_letta(0)))
                temp_CALCOLATO2 = CDbl(CInt(var_letta_(1)) * 256 + CInt(var_letta_(0)))


                temp_UD1 = temp_CALCOLATO1
                temp_UD2 = temp_CALCOLATO2
                temp_FORMULA = ZN2
                temp_CHECK1 = ZN1

                If (temp_UD1 = 0) And (temp_UD2 = 0) Then
                    ris = 0
                Else
                    If temp_FORMULA = 0 Then temp_FORMULA = 1

                    ris = CDbl(1.5E+007) * CDbl(temp_UD2) / (CDbl(temp_UD1) * CDbl((2 ^ CDbl(temp_CHECK1)))) / (CDbl(temp_FORMULA))
                    ris += CDbl(3840000000) / (CDbl(temp_UD1) * CDbl((2 ^ CDbl(temp_CHECK1)))) / (CDbl(temp_FORMULA))
                End If

            Case 13
                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CDbl(CInt(var_letta(1)) * 256 + CInt(var_letta(0)))
                temp_CALCOLATO2 = CDbl(CInt(var_letta_(1)) * 256 + CInt(var_letta_(0)))


                temp_UD1 = temp_CALCOLATO1
                temp_UD2 = temp_CALCOLATO2


                ' Combines the two read values, first scaled by 256: UD1=258 and UD2=3 give 66
                ' 051.
                ris = temp_UD1 * 256 + temp_UD2
            Case 23
                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CDbl(CInt(var_letta(1)) * 256 + CInt(var_letta(0)))
                temp_CALCOLATO2 = CDbl(CInt(var_letta_(1)) * 256 + CInt(var_letta_(0)))


                temp_UD2 = temp_CALCOLATO2

                ' Only the second read value is returned; the first is read but not used in the
                ' result.
                ris = temp_UD2


            ' XD1 sets the sign of the second value: 0 forces it negative, 1 positive, and 2 hands
            ' it to CONV_COMP2_Limite_con_segno with a maximum of 65535. Any other XD1 leaves it
            ' as read. The sum is then divided by 10^XD2, so v1=1000, v2=250, XD1=0, XD2=1 gives
            ' (1000-250)/10 = 75.
            Case 14, 15, 16, 17, 18, 19, 20
                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CInt(var_letta(1)) * 256 + CInt(var_letta(0))
                temp_CALCOLATO2 = CInt(var_letta_(1)) * 256 + CInt(var_letta_(0))

                temp_UD1 = XD1
                temp_UD2 = XD2

                ' temp_UD1 is a Double, so only exact values 0, 1 and 2 match a case.
                Select Case temp_UD1
                    Case 0
                        temp_CALCOLATO2 = -Math.Abs(temp_CALCOLATO2)
                    Case 1
                        temp_CALCOLATO2 = Math.Abs(temp_CALCOLATO2)
                    Case 2
                        Dim max_supportali As UInt64 = 65535
                        CONV_COMP2_Limite_con_segno(temp_CALCOLATO2, max_supportali)
                End Select

                ris = (temp_CALCOLATO1 + temp_CALCOLATO2) / CDbl((10 ^ temp_UD2))
            ' Same sign handling as types 14 to 20, but only the second value is scaled: v2=250,
            ' XD1=1, XD2=2 gives 2.5.
            Case 24, 25, 26, 27, 28, 29, 30

                If leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, var_letta, var_letta_, devicename, iniziotabella, 0) = False Then Return False

                temp_CALCOLATO1 = CInt(var_letta(1)) * 256 + CInt(var_letta(0))
                temp_CALCOLATO2 = CInt(var_letta_(1)) * 256 + CInt(var_letta_(0))

                temp_UD1 = XD1
                temp_UD2 = XD2

                Select Case temp_UD1
                    Case 0
                        temp_CALCOLATO2 = -Math.Abs(temp_CALCOLATO2)
                    Case 1
                        temp_CALCOLATO2 = Math.Abs(temp_CALCOLATO2)
                    Case 2
                        Dim max_supportali As UInt64 = 65535
                        CONV_COMP2_Limite_con_segno(temp_CALCOLATO2, max_supportali)
                End Select

                ris = (temp_CALCOLATO2) / CDbl((10 ^ temp_UD2))


            Case Else
                Return False
        End Select


        limiticalcolati(Tipo) = ris

        Return True

    End Function


    ''' <summary>
    ''' Computes all calibration limits of one descriptor from live device memory. It returns True
    ''' only if the device description loads, the table address resolves and every supported limit
    ''' row is read. The parameter MyRemotableInterface hides the field of the same name, so the
    ''' caller's value is used.
    ''' </summary>
    Public Function leggi_limiti_on_line(ByVal modulename As String, ByVal modulecodedtitle As String, _
                                         ByVal ownerform As System.Windows.Forms.Form, _
                                         ByVal MyRemotableInterface As RemoteDeviceManagementInterface, _
                                         ByVal devicefile As String, ByVal descriptor_complete_name As String, ByVal calibrationtype_1based As Integer, _
                                         ByRef LimitiCalcolati As Double()) As Boolean
        leggi_limiti_on_line = False
        Dim info_module As New CalibrationInfoType

        ' ReDim gives a fresh zero-filled array with indices 0 to 30, so limit types without a row
        ' stay at 0 and the caller's old array is dropped.
        ReDim LimitiCalcolati(30)

        Dim ID_device_corrente As Integer, bt1 As Double, bt2 As Double
        Dim pl1 As Double, pl2 As Double, Grandezza As Integer, contenevariabiletabella As Boolean
        Dim deviceIsEncrypted As Boolean

        ID_device_corrente = ECTDevicesXMLClassObj.GetDevice_Index(devicefile)

        Dim device_filename_base As String = ECTDevicesXMLClassObj.GetDevice_BaseName(ID_device_corrente)

        Dim newdb As New DataSet

        ' A new DataSet is filled for this call only and is disposed on every exit path below.
        If ECTDevicesXMLClassObj.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, newdb, ID_device_corrente, _
                                                        contenevariabiletabella, 0, False, False, 0, 0, True, deviceIsEncrypted, False, False) = True Then


            Dim CalibrationMainInfoFound As Boolean = False
            DeviceProperties.GetMainDevicePropertiesByDeviceIndex(ECTDevicesXMLClassObj, ECTCommObj, possible_interface_list, False, CalibrationMainInfoFound, False, False, newdb, deviceIsEncrypted, device_filename_base, ID_device_corrente)

            ' Passes table position 1, so limits are always read from the first editable table of
            ' the calibration type.
            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, ID_device_corrente, newdb, deviceIsEncrypted, calibrationtype_1based, 1, info_module) = True Then

                'legge limimiti calcolati
                Dim limits_rows As DataRow() = newdb.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & Replace(descriptor_complete_name, "'", "''") & "'")

                For l = 0 To UBound(limits_rows)
                    ' Val turns a non-numeric Type into 0, which matches no case, so that row is
                    ' skipped. When two rows share a Type, the later row overwrites the earlier
                    ' result.
                    Dim [type] As Integer = CInt(Val(CStr(limits_rows(l)("Type"))))
                    Select Case [type]
                        Case 12, 13, 14, 15, 16, 17, 18, 19, 20
                            Grandezza = CInt(limits_rows(l)("NByte"))
                            Bt1 = CDbl(limits_rows(l)("XD1"))
                            Bt2 = CDbl(limits_rows(l)("XD2"))
                            Pl1 = CDbl(limits_rows(l)("ZN1"))
                            Pl2 = CDbl(limits_rows(l)("ZN2"))
                            If calcola_limite([type], Grandezza, CInt(limits_rows(l)("OffsetByte")), Bt1, Bt2, Pl1, Pl2, device_filename_base, info_module.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), LimitiCalcolati) = False Then
                                newdb.Dispose()
                                Return False
                            End If

                        Case 22, 23, 24, 25, 26, 27, 28, 29, 30

                            Grandezza = CInt(limits_rows(l)("NByte"))
                            ' Types 22 to 30 point past the value, so NByte is subtracted:
                            ' OffsetByte 10 with NByte 2 reads from offset 8.
                            Dim ByteOffset As Integer = CInt(limits_rows(l)("OffsetByte")) - Grandezza
                            'ogni offset sempre riferito al fondo
                            Bt1 = CDbl(limits_rows(l)("XD1"))
                            Bt2 = CDbl(limits_rows(l)("XD2"))
                            Pl1 = CDbl(limits_rows(l)("ZN1"))
                            Pl2 = CDbl(limits_rows(l)("ZN2"))
                            If calcola_limite([type], Grandezza, ByteOffset, Bt1, Bt2, Pl1, Pl2, device_filename_base, info_module.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), LimitiCalcolati) = False Then
                                newdb.Dispose()
                                Return False
                            End If
                    End Select
                Next
                leggi_limiti_on_line = True

            End If

        End If

        newdb.Dispose()
        Return leggi_limiti_on_line

    End Function


#Region " xab limiti"


    ''' <summary>
    ''' Reads each variable in ListaVariabiliFormule from the selected table and writes the decoded
    ''' number into its Value. It uses the item row's OffsetByte, NByteSingleValue and Signed
    ''' fields. The function returns True only if every read succeeds. A failed read stops the loop,
    ''' and the items read before it keep their new values.
    ''' </summary>
    Public Function leggi_valori_formula_on_line(ByVal modulename As String, ByVal modulecodedtitle As String, _
                                                    ByVal ownerform As System.Windows.Forms.Form, _
                                                    ByVal MyRemotableInterface As RemoteDeviceManagementInterface, _
                                                    ByVal devicefile As String, ByVal descriptor_complete_name As String, _
                                                    ByVal calibrationtype_1based As Integer, _
                                                    ByRef ListaVariabiliFormule As System.Collections.Generic.Dictionary(Of String, CalibrationValueStructureAndContent)) As Boolean

        leggi_valori_formula_on_line = False
        Dim info_module As New CalibrationInfoType

        Dim ID_device_corrente As Integer
        Dim device_filename_base As String
        Dim contenevariabiletabella As Boolean
        Dim deviceIsEncrypted As Boolean
        Dim ret_bool As Boolean
        Dim start_address As AddressValueType

        ID_device_corrente = ECTDevicesXMLClassObj.GetDevice_Index(devicefile)
        device_filename_base = ECTDevicesXMLClassObj.GetDevice_BaseName(ID_device_corrente)

        Dim newdb As New DataSet

        If ECTDevicesXMLClassObj.MyReadXML_device_MACRO(ownerform, MyRemotableInterface, newdb, ID_device_corrente, _
                                                            contenevariabiletabella, 0, False, False, 0, 0, True, deviceIsEncrypted, False, False) = True Then


            Dim CalibrationMainInfoFound As Boolean = False
            DeviceProperties.GetMainDevicePropertiesByDeviceIndex(ECTDevicesXMLClassObj, ECTCommObj, possible_interface_list, False, CalibrationMainInfoFound, False, False, newdb, deviceIsEncrypted, device_filename_base, ID_device_corrente)

            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, ID_device_corrente, newdb, deviceIsEncrypted, calibrationtype_1based, 1, info_module) = True Then
                ' This address is only checked for validity; the reads below use the selected
                ' table's start address instead.
                start_address = ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, device_filename_base, False)
                If start_address.IsOK() = True Then

                    leggi_valori_formula_on_line = True

                    For Each accessDescriptorItem As CalibrationValueStructureAndContent In ListaVariabiliFormule.Values

                        Dim OffsetByte As Integer = CInt(accessDescriptorItem.Valuerow("OffsetByte"))
                        Dim Grandezza As Integer = CInt(accessDescriptorItem.Valuerow("NByteSingleValue"))
                        Dim signed As Boolean = CBool(accessDescriptorItem.Valuerow("Signed"))

                        ' Four bytes so that BitConverter.ToUInt32 can read a full word;
                        ' leggi_1_valori_online fills at most two of them and zeroes the rest.
                        Dim var_letta(3) As Byte

                        ret_bool = leggi_1_valori_online(Grandezza, OffsetByte, var_letta, device_filename_base, info_module.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue())
                        If ret_bool = False Then
                            leggi_valori_formula_on_line = False
                            Exit For
                        End If

                        ' Little-endian on the usual platforms: bytes {&H34, &H12, 0, 0} give
                        ' &H1234 = 4660.
                        Dim temp_value As UInt32 = BitConverter.ToUInt32(var_letta, 0)

                        Dim tempdouble As Double
                        If Grandezza >= 2 Then
                            tempdouble = EvneZa.Bintoing_X(temp_value, 1, 0, 0, 1, Grandezza, signed)
                        Else
                            tempdouble = EvneZa.Bintoing_X(CByte(temp_value), 1, 0, 0, 1, Grandezza, signed)
                        End If

                        accessDescriptorItem.Value = CULng(tempdouble)
                    Next
                End If
            End If

        End If

        newdb.Dispose()

    End Function

    ''' <summary>
    ''' Reads one variable into valore: two bytes when BytesSingolaVar is 2, otherwise one byte into
    ''' valore(0). With LSBMSB False the byte at offset +0 is stored at index 1, so index 0 always
    ''' holds the low byte. It returns False on the first failed byte.
    ''' </summary>
    Public Function leggi_1_valori_online(ByVal BytesSingolaVar As Integer, ByVal OffsetVariabile As Integer, ByRef valore As Byte(), ByVal devicename As String, ByVal iniziotabella As UInt64) As Boolean
        leggi_1_valori_online = False


        Dim XD1min As Integer, XD1Max As Integer, Posizionamento As Integer, CrescendoDecrescendo As Integer
        Dim j As Integer, current_value, OffsetValue As Integer, byte_letto As Short

        If BytesSingolaVar = 2 Then

            If ECTCommObj.DevIDVAR(devicename).LSBMSB = True Then

                XD1min = 0
                XD1Max = 1

                Posizionamento = +1
            Else
                XD1min = 1
                XD1Max = 0

                Posizionamento = -1
            End If

        Else

            Posizionamento = 1
            XD1min = 0
            XD1Max = 0

        End If

        Array.Clear(valore, 0, valore.Length)
        j = -1
        For current_value = XD1min To XD1Max Step Posizionamento
            j += 1

            byte_letto = leggi_byte_da_tabella(devicename, iniziotabella, CULng(OffsetVariabile + j))

            If byte_letto < 0 Then Return False
            valore(current_value) = CByte(byte_letto)
        Next

        Return True

    End Function

#End Region

#Region " IDisposable Support"
    'Implement IDisposable. 
    'see http://msdn.microsoft.com/library/?url=/library/en-us/cpref/html/frlrfsystemidisposableclasstopic.asp

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        ' Only the disposed flag changes; the collaborators passed to the constructor are left to
        ' their owners.
        If Not Me.disposed Then
        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
