' Runs an external program and waits for it to exit while the UI keeps pumping messages. It also
' resets an ECU through an address taken from the bootloader MemoryMap row: it writes a request
' value, checks the reply, writes zero, then waits for the static table to answer again. Small
' helpers give a file-dialog title and a two-letter language code. Dispose ends the external
' process, waits briefly on the progress forms and raises Freed. The process field is shared
' between ProgramExecProcess and Dispose, so Dispose can end a program still being waited on.
Imports DevComponents.DotNetBar.Controls
Imports ECTCheckSumProvider
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary

Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class Programming
    Implements IDisposable

    Public Delegate Sub FreedEventHandler()

    ''' <summary>
    ''' Raised at the end of every Dispose(Boolean) call, including repeated ones, because
    ''' RaiseEvent sits outside the disposed check.
    ''' </summary>
    Public Event Freed As FreedEventHandler

    <StructLayout(LayoutKind.Sequential)>
    Structure Instruction
        Dim CommandID As String
        Dim Parameters() As String
        Dim Stage As String
    End Structure

    Private _pseudoProgrammerProcess As Process

    ''' <summary>
    ''' Set by the Exited handler and polled by the wait loop in ProgramExecProcess.
    ''' </summary>
    Private _processExited As Boolean

    Private Sub OnProcessExited(ByVal sender As Object, ByVal e As EventArgs)
        _processExited = True
    End Sub

    '''<summary>
    ''' restituisce il valore di uscita del file Ads (versione temporanea)
    '''</summary>
    Public Function ProgramExecProcess(ByVal [FileName] As String, Optional ByVal CommandLine As String = "") As Integer

        ' The working directory is the folder of the executable, so relative paths the program
        ' uses resolve beside it.
        Dim WD As String = My.Computer.FileSystem.GetFileInfo([FileName]).DirectoryName

        _pseudoProgrammerProcess = New Process()

        _pseudoProgrammerProcess.StartInfo.WorkingDirectory = WD   'imposta la working directory
        _pseudoProgrammerProcess.StartInfo.FileName = [FileName]
        _pseudoProgrammerProcess.StartInfo.Arguments = CommandLine
        _pseudoProgrammerProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal

        ' Stays 1 when Start returns False, because nothing else touches it in that case.
        Dim Result As Integer = 1

        Dim OkPartito As Boolean = _pseudoProgrammerProcess.Start

        If OkPartito Then

            ' The flag is reset before the handler is attached and raising is enabled, so the loop
            ' below ends only on this run's exit.
            _processExited = False

            AddHandler _pseudoProgrammerProcess.Exited, AddressOf OnProcessExited
            _pseudoProgrammerProcess.EnableRaisingEvents = True

            ' Polls every 100 ms and pumps messages so the UI stays responsive; there is no
            ' timeout, so it waits as long as the process runs.
            Do
                Thread.Sleep(100)
                Application.DoEvents()
            Loop Until _processExited

            Result = _pseudoProgrammerProcess.ExitCode

            RemoveHandler _pseudoProgrammerProcess.Exited, AddressOf OnProcessExited

            If Not _pseudoProgrammerProcess.HasExited Then
                _pseudoProgrammerProcess.Kill()
            End If

            _pseudoProgrammerProcess.Close()
            _pseudoProgrammerProcess.Dispose()
            ' Cleared so Dispose finds no process to stop after a normal exit.
            _pseudoProgrammerProcess = Nothing

        End If

        Return Result
    End Function

    <StructLayout(LayoutKind.Sequential)>
    Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short

        Public Shared Operator =(left As SYSTEMTIME, right As SYSTEMTIME) As Boolean
            Return left.Equals(right)
        End Operator

        Public Shared Operator <>(left As SYSTEMTIME, right As SYSTEMTIME) As Boolean
            Return Not (left = right)
        End Operator

    End Structure

    Private _progressForm As BarForm

