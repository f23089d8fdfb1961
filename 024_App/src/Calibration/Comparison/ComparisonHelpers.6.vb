' These routines drive the comparison display between loaded calibrations. UpdateCompareStatus
' picks the first of the four calibration slots that can host a comparison. It then shows or hides
' the main window's compare status item and Compare2 button, with text and icon chosen by that
' slot's compare mode. CompareThreeDObjectValue reads one 3D object's value from a calibration and
' from its comparison partner, turns both into text and colours that calibration's 3D text box by
' whether they match. Both read and write shared state in AppState.CalibrationGlobals and the main
' window, so they act on whatever slots and compare modes are current when called.
Imports CalneZa
Imports CalneZa.MathModule
Imports CalneZa.StringModule

Namespace Calibration.Comparison
Partial Module ComparisonHelpers

    ''' <summary>
    ''' Recomputes the compare button state from scratch each time, so it can be called after any
    ''' load, unload or compare-mode change.
    ''' </summary>
    Public Sub UpdateCompareStatus()
        Dim search_index As Int32
        Dim m_i As Integer

        'cerca il grafico da connettere col confronto se
        'non ho debug locale (un debug locale sta
        'gia' nella finestra di confornto)

        search_index = -1
        ' Only slots 0 to 3 are scanned, and Exit For keeps the first match. For example, if slot
        ' 1 qualifies but has finestra_confronto -1 and slot 2 has 0, search_index ends up as 2.
        For m_i = 0 To 3
            'cerca solo fra i grafici ANALOGICI caricati ed abilitati e con contatore non impostato
                If Not AppState.CalibrationGlobals.Calibrations(m_i).ReferenceCalibrationType Then
                    If AppState.CalibrationGlobals.Calibrations(m_i).CalibrazioneCaricata Then
                        If (AppState.CalibrationGlobals.Calibrations(m_i).BasicCalibrationInfo.TabelType = TableTypes.ANALOGICO) Or (AppState.CalibrationGlobals.Calibrations(m_i).BasicCalibrationInfo.TabelType = TableTypes.SPECIALE) Then
                            ' A negative finestra_confronto means the slot has no comparison
                            ' window attached, so only values of zero or more count.
                            If Not (AppState.CalibrationGlobals.Calibrations(m_i).finestra_confronto < 0) Then
                                search_index = m_i
                                Exit For
                            End If
                        End If
                    End If
                End If
        Next

        ' With no eligible slot, both the status item and the button are hidden, and their old
        ' text is left as it was.
        If search_index = -1 Then ' disattiva bottoni su interfaccia principale
            AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Visible = False
            AppForms.AppRoot.MainForms.MainWindow.Compare2.Visible = False
        Else 'abilita bottoni su interfaccia principale ed assegna testo idoneo se non debug locale se compare mode <> 0

            ' Each mode sets the same three things. Image index 1 goes with the value modes, 2
            ' with the BB modes and 0 with COMPARE_OFF. A mode that matches no branch keeps the
            ' previous text and image but is still made visible below.
            If (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_FACTORYNAME_CORR) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_FACTORYNAME_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(1)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_FACTORYNAME_BB) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_FACTORYNAME_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_FACTORYNAME_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(2)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_DISPLAY_ID_VAL) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_DISPLAYID_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(1)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_DISPLAY_ID_BB) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_DISPLAYID_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_DISPLAYID_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(2)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_TS_VAL) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_TS_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_TS_VAL", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(1)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_TS_BB) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_TS_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_TS_BB", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(2)
            ElseIf (AppState.CalibrationGlobals.Calibrations(search_index).memberCompareMode = ComparisonModes.COMPARE_OFF) Then
                AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "STATUSBAR_COMPARE_OFF", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Text = Localization.LanguageStrings.GetLocalizedString("frmMDI", "BUTTON_COMPARE_OFF", Nothing)
                AppForms.AppRoot.MainForms.MainWindow.Compare2.Image = CalibrationEditor.ApplicationModule.CompareCheckImages.Images(0)
            End If

            ' The tooltip repeats the status text so the button and the status bar always read the
            ' same.
            AppForms.AppRoot.MainForms.MainWindow.Compare2.ToolTipText = AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Text

            AppForms.AppRoot.MainForms.MainWindow.StatusBar.Items(2).Visible = True
            AppForms.AppRoot.MainForms.MainWindow.Compare2.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' i_Grafico and i_Compare are calibration slot indices, and object_index is used in both
    ''' slots' OGGETTI_ARRAY. k_diff_exist is only ever set to True here, never cleared, so a caller
    ''' can start it at False and pass it across many objects to learn whether any differed.
    ''' </summary>
    Public Sub CompareThreeDObjectValue(ByVal i_Grafico As Integer, _
                    ByVal i_Compare As Integer, ByVal object_index As Integer, ByRef k_diff_exist As Boolean)

        ' A negative calibration index makes the call do nothing.
        If (i_Grafico > -1) Then

            With DirectCast(AppState.CalibrationGlobals.Calibrations(i_Grafico).OGGETTI_ARRAY(object_index), CalneZa.OggettoDescrittoreClass)
                ' Objects that are not 3D are left untouched, including their colour.
                If .ThreeD_type Then
                    ' When there is no partner or comparing is off, the else branch resets the
                    ' background to the normal value colour instead of comparing.
                    If (i_Compare > -1 And AppState.CalibrationGlobals.Calibrations(i_Grafico).memberCompareMode <> ComparisonModes.COMPARE_OFF) Then 'controllo cmq che ci sia una relazione di confronto oppure setto default

                        Dim b1 As Boolean
                        Dim b2 As Boolean
                        Dim cnv1 As Double
                        Dim cnv2 As Double
                        Dim b_tmp1 As Byte
                        Dim b_tmp2 As Byte

                        Dim byte_array(3) As Byte

                        Dim hex_val As UInt32
                        Dim hex_val1 As UInt32


                        Dim stringa_tab1 As String = "" 'stringa convertita da hex a tabellare
                        Dim stringa_tab2 As String = "" 'stringa convertita da hex a tabellare

                        Dim obj_ricerca As OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(i_Grafico).OGGETTI_ARRAY(object_index)


                        ' In TS_BB mode a single raw byte at the object's start byte is read from
                        ' each calibration. The byte is implicitly converted to its decimal text,
                        ' so the comparison is of raw byte values, not scaled ones.
                        If (AppState.CalibrationGlobals.Calibrations(i_Grafico).memberCompareMode = ComparisonModes.COMPARE_TS_BB) Then

                            b1 = App.Calibration.CalibrationGridHelper.ReadValueFromBytes(i_Grafico, .byte_inizio.QByte, b_tmp1)
                            cnv1 = b_tmp1

                            b2 = App.Calibration.CalibrationGridHelper.ReadValueFromBytes(i_Compare, .byte_inizio.QByte, b_tmp2)
                            cnv2 = b_tmp2

                            stringa_tab1 = b_tmp1
                            stringa_tab2 = b_tmp2

                        Else

                            ' In the other modes the object's bytes are read and combined into one
                            ' number. That number is scaled with row 1's scaling, byte count and
                            ' sign flag, then formatted with row 1's format, so equality is judged
                            ' on the formatted engineering value.
                            b1 = App.Calibration.CalibrationGridHelper.ReadSocket(i_Grafico, AppState.CalibrationGlobals.Calibrations(i_Grafico).OGGETTI_ARRAY(object_index), byte_array, .byte_inizio.QByte)
                            hex_val = CalcolavaloreDaArray(byte_array)
                            cnv1 = obj_ricerca.riga(1).Scaling.Bintoing_X(hex_val, CType(.BytesSingolaVar, Integer), .Signed)
                            Dim fmt As String = DirectCast(obj_ricerca, OggettoDescrittoreClass).riga(1).Format
                            stringa_tab1 = FORMATTA_VALORE(cnv1, fmt)

                            ' The partner side uses its own object at the same object_index, with
                            ' its own start byte, scaling and format. Both calibrations are
                            ' therefore expected to hold the matching object at the same position.
                            ' byte_array is reused for this read.
                            b2 = App.Calibration.CalibrationGridHelper.ReadSocket(i_Compare, AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index), byte_array, _
                             AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index).byte_inizio.QByte)
                            hex_val1 = CalcolavaloreDaArray(byte_array)
                            cnv2 = AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index).riga(1).Scaling.Bintoing_X(hex_val1, CType(AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index).BytesSingolaVar, Integer), AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index).Signed)
                            Dim fmt1 As String = AppState.CalibrationGlobals.Calibrations(i_Compare).OGGETTI_ARRAY(object_index).riga(1).Format
                            stringa_tab2 = FORMATTA_VALORE(cnv2, fmt1)

                        End If

                        ' Only the local reference is cleared; the array element itself is
                        ' unaffected.
                        obj_ricerca = Nothing

                        ' The colour changes only if both reads report success. If either fails,
                        ' the background and k_diff_exist stay as they were.
                        If b1 And b2 Then 'boolean di lettura

                            ' Both strings go through TOGLI_ZERI_INIZIALI_E_FINALI before StrComp,
                            ' and a result of 0 counts as a match.
                            If (StrComp(TOGLI_ZERI_INIZIALI_E_FINALI(stringa_tab1), TOGLI_ZERI_INIZIALI_E_FINALI(stringa_tab2)) = 0) Then

                                AppState.CalibrationGlobals.CalibrationMenus(i_Grafico).BP3D_TEXT.BackColor = ECTConst.COLORE_VALORI

                            Else

                                ' The mismatch colour is chosen from the calibration's comparison
                                ' window index, so each window shows differences in its own
                                ' colour.
                                AppState.CalibrationGlobals.CalibrationMenus(i_Grafico).BP3D_TEXT.BackColor = GetDifferenceColor(AppState.CalibrationGlobals.Calibrations(i_Grafico).finestra_confronto)

                                k_diff_exist = True '! diff esiste

                            End If

                        End If

                    Else

                        ' With no active comparison, the 3D text box goes back to the normal value
                        ' colour so no stale difference colour remains.
                        AppState.CalibrationGlobals.CalibrationMenus(i_Grafico).BP3D_TEXT.BackColor = ECTConst.COLORE_VALORI

                    End If

                End If

            End With

        End If

    End Sub

End Module
End Namespace
