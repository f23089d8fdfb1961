Imports System.Data.OleDb, System.IO

Imports CalneZa.EvneZa
Imports CalneZa.FileModule
Imports CalneZa.StringModule


Partial Public Class EvmeLor

    Implements IDisposable

#Region " Standard Membri privati e pubblici"

#End Region


#Region " Costanti di campo "
#End Region

  ' ritorna il primo Id non utilizzato
  Public Function GetFirstFree() As Integer

    ' Rows come back sorted by ID ascending, so the first row whose ID is above the running count
    ' marks a gap. IDs 0,1,3 give 2; IDs 0,1,2 give 3; an empty table gives 0. IDs must be
    ' distinct and non-negative for the result to be the lowest free one.
    Dim ListaIDUsati() As DataRow = DevicesDataSet.Tables("Devices").Select("", "ID")

    Dim Id As Integer = 0
    For i As Integer = 0 To ListaIDUsati.Length - 1
      If CInt(ListaIDUsati(i).Item("ID")) > Id Then
        GetFirstFree = Id
        Exit Function
      End If

      Id += 1
    Next i

    GetFirstFree = Id

  End Function

#Region " SEZIONE sportello DEVICES "

  ''' <summary>
  ''' These getters read the column raw: an index outside the table throws, and CBool throws on
  ''' DBNull.
  ''' </summary>
  Public Function DtbHa_tabelle_nuovo_kernel(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("NewKernel"))
  End Function

  ''' <summary>
  ''' CByte throws OverflowException for a count below 0 or above 255.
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

  Public Function DtbHa_MapInsideFw(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MapMerge"))
  End Function

  ''' <summary>
  ''' Reads the same MapMerge column as DtbHa_MapInsideFw, so the two always agree.
  ''' </summary>
  Public Function DtbMapTogetherWithFW(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("MapMerge"))
  End Function

  Public Function DtbHaTabellaLearn(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Learn"))
  End Function

  Public Function DtbHaTabellaLearn(ByVal NomeFileDatabase As String) As Boolean
    ' An unknown file name gives -1 here, and Rows(-1) then throws.
    Dim IndiceDevice As Integer = GetDevice_Index(NomeFileDatabase)
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Learn"))
  End Function


  Public Function DtbHaTabellaLearnEEnableLearnPerF5Display(ByVal NomeFileDatabase As String) As Boolean
    Dim IndiceDevice As Integer = GetDevice_Index(NomeFileDatabase)
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("LearnEnable"))
  End Function

  Public Function DtbHaTabellaSetup(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("ConfigMap"))
  End Function

  Public Function DtbHaMemoryUpload(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DownloadAddresses"))
  End Function

  Public Function DtbHaEngineOnOff(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("EngineOnOff"))
  End Function

  Public Function DtbHaEngineOnOff(ByVal NomeFileDatabase As String) As Boolean
    Dim IndiceDevice As Integer = GetDevice_Index(NomeFileDatabase)
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("EngineOnOff"))
  End Function


  Public Function GetDtbLasta2lIniFileName(ByVal IndiceDevice As Integer) As String
    Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "a2lIniFileName")
  End Function

  Public Function GetDtbLasta2lOutputFileName(ByVal IndiceDevice As Integer) As String
    Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "a2lOutputFileName")
  End Function

  ''' <summary>
  ''' Each setter writes one field and saves the whole devices XML at once, so a batch of changes
  ''' costs one save per call. The value is stored without any check.
  ''' </summary>
  Public Sub SetDtbDescription(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
    DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Description") = var
    SaveDevicesXML(MyRemotableInterface)
  End Sub

  Public Sub SetDtbElfEstName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
    DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item(ElfEstNameIndevices) = var
    SaveDevicesXML(MyRemotableInterface)
  End Sub

  Public Sub SetDtbLasta2lIniFileName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
    DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lIniFileName") = var
    SaveDevicesXML(MyRemotableInterface)
  End Sub

  Public Sub SetDtbLasta2lOutputFileName(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer, ByVal var As String)
    DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("a2lOutputFileName") = var
    SaveDevicesXML(MyRemotableInterface)
  End Sub

  Public Function DtbHaAsap(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("AsapEnable"))
  End Function

  Public Function DtbHaOscilloscopio(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("OscilloscopeEnable"))
  End Function

  Public Function DtbHaDiagReset(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagReset"))
  End Function

  Public Function DtbHaCounterReset(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("CounterReset"))
  End Function

  Public Function DtbHaDiagOut(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DiagOut"))
  End Function

  Public Function AlmenoUnaCalibrazionePrincipaleHaUnCollegamentoaUnaTabellaDiLearnConIndirizzoConsistente(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("LearnProg"))
  End Function

  ''' <summary>
  ''' The count goes through CBool, so any nonzero value, negatives included, is True.
  ''' </summary>
  Public Function DtbHaTabellaLearnDownloadable(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("DownloadableLearnCalibrationCount"))
  End Function

  Public Function DtbHaTabellaLearnUploadable(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("UploadableLearnCalibrationCount"))
  End Function

  ''' <summary>
  ''' Makes IndiceDevice the only Main among records sharing its DeviceName. It then copies its
  ''' columns into every family parent (ChildrenCount &gt; 0) and saves even if nothing changed.
  ''' </summary>
  Public Sub SetDeviceAsMain(ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IndiceDevice As Integer)

    Dim RootName As String
    RootName = GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice)
    For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1

      'Se l'indice considerato si riferisce a un device che ha lo stesso Base Name del device indicato
      If GetDevice_BaseNameFromDeviceDatabaseIndex(i) = RootName Then
        'Se il device in esame è quello indicato come master nel parametro di procedura lo rende Main = True
        If i = IndiceDevice Then
          DevicesDataSet.Tables("Devices").Rows(i).Item("Main") = True
          'Altrimenti ne esclude la maestrania
        Else
          DevicesDataSet.Tables("Devices").Rows(i).Item("Main") = False
        End If
        ' Main is set before the copy and left out of it, so a parent keeps the flag it was just
        ' given.
        If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > 0 Then
          'Se si tratta di un device padre dotato di figli allora
          'lo riallinea con l'attuale base
          For Each col As DataColumn In DevicesDataSet.Tables("Devices").Columns
            Select Case col.ColumnName
              'quasta colonna lasciala stare perrè la diversità potrebbre essere giusta
              Case "ID", "ChildrenCount" 'non sincronizzabili
              Case "Main"
              'ho già impostato il valore corretto precedentemente  
              'ed esiste un unico Main per Base Name
              Case Else
                ' A column that refuses the value, such as on a type mismatch, is skipped silently
                ' and keeps its old content, and the copy goes on with the next column.
                Try
                  DevicesDataSet.Tables("Devices").Rows(i).Item(col.ColumnName) = DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item(col.ColumnName)
                Catch
                End Try
            End Select
          Next col
        End If
      End If
    Next i

    SaveDevicesXML(MyRemotableInterface)

  End Sub

  ''' <summary>
  ''' Pushes the Main record's columns into family parents with the same DeviceName. It does nothing
  ''' for an empty name, an unknown name, or a record that is not Main.
  ''' </summary>
  Private Sub SyncSiblingDevicesWithMain(ByVal NomeFileChild_MasterUnknown As String,
                                    ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface)
    If NomeFileChild_MasterUnknown = "" Then
      Exit Sub
    End If

    Dim IndiceData_Child_MasterIndex As Integer
    IndiceData_Child_MasterIndex = GetDevice_Index(NomeFileChild_MasterUnknown)
    If IndiceData_Child_MasterIndex < 0 Then
      Exit Sub
    End If

    'se locorre sto riallineando i device figru a quello modificato 
    'pertanto deve esserlo altrimenti esco
    If Convert.ToBoolean(DevicesDataSet.Tables("Devices").Rows(IndiceData_Child_MasterIndex).Item("Main")) = False Then
      Exit Sub
    End If

    Dim PreviousRootName As String
    Dim PrecedentidentificatorsAreEquals As Boolean

    PreviousRootName = GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceData_Child_MasterIndex)

    Dim DeviceChildsChanged As Boolean = False
    Dim IndiceData_ActualRecord As Integer

    For IndiceData_ActualRecord = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1

      PrecedentidentificatorsAreEquals = (GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceData_ActualRecord) = PreviousRootName)
      'Se l'indice considerato si riferisce a un device che ha lo stesso Base Name del device master 
      If PrecedentidentificatorsAreEquals Then
        If CInt(DevicesDataSet.Tables("Devices").Rows(IndiceData_ActualRecord).Item("ChildrenCount")) > 0 Then
          'Se si tratta di un device padre dotato di figli allora
          'lo riallinea sincronizza con l'attuale base
          For Each col As DataColumn In DevicesDataSet.Tables("Devices").Columns
            Select Case col.ColumnName
              'quasta colonna lasciala stare perrè la diversità potrebbre essere giusta
              Case "ID", "ChildrenCount" 'non sincronizzabili

              Case "Main"
              Case Else
                Try
                  ' Values are compared as strings, so DBNull and "" count as equal, and a column
                  ' differing only in that is not rewritten.
                  If Convert.ToString(DevicesDataSet.Tables("Devices").Rows(IndiceData_Child_MasterIndex).Item(col.ColumnName)) =
                     Convert.ToString(DevicesDataSet.Tables("Devices").Rows(IndiceData_ActualRecord).Item(col.ColumnName)) Then
                    'già adeguato
                  Else
                    DevicesDataSet.Tables("Devices").Rows(IndiceData_ActualRecord).Item(col.ColumnName) = DevicesDataSet.Tables("Devices").Rows(IndiceData_Child_MasterIndex).Item(col.ColumnName)
                    DeviceChildsChanged = True
                  End If

                Catch
                End Try
            End Select
          Next col
        End If
      End If
    Next
    ' Saving only on a real change keeps an already aligned family from rewriting the XML.
    If DeviceChildsChanged Then
      SaveDevicesXML(MyRemotableInterface)
    End If
  End Sub

  Public Function GetDevice_Index(ByVal DeviceFileName As String) As Integer
    ' aggiunta per antecedenti 41.49
    If Not DeviceFileName.ToUpper.EndsWith(".XML") Then
      DeviceFileName = DeviceFileName & ".XML"
    End If
    'eliminazione multidevice suffix
    DeviceFileName = CleanMultiDeviceSuffix(DeviceFileName)

    Dim DeviceRootName As String = ExtractPureDeviceNameWithoutELFName(DeviceFileName)
    Dim DeviceMainName As String = System.IO.Path.GetFileNameWithoutExtension(DeviceFileName)

    ' ChildrenCount tells records apart. 0 is a single device matched on DeviceName alone, and -1
    ' is one record of a multi-device family. A positive count is a family parent, which this
    ' search never returns.
    For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
      If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = 0 Then
        If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) = DeviceRootName Then
          GetDevice_Index = i
          Exit Function
        End If
      ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = -1 Then
        'Se RootName e MainName coincidono allora l'estensione non e' stata presa in conto, dunque la tratto come un Master
        If DeviceRootName = DeviceMainName Then
          'il master e' identificato da RootName = MainName
          If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) = DeviceRootName AndAlso
             CBool(DevicesDataSet.Tables("Devices").Rows(i).Item("Main")) Then
            GetDevice_Index = i
            Exit Function
          End If
        ElseIf UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) & "." &
        UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), ElfEstNameIndevices)) = DeviceMainName Then
          GetDevice_Index = i
          Exit Function
        End If
      End If
    Next i

    ' -1 means not found. The overloads taking a file name pass it straight to Rows(), which then
    ' throws.
    GetDevice_Index = -1
  End Function

  Public Function GetDevice_MainIndex(ByVal NomeFile As String) As Integer

    NomeFile = CleanMultiDeviceSuffix(NomeFile)

    ' toglie il .xml e mette in maiuscolo
    Dim IndiceDeviceRicercato As String
    IndiceDeviceRicercato = UCase(GetFileWithoutExt(NomeFile))

    ' controlla un eventuale punto separatore dell' elfest
    Dim Veda() As String = Split(IndiceDeviceRicercato, ".", , CompareMethod.Binary)

    ' se c'è un punto ed effettivamente è un elf mette il nome corretto 
    If Veda.Length > 1 AndAlso (Veda(0).Length > 0 And Veda(1).Length > 0) Then
      IndiceDeviceRicercato = Veda(0).ToUpper()
    End If

    ' Returns a single device or the family record flagged Main. Parents with ChildrenCount > 0
    ' are never returned.
    For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
      If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) = IndiceDeviceRicercato Then
        If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) = 0 Then
          GetDevice_MainIndex = i
          Exit Function
        ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) < 0 AndAlso
           CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "Main")) Then
          GetDevice_MainIndex = i
          Exit Function
        End If
      End If
    Next i


    GetDevice_MainIndex = -1
  End Function

  Public Function GetDevice_BaseIndex(ByVal NomeFilePadre As String) As Integer

    NomeFilePadre = CleanMultiDeviceSuffix(NomeFilePadre)

    ' toglie il .xml e mette in maiuscolo
    Dim DeviceFileNameCheckedForChild As String
    DeviceFileNameCheckedForChild = UCase(GetFileWithoutExt(NomeFilePadre))

    ' An empty name returns -1 before any search.
    If DeviceFileNameCheckedForChild = "" Then
      GetDevice_BaseIndex = -1
      Exit Function
    End If


    ' Effettua la ricerca sul padre
    Dim IndiceDeviceRicercato As String
    IndiceDeviceRicercato = DeviceFileNameCheckedForChild

    ' controlla un eventuale punto separatore dell' elfest
    Dim Veda() As String = Split(DeviceFileNameCheckedForChild, ".", , CompareMethod.Binary)

    ' se c'è un punto ed effettivamente è un elf mette il nome corretto 
    If Veda.Length > 1 AndAlso (Veda(0).Length > 0 And Veda(1).Length > 0) Then
      IndiceDeviceRicercato = Veda(0).ToUpper()
    End If

    ' Takes the first record with the name whose ChildrenCount is 0 or more: a single device or a
    ' family parent, never a family member.
    For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
      If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) = IndiceDeviceRicercato Then
        If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > -1 Then
          GetDevice_BaseIndex = i
          Exit Function
        End If
      End If
    Next i

    Return -1

  End Function


  Public Function GetDevice_BaseIndex(ByVal IndiceDeviceCorrente As Integer) As Integer

    'controlla per sicurezza il ...tpp merge
    Dim PreviousRootName As String
    ' An index outside the table gives an empty name, which only a record with an empty DeviceName
    ' can match.
    PreviousRootName = UCase(GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDeviceCorrente))

    'cerca il basename
    For i As Integer = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
      If UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(i), "DeviceName")) = PreviousRootName Then
        If CInt(DevicesDataSet.Tables("Devices").Rows(i).Item("ChildrenCount")) > -1 Then 'child base solo forte
          GetDevice_BaseIndex = i
          Exit Function
        End If
      End If
    Next i

    Return -1

  End Function


  ' ritornna se l'elemento è il padre del multidevice
  ' considerando tutto il device base anche se tnto pper esse u padre bisogna fare syncronize
  Public Function GetDevice_IsMain(ByVal IndiceDevice As Integer) As Boolean
    ' CBool throws when Main is DBNull.
    GetDevice_IsMain = CBool(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("Main"))
  End Function

  ''' <summary>
  ''' An index outside the table gives 0, the same answer as a single device.
  ''' </summary>
  Public Function GetDevice_ChildrenCount(ByVal IndiceDevice As Integer) As Integer
    If IndiceDevice < 0 Then
      Return 0
    End If
    If IndiceDevice < DevicesDataSet.Tables("Devices").Rows.Count Then    ' se if boundary sicuro
      Return CInt(DevicesDataSet.Tables("Devices").Rows(IndiceDevice).Item("ChildrenCount"))
    End If
    Return 0

  End Function

  Public Function GetDevice_BaseNameFromDeviceDatabaseIndex(ByVal IndiceDevice As Integer) As String
    ' Out-of-range indexes give "" instead of throwing. A name comparison against it then matches
    ' only records with an empty DeviceName.
    If IndiceDevice >= 0 And IndiceDevice < DevicesDataSet.Tables("Devices").Rows.Count Then
      GetDevice_BaseNameFromDeviceDatabaseIndex = UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName"))
    Else
      Return ""
    End If
  End Function

  Public Function GetDevice_Description(ByVal IndiceDevice As Integer) As String
    Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Description")
  End Function

  Public Function GetDevice_Description(ByVal DeviceName As String) As String
    Dim IndiceDevice As Integer = GetDevice_Index(DeviceName)

    Return StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Description")
  End Function

  Public Function GetDevice_ElfEstNameDevice(ByVal IndiceDevice As Integer) As String
    Return UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), ElfEstNameIndevices))
  End Function

  ''' <summary>
  ''' DeviceName is used with its stored case, not upper-cased as in the file names.
  ''' </summary>
  Public Function GetDevice_Path_FromDeviceDatabaseIndex(ByVal IndiceDevice As Integer) As String
    Return GET_Directory_Data_ECT("") & "\DEVICE\" & StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DeviceName") & ".DEV"
  End Function

  ''' <summary>
  ''' Builds the same \DEVICE\NAME.DEV layout as GetDevice_Path_FromDeviceDatabaseIndex, after
  ''' dropping the multi-device suffix from the name.
  ''' </summary>
  Public Function GetDevice_Path_FromStringa(ByVal DeviceFOLDERName_WithOUTRootPath_WithOUTFolderExtension As String) As String
    Return GET_Directory_Data_ECT("") & "\DEVICE\" & CleanMultiDeviceSuffix(DeviceFOLDERName_WithOUTRootPath_WithOUTFolderExtension) & ".DEV"
  End Function

  ''' <summary>
  ''' Always the plain NAME.XML in the device folder, without the ELF part. An index outside the
  ''' table throws while the folder is built.
  ''' </summary>
  Public Function GetDevice_BaseFormFullPath_FromIndex(ByVal IndiceDevice As Integer) As String

    Return GetDevice_Path_FromDeviceDatabaseIndex(IndiceDevice) & "\" & GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice) & ".XML"

  End Function

  Public Function GetDevice_DeviceKeyWITHMultipleIDFromUnknown(ByVal unknown As String) As String
    Dim BaseForm As String = ""
    Dim CompleteForm As String = ""
    Dim DeviceDescription As String = ""

    GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(unknown, BaseForm, CompleteForm, DeviceDescription)

    ' GetFileNameWithoutExtension drops the folder and only the last extension, so
    ' "...\ECU.APP.XML" gives "ECU.APP".
    Return System.IO.Path.GetFileNameWithoutExtension(BaseForm).ToUpper()
  End Function


  Public Function GetDevice_MainDevice_BaseFormFullPath_FromUnknown(ByVal unknown As String) As String
    Dim BaseForm As String = ""
    Dim CompleteForm As String = ""
    Dim DeviceDescription As String = ""

    GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(unknown, BaseForm, CompleteForm, DeviceDescription)

    Return BaseForm.ToUpper
  End Function

  Public Function GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(ByVal unknown As String) As String
    Dim BaseForm As String = ""
    Dim CompleteForm As String = ""
    Dim DeviceDescription As String = ""

    GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(unknown, BaseForm, CompleteForm, DeviceDescription)

    Return CompleteForm.ToUpper()
  End Function


  ''' <summary>
  ''' With DeviceName "ecu", ELFName "app" and ChildrenCount -1, this gives the data folder from
  ''' GET_Directory_Data_ECT, then \DEVICE\ecu.DEV\ECU.APP.XML. The folder keeps the stored case
  ''' while the file name is upper-cased. Returns "" for an index outside the table.
  ''' </summary>
  Public Function GetDevice_PathAndCompleteName(ByVal IndiceDevice As Integer) As String
    Dim PathAndPartialNameGLOBAL As String    ' Nome completo del Device Corrente
    Dim PathOrGLOBALndex As Integer   ' Indice del dispositivo corrente
    Dim IsElf As Boolean

    PathOrGLOBALndex = IndiceDevice
    If (PathOrGLOBALndex < 0) Or (PathOrGLOBALndex >= DevicesDataSet.Tables("Devices").Rows.Count) Then
      GetDevice_PathAndCompleteName = ""
      Exit Function
    End If

    'openning files is done using the the upperMain/root name a directory
    PathAndPartialNameGLOBAL = _
        GetDevice_Path_FromDeviceDatabaseIndex(PathOrGLOBALndex) &
        "\" & GetDevice_BaseNameFromDeviceDatabaseIndex(PathOrGLOBALndex)
    IsElf = CInt(DevicesDataSet.Tables("Devices").Rows(PathOrGLOBALndex).Item("ChildrenCount")) < 0

    ' The ELF part is added only for family members with a non-empty ELFName, and any other record
    ' ends in NAME.XML.
    If IsElf AndAlso StringaNonNull(DevicesDataSet.Tables("Devices").Rows(PathOrGLOBALndex), ElfEstNameIndevices) <> "" Then
      PathAndPartialNameGLOBAL = PathAndPartialNameGLOBAL &
                                 "." &
                                 UCase(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(PathOrGLOBALndex), ElfEstNameIndevices))
    End If

    PathAndPartialNameGLOBAL = PathAndPartialNameGLOBAL & ".XML"
    GetDevice_PathAndCompleteName = PathAndPartialNameGLOBAL
  End Function

#End Region

#Region " SEZIONE sportello DeviceParameters "

  Public Function GetDevice_S19HEXExportableBinaryCount(ByVal IndiceDevice As Integer) As Integer
    ' CInt throws when the stored text is not numeric.
    GetDevice_S19HEXExportableBinaryCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableBinaryCount"))
  End Function

  Public Function GetDevice_S19HEXExportableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_S19HEXExportableMainCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableMainCalibrationCount"))
  End Function

  Public Function GetDevice_S19HEXExportableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_S19HEXExportableSetupCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableSetupCalibrationCount"))
  End Function

  Public Function GetDevice_S19HEXExportableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_S19HEXExportableLearnCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "S19HEXExportableLearnCalibrationCount"))
  End Function


  Public Function GetDevice_DownloadableMainCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_DownloadableMainCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableMainCalibrationCount"))
  End Function

  Public Function GetDevice_DownloadableSetupCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_DownloadableSetupCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableSetupCalibrationCount"))
  End Function

  Public Function GetDevice_DownloadableLearnCalibrationCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_DownloadableLearnCalibrationCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "DownloadableLearnCalibrationCount"))
  End Function


  'this is the  number of the XML - linked to the bin descriptor MemorySections
  Public Function GetDevice_MainCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_MainCalibrationDescriptorsCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "MainCalibrationDescriptorsCount"))
  End Function

  Public Function GetDevice_SetupCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_SetupCalibrationDescriptorsCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "SetupCalibrationDescriptorsCount"))
  End Function

  Public Function GetDevice_LearnCalibrationDescriptorsCount(ByVal IndiceDevice As Integer) As Integer
    GetDevice_LearnCalibrationDescriptorsCount = CInt(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "LearnCalibrationDescriptorsCount"))
  End Function

#End Region

#Region " SEZIONE sportello Advanced "

  Public Function GetDevice_App_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean
    ' CBool on text accepts values such as "True" or "False" and throws on anything it cannot
    ' parse.
    Return CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_Extended_CAN_Id_Flag"))
  End Function

  Public Function GetDevice_Kernel_Extended_CAN_Id_Flag(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_Extended_CAN_Id_Flag"))
  End Function

  Public Function GetDevice_ToEcu_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer
    GetDevice_ToEcu_App_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_App_CAN_Id")))
  End Function

  Public Function GetDevice_ToEcu_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer
    GetDevice_ToEcu_Kernel_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "ToEcu_Kernel_CAN_Id")))
  End Function

  Public Function GetDevice_App_CAN_Id(ByVal IndiceDevice As Integer) As Integer
    GetDevice_App_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "App_CAN_Id")))
  End Function

  Public Function GetDevice_Kernel_CAN_Id(ByVal IndiceDevice As Integer) As Integer
    GetDevice_Kernel_CAN_Id = CInt(ValEsa(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "Kernel_CAN_Id")))
  End Function


  Public Function GetDevice_MultiDevice(ByVal IndiceDevice As Integer) As Boolean
    Return CBool(StringaNonNull(DevicesDataSet.Tables("Devices").Rows(IndiceDevice), "MultiDevice"))
  End Function


#End Region

End Class
