' Prompts for a new value for one calibration object, encodes it for the object's type and writes
' the bytes into the calibration table through SendChangedByte. Each type has its own encoding:
' pairs of 16-bit words computed from chart bounds, words offset by or scaled against a partner
' limit, space-padded text, bit fields merged into the stored bytes, and Single or integer values
' in the device's byte order. After a successful write the code recomputes limits with
' Calcola_limite, refreshes the grid cells and linked objects, and reruns the reference
' comparison. A failed write calls ConfirmResetDeviceTable and empties the pending change buffer.
' A True flag from a prompt ends the call with nothing written. When a value was written while
' online and the table type is 1, a closing message covers the object's whole byte range.
Imports CalneZa
Imports AppState.CalibrationGlobals
Imports AppState2
Imports Calibration.Comparison
Imports Calibration.Utilities

Namespace App.Calibration
Partial Module CalibrationGridHelper
    ''' <summary>
    ''' In every branch an InputMode of "cdesc" exits at once, so that mode writes nothing.
    ''' OFF_TAB_VALUES and strNewValue go to every prompt. When OFF_TAB_VALUES is set, an
    ''' out-of-range result ends the call silently instead of showing a message and asking again.
    ''' blnJoystickTestingPath keeps the writes, the limit recalculation and the linked-object
    ''' update, but skips grid refresh and reference comparison.
    ''' </summary>
    Public Sub WriteObjectValue(ByVal FileIndex As Integer, ByVal var_Index As Integer, ByVal ThisNode As DevComponents.AdvTree.Node, ByVal InputMode As String, Optional ByVal OFF_TAB_VALUES As Boolean = False, _
                Optional ByVal strNewValue As String = "", Optional ByVal blnJoystickTestingPath As Boolean = False)
        ' Set only at the end of a branch whose writes all succeeded. It gates the closing
        ' SendCalibrationMessage, so any early Exit Sub also skips that message.
        Dim valore_modificato As Boolean = False
        Dim temp_HEX_string As String = ""
        Dim oName As String = ""
        Dim indice_var_nel_file As Integer
        Dim passo_readall As Integer
        Dim valore_scelto_convertito As Boolean
        Dim app_short As Short
        Dim int_index_lim_app As Integer
        Dim Obj1 As OggettoDescrittoreClass
        Dim Obj2 As OggettoDescrittoreClass
        Dim local_INF As Double
        Dim local_SUP As Double
        Dim valore_netto As Double
        Dim valore_scalato As Double
        Dim local_scale_factor_y_2 As Double
        Dim temp As Double
        Dim temp_num As Double
        Dim parte_alta As Double
        Dim parte_bassa As Double
        Dim appoggio_int As Integer
        Dim num_new_value As UInt32
        Dim valore_bin As Byte
        Dim app_Byte2 As Byte
        Dim app_Byte As Byte
        Dim valore_scelto As Double
        Dim cdesccca As String = ""
        Dim local_scale_factor_x_X1 As Double
        ' Starts with two elements, which is enough for every 16-bit word below. The text case
        ' enlarges it and the multibyte var_float case replaces it with BitConverter output, so
        ' its length depends on the branch taken.
        Dim byte_array(1) As Byte
        Dim index_punti_grafico As Integer
        Dim ImmediateModify As Boolean
        Dim lun_byte_to_write As Integer
        Dim autoscala As Boolean
        Dim byte_Word1_defined_pre_round As Byte
        Dim byte_Word2_defined_pre_round As Byte
        Dim cicl_bit As Byte
        Dim primoBit As Byte
        Dim ultimoBit As Byte
        Dim temp_value As Byte
        Dim posizione_bit As Byte
        Dim byte_Word1_defined As Byte
        Dim valore_convertito As Single
        Dim valore_long As Long
        ' Both flags stay True for the whole call. autoscala goes to every read and limit
        ' calculation, and ImmediateModify goes to every SendChangedByte.
        autoscala = True
        ImmediateModify = True

        indice_var_nel_file = FileIndex
        ' In the var_float_not_txtlist case a value of -1 turns off the reference comparison. The
        ' other cases compare without testing it.
        passo_readall = Calibrations(indice_var_nel_file).finestra_confronto

        ' Every member below that starts with a dot, such as .tipo, .riga and .byte_inizio, refers
        ' to the object being edited, which the With block holds for the whole Select.
        With Calibrations(FileIndex).OGGETTI_ARRAY(var_Index)

            ' A type without a matching Case leaves valore_modificato False, so nothing is written
            ' and no message is sent.
            Select Case .tipo
                Case eTipoOggetto.var_float_not_txtlist
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        ' The current chart bounds are loaded before the loop. local_INF is the
                        ' value handed to the prompt for editing, and both bounds then feed the
                        ' formula inside the loop.
                        local_INF = Calibrations(FileIndex).limiticalcolati(e_limit.minOfChart)
                        local_SUP = Calibrations(FileIndex).limiticalcolati(e_limit.MaxOfChart)
                        ' The prompt repeats while temp lies outside 0..65535 or temp_num is
                        ' negative. With OFF_TAB_VALUES the
                        ' method exits instead, and otherwise a message is shown before the next
                        ' prompt. A True flag from the prompt ends the method before anything is
                        ' written.
                        Do
                            PromptForDoubleValue(CalibrationMenus(FileIndex), local_INF, "", .DescrizioneOggetto(LanguageId + 1), _
                                           Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                           .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                           valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                            If valore_scelto_convertito Then Exit Sub

                            Obj1 = Calibrations(FileIndex).OGGETTI_ARRAY(Calibrations(FileIndex).IndiceOggettoLim(e_limit.minOfChart))
                            Obj2 = Calibrations(FileIndex).OGGETTI_ARRAY(Calibrations(FileIndex).IndiceOggettoLim(e_limit.MaxOfChart))

                            local_scale_factor_y_2 = .riga(4).ZN2 'fattore correttivo delle ordinate (tipicamente 1000)
                            ' A ZN2 of zero is replaced by 1 so it cannot make the divisor in the
                            ' next formula zero.
                            If local_scale_factor_y_2 = 0 Then local_scale_factor_y_2 = 1
                            ' The x factor is 2 raised to ZN1 of the max-of-chart object, not of
                            ' the edited object. For example, ZN1 = 3 gives 8.
                            local_scale_factor_x_X1 = 2 ^ Obj2.riga(4).ZN1
                            ' temp is a fixed constant divided by the x factor, the bound span and
                            ' the y factor, and temp_num scales temp by the lower bound. With both
                            ' factors at 1, INF = 1500 and SUP = 61500, temp = 3840000000 / 60000
                            ' = 64000 and temp_num = 64000 * 1500 / 15000000 = 6.4. Equal bounds
                            ' make the divisor zero, and Double division then gives an infinity
                            ' that fails the range test.
                            temp = 3840000000.0# / (local_scale_factor_x_X1 * (local_SUP - local_INF) * local_scale_factor_y_2)
                            temp_num = temp * local_scale_factor_x_X1 * local_INF * local_scale_factor_y_2 / 15000000.0#
                            If temp < 0 Or temp > 65535 Or temp_num < 0 Then
                                If OFF_TAB_VALUES Then
                                    Exit Sub
                                Else
                                    MsgBox("Configuration params of variable " + .riga(2).VarName + " are wrong")
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                        ' This splits temp into a high byte and a low byte, and any fraction is
                        ' rounded by CByte. For example, 4800 gives 18 and 192, because 18 * 256 =
                        ' 4608. The split needs temp to lie in 0..65535, and both bounds are
                        ' tested in the loop.
                        app_Byte = CByte(Int(temp / 256))
                        app_Byte2 = CByte(temp - app_Byte * 256)

                        ' With LSBMSB False the high byte goes first, at the lower address, and
                        ' with True the pair is swapped. The same rule is repeated for every
                        ' two-byte word in this method. For temp = 64000 the bytes are 250 then 0,
                        ' or 0 then 250.
                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            ' When SendChangedByte returns False, the device table reset is called
                            ' for the device and StepChangedBufferInfo is emptied. The method then
                            ' leaves before any limit, grid or message update.
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        ' The second word holds temp_num and goes two bytes past the object's
                        ' start. With temp_num = 6.4, Int(6.4 / 256) is 0 and CByte rounds 6.4 to
                        ' 6, so the word is 0 and 6.
                        app_Byte = CByte(Int(temp_num / 256))
                        app_Byte2 = CByte(temp_num - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            ' The address is widened with CInt before being passed on. The same
                            ' offset of 2 marks the second word in every two-word case below.
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        'SECONDA PARTE ----------------------------------------------------------

                        local_scale_factor_y_2 = .riga(4).ZN2 'fattore correttivo delle ordinate (tipicamente 1000)
                        ' The y factor is read and guarded again, and the x factor is now taken
                        ' from the edited object's own ZN1.
                        If local_scale_factor_y_2 = 0 Then local_scale_factor_y_2 = 1
                        local_scale_factor_x_X1 = 2 ^ .riga(4).ZN1

                        ' Calcola_limite recomputes limiticalcolati from the table bytes that were
                        ' just changed. The edited object's cell is then refreshed from the entry
                        ' stored under its own type, formatted with row 2's Format.
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        'aggiorno il valore dell'oggetto limite superiore della tabella 
                        'al nuovo valore
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(e_limit.MaxOfChart), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        ' The max-of-chart object is recomputed as well, so that its grid cell
                        ' shows the limit calculated after this write.
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(e_limit.MaxOfChart)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(e_limit.MaxOfChart), .riga(2).Format), Nothing)
                        ' UpdateLinkedObjects is called with an empty name here, and its Boolean
                        ' result is not used in this case.
                        UpdateLinkedObjects(FileIndex, "")

                        If blnJoystickTestingPath = False Then
                            ' The comparison runs only when the grid path is active and
                            ' passo_readall is not -1.
                            If passo_readall > -1 Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        End If
                        valore_modificato = True

                    End If

                Case eTipoOggetto.var_float_N_1_non_visibile
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        local_INF = Calibrations(FileIndex).limiticalcolati(e_limit.minOfChart)
                        local_SUP = Calibrations(FileIndex).limiticalcolati(e_limit.MaxOfChart)
                        Do
                            ' Here local_SUP is the value handed to the prompt for editing.
                            PromptForDoubleValue(CalibrationMenus(FileIndex), local_SUP, "", .DescrizioneOggetto(LanguageId + 1), _
                                           Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                           .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                           valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                            If valore_scelto_convertito Then Exit Sub

                            Obj2 = Calibrations(FileIndex).OGGETTI_ARRAY(Calibrations(FileIndex).IndiceOggettoLim(e_limit.MaxOfChart))
                            Obj1 = Calibrations(FileIndex).OGGETTI_ARRAY(Calibrations(FileIndex).IndiceOggettoLim(e_limit.minOfChart))

                            local_scale_factor_y_2 = .riga(4).ZN2 'fattore correttivo delle ordinate (tipicamente 1000)
                            If local_scale_factor_y_2 = 0 Then local_scale_factor_y_2 = 1
                            ' Unlike the previous case, the x factor inside the loop uses the
                            ' edited object's own ZN1.
                            local_scale_factor_x_X1 = 2 ^ .riga(4).ZN1
                            ' The formula is the same as in the previous case. With factors of 1,
                            ' INF = 1500 and SUP = 61500, it again gives temp = 64000 and temp_num
                            ' = 6.4.
                            temp = 3840000000.0# / (local_scale_factor_x_X1 * (local_SUP - local_INF) * local_scale_factor_y_2)
                            temp_num = temp * local_scale_factor_x_X1 * local_INF * local_scale_factor_y_2 / 15000000.0#
                            ' The retry condition in this case is temp above 65535. With
                            ' OFF_TAB_VALUES the method exits instead of asking again.
                            If temp > 65535 Then
                                If OFF_TAB_VALUES Then
                                    Exit Sub
                                Else
                                    MsgBox("Configuration params of variable " + .riga(2).VarName + " are wrong")
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                        ' The high part passes through a Short before the Byte conversion. For
                        ' temp = 64000 both steps give 250, and the low byte is 64000 - 250 * 256
                        ' = 0.
                        app_short = CShort(Int(temp / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(temp - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        ' The second word, built from temp_num, is written two bytes past the
                        ' object's start, using the same byte-order rule as the first word.
                        app_Byte = CByte(Int(temp_num / 256))
                        app_Byte2 = CByte(temp_num - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        'SECONDA PARTE ----------------------------------------------------------

                        local_scale_factor_y_2 = .riga(4).ZN2 'fattore correttivo delle ordinate (tipicamente 1000)
                        If local_scale_factor_y_2 = 0 Then local_scale_factor_y_2 = 1

                        ' The edited object's limit is recomputed first, and then the min-of-chart
                        ' object's limit, so both cells reflect the new bytes.
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(e_limit.minOfChart), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(e_limit.minOfChart)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(e_limit.minOfChart), .riga(2).Format), Nothing)

                        UpdateLinkedObjects(FileIndex, "")
                        ' In this case the reference comparison runs whenever the grid path is
                        ' active, without testing passo_readall.
                        If blnJoystickTestingPath = False Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        valore_modificato = True
                    End If

                Case eTipoOggetto.var_bordo_sup_non_visibile
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        ' The prompt starts from the computed upper edge limit. A result above
                        ' 65535 asks again without a message, or ends the call when OFF_TAB_VALUES
                        ' is set.
                        valore_scelto = Calibrations(FileIndex).limiticalcolati(e_limit.limite_bordo_sup_cura_pz)
                        Do
                            PromptForDoubleValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                           Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                           .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                           valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                            If valore_scelto_convertito Then Exit Sub
                            If valore_scelto > 65535 Then
                                If OFF_TAB_VALUES Then Exit Sub
                            Else
                                Exit Do
                            End If
                        Loop
                        ' The value is split into a high byte and a low byte, and each byte is
                        ' then stored as its own 16-bit word. For 4800 this gives parte_alta = 18
                        ' and parte_bassa = 192, so the word at the start holds 0 and 18, and the
                        ' word two bytes higher holds 0 and 192, in LSBMSB False order.
                        app_short = CShort(Int(valore_scelto / 256))
                        parte_alta = app_short
                        parte_bassa = valore_scelto - parte_alta * 256
                        ' For values from 0 to 65535, parte_alta is at most 255, so this second
                        ' split always gives app_Byte = 0 and app_Byte2 = parte_alta.
                        app_short = CShort(Int(parte_alta / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(parte_alta - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        ' The low byte is split the same way, again giving a zero high byte. Its
                        ' word goes two bytes past the object's start.
                        app_short = CShort(Int(parte_bassa / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(parte_bassa - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        ' The limit is recomputed from the two words just written, and the grid
                        ' shows the entry stored under this object's type.
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        ' The lower edge object shares this recalculation, so its limit and cell
                        ' are refreshed after the upper edge is written.
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(e_limit.limite_bordo_inf_cura_pz), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(e_limit.limite_bordo_inf_cura_pz)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(e_limit.limite_bordo_inf_cura_pz), .riga(2).Format), Nothing)

                        UpdateLinkedObjects(FileIndex, "")
                        If blnJoystickTestingPath = False Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        valore_modificato = True
                    End If

                Case eTipoOggetto.var_bordo_inf_non_visibile
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        ' The prompt starts from the computed lower edge limit. Values above 65535
                        ' are handled as in the upper edge case.
                        valore_scelto = Calibrations(FileIndex).limiticalcolati(e_limit.limite_bordo_inf_cura_pz)
                        Do
                            PromptForDoubleValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                           Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                           .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                           valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                            If valore_scelto_convertito Then Exit Sub
                            If valore_scelto > 65535 Then
                                If OFF_TAB_VALUES Then Exit Sub
                            Else
                                Exit Do
                            End If
                        Loop
                        ' Only one word is written, two bytes past the object's start, and it
                        ' holds the whole value. For example, 4800 becomes the bytes 18 and 192 in
                        ' LSBMSB False order. The word at the start address is left untouched.
                        parte_bassa = valore_scelto
                        app_short = CShort(Int(parte_bassa / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(parte_bassa - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        ' The upper edge object is recomputed and redrawn so that its cell
                        ' reflects the word just written.
                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(e_limit.limite_bordo_sup_cura_pz), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(e_limit.limite_bordo_sup_cura_pz)
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(e_limit.limite_bordo_sup_cura_pz), .riga(2).Format), Nothing)

                        UpdateLinkedObjects(FileIndex, "")
                        If blnJoystickTestingPath = False Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        valore_modificato = True
                    End If

                Case eTipoOggetto.var_float_N_2_not_txtlist To eTipoOggetto.var_float_N_8_not_txtlist
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        ' On each retry the outer loop reloads the starting value from
                        ' limiticalcolati, so a rejected entry is not offered again. The inner
                        ' loop asks again silently until the value is at most 65535.
                        Do
                            valore_scelto = Calibrations(FileIndex).limiticalcolati(.tipo)
                            Do
                                PromptForDoubleValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                               Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                               .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                               valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                                If valore_scelto_convertito Then Exit Sub
                            Loop While valore_scelto > 65535
                            ' The partner object is found at this type's value plus 10, in both
                            ' IndiceOggettoLim and limiticalcolati. Its limit is scaled by 10
                            ' raised to the partner's own row 3 XD2.
                            int_index_lim_app = Calibrations(FileIndex).IndiceOggettoLim(CInt(.tipo + 10))
                            valore_scalato = Calibrations(FileIndex).limiticalcolati(CInt(.tipo + 10)) * 10 ^ (Calibrations(FileIndex).OGGETTI_ARRAY(int_index_lim_app).riga(3).XD2)

                            ' Unless XD1 is 2, only the magnitude of the partner value is used, so
                            ' a negative partner limit counts as positive.
                            If .riga(3).XD1 <> 2 Then valore_scalato = Math.Abs(valore_scalato)
                            ' The stored word is the entered value scaled by this object's XD2,
                            ' minus the scaled partner value. With both XD2 at 1, an entry of 12.5
                            ' and a partner limit of 3.0 give 125 - 30 = 95, which is written as
                            ' the bytes 0 and 95. A result below 0 or above 65535 shows a message
                            ' and asks again.
                            valore_netto = valore_scelto * 10 ^ (.riga(3).XD2) - valore_scalato
                            If valore_netto < 0 Then
                                If OFF_TAB_VALUES Then
                                    Exit Sub
                                Else
                                    MsgBox("Configuration params of variable " + .riga(2).VarName + " are wrong")
                                End If
                            ElseIf valore_netto > 65535 Then
                                If OFF_TAB_VALUES Then
                                    Exit Sub
                                Else
                                    MsgBox("Configuration params of variable " + .riga(2).VarName + " are wrong")
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                        ' This word goes to the object's start address. The D cases below write at
                        ' two bytes past their start.
                        app_short = CShort(Int(valore_netto / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(valore_netto - app_Byte * 256)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If


                        '============================ modificato 7/11/2007 integrazione tre punti chart

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)

                        ' Both the edited object and the partner at type plus 10 are recomputed
                        ' and redrawn, because the stored word depends on the partner's value.
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(CInt(.tipo + 10)), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(CInt(.tipo + 10))
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(CInt(.tipo + 10)), .riga(2).Format), Nothing)

                        UpdateLinkedObjects(FileIndex, "")
                        If blnJoystickTestingPath = False Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        valore_modificato = True
                    End If

                Case eTipoOggetto.var_float_D_2_not_txtlist To eTipoOggetto.var_float_D_8_not_txtlist
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else

                        cdesccca = .riga(2).VarName + " (" & Trim(Str(.riga(3).MinEdit)) + " - " + Trim(Str(.riga(3).MaxEdit)) + ")"
                        ' The loop repeats while either the entered value or that value scaled by
                        ' 10 raised to XD2 is above 65535. With XD2 = 2, an entry of 700 gives
                        ' 70000, so the user is asked again, or the call ends under
                        ' OFF_TAB_VALUES.
                        valore_scelto = Calibrations(FileIndex).limiticalcolati(.tipo)
                        Do
                            PromptForDoubleValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                           Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                           .riga(2).Unita, .riga(2).Scaling, .riga(3).MinEdit, .riga(3).MaxEdit, _
                                           valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                            If valore_scelto_convertito Then Exit Sub
                            valore_scalato = valore_scelto * 10 ^ (.riga(3).XD2)
                            If OFF_TAB_VALUES And valore_scalato > 65535 Then Exit Sub
                        Loop While valore_scelto > 65535 Or valore_scalato > 65535
                        ' When XD1 is 2, the scaled value is rounded to a Long, with halves going
                        ' to the even number. It is then passed to CONV_COMP2_INVERSA_seCCA with
                        ' the argument 2, and the result replaces the scaled value. Otherwise only
                        ' the magnitude of the scaled value is kept.
                        If .riga(3).XD1 = 2 Then
                            valore_long = CLng(valore_scalato)
                            CONV_COMP2_INVERSA_seCCA(valore_long, 2)
                            valore_scalato = valore_long
                        Else
                            valore_scalato = Math.Abs(valore_scalato)
                        End If
                        ' The word is split like the others, and CByte rounds any fraction left in
                        ' the low byte. For 12.34 with XD2 = 2, the scaled value 1234 becomes the
                        ' bytes 4 and 210.
                        app_short = CShort(Int(valore_scalato / 256))
                        app_Byte = CByte(app_short)
                        app_Byte2 = CByte(valore_scalato - app_Byte * 256)
                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then
                            byte_array(0) = app_Byte
                            byte_array(1) = app_Byte2
                            ' The D word is written two bytes past the object's start, never at
                            ' the start itself.
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else
                            byte_array(0) = app_Byte2
                            byte_array(1) = app_Byte
                            If (SendChangedByte(FileIndex, CInt(.byte_inizio.QByte + 2), byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        End If

                        '============================ modificato 7/11/2007 integrazione tre punti chart

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, var_Index, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)

                        ' The partner is found at this type's value minus 10. It is recomputed
                        ' after the edited object so that both cells show limits calculated from
                        ' the new bytes.
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(.tipo), .riga(2).Format), Nothing)

                        Calibrations(FileIndex).Calcola_limite(CalibrationEditorModule.IsOnline, Calibrations(FileIndex).IndiceOggettoLim(CInt(.tipo - 10)), Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala, Calibrations(FileIndex).Tabella_array_0based)
                        index_punti_grafico = Calibrations(FileIndex).IndiceOggettoLim(CInt(.tipo - 10))
                        If blnJoystickTestingPath = False Then UpdateGroupCells(FileIndex, index_punti_grafico, InputMode, FORMATTA_VALORE(Calibrations(FileIndex).limiticalcolati(CInt(.tipo - 10)), .riga(2).Format), Nothing)
                        UpdateLinkedObjects(FileIndex, "")
                        If blnJoystickTestingPath = False Then Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        valore_modificato = True

                    End If

                Case eTipoOggetto.Testo_fisso
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName
                        ' The text currently in the table range is read into temp_HEX_string and
                        ' becomes the starting text for FitNameToLength. A False result from the
                        ' read ends the call before any prompt.
                        If ReadRangeAsText(FileIndex, .byte_inizio.QByte, .lunghezza_in_bytes.QByte, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), temp_HEX_string, oName, .GiaLetto, autoscala) = False Then
                            Exit Sub
                        End If
                        FitNameToLength(temp_HEX_string, .DescrizioneOggetto(LanguageId + 1), _
                                                Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2), .lunghezza_in_bytes.QByte, valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                        If valore_scelto_convertito Then Exit Sub

                        ' The array is only ever enlarged here. A ReDim without Preserve is
                        ' enough, because every element up to lunghezza_in_bytes is filled below.
                        If UBound(byte_array) < .lunghezza_in_bytes.QByte - 1 Then ReDim byte_array(.lunghezza_in_bytes.QByte - 1)

                        ' Each character is stored as its Asc code, and the rest of the field is
                        ' padded with space codes. For a length of 8 and the text ABC, the three
                        ' letter codes are followed by five spaces.
                        For appoggio_int = 0 To Len(temp_HEX_string) - 1
                            byte_array(appoggio_int) = CByte(Asc(temp_HEX_string.Substring(appoggio_int, 1)))
                        Next

                        For appoggio_int = Len(temp_HEX_string) To .lunghezza_in_bytes.QByte - 1
                            byte_array(appoggio_int) = CByte(Asc(" "))
                        Next
                        ' The whole fixed length is always sent, so the padding overwrites any
                        ' longer text that was there before.
                        lun_byte_to_write = .lunghezza_in_bytes.QByte
                        If SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, lun_byte_to_write, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False Then
                            ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                            Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                            Exit Sub
                        End If

                        If blnJoystickTestingPath = False Then
                            ' The grid shows the entered text directly. This case does no limit
                            ' recalculation and calls no UpdateLinkedObjects.
                            UpdateGroupCells(FileIndex, var_Index, InputMode, temp_HEX_string, Nothing)
                            Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                        End If
                        valore_modificato = True
                    End If

                Case eTipoOggetto.stringa_pw
                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        cdesccca = .riga(2).VarName

                        Dim byteREAD_BIT(3) As Byte
                        ' Reads the object's current raw bytes. Only byteREAD_BIT(0) feeds the
                        ' starting value, which bintoing_edit_bit decodes over QBit bits using the
                        ' object's Signed flag.
                        Calibrations(FileIndex).Leggi_1_valore_per_oggetto(CalibrationEditorModule.IsOnline, FileIndex, Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), byteREAD_BIT, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala)

                        valore_scelto = .riga(2).Scaling.bintoing_edit_bit(CUInt(byteREAD_BIT(0)), .lunghezza_in_bytes.QBit, .Signed)

                        ' The bounds passed to this prompt come from row 2's MinEdit and MaxEdit,
                        ' while the chart cases pass row 3's.
                        PromptForBitField(CalibrationMenus(FileIndex), valore_scelto, .lunghezza_in_bytes.QBit, .DescrizioneOggetto(LanguageId + 1), _
                                       Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                       .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, _
                                       .Signed, valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)
                        If valore_scelto_convertito Then Exit Sub

                        ' The entered value is packed back into field bits, and the existing table
                        ' bytes form the base. As a result, bits outside the field keep their
                        ' stored state.
                        valore_bin = .riga(2).Scaling.ingtobin_edit_bit(valore_scelto, .lunghezza_in_bytes.QBit, .Signed)
                        byte_Word1_defined_pre_round = Calibrations(FileIndex).Tabella_array_0based(.byte_inizio.QByte)
                        ' The second byte is loaded only when the field runs past bit 7 of the
                        ' first byte. For example, QBit = 6 with a length of 4 spans bits 6 to 9.
                        If (.byte_inizio.QBit + .lunghezza_in_bytes.QBit) > 8 Then byte_Word2_defined_pre_round = Calibrations(FileIndex).Tabella_array_0based(.byte_inizio.QByte + 1)

                        If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = True Then

                            ' With LSBMSB True, field bit i lands on bit QBit + i. It counts
                            ' upward through the first byte and continues at bit 0 of the second.
                            ' For QBit = 6 and a length of 4, that means bits 6 and 7 of the first
                            ' byte and bits 0 and 1 of the second.
                            primoBit = .byte_inizio.QBit
                            ultimoBit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1

                            For cicl_bit = primoBit To ultimoBit

                                If cicl_bit < 8 Then
                                    ' valore_dei_bit is called with the field offset as both
                                    ' bounds, and SetBitByFlag puts the result at the target
                                    ' position.
                                    temp_value = valore_dei_bit(valore_bin, cicl_bit - .byte_inizio.QBit, cicl_bit - .byte_inizio.QBit, False)
                                    CalibrationUtilities.SetBitByFlag(byte_Word1_defined_pre_round, temp_value, cicl_bit)
                                Else
                                    temp_value = valore_dei_bit(valore_bin, cicl_bit - .byte_inizio.QBit, cicl_bit - .byte_inizio.QBit, False)
                                    posizione_bit = cicl_bit - 8
                                    CalibrationUtilities.SetBitByFlag(byte_Word2_defined_pre_round, temp_value, posizione_bit)
                                End If
                            Next

                        Else

                            ' With LSBMSB False, the positions are mirrored within each byte as 7
                            ' minus the bit index. The same QBit = 6, length 4 field then uses
                            ' bits 1 and 0 of the first byte and bits 7 and 6 of the second.
                            primoBit = .byte_inizio.QBit
                            ultimoBit = .byte_inizio.QBit + .lunghezza_in_bytes.QBit - 1

                            For cicl_bit = primoBit To ultimoBit
                                If cicl_bit < 8 Then
                                    temp_value = valore_dei_bit(valore_bin, cicl_bit - .byte_inizio.QBit, cicl_bit - .byte_inizio.QBit, False)
                                    posizione_bit = 7 - cicl_bit
                                    CalibrationUtilities.SetBitByFlag(byte_Word1_defined_pre_round, temp_value, posizione_bit)
                                Else
                                    temp_value = valore_dei_bit(valore_bin, cicl_bit - .byte_inizio.QBit, cicl_bit - .byte_inizio.QBit, False)
                                    posizione_bit = 7 - (cicl_bit - 8)
                                    CalibrationUtilities.SetBitByFlag(byte_Word2_defined_pre_round, temp_value, posizione_bit)
                                End If
                            Next


                        End If


                        ' Two bytes are sent only when the field crosses the byte boundary, and
                        ' one byte otherwise. The same test decided whether the second byte was
                        ' loaded.
                        If .byte_inizio.QBit + .lunghezza_in_bytes.QBit > 8 Then

                            byte_array(0) = byte_Word1_defined_pre_round
                            byte_array(1) = byte_Word2_defined_pre_round
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 2, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                        Else

                            byte_array(0) = byte_Word1_defined_pre_round
                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 1, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If

                        End If

                        'SCRITTURA
                        If blnJoystickTestingPath = False Then
                            ' The grid shows the entered value, formatted with row 2's Format.
                            ' There is no limit recalculation in this case.
                            UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(valore_scelto, .riga(2).Format), Nothing)
                            Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)

                        End If
                        valore_modificato = True
                    End If

                Case eTipoOggetto.var_float

                    If InputMode = "cdesc" Then
                        Exit Sub

                    Else
                        ' Objects of 2 or more bytes are decoded from the four-byte buffer filled
                        ' by Leggi_1_valore_per_oggetto. Smaller objects take the single-byte path
                        ' further down.
                        If .BytesSingolaVar >= 2 Then 'multibyte

                            cdesccca = .riga(2).VarName
                            Dim byteREAD_FLOAT(3) As Byte
                            Calibrations(FileIndex).Leggi_1_valore_per_oggetto(CalibrationEditorModule.IsOnline, FileIndex, Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), byteREAD_FLOAT, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala)

                            If .FloatValue And .BytesSingolaVar = 4 Then
                                ' A 4-byte object flagged FloatValue is treated as a Single.
                                ' BitConverter reads it in host byte order, and row 2's Scaling
                                ' converts it to the displayed unit.
                                valore_scelto = BitConverter.ToSingle(byteREAD_FLOAT, 0)
                                valore_scelto = .riga(2).Scaling.IngOrigToScaledIng_X_Double(valore_scelto)
                                PromptForDoubleValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                                     Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                                     .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, _
                                                      valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)

                                If valore_scelto_convertito Then Exit Sub
                                ' The entry is converted back to the stored unit as a Single
                                ' before encoding.
                                valore_convertito = .riga(2).Scaling.IngToIng_Scaled_to_Orig_X_Single(CSng(valore_scelto))
                                ' GetBytes returns the Single's four bytes in host order. ReDim
                                ' Preserve keeps BytesSingolaVar of them, which is all four on
                                ' this path.
                                byte_array = BitConverter.GetBytes(valore_convertito)

                                ReDim Preserve byte_array(.BytesSingolaVar - 1)

                                ' For a device with LSBMSB False the byte order is reversed before
                                ' sending.
                                If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then Array.Reverse(byte_array)

                                If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, .BytesSingolaVar, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                    ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                    Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                    Exit Sub
                                End If

                                If blnJoystickTestingPath = False Then
                                    UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(valore_scelto, .riga(2).Format), Nothing)
                                    Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                                End If
                                ' UpdateLinkedObjects receives this object's FactoryName, and a
                                ' True result triggers a menu refresh.
                                If UpdateLinkedObjects(FileIndex, Calibrations(FileIndex).OGGETTI_ARRAY(var_Index).FactoryName) Then ComparisonHelpers.RefreshMenus(False)

                            Else

                                ' The non-float path rebuilds an unsigned number from the read
                                ' buffer, scales it with the object's size and sign, and edits it
                                ' as an integer.
                                num_new_value = CalcolavaloreDaArray(byteREAD_FLOAT)
                                valore_scelto = .riga(2).Scaling.Bintoing_X(num_new_value, .BytesSingolaVar, .Signed)
                                PromptForIntegerValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                                               Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                                               .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, _
                                                                .Signed, valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)

                                If valore_scelto_convertito Then Exit Sub

                                ' Ingtobin_X turns the entered value back into a raw number for
                                ' the object's size and sign, and CUInt narrows it to UInt32.
                                num_new_value = CUInt(.riga(2).Scaling.Ingtobin_X(valore_scelto, .BytesSingolaVar, .Signed))
                                ' On a little-endian host, a 2-byte value of 4660 (hex 1234) gives
                                ' 34 12 00 00. ReDim Preserve trims this to 34 12, and it becomes
                                ' 12 34 when LSBMSB is False.
                                byte_array = BitConverter.GetBytes(num_new_value)

                                ReDim Preserve byte_array(.BytesSingolaVar - 1)

                                If Calibrations(FileIndex).ECTCommObj.DevIDVAR(Calibrations(FileIndex).BasicCalibrationInfo.Devicename).LSBMSB = False Then Array.Reverse(byte_array)

                                If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, .BytesSingolaVar, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                    ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                    Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                    Exit Sub
                                End If

                                If blnJoystickTestingPath = False Then
                                    UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(valore_scelto, .riga(2).Format), Nothing)
                                    Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                                End If
                                If UpdateLinkedObjects(FileIndex, Calibrations(FileIndex).OGGETTI_ARRAY(var_Index).FactoryName) Then ComparisonHelpers.RefreshMenus(False)


                            End If

                        Else 'monobyte

                            ' Objects under 2 bytes are read, narrowed to a Byte, scaled, edited
                            ' with PromptForByteValue and written back as a single byte, so byte
                            ' order does not apply.
                            cdesccca = .riga(2).VarName
                            Dim byteREAD_FLOAT(3) As Byte
                            Calibrations(FileIndex).Leggi_1_valore_per_oggetto(CalibrationEditorModule.IsOnline, FileIndex, Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), byteREAD_FLOAT, Calibrations(FileIndex).BasicCalibrationInfo.Devicename, Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), autoscala)

                            num_new_value = CalcolavaloreDaArray(byteREAD_FLOAT)
                            If .BytesSingolaVar >= 2 Then
                                valore_scelto = .riga(2).Scaling.Bintoing_X(num_new_value, .BytesSingolaVar, .Signed)
                            Else
                                Dim appoggio As Byte = CByte(num_new_value)
                                valore_scelto = .riga(2).Scaling.Bintoing_X(appoggio, .BytesSingolaVar, .Signed)
                            End If

                            PromptForByteValue(CalibrationMenus(FileIndex), valore_scelto, "", .DescrizioneOggetto(LanguageId + 1), _
                                                            Calibrations(FileIndex).OGGETTI_ARRAY(var_Index), .riga(2).VarName, .riga(2).Format, _
                                                            .riga(2).Unita, .riga(2).Scaling, .riga(2).MinEdit, .riga(2).MaxEdit, _
                                                             .Signed, valore_scelto_convertito, OFF_TAB_VALUES, strNewValue)

                            If valore_scelto_convertito Then Exit Sub

                            ' Ingtobin_X gives the raw number for a one-byte field, and CByte
                            ' stores it in the first element of byte_array.
                            byte_Word1_defined = CByte(.riga(2).Scaling.Ingtobin_X(valore_scelto, .BytesSingolaVar, .Signed))

                            byte_array(0) = byte_Word1_defined

                            If (SendChangedByte(FileIndex, .byte_inizio.QByte, byte_array, 1, ImmediateModify, Calibrations(FileIndex).BasicCalibrationInfo.DD_PageSize) = False) Then
                                ConfirmResetDeviceTable(FileIndex, Calibrations(FileIndex).BasicCalibrationInfo.Devicename)
                                Array.Resize(Calibrations(FileIndex).StepChangedBufferInfo, 0)
                                Exit Sub
                            End If
                            If blnJoystickTestingPath = False Then
                                UpdateGroupCells(FileIndex, var_Index, InputMode, FORMATTA_VALORE(valore_scelto, .riga(2).Format), Nothing)
                                Call ComparisonHelpers.CompareWithReference(indice_var_nel_file, var_Index, True)
                            End If

                        End If

                        valore_modificato = True
                    End If
            End Select

        End With

        ' The message is sent only after a completed write, and only online with TabelType 1. Its
        ' absolute address is the table start plus the object's offset, and it covers
        ' lunghezza_in_bytes.QByte bytes. For example, a table starting at 4096 with an offset of
        ' 20 gives an address of 4116.
        If valore_modificato Then
            If CalibrationEditorModule.IsOnline And Calibrations(FileIndex).BasicCalibrationInfo.TabelType = 1 Then
                SendCalibrationMessage(FileIndex, CULng(Calibrations(FileIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue() + Calibrations(FileIndex).OGGETTI_ARRAY(var_Index).byte_inizio.QByte), Calibrations(FileIndex).OGGETTI_ARRAY(var_Index).lunghezza_in_bytes.QByte)
            End If
        End If

    End Sub
End Module
End Namespace
