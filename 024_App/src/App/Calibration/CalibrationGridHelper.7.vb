' Calibration-editor helpers that read, verify, display and rewrite the checksum stored in a
' calibration table, refresh the editor window title, and pad or join text. LoadAndVerifyChecksum
' finds the checksum descriptor and fills the calculated and stored values through its ByRef
' arguments. ShowChecksumLabels and WriteChecksumPage then take that descriptor and those values.
' WriteChecksumPage writes a new checksum only when the two values differ, and then sets the
' stored value equal to the calculated one. Every routine is indexed by d into
' CalibrationGlobals.Calibrations and CalibrationMenus, so d must be a valid editor slot.
Imports TalvaLor
Imports CalneZa
Imports GallaNor.Letti
Imports ECTCheckSumProvider
Imports AppState
Imports Localization
Imports MessageDisplay
Imports CalibrationEditor

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Right-aligns the decimal text of a byte with spaces, e.g. 7 with totchar 3 gives "  7". A
    ''' value that is already wider than totchar comes back unchanged, not cut short.
    ''' </summary>
    Public Function PadByte(ByVal value As Byte, ByVal totchar As Integer) As String
        Return value.ToString.PadLeft(totchar, Chr(32))
    End Function

	''' <summary>
	''' Only the value read from the table is shown; with no checksum descriptor both labels are
	''' hidden and the text is cleared.
	''' </summary>
	Public Sub ShowChecksumLabels(ByVal d As Integer, ByVal t_kp_dato As CalneZa.OggettoDescrittoreClass, ByVal check_sum_val_calc As Int32, ByVal check_sum_val_read As Int32)
        If t_kp_dato Is Nothing Then
            CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL.Text = ""
			CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL0.Visible = False
			CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL.Visible = False
			Exit Sub
		End If
        ' The stored value is shown in hex and then in decimal with the "####0" pattern, e.g. 4660
        ' appears as 0x1234 followed by its decimal form in brackets.
        Dim str As String = "0x" & Hex(check_sum_val_read) & " (" & FORMATTA_VALORE(check_sum_val_read, "####0") & ")"
        CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL.Text = str
		CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL0.Visible = True
		CalibrationGlobals.CalibrationMenus(d).CHECKSUM_LABEL.Visible = True
	End Sub


	''' <summary>
	''' Fills t_kp_dato, check_sum_val_calc and check_sum_val_read for the caller. When no
	''' descriptor is found, nothing else is touched and both values keep what the caller passed in.
	''' </summary>
	Public Sub LoadAndVerifyChecksum(ByVal d As Integer, ByRef t_kp_dato As CalneZa.OggettoDescrittoreClass, ByRef check_sum_val_calc As Int32, ByRef check_sum_val_read As Int32, Optional ByVal checksum_error_msgbox As Boolean = False)
		'qui dovrebbe stare t_out

		t_kp_dato = FindType10Object(d)

		If Not t_kp_dato Is Nothing Then

            ' Works on a copy of the first num_bytes_tabella bytes of the table, so the checksum
            ' reading and calculation leave the live table unchanged.
            Dim checksum_area() As Byte = New Byte(CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.num_bytes_tabella - 1) {}
            For icc As Integer = 0 To CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.num_bytes_tabella - 1
                checksum_area(icc) = CalibrationGlobals.Calibrations(d).Tabella_array_0based(icc)
            Next
            Dim t_out_activePAGE_CHECKSUM() As Byte = New Byte(t_kp_dato.lunghezza_in_bytes.QByte - 1) {}
			'leggo attualmente in mula checksum errato (solo lettura)

            ECTCalibrationMethods.LeggiCheckSumBufferTabella(checksum_area, t_out_activePAGE_CHECKSUM, t_kp_dato.lunghezza_in_bytes.QByte, t_kp_dato.byte_inizio.QByte)

            ' When the device's LSBMSB flag is false, the bytes are reversed so that index 0 holds
            ' the low byte before the value is assembled.
            If Not (CalibrationGlobals.Calibrations(d).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.Devicename).LSBMSB) Then
                System.Array.Reverse(t_out_activePAGE_CHECKSUM)
            End If

            If Not (t_out_activePAGE_CHECKSUM.Length <> 2) Then
				' Little-endian combination: bytes {&H34, &H12} give &H34 + &H12*256 = 4660. Any
				' length other than two bytes leaves check_sum_val_read unchanged.
				check_sum_val_read = t_out_activePAGE_CHECKSUM(0) + t_out_activePAGE_CHECKSUM(1) * 256
			End If

			Dim t_checksum_out() As Byte = New Byte(-1) {}

            Dim t_check_sum_prov As New ECTCheckSumProvider.CheckSum


            ' The checksum kind comes from the descriptor's SubType, and the calculation runs over
            ' the copied table starting at byte_inizio. If it returns False, no comparison or
            ' message follows.
            If (t_check_sum_prov.CalculateCheckSum(t_kp_dato.SubType, checksum_area, t_kp_dato.byte_inizio.QByte, t_checksum_out, check_sum_val_calc)) Then

				' A two-byte result replaces the calculated value using the same low-byte-first
				' rule as the stored value.
				If Not (t_checksum_out.Length <> 2) Then
					' e prende solo il primo
					check_sum_val_calc = t_checksum_out(0) + t_checksum_out(1) * 256
				End If

				'giu 16 2020 v 1.2.400    se ho cceccato err msg
				If checksum_error_msgbox And check_sum_val_calc <> check_sum_val_read Then


					'Utile x capire che checksum è stato calcolato
					Dim msg() As String = {Str(check_sum_val_calc), Str(check_sum_val_read)}

                    ' Message 96 gets the calculated and stored values, in that order, as its
                    ' arguments. Only OK is offered, and the result does not change what the
                    ' routine does.
                    Dim msg_result As MsgBoxResult = MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.OkOnly, 96, msg)

				End If

			End If

		End If

	End Sub

	''' <summary>
	''' Does nothing when there is no descriptor or when the calculated and stored values already
	''' match, so calling it after a verify that found no error writes nothing.
	''' </summary>
	Public Sub WriteChecksumPage(ByVal d As Integer, ByVal t_kp_dato As CalneZa.OggettoDescrittoreClass, ByVal check_sum_val_calc As Int32, ByRef check_sum_val_read As Int32)
		'qui dovrebbe stare t_in
		'solo online ok
		'se la CONFERMA ALLA FINE è positiva scrive in mula il checksum corretto



		If t_kp_dato Is Nothing Then		 'non ha kp correlata-> non invalida il tool
        ElseIf check_sum_val_calc <> check_sum_val_read Then

            ' A fresh copy of the table is taken here so the checksum is recalculated from the
            ' current bytes, not from the values passed in.
            Dim checksum_area() As Byte = New Byte(CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.num_bytes_tabella - 1) {}
            For icc As Integer = 0 To CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.num_bytes_tabella - 1
                checksum_area(icc) = CalibrationGlobals.Calibrations(d).Tabella_array_0based(icc)
            Next

            Dim t_check_sum_prov As New ECTCheckSumProvider.CheckSum
            Dim t_checksum_out() As Byte = New Byte(-1) {}


			If (t_check_sum_prov.CalculateCheckSum(t_kp_dato.SubType, checksum_area, t_kp_dato.byte_inizio.QByte, t_checksum_out, check_sum_val_calc)) Then

                Dim check_sum_val_calc0 As Integer = t_checksum_out(0) + t_checksum_out(1) * 256

                ' The new checksum bytes are put into the device's byte order before writing,
                ' mirroring the reversal applied when reading.
                If Not (CalibrationGlobals.Calibrations(d).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.Devicename).LSBMSB) Then
                    System.Array.Reverse(t_checksum_out)
                End If

                Dim make_check_sum_ok = True

                ' Only the first two bytes of the calculated output are written, as a 2-byte
                ' buffer placed at the descriptor's start offset.
                Dim quickbyearray(1) As Byte
                quickbyearray(0) = t_checksum_out(0)
                quickbyearray(1) = t_checksum_out(1)

                ' The write goes through ModificaBytesLocali with the descriptor length and the
                ' table page size. If it fails, the routine returns early and check_sum_val_read
                ' is left unchanged.
                If Not ModificaBytesLocali(d, t_kp_dato.byte_inizio.QByte, quickbyearray, t_kp_dato.lunghezza_in_bytes.QByte, make_check_sum_ok, CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.DD_PageSize) Then
                    Exit Sub
                End If

                ' After a successful write, the stored value is recorded as the calculated one, so
                ' later comparisons treat the table as consistent.
                check_sum_val_read = check_sum_val_calc

			Else
				'non succede
			End If

		End If

	End Sub


