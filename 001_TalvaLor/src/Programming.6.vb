' Builds a programming image for a device from a binary data file through the native bingen.dll,
' then starts an external programmer application on the result. Salva_NK reads the output file
' name (from a save dialog or from the caller), the communication and header settings, and a
' MemoryMap row from the device DataSet, plus a serial-number range. It passes all of these to
' ChiamaBinGen, which packs them into an integer array and calls the newest generator entry point
' the DLL exports. ValidazioneCounterMemoryMap renumbers MemoryMap counters before Salva_NK picks
' a row. LanciaPseudoProgrammerOAltro and PseudoProgrammerIsRunning use registry values to find,
' check and launch the programmer process, or another configured application.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports DorroLio.EFIDbModule
Imports TalvaLor.DeviceProperties
Imports System.IO
Imports GallaNor.HardPasswordModule
Imports GallaNor.StringModuleAC
Imports CalneZa.DialogModule
Imports CalneZa.VersionModule
Imports CalneZa.RegistryUtilityModule
Imports CalneZa.CommonModuleAC
Imports GallaNor.UserFormModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.FileModule


Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Serial number offered as the default in the next start-serial prompt. Salva_NK updates it
    ''' after each accepted start value, so the prefill persists across calls on the same instance.
    ''' </summary>
    Public LastSerialNumberStart As Int32
    ''' <summary>
    ''' Win32 check that a window handle still refers to an existing window. Used to detect whether
    ''' the programmer application is already open.
    ''' </summary>
    Private Declare Function IsWindow Lib "user32" (ByVal hWnd As IntPtr) As Integer

    ''' <summary>
    ''' Oldest generator entry point. It receives only the first element of the parameter array,
    ''' with no length, and plain strings for the file names.
    ''' </summary>
    Private Declare Function binaryGenerator Lib "bingen.dll" (ByRef parIni_IN As Integer,
    ByVal ecuInfo_IN As String, ByVal fileNameIn_IN As String, ByVal fileNameOut_OUT As String, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' Same as binaryGenerator, but the native side is also told the parameter array length, so the
    ''' longer array with the extended CAN-ID flags can be passed.
    ''' </summary>
    Private Declare Function binaryGeneratorV2 Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer,
    ByVal ecuInfo_IN As String, ByVal fileNameIn_IN As String, ByVal fileNameOut_OUT As String, ByRef flagCrypt_OUT As Byte) As Short
    ''' <summary>
    ''' Variant that takes the input and output file names as raw string addresses instead of
    ''' marshalled Declare strings.
    ''' </summary>
    Private Declare Function binaryGeneratorUnicode Lib "bingen.dll" (ByVal parIni_IN_Size As Integer, ByRef parIni_IN As Integer,
    ByVal ecuInfo_IN As String, ByVal fileNameIn_IN As IntPtr, ByVal fileNameOut_OUT As IntPtr, ByRef flagCrypt_OUT As Byte) As Short
    Private Declare Function isGoodInterface Lib "bingen.dll" () As Short
    Private Declare Function dongleContainKeys Lib "bingen.dll" () As Short
    Private Declare Function dongleIsConnected Lib "bingen.dll" () As Short
    ''' <summary>
    ''' Fills a caller-sized string buffer with the text for a non-zero generator return code. The
    ''' Declare passes the String ByVal, so the native side writes into the buffer.
    ''' </summary>
    Private Declare Sub binaryGenerator_getErrorMsg Lib "bingen.dll" (ByVal errorCode As Short, ByVal errorMsg As String, ByVal errorMsgLength As Short)

    ''' <summary>
    ''' Returns True only when ChiamaBinGen succeeds, and then NomeFinaleImposto holds the generated
    ''' file name. On any missing table data or user cancel it returns False, adds a reason to
    ''' errorList for table and MemoryMap failures, and shows a dialog unless silent is set.
    ''' </summary>
    Public Function Salva_NK(ownerform As System.Windows.Forms.Form, DaLineaDiComando As Boolean, SerialNumber_DaEsterno As Integer, Local_database As DataSet, DeviceIsEncrypted As Boolean, DeviceFileFullPathWithMultiDeviceIDIFRequired As String, Nomefile_bin_Dati As String, Percorso_Originale As String, File_Originale As String, Estensione_Originale As String, ChiaveTitolo As String, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, ByRef errorList As List(Of String), SerialRequest As Boolean, IsACalibration As Boolean, CalibrationType As Integer, indice_selezionato_da_lista_DestTab As Integer, ByVal CRP_output_is_ignored As Integer, Optional silent As Boolean = False) As Boolean
        Dim NomeFinaleTmpImposto As String = ""

        ' Set to False first so every early Exit Function below reports failure.
        Salva_NK = False

        ' The file, path and extension arguments are upper-cased, so the extension later used as
        ' the MemoryMap ID is always upper case, and NomeFinaleImposto is compared to "" after
        ' normalising.
        Nomefile_bin_Dati = UCase$(Nomefile_bin_Dati)
        Percorso_Originale = UCase$(Percorso_Originale)
        File_Originale = UCase$(File_Originale)
        Estensione_Originale = UCase$(Estensione_Originale)
        ChiaveTitolo = UCase$(ChiaveTitolo)
        NomeFinaleImposto = UCase$(NomeFinaleImposto)

        Dim StdAnswer As Boolean
        StdAnswer = False
        Dim MsgAnswer As MsgBoxResult

        Dim FileName As String

        ' For example ".BIN" becomes "BIN". This is the MemoryMap ID used below, unless a
        ' calibration type overrides it.
        Dim ExtWithoutDot = Replace(Estensione_Originale, ".", "")

        ' Calibration types 1, 2 and 3 force the ID to TAB, LRN or ECF. Any other type keeps the
        ' original file extension.
        If IsACalibration Then
            Select Case CalibrationType
                Case 1
                    ExtWithoutDot = Replace(".TAB", ".", "")
                Case 2
                    ExtWithoutDot = Replace(".LRN", ".", "")
                Case 3
                    ExtWithoutDot = Replace(".ECF", ".", "")
            End Select

        End If

        ' Both dongle exports are looked up before either is called, so a bingen.dll that lacks
        ' them still works, with the dongle treated as absent.
        Dim DongleExists As Boolean = FunctionExists_in_DLL("bingen.dll", "dongleIsConnected") And FunctionExists_in_DLL("bingen.dll", "dongleContainKeys")
        ' An empty name means the user must pick the output file interactively. A caller-supplied
        ' name skips the dialog.
        If NomeFinaleImposto = "" Then
            Dim loopAnswer As Boolean = False

            ' The loop repeats only when the chosen file exists and the overwrite prompt returns
            ' neither Yes nor Cancel, so the save dialog is shown again.
            Do

                Dim CryptoDongleContainKeys As Boolean = False
                'anche se un HDR può essere generato in formato normale o in formato criptato, per la solita vecchia maledetta 
                'faccenda del programmer Engineering che teneva duro ed insisteva ad avere un file di produzione che fosse unficato
                'porta ad avere sempre un HDR con estensione CPT se la macchina è predisposta alla crittografazione
                If DongleExists Then
                    CryptoDongleContainKeys = (dongleContainKeys() = 1)
                End If
                If ((isGoodInterface() = 1) Or (CryptoDongleContainKeys)) And CRP_output_is_ignored = 0 Then
                    FileName = "CPT"
                Else
                    FileName = "HDR"
                End If

                ' A False result from SalvaFile ends the loop with StdAnswer False, so nothing is
                ' generated.
                If SalvaFile(ownerform, NomeFinaleTmpImposto, Determina_titolo_filedialog(ChiaveTitolo, "STANDARD_SAVE"), File_Originale, FileName, "", Percorso_Originale, False) Then
                    If File.Exists(NomeFinaleTmpImposto) Then
                        Dim np_averr(0) As String
                        np_averr(0) = vbLf & NomeFinaleTmpImposto
                        MsgAnswer = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, Messaggio_ResetCan_Index, np_averr)
                        If MsgAnswer = MsgBoxResult.Yes Then
                            loopAnswer = True
                            Exit Do 'sovrascrittura accettata
                        ElseIf MsgAnswer = MsgBoxResult.Cancel Then
                            loopAnswer = False
                            Exit Do 'va tutto annullato
                        End If
                    Else
                        loopAnswer = True 'Nuovo file accettato
                        Exit Do
                    End If
                Else
                    loopAnswer = False
                    Exit Do
                End If
            Loop

            StdAnswer = loopAnswer

        Else
            'Normale flusso di programmazione da programmatore. Programmatore "normale" prevedo che debba programmare 
            'con un file che è già il risultato della elaborazione del file originale. Verrà restituita una stringa che permetterà di 
            'di cominciare la programmazione senza passare per la creazione dell'immagine di programmazione
            StdAnswer = True
            ' The caller's name is used as the output file name as it is.
            NomeFinaleTmpImposto = NomeFinaleImposto
        End If

        If StdAnswer Then

            Dim EcuInfo As String = ""

            Dim DeviceID_Esclusivo As Boolean = False
            Dim multidevice_name As String = ""

            ' This call also fills multidevice_name, the key used below to read CAN identifiers
            ' from _communication.DevIDVAR.
            Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, DeviceID_Esclusivo, False, False, Local_database, DeviceIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, multidevice_name)

            ' Only the first row of each settings table is read. An empty table fails with message
            ' 191 and a short table name as its parameter.
            Dim Tabella_CommLineSettings = Local_database.Tables("CommunicationLineSettings")
            If Tabella_CommLineSettings.Rows.Count = 0 Then
                errorList.Add("CommunicationLineSettings has no records")

                If Not silent Then
                    Dim np_averr(0) As String
                    np_averr(0) = " " & "(CommunicationLineSettings)"
                    MsgAnswer = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 191, np_averr)
                End If
                Exit Function
            End If
            Dim riga = Tabella_CommLineSettings.Rows(0)
            Dim BitRate_App As Int32 = riga.Item("BitRate")
            ' If the DataSet has no separate kernel bit-rate column, the kernel uses the
            ' application bit rate.
            Dim BitRate_Kernel As Int32 = BitRate_App

            If Tabella_CommLineSettings.Columns.Contains("BitRate_Kernel") Then
                BitRate_Kernel = riga.Item("BitRate_Kernel")
            End If

            Dim Tabella_PrgProgrammerHeader = Local_database.Tables("PrgProgrammerHeader")
            If Tabella_PrgProgrammerHeader.Rows.Count = 0 Then
                errorList.Add("PrgProgrammerHeader has no records")

                If Not silent Then
                    Dim np_averr(0) As String
                    np_averr(0) = " " & "(PrgProgrammerHeader)"
                    MsgAnswer = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 191, np_averr)
                End If
                Exit Function
            End If
            Dim rigaHdr = Tabella_PrgProgrammerHeader.Rows(0)
            Dim AppId As Integer = _communication.DevIDVAR.Item(multidevice_name).AskBaseCANId_Application_IDEFI
            ' Val reads the leading number of the stored text, for example "2" becomes 2. CByte
            ' raises an exception for values above 255.
            Dim ProtocolType As Byte = CByte(Val(rigaHdr.Item("PhysicalLayer")))
            Dim KernelID As Integer = CInt(Val(rigaHdr.Item("KernelID")))
            Dim FrameDelay As Integer = CType(rigaHdr.Item("FrameDelay"), Int32)
            EcuInfo = CStr(rigaHdr.Item("EcuInfo"))

            Dim logicalflash = Local_database.Tables("MemoryMap")

            ' Str adds a leading space to positive numbers, so the filter reads "ToDeviceVia= 2".
            ' At least one such row must exist, even for calibrations.
            Dim selezione = logicalflash.Select("ToDeviceVia=" & Str(CByte(2)))
            If selezione.Length = 0 Then
                errorList.Add("MemoryMap has no records matching the condition: ToDeviceVia=" & Str(CByte(2)))

                If Not silent Then
                    Dim np_averr(0) As String
                    np_averr(0) = " " & "(MemoryMap)"
                    MsgAnswer = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 191, np_averr)
                End If
                Exit Function
            End If

            Dim ind_to_use As Integer
            ' The destination-table list index is zero-based, and the matching MemoryMap rows are
            ' counted from 1. Index 2 selects the third match, and an index of -1 (or less)
            ' becomes 0 and is clamped to the first match.
            If IsACalibration = True And CalibrationType = 1 Then
                ind_to_use = indice_selezionato_da_lista_DestTab + 1
                If ind_to_use < 1 Then ind_to_use = 1
            Else
                ind_to_use = 1
            End If

            ' Fills in and renumbers the MemoryMap Counter column in this DataSet before rows are
            ' selected from it.
            ValidazioneCounterMemoryMap(Local_database)

            Dim MAPSel(-1) As DataRow
            If IsACalibration Then
                'In questo caso si criptano come ogni elemento della flash normale
                MAPSel = logicalflash.Select("ID='" & Replace(ExtWithoutDot, "'", "''") & "'")
            Else
                MAPSel = logicalflash.Select("ID='" & Replace(ExtWithoutDot, "'", "''") & "' AND ToDeviceVia=" & Str(CByte(2)))
            End If

            ' There must be at least ind_to_use matching rows. For example, index 3 with only two
            ' TAB rows fails with message 192.
            If MAPSel.Length < ind_to_use Then
                errorList.Add("MemoryMap has no records related to the extension: " & ExtWithoutDot)

                If Not silent Then
                    Dim np_averr(0) As String
                    np_averr(0) = " " & "ID=" & ExtWithoutDot
                    MsgAnswer = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 192, np_averr)
                End If
                Exit Function
            End If

            Dim FlashCodeStart As Int32 = MAPSel(ind_to_use - 1).Item("FlashCodeStart")
            Dim FlashCodeSize As Int32 = MAPSel(ind_to_use - 1).Item("FlashCodeSize")

            Dim SerialNumberStart As Int32
            Dim SerialNumberEnd As Int32

            ' A command-line run programs exactly one serial number, the one supplied by the
            ' caller.
            If DaLineaDiComando Then
                SerialNumberStart = SerialNumber_DaEsterno
                SerialNumberEnd = SerialNumber_DaEsterno
            Else
                ' Serials are prompted when the name came from the dialog, when the caller asks
                ' for it, or when the data file does not exist (Dir$ returns an empty string).
                ' Otherwise both serials are 0.
                If (NomeFinaleImposto = "") Or (SerialRequest = True) Or Len(Dir$(Nomefile_bin_Dati)) = 0 Then
                    Dim Answerstring As String
                    Dim np_averr(-1) As String
                    Dim AnswerValue As Boolean = False

                    ' When the data file exists, a single start prompt prefilled with the last
                    ' start value is shown. Otherwise the start is reset to 1, and the prompt
                    ' repeats until a whole number of at least 1 is entered or AnswerValue becomes
                    ' True.
                    If Len(Dir$(Nomefile_bin_Dati)) > 0 Then
                        Answerstring = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, ERRORE_Indirizzo_di_scrittura_fuori_limiti, np_averr, Trim(Str(LastSerialNumberStart)), "0123456789", AnswerValue, False)
                    Else
                        LastSerialNumberStart = 1
                        Dim Valore As Int32 = 0
                        Do
                            Answerstring = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, ERRORE_Time_Out_Nessun_Checksum_ricevuto, np_averr, Trim(Str(LastSerialNumberStart)), "0123456789", AnswerValue, False)
                            If AnswerValue Then Exit Do
                            If Not Int32.TryParse(Answerstring, Valore) Then
                                Valore = 0
                            End If
                        Loop While Valore < 1
                    End If

                    ' AnswerValue True from the input box ends the function with a False result.
                    If AnswerValue Then Exit Function
                    SerialNumberStart = CInt(Val(Answerstring))
                    LastSerialNumberStart = SerialNumberStart


                    ' An end serial is requested only when the data file exists. The prompt
                    ' repeats while the value is below the start, so with start 10, entering 5
                    ' asks again and entering 12 gives the range 10 to 12.
                    If (Len(Dir$(Nomefile_bin_Dati)) > 0) And (SerialNumberStart > 0) Then
                        Do
                            '"Seriale a:"
                            ReDim np_averr(-1)
                            Answerstring = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, DialogTitle, ERRORE_Scrittura_dati_fallita, np_averr, Trim(Str(SerialNumberStart)), "0123456789", AnswerValue, False)
                            If AnswerValue Then Exit Function
                        Loop While Val(Answerstring) < SerialNumberStart
                        SerialNumberEnd = CInt(Val(Answerstring))
                    Else
                        SerialNumberEnd = SerialNumberStart
                    End If
                Else
                    SerialNumberStart = 0
                    SerialNumberEnd = 0
                End If
            End If

            ' The dialog-chosen or caller-supplied name goes in ByRef, and ChiamaBinGen sets it to
            ' the generator's output name, or to "" on failure.
            If ChiamaBinGen(ownerform, multidevice_name, AppId, ProtocolType, KernelID, BitRate_Kernel, BitRate_App, FrameDelay, EcuInfo,
                            FlashCodeStart, FlashCodeSize, Nomefile_bin_Dati, NomeFinaleTmpImposto, SerialNumberStart, SerialNumberEnd,
                            Protetto, errorList, CRP_output_is_ignored, "", silent) Then
                NomeFinaleImposto = NomeFinaleTmpImposto 'filename proposto da ChiamaBinGen
                Salva_NK = True
            End If
        End If


    End Function

    ''' <summary>
    ''' Packs the generation settings into an Int32 array in a fixed slot order, and calls the first
    ''' generator export found in this order: Unicode, then V2, then the legacy one. It returns True
    ''' only when the DLL returns 0. Exceptions from the call are caught and treated like a return
    ''' of -1.
    ''' </summary>
    Public Function ChiamaBinGen(ByVal owner As System.Windows.Forms.Form, ByVal devicename As String, appid As Integer, ProtocolType As Byte, KernelID As Integer, BitRate_Kernel As Int32, BitRate_App As Int32, FrameDelay As Int32, EcuInfo As String, FlashCodeStart As Int32, FlashCodeSize As Int32, Nomefile_bin_Dati As String, ByRef FilenameOutput As String, SerialNumberStart As Integer, SerialNumberEnd As Integer, ByRef Protetto As Boolean, ByRef errorList As List(Of String), CRP_output_is_ignored As Integer, Optional ForcedIP As String = "", Optional silent As Boolean = False) As Boolean
        Dim v As Short
        ' The array's upper bound is one less than this constant, so it has exactly that many
        ' slots. The named constants used as indices below act only as slot positions here.
        Dim Int_parIni(ERRORE_OperazioniConDeviceAusiliario - 1) As Int32
        Dim Str_ecuInfo_IN As String
        Str_ecuInfo_IN = EcuInfo
        Dim Str_FileNameIn As String
        Str_FileNameIn = Nomefile_bin_Dati
        Dim Str_FileNameOut As String
        Str_FileNameOut = FilenameOutput
        ' Initial flag value passed ByRef to the DLL. Protetto becomes True only if the DLL
        ' changes it to exactly 1.
        Dim Flag_Protetto As Byte = &H80
        Int_parIni(0) = appid
        Int_parIni(1) = ProtocolType
        Int_parIni(2) = KernelID
        Int_parIni(3) = BitRate_Kernel
        Int_parIni(4) = FrameDelay
        Int_parIni(5) = FlashCodeSize
        Int_parIni(6) = FlashCodeStart
        Int_parIni(7) = SerialNumberStart
        Int_parIni(8) = SerialNumberEnd
        ' Slots 9 onward carry the application and kernel request/answer CAN identifiers of the
        ' selected device, and then the CRP-ignore flag.
        Int_parIni(9) = _communication.DevIDVAR.Item(devicename).DB_AskBaseCANId_Application
        Int_parIni(Messaggio_TrasmissioneOk_Index) = _communication.DevIDVAR.Item(devicename).DB_AnswerBaseCANId_Application
        Int_parIni(ERRORE_Errore_in_ricezione_ENQ) = _communication.DevIDVAR.Item(devicename).DB_AskBaseCANId_Kernel
        Int_parIni(ERRORE_Errore_in_ricezione_ACK) = _communication.DevIDVAR.Item(devicename).DB_AnswerBaseCANId_Kernel
        Int_parIni(ERRORE_Programmazione_interrotta_da_utente) = CRP_output_is_ignored
        Dim am_pointer, ao_pointer As IntPtr
        ' The newer entry points get an enlarged array. The two extended-ID flags go at the slot
        ' named by the constant and the slot after it, and both must lie within the new upper
        ' bound.
        If FunctionExists_in_DLL("bingen.dll", "binaryGeneratorUnicode") Then
            ReDim Preserve Int_parIni(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati - 1)
            If _communication.DevIDVAR.Item(devicename).App_Extended_CAN_Id_Flag Then
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario) = 1
            Else
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario) = 0
            End If
            If _communication.DevIDVAR.Item(devicename).Kernel_Extended_CAN_Id_Flag Then
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario + 1) = 1
            Else
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario + 1) = 0
            End If

            ' The Unicode export receives raw string addresses from GetStringAddress, not
            ' Declare-marshalled strings.
            am_pointer = ECTSCLibrary.StringUtilities.GetStringAddress(Str_FileNameIn)
            ao_pointer = ECTSCLibrary.StringUtilities.GetStringAddress(Str_FileNameOut)

            Try
                ' Int_parIni(0) is passed by reference as the start of the array, and Length tells
                ' the native side how many values to read.
                v = binaryGeneratorUnicode(Int_parIni.Length, Int_parIni(0), Str_ecuInfo_IN, am_pointer, ao_pointer, Flag_Protetto)
            Catch ex As Exception
                errorList.Add("An error occurred while calling the function 'binaryGeneratorUnicode': " & ex.Message)
                v = -1
            End Try

        ElseIf FunctionExists_in_DLL("bingen.dll", "binaryGeneratorV2") Then
            ReDim Preserve Int_parIni(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati - 1)
            If _communication.DevIDVAR.Item(devicename).App_Extended_CAN_Id_Flag Then
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario) = 1
            Else
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario) = 0
            End If
            If _communication.DevIDVAR.Item(devicename).Kernel_Extended_CAN_Id_Flag Then
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario + 1) = 1
            Else
                Int_parIni(ERRORE_OperazioniConDeviceAusiliario + 1) = 0
            End If

            Try
                v = binaryGeneratorV2(Int_parIni.Length, Int_parIni(0), Str_ecuInfo_IN, Str_FileNameIn, Str_FileNameOut, Flag_Protetto)
            Catch ex As Exception
                errorList.Add("An error occurred while calling the function 'binaryGeneratorV2': " & ex.Message)
                v = -1
            End Try

        Else
            Try
                ' The legacy export gets neither the array length nor the extended CAN-ID flags.
                v = binaryGenerator(Int_parIni(0), Str_ecuInfo_IN, Str_FileNameIn, Str_FileNameOut, Flag_Protetto)
            Catch ex As Exception
                errorList.Add("An error occurred while calling the function 'binaryGenerator': " & ex.Message)
                v = -1
            End Try

        End If

        ' For -1, the generic message index is 200 + v, which is 199. No DLL text is requested for
        ' this code.
        If v = -1 Then
            errorList.Add("'binaryGenerator*' was unable to generate the output file. Error: unknown")

            FilenameOutput = ""
            Protetto = False

            ChiamaBinGen = False
            If Not silent Then
                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, CShort(200 + v), Nothing)
            End If
            Exit Function

        ElseIf v = 0 Then
            FilenameOutput = Str_FileNameOut
            Protetto = Flag_Protetto = 1
            ChiamaBinGen = True
        Else
            FilenameOutput = ""
            Protetto = False
            ChiamaBinGen = False
            ' Any other code is turned into text through a 256-character space-filled buffer that
            ' the DLL overwrites. The buffer is shown and logged as returned.
            Dim AnswerList = Space(256)
            binaryGenerator_getErrorMsg(v, AnswerList, 256)
            errorList.Add("'binaryGenerator*' was unable to generate the output file. Error: " & AnswerList)
            If Not silent Then
                Filtered_Gestione_MsgBox(owner, AnswerList, MsgBoxStyle.Exclamation, My.Application.Info.Title)
            End If
        End If

    End Function
    ''' <summary>
    ''' Looks up the programmer's window class and title in the registry. It reports True only when
    ''' both values are present and a window with that class and title currently exists.
    ''' </summary>
    Public Function PseudoProgrammerIsRunning() As Boolean
        PseudoProgrammerIsRunning = False

        Dim clas = GetPseudoProgrammerRegistryValue("Class")
        Dim wnam = GetPseudoProgrammerRegistryValue("WinName")

        If clas IsNot Nothing And wnam IsNot Nothing Then
            If IsWindow(GetWindowHandleFromWindowName(clas, wnam)) = 1 Then
                PseudoProgrammerIsRunning = True
            End If
        End If


    End Function
    ''' <summary>
    ''' Makes the MemoryMap Counter column a consecutive 1..n sequence. Blank counters first get
    ''' their row position plus 1, then the rows are sorted by Counter and renumbered. For example,
    ''' counters 5, blank, 9 become 5, 2, 9 and then 2, 1, 3.
    ''' </summary>
    Public Sub ValidazioneCounterMemoryMap(Tras_database As DataSet)

        ' Adds an Int32 Counter column to MemoryMap when the DataSet lacks one, so the reads below
        ' can always find it.
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, "MemoryMap", "Counter", DorroLio.ECTSharedDataType.eType.Int32, 0, Nothing)
        For i = 0 To Tras_database.Tables("MemoryMap").Rows.Count - 1
            Dim riga = Tras_database.Tables("MemoryMap").Rows(i)
            If IsDBNull(riga.Item("Counter")) Then
                riga.Item("Counter") = i + 1
            End If
        Next

        ' An empty filter selects every row, ordered by the current Counter values. Only rows
        ' whose position differs from their counter are written.
        Dim selezione = Tras_database.Tables("MemoryMap").Select("", "Counter ASC")
        For i = 0 To selezione.Length - 1
            If CInt(selezione(i).Item("Counter")) <> i + 1 Then
                selezione(i).Item("Counter") = i + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 1 unless a process is started, in which case it returns ProgramExecProcess's result.
    ''' For the programmer path, every early exit (no file configured, window already open, missing
    ''' executable, unsupported version) leaves 1.
    ''' </summary>
    Public Function LanciaPseudoProgrammerOAltro(ByVal owner As System.Windows.Forms.Form, FileFinaleOriginale As String, FileFinaleBinario As String, enviro() As CalneZa.CommonModuleAC.KeyValue, Programmer_id As Int32, ProtocolType As Int32, ForcedIP As String) As Integer
        LanciaPseudoProgrammerOAltro = 1

        Dim PP_Class, PP_Win, PP_File, PP_Version As String

        If ExternalApplicationIsPseudoprogrammer Then
            PP_Class = GetPseudoProgrammerRegistryValue("Class")
            PP_Win = GetPseudoProgrammerRegistryValue("WinName")
            PP_File = GetPseudoProgrammerRegistryValue("FileName")
            PP_Version = GetPseudoProgrammerRegistryValue("Version")

            Dim PseudoProgrammer_version As MyVersion

            Dim PseudoProgrammer_UnSupportedVersion As Boolean = False

            ' The registry version must be exactly four dot-separated whole numbers. Anything else
            ' marks it unsupported, which blocks only the protocol paths other than 1.
            If PP_Version = "" Then
                PseudoProgrammer_UnSupportedVersion = True
            Else
                Dim elem As String() = Split(PP_Version, ".")
                If elem.Length <> 4 Then
                    PseudoProgrammer_UnSupportedVersion = True
                Else
                    Dim Indice_elem As Int32 = 0
                    Do
                        If Not IsNumeric(elem(Indice_elem)) Then
                            PseudoProgrammer_UnSupportedVersion = True
                            Exit Do
                        End If
                        ' Rejects a part that IsNumeric accepts but that is not a whole number,
                        ' because CInt rounds while Val keeps the fraction.
                        If CInt(elem(Indice_elem)) <> Val(elem(Indice_elem)) Then
                            PseudoProgrammer_UnSupportedVersion = True
                            Exit Do
                        End If
                        Select Case Indice_elem
                            Case 0
                                PseudoProgrammer_version.Major = CInt(elem(Indice_elem))
                            Case 1
                                PseudoProgrammer_version.Minor = CInt(elem(Indice_elem))
                            Case 2
                                PseudoProgrammer_version.Build = CInt(elem(Indice_elem))
                            Case 3
                                PseudoProgrammer_version.Revision = CInt(elem(Indice_elem))
                        End Select
                        Indice_elem += 1
                    Loop While Indice_elem <= 3
                End If
            End If
            If PP_File = "" Then
                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 195, Nothing)
                Exit Function
            End If
            ' If the programmer window already exists, no second instance is started.
            If IsWindow(GetWindowHandleFromWindowName(PP_Class, PP_Win)) = 1 Then
                Exit Function
            End If
            If Not File.Exists(PP_File) Then
                Exit Function
            End If

            Dim ClientIP As String = CaricaIPClientDaRegistro(ForcedIP)
            Dim AdditionalIPParams As String = ""
            ' The loopback address adds no IP argument for protocol 1. Other addresses are
            ' appended after the quoted file name.
            If ClientIP <> "127.0.0.1" Then
                AdditionalIPParams = " " & ClientIP
            End If

            If enviro.Length = 0 Then
                If ProtocolType = 1 Then
                    Dim pseudo_param As String = """" & FileFinaleBinario & """" & AdditionalIPParams
                    LanciaPseudoProgrammerOAltro = ProgramExecProcess(PP_File, pseudo_param)

                Else

                    If PseudoProgrammer_UnSupportedVersion Then
                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 193, Nothing)
                        Exit Function
                    End If
                    Dim MinimumVersion_ForDoIP_Support As MyVersion
                    MinimumVersion_ForDoIP_Support.Major = 0
                    MinimumVersion_ForDoIP_Support.Minor = 5
                    MinimumVersion_ForDoIP_Support.Build = 12
                    MinimumVersion_ForDoIP_Support.Revision = 0

                    If Not CalneZa.VersionModule.VersioneMaggioreOUguale_COMPLETA(PseudoProgrammer_version, MinimumVersion_ForDoIP_Support) Then
                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 197, Nothing)
                        Exit Function
                    End If

                    Dim pseudo_param As String = "-f""" & FileFinaleBinario & """" & _
                                 " -ip" & ClientIP & " -t" & Trim(ProtocolType) & " -i""ELVENO Technology Communication Server TCP/IP"" -u -l" & Lingua_abbreviata(LanguageCode)
                    LanciaPseudoProgrammerOAltro = ProgramExecProcess(PP_File, pseudo_param)
                End If
            Else

                ' With environment entries, BINFILENAME is added as one more key, and all pairs
                ' are written to psenv.ini in the temporary directory. The programmer then
                ' receives only the path to that file.
                ReDim Preserve enviro(UBound(enviro) + 1)
                enviro(UBound(enviro)).Key = "BINFILENAME"
                enviro(UBound(enviro)).Value = FileFinaleBinario

                ' Collapses the double backslash that appears when the temporary directory already
                ' ends with a separator.
                Dim PS_envFile = Replace(GetTemporaryDirectory() & "\" & "psenv.ini", "\\", "\")
                Dim Buona As Integer = FreeFile()
                FileOpen(Buona, PS_envFile, OpenMode.Output)
                Dim Serial_Sect_name As String

                ' Programmer id 1 writes the section [ECT], 20 writes [EFINET], and any other id
                ' writes [UNKNOWN].
                Select Case Programmer_id
                    Case 1
                        Serial_Sect_name = "ECT"
                    Case 20
                        Serial_Sect_name = "EFINET"
                    Case Else
                        Serial_Sect_name = "UNKNOWN"
                End Select


                PrintLine(Buona, "[" & Serial_Sect_name & "]")
                For Each Element As CalneZa.CommonModuleAC.KeyValue In enviro
                    Dim stringa As String = Element.Key & "=" & Element.Value
                    PrintLine(Buona, stringa)
                Next
                FileClose(Buona)

                Dim pseudo_param As String = "-e""" & PS_envFile & """"
                LanciaPseudoProgrammerOAltro = ProgramExecProcess(PP_File, pseudo_param)
            End If
        Else
            ' The replaced text goes into a local copy, so the public field keeps its placeholders
            ' for later calls. "{s}" does not match inside "{sb}", so the order of the three
            ' replacements does not matter.
            Dim parametri_app As String = ""
            ' When no parameters are configured, the field is set to "" and the application is
            ' started with an empty argument string.
            If ExternalApplication_Parameters IsNot Nothing Then
                parametri_app = Replace(ExternalApplication_Parameters, "{l}", Lingua_abbreviata(LanguageCode))
                parametri_app = Replace(parametri_app, "{s}", FileFinaleOriginale)
                parametri_app = Replace(parametri_app, "{sb}", FileFinaleBinario)
            Else
                ExternalApplication_Parameters = ""
            End If

            ' With no external application configured, nothing is started and the result stays 1.
            If ExternalApplication IsNot Nothing Then
                LanciaPseudoProgrammerOAltro = ProgramExecProcess(ExternalApplication, parametri_app)
            End If

        End If
    End Function

End Class
