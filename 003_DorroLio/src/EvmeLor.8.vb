' Keeps a device database's communication-line settings in a fixed shape, resolves device file
' paths, fills a device map with ELF data, and reads and writes per-profile settings.
' Carica_BitRate builds or upgrades the CommunicationLineSettings table, whose row 0 holds the
' line names and bit rates. It returns those values through ByRef arguments and raises modified
' whenever it changes schema or data; Applied_BitRate_Kernel_Calculation, GetLine_App and
' GetLine_Kernel read that same row 0. The profile routines share one path rule, <data
' dir>\User\<name>.USR\<name>.PDBX. Each one loads that file into a new DataSet with
' MyReadXML_general, edits the Settings table and writes the whole DataSet back.
' DefineSourceRelatedParameters copies ELFData and ValidationResult values into a DeviceMapClass
' and reloads its memory map only when the ELF name changes.
Imports System.IO
Imports CalneZa
Imports RemoteDeviceManagementInterface
Namespace Global.DorroLio

Partial Public Class EvmeLor
    Implements IDisposable



#Region "BitRate"


    ''' <summary>
    ''' Loads the application and kernel line names and bit rates from row 0 of
    ''' CommunicationLineSettings, creating the table's row and columns when they are absent and
    ''' widening Short bit-rate columns. Every output starts at a default and is replaced only by a
    ''' value found in the table. modified is cleared once at the start and only ever set to True
    ''' afterwards, so the caller can tell whether the DataSet must be saved again.
    ''' </summary>
    Public Sub Carica_BitRate(ByRef devdataset As DataSet,
                              ByRef BitRate_Application As Integer, ByRef BitRate_Kernel As Integer,
                              ByVal Lines As List(Of String),
                              ByRef LineString_Application As String, ByRef LineString_Kernel As String,
                              ByRef Applied_BitRate_Application As Integer, ByRef Applied_BitRate_Kernel As Integer, ByRef modified As Boolean)

        ' Defaults are CAN for both lines and 1000 for all four rates. They are the values that
        ' get written whenever a column or row has to be created.
        modified = False

        LineString_Application = "CAN"
        LineString_Kernel = "CAN"

        BitRate_Application = 1000
        BitRate_Kernel = 1000

        Applied_BitRate_Application = 1000
        Applied_BitRate_Kernel = 1000


        ' All the steps below index Tables(TMPDB) directly, so after this block the DataSet must
        ' hold either CommunicationLineSettings or CANLineSettings.
        Dim TMPDB As String
        TMPDB = "CommunicationLineSettings"

        ' An older CANLineSettings table is copied with its schema and rows under the new name,
        ' and the original table is left in place. If CommunicationLineSettings already exists, it
        ' is used as it is.
        If devdataset.Tables.Contains(TMPDB) = False Then
            If devdataset.Tables.Contains("CANLineSettings") Then
                Dim dtn As DataTable
                dtn = devdataset.Tables("CANLineSettings").Copy
                dtn.TableName = TMPDB
                DataSetUtilitiesModule.CopyTables(devdataset.Tables("CANLineSettings"), dtn, "")
                devdataset.Tables.Add(dtn)
                modified = True
            End If
        End If


        'prova 4.10.668
        'se è SHORT lo trasformiamo in INT
        If devdataset.Tables(TMPDB).Columns.Contains("BitRate") Then
            ' Row 0 is read before the column is removed, because Remove drops the stored value.
            ' The column is then re-added through AggiungiCampo with size 4 and the value put
            ' back. A Short column holds at most 32767. An empty table only changes the column.
            If devdataset.Tables(TMPDB).Columns("BitRate").DataType Is GetType(Short) Then
                Dim curval As Integer
                If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                    curval = devdataset.Tables(TMPDB).Rows(0)("BitRate")
                End If
                devdataset.Tables(TMPDB).Columns.Remove("BitRate")
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate", 4, Nothing))
                If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                    devdataset.Tables(TMPDB).Rows(0)("BitRate") = curval
                End If

                modified = True
            End If
        End If

        ' BitRate_Kernel gets the same Short-to-wider-column treatment as BitRate above, with row
        ' 0 saved before the column is removed and restored after it is re-added.
        If devdataset.Tables(TMPDB).Columns.Contains("BitRate_Kernel") Then
            If devdataset.Tables(TMPDB).Columns("BitRate_Kernel").DataType Is GetType(Short) Then
                Dim curval As Integer
                If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                    curval = devdataset.Tables(TMPDB).Rows(0)("BitRate_Kernel")
                End If
                devdataset.Tables(TMPDB).Columns.Remove("BitRate_Kernel")
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate_Kernel", 4, Nothing))
                If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                    devdataset.Tables(TMPDB).Rows(0)("BitRate_Kernel") = curval
                End If

                modified = True
            End If
        End If


        ' With no row yet, defaults are written as a new row 0, so every later reader of Rows(0)
        ' finds one.
        If devdataset.Tables(TMPDB).Rows.Count = 0 Then
            If devdataset.Tables.Contains("PrgProgrammerHeader") Then
                '4.10.274 024
                If devdataset.Tables("PrgProgrammerHeader").Columns.Contains("BitRate") Then
                    ' When the programmer header has a BitRate, that single value seeds all four
                    ' rates. For example, a header BitRate of 500 gives BitRate, BitRate_Kernel,
                    ' Applied_BitRate and Applied_BitRate_Kernel all equal to 500. This path reads
                    ' header row 0, so that table needs at least one row.
                    BitRate_Application = devdataset.Tables("PrgProgrammerHeader").Rows(0)("BitRate")
                    BitRate_Kernel = BitRate_Application
                    Applied_BitRate_Application = BitRate_Application
                    Applied_BitRate_Kernel = BitRate_Kernel
                End If
            End If


            ' The row is created first and filled only after all six columns are ensured, because
            ' each field assignment below needs its column to exist.
            Dim newrow As DataRow
            newrow = devdataset.Tables(TMPDB).NewRow

            If devdataset.Tables(TMPDB).Columns.Contains("BitRate") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate", 4, Nothing))
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("BitRate_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate_Kernel", 4, Nothing))
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Line") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Line", 10, Nothing))
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Line_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Line_Kernel", 10, Nothing))
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Applied_BitRate") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate", 4, Nothing))
            Else

                'prova 4.10.668
                'se è SHORT lo trasformiamo in INT
                If devdataset.Tables(TMPDB).Columns("Applied_BitRate").DataType Is GetType(Short) Then
                    ' In this branch the table has no rows, so the Rows.Count checks are False and
                    ' only the column type is replaced.
                    Dim curval As Integer
                    If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                        curval = devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate")
                    End If
                    devdataset.Tables(TMPDB).Columns.Remove("Applied_BitRate")
                    devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate", 4, Nothing))
                    If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                        devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate") = curval
                    End If

                End If

            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Applied_BitRate_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
            Else
                'prova 4.10.668
                'se è SHORT lo trasformiamo in INT
                If devdataset.Tables(TMPDB).Columns("Applied_BitRate_Kernel").DataType Is GetType(Short) Then
                    Dim curval As Integer
                    If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                        curval = devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate_Kernel")
                    End If
                    devdataset.Tables(TMPDB).Columns.Remove("Applied_BitRate_Kernel")
                    devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
                    If devdataset.Tables(TMPDB).Rows.Count > 0 Then
                        devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate_Kernel") = curval
                    End If

                End If
            End If

            ' Rates are assigned as strings, and the DataRow converts them to the column type. The
            ' applied rates copy the base rates here, not the calculation helpers.
            newrow("BitRate") = CStr(BitRate_Application)
            newrow("BitRate_Kernel") = CStr(BitRate_Kernel)
            newrow("Line") = LineString_Application
            newrow("Line_Kernel") = LineString_Kernel
            newrow("Applied_BitRate") = CStr(BitRate_Application)
            newrow("Applied_BitRate_Kernel") = CStr(BitRate_Kernel)
            devdataset.Tables(TMPDB).Rows.Add(newrow)

            modified = True

        Else


            ' The existing row 0 is authoritative. A missing column is added and given the current
            ' default, and a present column overrides the default.
            If devdataset.Tables(TMPDB).Columns.Contains("Line") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Line", 10, Nothing))
                devdataset.Tables(TMPDB).Rows(0)("Line") = LineString_Application

                modified = True
            Else
                ' A stored application line is accepted only if it appears in Lines. For example,
                ' a stored "K-LINE" with Lines = {"CAN","ETHERNET"} leaves LineString_Application
                ' at "CAN".
                Dim str As String
                str = devdataset.Tables(TMPDB).Rows(0)("Line")
                If Lines.Contains(str) Then
                    LineString_Application = str
                End If
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Line_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Line_Kernel", 10, Nothing))
                devdataset.Tables(TMPDB).Rows(0)("Line_Kernel") = LineString_Kernel

                modified = True
            Else
                ' The kernel line is taken as stored, with no check against Lines.
                LineString_Kernel = devdataset.Tables(TMPDB).Rows(0)("Line_Kernel")
            End If

            ' When the column is missing, the default 1000 is written. When it is present, the
            ' stored value replaces the default, and that value feeds
            ' Applied_BitRate_Kernel_Calculation further down.
            If devdataset.Tables(TMPDB).Columns.Contains("BitRate") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate", 4, Nothing))
                devdataset.Tables(TMPDB).Rows(0)("BitRate") = CStr(BitRate_Application)

                modified = True
            Else
                BitRate_Application = devdataset.Tables(TMPDB).Rows(0)("BitRate")
            End If


            If devdataset.Tables(TMPDB).Columns.Contains("BitRate_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("BitRate_Kernel", 4, Nothing))
                devdataset.Tables(TMPDB).Rows(0)("BitRate_Kernel") = CStr(BitRate_Kernel)

                modified = True
            Else
                BitRate_Kernel = devdataset.Tables(TMPDB).Rows(0)("BitRate_Kernel")
            End If

            ' Applied rates first mirror the base rates. They are replaced only where an Applied
            ' column already holds a value.
            Applied_BitRate_Application = BitRate_Application
            Applied_BitRate_Kernel = BitRate_Kernel


            If devdataset.Tables(TMPDB).Columns.Contains("Applied_BitRate") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate", 4, Nothing))
                ' For a new column, the table gets the calculated value, while the ByRef
                ' Applied_BitRate_Application keeps the base rate set just above.
                devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate") = CStr(Applied_BitRate_Application_Calculation(devdataset))

                modified = True
            Else
                ' Reading happens before the type check, so the value survives the column being
                ' dropped and re-added just after.
                Applied_BitRate_Application = devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate")

                'prova 4.10.668
                'se è SHORT lo trasformiamo in INT
                If devdataset.Tables(TMPDB).Columns("Applied_BitRate").DataType Is GetType(Short) Then
                    ' Unlike the earlier Short conversions, the value restored here is the one
                    ' read into the ByRef output a few lines up.
                    devdataset.Tables(TMPDB).Columns.Remove("Applied_BitRate")
                    devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate", 4, Nothing))
                    devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate") = Applied_BitRate_Application

                    modified = True
                End If
            End If

            If devdataset.Tables(TMPDB).Columns.Contains("Applied_BitRate_Kernel") = False Then
                devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
                ' Applied_BitRate_Kernel_Calculation returns row 0's BitRate_Kernel, which by now
                ' is present. For example, a stored BitRate_Kernel of 250 gives "250" in the new
                ' column, and the output also stays 250.
                devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate_Kernel") = CStr(Applied_BitRate_Kernel_Calculation(devdataset))

                modified = True
            Else
                ' Same read-then-widen order as the application rate above.
                Applied_BitRate_Kernel = devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate_Kernel")

                'prova 4.10.668
                'se è SHORT lo trasformiamo in INT
                If devdataset.Tables(TMPDB).Columns("Applied_BitRate_Kernel").DataType Is GetType(Short) Then
                    devdataset.Tables(TMPDB).Columns.Remove("Applied_BitRate_Kernel")
                    devdataset.Tables(TMPDB).Columns.Add(AggiungiCampo("Applied_BitRate_Kernel", 4, Nothing))
                    devdataset.Tables(TMPDB).Rows(0)("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                    modified = True
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns BitRate_Kernel from row 0, and 0 when the table or column is missing. ETHERNET, CAN
    ''' and K-LINE each return that same rate, and any other line falls through to res, which holds
    ''' the same value. The table needs at least one row when the column exists.
    ''' </summary>
    Public Function Applied_BitRate_Kernel_Calculation(ByRef DbDataSet As DataSet) As Integer

        Dim res As Integer

        res = 0

        If DbDataSet.Tables.Contains("CommunicationLineSettings") Then
            If DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then

                Dim br As Integer
                br = DbDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel")
                res = br

                If DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then

                    Select Case CStr(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))
                        Case "ETHERNET"
                            Return br

                        Case "CAN"

                            Return br

                        Case "K-LINE"

                            Return br

                    End Select
                End If
            End If
        End If

        Return res
    End Function


    ''' <summary>
    ''' Reads the application line from row 0 and falls back to "CAN" only when the column is
    ''' missing. The table itself must exist and have a row.
    ''' </summary>
    Public Function GetLine_App(MyDataSet As DataSet) As String
        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
            Return MyDataSet.Tables("CommunicationLineSettings").Rows(0)("Line")
        Else
            Return "CAN"
        End If
    End Function

    ''' <summary>
    ''' Same rule as GetLine_App, applied to the kernel line column.
    ''' </summary>
    Public Function GetLine_Kernel(MyDataSet As DataSet) As String
        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
            Return MyDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel")
        Else
            Return "CAN"
        End If
    End Function


#End Region


#Region "CanK"

    ''' <summary>
    ''' Returns its input unchanged.
    ''' </summary>
    Public Function F_CANK_Id(ByVal stringaInDb As String) As String

        Return stringaInDb

    End Function

