' Reads, checks, rewrites and displays the two-byte checksum stored inside each editor's
' calibration table, and builds each editor window's title. Editors are picked by an integer index
' into AppState.CalibEditors and AppState.GridStates, and table bytes come from row tt of
' AppState.CalibrationData. LoadChecksumValues fills, through ByRef parameters, the calculated
' checksum and the stored one. WriteChecksum writes the calculated value only when those two
' differ, and ShowChecksumLabel shows the stored value. Byte order follows the device's LSBMSB
' flag in both the reading and the writing path.
Imports DevComponents.DotNetBar



Imports CalneZa.XMLFileData
Imports CalneZa

Imports AppContext
Imports AppConstants
Imports MessageModule
Imports MainApp.AppShell
Imports Localization


Namespace Calibration

    Partial Module CalibrationLoader


#Region " CARICA CHECKSUM "

        ''' <summary>
        ''' With no checksum descriptor, the label is emptied and both labels are hidden, so a table
        ''' without a checksum shows nothing. Otherwise the stored value is shown in hex and
        ''' decimal; for example, 4660 starts with "0x1234 (". The num_dec_bytein_mhex argument
        ''' plays no part here.
        ''' </summary>
        Public Sub ShowChecksumLabel(ByVal tt As Integer, ByVal m As OggettoDescrittoreClass, ByVal num_dec_bytein_mhex As Integer, ByVal dato_in_mhex As Integer)
            If m Is Nothing Then
                AppState.CalibEditors(tt).CHECKSUM_LABEL.Text = ""
                AppState.CalibEditors(tt).CHECKSUM_LABEL0.Visible = False
                AppState.CalibEditors(tt).CHECKSUM_LABEL.Visible = False
                Exit Sub
            End If


            Dim strvalmostrare As String

            ' Hex gives upper-case digits with no leading zeros, so 0x00AB is shown as "0xAB".
            strvalmostrare = "0x" & Hex(dato_in_mhex) & " (" & CalneZa.FORMATTA_VALORE(dato_in_mhex, "####0") & ")"
            AppState.CalibEditors(tt).CHECKSUM_LABEL.Text = strvalmostrare
            AppState.CalibEditors(tt).CHECKSUM_LABEL0.Visible = True
            AppState.CalibEditors(tt).CHECKSUM_LABEL.Visible = True

        End Sub
#End Region

