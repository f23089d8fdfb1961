' Describes one device value and turns raw reply bytes into it. One of the two Init methods looks
' up a row in the DataSet: a calibration value or a channel. From that row it takes the type flags
' and the scaling, and it has the SyneBex object resolve the absolute address and the byte count.
' GetParametriPerLettura then hands the address, size and signedness to the code that performs the
' read, retrying the address lookup if the size is still zero. AssegnaValoreDaBuffer decodes the
' received buffer with those flags and the scaling, and stores a numeric and a string result that
' the getters return. Clone gives a copy its own scaling and address.
Imports GallaNor
Imports CalneZa

Public Class OnTheFlyChannel
    Implements ICloneable

    ''' <summary>
    ''' Communication object given to the constructor; it resolves addresses and decodes integer
    ''' buffers, and MemberwiseClone leaves clones sharing it.
    ''' </summary>
    Private targetCom As SyneBex

    ''' <summary>
    ''' The three Temporary fields identify the source row and are reset to "" on every failed
    ''' initialisation; GetParametriPerLettura reuses them to resolve the address again.
    ''' </summary>
    Public TemporaryChannelID As String
    Public TemporaryDbTable As String
    Public TemporaryDescriptorName As String

    Private keyDevice As String

    Public MinEdit As Double
    Public MaxEdit As Double

    Private typeCH As Int16
    Private fullAddress As AddressS
    Private valueIs_signed As Boolean
    ''' <summary>
    ''' Size of the value in bytes; zero means not resolved, and IsValid, both Init results and
    ''' GetParametriPerLettura test it as greater than zero.
    ''' </summary>
    Private nBytes As Integer

    ''' <summary>
    ''' Gains and offsets used by both decoding branches of AssegnaValoreDaBuffer.
    ''' </summary>
    Private mScaling As DorroLio.DtbScalingOrFormula

    Private valueIs_lsbmsb As Boolean
    Private valueIs_string As Boolean

    Private valueIs_float As Boolean

    ''' <summary>
    ''' Results of the last decode, overwritten by AssegnaValoreDaBuffer and reset by AzzeraValore.
    ''' </summary>
    Private mValoreNumericoLetto As Double
    Private UltimoValoreStringaLetto As String

    Public EsitoUltimaLettura As Boolean

    ''' <summary>
    ''' Creates the address and scaling objects up front, so the failure branches of the Init
    ''' methods can call fullAddress.Initialize without a Nothing check; nBytes of zero marks the
    ''' channel as not initialised.
    ''' </summary>
    Public Sub New(ByVal IN_ECTCommObj As SyneBex)
        fullAddress = New AddressS
        targetCom = IN_ECTCommObj
        mScaling = New DorroLio.DtbScalingOrFormula
        nBytes = 0
    End Sub

    ''' <summary>
    ''' Acts only when ID is non-empty, db is given and ElfOriented is true. It filters
    ''' CalibrationValues by FactoryName and CalibrationTypeID, adding Validated=True when that
    ''' column exists. It then needs exactly one row whose Type is Eprom__LocalGatewayAddress. Every
    ''' other outcome clears the identity, the address, the signedness and nBytes. The result is
    ''' true only when nBytes is positive and the address reports IsOK.
    ''' </summary>
    Public Function InitAsELFOrientedCalibrationValue(ByVal DescriptorName As String, ByVal ID As String, ByVal db As System.Data.DataSet, ByVal DeviceKey As String, ByVal ElfOriented As Boolean, ByVal online As Boolean) As Boolean

        Dim Result As Boolean

        Result = False

        If ID = "" Or db Is Nothing Or ElfOriented = False Then
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            fullAddress.Initialize()
            valueIs_signed = False
            nBytes = 0
        Else

            keyDevice = DeviceKey

            TemporaryChannelID = ID
            TemporaryDbTable = "CalibrationValues"
            TemporaryDescriptorName = DescriptorName


            ' Read before any lookup, so the byte order stays set even when the lookup fails; it
            ' needs a Microchip table with at least one row.
            valueIs_lsbmsb = CBool(db.Tables("Microchip").Rows(0).Item("MC_LSBMSB"))
            Dim tlinea As String

            If db.Tables.Contains("CommunicationLineSettings") AndAlso db.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                If db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
                    tlinea = db.Tables("CommunicationLineSettings").Rows(0).Item("Line")
                End If
            End If
            If TemporaryChannelID <> "" Then
                Dim FilterString As String

                ' For example, ID "P1" and descriptor "C" give "(FactoryName = 'P1') AND
                ' (CalibrationTypeID = 'C')".
                FilterString = "(FactoryName = '" & TemporaryChannelID & "') AND (CalibrationTypeID = '" & DescriptorName & "')"

                If db.Tables("CalibrationValues").Columns.Contains("Validated") Then
                    FilterString &= " AND (Validated=True)"
                End If
                Dim Rw() As DataRow = db.Tables("CalibrationValues").Select(FilterString)

                ' Rw is tested for Nothing and length only after this call, so whatever this call
                ' does to it decides whether exactly one row is left.
                RiduciRigheInBaseACase2(Rw, "FactoryName", TemporaryChannelID, True)

                If Not Rw Is Nothing Then

                    If Rw.Length = 1 Then

                        typeCH = CShort(Val(Rw(0).Item("Type")))

                        If typeCH = EC_Enumerations_Type.Eprom__LocalGatewayAddress Then

                            ' Resolved with the table name and descriptor, unlike InitAsChannel,
                            ' which passes empty strings for both.
                            fullAddress = targetCom.IndirizzoSToAssolutoDaContenuto(online, keyDevice, "CalibrationValues", DescriptorName, TemporaryChannelID, nBytes)

                            Dim r As ScaleConverter
                            r = New ScaleConverter
                            GetScalingParameters(Rw(0), db.Tables("CalibrationScalings"), "Var_ScalingID", r)

                            ' Stores a clone, so the converter filled by GetScalingParameters is
                            ' not shared with mScaling.
                            mScaling.scaling = CType(r.Clone, GallaNor.ScaleConverter)

                            ' Signedness comes from the row's signed column here, whereas
                            ' InitAsChannel derives it from Type.
                            valueIs_signed = CBool(Rw(0).Item("signed"))

                            If Rw(0).Table.Columns.Contains("ELFVarType") Then
                                valueIs_float = CalneZa.EvneZa.IsFloat(Val(Rw(0).Item("ELFVarType")))
                            Else
                                valueIs_float = False
                            End If

                            valueIs_string = False

                            ' The cells are converted to Double implicitly, so a null cell throws
                            ' here.
                            MinEdit = Rw(0).Item("Var_MinEdit")
                            MaxEdit = Rw(0).Item("Var_MaxEdit")
                        Else
                            TemporaryChannelID = ""
                            TemporaryDbTable = ""
                            TemporaryDescriptorName = ""
                            fullAddress.Initialize()
                            valueIs_signed = False
                            nBytes = 0
                        End If

                    Else
                        TemporaryChannelID = ""
                        TemporaryDbTable = ""
                        TemporaryDescriptorName = ""
                        fullAddress.Initialize()
                        valueIs_signed = False
                        nBytes = 0
                    End If
                Else
                    TemporaryChannelID = ""
                    TemporaryDbTable = ""
                    TemporaryDescriptorName = ""
                    fullAddress.Initialize()
                    valueIs_signed = False
                    nBytes = 0
                End If

            Else
                TemporaryChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                fullAddress.Initialize()
                valueIs_signed = False
                nBytes = 0
            End If
        End If

        ' VB's And does not short-circuit, so IsOK is evaluated even when nBytes is zero.
        Result = nBytes > 0 And fullAddress.IsOK

        Return Result

    End Function

    ''' <summary>
    ''' A purely numeric ID gets a "*" prefix, and any "*"-prefixed numeric ID is looked up by
    ''' TabAdr. Other IDs are looked up by FactoryName only when ElfOriented is true and otherwise
    ''' end with no row. For example, "42" and "*42" both select "TabAdr=42". "Speed" with
    ''' ElfOriented selects FactoryName 'Speed', and "Speed" without it clears the channel.
    ''' </summary>
    Public Function InitAsChannel(ByVal ID As String, ByVal db As System.Data.DataSet, ByVal DeviceKey As String, ByVal ElfOriented As Boolean, ByVal online As Boolean) As Boolean      ' ====== inizializza le informazioni che fanno capo a Tab_channel ======= per una ECU

        Dim Result As Boolean
        Result = False

        If ID = "" Or db Is Nothing Then
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            fullAddress.Initialize()
            valueIs_signed = False
            nBytes = 0
        Else

            ' The device key is stored in upper case here, but unchanged by the calibration
            ' initialiser.
            keyDevice = DeviceKey.ToUpper
            TemporaryChannelID = ID
            TemporaryDbTable = "Channels"
            TemporaryDescriptorName = ""

            Dim IDOriginate As String
            IDOriginate = ""

            valueIs_lsbmsb = CBool(db.Tables("Microchip").Rows(0).Item("MC_LSBMSB"))
            Dim tlinea As String

            If db.Tables.Contains("CommunicationLineSettings") AndAlso db.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                If db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
                    tlinea = db.Tables("CommunicationLineSettings").Rows(0).Item("Line")
                End If
            End If

            Dim Select_ID As Boolean = False

            If IsNumeric(TemporaryChannelID) Then
                IDOriginate = "*" & TemporaryChannelID
            Else
                IDOriginate = TemporaryChannelID
            End If

            ' For example, "*7" passes: it starts with "*", is longer than 1, and "7" is numeric.
            If IDOriginate.StartsWith("*") AndAlso (IDOriginate.Length > 1) AndAlso IsNumeric(IDOriginate.Substring(1, IDOriginate.Length - 1)) Then
                Select_ID = True
            End If

            If IDOriginate <> "" Then

                Dim Rw() As DataRow
                If ElfOriented And Select_ID = False Then
                    Dim FilterString As String
                    FilterString = "(FactoryName = '" & TemporaryChannelID & "')"
                    If db.Tables("Channels").Columns.Contains("Validated") Then
                        FilterString &= " AND (Validated=True)"
                    End If
                    Rw = db.Tables("Channels").Select(FilterString)
                    RiduciRigheInBaseACase2(Rw, "FactoryName", TemporaryChannelID, True)
                Else

                    Dim IdSenzaAsterisco As String = ""
                    Dim IDC As String
                    IDC = TemporaryChannelID.Trim

                    If IDC.StartsWith("*") And IDC.Length > 1 Then
                        IdSenzaAsterisco = IDC.Substring(1, IDC.Length - 1)
                    Else
                        IdSenzaAsterisco = IDC
                    End If

                    If IdSenzaAsterisco <> "" Then

                        If IsNumeric(IdSenzaAsterisco) Then
                            Try
                                Dim ilong As Long
                                ' CInt rounds and throws beyond the Int32 range; the Catch turns
                                ' that into no row. For example, "007" becomes "7" and selects
                                ' TabAdr=7.
                                ilong = CInt(IdSenzaAsterisco)
                                IdSenzaAsterisco = ilong.ToString.Trim

                                Rw = db.Tables("Channels").Select("TabAdr=" & IdSenzaAsterisco)

                            Catch ex As Exception
                                Rw = Nothing
                            End Try
                        Else
                            Rw = Nothing
                        End If
                    Else
                        Rw = Nothing
                    End If

                End If

                If Not Rw Is Nothing Then

                    If Rw.Length = 1 Then

                        typeCH = CShort(Val(Rw(0).Item("Type")))

                        ' The lookup key is IDOriginate, so numeric IDs are resolved with their
                        ' "*" prefix and with empty table and descriptor.
                        fullAddress = targetCom.IndirizzoSToAssolutoDaContenuto(online, keyDevice, "", "", IDOriginate, nBytes) ' la buona cosa

                        Dim r As ScaleConverter
                        r = New ScaleConverter


                        GetScalingParameters(Rw(0), db.Tables("CalibrationScalings"), "Channel_ScalingID", r)

                        mScaling.scaling = CType(r.Clone, GallaNor.ScaleConverter)

                        ' Signedness is derived from the Type code through IsSigned.
                        valueIs_signed = IsSigned(CShort(Val(Rw(0).Item("Type"))))

                        If Rw(0).Table.Columns.Contains("ELFVarType") Then
                            valueIs_float = CalneZa.EvneZa.IsFloat(Val(Rw(0).Item("ELFVarType")))
                        Else
                            valueIs_float = False
                        End If

                        ' The string flag is set only for STRINGA, and AssegnaValoreDaBuffer
                        ' checks it only after the float flag.
                        If CShort(Val(Rw(0).Item("Type"))) = EC_Enumerations_Type.STRINGA Then
                            valueIs_string = True
                        Else
                            valueIs_string = False
                        End If

                        ' The edit limits come from the graph range columns MinGraph and MaxGraph.
                        MinEdit = Rw(0).Item("MinGraph")
                        MaxEdit = Rw(0).Item("MaxGraph")
                    Else
                        TemporaryChannelID = ""
                        TemporaryDbTable = ""
                        TemporaryDescriptorName = ""
                        fullAddress.Initialize()
                        valueIs_signed = False
                        nBytes = 0
                    End If
                Else
                    TemporaryChannelID = ""
                    TemporaryDbTable = ""
                    TemporaryDescriptorName = ""
                    fullAddress.Initialize()
                    valueIs_signed = False
                    nBytes = 0
                End If

            Else
                TemporaryChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                fullAddress.Initialize()
                valueIs_signed = False
                nBytes = 0
            End If
        End If

        Result = nBytes > 0 And fullAddress.IsOK

        Return Result
    End Function
    ' ---------------------------------------------------------------------------------------------




    '  -----------------------------------------------------------------------------------------
    Public Function IsValid() As Boolean
        ' Checks the size only; the address's IsOK is not considered.
        Return nBytes > 0
    End Function
    ' ----------------------------------------------------------------------------------------


    '  -----------------------------------------------------------------------------------------
    Public Sub AzzeraValore()
        ' Clears only the last results; the address, size and scaling stay as they are.
        mValoreNumericoLetto = 0
        UltimoValoreStringaLetto = ""

        EsitoUltimaLettura = False
    End Sub
    ' ----------------------------------------------------------------------------------------



    '  -----------------------------------------------------------------------------------------
    Public Sub AssegnaValoreDaBuffer(ByRef CanRxBuffer() As Byte)

        ' Float values are tried first, then strings, then integers. Both numeric paths apply
        ' ((v*G1+O1)/(v*G2+O2))*G3+O3, and a zero denominator makes the middle stage 0, so the
        ' result is O3. For example, G1=1, O1=0, G2=0, O2=1, G3=0.1, O3=-40 turn raw 650 into 650,
        ' then 25.
        Dim dblValue As Double
        Dim OK_flag As Boolean = True

        If valueIs_float Then
            ' ===================
            dblValue = MathModule.GeneralReadFloatDataFromBuffer(CanRxBuffer, nBytes, valueIs_lsbmsb, OK_flag)

            Dim conv As Double = dblValue * mScaling.scaling.G2 + mScaling.scaling.O2
            If conv <> 0 Then
                dblValue = (dblValue * mScaling.scaling.G1 + mScaling.scaling.O1) / conv
            Else
                dblValue = 0
            End If
            dblValue = dblValue * mScaling.scaling.G3 + mScaling.scaling.O3

            mValoreNumericoLetto = dblValue
            ' Formatted with up to 10 significant decimals, with commas replaced by dots so the
            ' text always uses "." as separator.
            UltimoValoreStringaLetto = Replace(NUM_to_STRINGA_decimali_significativi(mValoreNumericoLetto, 10, "."), ",", ".")

            ' ===================
        Else

            If valueIs_string Then

                Dim s As String

                ' The bytes become hex text, then a string of nBytes characters. The numeric value
                ' is the character code of the first character, for example 65 for "A".
                s = StringModule.FromOneBasedByteArrayToHexString(nBytes, False, CanRxBuffer)

                UltimoValoreStringaLetto = StringModule.STRING_FROM_HEX(s, nBytes)
                If UltimoValoreStringaLetto.Length > 0 Then
                    mValoreNumericoLetto = Convert.ToByte(CChar(UltimoValoreStringaLetto.Substring(0, 1)))
                Else
                    mValoreNumericoLetto = 0
                End If

            Else

                dblValue = targetCom.GeneralReadDataFromBuffer(CanRxBuffer, nBytes, valueIs_lsbmsb, OK_flag)

                ' Two's complement for nBytes bytes: with 2 bytes TheMax is 65536, so raw 65535
                ' (at least 32768) becomes -1, while 32767 is kept.
                If valueIs_signed Then
                    Dim TheMax As Double = 1

                    For a As Integer = 1 To nBytes
                        TheMax *= 256
                    Next

                    If dblValue >= TheMax / 2 Then
                        dblValue -= TheMax
                    End If
                End If

                Dim conv As Double = dblValue * mScaling.scaling.G2 + mScaling.scaling.O2
                If conv <> 0 Then
                    dblValue = (dblValue * mScaling.scaling.G1 + mScaling.scaling.O1) / conv
                Else
                    dblValue = 0
                End If
                dblValue = dblValue * mScaling.scaling.G3 + mScaling.scaling.O3

                mValoreNumericoLetto = dblValue
                UltimoValoreStringaLetto = Replace(NUM_to_STRINGA_decimali_significativi(mValoreNumericoLetto, 10, "."), ",", ".")

            End If

        End If

        ' Follows OK_flag from the buffer readers. The string path leaves it true.
        EsitoUltimaLettura = OK_flag

    End Sub

    Public Function GetUEsitoUltimaLettura() As Boolean
        Return EsitoUltimaLettura
    End Function

    Public Function GetUltimoValoreNumericoLetto() As Double

        Return mValoreNumericoLetto

    End Function

    Public Function GetUltimoValoreStringaLetto() As String

        Return UltimoValoreStringaLetto

    End Function

    Public Function GetChannelType() As Integer
        Return typeCH
    End Function


    Public Function GetValueIsString() As Boolean
        Return valueIs_string
    End Function

    Public Function GetValueIsSigned() As Boolean
        Return valueIs_signed
    End Function

    Public Function GetValueIsFloat() As Boolean
        Return valueIs_float
    End Function

    Public Function GetDeviceName() As String
        Return keyDevice
    End Function

    Public Function GetFullAddress() As AddressS
        Return fullAddress
    End Function

    Public Function GetNBytes() As Integer
        Return nBytes
    End Function

    Public Function GetDtbScalingOrFormula() As DorroLio.DtbScalingOrFormula
        Return mScaling
    End Function

    Public Function GetMinEdit() As Double
        Return MinEdit
    End Function

    Public Function GetMaxEdit() As Double
        Return MaxEdit
    End Function


    ''' <summary>
    ''' When nBytes is still zero, it retries resolution from the stored identity, with "*" added to
    ''' numeric IDs. After a failed Init the identity is "", so nothing is retried. The ByRef
    ''' outputs are written only when the result is true.
    ''' </summary>
    Public Function GetParametriPerLettura(ByVal On_Line_mode As Boolean, ByRef IO_Fulladdress As AddressS, ByRef IO_NBytes As Integer, ByRef IO_Signed As Boolean) As Boolean
        Dim Result As Boolean
        If nBytes = 0 Then

            Dim IDOriginate As String
            IDOriginate = ""

            If IsNumeric(TemporaryChannelID) Then
                IDOriginate = "*" & TemporaryChannelID
            Else
                IDOriginate = TemporaryChannelID
            End If

            If IDOriginate <> "" Then

                ' Passes the stored table and descriptor: "CalibrationValues" with its descriptor
                ' for calibration values, and "Channels" with "" for channels.
                fullAddress = targetCom.IndirizzoSToAssolutoDaContenuto(On_Line_mode, keyDevice, TemporaryDbTable, TemporaryDescriptorName, IDOriginate, nBytes) ' la buona cosa

            End If
        End If


        If nBytes > 0 Then
            IO_Fulladdress = fullAddress
            IO_NBytes = nBytes
            IO_Signed = valueIs_signed
            Result = True
        Else
            Result = False
        End If
        Return Result

    End Function

    ''' <summary>
    ''' MemberwiseClone copies the value fields and shares targetCom; scaling and address are cloned
    ''' so edits to the copy leave the original intact.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone

        Dim tmpObj As OnTheFlyChannel = CType(MemberwiseClone(), OnTheFlyChannel)
        tmpObj.mScaling = CType(mScaling.Clone(), DorroLio.DtbScalingOrFormula)
        tmpObj.fullAddress = CType(fullAddress.Clone(), AddressS)

        Return tmpObj

    End Function
End Class
