' Event handlers of the device editor form that edit DeviceDataSet. Adding an ID entry takes the
' last row of CAN_Id_List, or the single CAN_Id row when the list is empty, and derives four
' suggested CAN identifiers from it. Each one is confirmed in an input dialog, then the row is
' appended and IDGrid is rebuilt from the whole table. Toggling TranslationDisabled asks for a
' language, counts how many records the change would touch, and applies it after confirmation. It
' then stores the collapse flag in TabCan and refreshes the groups and memory views. Resizing Info
' keeps the progress bar fitted to it.
Imports System.Resources
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Math
Imports CalneZa
Imports CalneZa.StringModule
Imports Arction.WinForms.Charting
Imports DevComponents.DotNetBar
Imports lib_a2lgen_DN.ModuloA2l


Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cancel at any of the four prompts leaves the data set and the grid untouched, because the
    ''' new row is only built after all four loops have exited.
    ''' </summary>
    Private Sub AddID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddID.Click
        ' Index of the last list row, or -1 when the list is empty; in that case the base values
        ' come from row 0 of CAN_Id, which must then exist.
        Dim STRNumXAPPKernel = DeviceDataSet.Tables("CAN_Id_List").Rows.Count - 1
        Dim ToApp_TxT = ""
        If STRNumXAPPKernel >= 0 Then
            ToApp_TxT = CStr(DeviceDataSet.Tables("CAN_Id_List").Rows(STRNumXAPPKernel).Item("ToEcu_App_CAN_Id")).Trim
        Else
            ToApp_TxT = CStr(DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id")).Trim
        End If
        Dim XApp_TxT = ""
        If STRNumXAPPKernel >= 0 Then
            XApp_TxT = CStr(DeviceDataSet.Tables("CAN_Id_List").Rows(STRNumXAPPKernel).Item("App_CAN_Id")).Trim
        Else
            XApp_TxT = CStr(DeviceDataSet.Tables("CAN_Id").Rows(0).Item("App_CAN_Id")).Trim
        End If

        Dim ToApp As Integer = ValTollerante_EsaDecSeparatori(ToApp_TxT)
        Dim XApp As Integer = ValTollerante_EsaDecSeparatori(XApp_TxT)
        ' Suggested values: the to-ECU application ID moves up by 8 and the application reply ID
        ' by 1, while both kernel IDs are reused unchanged. For example, a last row holding 0x100
        ' and 0x101 proposes 0x108 and 0x102.
        ToApp = ToApp + 8
        XApp = XApp + 1
        Dim ToKernel_TxT = ""
        If STRNumXAPPKernel >= 0 Then
            ToKernel_TxT = CStr(DeviceDataSet.Tables("CAN_Id_List").Rows(STRNumXAPPKernel).Item("ToEcu_Kernel_CAN_Id")).Trim
        Else
            ToKernel_TxT = CStr(DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id")).Trim
        End If
        Dim XKernel_TxT = ""
        If STRNumXAPPKernel >= 0 Then
            XKernel_TxT = CStr(DeviceDataSet.Tables("CAN_Id_List").Rows(STRNumXAPPKernel).Item("Kernel_CAN_Id")).Trim
        Else
            XKernel_TxT = CStr(DeviceDataSet.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id")).Trim
        End If


        Dim ToKernel As Integer = ValTollerante_EsaDecSeparatori(ToKernel_TxT)
        Dim XKernel As Integer = ValTollerante_EsaDecSeparatori(XKernel_TxT)
        ToKernel = ToKernel + 0
        XKernel = XKernel + 0

        Dim NewToAPP_TxT As String()
        Dim mess As String
        Dim NewToApp As Integer
        Dim conflitto As Boolean
        Dim b_Cancel As Boolean
        ' Repeats until the entered to-ECU application ID is positive, a multiple of 8, and
        ' different from both the CAN_Id base value and every listed row; any other input reopens
        ' the prompt with the same default.
        Do
            ReDim NewToAPP_TxT(-1)
            mess = Gestione_InputBox(Me, Text, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 31, NewToAPP_TxT, "0x" & Hex(ToApp), "", b_Cancel, False)
            If b_Cancel = True Then
                Exit Sub
            End If
            NewToApp = ValTollerante_EsaDecSeparatori(mess)
            conflitto = False
            ' The clash with the base row is recorded first, but it only matters once the value
            ' has passed the positive and multiple-of-8 test below.
            If NewToApp = CInt(ValTollerante_EsaDecSeparatori(CStr(DeviceDataSet.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id")))) Then
                conflitto = True
            End If
            If NewToApp > 0 And NewToApp Mod 8 = 0 Then
                For Each row As DataRow In DeviceDataSet.Tables("CAN_Id_List").Rows
                    If NewToApp = CInt(ValTollerante_EsaDecSeparatori(CStr(row.Item("ToEcu_App_CAN_Id")))) Then
                        conflitto = True
                        Exit For
                    End If
                Next
                If conflitto = False Then
                    ToApp = NewToApp
                    Exit Do
                End If
            End If
        Loop

        Dim NewXAPP_TxT As String()
        Dim NewXApp As Integer
        ' The remaining three IDs only need to be positive; they are not checked against existing
        ' rows.
        Do
            ReDim NewXAPP_TxT(-1)
            mess = Gestione_InputBox(Me, Text, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 32, NewXAPP_TxT, "0x" & Hex(XApp), "", b_Cancel, False)
            If b_Cancel = True Then
                Exit Sub
            End If
            NewXApp = ValTollerante_EsaDecSeparatori(mess)
            If NewXApp > 0 Then
                XApp = NewXApp
                Exit Do
            End If
        Loop

        Dim NewToKernel_TxT As String()
        Dim NewToKernel As Integer
        Do
            ReDim NewToKernel_TxT(-1)
            mess = Gestione_InputBox(Me, Text, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 33, NewToKernel_TxT, "0x" & Hex(ToKernel), "", b_Cancel, False)
            If b_Cancel = True Then
                Exit Sub
            End If
            NewToKernel = ValTollerante_EsaDecSeparatori(mess)
            If NewToKernel > 0 Then
                ToKernel = NewToKernel
                Exit Do
            End If
        Loop

        Dim NewXKernel_TxT As String()
        Dim NewXKernel As Integer
        Do
            ReDim NewXKernel_TxT(-1)
            mess = Gestione_InputBox(Me, Text, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 34, NewXKernel_TxT, "0x" & Hex(XKernel), "", b_Cancel, False)
            If b_Cancel = True Then
                Exit Sub
            End If
            NewXKernel = ValTollerante_EsaDecSeparatori(mess)
            If NewXKernel > 0 Then
                XKernel = NewXKernel
                Exit Do
            End If
        Loop

        ' Each ID is stored as uppercase hex text with a 0x prefix, so the list holds strings such
        ' as 0x108.
        Dim rowX As DataRow = DeviceDataSet.Tables("CAN_Id_List").NewRow
        rowX.Item("ToEcu_App_CAN_Id") = "0x" & Hex(ToApp)
        rowX.Item("App_CAN_Id") = "0x" & Hex(XApp)
        rowX.Item("ToEcu_Kernel_CAN_Id") = "0x" & Hex(ToKernel)
        rowX.Item("Kernel_CAN_Id") = "0x" & Hex(XKernel)
        DeviceDataSet.Tables("CAN_Id_List").Rows.Add(rowX)

        VisualizzaMemoryMapByteModificata_pezzo_di_memoria(True)

        ' The grid is rebuilt from the table rather than extended by one row, so after this
        ' handler it matches CAN_Id_List row for row.
        Me.IDGrid.Rows.Clear()

        For Each row As DataRow In DeviceDataSet.Tables("CAN_Id_List").Rows
            ' The EFI ID column shows the to-ECU application ID divided by 8, first as decimal and
            ' then as hex: 0x100 (256) gives "32 (0x20)". IDs added through this handler are
            ' multiples of 8, so the division is exact for them.
            Dim New_Kwp1281_XPC As Integer = ValTollerante_EsaDecSeparatori(CStr(row.Item("ToEcu_App_CAN_Id"))) / 8
            Dim messdis As String = CStr(New_Kwp1281_XPC) & " (0x" & Hex(New_Kwp1281_XPC) & ")"
            Dim RNDX = Me.IDGrid.Rows.Add(1)
            Me.IDGrid.Rows(RNDX).Cells("APP_EFI_ID").Value = messdis
            Me.IDGrid.Rows(RNDX).Cells("APP_PC_ECU").Value = row.Item("ToEcu_App_CAN_Id")
            Me.IDGrid.Rows(RNDX).Cells("APP_ECU_PC").Value = row.Item("App_CAN_Id")
            Me.IDGrid.Rows(RNDX).Cells("KER_PC_ECU").Value = row.Item("ToEcu_Kernel_CAN_Id")
            Me.IDGrid.Rows(RNDX).Cells("KER_ECU_PC").Value = row.Item("Kernel_CAN_Id")
        Next

        ' Removal is offered only while the grid has at least one row.
        RemoveID.Enabled = IDGrid.Rows.Count > 0

        VisualizzaMemoryMapByteModificata_pezzo_di_memoria()

    End Sub

    ''' <summary>
    ''' Not bound with Handles; the handler is attached elsewhere and is detached around the
    ''' programmatic check changes below so that they do not re-enter it.
    ''' </summary>
    Private Sub TranslationDisabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim val As Boolean = TranslationDisabled.Checked


        ' Checking the box asks which of the two languages to keep; unchecking applies
        ' g_MASTER_LANGUAGE directly, without a prompt.
        If val = True Then
            Dim frm As FrmListaStringhePlain = New FrmListaStringhePlain
            Traduzione_Form_e_Settaggio_Proprietà_Generali_Form(frm, "frmListaStringhePlain")
            frm.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_MASTER_LANGUAGE", Nothing)
            frm.My_CancelVisibility = False
            frm.My_MultiSelectFlag = False
            frm.My_RecordsCount = 0
            frm.My_Record = Nothing
            frm.My_List = New DataTable
            frm.My_Rowfilter = ""

            frm.My_List.Columns.Clear()
            frm.My_List.Columns.Add(AggiungiCampo("LanguageIndex", 4, Nothing))
            frm.My_List.Columns.Add(AggiungiCampo("Language", 10, Nothing))

            ' Only indices 0 and 1 of LanguageNames are offered, and the LanguageIndex stored here
            ' is the value the handler later passes on.
            Dim row As DataRow
            row = frm.My_List.NewRow
            row.Item("LanguageIndex") = 0
            row.Item("Language") = SharedVars.LanguageNames(0)
            frm.My_List.Rows.Add(row)

            row = frm.My_List.NewRow
            row.Item("LanguageIndex") = 1
            row.Item("Language") = SharedVars.LanguageNames(1)
            frm.My_List.Rows.Add(row)

            frm.My_ColumnNameToSort = ""
            ReDim frm.My_ColumnNamesToShowInTheVariableList(0 To 0, 0 To 1)
            frm.My_ColumnNamesToShowInTheVariableList(0, 0) = "Language"
            frm.My_ColumnNamesToShowInTheVariableList(0, 1) = GetLangItem("frmDeviceEditor", "LANGUAGE", Nothing)


            frm.CaricaValori()
            ' The global visibility flag is forced on only while the modal list is open, and its
            ' earlier value is restored afterwards.
            Dim old_vis1 As Boolean = g_VISIBILITY_FORCED_MODE
            g_VISIBILITY_FORCED_MODE = True
            frm.ShowDialog(Me)
            g_VISIBILITY_FORCED_MODE = old_vis1
            frm.Dispose()

            ' A Nothing record counts as no choice and reverts the radio buttons in the Else
            ' branch.
            If frm.My_Record IsNot Nothing Then
                Dim lang As Integer = Convert.ToInt32(frm.My_Record(0).Item("LanguageIndex"))
                Dim Number_of_changed_records As Integer = 0
                Dim Number_of_columns As Integer = 0
                ' This call with False fills the two counters that decide whether to ask the user;
                ' the call with True further down performs the change.
                VisualizzaMemoryMapByteModificata_pezzo_di_memoria_translation_cambiata(lang, False, Number_of_changed_records, Number_of_columns)

                ' Starts as Yes, so a change that touches no records is applied without a
                ' question.
                Dim mb_res As MsgBoxResult = MsgBoxResult.Yes
                If Number_of_changed_records > 0 Then
                    Dim lang1 As Integer
                    Dim lang2 As Integer
                    ' lang2 is the chosen language and lang1 the other one; both fill placeholders
                    ' of message 190 along with the two counts.
                    If lang = 0 Then
                        lang2 = 0
                        lang1 = 1
                    Else
                        lang2 = 1
                        lang1 = 0
                    End If
                    ' Yes/No with No as the default button, so pressing Enter declines the change.
                    mb_res = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                                          MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 190, _
                                          {Number_of_changed_records.ToString, _
                                           SharedVars.LanguageNames(lang1), _
                                           SharedVars.LanguageNames(lang2), _
                                           Number_of_columns.ToString, _
                                           SharedVars.LanguageNames(lang2), _
                                           SharedVars.LanguageNames(lang1), _
                                           SharedVars.LanguageNames(lang2)})
                End If
                If mb_res = MsgBoxResult.Yes Then
                    VisualizzaMemoryMapByteModificata_pezzo_di_memoria_translation_cambiata(lang, True, Number_of_changed_records, Number_of_columns)
                Else
                    ' The handler is detached while the radio buttons are reset, so that
                    ' unchecking TranslationDisabled does not run the master-language branch of
                    ' this same method.
                    RemoveHandler TranslationDisabled.CheckedChanged, AddressOf TranslationDisabled_CheckedChanged
                    TranslationEnabled.Checked = True
                    TranslationDisabled.Checked = False
                    AddHandler TranslationDisabled.CheckedChanged, AddressOf TranslationDisabled_CheckedChanged
                    Exit Sub
                End If
            Else
                RemoveHandler TranslationDisabled.CheckedChanged, AddressOf TranslationDisabled_CheckedChanged
                TranslationEnabled.Checked = True
                TranslationDisabled.Checked = False
                AddHandler TranslationDisabled.CheckedChanged, AddressOf TranslationDisabled_CheckedChanged
                Exit Sub
            End If

        Else
            Dim Number_of_changed_records As Integer = 0
            Dim Number_of_columns As Integer = 0
            VisualizzaMemoryMapByteModificata_pezzo_di_memoria_translation_cambiata(g_MASTER_LANGUAGE, True, Number_of_changed_records, Number_of_columns)
        End If

        ' Only a real change of the collapse state is saved to row 0 of TabCan and triggers the
        ' memory map, groups table and memory record refresh.
        If val <> SharedVars.extern_TraslationsAreCollapsed Then
            SharedVars.extern_TraslationsAreCollapsed = val
            DeviceDataSet.Tables("TabCan").Rows(0).Item("CollapseTranslations") = SharedVars.extern_TraslationsAreCollapsed
            VisualizzaMemoryMapByteModificata_pezzo_di_memoria()

            GetGroupsControl().SistemaAspettoTabellaGruppi()
            GetMemoryControl().LeggiValoriRecordMemoryMap()
        End If

        ' Keeps the check box matching the shared collapse flag.
        Me.TranslationDisabled.Checked = SharedVars.extern_TraslationsAreCollapsed

    End Sub

    Private Sub Info_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Info.Resize
        ' AutoSize is switched off so that the explicit width is kept; the bar stays 40 pixels
        ' narrower than Info.
        GeneralProgressBar.AutoSize = False
        GeneralProgressBar.Width = Info.Width - 40
    End Sub

    Private Sub IDGrid_CellValueNeeded(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
End Class
End Namespace