#Region " CALCOLO CHECKSUM E CONFRONTO "
        ''' <summary>
        ''' The stored and calculated results are returned through the ByRef parameters for later
        ''' use by ShowChecksumLabel and WriteChecksum. m is replaced by the table's own checksum
        ''' descriptor, and a table without one returns early, leaving all ByRef values untouched.
        ''' </summary>
        Public Sub LoadChecksumValues(ByVal TabNumber As Integer, ByRef m As OggettoDescrittoreClass, ByRef num_dec_bytein_mhex As Integer, ByRef dato_in_mhex As Integer, Optional ByVal MostramsgdidiscordanzaCheckSum As Boolean = False)

            ' col= checksum calcolato
            '  dato_in_mhex = checksum dai metadati (calcolato Offline)

            m = GetTypeTenObject(TabNumber)
            If m Is Nothing Then Exit Sub

            ' Copies the whole table row, num_bytes_tabella bytes long, so both the stored-value
            ' read and the checksum calculation work on the same snapshot.
            Dim datoBufferMap(AppState.GridStates(TabNumber).Base.num_bytes_tabella - 1) As Byte
            For k = 0 To AppState.GridStates(TabNumber).Base.num_bytes_tabella - 1
                datoBufferMap(k) = AppState.CalibrationData(TabNumber, k)
            Next
            Dim In_datoBufferMap(m.lunghezza_in_bytes.QByte - 1) As Byte
            LeggiCheckSumBufferTabella(datoBufferMap, In_datoBufferMap, m.lunghezza_in_bytes.QByte, m.byte_inizio.QByte)

            ' When the device is not flagged LSBMSB, the stored bytes are reversed so that the
            ' first byte is always the low one before the value is combined.
            If Not AppState.CalibEditors(TabNumber).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(TabNumber).Base.Devicename).LSBMSB Then
                Array.Reverse(In_datoBufferMap)
            End If
            ' A stored value is produced only for a two-byte field, read little-endian: bytes
            ' {&H34, &H12} give &H34 + &H12 * 256 = 4660. For any other length, dato_in_mhex keeps
            ' the caller's value.
            If In_datoBufferMap.Length = 2 Then
                dato_in_mhex = In_datoBufferMap(0) + In_datoBufferMap(1) * 256
            End If
            Dim calculatedCheckSum(-1) As Byte, num_dec_bytein_mhex2 As Integer
            Dim CS As New CheckSumProvider.CheckSum
            ' The descriptor's SubType chooses the checksum algorithm, and the checksum field's
            ' offset is passed in as well. When the provider reports failure, neither ByRef result
            ' changes and no message is shown.
            If CS.CalculateCheckSum(CType(m.SubType, CheckSumProvider.CheckSum.CheckSumTypeId), datoBufferMap, m.byte_inizio.QByte, calculatedCheckSum, num_dec_bytein_mhex2) Then
                If calculatedCheckSum.Length = 2 Then
                    num_dec_bytein_mhex = calculatedCheckSum(0) + calculatedCheckSum(1) * 256
                End If

                If MostramsgdidiscordanzaCheckSum = True Then
                    ' The dialog is raised only when the caller asks for it. Its two arguments are
                    ' the calculated value followed by the stored one, formatted with Str, which
                    ' puts a leading space before a positive number.
                    If num_dec_bytein_mhex <> dato_in_mhex Then
                        Dim strz((2 - 1)) As String
                        strz(0) = Str(num_dec_bytein_mhex)
                        strz(1) = Str(dato_in_mhex)
                        Dim ris As MsgBoxResult
                        ris = MessageBoxHelper.PerformCustomDialog(MainWindowHolder.frmMDI, VectorDisplayHost.ChecksumMismatchTitle, _
                                                  VectorDisplayHost.ChecksumMismatchMessage, _
                                      AppState.DialogIcon, MsgBoxStyle.OkOnly, 48 + 32 + 16, strz)
                    End If

                End If
            Else
                'checksum not validated
            End If
        End Sub
#End Region

#Region " SCRIVI CHECKSUM AL VERIFICATO"
        ''' <summary>
        ''' Recalculates the checksum from the current table bytes and writes it into the table, but
        ''' only when the caller's calculated and stored values differ. Those values are expected to
        ''' come from LoadChecksumValues. Any m passed in is ignored and reloaded from the table.
        ''' </summary>
        Public Sub WriteChecksum(ByVal tt As Integer, ByVal m As OggettoDescrittoreClass, ByVal num_dec_bytein_mhex As Integer, ByRef dato_in_mhex As Integer)
            ' col= checksum calcolato
            m = GetTypeTenObject(tt)
            If m Is Nothing Then Exit Sub
            If num_dec_bytein_mhex = dato_in_mhex Then Exit Sub

            Dim datoBufferMap(AppState.GridStates(tt).Base.num_bytes_tabella - 1) As Byte
            For k = 0 To AppState.GridStates(tt).Base.num_bytes_tabella - 1
                datoBufferMap(k) = AppState.CalibrationData(tt, k)
            Next
            Dim calculatedCheckSum(-1) As Byte, num_dec_bytein_mhex2 As Integer
            Dim CS As New CheckSumProvider.CheckSum
            ' Only the first two bytes of the result are written, at the descriptor's start
            ' offset. They are first reversed for devices not flagged LSBMSB, which is the same
            ' order LoadChecksumValues undoes when reading.
            If CS.CalculateCheckSum(CType(m.SubType, CheckSumProvider.CheckSum.CheckSumTypeId), datoBufferMap, m.byte_inizio.QByte, calculatedCheckSum, num_dec_bytein_mhex2) Then
                Dim checksumCalculated As Integer = calculatedCheckSum(0) + calculatedCheckSum(1) * 256
                If Not AppState.CalibEditors(tt).servernodeslist(0).ECTCommObj.DevIDVAR(AppState.GridStates(tt).Base.Devicename).LSBMSB Then
                    Array.Reverse(calculatedCheckSum)
                End If
                WriteTableBytes(tt, m.byte_inizio.QByte, calculatedCheckSum, 2, True, AppState.GridStates(tt).Base.DD_PageSize)

                ' Sets the caller's stored value to the calculated one, so that a later comparison
                ' or label refresh sees them as matching without reading the table again.
                dato_in_mhex = num_dec_bytein_mhex

            Else
                'checksum not validated
            End If
        End Sub
