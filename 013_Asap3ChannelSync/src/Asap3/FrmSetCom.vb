' Edits the ASAP3 link settings: a serial COM port, one of six baud-rate indexes, RS232 or TCP/IP
' transport, a TCP port and a calibration flag. Loading fills the port list and sets the controls
' from shared variables while the form is disabled. The change handlers act only when the form is
' enabled, so they ignore those programmatic changes. After loading, picking a port or a baud rate
' writes straight into the shared ComNumberSerialPort and BaudRateSerialPort. OK saves those and
' the remaining controls and applies the transport mode, while Cancel or Escape reloads the two
' serial values from general settings, undoing the live edits.
#Region "IMPORT + OPTION"
Option Strict On
Option Explicit On

Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports DorroLio
Imports Asap3ClassLibrary
Imports AppGlobals
#End Region

Namespace Asap3
Public Class FrmSetCom

    ''' <summary>
    ''' Stays False until Form_Load has filled and set up the controls, so Escape is ignored before
    ''' then.
    ''' </summary>
    Dim abilitakey As Boolean

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        EvneZa.Carico_lingua_form(DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.LanguageCode, Me, Me.Name, False) 'carico lingua anche del FORM
        ListaCOM_ASAP.Items.Clear()

        ' Placeholder at index 0, selected by loading whenever the stored port cannot be used.
        ListaCOM_ASAP.Items.Add(" -")
        For Each sp As String In My.Computer.Ports.SerialPortNames
            ' Only names beginning with "COM" are listed, since the selection handler parses the
            ' number after "COM".
            If sp.StartsWith("COM") Then
                ListaCOM_ASAP.Items.Add(sp)
            End If
        Next

        Gestione_frmSetCom_LOAD_FRMSETCOM()
        abilitakey = True
    End Sub
    Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                If abilitakey = True Then
                    ' Escape closes through the same settings reload that the Cancel button
                    ' does.
                    Gestione_frmSetCom_CANCEL()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Switches the port list and all six baud radio buttons together; the TCP controls are not
    ''' touched.
    ''' </summary>
    Public Sub AbilitaDisabilitaSeriali(ByVal valore As Boolean)
        ListaCOM_ASAP.Enabled = valore
        BaudRateASAP_0.Enabled = valore
        BaudRateASAP_1.Enabled = valore
        BaudRateASAP_2.Enabled = valore
        BaudRateASAP_3.Enabled = valore
        BaudRateASAP_4.Enabled = valore
        BaudRateASAP_5.Enabled = valore
    End Sub
    ''' <summary>
    ''' Stores a zero-based COM index (COM1 is 0) in the shared variable, ignored while the form is
    ''' disabled during loading.
    ''' </summary>
    Public Sub Gestione_frmSetCom_CHANGE_COM_ASAP(index As Integer)

        If Me.Enabled Then

            ComNumberSerialPort = index

        End If

    End Sub
    ''' <summary>
    ''' The index is the radio button's position, 0 to 5, stored as-is rather than as a rate.
    ''' </summary>
    Public Sub Gestione_frmSetCom_CHANGE_BAUD_ASAP(index As Integer)
        'se form non abilitato non faccio nulla
        If Me.Enabled Then

            BaudRateSerialPort = index

        End If

    End Sub
    ''' <summary>
    ''' Saves the COM and baud indexes to general settings and the transport type, TCP port and
    ''' calibration flag through Salva_Settaggi, then closes.
    ''' </summary>
    Public Sub Gestione_frmSetCom_EXIT()

        'salvataggio impostazioni...

        'salvataggio dati su database
        GeneralSettingsData.SetGeneralSetting("ASAPSerialPortAddress", New JalroTec(ComNumberSerialPort.ToString))
        GeneralSettingsData.SetGeneralSetting("ASAPSerialPortBaudRate", New JalroTec(BaudRateSerialPort.ToString))

        Dim temptipocoan As Integer

        ' A checked TCP option gives 1 and selects TCPIP; otherwise 0 selects RS232, and the same
        ' digit is saved as "Type".
        temptipocoan = MathModule.BoolToInt01(tcptypeAsap.Checked)

        DeviceSession.AppContext.SharedData.Salva_Settaggi(DeviceSession.AppContext.RemoteInterface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "Type", CStr(temptipocoan), False, False)


        If temptipocoan = 0 Then ' com object 
            Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.RS232

        ElseIf temptipocoan = 1 Then
            Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.TCPIP

        End If

        ' Val stops at the first non-numeric character, so "abc" gives 0; CInt throws only for
        ' numbers outside Integer range, such as "1e10", and the catch falls back to 22222.
        Try
            TCPPort = CInt(Val(TCPPORTASAP.Text))
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            TCPPort = 22222
        End Try


        ' Ports outside 1024 to 49151 are replaced, so "80" or "0" both end up as 22222, while
        ' "5000" is kept.
        If TCPPort < 1024 Or TCPPort > 49151 Then TCPPort = 22222

        DeviceSession.AppContext.SharedData.Salva_Settaggi(DeviceSession.AppContext.RemoteInterface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "Port", CStr(TCPPort), False, False)

        GlobalVariables.CalibrationEnabled = MathModule.BoolToInt01(CalibrationEnabled.Checked)

        DeviceSession.AppContext.SharedData.Salva_Settaggi(DeviceSession.AppContext.RemoteInterface, IDDeviceToAlter, CodiceFlussoVB, "ASAP3", "CalibrationEnabled", GlobalVariables.CalibrationEnabled.ToString.Trim, False, False)


        Me.Close()
    End Sub
    ''' <summary>
    ''' Only COM and baud are restored, because they are the only values the handlers change while
    ''' the form is open; TryParse leaves 0 when the stored text is not a number.
    ''' </summary>
    Public Sub Gestione_frmSetCom_CANCEL()
        'LETTURA SU DB VECCHIO DEL NUMERO COM E BAUD RATE

        Integer.TryParse(GeneralSettingsData.GetGeneralSetting("ASAPSerialPortAddress", "0").settingValue, ComNumberSerialPort)
        Integer.TryParse(GeneralSettingsData.GetGeneralSetting("ASAPSerialPortBaudRate", "0").settingValue, BaudRateSerialPort)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Disables the form first so the change events raised by setting the controls here are
    ''' ignored, and re-enables it at the end.
    ''' </summary>
    Public Sub Gestione_frmSetCom_LOAD_FRMSETCOM()

        'disabilito frame
        Me.Enabled = False

        'versione con numero COM in combo

        CalibrationEnabled.Checked = (GlobalVariables.CalibrationEnabled = 1)

        CheckSerialPorts(SerialPortPresent)

        serialcomtypeAsap.Checked = (Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.RS232)
        tcptypeAsap.Checked = (Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.TCPIP)

        TCPPORTASAP.Text = CStr(TCPPort)

        ' The stored index is zero-based, so 2 becomes 3 for COM3, and -1 (no port) becomes 0.
        Dim real_val As Integer = ComNumberSerialPort + 1

        ' Each failed check selects " -" and resets the stored index to -1, so an unavailable port
        ' is not kept; the bounds test comes first so the array lookup below stays in range.
        If real_val > UBound(SerialPortPresent) Then
            ListaCOM_ASAP.SelectedIndex = 0
            ComNumberSerialPort = -1
            GoTo NON_VISIBILE_BTN
        End If

        'COM libera
        If SerialPortPresent(real_val) = False Then
            ListaCOM_ASAP.SelectedIndex = 0
            ComNumberSerialPort = -1
            GoTo NON_VISIBILE_BTN
        End If

        Dim trovato As Boolean = False
        For Each o As Object In ListaCOM_ASAP.Items
            ' Str puts a leading space before positive numbers (Str(3) is " 3"), which Trim
            ' removes to build "COM3".
            If o.ToString = "COM" & Trim(Str(real_val)) Then
                ListaCOM_ASAP.SelectedItem = o
                trovato = True
                Exit For
            End If
        Next

        If trovato = False Then
            ListaCOM_ASAP.SelectedIndex = 0
            ComNumberSerialPort = -1
            GoTo NON_VISIBILE_BTN
        End If


NON_VISIBILE_BTN:

        ' A value outside 0 to 5 checks no radio button here.
        Select Case BaudRateSerialPort
            Case 0
                BaudRateASAP_0.Checked = True
            Case 1
                BaudRateASAP_1.Checked = True
            Case 2
                BaudRateASAP_2.Checked = True
            Case 3
                BaudRateASAP_3.Checked = True
            Case 4
                BaudRateASAP_4.Checked = True
            Case 5
                BaudRateASAP_5.Checked = True
        End Select

        'abilito o disabilito cominciazioni seriali
        AbilitaDisabilitaSeriali(SerialPortsEnabled)

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Each radio button passes its own fixed index; this Enabled test repeats the one in the
    ''' called method.
    ''' </summary>
    Private Sub BaudRateASAP_0_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_0.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(0)
        End If
    End Sub

    Private Sub BaudRateASAP_1_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_1.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(1)
        End If
    End Sub

    Private Sub BaudRateASAP_2_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_2.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(2)
        End If
    End Sub

    Private Sub BaudRateASAP_3_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_3.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(3)
        End If
    End Sub

    Private Sub BaudRateASAP_4_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_4.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(4)
        End If
    End Sub

    Private Sub BaudRateASAP_5_CheckedChanged(sender As Object, e As EventArgs) Handles BaudRateASAP_5.CheckedChanged
        'cambio baudrate..
        If Me.Enabled = True Then
            Gestione_frmSetCom_CHANGE_BAUD_ASAP(5)
        End If
    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        Gestione_frmSetCom_EXIT()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Gestione_frmSetCom_CANCEL()
    End Sub

    Private Sub ListaCOM_ASAP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaCOM_ASAP.SelectedIndexChanged

        Dim parametro As String
        Dim valoreritornato As Integer
        Dim lunghezzastringa As Integer

        If Me.Enabled = True Then
            parametro = ""
            ' "@" is appended so the number after "COM" has a closing delimiter: "COM3" becomes
            ' "COM3@", yielding "3", stored as index 2.
            CalneZa.StringModule.EstrapolaStringaFraDelimitatori(1, ListaCOM_ASAP.SelectedItem.ToString + "@", "COM", "@", parametro, valoreritornato, lunghezzastringa, False)
            ' If parametro comes back empty, Val gives 0 and the stored index becomes -1, the
            ' value loading uses for the " -" entry.
            Dim temp_dato_int As Integer = CInt(Val(parametro))

            Gestione_frmSetCom_CHANGE_COM_ASAP(temp_dato_int - 1)
        End If

    End Sub

End Class
End Namespace
