' Resets an ECU by writing a chosen value to the address named by the reset-address variable in
' the RAM calibration rows of MemoryMap, reading the reply, writing zero and then polling until
' the device's static table can be found again. The same class also runs an external program while
' keeping the UI alive, and tears down that process and the progress UI on Dispose.
' ProgramExecProcess and Dispose share _childProcess, and the Exited handler sets _processExited,
' which the wait loop polls. Dispose raises freed and sets disposed, which externalDisposed
' reports.
Imports CalneZa

Partial Public Class Programming
    Implements IDisposable

    ''' <summary>
    ''' Raised at the end of every Dispose(Boolean) call, including repeated calls after the object
    ''' is already disposed.
    ''' </summary>
    Public Delegate Sub freedEventHandler()

    ''' <summary>
    ''' Used only by Dispose, to ask the child process's main window to close before it falls back
    ''' to Kill.
    ''' </summary>
    Private Declare Ansi Function PostMessageA Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    ''' <summary>
    ''' Messages appear only when DaLineaDiComando is False, so a command-line caller gets no
    ''' feedback. Every path, early failures included, ends at NonProgrammo, which disposes
    ''' general_data, so the caller must not use that DataSet afterwards.
    ''' </summary>
    Public Sub reset_ECU_euro12_type(ByVal owner As Form, ByVal DaLineaDiComando As Boolean, ByVal NomeCompletoDeviceTarget As String, ByVal general_data As DataSet, ByVal DeviceIsEncrypted As Boolean)

        'Response
        Dim IdResponse As UInt64
        Dim OBDResponse As Int32

        'Wk variables
        Dim BufferOutput() As Byte
        Dim ValoreReset As UShort

        'Dati
        Dim riga_cal_corrente_insieme_variabili As DataRow()

        Dim datatemp As DataTable

        'nomi colonne variabili
        Dim VersioneMenu_Start_VariableName As String

        'Gestione variabili da programmare
        Dim CTRLW As New CtrlWinClass

        ' Starts empty; the check after the read uses index 2, so the read must leave at least
        ' three bytes here.
        ReDim BufferOutput(-1)

        VersioneMenu_Start_VariableName = "XA_ResetECUAddress"
        Dim DBMisBase As String = ""

        'lav spartana. Stiamo lavorando su nome completo base (senza DBMis nè variante)
        Dim novar As Boolean = False
        ' DBMisBase starts empty and is the key that every communication call below uses.
        DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, novar, False, False, general_data, DeviceIsEncrypted, DBMisBase, NomeCompletoDeviceTarget)

        CTRLW.DbMisBasePuro_set(DBMisBase)
        Dim CPV = _communication.DevIDVAR(DBMisBase).CpVersion

        'ricavo insiemi di variabili da gestire
        datatemp = general_data.Tables("MemoryMap")
        ' Keeps only RAM-calibration rows, sorted by Counter ascending, before they are split into
        ' download and upload sets.
        riga_cal_corrente_insieme_variabili = general_data.Tables("MemoryMap").Select("CalibrationType=" & Str(CalType.RAM), "Counter ASC")

        Dim riferimento_download_cal(-1), riferimento_upload_cal(-1), riferimento_download_var(-1), riferimento_upload_var(-1) As DataRow

        _sharedData.ricavaInsiemi_download_upload_editable_exportable(riga_cal_corrente_insieme_variabili, CalType.RAM, riferimento_download_cal, riferimento_upload_cal, riferimento_download_var, riferimento_upload_var)


        ' With no downloadable variable rows there is nothing to write, so message 70 is shown and
        ' the method stops.
        If riferimento_download_var.Length = 0 Then
            If DaLineaDiComando = False Then
                Filtered_Gestione_MsgBox(owner, MenuDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 70, Nothing)
            End If
            GoTo NonProgrammo
        End If

        ' There are two distinct failures. If the column is missing, message 71 is shown. If the
        ' column exists but is empty in the first row, message 72 is shown. Both messages receive
        ' the variable name and the table name.
        If datatemp.Columns.Contains(VersioneMenu_Start_VariableName) Then
            ' Only the first download row is consulted; any others are ignored.
            If CStr(riferimento_download_var(0)(VersioneMenu_Start_VariableName)) = "" Then
                If DaLineaDiComando = False Then
                    Filtered_Gestione_MsgBox(owner, MenuDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 72, New String() {VersioneMenu_Start_VariableName, datatemp.TableName})
                End If
                GoTo NonProgrammo
            End If
        Else
            If DaLineaDiComando = False Then
                Filtered_Gestione_MsgBox(owner, MenuDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 71, New String() {VersioneMenu_Start_VariableName, datatemp.TableName})
            End If
            GoTo NonProgrammo
        End If

        'scrivo variabile
        CTRLW.VarAddressAndSize.VarSource(OfflineAddressing) = _communication.IndirizzoSToAssolutoDaContenuto(OfflineAddressing, DBMisBase, "", "", riferimento_download_var(0).Item(VersioneMenu_Start_VariableName), CTRLW.VarAddressAndSize.VarSource.VariableDesignedSize(OfflineAddressing))

        ' If the cell's content cannot be turned into an absolute address, the detailed
        ' reset-address communication error is shown and nothing is written.
        If Not CTRLW.VarAddressAndSize.VarSource(OfflineAddressing).IsOK Then
            _communication.MessaggioProblemaComunicazione(DBMisBase, MenuDataSet, ErrorCode, EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_Reset_Address", _languageCode, Nothing), False)
            GoTo NonProgrammo
        End If

        ValoreReset = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati  'writing a value that does not exist in the StaticTable causes an Out of range thus a NRC is expected

        ' Uses the variable's designed size and the device's byte-order setting, so the same value
        ' is laid out as the device expects.
        _communication.WriteCAN_numero_versioni(DBMisBase, CTRLW.VarAddressAndSize.VarSource(OfflineAddressing).ReadOnlyAddressValue(), ValoreReset, CTRLW.VarAddressAndSize.VarSource.VariableDesignedSize(OfflineAddressing), _communication.DevIDVAR(DBMisBase).LSBMSB)

        ' Gives the device a short pause before the address is read back.
        TimeModule.msPause(100)


        _communication.SCO_ReadDataCAN(OfflineAddressing, DBMisBase, CTRLW.VarAddressAndSize.VarSource(OfflineAddressing).ReadOnlyAddressValue(), CTRLW.VarAddressAndSize.VarSource.VariableDesignedSize(OfflineAddressing), OBDResponse, IdResponse, BufferOutput)


        ' Compares the third byte of the read response with the written value plus 128. A match
        ' shows message 76, anything else shows message 77, and both branches continue to the
        ' second write.
        If BufferOutput(2) = ValoreReset + 128 Then
            If DaLineaDiComando = False Then
                Filtered_Gestione_MsgBox(owner, MenuDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 76, Nothing)
            End If
        Else
            If DaLineaDiComando = False Then
                Filtered_Gestione_MsgBox(owner, MenuDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 77, Nothing)
            End If
        End If

        ' This second write uses zero, and its outcome is not checked.
        ValoreReset = 0
        'scrivo variabile con indirizzi statici in modo da crashare un eventuale bootloader

        _communication.WriteCAN_numero_versioni(DBMisBase, CTRLW.VarAddressAndSize.VarSource(OfflineAddressing).ReadOnlyAddressValue(), ValoreReset, CTRLW.VarAddressAndSize.VarSource.VariableDesignedSize(OfflineAddressing), _communication.DevIDVAR(DBMisBase).LSBMSB)
        ' Waits a full second after the zero write before the device is polled.
        System.Threading.Thread.Sleep(1000)

        'cerco cmq indirizzo tab statica resettato
        Dim indirizzo_tab_statica_resettato As AddressS

        indirizzo_tab_statica_resettato = New AddressS
        Dim tempsclock As Long

        ' TickCount is in milliseconds, so the loop polls with no pause for up to 5000 ms. Success
        ' and timeout both end at NonProgrammo; the timeout only skips nothing further.
        tempsclock = Environment.TickCount
        Do
            indirizzo_tab_statica_resettato = _communication.SCO_get_indirizzo_inizio_tab_statica(OfflineAddressing, DBMisBase, False)
            If indirizzo_tab_statica_resettato.IsOK Then Exit Do
            If ((Environment.TickCount - tempsclock) >= 5000) Then
                GoTo NonProgrammo
            End If
        Loop


        'chiudo
NonProgrammo:
        ' This disposes the caller's DataSet on every exit path.
        general_data.Dispose()


    End Sub

    Public Function determina_titolo_filedialog(ByVal ID As String, ByVal IDDefault As String) As String
        ' Looks up ID in the CmdOpenFile entries of MessageDataSet for the current language,
        ' passing IDDefault along with it.
        determina_titolo_filedialog = GetMenuItem(MessageDataSet, "CmdOpenFile", _languageCode, ID, IDDefault, Nothing, False)
    End Function

    Public Function lingua_abbreviata(ByVal numero As Integer) As String

        ' 0 maps to "it"; every other value, negatives included, maps to "en".
        Select Case numero
            Case 0
                lingua_abbreviata = "it"
            Case Else
                lingua_abbreviata = "en"
        End Select
    End Function


    'esecuzione programma esterno, con blocco delle risorse processore locale.
    Public Function ProgramExecProcess(ByVal FileName As String, Optional CommandLine As String = "") As Integer
        ' The working directory is set to the executable's own folder, so the program resolves
        ' relative paths from there.
        Dim DirectoryName = My.Computer.FileSystem.GetFileInfo(FileName).DirectoryName
        _childProcess = New Process
        _childProcess.StartInfo.WorkingDirectory = DirectoryName
        _childProcess.StartInfo.FileName = FileName
        _childProcess.StartInfo.Arguments = CommandLine
        _childProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        ' If Start returns False, the method returns 1 without waiting and leaves _childProcess
        ' assigned for Dispose to handle.
        Dim processstartresult As Boolean = _childProcess.Start()
        Dim processexitcode = 1
        If processstartresult Then
            Me._processExited = False
            ' The loop polls the flag every 100 ms and pumps messages, so the caller's UI stays
            ' responsive while it blocks until the process exits.
            AddHandler _childProcess.Exited, AddressOf ProcessExitedHandler
            _childProcess.EnableRaisingEvents = True
            Do
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Loop While Not Me._processExited
            ' ExitCode is read only after the Exited handler has fired, so the process has already
            ' ended.
            processexitcode = _childProcess.ExitCode
            RemoveHandler _childProcess.Exited, AddressOf ProcessExitedHandler
            If Not _childProcess.HasExited Then
                _childProcess.Kill()
            End If
            _childProcess.Close()
            _childProcess.Dispose()
            ' Clearing the field stops Dispose from trying to close a process that has already
            ' finished.
            _childProcess = Nothing
        End If
        Return processexitcode
    End Function

    Private Sub ProcessExitedHandler(sender As Object, e As EventArgs)
        ' The Exited event can arrive on another thread; the handler only sets the flag that the
        ' wait loop reads.
        Me._processExited = True
    End Sub

#Region " IDisposable Support "

    ''' <summary>
    ''' The disposing argument is never consulted, so the same cleanup runs whether or not it is
    ''' True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Const WM_CLOSE As Integer = &H10
            If Not _childProcess Is Nothing Then
                Try
                    If Not _childProcess.HasExited Then
                        ' Asks politely first, then pumps messages for up to about 1000 ms, and
                        ' kills the process only if it is still running. Any exception in this
                        ' block is swallowed.
                        PostMessageA(_childProcess.MainWindowHandle, WM_CLOSE, 0, 0)
                        Dim starttime As Long = My.Computer.Clock.TickCount
                        Do
                            Application.DoEvents()
                        Loop While Not (_childProcess.HasExited Or (My.Computer.Clock.TickCount - starttime) > 1000)
                        If Not _childProcess.HasExited Then _childProcess.Kill()
                    End If
                    _childProcess.Close()
                    _childProcess.Dispose()
                    _childProcess = Nothing
                Catch ex As Exception
                End Try
            End If
            Try
                ' Pumping messages gives other code up to about one second to clear _progressBar.
                ' If it is still set after that, it is disposed here.
                If Not Me._progressBar Is Nothing Then
                    Dim starttime As Long = My.Computer.Clock.TickCount
                    Do
                        Application.DoEvents()
                    Loop While Not (_progressBar Is Nothing Or (My.Computer.Clock.TickCount - starttime) > 1000)
                    If Not Me._progressBar Is Nothing Then
                        _progressBar.Dispose()
                    End If
                End If
            Catch ex As Exception
            End Try
            Try
                ' Follows the same wait-then-dispose pattern as the progress bar, this time for
                ' ProgressForm.
                If Not Me.ProgressForm Is Nothing Then
                    Dim starttime As Long = My.Computer.Clock.TickCount
                    Do
                        Application.DoEvents()
                    Loop While Not (ProgressForm Is Nothing Or (My.Computer.Clock.TickCount - starttime) > 1000)
                    If Not Me.ProgressForm Is Nothing Then
                        ProgressForm.Dispose()
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        ' Raised outside the disposed check, so every call fires it, not only the first.
        RaiseEvent freed()
        Me.disposed = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Lets callers ask whether Dispose has already run.
    ''' </summary>
    Function externalDisposed() As Boolean
        Return Me.disposed
    End Function

#End Region

    ''' <summary>
    ''' Sequential layout keeps the eight 16-bit fields in declared order, matching the Win32
    ''' SYSTEMTIME layout for interop.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)>
    Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short

        Public Shared Operator =(ByVal left As SYSTEMTIME, ByVal right As SYSTEMTIME) As Boolean
            ' Structure Equals compares the fields one by one, so two values are equal only when
            ' all eight fields match.
            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(ByVal left As SYSTEMTIME, ByVal right As SYSTEMTIME) As Boolean
            Return Not left = right
        End Operator

    End Structure

    Structure Instruction
        Dim CommandID As String
        Dim Parameters() As String
        Dim Stage As String
    End Structure


End Class
