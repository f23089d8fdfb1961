' A Windows Forms user control for editing the scalings held in the "CalibrationScalings" table of
' DeviceDataSet, with ScalingsNavigator's BindingSource supplying the current row. Two radio
' buttons switch a scaling between type 1 and type 2, writing the Type column and enabling either
' the formula group or the limits group. Renaming first checks for duplicate IDs, then rewrites
' every reference in the calibration, Channels and VirtualChannels tables, and only then changes
' the scaling's own ID. A scaling can be deleted only when GET_SCALING_related_objects reports no
' users. Every change to data also sets saveContinuous.
Imports CalneZa
Imports IxdeLio.AlvaBex
Imports DorroLio

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Re-entrancy guard for validanuovonomescaling: it is true while a rename runs, and it also
    ''' keeps Scalings_Navigator_text disabled so the name box cannot start a second rename midway.
    ''' </summary>
    Private aggiornamentoNomeScalingInCorso As Boolean

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione nella parte sottostante la chiamata a InitializeComponent().
        AddHandler RICERCATO_Scaling.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown
        RICERCATO_Scaling.ToolTipText = RicercaToolTipText
        ImpostaControllo(Me)
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        ScalingsNavigator.Visible = True
        ' The navigator captions are set after the form-wide language load and are looked up under
        ' frmDeviceEditor.Name, the same section passed to Carico_lingua_form.
        Scalings_Navigator_Aggiungi.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        Scalings_Navigator_Elimina.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Scalings_Navigator_EliminaInutilizzati.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)
        ImpostaNavigator(ScalingsNavigator)

    End Sub

#Region "Control events"

