' Reads and writes per-device settings kept as rows of the "Devices" table in DevicesDataSet,
' where a device is addressed by its row position. Most getters convert a single column of the row
' at a given index. Each setter writes a column and then saves the whole dataset to
' DevicesFileName through MyWriteXML_general, logging rather than raising save errors. Lookup
' functions turn file names into row indices using DeviceName, the ChildrenCount kind (0, above 0,
' or -1), the Main flag and the column named by ElfEstNameIndevices. Rows sharing a DeviceName
' form a group whose Main row's values can be copied onto group rows with ChildrenCount above 0.
Imports System.IO
Imports System.Data
Imports System.Windows.Forms

Imports CalneZa
Imports CalneZa.FileModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports RemotableInterfaceLib


Partial Public Class EvmeLor
    Implements IDisposable


#Region "Estrazioni dal Devices Data Set"
    ''' <summary>
    ''' Returns the lowest ID value not yet taken by scanning the IDs in ascending order for the
    ''' first gap. For IDs 0,1,3: k=0 gives FreeIdx 1, k=1 gives 2, k=2 sees 3 &gt; 2 and returns 2.
    ''' IDs 0,1,2 return 3, and an empty table returns 0. Duplicate IDs each advance the counter, so
    ''' IDs 0,0,1 return 3.
    ''' </summary>
    Public Function GetFirstFree() As Integer
        Dim FreeIdx As Integer
        ' Sorting by ID matters because the gap search only works when the IDs arrive in ascending
        ' order.
        Dim Righe() As DataRow = DevicesDataSet.Tables("Devices").Select("", "ID")
        FreeIdx = 0
        For k As Integer = 0 To Righe.Length - 1
            If CInt(Righe(k).Item("ID")) > FreeIdx Then Return FreeIdx
            FreeIdx = FreeIdx + 1
        Next
        Return FreeIdx
    End Function


    ''' <summary>
    ''' Converts the stored value to Boolean implicitly, so a DBNull in this column throws
    ''' InvalidCastException instead of giving False.
    ''' </summary>
    Public Function DtbHa_tabelle_nuovo_kernel(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("NewKernel")
    End Function
    ''' <summary>
    ''' True when the count is above zero. CByte throws OverflowException for counts outside 0..255.
    ''' </summary>
    Public Function DtbHa_Calibrazioni_Trasmissibili(ByVal IndiceDevice As Integer) As Boolean
        Return CByte(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("UpLoadableMainCalibrationCount")) > 0
    End Function
    Public Function DtbHa_Calibrazioni_SETUP_Trasmissibili(ByVal IndiceDevice As Integer) As Boolean
        Return CByte(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("UpLoadableSetupCalibrationCount")) > 0
    End Function
    Public Function DtbHa_Calibrazioni_LEARN_Trasmissibili(ByVal IndiceDevice As Integer) As Boolean
        Return CByte(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("UpLoadableLearnCalibrationCount")) > 0
    End Function
    Public Function DtbHa_Binari(ByVal IndiceDevice As Integer) As Boolean
        Return CByte(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("BinariesCount")) > 0
    End Function
    ''' <summary>
    ''' Reads the same MapMerge column as DtbMapTogetherWithFW.
    ''' </summary>
    Public Function DtbHa_MapInsideFw(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MapMerge")
    End Function
    Public Function DtbHaSingleECU(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("SingleECU")
    End Function

    Public Function DtbMapTogetherWithFW(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MapMerge")
    End Function

    Public Function DtbHaTabellaLearn(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Learn")
    End Function

    ''' <summary>
    ''' Resolves the row through GetDevice_Index. When no row matches, that returns -1, and Rows(-1)
    ''' throws instead of returning False.
    ''' </summary>
    Public Function DtbHaTabellaLearn(ByVal NomeFileDatabase As String) As Boolean
        Dim Indice As Integer = GetDevice_Index(NomeFileDatabase)
        Return DevicesDataSet.Tables("Devices").Rows(Indice).Item("Learn")
    End Function

    ''' <summary>
    ''' Reads LearnEnable, not Learn, for the row that the file name resolves to.
    ''' </summary>
    Public Function DtbHaTabellaLearnEEnableLearnPerF5Display(ByVal NomeFileDatabase As String) As Boolean
        Dim Indice As Integer = GetDevice_Index(NomeFileDatabase)
        Return DevicesDataSet.Tables("Devices").Rows(Indice).Item("LearnEnable")
    End Function

    Public Function DtbHaTabellaSetup(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("ConfigMap")
    End Function
    Public Function DtbHaMemoryUpload(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DownloadAddresses")
    End Function

    Public Function DtbHaEngineOnOff(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("EngineOnOff")
    End Function

    Public Function DtbHaEngineOnOff(ByVal NomeFileDatabase As String) As Boolean
        Dim Indice As Integer = GetDevice_Index(NomeFileDatabase)
        Return DevicesDataSet.Tables("Devices").Rows(Indice).Item("EngineOnOff")
    End Function
    Public Function GetDtbLasta2lIniFileName(ByVal IndiceDevice As Integer) As String
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "a2lIniFileName")
    End Function
    Public Function GetDtbLasta2lOutputFileName(ByVal IndiceDevice As Integer) As String
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "a2lOutputFileName")
    End Function
    ''' <summary>
    ''' The row is written outside the Try, so a bad index reaches the caller, while a failed save
    ''' is only logged and leaves the in-memory change in place. DataSetName is reset before every
    ''' save so the written dataset always carries the name "DeviceList". The handled flag is not
    ''' read afterwards.
    ''' </summary>
    Public Sub SetDtbDescription(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Description") = var
        Try
            DevicesDataSet.DataSetName = "DeviceList"
            Dim handled As Boolean
            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same write-then-save sequence as SetDtbDescription, targeting the column named by
    ''' ElfEstNameIndevices. That column supplies the extension part used by GetDevice_Index and
    ''' GetDevice_PathAndCompleteName.
    ''' </summary>
    Public Sub SetDtbElfEstName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item(ElfEstNameIndevices) = var
        Try
            DevicesDataSet.DataSetName = "DeviceList"
            Dim handled As Boolean

            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the value and saves the whole dataset, not only the changed row.
    ''' </summary>
    Public Sub SetDtbLasta2lIniFileName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lIniFileName") = var
        Try
            DevicesDataSet.DataSetName = "DeviceList"
            Dim handled As Boolean

            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub
    Public Sub SetDtbLasta2lOutputFileName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
        DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lOutputFileName") = var
        Try
            DevicesDataSet.DataSetName = "DeviceList"
            Dim handled As Boolean

            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub


    Public Function DtbHaAsap(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("AsapEnable")
    End Function

    Public Function DtbHaOscilloscopio(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("OscilloscopeEnable")
    End Function
    Public Function DtbHaDiagReset(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagReset")
    End Function
    Public Function DtbHaCounterReset(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CounterReset")
    End Function
    Public Function DtbHaDiagOut(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagOut")
    End Function
    ''' <summary>
    ''' Reads the precomputed LearnProg flag and does no checking of its own.
    ''' </summary>
    Public Function AlmenoUnaCalibrazionePrincipaleHaUnCollegamentoaUnaTabellaDiLearnConIndirizzoConsistente(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("LearnProg")
    End Function
    ''' <summary>
    ''' Reads a count column as Boolean, so any nonzero count gives True.
    ''' </summary>
    Public Function DtbHaTabellaLearnDownloadable(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DownloadableLearnCalibrationCount")
    End Function
    Public Function DtbHaTabellaLearnUploadable(ByVal IndiceDevice As Integer) As Boolean
        Return DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("UploadableLearnCalibrationCount")
    End Function


#End Region

#Region "Gestione delle informazioni nei set di dati"
    ''' <summary>
    ''' Makes the chosen row the only Main row among rows sharing its uppercased DeviceName. For
    ''' example, with rows 2, 5 and 7 named "ABC", choosing 5 sets Main True on 5 and False on 2 and
    ''' 7, whatever their ChildrenCount. Group rows whose ChildrenCount is above 0 also receive the
    ''' chosen row's value in every column except ID, ChildrenCount and Main. The dataset is saved
    ''' once after the loop.
    ''' </summary>
    Public Sub SetDeviceAsMain(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDevice As Integer)
        Dim BaseNameDevice As String = GetDevice_BaseName(IndiceDevice)
        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If GetDevice_BaseName(k) = BaseNameDevice Then
                If k = IndiceDevice Then
                    DevicesDataSet.Tables("Devices").Rows(k).Item("Main") = True
                Else
                    DevicesDataSet.Tables("Devices").Rows(k).Item("Main") = False
                End If
                ' When the chosen row itself has children, it is copied onto itself, which changes
                ' nothing.
                If CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) > 0 Then
                    For Each row As DataColumn In DevicesDataSet.Tables("Devices").Columns
                        Dim campo As String = row.ColumnName
                        ' ID, ChildrenCount and Main are excluded so each row keeps its identity,
                        ' its group role and the Main flag set just above.
                        If Not campo = "ID" AndAlso Not campo = "ChildrenCount" AndAlso Not campo = "Main" Then
                            ' Each column is copied in its own Try, so a column that rejects the
                            ' value is skipped silently and the remaining columns are still
                            ' copied.
                            Try
                                DevicesDataSet.Tables("Devices").Rows(k).Item(row.ColumnName) = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item(row.ColumnName)
                            Catch
                            End Try
                        End If
                    Next
                End If
            End If
        Next
        Try
            DevicesDataSet.DataSetName = "DeviceList"
            Dim handled As Boolean

            MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Copies the values of a Main row onto same-named rows with ChildrenCount above 0, using the
    ''' same column exclusions as SetDeviceAsMain. Nothing happens when the index is negative or the
    ''' row is not Main.
    ''' </summary>
    Private Sub PropagateMainDeviceToSiblings(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal IndiceDeviceParent As Integer)
        If IndiceDeviceParent >= 0 AndAlso Convert.ToBoolean(DevicesDataSet.Tables("Devices").Rows(IndiceDeviceParent).Item("Main")) Then
            Dim Modificato As Boolean = False
            Dim BaseNameDevice As String = GetDevice_BaseName(IndiceDeviceParent)
            For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                If GetDevice_BaseName(k) = BaseNameDevice AndAlso CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) > 0 Then
                    For Each row As DataColumn In DevicesDataSet.Tables("Devices").Columns
                        Dim campo As String = row.ColumnName
                        If Not campo = "ID" AndAlso Not campo = "ChildrenCount" AndAlso Not campo = "Main" Then
                            Try
                                ' Compares the string forms. Convert.ToString turns DBNull into an
                                ' empty string, so a null and an empty string count as equal and
                                ' are not copied.
                                If Not Convert.ToString(DevicesDataSet.Tables("Devices").Rows(k).Item(row.ColumnName)) = Convert.ToString(DevicesDataSet.Tables("Devices").Rows(IndiceDeviceParent).Item(row.ColumnName)) Then
                                    DevicesDataSet.Tables("Devices").Rows(k).Item(row.ColumnName) = DevicesDataSet.Tables("Devices").Rows(IndiceDeviceParent).Item(row.ColumnName)
                                    Modificato = True
                                End If
                            Catch
                            End Try
                        End If
                    Next
                End If
            Next
            ' Saves only when at least one cell changed, so an up-to-date group does not rewrite
            ' the file.
            If Modificato Then
                Try
                    DevicesDataSet.DataSetName = "DeviceList"
                    Dim handled As Boolean

                    MyWriteXML_general(MyRemotableInterface, DevicesDataSet, DevicesFileName, XmlWriteMode.WriteSchema, handled)
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
        End If
    End Sub

#End Region

#Region "Gestione delle Informazioni da parte delle altre classi"

    ''' <summary>
    ''' Finds the row for a device file name and returns -1 when none matches; the first matching
    ''' row in table order wins. Rows with ChildrenCount 0 match on DeviceName alone. Rows with
    ''' ChildrenCount -1 match in one of two ways: by DeviceName plus Main when the name has no
    ''' distinct extended form, or by "DEVICENAME.EXTENSION" otherwise. Rows with ChildrenCount
    ''' above 0 are never returned. Only the row values are uppercased here.
    ''' </summary>
    Public Function GetDevice_Index(ByVal NomeFileCONEstensione As String) As Integer
        ' The suffix check ignores case, so "abc.xml" is kept as is while "abc" becomes "abc.XML".
        ' A Nothing argument throws at ToUpper.
        If Not NomeFileCONEstensione.ToUpper.EndsWith(".XML") Then NomeFileCONEstensione = NomeFileCONEstensione + ".XML"
        Dim BaseFN As String = ExtractPureDeviceName(NomeFileCONEstensione)
        Dim CompleteFN As String = ExtractExtendedDeviceName(NomeFileCONEstensione)
        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) = 0 Then
                If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) = BaseFN Then
                    Return k
                End If
            ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) = -1 Then
                If BaseFN = CompleteFN Then
                    If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) = BaseFN AndAlso
                CBool(DevicesDataSet.Tables("Devices").Rows(k).Item("Main")) = True Then
                        Return k
                    End If
                Else
                    If (UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) & "." & UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), ElfEstNameIndevices))) = CompleteFN Then
                        Return k
                    End If
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Goes through the full file name of the row so that the string overload picks the group's
    ''' main row.
    ''' </summary>
    Public Function GetDevice_MainIndex(ByVal IndiceDevice As Integer) As Integer
        Dim NomeFile As String = GetDevice_PathAndCompleteName(IndiceDevice)
        Return GetDevice_MainIndex(NomeFile)
    End Function
    ''' <summary>
    ''' When the name without extension has a dot with text on both sides, only the part before the
    ''' first dot is kept. "ABC.E1" becomes "ABC", while "ABC." or ".E1" are kept whole. The first
    ''' same-named row that has ChildrenCount 0, or is negative and flagged Main, is returned.
    ''' Otherwise the result is -1.
    ''' </summary>
    Public Function GetDevice_MainIndex(ByVal NomeFile As String) As Integer
        Dim BaseFN As String = UCase(GetFileWithoutExt(NomeFile))
        Dim NameParts() As String = Split(BaseFN, ".")
        If NameParts.Length > 1 AndAlso NameParts(0).Length > 0 AndAlso NameParts(1).Length > 0 Then
            BaseFN = NameParts(0).ToUpper
        End If

        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) = BaseFN Then
                If CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) = 0 Then
                    Return k
                ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) < 0 AndAlso CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "Main")) Then
                    Return k
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the name unchanged when the matched row has no extension. Otherwise it builds
    ''' Path\BASENAME.EXT.XML from that row. An unmatched name gives index -1, and the row read then
    ''' throws.
    ''' </summary>
    Public Function GetDevice_ElfedName(ByVal NomeFileFiglio As String) As String
        Dim IndiceFiglio As Integer = GetDevice_Index(NomeFileFiglio)
        Dim EsaminatoElfEstName As String = GetDevice_ElfEstNameDevice(IndiceFiglio)
        If EsaminatoElfEstName = "" Then
            Return NomeFileFiglio
        Else
            Return GetDevice_Path(IndiceFiglio) & "\" & GetDevice_BaseName(IndiceFiglio) & "." & EsaminatoElfEstName & ".XML"
        End If
    End Function

    ''' <summary>
    ''' An empty name returns -1. Otherwise the name is trimmed at the first dot as in
    ''' GetDevice_MainIndex. The result is the first same-named row whose ChildrenCount is not below
    ''' 0, so rows with ChildrenCount -1 are skipped.
    ''' </summary>
    Public Function GetDevice_BaseIndex(ByVal NomeFilePadre As String) As Integer
        Dim BaseFN As String = UCase(GetFileWithoutExt(NomeFilePadre))
        If BaseFN <> "" Then
            Dim BaseDeviceName As String = BaseFN
            Dim NameParts() As String = Split(BaseFN, ".")
            If NameParts.Length > 1 AndAlso NameParts(0).Length > 0 AndAlso NameParts(1).Length > 0 Then
                BaseDeviceName = NameParts(0).ToUpper
            End If

            For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
                If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) = BaseDeviceName AndAlso CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) > -1 Then Return k
            Next
        End If

        Return -1
    End Function


    ''' <summary>
    ''' Applies the same rule as the string overload, but takes the name from the given row, and may
    ''' return a different row in the same group.
    ''' </summary>
    Public Function GetDevice_BaseIndex(ByVal IndiceDeviceCorrente As Integer) As Integer
        Dim BaseFN As String = UCase(GetDevice_BaseName(IndiceDeviceCorrente))

        For k As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(k), "DeviceName")) = BaseFN AndAlso CInt(DevicesDataSet.Tables("Devices").Rows(k).Item("ChildrenCount")) > -1 Then Return k
        Next
        Return -1
    End Function


    Public Function GetDevice_IsMain(ByVal IndiceDevice As Integer) As Boolean
        Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Main"))
    End Function
    Public Function GetDevice_ChildrenCount(ByVal IndiceDevice As Integer) As Integer
        ' A negative index, such as -1 from a failed lookup, gives 0 instead of throwing.
        If IndiceDevice < 0 Then Return 0
        Return CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount"))
    End Function

    Public Function GetDevice_BaseName(ByVal IndiceDevice As Integer) As String
        Return UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName"))
    End Function
    Public Function GetDevice_Description(ByVal IndiceDevice As Integer) As String
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Description")
    End Function
    Public Function GetDevice_ElfEstNameDevice(ByVal IndiceDevice As Integer) As String
        Return UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), ElfEstNameIndevices))
    End Function

    ''' <summary>
    ''' The folder keeps the stored case of DeviceName while file names built on it use the
    ''' uppercased base name. For example, DeviceName "Abc" gives ProjectPath\DEVICE\Abc.DEV.
    ''' </summary>
    Public Function GetDevice_Path(ByVal IndiceDevice As Integer) As String
        Return ProjectPath & "\DEVICE\" & StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") & ".DEV"
    End Function

    Public Function GetDevice_Path_DaStringa(ByVal stringa As String) As String
        Return ProjectPath & "\DEVICE\" & stringa & ".DEV"
    End Function
    Public Function GetDevice_PathAndBaseName(ByVal IndiceDevice As Integer) As String
        Return GetDevice_Path(IndiceDevice) & "\" & GetDevice_BaseName(IndiceDevice) & ".XML"
    End Function
    ''' <summary>
    ''' Passes three locals to GetBaseAndCompletoFromUnknown and returns only NomeFileComplessivo as
    ''' it stands afterwards. It stays "" if that call leaves it unset.
    ''' </summary>
    Public Function GetDevice_PathAndBaseName_DaStringa(ByVal Stringa As String) As String
        Dim frase As String = ""
        Dim NomeFileComplessivo As String = ""
        Dim Path As String = ""
        GetBaseAndCompletoFromUnknown(Stringa, frase, NomeFileComplessivo, Path)
        Return NomeFileComplessivo
    End Function

    ''' <summary>
    ''' Returns "" for a negative index. The extension is inserted only for rows with ChildrenCount
    ''' below 0 and a non-empty extension. For example, "Abc" with extension "e1" and ChildrenCount
    ''' -1 gives ...\Abc.DEV\ABC.E1.XML, while ChildrenCount 0 gives ...\Abc.DEV\ABC.XML.
    ''' </summary>
    Public Function GetDevice_PathAndCompleteName(ByVal IndiceDevice As Integer) As String
        If IndiceDevice < 0 Then Return ""
        Dim NomeFile As String = GetDevice_Path(IndiceDevice) & "\" & GetDevice_BaseName(IndiceDevice)
        If CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount")) < 0 AndAlso StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), ElfEstNameIndevices) <> "" Then
            NomeFile = NomeFile & "." & UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), ElfEstNameIndevices))
        End If
        NomeFile = NomeFile & ".XML"
        Return NomeFile
    End Function

    ''' <summary>
    ''' The string from StringaNonNull is converted to Integer implicitly, so non-numeric text
    ''' throws InvalidCastException. The CInt used in the next two getters has the same effect.
    ''' </summary>
    Public Function GetDevice_S19HEXExportableBinaryCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableBinaryCount")
    End Function
    Public Function GetDevice_S19HEXExportableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableMainCalibrationCount")
    End Function
    Public Function GetDevice_S19HEXExportableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableSetupCalibrationCount"))
    End Function
    Public Function GetDevice_S19HEXExportableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableLearnCalibrationCount"))
    End Function
    Public Function GetDevice_DownloadableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableMainCalibrationCount")
    End Function
    Public Function GetDevice_DownloadableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableSetupCalibrationCount")
    End Function
    Public Function GetDevice_DownloadableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableLearnCalibrationCount")
    End Function
    Public Function GetDevice_MainCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "MainCalibrationDescriptorsCount")
    End Function
    Public Function GetDevice_SetupCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "SetupCalibrationDescriptorsCount")
    End Function
    Public Function GetDevice_LearnCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "LearnCalibrationDescriptorsCount")
    End Function
    ''' <summary>
    ''' The string is converted to Boolean implicitly. "True", "False" and numeric text convert,
    ''' where nonzero means True, and other text throws InvalidCastException.
    ''' </summary>
    Public Function GetDevice_App_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag")
    End Function
    ''' <summary>
    ''' Converts in the same way as the application flag above, but reads the kernel column.
    ''' </summary>
    Public Function GetDevice_Kernel_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean
        Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_Extended_CAN_Id_Flag")
    End Function
#End Region


End Class