#Region "Locale"

    ''' <summary>
    ''' Messages 70, 71 and 72 report a missing bootloader row, a missing address column or an empty
    ''' address cell. When DaLineaDiComando is true, every message is suppressed. The DataSet is
    ''' disposed on every path, so callers must not use general_data after this returns.
    ''' </summary>
    Public Sub Reset_ECU_euro12_type(ByVal owner As Form, ByVal DaLineaDiComando As Boolean, ByVal NomeCompletoDeviceTarget As String, ByVal general_data As System.Data.DataSet, DeviceIsEncrypted As Boolean)

        Dim timestamp As UInt64
        Dim retrycount As Integer
        Dim MyCtrlWin_identification As CtrlWinClass = New CtrlWinClass
        Dim App_ResetECUAddress As String
        Dim CanOkPckt_buffer(-1) As Byte
        App_ResetECUAddress = "XA_ResetECUAddress"
        Dim nomefiledb As String = ""
        Dim IsVirtualDevice As Boolean = False

        ' nomefiledb is passed in empty and then serves as the device key for every later call.
        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_sharedData, _communication, _deviceNames, False, IsVirtualDevice, False, False, general_data, DeviceIsEncrypted, NomeCompletoDeviceTarget, nomefiledb)

        MyCtrlWin_identification.DbMisBasePuro_set(nomefiledb)


        Dim DeviceVersion As String = _communication.DevIDVAR(nomefiledb).CpVersion

        Dim tablelocal As DataTable = general_data.Tables("MemoryMap")

        ' Selects the rows of that CalibrationType in ascending Counter order; they are split into
        ' four sets, and only the first bootloader program row is used.
        Dim Select_bootloader_canak() As DataRow = general_data.Tables("MemoryMap").Select("CalibrationType=" & Str(EC_CalibrationDataType.Download_eeprom_gestore_canak_boot_only), "Counter ASC")

        Dim Download_Eeprom_row_bootloader As DataRow() = New DataRow() {}
        Dim Download_Eeprom_row As DataRow() = New DataRow() {}
        Dim Program_row_bootloader As DataRow() = New DataRow() {}
        Dim Program_row As DataRow() = New DataRow() {}


        _sharedData.RicavaInsiemi_download_upload_editable_exportable(Select_bootloader_canak, EC_CalibrationDataType.Download_eeprom_gestore_canak_boot_only, Download_Eeprom_row_bootloader, Download_Eeprom_row, Program_row_bootloader, Program_row)

        If Program_row_bootloader.Length = 0 Then
            If DaLineaDiComando Then
            Else
                Filtered_Gestione_MsgBox(owner, _commonMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 70, Nothing)
            End If
        Else

            If tablelocal.Columns.Contains(App_ResetECUAddress) Then
                If Convert.ToString(Program_row_bootloader(0)(App_ResetECUAddress)) = "" Then
                    If DaLineaDiComando Then
                    Else
                        Filtered_Gestione_MsgBox(owner, _commonMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 72, {App_ResetECUAddress, tablelocal.TableName})
                    End If
                Else

                    ' The address is resolved from the text of the reset-address cell, with empty
                    ' table and descriptor and the designed size of the variable.
                    MyCtrlWin_identification.VarAddressAndSize.VarSource(StaticTableMode) = _communication.IndirizzoSToAssolutoDaContenuto(StaticTableMode, nomefiledb, "", "", Program_row_bootloader(0)(App_ResetECUAddress), MyCtrlWin_identification.VarAddressAndSize.VarSource.VariableDesignedSize(StaticTableMode))

                    If Not MyCtrlWin_identification.VarAddressAndSize.VarSource(StaticTableMode).IsOK Then
                        _communication.MessaggioProblemaComunicazione(nomefiledb, _commonMenu, LanguageCode, CalneZa.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_Reset_Address", DialogTitle, Nothing), False)
                    Else

                        Dim DataValuetoIWrite As UInt16 = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati
                        _communication.WriteCAN_numero_versioni(nomefiledb, MyCtrlWin_identification.VarAddressAndSize.VarSource(StaticTableMode).ReadOnlyAddressValue, DataValuetoIWrite, MyCtrlWin_identification.VarAddressAndSize.VarSource.VariableDesignedSize(StaticTableMode), _communication.DevIDVAR(nomefiledb).LSBMSB)

                        ' A 100 ms pause before the reply is read back from the same address and
                        ' size.
                        msPause(100)
                        ' devo leggere l'esito della scrittura
                        _communication.SCO_ReadDataCAN(StaticTableMode, nomefiledb, MyCtrlWin_identification.VarAddressAndSize.VarSource(StaticTableMode).ReadOnlyAddressValue, MyCtrlWin_identification.VarAddressAndSize.VarSource.VariableDesignedSize(StaticTableMode), retrycount, timestamp, CanOkPckt_buffer)
                        ' The third byte of the reply must equal the written value plus 128, which
                        ' is 144 for 16, to select message 76. Any other byte selects 77, as does
                        ' a reply of fewer than three bytes.
                        If CanOkPckt_buffer IsNot Nothing AndAlso CanOkPckt_buffer.Length > 2 AndAlso CanOkPckt_buffer(2) = DataValuetoIWrite + 128 Then
                            If DaLineaDiComando Then
                            Else
                                Filtered_Gestione_MsgBox(owner, _commonMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 76, Nothing)
                            End If
                        Else
                            If DaLineaDiComando Then
                            Else
                                Filtered_Gestione_MsgBox(owner, _commonMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 77, Nothing)
                            End If
                        End If

                        ' Writing zero afterwards clears the request, whichever message was shown.
                        DataValuetoIWrite = 0
                        _communication.WriteCAN_numero_versioni(nomefiledb, MyCtrlWin_identification.VarAddressAndSize.VarSource(StaticTableMode).ReadOnlyAddressValue, DataValuetoIWrite, MyCtrlWin_identification.VarAddressAndSize.VarSource.VariableDesignedSize(StaticTableMode), _communication.DevIDVAR(nomefiledb).LSBMSB)

                        ' After one second it spins without sleeping until the static table start
                        ' address resolves or 5000 ms pass; a timeout is not reported.
                        Thread.Sleep(1000)

                        Dim ticks As Long = Environment.TickCount

                        Do Until _communication.SCO_get_indirizzo_inizio_tab_statica(StaticTableMode, nomefiledb, False, True).IsOK OrElse (Environment.TickCount - ticks >= 5000)
                        Loop

                    End If

                End If

            Else
                If DaLineaDiComando Then
                Else
                    Filtered_Gestione_MsgBox(owner, _commonMenu, _commonMenu, DialogTitle, MsgBoxStyle.OkOnly, 71, {App_ResetECUAddress, tablelocal.TableName})
                End If
            End If
        End If
        general_data.Dispose()
    End Sub

    'function che consente di determinare il titolo da dare ad un OpenFilename
    Public Function Determina_titolo_filedialog(ByVal ID As String, ByVal IDDefault As String) As String
        Dim TestoComando As String
        TestoComando = "CmdOpenFile"
        ' Looks up the CmdOpenFile menu entry, with IDDefault as the fallback identifier.
        Return GetMenuItem(_applicationMenu, TestoComando, DialogTitle, ID, IDDefault, Nothing, False)
    End Function

    '''' <summary>
    '''' Restituisce il codice di lingua a due cifre dell'oggetto del documento
    '''' </summary>
    Public Function Lingua_abbreviata(ByVal numero As Integer) As String
        ' Only Language_IT gives "it"; any other number gives "en".
        Select Case numero
            Case EC_FieldID.Language_IT
                Return "it"
            Case Else
                Return "en"
        End Select

    End Function