#Region "Limit lists"
    ''' <summary>
    ''' Each limit list copies the integer code of its selected item into the matching
    ''' SCALING_LIMIT_* box; Str gives a leading space for non-negative numbers, so code 3 becomes "
    ''' 3" and Trim turns it into "3".
    ''' </summary>
    Private Sub LimitTypeList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LimitTypeList.SelectedIndexChanged
        Dim codice As Integer
        LeggiValoreLista(LimitTypeList, codice)
        SCALING_LIMIT_CODE.Text = Trim(Str(codice))
    End Sub

    Private Sub LimitModeList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles LimitModeList.SelectedIndexChanged
        Dim codice As Integer
        LeggiValoreLista(LimitModeList, codice)
        SCALING_LIMIT_MODE.Text = Trim(Str(codice))
    End Sub

    Private Sub BPRANGEList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BPRANGEList.SelectedIndexChanged
        Dim codice As Integer
        LeggiValoreLista(BPRANGEList, codice)
        SCALING_LIMIT_BPRANGE.Text = Trim(Str(codice))
    End Sub
#End Region

#Region "Property scaling test"
    ''' <summary>
    ''' Outside editMode nothing is written, so changes made by binding or navigation leave the row
    ''' alone. Checked means type 2 (limits group on, formula group off) and unchecked means type 1;
    ''' the row is touched, and saveContinuous set, only when Type actually differs.
    ''' </summary>
    Private Sub SCALINGTYPE_2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SCALINGTYPE_2.CheckedChanged
        If Not editMode Then
            Exit Sub
        End If
        Dim CurrentScalingRow As DataRow
        ' The cast assumes the BindingSource has a current row backed by a DataRowView.
        CurrentScalingRow = CType(ScalingsNavigator.BindingSource.Current, System.Data.DataRowView).Row()
        If SCALINGTYPE_2.Checked() Then
            If Not CInt(CurrentScalingRow("Type")) = 2 Then
                CurrentScalingRow("Type") = 2
                saveContinuous = True
            End If
            SCALING_TYPE.Text = "2"
            Scaling_formula_data_group.Enabled = False
            Scaling_limits_data_group.Enabled = True
        Else
            If Not CInt(CurrentScalingRow("Type")) = 1 Then
                CurrentScalingRow("Type") = 1
                saveContinuous = True
            End If
            SCALING_TYPE.Text = "1"
            Scaling_limits_data_group.Enabled = False
            Scaling_formula_data_group.Enabled = True
        End If
        ' The description is rebuilt from the G1/O1/G2/O2 boxes using the type just written to
        ' SCALING_TYPE, so it must follow that assignment.
        frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(SCALING_TYPE.Text))
        schiudiTuttiIComandi()
    End Sub

    ''' <summary>
    ''' Mirror of the SCALINGTYPE_2 handler with the roles swapped. If both radios toggle together,
    ''' both handlers arrive at the same Type, and whichever runs second finds the value already
    ''' equal and changes nothing.
    ''' </summary>
    Private Sub SCALINGTYPE_1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SCALINGTYPE_1.CheckedChanged
        If Not editMode Then
            Exit Sub
        End If
        Dim CurrentScalingRow As DataRow
        CurrentScalingRow = CType(ScalingsNavigator.BindingSource.Current, System.Data.DataRowView).Row()
        If SCALINGTYPE_1.Checked() Then
            If Not CInt(CurrentScalingRow("Type")) = 1 Then
                CurrentScalingRow("Type") = 1
                saveContinuous = True
            End If
            SCALING_TYPE.Text = "1"
            Scaling_limits_data_group.Enabled = False
            Scaling_formula_data_group.Enabled = True
        Else
            If Not CInt(CurrentScalingRow("Type")) = 2 Then
                CurrentScalingRow("Type") = 2
                SCALING_TYPE.Text = "2"
                saveContinuous = True
            End If
            SCALING_TYPE.Text = "2"
            Scaling_formula_data_group.Enabled = False
            Scaling_limits_data_group.Enabled = True
        End If
        frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(SCALING_TYPE.Text))
        schiudiTuttiIComandi()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Renames the current scaling to nome_scaling and carries the new ID into every table that
    ''' refers to it. The saved cursor, the guard flag and the name box state are restored on each
    ''' of the three exit paths.
    ''' </summary>
    Sub validanuovonomescaling(ByVal nome_scaling As String)

        Dim cursore As Cursor = Cursor.Current


        If aggiornamentoNomeScalingInCorso Then
            Exit Sub
        Else
            aggiornamentoNomeScalingInCorso = True
        End If
        Scalings_Navigator_text.Enabled = Not aggiornamentoNomeScalingInCorso


        Dim nuovonome As String
        nuovonome = nome_scaling
        Dim currentIndex As Integer

        currentIndex = ScalingsNavigator.BindingSource.Position
        Dim CurrentScaling_ID As String
        ' The old ID is read from the list entry at Position rather than from Current.
        CurrentScaling_ID = CType(ScalingsNavigator.BindingSource.List(currentIndex), System.Data.DataRowView).Row("ID").ToString

        ' An exact match with the current ID is a no-op.
        If nuovonome = CurrentScaling_ID Then
            Cursor.Current = cursore
            aggiornamentoNomeScalingInCorso = False
            Scalings_Navigator_text.Enabled = Not aggiornamentoNomeScalingInCorso
            Exit Sub
        End If

        ' The duplicate lookup runs only when the names differ by more than letter case, so a
        ' rename such as "abc" to "ABC" goes straight to renaming. Single quotes are doubled for
        ' the filter syntax, so a'b becomes ID='a''b'.
        If nuovonome.ToUpper <> CurrentScaling_ID.ToUpper Then
            Dim filter As String = "ID='" & Replace(nuovonome, "'", "''") & "'"
            ' When another scaling already has this ID, message 11 is shown and the method returns
            ' with no row changed.
            If uTrovaRecord("CalibrationScalings", filter, nuovonome, CurrentScaling_ID) Then
                Dim messaggio() As String = {""}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, messaggio)
                Cursor.Current = cursore
                aggiornamentoNomeScalingInCorso = False
                Scalings_Navigator_text.Enabled = Not aggiornamentoNomeScalingInCorso
                Exit Sub
            End If
        End If

        Cursor.Current = Cursors.WaitCursor

        ' References are renamed while the old ID still identifies them. Only tables whose name
        ' contains "Calibration" are scanned, the scalings table itself excluded, and each of the
        ' four reference columns is handled only when that table has it. Matching is exact and
        ' case-sensitive.
        For Each tb As DataTable In DeviceDataSet.Tables
            If tb.TableName <> "CalibrationScalings" Then
                If tb.TableName.Contains("Calibration") Then
                    'rinomina tutte le occorrenze dello scaling nelle diverse tabelle delle calibrazioni
                    If tb.Columns.Contains("Var_ScalingID") Then
                        For Each dr As DataRow In tb.Rows
                            If StringaNonNull(dr, "Var_ScalingID") = CurrentScaling_ID Then
                                dr.BeginEdit()
                                dr("Var_ScalingID") = CStr(nuovonome)
                                dr.EndEdit()
                                saveContinuous = True
                            End If
                        Next
                    End If
                    If tb.Columns.Contains("BreakPoint1_ScalingID") Then
                        For Each dr As DataRow In tb.Rows
                            If StringaNonNull(dr, "BreakPoint1_ScalingID") = CurrentScaling_ID Then
                                dr.BeginEdit()
                                dr("BreakPoint1_ScalingID") = CStr(nuovonome)
                                dr.EndEdit()
                                saveContinuous = True
                            End If
                        Next
                    End If
                    If tb.Columns.Contains("BreakPoint2_ScalingID") Then
                        For Each dr As DataRow In tb.Rows
                            If StringaNonNull(dr, "BreakPoint2_ScalingID") = CurrentScaling_ID Then
                                dr.BeginEdit()
                                dr("BreakPoint2_ScalingID") = CStr(nuovonome)
                                dr.EndEdit()
                                saveContinuous = True
                            End If
                        Next
                    End If
                    If tb.Columns.Contains("BreakPoint3_ScalingID") Then
                        For Each dr As DataRow In tb.Rows
                            If StringaNonNull(dr, "BreakPoint3_ScalingID") = CurrentScaling_ID Then
                                dr.BeginEdit()
                                dr("BreakPoint3_ScalingID") = CStr(nuovonome)
                                dr.EndEdit()
                                saveContinuous = True
                            End If
                        Next
                    End If
                End If
            End If
        Next

        Dim dt As DataTable
        ' Channels is read without a Contains check, unlike VirtualChannels below, so this code
        ' expects that table to be present.
        dt = DeviceDataSet.Tables("Channels")
        For Each dr As DataRow In dt.Rows
            If StringaNonNull(dr, "Channel_ScalingID") = CurrentScaling_ID Then
                dr.BeginEdit()
                dr("Channel_ScalingID") = CStr(nuovonome)
                dr.EndEdit()
                saveContinuous = True
            End If
        Next

        If DeviceDataSet.Tables.Contains("VirtualChannels") Then
            Dim dtvc As DataTable
            dtvc = DeviceDataSet.Tables("VirtualChannels")
            For Each drvc As DataRow In dtvc.Rows
                If StringaNonNull(drvc, "VirtualChannel_ScalingID") = CurrentScaling_ID Then
                    drvc.BeginEdit()
                    drvc("VirtualChannel_ScalingID") = CStr(nuovonome)
                    drvc.EndEdit()
                    saveContinuous = True
                End If
            Next
        End If

        'rinomina lo scaling
        Dim aScalingList() As DataRow

        ' The scaling row is found by its old ID using the same quote escaping. Only the first
        ' match is renamed, and then the scaling list is refreshed.
        aScalingList = DeviceDataSet.Tables("CalibrationScalings").Select("ID='" & Replace(CurrentScaling_ID, "'", "''") & "'")
        If aScalingList.Length > 0 Then


            aScalingList(0).BeginEdit()
            aScalingList(0)("ID") = nome_scaling
            aScalingList(0).EndEdit()
            saveContinuous = True

            AggiornaListaScaling()

        End If

        ' Same restore sequence as the early exits, run after all tables have been updated.
        schiudiTuttiIComandi()
        Cursor.Current = cursore
        aggiornamentoNomeScalingInCorso = False
        Scalings_Navigator_text.Enabled = Not aggiornamentoNomeScalingInCorso


    End Sub

