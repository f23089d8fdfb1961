' Code for a profile database and per-user settings, plus a channel object that decodes raw values
' read from a device. The EvmeLor part makes sure a profile database file exists, by converting a
' .PDB file or by copying a template. It wraps the profile setting read, write and delete calls
' behind blank-user and write-disable guards, and takes the bit rate from a communication table.
' OnTheFlyChannel must first be set up by InitAsChannel or InitAsELFOrientedCalibrationValue,
' which find one row in a device DataSet and resolve its address through the SyneBex object. Only
' after that does AssegnaValoreDaBuffer decode received bytes into ValoreLetto or StringaLetta,
' which the Get accessors return.
Imports System.IO
Imports System.Runtime.InteropServices
Imports CalneZa
Imports RemotableInterfaceLib

Partial Public Class EvmeLor
    Implements IDisposable

    ''' <summary>
    ''' This returns True when the file already exists, was converted from a matching .PDB file,
    ''' or the template was copied into place.
    ''' Exceptions are caught, and the function then returns False.
    ''' </summary>
    Public Function CheckProfileDatabaseFileName(ByVal databaseFileName As String) As Boolean
        Dim ris As Boolean = False

        Dim ext As String = System.IO.Path.GetExtension(databaseFileName).ToUpper.Trim

        ' An existing file wins outright, so no conversion or template copy ever overwrites a
        ' database that is already in place.
        If System.IO.File.Exists(databaseFileName) Then

            ris = True
        Else
            Try
                If Not System.IO.File.Exists(databaseFileName) Then
                    ' Looks for a .PDB file with the same base name, in the same directory as the
                    ' requested database file.
                    Dim pdtbName As String = System.IO.Path.GetDirectoryName(databaseFileName) & Chr(92) & System.IO.Path.GetFileNameWithoutExtension(databaseFileName) & ".PDB"
                    If System.IO.File.Exists(pdtbName) Then
                        'PDB file format
                        'load IDB from XDB
                        Dim IDbTmp As New EFITBaseNET
                        With IDbTmp
                            ' The conversion runs only when the PDB load reports success;
                            ' otherwise control falls through to the template fallback below.
                            If .ELVENODtbLoad(pdtbName) Then
                                Dim db As New System.Data.DataSet
                                Dim DbTables() As String = {}
                                Call CaricaDatabaseTestoInDataSet(IDbTmp, DbTables, db)
                                'convert Ini Table 
                                db.AcceptChanges()
                                Dim dbTmp As New System.Data.DataTable
                                ' Only the Settings table is carried over, and the copy keeps the
                                ' schema and rows as they are after the changes were accepted.
                                dbTmp = db.Tables("Settings").Copy
                                'modificato il 07.02.2014 aggiunta questa istruzione per trattare il caso di tabella di settings aggiornata dalle applicazioni ECT
                                Call CopyTables(db.Tables("Settings"), dbTmp, "")

                                'salvataggio tmp su xdbx
                                Dim dbToSave As New System.Data.DataSet
                                ' The new dataset is named after the target file without its
                                ' extension, and the schema is written with it so the XML can be
                                ' read back with its column types.
                                With dbToSave
                                    .DataSetName = System.IO.Path.GetFileNameWithoutExtension(databaseFileName)
                                    .Tables.Add(dbTmp)
                                    .WriteXml(databaseFileName, System.Data.XmlWriteMode.WriteSchema)
                                    ris = True
                                End With
                            End If
                        End With
                    End If

                    ' Runs when no PDB existed or the conversion wrote nothing, so a successful
                    ' conversion stops the template copy here.
                    If Not System.IO.File.Exists(databaseFileName) Then
                        ' The install folder comes from the "Path" registry setting, and the
                        ' template is expected in its Templates subfolder.
                        Dim t As String = CStr(GetJalriRiaSettingRegistryValue("Path", ""))
                        If System.IO.File.Exists(t & "\Templates\Template.XDBX") Then
                            Try
                                ' Overwrite is set to True, although the file was just checked to
                                ' be absent.
                                System.IO.File.Copy(t & "\Templates\Template.XDBX", databaseFileName, True)

                                ris = True
                            Catch ex As Exception
                                ' Copy failures are swallowed, so ris stays at whatever the
                                ' conversion step left it.
                                Dim mExc As String = ex.Message
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure in the conversion, including a missing Settings table, ends here
                ' with the message discarded; the caller only sees the Boolean.
                Dim mExc As String = ex.Message
            End Try
        End If

        Return ris
    End Function

    ''' <summary>
    ''' Returns an empty string, with Trovato False, for a blank or whitespace-only username, and
    ''' does not call ReadProfileSetting in that case.
    ''' </summary>
    Public Function Carica_Settaggi(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef Trovato As Boolean = False) As String
        Dim DATO As String = ""

        Trovato = False

        If Trim(username) <> "" Then DATO = ReadProfileSetting(MyRemotableInterface, username, Sezione, Elemento, Trovato)

        Return DATO
    End Function

    ''' <summary>
    ''' Backs RegistryWritesDisabled, which Salva_Settaggi checks; while it is True every save is
    ''' skipped and reports Trovato False.
    ''' </summary>
    Public Property DisableSettingWriteProperty() As Boolean
        Get
            Return RegistryWritesDisabled
        End Get
        Set(ByVal Value As Boolean)
            RegistryWritesDisabled = Value
        End Set
    End Property

    Public Sub Salva_Settaggi(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, ByVal DATO As String, Optional ByRef Trovato As Boolean = False, Optional ByVal AllowZeroValue As Boolean = False)
        Trovato = False
        ' An empty value is ignored unless AllowZeroValue is set, so callers that really want to
        ' store "" must pass True.
        If DATO = "" And AllowZeroValue = False Then Exit Sub
        If Trim(username) = "" Then Exit Sub

        ' Trovato reports the write result, and it stays False for every early exit above.
        If Not RegistryWritesDisabled Then Trovato = WriteProfileSetting(MyRemotableInterface, username, Sezione, Elemento, DATO)
    End Sub

    Public Sub Cancella_Settaggi(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef trovato As Boolean = False)
        ' A blank username leaves trovato unchanged, unlike Carica_Settaggi and Salva_Settaggi,
        ' which reset it to False first.
        If Trim(username) <> "" Then trovato = DeleteProfileSetting(MyRemotableInterface, username, Sezione, Elemento)
    End Sub

    Public Sub InheritOldS3IDB()
        Dim myPath As String = CStr(GetJalriRiaSettingRegistryValue("Path", ""))
        Dim fname As String = myPath & "\User\User.IDBX"

    End Sub

    ''' <summary>
    ''' Returns the BitRate of the first CommunicationLineSettings row, or 0 when that table or its
    ''' BitRate column is missing.
    ''' </summary>
    Public Function Applied_BitRate_Application_Calculation(ByRef DbDataSet As DataSet) As Integer
        Dim ris As Integer

        Dim bitRate As Integer = 0
        ' Rows(0) is read without a row-count check, so the table must hold at least one row once
        ' the BitRate column exists.
        If DbDataSet.Tables.Contains("CommunicationLineSettings") AndAlso DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
            Dim mBitRate As Integer = CInt(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate"))
            bitRate = mBitRate
            If DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                ' Each listed line type, and any other value, gives the same mBitRate result; the
                ' Select only returns it earlier.
                Select Case CStr(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("Line"))
                    Case "ETHERNET"
                        ris = mBitRate
                        Return ris
                    Case "CAN"
                        ris = mBitRate
                        Return ris
                    Case "K-LINE"
                        ris = mBitRate
                        Return ris
                End Select
            End If
        End If


        ris = bitRate


        Return ris
    End Function

    ''' <summary>
    ''' The member names match column names of the CAN_Id table, such as ToEcu_App_CAN_Id, which the
    ''' channel initializers read.
    ''' </summary>
    Public Enum CANK_ID As Integer
        ToEcu_App_CAN_Id = 1
        ToEcu_Kernel_CAN_Id = 2
        App_CAN_Id = 3
        Kernel_CAN_Id = 4
    End Enum

    Public Structure FileListType
        Public Name As String
        Public ELFESTName As String
        Public CompleteName As String
        Public FileDate As Date
        Public VirtualFile As Boolean
    End Structure

End Class

''' <summary>
''' Holds one channel or calibration value: where to read it, how many bytes it has, its sign, float
''' or string kind, and its scaling. It also keeps the last decoded value.
''' </summary>
Public Class OnTheFlyChannel
    Implements ICloneable
    ''' <summary>
    ''' Shared with clones, since Clone copies only the scalings and the address separately.
    ''' </summary>
    Private MyECTCommunicationObject As SyneBex
    Public TemporaryChannelID As String
    Public TemporaryDbTable As String
    Public TemporaryDescriptorName As String
    Public MinEdit As Double
    Public MaxEdit As Double

    Private DeviceName As String
    Private ChannelType As Short
    Private InternalFullAddress As New AddressS
    Private ValueIsSigned As Boolean
    Private InternalNBytes As Integer
    Private mschannel_Scalings As DtbScalingOrFormula
    Private ChannelLSBMSB As Boolean
    Private ValueIsFloat As Boolean
    Private ValueIsString As Boolean
    ''' <summary>
    ''' ValoreLetto, StringaLetta and EsitoUltimaLettura hold the last decode result; AzzeraValore
    ''' clears them.
    ''' </summary>
    Private ValoreLetto As Double
    Private StringaLetta As String
    Public EsitoUltimaLettura As Boolean

    Public Sub New(ByVal IN_ECTCommObj As SyneBex)
        MyECTCommunicationObject = IN_ECTCommObj
        mschannel_Scalings = New DtbScalingOrFormula
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one matching validated row of Type 1 gives a nonzero byte
    ''' count and an address that IsOK accepts. Every other path clears the identity fields and
    ''' returns False.
    ''' </summary>
    Public Function InitAsELFOrientedCalibrationValue(ByVal DescriptorName As String, ByVal ID As String, ByVal db As DataSet, ByVal ElfOriented As Boolean, ByVal online As Boolean) As Boolean
        Dim ris As Boolean = False

        ' ElfOriented must be True here: calibration values are found only by factory name, never
        ' by numeric table address.
        If ID = "" Or db Is Nothing Or Not ElfOriented Then
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            InternalFullAddress.Initialize()
            ValueIsSigned = False
            InternalNBytes = 0
            Exit Function
        End If

        DeviceName = db.DataSetName
        TemporaryChannelID = ID
        TemporaryDbTable = "CalibrationValues"
        TemporaryDescriptorName = DescriptorName
        'channel type (ESA id)
        Dim mChannelType As Integer
        ' The Microchip and CAN_Id tables are read at row 0 without checks, so both must exist and
        ' hold a row before calling.
        ChannelLSBMSB = CBool(db.Tables("Microchip").Rows(0)("MC_LSBMSB"))
        Dim mChannelType1 As String = CStr(db.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
        mChannelType = CInt(ValEsa(mChannelType1))
        If db.Tables.Contains("CommunicationLineSettings") AndAlso db.Tables("CommunicationLineSettings").Columns.Contains("Line") AndAlso db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
            Dim currentLine As String = CStr(db.Tables("CommunicationLineSettings").Rows(0)("Line"))
        End If

        If TemporaryChannelID = "" Then Exit Function
        Dim dtb As DataTable = db.Tables("CalibrationValues")
        Dim rows() As DataRow

        'cerca il canale nel database
        Dim criteria As String = "(FactoryName = '" & TemporaryChannelID.Replace("'", "''") & "') AND (CalibrationTypeID = '" & DescriptorName.Replace("'", "''") & "')"
        If dtb.Columns.Contains("Validated") Then
            ' if exists validated column take only reocrds with Validated = true
            criteria = criteria & " AND (Validated=True)"
        End If
        rows = dtb.Select(criteria)
        ' The matches then pass through RiduciRigheInBaseACase2, and the result must be exactly
        ' one row; zero or several rows reset the object.
        RiduciRigheInBaseACase2(rows, "FactoryName", TemporaryChannelID, True)
        If Not rows Is Nothing Then
            If rows.Length = 1 Then
                ChannelType = CShort(Val(rows(0)("Type")))

                ' Only Type 1 rows get an address and scaling; any other type resets the object,
                ' so the result is False.
                If ChannelType = 1 Then
                    'ricava indirizzo e tipo del canale
                    InternalFullAddress = MyECTCommunicationObject.IndirizzoSToAssolutoDaContenuto(online, DeviceName, "CalibrationValues", DescriptorName, TemporaryChannelID, InternalNBytes)

                    Dim s_val As Double = 0.0R
                    Dim s_off As Double = 0.0R
                    Dim d_val As Double = 0.0R
                    Dim d_off As Double = 0.0R

                    'ricava parametri di scala
                    Call GetScalingParameters(rows(0), db.Tables("CalibrationScalings"), "Var_ScalingID", s_val, d_val, s_off, d_off)

                    ' G1 and G2 take the two s values and O1 and O2 the two d values, which
                    ' AssegnaValoreDaBuffer uses as the numerator and denominator terms.
                    mschannel_Scalings.G1 = s_val
                    mschannel_Scalings.G2 = s_off
                    mschannel_Scalings.O1 = d_val
                    mschannel_Scalings.O2 = d_off
                    'ricava segno canale
                    ValueIsSigned = CBool(rows(0)("signed"))
                    If rows(0).Table.Columns.Contains("ELFVarType") Then
                        ValueIsFloat = IsFloat(CByte(Val(rows(0)("ELFVarType"))))
                    Else
                        ValueIsFloat = False
                    End If
                    ValueIsString = False

                    ' Var_MinEdit and Var_MaxEdit must be numeric; a DBNull here makes CDbl throw.
                    MinEdit = CDbl(rows(0)("Var_MinEdit"))
                    MaxEdit = CDbl(rows(0)("Var_MaxEdit"))
                Else
                    TemporaryChannelID = ""
                    TemporaryDbTable = ""
                    TemporaryDescriptorName = ""
                    InternalFullAddress.Initialize()
                    ValueIsSigned = False
                    InternalNBytes = 0
                End If
            Else
                TemporaryChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                InternalFullAddress.Initialize()
                ValueIsSigned = False
                InternalNBytes = 0
            End If
        Else
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            InternalFullAddress.Initialize()
            ValueIsSigned = False
            InternalNBytes = 0
        End If

        ris = ((InternalNBytes > 0) And InternalFullAddress.IsOK())
        Return ris
    End Function

    ''' <summary>
    ''' Resolves a channel either by factory name or by numeric table address. It returns True only
    ''' when one row matches and the address resolves to a nonzero byte count.
    ''' </summary>
    Public Function InitAsChannel(ByVal ID As String, ByVal db As DataSet, ByVal ElfOriented As Boolean, ByVal online As Boolean) As Boolean
        Dim ris As Boolean = False
        If ID = "" Or db Is Nothing Then
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            InternalFullAddress.Initialize()
            ValueIsSigned = False
            InternalNBytes = 0
            Exit Function
        End If

        DeviceName = db.DataSetName
        TemporaryChannelID = ID
        TemporaryDbTable = "Channels"
        TemporaryDescriptorName = ""
        Dim effectiveID As String = ""

        ChannelLSBMSB = CBool(db.Tables("Microchip").Rows(0)("MC_LSBMSB"))
        'channel type (ESA id)
        Dim mChannelType As Integer
        Dim mChannelType1 As String = CStr(db.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
        mChannelType = CInt(ValEsa(mChannelType1))
        If db.Tables.Contains("CommunicationLineSettings") AndAlso db.Tables("CommunicationLineSettings").Columns.Contains("Line") AndAlso db.Tables("CommunicationLineSettings").Rows.Count > 0 Then
            Dim currentLine As String = CStr(db.Tables("CommunicationLineSettings").Rows(0)("Line"))
        End If

        Dim autoInterpretedNewFormatChannel As Boolean = False
        ' A bare number gets a "*" prefix, so "12" and "*12" are both handled as table addresses.
        If IsNumeric(TemporaryChannelID) Then
            effectiveID = "*" & TemporaryChannelID
        Else
            effectiveID = TemporaryChannelID
        End If

        ' 12032008 precedenza sul prefisso *
        If effectiveID.StartsWith("*") AndAlso effectiveID.Length > 1 AndAlso IsNumeric(effectiveID.Substring(1, effectiveID.Length - 1)) Then
            autoInterpretedNewFormatChannel = True
        End If

        If effectiveID = "" Then Exit Function
        Dim dtb As DataTable = db.Tables("Channels")
        Dim rows() As DataRow

        ' In ELF mode a plain name such as "RPM" is matched on FactoryName; any other case goes to
        ' the numeric TabAdr lookup.
        If ElfOriented And Not autoInterpretedNewFormatChannel Then
            'cerca il canale nel database
            Dim criteria As String = "(FactoryName = '" & TemporaryChannelID.Replace("'", "''") & "')"
            If dtb.Columns.Contains("Validated") Then
                ' if exists validated column take only reocrds with Validated = true
                criteria = criteria & " AND (Validated=True)"
            End If
            rows = dtb.Select(criteria)
            RiduciRigheInBaseACase2(rows, "FactoryName", TemporaryChannelID, True)
        Else
            Dim TempOriginalsearchingValue As String = ""
            Dim temporaryChannelIDTrimmed As String = TemporaryChannelID.Trim

            ' The "*" is stripped again to get the search number; a non-ELF name such as "RPM" is
            ' not numeric, leaves rows Nothing and resets the object.
            If temporaryChannelIDTrimmed.StartsWith("*") And temporaryChannelIDTrimmed.Length > 1 Then
                TempOriginalsearchingValue = temporaryChannelIDTrimmed.Substring(1, temporaryChannelIDTrimmed.Length - 1)
            Else
                TempOriginalsearchingValue = temporaryChannelIDTrimmed
            End If
            If TempOriginalsearchingValue <> "" Then
                If IsNumeric(TempOriginalsearchingValue) Then
                    Try
                        ' Going through CInt normalizes the text, so "*007" becomes the filter
                        ' "TabAdr=7"; a value beyond Integer range throws and leaves rows Nothing.
                        TempOriginalsearchingValue = CInt(TempOriginalsearchingValue).ToString.Trim
                        rows = dtb.Select("TabAdr=" & TempOriginalsearchingValue)

                    Catch ex As Exception
                        rows = Nothing
                    End Try
                Else
                    rows = Nothing
                End If
            Else
                rows = Nothing
            End If
        End If

        If Not rows Is Nothing Then
            If rows.Length = 1 Then
                ChannelType = CShort(Val(rows(0)("Type")))
                ' The address is resolved from effectiveID with empty table and descriptor names,
                ' unlike the calibration path.
                InternalFullAddress = MyECTCommunicationObject.IndirizzoSToAssolutoDaContenuto(online, DeviceName, "", "", effectiveID, InternalNBytes)

                Dim s_val As Double = 0.0R
                Dim s_off As Double = 0.0R
                Dim d_val As Double = 0.0R
                Dim d_off As Double = 0.0R

                'ricava parametri di scala
                Call GetScalingParameters(rows(0), db.Tables("CalibrationScalings"), "Channel_ScalingID", s_val, d_val, s_off, d_off)

                mschannel_Scalings.G1 = s_val
                mschannel_Scalings.G2 = s_off
                mschannel_Scalings.O1 = d_val
                mschannel_Scalings.O2 = d_off
                'ricava segno canale
                ValueIsSigned = IsSigned(CShort(Val(rows(0)("Type"))))
                If rows(0).Table.Columns.Contains("ELFVarType") Then
                    ValueIsFloat = IsFloat(CByte(Val(rows(0)("ELFVarType"))))
                Else
                    ValueIsFloat = False
                End If
                ' Type 1024 marks a string channel, which AssegnaValoreDaBuffer decodes as text
                ' instead of a number.
                If CShort(Val(rows(0)("Type"))) = 1024 Then
                    ValueIsString = True
                Else
                    ValueIsString = False
                End If

                ' The channel range comes from MinGraph and MaxGraph into the same MinEdit and
                ' MaxEdit fields used by calibration values.
                MinEdit = CDbl(rows(0)("MinGraph"))
                MaxEdit = CDbl(rows(0)("MaxGraph"))
            Else
                TemporaryChannelID = ""
                TemporaryDbTable = ""
                TemporaryDescriptorName = ""
                InternalFullAddress.Initialize()
                ValueIsSigned = False
                InternalNBytes = 0
            End If
        Else
            TemporaryChannelID = ""
            TemporaryDbTable = ""
            TemporaryDescriptorName = ""
            InternalFullAddress.Initialize()
            ValueIsSigned = False
            InternalNBytes = 0
        End If

        ris = ((InternalNBytes > 0) And InternalFullAddress.IsOK())

        Return ris
    End Function

    ''' <summary>
    ''' Clears the last result before a new read, so a failed read leaves the success flag False.
    ''' </summary>
    Public Sub AzzeraValore()
        ValoreLetto = 0
        StringaLetta = ""
        EsitoUltimaLettura = False
    End Sub

    ''' <summary>
    ''' The buffer must hold InternalNBytes bytes laid out for ChannelLSBMSB. Float and string
    ''' channels skip scaling; integer values are sign-extended and then scaled.
    ''' </summary>
    Public Sub AssegnaValoreDaBuffer(ByRef CanRxBuffer() As Byte)
        Dim wasMotorolaEncoding As Boolean
        Dim CleartextValue As Double
        Dim MaxAddrValue As Double
        Dim DeltaCleartextValue As Double

        If ValueIsFloat Then
            ValoreLetto = MyECTCommunicationObject.GeneralReadFloatDataFromBuffer(CanRxBuffer, InternalNBytes, ChannelLSBMSB, wasMotorolaEncoding)
        Else
            If ValueIsString Then
                ' The hex text is built from a one-based byte array, so the data is expected to
                ' start at index 1 of CanRxBuffer.
                Dim hex As String = StringModule.FromOneBasedByteArrayToHexString(InternalNBytes, False, CanRxBuffer)

                StringaLetta = StringModule.STRING_FROM_HEX(hex, InternalNBytes)
            Else
                CleartextValue = CLng(MyECTCommunicationObject.GeneralReadDataFromBuffer(CanRxBuffer, InternalNBytes, ChannelLSBMSB, wasMotorolaEncoding))

                ' Two's complement for the channel width: with 2 bytes MaxAddrValue is 65536, so a
                ' raw 65535 (at least 32768) becomes -1.
                If ValueIsSigned Then
                    MaxAddrValue = 1.0R
                    For i As Integer = 1 To InternalNBytes
                        MaxAddrValue = MaxAddrValue * 256
                    Next
                    If CleartextValue >= (MaxAddrValue / 2) Then CleartextValue = CleartextValue - MaxAddrValue
                End If

                ' The result is (x·G1+O1)/(x·G2+O2); with G1=1, O1=0, G2=0, O2=10 a raw 250 gives
                ' 250/10 = 25.
                DeltaCleartextValue = CleartextValue * mschannel_Scalings.G2 + mschannel_Scalings.O2
                If DeltaCleartextValue <> 0.0R Then
                    CleartextValue = (CleartextValue * mschannel_Scalings.G1 + mschannel_Scalings.O1) / DeltaCleartextValue
                Else
                    ' A zero denominator gives 0 instead of a division result, and the read still
                    ' counts as successful.
                    CleartextValue = 0.0R
                End If

                ValoreLetto = CleartextValue
            End If
        End If
        ' Set on every path, including strings and floats, so it shows only that a decode ran, not
        ' that the value is in range.
        EsitoUltimaLettura = True
    End Sub

    ''' <summary>
    ''' These accessors return state set by the Init methods and by AssegnaValoreDaBuffer; before
    ''' either runs they return the type defaults.
    ''' </summary>
    Public Function GetUEsitoUltimaLettura() As Boolean
        GetUEsitoUltimaLettura = EsitoUltimaLettura
    End Function

    Public Function GetUltimoValoreNumericoLetto() As Double
        GetUltimoValoreNumericoLetto = ValoreLetto
    End Function

    Public Function GetUltimoValoreStringaLetto() As String
        GetUltimoValoreStringaLetto = StringaLetta
    End Function

    Public Function GetChannelType() As Integer
        GetChannelType = ChannelType
    End Function

    Public Function GetValueIsString() As Boolean
        GetValueIsString = ValueIsString
    End Function

    Public Function GetValueIsSigned() As Boolean
        GetValueIsSigned = ValueIsSigned
    End Function

    Public Function GetValueIsFloat() As Boolean
        GetValueIsFloat = ValueIsFloat
    End Function

    Public Function GetDeviceName() As String
        GetDeviceName = DeviceName
    End Function

    Public Function GetFullAddress() As AddressS
        GetFullAddress = InternalFullAddress
    End Function

    Public Function GetNBytes() As Integer
        GetNBytes = InternalNBytes
    End Function

    Public Function GetDtbScalingOrFormula() As DtbScalingOrFormula
        GetDtbScalingOrFormula = mschannel_Scalings
    End Function

    Public Function GetMinEdit() As Double
        GetMinEdit = MinEdit
    End Function

    Public Function GetMaxEdit() As Double
        GetMaxEdit = MaxEdit
    End Function

    ''' <summary>
    ''' Before returning the read parameters, resolves the address lazily when no byte count is
    ''' known yet. It uses the stored table and descriptor names, so an object set up by either Init
    ''' method can retry the lookup, for example in a different online mode.
    ''' </summary>
    Public Function GetParametriPerLettura(ByVal On_Line_mode As Boolean, ByRef IO_Fulladdress As AddressS, ByRef IO_NBytes As Integer, ByRef IO_Signed As Boolean) As Boolean
        Dim ris As Boolean
        If InternalNBytes = 0 Then
            Dim effectiveID As String = ""
            ' Applies the same "*" prefix rule as InitAsChannel, so a numeric ID resolves as a
            ' table address here too.
            If IsNumeric(TemporaryChannelID) Then
                effectiveID = "*" & TemporaryChannelID
            Else
                effectiveID = TemporaryChannelID
            End If

            ' 12032008
            ' precedenza sul prefisso *

            If effectiveID <> "" Then
                InternalFullAddress = MyECTCommunicationObject.IndirizzoSToAssolutoDaContenuto(On_Line_mode, DeviceName, TemporaryDbTable, TemporaryDescriptorName, effectiveID, InternalNBytes)
            End If
        End If
        ' The ByRef outputs are written only on success; on False the caller's variables keep
        ' their previous values.
        If InternalNBytes > 0 Then
            IO_Fulladdress = InternalFullAddress
            IO_NBytes = InternalNBytes
            IO_Signed = ValueIsSigned
            ris = True
        Else
            ris = False
        End If

        Return ris
    End Function

    ''' <summary>
    ''' MemberwiseClone copies the fields shallowly; the scalings and the address are then cloned
    ''' separately so the copy can be changed without touching the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim ris As OnTheFlyChannel = DirectCast(Me.MemberwiseClone, OnTheFlyChannel)
        ris.mschannel_Scalings = CType(Me.mschannel_Scalings.Clone, DtbScalingOrFormula)
        ris.InternalFullAddress = CType(Me.InternalFullAddress.Clone, AddressS)
        Return ris
    End Function

End Class