#End Region

#Region "IDisposable Support"
    ' Il codice seguente è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Protected disposed As Boolean        ' Per rilevare chiamate ridondanti.
    ' IDisposable

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Cleanup runs only on the first call; later calls still raise Freed and set the flag.
        If Not Me.disposed Then

            If _pseudoProgrammerProcess IsNot Nothing Then
                Try
                    ' A running process gets the message posted to its main window and up to 1000
                    ' ms to exit while messages are pumped. It is then killed if still running.
                    ' Exceptions are swallowed, so the forms below are still handled.
                    If Not _pseudoProgrammerProcess.HasExited() Then

                        PostMessageA(_pseudoProgrammerProcess.MainWindowHandle, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, 0, 0)

                        Dim ticks As Long = My.Computer.Clock.TickCount
                        Do
                            Application.DoEvents()
                        Loop Until _pseudoProgrammerProcess.HasExited Or My.Computer.Clock.TickCount - ticks > 1000

                        If Not _pseudoProgrammerProcess.HasExited Then _pseudoProgrammerProcess.Kill()

                    End If

                    _pseudoProgrammerProcess.Close()
                    _pseudoProgrammerProcess.Dispose()
                    _pseudoProgrammerProcess = Nothing
                Catch ex As Exception
                End Try
            End If


            Try

                ' The loop ends early only if the field becomes Nothing while messages are pumped;
                ' otherwise the form is disposed after 1000 ms, and the field keeps its reference.
                If _progressForm IsNot Nothing Then

                    Dim ticks As Long = My.Computer.Clock.TickCount
                    Do
                        System.Windows.Forms.Application.DoEvents()
                    Loop Until _progressForm Is Nothing Or My.Computer.Clock.TickCount - ticks > 1000


                    If _progressForm IsNot Nothing Then
                        _progressForm.Dispose()
                    End If
                End If

            Catch ex As Exception

            End Try

            Try

                ' Same bounded wait and disposal as for _progressForm.
                If _progressForm2 IsNot Nothing Then

                    Dim ticks As Long = My.Computer.Clock.TickCount
                    Do
                        System.Windows.Forms.Application.DoEvents()
                    Loop Until _progressForm2 Is Nothing Or My.Computer.Clock.TickCount - ticks > 1000


                    If _progressForm2 IsNot Nothing Then
                        _progressForm2.Dispose()
                    End If
                End If

            Catch ex As Exception

            End Try


        End If

        RaiseEvent Freed()

        Me.disposed = True
    End Sub

    ' Codice aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non eseguire modifiche a questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' True once Dispose(Boolean) has run at least once.
    ''' </summary>
    Public Function ExternalDisposed() As Boolean
        Return Me.disposed
    End Function

#End Region


End Class