#End Region



#Region "GESTIONE MULTIDISPOSITIVO"

    ''' <summary>
    ''' Makes the device's complete-name file the main one only when it differs from the base-form
    ''' path and exists on disk. The base file is deleted before SetDeviceAsMain is called. Returns
    ''' True only when both steps run, and False with nothing changed otherwise.
    ''' </summary>
    Public Function ResetMainDevice(MyRemotableInterface As IRemoteDeviceManagementInterface, indicedevice As Integer) As Boolean


        If GetDevice_PathAndCompleteName(indicedevice) <> GetDevice_BaseFormFullPath_FromIndex(indicedevice) Then
            If File.Exists(GetDevice_PathAndCompleteName(indicedevice)) Then
                DeleteDeviceBaseFile(indicedevice)
                SetDeviceAsMain(MyRemotableInterface, indicedevice)
                Return True
            Else
                Return False
            End If


        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' The existence check means a base file that is already gone is not an error.
    ''' </summary>
    Private Sub DeleteDeviceBaseFile(ByVal indexDev As Integer)

        If File.Exists(GetDevice_BaseFormFullPath_FromIndex(indexDev)) Then
            File_SafeDelete(GetDevice_BaseFormFullPath_FromIndex(indexDev))
        End If
    End Sub

    ''' <summary>
    ''' Resolves a database name into a description and two file paths: one without and one with the
    ''' ELF part. A registered device takes these from its index entry, and an unregistered one has
    ''' them rebuilt from the name itself.
    ''' </summary>
    Public Sub GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(ByVal DbUnknown As String, ByRef FullDeviceFilePathWithOUTELFName As String, ByRef FullDeviceFilePathWITHELFName As String, ByRef DbDescrizione As String)

        ''4.11.212
        'recuperiamo eventuali Multi Device & ELF Name
        Dim devid As String
        ' An ID carried in the name takes priority. The device's applied CANK ID is used only when
        ' the name has none.
        devid = ExtractMultiDeviceID(DbUnknown)

        Dim dindex_DbUnknown As Integer
        dindex_DbUnknown = GetDevice_MainIndex(DbUnknown)


        If dindex_DbUnknown >= 0 Then

            'il database appartiene al device strutturato 0.1 1.1 ....
            DbDescrizione = GetDevice_Description(dindex_DbUnknown)
            FullDeviceFilePathWITHELFName = GetDevice_PathAndCompleteName(dindex_DbUnknown)
            FullDeviceFilePathWithOUTELFName = GetDevice_BaseFormFullPath_FromIndex(dindex_DbUnknown)

            If GetDevice_MultiDevice(dindex_DbUnknown) Then
                If devid = "" Then
                    devid = GetDevice_ToEcu_App_CANK_Applied_Id(dindex_DbUnknown)
                End If
                ''4.10.335
                'aggiungiamo eventuale MULTI DEVICE ID
                FullDeviceFilePathWITHELFName = InsertMultiDeviceId(FullDeviceFilePathWITHELFName, devid).ToUpper
                ' For multi-device entries, both paths get the ID inserted and are upper-cased.
                FullDeviceFilePathWithOUTELFName = InsertMultiDeviceId(FullDeviceFilePathWithOUTELFName, devid).ToUpper
            End If

        Else

            'non se riconosce il device in anagrafica si può richiamare genericamente e quindi ricostruire i path
            DbDescrizione = ""
            Dim devname As String
            Dim appname As String
            Dim devpath As String

            ' For example, "ABC.ELF.XML" gives devname "ABC" and appname "ABC.ELF", producing
            ' <devpath>\ABC.XML and <devpath>\ABC.ELF.XML.
            devname = ExtractPureDeviceNameWithoutELFName(DbUnknown)
            appname = Path.GetFileNameWithoutExtension(DbUnknown)
            devpath = GetDevice_Path_FromStringa(devname)

            ' When no device name can be extracted, or the name is "!", both outputs fall back to
            ' the input string unchanged.
            If devname = "" Or devname = "!" Then
                FullDeviceFilePathWithOUTELFName = DbUnknown
                FullDeviceFilePathWITHELFName = DbUnknown
            Else
                FullDeviceFilePathWithOUTELFName = Path.Combine(devpath, devname & ".XML")
                FullDeviceFilePathWITHELFName = Path.Combine(devpath, appname & ".XML")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Takes the file name without its last extension and returns the upper-cased part before the
    ''' first dot when the first two dot-separated parts are both non-empty. "abc.elf.xml" gives
    ''' "ABC", while "abc.xml" and "abc..x.xml" return the whole stem upper-cased: "ABC" and
    ''' "ABC..X".
    ''' </summary>
    Public Function ExtractPureDeviceNameWithoutELFName(ByVal DatabaseNameIn As String) As String

        Dim SingolaStringaConEstensione As String
        SingolaStringaConEstensione = Path.GetFileNameWithoutExtension(DatabaseNameIn)

        Dim FileStringArray() As String
        FileStringArray = Split(SingolaStringaConEstensione, ".")
        If FileStringArray.Length > 1 Then
            'MIMDEVPDB
            If FileStringArray(0).Length > 0 And FileStringArray(1).Length > 0 Then
                Return FileStringArray(0).ToUpper
                'tdelf$ELFNAME.XML
            Else
                Return SingolaStringaConEstensione.ToUpper
            End If
        Else
            'tdup.xml o tdelf$SWITCH.XML
            Return SingolaStringaConEstensione.ToUpper
        End If

    End Function

#End Region

    ''' <summary>
    ''' Sets the device map's ELF orientation, address-map location and source ID fields from
    ''' ELFData row 0 and from ValidationResult. Without ELFData, or with an empty ELF name, every
    ''' source field is reset to empty or zero.
    ''' </summary>
    Public Sub DefineSourceRelatedParameters(ByRef MyDataSet As DataSet,
                                             ByVal DeviceIsEncrypted As Boolean,
                                             ByRef devidvar_TMP As DeviceMapClass)


        ''4.12.112
        If MyDataSet.Tables.Contains("ELFData") Then
            Dim elfname As String
            elfname = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), ElfEstNameIndevices)


            'ID Value
            'Viene letto il corretto ElfIDValue al caricamento del pacchetto
            Dim elfidstringname As String
            Dim elfidstringsize As Integer
            Dim elfidstringval As String
            Dim elfidstringaddress As ULong
            elfidstringname = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
            ' Val reads the leading number of the text, so an empty or non-numeric size becomes 0.
            elfidstringsize = Val(StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize"))
            elfidstringval = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue")
            elfidstringaddress = 0UL
            Try
                ' Val returns a Double, and converting a negative value to ULong raises
                ' OverflowException, which this Try turns into address 0.
                elfidstringaddress = Val(StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress"))
            Catch ex As Exception
                elfidstringaddress = 0UL
            End Try


            ' The memory map and ID fields are reloaded only when the ELF name differs from the
            ' one already held. Calling again with the same ELF name keeps the earlier map and IDs
            ' even if other ELFData columns changed.
            If devidvar_TMP.SourceName <> elfname Then
                devidvar_TMP.EFIDtbLoadMemoryMap(MyDataSet, DeviceIsEncrypted)
                devidvar_TMP.SourceName = elfname
                devidvar_TMP.SourceIDName = elfidstringname
                devidvar_TMP.SourceIDSize = elfidstringsize
                devidvar_TMP.SourceIDValue = elfidstringval
                devidvar_TMP.SourceIDAddress = elfidstringaddress
            End If



            If devidvar_TMP.SourceName <> "" Then
                'il db contiene un device con associato il device di tipo ELF

                devidvar_TMP.ElfOriented = True
                ' Both validation flags are cleared first and set only by a True in
                ' ValidationResult row 0, so a missing table, row or column counts as not
                ' validated.
                devidvar_TMP.ElfIsFullyValidated = False
                devidvar_TMP.DescriptorsAreValidated = False

                If MyDataSet.Tables.Contains("ValidationResult") AndAlso MyDataSet.Tables("ValidationResult").Rows.Count > 0 Then
                    If MyDataSet.Tables("ValidationResult").Columns.Contains("OverallValidationResult") Then
                        If CBool(MyDataSet.Tables("ValidationResult").Rows(0)("OverallValidationResult")) = True Then
                            devidvar_TMP.ElfIsFullyValidated = True
                        End If
                    End If

                    If MyDataSet.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") Then
                        If CBool(MyDataSet.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult")) = True Then
                            devidvar_TMP.DescriptorsAreValidated = True
                        End If
                    End If
                End If

                devidvar_TMP.AddressMapLocation = DeviceMapClass.AddressMapLocationEnumeration.PrgOnElf_ADDR

            Else

                devidvar_TMP.ElfOriented = False
                devidvar_TMP.AddressMapLocation = DeviceMapClass.AddressMapLocationEnumeration.noElfINFO_ADDR
                devidvar_TMP.SourceName = ""
                devidvar_TMP.SourceIDName = ""
                devidvar_TMP.SourceIDSize = 0
                devidvar_TMP.SourceIDValue = ""
                devidvar_TMP.SourceIDAddress = 0

            End If

        Else

            devidvar_TMP.ElfOriented = False
            devidvar_TMP.AddressMapLocation = DeviceMapClass.AddressMapLocationEnumeration.noElfINFO_ADDR
            devidvar_TMP.SourceName = ""
            devidvar_TMP.SourceIDName = ""
            devidvar_TMP.SourceIDSize = 0
            devidvar_TMP.SourceIDValue = ""
            devidvar_TMP.SourceIDAddress = 0

        End If

    End Sub

#Region "4.11.309"


    ''' <summary>
    ''' Returns the Value of the first Settings row whose Section and Variable match, with Esito
    ''' True only when such a row is found. Any read failure, a missing Settings table or no match
    ''' gives "" with Esito False.
    ''' </summary>
    Private Function ReadProfileSetting(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal devicename As String, ByVal sectionname As String, ByVal variablename As String, ByRef Esito As Boolean) As String

        Esito = False
        Dim ris As String
        ris = ""

        Dim projectFile As String
        projectFile = GET_Directory_Data_ECT("") & "\User\" & devicename & ".USR\" & devicename & ".PDBX"

        'ritorno di variabili per facilitare la programmazione , anche se non utilizzate
        Dim dataset2 As New DataSet
        Dim AlreadyDecripted As Boolean = False
        Dim modified As Boolean = False

        Dim ok As Boolean = False

        ' An existing file that fails to read is not retried. CheckProfileDatabaseFileName is
        ' consulted only when the file is absent, and a True result from it leads to one read
        ' attempt.
        If File.Exists(projectFile) Then
            ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
            If ok = True Then

            Else
                ok = False
            End If
        End If

        If ok = False Then
            If File.Exists(projectFile) = False Then
                ok = CheckProfileDatabaseFileName(projectFile)
                If ok = True Then
                    ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
                End If
            End If
        End If

        If dataset2 IsNot Nothing Then
            If ok = True Then
                If dataset2.Tables.Contains("Settings") Then
                    Dim foundrows() As DataRow
                    ' Single quotes are doubled so the names stay literal inside the Select
                    ' filter. For example, Section O'Brien becomes 'O''Brien'.
                    foundrows = dataset2.Tables("Settings").Select("Section='" & sectionname.Replace("'", "''") & "' AND Variable='" & variablename.Replace("'", "''") & "'")
                    If foundrows.Length > 0 Then
                        ris = foundrows(0)("Value")
                        Esito = True
                    End If
                End If
            End If
        End If


        dataset2 = Nothing
        Return ris


    End Function

    ''' <summary>
    ''' Sets one profile setting. It updates the first matching row, or adds a new row when there is
    ''' none, and then rewrites the whole file. Esito becomes True whenever a matching or new row
    ''' exists; an unchanged value skips the write but still reports True.
    ''' </summary>
    Private Function WriteProfileSetting(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal devicename As String, ByVal sectionname As String, ByVal variablename As String, ByVal value As String) As Boolean

        Dim Esito As Boolean
        Esito = False
        Dim projectFile As String
        projectFile = GET_Directory_Data_ECT("") & "\User\" & devicename & ".USR\" & devicename & ".PDBX"

        'ritorno di variabili per facilitare la programmazione , anche se non utilizzate
        Dim dataset2 As New DataSet
        Dim AlreadyDecripted As Boolean = False
        Dim modified As Boolean = False

        Dim ok As Boolean = False

        If File.Exists(projectFile) Then
            ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
            If ok = True Then

            Else
                ok = False
            End If
        End If

        If ok = False Then
            If File.Exists(projectFile) = False Then
                ok = CheckProfileDatabaseFileName(projectFile)
                If ok = True Then
                    ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
                End If
            End If
        End If

        If dataset2 IsNot Nothing Then
            If ok = True Then
                If dataset2.Tables.Contains("Settings") Then
                    Dim foundrows() As DataRow
                    foundrows = dataset2.Tables("Settings").Select("Section='" & sectionname.Replace("'", "''") & "' AND Variable='" & variablename.Replace("'", "''") & "'")
                    If foundrows.Length > 0 Then

                        If CStr(foundrows(0)("Value")) <> value Then
                            foundrows(0)("Value") = value
                            ' The DataSet name is forced to the device name before saving, so the
                            ' written file carries the profile's name.
                            If dataset2.DataSetName <> devicename Then
                                dataset2.DataSetName = devicename
                            End If
                            '4.11.280
                            dataset2.AcceptChanges()

                            ' WriteSchema stores the schema together with the data, and 1252 is
                            ' passed to MyWriteXML_general along with the decryption flag returned
                            ' by the read.
                            MyWriteXML_general(MyRemotableInterface, dataset2, projectFile, XmlWriteMode.WriteSchema, AlreadyDecripted, 1252)
                        End If

                        Esito = True
                    Else

                        ' A new row is added when no Section/Variable match exists. The Settings
                        ' table must have Section, Variable and Value columns.
                        Dim newrow1 As DataRow
                        newrow1 = dataset2.Tables("Settings").NewRow
                        newrow1("Section") = sectionname
                        newrow1("Variable") = variablename
                        newrow1("Value") = value

                        dataset2.Tables("Settings").Rows.Add(newrow1)

                        If dataset2.DataSetName <> devicename Then
                            dataset2.DataSetName = devicename
                        End If

                        '4.11.280
                        dataset2.AcceptChanges()

                        MyWriteXML_general(MyRemotableInterface, dataset2, projectFile, XmlWriteMode.WriteSchema, AlreadyDecripted, 1252)

                    End If
                End If
            End If
        End If
        dataset2 = Nothing
        Return Esito
    End Function

    ''' <summary>
    ''' Removes the first matching Settings row and rewrites the file. Returns True only when a row
    ''' was found and removed.
    ''' </summary>
    Private Function DeleteProfileSetting(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal devicename As String, ByVal sectionname As String, ByVal variablename As String) As Boolean

        Dim Esito As Boolean
        Esito = False
        Dim projectFile As String
        projectFile = GET_Directory_Data_ECT("") & "\User\" & devicename & ".USR\" & devicename & ".PDBX"

        'ritorno di variabili per facilitare la programmazione , anche se non utilizzate
        Dim dataset2 As New DataSet
        Dim AlreadyDecripted As Boolean = False
        Dim modified As Boolean = False

        Dim ok As Boolean = False

        If File.Exists(projectFile) Then
            ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
            If ok = True Then

            Else
                ok = False
            End If
        End If


        If ok = False Then
            If File.Exists(projectFile) = False Then
                ok = CheckProfileDatabaseFileName(projectFile)
                If ok = True Then
                    ok = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
                End If
            End If
        End If

        If dataset2 IsNot Nothing Then
            If ok = True Then
                If dataset2.Tables.Contains("Settings") Then
                    Dim foundrows() As DataRow
                    foundrows = dataset2.Tables("Settings").Select("Section='" & sectionname.Replace("'", "''") & "' AND Variable='" & variablename.Replace("'", "''") & "'")
                    If foundrows.Length > 0 Then

                        ' Delete only marks the row, and the AcceptChanges below removes it from
                        ' the table before the file is written.
                        foundrows(0).Delete()

                        If dataset2.DataSetName <> devicename Then
                            dataset2.DataSetName = devicename
                        End If
                        '4.11.280
                        dataset2.AcceptChanges()

                        MyWriteXML_general(MyRemotableInterface, dataset2, projectFile, XmlWriteMode.WriteSchema, AlreadyDecripted, 1252)

                        Esito = True

                    End If
                End If
            End If
        End If
        dataset2 = Nothing
        Return Esito
    End Function


    ''' <summary>
    ''' Checks only for the profile's .USR folder, not for the settings file inside it.
    ''' </summary>
    Public Function ProfileFolderExists(ByVal profilename As String) As Boolean

        Dim folder As String
        folder = GET_Directory_Data_ECT("") & "\User\" & profilename & ".USR"
        Return Directory.Exists(folder)

    End Function

    ''' <summary>
    ''' Repairs a profile settings file in place. A file in the older format that starts with
    ''' "&lt;Nini&gt;" is deleted, and any other file is read up to twice, then deleted if both
    ''' reads fail. Nothing is returned, and delete errors are only printed.
    ''' </summary>
    Public Sub CheckProfileDatabaseFileHealth(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface,
                                              ByVal AlterParameter As AlterDeviceEnum,
                                              ByVal ProfileName As String)

        '4.12.151
        'dobbiamo intervenire su casate problematiche gestite in precedenti versioni del codice quando il profilo corrente è quell
        Dim dataset2 As New DataSet

        Dim projectFile As String
        projectFile = GET_Directory_Data_ECT("") & "\User\" & ProfileName & ".USR\" & ProfileName & ".PDBX"

        If File.Exists(projectFile) Then

            Dim AlreadyDecripted As Boolean = False
            Dim modified As Boolean = False


            ' The whole file is read as text only to test its first characters.
            If File.ReadAllText(projectFile).StartsWith("<Nini>") Then
                'nel caso il file sia della vecchia struttura cancelliamo
                Try
                    File.Delete(projectFile)
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                End Try

            Else

                Dim OkRead As Boolean = MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified)
                If OkRead Then
                Else
                    'se fallisce una seconda volta cancella il file
                    TimeModule.msPause(1000)
                    If MyReadXML_general(MyRemotableInterface, AlterParameter, dataset2, projectFile, AlreadyDecripted, modified) Then
                    Else
                        ' The file is deleted only when the read did not report it as already
                        ' decrypted.
                        If Not AlreadyDecripted Then
                            Try
                                File.Delete(projectFile)
                            Catch ex As Exception
                                SuperDebugPrint("catch: " & ex.Message)
                            End Try
                        End If
                    End If

                End If

            End If


        End If

    End Sub

#End Region

End Class
End Namespace
