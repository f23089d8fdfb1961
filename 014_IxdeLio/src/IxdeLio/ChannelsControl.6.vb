' Adds and removes rows of the "Channels" table behind the CHANNELS_ALL grid, and keeps the delete
' button in step with the current row. While an add or delete runs, ModificheNonConfermate is set
' on the shared DB object and cleared again at the end. CanaliCambiatiNonConfermati selects the
' mode. When it is clear, only the last channel can be deleted, one at a time. When it is set,
' every selected row can be deleted, and the result is pushed through UpdateRecord and
' ChannelsSync. After each change, the grid is refilled, the channel is shown again and the delete
' button state is recomputed.
Imports DeviceEditor.frmDeviceEditor
Imports DorroLio.TemplateDatabase
Imports GallaNor.Utilities
Imports IxdeLio.WaitForms
Imports IxdeLio.AdcCorrection
Imports BRISATIX.Siit.Graphics
Imports CalneZa.FormAndControlModule
Imports IxdeLio.Shared
Imports DorroLio
Imports IxdeLio.ElaborazioneEsterna
Imports CalneZa
Imports BRISATIX.Siit

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Turns the delete button on or off for row index e (0-based). With an empty table it is
    ''' always off. When CanaliCambiatiNonConfermati is set it is always on. Otherwise it is on only
    ''' when e is the last row: with 5 rows, only e = 4 enables it.
    ''' </summary>
    Private Sub PulsanteAbilitazionePulsantiCanale(ByVal e As Integer)

        If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then

            If Not DB.GetDBO.CanaliCambiatiNonConfermati Then

                If e <> DeviceDataSet.Tables("Channels").Rows.Count - 1 Then

                    ChannelsNavigator_DeleteItem.Enabled = False

                Else

                    ChannelsNavigator_DeleteItem.Enabled = True

                End If
            Else
                ChannelsNavigator_DeleteItem.Enabled = True
            End If
        Else
            ChannelsNavigator_DeleteItem.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Asks for a count of new channels and appends that many blank rows. ModificheNonConfermate
    ''' stays True for the whole operation and is reset both on cancel and at the end.
    ''' </summary>
    Private Sub AggiungiCanaliAlle()

        DB.GetDBO.ModificheNonConfermate = True

        DisabilitaModifiche(CHANNELS_ALL)

        Dim linedacopiare As Integer
        Dim linedacopiare2 As Integer
        Dim InputValue As String
        Dim IsCanceled As Boolean = False
        Dim InputStringsToPass() As String

        ' The prompt accepts digits only and starts at "1". It repeats until the value is from 1
        ' to 100, so 0 or 150 asks again. Cancel leaves without changing the table.
        Do
            InputStringsToPass = New String() {}
            InputValue = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 1, InputStringsToPass, "1", "0123456789", IsCanceled, False)
            If IsCanceled Then
                DB.GetDBO.ModificheNonConfermate = False
                Return
            End If
        Loop While Val(InputValue) = 0 Or Val(InputValue) > 100

        ChannelsNavigator.Visible = False

        ' These are the first and last indexes the new rows will get. With 5 existing rows and
        ' input 3, they are 5 and 7.
        linedacopiare = DeviceDataSet.Tables("Channels").Rows.Count
        linedacopiare2 = DeviceDataSet.Tables("Channels").Rows.Count + CInt(Val(InputValue)) - 1

        Dim ii As Integer
        Dim nuovoIndice As Integer
        For ii = 1 To CInt(Val(InputValue))
            nuovoIndice = ChannelsFunctions.NewRowChannels(DeviceDataSet.Tables("Channels"), "", "", "", "", "", 1, 1, "", "", 0, 0.0, "", 0, 1, False, 0, True, "", False, False, False, False)
        Next


        ' New rows are selected only if the table already had rows before the append. Starting
        ' from an empty table, nothing is selected here.
        If DeviceDataSet.Tables("Channels").Rows.Count - Val(InputValue) > 0 Then

            CHANNELS_ALL.ClearSelection()
            For i As Integer = linedacopiare To linedacopiare2
                CHANNELS_ALL.Rows(i).Cells(CHANNELS_ALL.FirstDisplayedScrollingColumnIndex).Selected = True
            Next
            AggiornaSelezioneCanali()

        End If

        RiempiDataGridCanali()
        AggiornaColonneCanali()
        AggiornaIntestazioniCanali()

        UpdateRecord(True, True, "Channels", False, True)

        ' With pending channel changes, the grid is filled a second time, after UpdateRecord has
        ' run.
        If DB.GetDBO.CanaliCambiatiNonConfermati Then RiempiDataGridCanali()

        CorreggiRappresentazioneVerticalScrollBarDataGridView(CHANNELS_ALL)
        ' The scrollbar fix runs both before and after jumping to the newest row, so the bar
        ' reflects the final position.
        If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then VisualizzaCanale(DeviceDataSet.Tables("Channels").Rows.Count - 1, False)
        CorreggiRappresentazioneVerticalScrollBarDataGridView(CHANNELS_ALL)

        PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)

        ChannelsNavigator.Visible = True

        DB.GetDBO.ModificheNonConfermate = False

    End Sub


    ''' <summary>
    ''' Deletes channels. Without pending channel changes, only the current row is deleted, and only
    ''' if it is the last one. Otherwise message 29 is shown and the method returns before
    ''' ModificheNonConfermate is touched. With pending changes, every row that has a selected cell
    ''' is deleted after a Yes/No confirmation.
    ''' </summary>
    Private Sub DeleteRowFromChannels()

        If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then

            Dim lockstatus As Boolean

            If Not DB.GetDBO.CanaliCambiatiNonConfermati Then

                If IndiceRecordCanaleCorrenteBase0 <> DeviceDataSet.Tables("Channels").Rows.Count - 1 Then

                    Dim MessageStrings() As String = {""}
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 29, MessageStrings)
                    Return

                End If

            End If


            DB.GetDBO.ModificheNonConfermate = True

            DisabilitaModifiche(CHANNELS_ALL)

            'CANALE CORRENTE 
            Dim RowNumberInGrid As Integer = IndiceRecordCanaleCorrenteBase0

            If Not DB.GetDBO.CanaliCambiatiNonConfermati Then
                ChannelsFunctions.DeleteChannel(IndiceRecordCanaleCorrenteBase0)
            Else
                Dim InputStringsToPass() As String = {""}
                Dim LocalInputValue As String = ""

                Dim lista As New List(Of Integer)

                ' Several selected cells can share a row, so lista keeps each row index once.
                For i As Integer = 0 To CHANNELS_ALL.SelectedCells.Count - 1
                    If Not lista.Contains(CHANNELS_ALL.SelectedCells(i).RowIndex) Then

                        Dim rowIndex As Integer = CHANNELS_ALL.SelectedCells(i).RowIndex
                        lista.Add(rowIndex)
                        Dim dr As DataRow = CType(CHANNELS_ALL.Rows(rowIndex).DataBoundItem, DataRowView).Row
                        If dr.Table.Columns.Contains("Tabadr") Then
                            LocalInputValue &= vbCrLf & "[" & CType(dr.Item("TabAdr"), String) & "] "

                        End If
                        LocalInputValue &= CType(dr.Item("FactoryName"), String)


                    End If
                Next


                LocalInputValue &= vbCrLf

                ReDim InputStringsToPass(0)
                InputStringsToPass(0) = CStr(lista.Count)

                ' The prompt shows the number of distinct rows, and the default button is No.
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 3, InputStringsToPass) = MsgBoxResult.Yes Then
                    lista.Sort()

                    ' Rows are deleted from the highest index down, so the indexes still waiting
                    ' in lista keep pointing at the right rows. Rows already marked Deleted are
                    ' skipped.
                    For i As Integer = lista.Count - 1 To 0 Step -1
                        Dim value As Integer = lista(i)


                        If Not DeviceDataSet.Tables("Channels").Rows(value).RowState = DataRowState.Deleted Then
                            Dim row As DataRow = CType(CHANNELS_ALL.Rows(value).DataBoundItem, DataRowView).Row
                            row.Delete()

                        End If


                    Next
                    DeviceDataSet.Tables("Channels").AcceptChanges()

                End If

            End If


            ChannelsNavigator.Visible = False
            ' Events are suspended while changes are committed. The returned state is then
            ' restored, so an outer suspension is kept.
            If DeviceDataSet.Tables("Channels").Columns.Contains("TabAdr") Then
                Dim newTabAdr As Integer = -1
                lockstatus = SospendiEventiCanali(True)

                DeviceDataSet.Tables("Channels").AcceptChanges()

                SospendiEventiCanali(lockstatus)


                AggiornaBindingCanali(True)
                ' TabAdr is renumbered to match each row's position. For example, after deleting
                ' the middle of three rows, the values 0 and 2 become 0 and 1.
                For i As Integer = 0 To DeviceDataSet.Tables("Channels").Rows.Count - 1

                    If Not (CInt(DeviceDataSet.Tables("Channels").Rows(i)("TabAdr")) = i) Then

                        DeviceDataSet.Tables("Channels").Rows(i)("TabAdr") = i


                    End If

                Next
            End If

            ' This commits the TabAdr renumbering, again with channel events suspended.
            lockstatus = SospendiEventiCanali(True)
            DeviceDataSet.Tables("Channels").AcceptChanges()
            SospendiEventiCanali(lockstatus)

            AggiornaBindingCanali(True)

            RiempiDataGridCanali()
            AggiornaColonneCanali()
            AggiornaIntestazioniCanali()
            AggiornaBindingCanali(True)
            RiempiDataGridCanali()

            ' Only in pending-changes mode is the record updated and the external channels synced.
            If DB.GetDBO.CanaliCambiatiNonConfermati Then
                UpdateRecord(False, False, "Channels", False, True)
                ChannelsSync.AggiornaCanaliEsterni()

            End If

            ChannelsFunctions.SelezionaPrimaCella()
            ChannelsFunctions.AggiornaStatoCanali(DB.GetDBO.CanaliCambiatiNonConfermati)
            If DB.GetDBO.CanaliCambiatiNonConfermati Then ChannelsSync.AggiornaVisualizzazione()


            CorreggiRappresentazioneVerticalScrollBarDataGridView(CHANNELS_ALL)

            ' If the saved index is now past the end, the last row is shown instead. Deleting
            ' index 3 of 4 rows shows index 2. An empty table shows nothing.
            If RowNumberInGrid < DeviceDataSet.Tables("Channels").Rows.Count Then
                VisualizzaCanale(RowNumberInGrid, False)
            Else
                If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then
                    RowNumberInGrid = DeviceDataSet.Tables("Channels").Rows.Count - 1
                    VisualizzaCanale(RowNumberInGrid, False)

                End If

            End If

            ChannelsNavigator.Visible = True
            CorreggiSelezioneVerticalScrollBarDataGridView(CHANNELS_ALL)
            CorreggiRappresentazioneVerticalScrollBarDataGridView(CHANNELS_ALL)

            PulsanteAbilitazionePulsantiCanale(IndiceRecordCanaleCorrenteBase0)

        End If

        DB.GetDBO.ModificheNonConfermate = False

    End Sub

End Class
End Namespace