#Region "Navigator"


    ''' <summary>
    ''' Deletes the current scaling only when nothing refers to it. The method does nothing if the
    ''' table is missing or the list is empty. Otherwise the related objects are collected, and if
    ''' there are any, their factoryName values, joined by spaces, are shown after a line break in
    ''' message 13 and the row is kept.
    ''' </summary>
    Private Sub Scalings_Navigator_Elimina_Click(sender As System.Object, e As System.EventArgs) Handles Scalings_Navigator_Elimina.Click

        Dim tablename As String = "CalibrationScalings"

        If DeviceDataSet.Tables.Contains(tablename) = False Then
            Exit Sub
        End If


        If ScalingsNavigator.BindingSource.List.Count > 0 Then
            Dim CurrentCalibrationScalingRow As DataRow = CType(ScalingsNavigator.BindingSource.Current, System.Data.DataRowView).Row
            Dim CurrentCalibrationScaling_ID As String = CType(CurrentCalibrationScalingRow("ID"), String)
            Dim Unused As Boolean = True
            Dim messaggio As String = ""

            Dim callinglistarray As New List(Of _RelatedScaling)
            GET_SCALING_related_objects(DeviceDataSet, CurrentCalibrationScaling_ID, callinglistarray)

            Unused = callinglistarray.Count = 0

            If Not Unused Then
                ' The array's upper bound is Count - 1, so three related objects fill indices 0 to
                ' 2.
                Dim nomi_collegati(0 To callinglistarray.Count - 1) As String
                For cnt As Integer = 0 To callinglistarray.Count - 1
                    nomi_collegati(cnt) = callinglistarray(cnt).factoryName
                Next
                messaggio = Join(nomi_collegati, Chr(32))
                Dim varmsg() As String = {vbCrLf & messaggio}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 13, varmsg)
            Else
                ' DataRow.Delete marks the row for deletion in the dataset. The scaling list, the
                ' linked-scalings list and the search grid are then refreshed so the removed entry
                ' disappears from each.
                CurrentCalibrationScalingRow.Delete()
                saveContinuous = True

                schiudiTuttiIComandi()

                AggiornaListaScaling()
                AggiornaListaScalingCollegati()
                Ricerca_ScalingDataGridRows()

            End If

        End If
    End Sub

#End Region


End Class

End Namespace
