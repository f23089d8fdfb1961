' Lets the user copy field values from one chosen channel onto every channel selected in the grid,
' and refreshes a few channel bar items from the current channel row.
' ApriEreditarietaCanaliSelezionati collects the selected rows and narrows the list of copyable
' fields. It then builds a list of candidate source channels that leaves out the selected ones,
' and shows it in a modal form. After that it copies the allowed fields from the chosen source
' into each selected row and accepts the table changes. The shared flag EREDITARIETA_DALLA_GRIGLIA
' is True from the point the selection is known until either return path resets it. The bar update
' methods index the Channels table with IndiceRecordCanaleCorrenteBase0, so that index must point
' at an existing row before they run.
Imports CalneZa

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits UserControl

    ''' <summary>
    ''' Does nothing when the Channels table is empty or no grid cell is selected. Otherwise the
    ''' field list shown in the form depends on LoggerModificabile and Using_ELF_For_Validation.
    ''' </summary>
    Private Sub ApriEreditarietaCanaliSelezionati()

        Dim listadaEreditareCanaliNelFiltroOK() As String = New String() {}

        ' When this becomes True, no single source row could be resolved, and the copy step
        ' further down is skipped entirely.
        Dim CanaliInListaModificatiNelFiltroOK As Boolean = False

        If DeviceDataSet.Tables("Channels").Rows.Count = 0 Then
            Exit Sub
        End If

        If GetChannelsControl().CHANNELS_ALL.SelectedCells.Count = 0 Then
            Exit Sub
        End If
        Dim fp As Integer
        Dim RigheSelezionate As New List(Of Integer)
        Dim RigheRimosse As New List(Of Integer)

        ' SelectedCells holds one entry per cell, so rows are deduplicated by index. For example,
        ' three cells on row 4 and two on row 7 give RigheSelezionate {4, 7}. These grid indices
        ' are later used directly as Channels table row indices, so this relies on the grid rows
        ' matching the table rows by position.
        For k As Integer = 0 To GetChannelsControl().CHANNELS_ALL.SelectedCells.Count - 1
            Dim ir As Integer
            Dim Addr As Integer

            If Not RigheSelezionate.Contains(GetChannelsControl().CHANNELS_ALL.SelectedCells(k).RowIndex) Then
                ir = GetChannelsControl().CHANNELS_ALL.SelectedCells(k).RowIndex
                RigheSelezionate.Add(ir)

                Addr = GetChannelsControl().CHANNELS_ALL.Rows(ir).Cells("TabAdr").Value
                ' The TabAdr of each selected row is kept so that those channels can be removed
                ' from the source list, which stops a channel being offered as its own source.
                RigheRimosse.Add(Addr)
            End If
        Next

        If RigheSelezionate.Count = 0 Then
            Exit Sub
        End If

        ' From here on, every return path must set this flag back to False.
        EREDITARIETA_DALLA_GRIGLIA = True

        fp = RigheSelezionate(0)

        Dim NuoveRigheSelezionate() As DataRow
        Dim FormListEridita As FrmListaOggettiDaEreditare

        ' An upper bound of -1 gives an empty array until a source row is found.
        ReDim NuoveRigheSelezionate(-1)

        FormListEridita = New FrmListaOggettiDaEreditare

        Call EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, FormListEridita, "frmListaStringhePlain", True)
        FormListEridita.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SOURCE", Nothing)

        FormListEridita.My_FieldList = New DataTable
        ' Works on a copy, so the deletions below do not touch the dataset's field settings table.
        FormListEridita.My_FieldList = DeviceDataSet.Tables("Channels_FieldSettings").Copy

        ' Adds a display column holding each field's translated name, which the form shows as a
        ' header column.
        FormListEridita.My_FieldList.Columns.Add("TranslatedName", Type.GetType("System.String"))
        For Each Rowq As DataRow In FormListEridita.My_FieldList.Rows
            Rowq("TranslatedName") = NomeCampoTradotto("Channels", Rowq("Name"))
        Next

        ' A row is deleted and the loop is left at once, because the collection must not change
        ' while For Each enumerates it. AcceptChanges then removes the deleted row for good. The
        ' pass repeats until one finds nothing, so removing n rows takes n+1 passes.
        Do
            Dim DeleteColumn As Boolean = False
            For Each Rowq As DataRow In FormListEridita.My_FieldList.Rows
                If DeviceDataSet.Tables("Channels").Columns.Contains(Rowq("Name")) = False Then
                    Rowq.Delete()
                    DeleteColumn = True
                    Exit For
                End If
            Next
            FormListEridita.My_FieldList.AcceptChanges()

            If DeleteColumn = False Then
                Exit Do
            End If
        Loop

        ' The same one-delete-per-pass pattern, here dropping the three logger fields.
        If LoggerModificabile() = False Then
            'Il campo logger non è modificabile se c'è un log assegnato
            Do
                Dim DeleteColumn As Boolean = False
                For Each Rowq As DataRow In FormListEridita.My_FieldList.Rows
                    Select Case CStr(Rowq("Name"))
                        Case "Logger", "LoggerMaxPer", "LoggerNBytes"
                            Rowq.Delete()
                            DeleteColumn = True
                            Exit For

                        Case Else

                    End Select
                Next
                FormListEridita.My_FieldList.AcceptChanges()
                If DeleteColumn = False Then
                    Exit Do
                End If
            Loop
        End If

        If Using_ELF_For_Validation = True Then
            'Se ELF, nascondo anche i campi ELF visto che ciò comporta di cambiare le dimensioni
            Dim UsaMaxSize As Boolean = False
            ' UsaMaxSize stays True only if both columns exist and every selected row has IsArray
            ' True. For example, selecting two array channels and one scalar channel makes it
            ' False, so UseMaxSize is hidden as well.
            If DeviceDataSet.Tables("Channels").Columns.Contains("IsArray") And DeviceDataSet.Tables("Channels").Columns.Contains("UseMaxSize") Then
                UsaMaxSize = True
                For i As Integer = 0 To RigheSelezionate.Count - 1
                    Dim indiceRow As Integer = RigheSelezionate(i)
                    If CBool(DeviceDataSet.Tables("Channels").Rows(indiceRow)("IsArray")) = False Then
                        UsaMaxSize = False
                        Exit For
                    End If
                Next
            End If

            Do
                Dim DeleteColumn As Boolean = False
                For Each Rowq As DataRow In FormListEridita.My_FieldList.Rows
                    Select Case CStr(Rowq("Name"))

                        ' In ELF mode, address, size, type, range and validation fields are never
                        ' offered for copying.
                        Case "TabAdr", "NByte", "Signed", "ELFVarType", "Min", "Max", "Validated", "IsArray", "Address", "NByteSingleValue"
                            Rowq.Delete()
                            DeleteColumn = True
                            Exit For

                        Case "UseMaxSize"
                            If UsaMaxSize = False Then
                                Rowq.Delete()
                                DeleteColumn = True
                                Exit For
                            End If

                        Case Else

                    End Select
                Next
                FormListEridita.My_FieldList.AcceptChanges()
                If DeleteColumn = False Then
                    Exit Do
                End If
            Loop

        Else
            'Se non ELF via automatismi del default visto che la grglia viene aggiornata
            Do
                Dim DeleteColumn As Boolean = False
                For Each Rowq As DataRow In FormListEridita.My_FieldList.Rows
                    Select Case CStr(Rowq("Name"))
                        ' Outside ELF mode, the validation, array, ELF type, export and
                        ' oscilloscope fields are dropped instead.
                        Case "Validated", "IsArray", "UseMaxSize", "ELFVarType", "Exportable", "Oscilloscope"
                            Rowq.Delete()
                            DeleteColumn = True
                            Exit For

                        Case Else

                    End Select
                Next
                FormListEridita.My_FieldList.AcceptChanges()
                If DeleteColumn = False Then
                    Exit Do
                End If
            Loop
        End If


        ' A 3x2 array: column 0 holds the DataTable column key and column 1 holds its localized
        ' header text.
        ReDim FormListEridita.My_FieldColumnNamesToShow(2, 1)
        FormListEridita.My_FieldColumnNamesToShow(0, 0) = "Inheritable"
        FormListEridita.My_FieldColumnNamesToShow(0, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_INHERITABLE", Nothing)

        FormListEridita.My_FieldColumnNamesToShow(1, 0) = "TranslatedName"
        FormListEridita.My_FieldColumnNamesToShow(1, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_FIELDNAME", Nothing)
        FormListEridita.My_FieldColumnNamesToShow(2, 0) = "Content"
        FormListEridita.My_FieldColumnNamesToShow(2, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_CONTENT", Nothing)

        ' Called only after My_FieldList and the header array have been filled.
        Call FormListEridita.CaricaCampi()


        FormListEridita.My_RecordsCount = 0
        ' Cleared so that, after the dialog closes, a Nothing record means no source was chosen.
        FormListEridita.My_Record = Nothing

        FormListEridita.My_List = New DataTable

        Dim FiltroRicerca As String

        ' Only channels with a non-empty FactoryName are candidates, and in ELF mode only
        ' validated ones.
        FiltroRicerca = "(FactoryName <> '')"

        If Using_ELF_For_Validation Then
            'Per le ELF il filtro standard è settato sui soli validati
            FiltroRicerca &= " AND (Validated=true)"
        End If

        FormListEridita.My_VariableListRowfilter = ""
        ' The candidate list is a copy of the Channels table, so the removals below leave the
        ' dataset rows intact.
        FormListEridita.My_List = DeviceDataSet.Tables("Channels").Copy

        Call CalneZa.DataSetUtilitiesModule.DataTableSelect(FormListEridita.My_List, FiltroRicerca)

        ' For each selected TabAdr, only the first matching row is removed from the candidate
        ' list.
        For j As Integer = 0 To RigheRimosse.Count - 1
            Dim tabadr As Integer
            Dim IrToRemove() As DataRow

            tabadr = RigheRimosse(j)
            IrToRemove = FormListEridita.My_List.Select("TabAdr=" & tabadr.ToString.Trim)
            If IrToRemove.Length > 0 Then
                FormListEridita.My_List.Rows.Remove(IrToRemove(0))
            End If
        Next

        FormListEridita.My_List.AcceptChanges()

        ' With no candidates left, the form is disposed and the flag is reset before returning, so
        ' no dialog appears.
        If FormListEridita.My_List.Rows.Count = 0 Then
            FormListEridita.Dispose()
            EREDITARIETA_DALLA_GRIGLIA = False
            Exit Sub
        End If

        FormListEridita.My_ColumnNameToSort = "FactoryName"

        ' ELF mode lists candidates by FactoryName alone, while other modes show TabAdr and
        ' FactoryName.
        If Using_ELF_For_Validation = True Then
            ReDim FormListEridita.My_ColumnNamesToShowInTheVariableList(0, 1)
            FormListEridita.My_ColumnNamesToShowInTheVariableList(0, 0) = "FactoryName"
            FormListEridita.My_ColumnNamesToShowInTheVariableList(0, 1) = NomeCampoTradotto("Channels", "FactoryName")
        Else
            ReDim FormListEridita.My_ColumnNamesToShowInTheVariableList(1, 1)
            FormListEridita.My_ColumnNamesToShowInTheVariableList(0, 0) = "TabAdr"
            FormListEridita.My_ColumnNamesToShowInTheVariableList(0, 1) = NomeCampoTradotto("Channels", "TabAdr")
            FormListEridita.My_ColumnNamesToShowInTheVariableList(1, 0) = "FactoryName"
            FormListEridita.My_ColumnNamesToShowInTheVariableList(1, 1) = NomeCampoTradotto("Channels", "FactoryName")
        End If

        ' The last source name is kept in NomiSorgentiEreditarieta(0) across calls and written
        ' back after the dialog if the form returns a non-empty name.
        FormListEridita.My_SourceName = NomiSorgentiEreditarieta(0)

        Call FormListEridita.CaricaValoriEreditari()

        Dim ST As Boolean
        ' The previous value is saved and restored, not forced to False, so a caller that had
        ' already suppressed SelectedIndexChanged keeps it suppressed.
        ST = AvoidSelectedIndexChanged

        AvoidSelectedIndexChanged = True

        FormListEridita.ShowDialog(frmDeviceEditor)

        AvoidSelectedIndexChanged = ST

        If FormListEridita.My_SourceName <> "" Then
            NomiSorgentiEreditarieta(0) = FormListEridita.My_SourceName
        End If

        If FormListEridita.My_Record Is Nothing = False Then

            ' The field list, possibly edited in the dialog, is handed back for the Channels table
            ' before any value is copied.
            Call SalvaImpostazioniCampi(FormListEridita.My_FieldList, "Channels")

            If Using_ELF_For_Validation = True Then
                Dim FiltroS As String

                ' Single quotes are doubled for the filter literal, so a name such as Tank'A
                ' becomes 'Tank''A'.
                FiltroS = "(FactoryName = '" & CStr(FormListEridita.My_Record(0)("FactoryName")).Replace("'", "''") & "') AND (Validated=true)"

                NuoveRigheSelezionate = DeviceDataSet.Tables("Channels").Select(FiltroS)

                ' If narrowing does not leave exactly one row, the source is ambiguous or missing,
                ' and the copy is cancelled.
                Call RiduciRigheInBaseACase2(NuoveRigheSelezionate, "FactoryName", FormListEridita.My_Record(0)("FactoryName"), True)

                If NuoveRigheSelezionate.Length <> 1 Then
                    CanaliInListaModificatiNelFiltroOK = True
                End If

            Else

                Dim FiltroS As String

                ' Outside ELF mode, the source row is found by its TabAdr.
                FiltroS = "TabAdr=" & CStr(FormListEridita.My_Record(0)("Tabadr"))

                NuoveRigheSelezionate = DeviceDataSet.Tables("Channels").Select(FiltroS)
            End If
        Else
            'Se sorgente viene cancellata (non dovrebbe succedere, non è possibile dalla lista)

            CanaliInListaModificatiNelFiltroOK = True
        End If


        'Propago le modifiche nelle righe della griglia e nella lista DBDati
        If CanaliInListaModificatiNelFiltroOK = False Then
            For i As Integer = 0 To RigheSelezionate.Count - 1
                Dim indiceRow As Integer = RigheSelezionate(i)

                ' Any column whose name contains "TabAdr" (InStr returns 0 when it is absent) is
                ' never overwritten. Other columns are copied only if they are still in the
                ' narrowed field list and CampoEreditabile allows them.
                For Each Column As DataColumn In DeviceDataSet.Tables("Channels").Columns
                    If InStr(Column.ColumnName, "TabAdr") = 0 Then
                        Dim ColumnExists As Boolean
                        ColumnExists = False
                        For Each QVar As DataRow In FormListEridita.My_FieldList.Rows
                            If CStr(QVar("Name")) = Column.ColumnName Then
                                ColumnExists = True
                                Exit For
                            End If
                        Next

                        If ColumnExists = True And CampoEreditabile("Channels", Column.ColumnName) = True Then
                            DeviceDataSet.Tables("Channels").Rows(indiceRow)(Column) = NuoveRigheSelezionate(0)(Column)
                        End If
                    End If
                Next

                Dim CampiAggiornati As Boolean

                ' After the copy, validation is recomputed and the ELF fields are realigned for
                ' each row. CampiAggiornati is passed to AllineaCampiELF and then to
                ' AggiornaStatoRigaCanale, so the second call sees whatever the first leaves in
                ' it.
                Call ValidatoDiConseguenzaAutomatica(True, DeviceDataSet.Tables("Channels").Rows(indiceRow), DeviceDataSet, False)

                Call AllineaCampiELF(Using_ELF_For_Validation, DeviceDataSet.Tables("Channels").Rows(indiceRow), CampiAggiornati)
                Call AggiornaStatoRigaCanale(DeviceDataSet.Tables("Channels").Rows(indiceRow), CampiAggiornati)

            Next
            ' Grid events are switched off before the table accepts its changes.
            Call DisabilitaEventiGriglia(True)

            Dim ST2 As Boolean

            ' SospendiEventiCanali returns the previous suspension state, which is restored right
            ' after AcceptChanges.
            ST2 = SospendiEventiCanali(True)

            DeviceDataSet.Tables("Channels").AcceptChanges()

            Call SospendiEventiCanali(ST2)
        End If

        FormListEridita.Dispose()

        GC.Collect()

        ' Reset on the normal path, matching the reset on the early return when no candidates
        ' remain.
        EREDITARIETA_DALLA_GRIGLIA = False


    End Sub

    Private Sub FiltratoChannel_Click(sender As Object, e As EventArgs) Handles FiltratoChannel.Click

    End Sub

    Private Sub ChannelsNavigator_Links_Click(sender As Object, e As EventArgs) Handles ChannelsNavigator_Links.Click
        ' PreparaFormLink is called before and after the modal links form, with True as the second
        ' argument only on the second call.
        Call PreparaFormLink(True, False)

        Dim My_LinksForm As New FrmElencoLink

        My_LinksForm.ShowDialog()
        My_LinksForm.Dispose()

        Call PreparaFormLink(True, True)

    End Sub

    Private Sub FiltroVuoto_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub LinkVuoto_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Updates bar item 33 with the current channel's Format. A DBNull Format leaves the item
    ''' unchanged.
    ''' </summary>
    Private Sub AggiornaFormatoCanale()

        If IsDBNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Format")) = False Then
            GetChannelsControl().ChannelsBar.ChangeItem(33, Nothing, CStr(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Format")), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' For MinGraph, MaxGraph, Min and Max in turn, a DBNull value is first replaced by 0 in the
    ''' row itself and then shown in its bar item. For example, a null Min writes 0 into the row,
    ''' and item 21 shows "0". This changes the row's data, not only the display.
    ''' </summary>
    Private Sub AggiornaLimitiCanale()

        If IsDBNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MinGraph")) = False Then

        Else
            DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MinGraph") = 0

        End If
        GetChannelsControl().ChannelsBar.ChangeItem(22, Nothing, CStr(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MinGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MaxGraph")) = False Then

        Else
            DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MaxGraph") = 0

        End If
        GetChannelsControl().ChannelsBar.ChangeItem(25, Nothing, CStr(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("MaxGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Min")) = False Then

        Else
            DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Min") = 0

        End If
        GetChannelsControl().ChannelsBar.ChangeItem(21, Nothing, CStr(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Min")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Max")) = False Then

        Else
            DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Max") = 0

        End If
        GetChannelsControl().ChannelsBar.ChangeItem(26, Nothing, CStr(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Max")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

    End Sub

    ''' <summary>
    ''' Visibility level 1 passes True as the sixth argument for bar items 23, 24 and 35, and any
    ''' other level passes False for the same three items.
    ''' </summary>
    Public Sub DeterminaVisibilityDefaultCanale()
        Select Case LivelloVisibilitaDefault()
            Case 1
                Call ChannelsBar.ChangeItem(23, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                Call ChannelsBar.ChangeItem(24, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                Call ChannelsBar.ChangeItem(35, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            Case Else
                Call ChannelsBar.ChangeItem(23, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                Call ChannelsBar.ChangeItem(24, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                Call ChannelsBar.ChangeItem(35, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End Select

    End Sub

End Class
End Namespace