#Region "label1 form1"
	''' <summary>
	''' Titles are set only once the editor form is loaded. A calibration type not listed in a
	''' Select Case leaves the current title unchanged.
	''' </summary>
	Public Sub RefreshWindowTitle(ByVal d As Integer)

		If CalibrationGlobals.Calibrations(d).FormLoaded Then


			If CalibrationGlobals.Calibrations(d).CalibrazioneCaricata Then

                ' For a loaded ECU page, the title is the localized online title for the requested
                ' type followed by the selected table number. A loaded file table uses the file
                ' name without its extension.
                If CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.TabelType = TalvaLor.apriCalibrazioneStartStop.TipoTabella.PaginaECU Then

                    Select Case CalibrationGlobals.Calibrations(d).Requested_Calibration_Type
                        Case apriCalibrazioneStartStop.TipoCalibrazione.StandardCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & Str(CalibrationGlobals.Calibrations(d).tabella_selezionata)
                        Case apriCalibrazioneStartStop.TipoCalibrazione.SetupCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & Str(CalibrationGlobals.Calibrations(d).tabella_selezionata)
                        Case apriCalibrazioneStartStop.TipoCalibrazione.TorqueMonitorCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & Str(CalibrationGlobals.Calibrations(d).tabella_selezionata)
                    End Select

                Else
                    CalibrationGlobals.CalibrationMenus(d).Text = GetFileWithoutExt(CalibrationGlobals.Calibrations(d).file_tabella)
                End If

            Else

                ' When no calibration is loaded, an ECU page shows the online title with "-" in
                ' place of the table number.
                If CalibrationGlobals.Calibrations(d).BasicCalibrationInfo.TabelType = TalvaLor.apriCalibrazioneStartStop.TipoTabella.PaginaECU Then
                    Select Case CalibrationGlobals.Calibrations(d).Requested_Calibration_Type
                        Case apriCalibrazioneStartStop.TipoCalibrazione.StandardCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & "-"
                        Case apriCalibrazioneStartStop.TipoCalibrazione.SetupCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & "-"
                        Case apriCalibrazioneStartStop.TipoCalibrazione.TorqueMonitorCal
                            CalibrationGlobals.CalibrationMenus(d).Text = LanguageStrings.GetLocalizedString("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & "-"
                    End Select

                Else

                    ' A file table with nothing loaded takes its title from the matching new-map
                    ' menu entry, with "&" removed so the menu's accelerator marker does not
                    ' appear in the title.
                    Select Case CalibrationGlobals.Calibrations(d).default_Calibration_Type
                        Case apriCalibrazioneStartStop.TipoCalibrazione.StandardCal
                            CalibrationGlobals.CalibrationMenus(d).Text = My.Forms.MainWindow.Newmapenginemenu2.Text.Replace("&", "")
                        Case apriCalibrazioneStartStop.TipoCalibrazione.TorqueMonitorCal
                            CalibrationGlobals.CalibrationMenus(d).Text = My.Forms.MainWindow.newmaplearnmenu2.Text.Replace("&", "")
                        Case apriCalibrazioneStartStop.TipoCalibrazione.SetupCal
                            CalibrationGlobals.CalibrationMenus(d).Text = My.Forms.MainWindow.newmapsetupmenu2.Text.Replace("&", "")
                    End Select
                End If

            End If


		End If


	End Sub


#End Region

    ''' <summary>
    ''' Appends the contents of tosay to sb and then a CR/LF pair, so repeated calls build one line
    ''' per call.
    ''' </summary>
    Public Sub AppendLine(ByRef sb As System.Text.StringBuilder, ByVal tosay As System.Text.StringBuilder)
        sb.Append(tosay)
        sb.Append(vbCrLf)
    End Sub


End Module
End Namespace