#End Region

#Region " AGGIORNA TITOLO SCHEDA "
        ''' <summary>
        ''' Sets nothing until the editor form has loaded. For a NORMAL table, the title comes from
        ''' a localized string chosen by the requested calibration type; otherwise it comes from the
        ''' file name or a menu caption. Any unlisted calibration type leaves the current title
        ''' unchanged.
        ''' </summary>
        Public Sub UpdateWindowTitle(ByVal tt As Integer)
            If AppState.GridStates(tt).FormLoaded Then
                If AppState.GridStates(tt).CalibrazioneCaricata Then
                    If AppState.GridStates(tt).Base.TabelType = Constants.MapSubTypes.NORMAL Then
                        Select Case AppState.GridStates(tt).requested_Calibration_Type
                            Case GlobalDefinedCalibrationTypes.MAIN
                                ' The selected table number is appended through Str, so table 3
                                ' shows as the prefix followed by " 3".
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & Str(AppState.GridStates(tt).tabella_selezionata)
                            Case GlobalDefinedCalibrationTypes.SETUP
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & Str(AppState.GridStates(tt).tabella_selezionata)
                            Case GlobalDefinedCalibrationTypes.LEARN
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & Str(AppState.GridStates(tt).tabella_selezionata)
                            Case Else
                        End Select
                    Else
                        AppState.CalibEditors(tt).Text = GetFileWithoutExt(AppState.GridStates(tt).file_tabella)
                    End If

                Else
                    ' No calibration is loaded yet, so a NORMAL table gets "-" in place of a table
                    ' number.
                    If AppState.GridStates(tt).Base.TabelType = Constants.MapSubTypes.NORMAL Then
                        Select Case AppState.GridStates(tt).requested_Calibration_Type
                            Case GlobalDefinedCalibrationTypes.MAIN
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & "-"
                            Case GlobalDefinedCalibrationTypes.SETUP
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & "-"
                            Case GlobalDefinedCalibrationTypes.LEARN
                                AppState.CalibEditors(tt).Text = LocalizationService.GetLocalizedText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & "-"
                            Case Else
                        End Select
                    Else
                        Select Case AppState.GridStates(tt).default_Calibration_Type
                            Case GlobalDefinedCalibrationTypes.MAIN
                                ' Non-NORMAL tables with nothing loaded use the caption of the
                                ' matching new-map menu item. The "&" access-key marker is removed
                                ' so that it does not show in the title.
                                AppState.CalibEditors(tt).Text = MainWindowHolder.frmMDI.Newmapenginemenu2.Text.Replace("&", "")
                            Case GlobalDefinedCalibrationTypes.LEARN
                                AppState.CalibEditors(tt).Text = MainWindowHolder.frmMDI.newmaplearnmenu2.Text.Replace("&", "")
                            Case GlobalDefinedCalibrationTypes.SETUP
                                AppState.CalibEditors(tt).Text = MainWindowHolder.frmMDI.newmapsetupmenu2.Text.Replace("&", "")
                            Case Else
                        End Select
                    End If

                End If
            End If
        End Sub
#End Region

#Region " APPEND LINE "
        ''' <summary>
        ''' Appends the whole content of pString, then a CR/LF pair. pSb is only appended to, never
        ''' replaced, so passing it ByRef has no effect on the caller's reference.
        ''' </summary>
        Public Sub AppendLine(ByRef pSb As Text.StringBuilder, ByVal pString As Text.StringBuilder)
            pSb.Append(pString)
            pSb.Append(vbCrLf)
        End Sub
#End Region


    End Module


End Namespace
