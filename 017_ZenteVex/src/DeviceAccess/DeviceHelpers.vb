' Helpers that talk to a device through the first server node's communication object. Each
' function first asks that object for the start address of the device's static table, and a failed
' lookup counts as a communication failure. ValidateDeviceVersion then reads 32 bytes, rebuilds an
' eight-character table version, checks it against a checksum and has the user confirm it.
' ReadSoftwareName reads a name string. ImportSelectedDevice loads the device file chosen in a
' grid before doing the same lookup.
Namespace DeviceAccess
Module DeviceHelpers

    ''' <summary>
    ''' Returns True when the version block passes the checksum and then either matches the fixed
    ''' prefix and suffix or matches what the user types. Returns False on a failed lookup, a
    ''' checksum mismatch, an empty entry or a raised error flag.
    ''' </summary>
    Public Function ValidateDeviceVersion(ByVal Nome_Dispositivo As String,
                               ByVal indirizzo As ULong,
                               ByVal Indice_Mappa As Integer) As Boolean

        Dim VersioneTabella_Letta As String = ""
        Dim VersioneTabella_FW As String = ""

        ' The array has 33 slots (0 to 32), but only slots 0 to 31 are filled, four per successful
        ' read.
        Dim VersioneArray(32) As Int16
        Dim checksum_buffer_lungo_calcolato As Int16

        Dim Letto As Boolean

        Dim indirizzo_prova As ULong
        Dim CNT_x As Int16
        Dim CNT As Int16

        Dim VersioneArray_letti As Byte()
        Dim Dati_Elem As CalneZa.AddressS
        Dim Esito_Lettura As Boolean

        Dim ERR_tabella_diversa As Boolean

        VersioneArray_letti = New Byte() {}
        Dati_Elem = New CalneZa.AddressS()

        Letto = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, Nome_Dispositivo, False, True).IsOK

        If Not Letto Then
            PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(Nome_Dispositivo, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", False)
            Return False
        Else
            indirizzo_prova = indirizzo

            ' CNT_x is the next slot to fill and CNT counts consecutive failed reads. A success
            ' resets CNT, so only eleven failures in a row end the loop, and any slots not yet
            ' filled stay at zero.
            CNT_x = 0
            CNT = 0
            While CNT_x < 32
                ' A read counts as good only when the call returns 4. Bytes 1 to 4 of the returned
                ' array go into the next four slots and the address moves on by 4, so eight good
                ' reads cover all 32 bytes.
                If PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(JalriRia.MainFormController._isDeviceMode, Nome_Dispositivo, indirizzo_prova, 4,
                            VersioneArray_letti, Esito_Lettura) = 4 Then
                    CNT = 0
                    VersioneArray(CNT_x + 0) = VersioneArray_letti(1)
                    VersioneArray(CNT_x + 1) = VersioneArray_letti(2)
                    VersioneArray(CNT_x + 2) = VersioneArray_letti(3)
                    VersioneArray(CNT_x + 3) = VersioneArray_letti(4)
                    CNT_x = CNT_x + 4
                    indirizzo_prova = indirizzo_prova + 4
                Else
                    ' Waits half a second before retrying the same address.
                    CalneZa.TimeModule.msPause(500)
                    CNT = CNT + 1
                    If CNT > 10 Then
                        Exit While
                    End If
                End If
            End While

            'converte le versioni in stringa di testo
            VersioneTabella_Letta = Chr(VersioneArray(27) Xor VersioneArray(1))
            ' Each character is the XOR of two bytes at fixed positions, so the string is always
            ' eight characters long and uses sixteen of the 32 bytes.
            VersioneTabella_Letta += Chr(VersioneArray(4) Xor VersioneArray(26))
            VersioneTabella_Letta += Chr(VersioneArray(17) Xor VersioneArray(10))
            VersioneTabella_Letta += Chr(VersioneArray(23) Xor VersioneArray(31))
            VersioneTabella_Letta += Chr(VersioneArray(7) Xor VersioneArray(19))
            VersioneTabella_Letta += Chr(VersioneArray(30) Xor VersioneArray(3))
            VersioneTabella_Letta += Chr(VersioneArray(18) Xor VersioneArray(21))
            VersioneTabella_Letta += Chr(VersioneArray(15) Xor VersioneArray(16))

            ' calcola il checksum del buffer
            checksum_buffer_lungo_calcolato = VersioneArray(27) + VersioneArray(1) + VersioneArray(4) + VersioneArray(26) + VersioneArray(17) +
                                          VersioneArray(10) + VersioneArray(23) + VersioneArray(31) + VersioneArray(7) + VersioneArray(19) +
                                          VersioneArray(30) + VersioneArray(3) + VersioneArray(18) + VersioneArray(21) + VersioneArray(15) + VersioneArray(16)
            ' The checksum covers exactly the sixteen bytes used for the characters: keep the low
            ' byte of their sum, then invert it. For a sum of 300, 300 And 255 gives 44 and 44 Xor
            ' 255 gives 211. The sum is at most 16 × 255 = 4080, so Int16 does not overflow.
            checksum_buffer_lungo_calcolato = checksum_buffer_lungo_calcolato And 255
            checksum_buffer_lungo_calcolato = checksum_buffer_lungo_calcolato Xor 255

            ' Byte 13 holds the expected checksum. On a mismatch the user is told and nothing
            ' further is checked.
            If VersioneArray(13) <> checksum_buffer_lungo_calcolato Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile,
                    PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 82, Nothing)
                Return False
            Else
                'LEGGE NOME DELLA TABELLA
                If Microsoft.VisualBasic.Left(VersioneTabella_Letta, 4) = "SME1" And Microsoft.VisualBasic.Right(VersioneTabella_Letta, 4) = "P3WC" Then
                    'Il dato non viene letto in Modbus
                    Return True
                End If

                'confronta la versione di tabella letta con quelle dei FW:
                Do While VersioneTabella_FW <> VersioneTabella_Letta
                    ' Prompts for the table version and shows the map index in the prompt. The
                    ' loop repeats until the entry equals the string read from the device.
                    VersioneTabella_FW = Trim(CalneZa.MessageModule.MessageBoxHelper.ReadInputValue(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile,
                                MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, 3,
                                New String() {" (Map:" & Str(Indice_Mappa) & ")"},
                                "", "", ERR_tabella_diversa, True))

                    ' An empty entry or a raised error flag from the dialog abandons the check.
                    If VersioneTabella_FW = "" Or ERR_tabella_diversa = True Then
                        Return False
                    End If

                    ' Pads the entry to at least eight characters, keeps the first eight and
                    ' upper-cases them, so "ab" becomes "AB" plus six spaces before the
                    ' comparison.
                    VersioneTabella_FW = UCase(Microsoft.VisualBasic.Left(VersioneTabella_FW & Space(8), 8))
                Loop

                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the name read at the given address for the given map index. Returns an empty string
    ''' when either the static table lookup or the name read fails.
    ''' </summary>
    Public Function ReadSoftwareName(ByVal Nome_Dispositivo As String,
                                ByVal indirizzo As ULong,
                                ByVal Indice_Mappa As Integer) As String

        Dim Nome_Tabella As String
        Dim letto As Boolean

        letto = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, Nome_Dispositivo, False, True).IsOK

        If letto = True Then
            Nome_Tabella = ""
            letto = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadSWNAmeString(JalriRia.MainFormController._isDeviceMode, Nome_Dispositivo, indirizzo,
                                                       Indice_Mappa, Nome_Tabella)
            If letto = True Then
                Return Nome_Tabella
            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

    Public Function ImportSelectedDevice(ByVal Griglia_Dispositivi As DataGridView,
                                         Optional ByVal Mostra_Messaggio As Boolean = False) As Boolean

        Dim Risultato As Boolean = False
        ' At least one grid row must be selected, since SelectedRows(0) is read here. The cell
        ' value is used as a row index into the Devices table, not as a grid position.
        Dim Indice_Dispositivo As Integer = CInt(Griglia_Dispositivi.Rows(Griglia_Dispositivi.SelectedRows(0).Index).Cells("DeviceIndexColumn").Value)
        Dim Percorso_File As String
        Dim Nome_Dispositivo As String
        Dim Letto_XML As Boolean
        Dim Indirizzo_Tabella As CalneZa.AddressS
        Dim Dati_Dispositivo As DataSet
        Dim Multi_Dispositivo As Boolean

        ' Devices that have children are refused: the function returns False without reading any
        ' file or contacting the server.
        If CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Indice_Dispositivo)("ChildrenCount")) > 0 Then
            Risultato = False
        Else
            Percorso_File = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(Griglia_Dispositivi, Griglia_Dispositivi.SelectedRows(0).Index)
            Nome_Dispositivo = ""
            Indirizzo_Tabella = New CalneZa.AddressS()
            Indirizzo_Tabella.Initialize()
            Dati_Dispositivo = New DataSet()

            If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager,
                    PriteVia.StartupModule.DeviceAlterMode, Dati_Dispositivo, Percorso_File, Letto_XML, 0, False, False, 0, 0, True, Multi_Dispositivo, False, False) Then
                DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(Dati_Dispositivo, Multi_Dispositivo, Percorso_File, Nome_Dispositivo)
                ' The static table address is fetched only if both the XML read and the server
                ' connection succeed. Otherwise the freshly initialized address is the one tested
                ' below.
                If JalriRia.MainFormController.ConnectToServer(False) = MsgBoxResult.Ok Then
                    Indirizzo_Tabella = PriteVia.StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, Nome_Dispositivo, False, True)
                End If
            End If

            If Not Indirizzo_Tabella.IsOK Then
                ' Mostra_Messaggio is passed on to the communication message call, and the result
                ' is False.
                PriteVia.StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(Nome_Dispositivo, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.DefaultLanguageId, "", Mostra_Messaggio)
                Risultato = False
            Else
                Risultato = True
            End If

            ImportSelectedDevice = Risultato
        End If

    End Function

End Module
End Namespace
