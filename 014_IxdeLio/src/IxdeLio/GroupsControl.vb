' Edits the Groups table of the shared DeviceDataSet and decides which channels and calibration
' objects belong to each group. Each object row keeps its groups as a semicolon-separated,
' upper-case list in its GroupID column. The group grid and GroupsNavigator pick the current
' group. Any change of current group, sort order or tab visibility rebuilds the two side lists
' (objects in the current group, objects in no group) and the notes box. Add, rename, delete,
' visibility and move actions change DeviceDataSet rows and then call SetChangedflag and
' AggiornaVisualizzazioneDati. Double-click or Enter on a side-list row jumps to that object's own
' tab and record.
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.FormAndControlModule
Imports CalneZa.DataSetUtilitiesModule
Imports IxdeLio.DeviceEditorObjectsFacility
Imports IxdeLio.GeneralFunctionsModule

Namespace IxdeLio
Public Class GroupsControl

    ''' <summary>
    ''' Re-entry guard taken by Cambio_ID_Di_Gruppo and GROUP_VISIBLE_Validating for the length of
    ''' their work, so while one runs the other returns at once. Every exit path of both methods
    ''' resets it to False; a return that skipped the reset would leave both handlers blocked.
    ''' </summary>
    Private CambioInCorso As Boolean

    Public Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Hooks the PreviewKeyDown handling onto the search box's inner control. The KeyDown
        ' handler further down runs the actual search on Enter.
        AddHandler RICERCATO_Group.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown
        RICERCATO_Group.ToolTipText = RicercaToolTipText
        ' Order matters here. The designer controls must exist before handlers and tooltips are
        ' attached. The language texts are loaded before the navigator captions are set from the
        ' same text set. FormCaricata is set last, so the navigator TextChanged handler stays idle
        ' until setup is complete.
        ImpostaControllo(Me)

        ' Carico lingua
        Call Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        GroupsNavigator.Visible = True
        ' The three navigator buttons take their captions from the frmDeviceEditor text set, so
        ' they follow the selected language.
        Groups_Navigator_Aggiungi.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        Groups_Navigator_Elimina.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Groups_Navigator_EliminaInutilizzati.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)

        ImpostaNavigator(GroupsNavigator)
        FormCaricata = True
    End Sub

    ''' <summary>
    ''' Runs whenever the navigator's text changes, which is how a change of current group reaches
    ''' this control. It rebuilds both side lists, the notes and the grid settings for the new
    ''' group.
    ''' </summary>
    Private Sub Groups_Navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Groups_Navigator_text.TextChanged

        ' The ApplicationReady and FormCaricata test keeps the handler idle during startup and
        ' while the constructor is still running.
        If Not StartupModule.ApplicationReady OrElse Not FormCaricata Then Exit Sub

        Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Call Aggiorna_Note()
        Call CaricaImpostazioniDataGrid()

    End Sub

    Private Sub Groups_Navigator_text_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_text.Click
    End Sub

    ''' <summary>
    ''' Deletes the current group, but only when no object still refers to it; otherwise it shows a
    ''' message naming the objects that use it.
    ''' </summary>
    Private Sub Groups_Navigator_Elimina_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_Elimina.Click

        Dim TabellaIdx As String = "Groups"
        Dim CampoIDX As String = ""
        Dim Ricordo As DataRow
        Dim IDToDelete As String

        ' Without a Groups table the handler returns at once. With an empty binding list only the
        ' final grid-settings reload runs.
        If DeviceDataSet.Tables.Contains(TabellaIdx) = False Then Exit Sub
        If GroupsNavigator.BindingSource.List.Count > 0 Then
            ' Ricordo is the row behind the current binding position; its ID is the group to
            ' delete.
            Ricordo = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
            IDToDelete = Ricordo("ID")
            Dim weakcheck As Boolean = True
            Dim DescriptorList As String = ""
            Dim Lista_Successivo As List(Of DatiRicerca) = New List(Of DatiRicerca)
            Dim Lista_Precedente As List(Of DatiRicerca) = New List(Of DatiRicerca)
            ' Fills Lista_Successivo with the objects linked to IDToDelete. Only the length and
            ' names of that list are used by this handler.
            Call OttieniInformazioniCollegamento(IDToDelete, Lista_Successivo, Lista_Precedente, True)
            ' weakcheck is True when no linked object was found, which is the only case in which
            ' the row is deleted.
            weakcheck = Lista_Successivo.Count = 0
            If Not weakcheck Then
                Dim Collegamenti(Lista_Successivo.Count - 1) As String
                For i As Integer = 0 To Lista_Successivo.Count - 1
                    Collegamenti(i) = Lista_Successivo(i).GrupponeOutput
                Next
                ' The linked objects' names are joined with spaces and placed after a line break
                ' as the message argument. Example: linked objects CH_A and CH_B give a line break
                ' followed by "CH_A CH_B".
                DescriptorList = Join(Collegamenti, " ")
                Dim msgboxstring() As String = {vbCrLf & DescriptorList}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DictionaryMessageEditor.MSG8, msgboxstring)
            Else
                ' Delete marks an existing row as deleted, while a row added since the last
                ' AcceptChanges is removed at once. The side lists and notes are then rebuilt for
                ' whichever group is current after the delete.
                Ricordo.Delete()
                Call SetChangedflag(True)
                Call AggiornaVisualizzazioneDati()
                Call OpzioniSalvaStruttura()
                Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
                Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
                Call Aggiorna_Note()
                Call CaricaImpostazioniDataGrid()
            End If
        End If

        ' Runs on every path except a missing Groups table, including a refused delete.
        Call CaricaImpostazioniDataGrid()

    End Sub

    ''' <summary>
    ''' Gestisce la popolazione del DataGrid Outputs
    ''' </summary>
    ''' <remarks></remarks>
    Sub Aggiorna_ListaOggettiCollegatiAQuestoGruppo()

        ' Rebuilds this grid from scratch on every call. The grid is hidden while its columns and
        ' rows are recreated and shown again at the end. TableName is a hidden column holding the
        ' raw table name, which AttivaOggetto and spostaingruppo_Click switch on.
        ' TableTranslatedName shows the translated tab caption for the same table.
        GroupRelatedObjectsList.Visible = False
        GroupRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        GroupRelatedObjectsList.Rows.Clear()
        GroupRelatedObjectsList.Columns.Clear()
        GroupRelatedObjectsList.Columns.Add("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing))
        GroupRelatedObjectsList.Columns.Add("TableName", "")
        GroupRelatedObjectsList.Columns("TableName").Visible = False
        GroupRelatedObjectsList.Columns.Add("TableTranslatedName", GetLangItem("frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing))
        GroupRelatedObjectsList.Columns.Add("Descriptor", GetLangItem("frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing))
        GroupRelatedObjectsList.Columns.Add("Offset", GetLangItem("frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing))

        ' Translated tab captions for the six object kinds are looked up once per rebuild, not
        ' once per row.
        Dim txt1, txt2, txt4, txt5, txt6, txt7 As String

        txt1 = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
        txt2 = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
        txt4 = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        txt5 = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
        txt6 = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
        txt7 = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)

        ' When the application is not ready, or no group is current, the grid keeps only its
        ' headers. The nested tests check each step from the navigator to the current row before
        ' the cast to DataRowView.
        If StartupModule.ApplicationReady = True Then

            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then
                    If GroupsNavigator.BindingSource.Current IsNot Nothing Then

                        Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                        Dim GroupID As String = Ricordo("ID")

                        If GroupID <> "" Then

                            Dim Lista_Successivo As List(Of DatiRicerca) = New List(Of DatiRicerca)
                            Dim Lista_Precedente As List(Of DatiRicerca) = New List(Of DatiRicerca)
                            ' Fills Lista_Successivo with the objects whose group list contains
                            ' GroupID. The order of that list becomes the grid's row order.
                            Call OttieniInformazioniCollegamento(GroupID, Lista_Successivo, Lista_Precedente, False)

                            GroupRelatedObjectsList.Rows.Clear()
                            If Lista_Successivo.Count > 0 Then
                                ' All rows are created up front and then filled by index. nriga
                                ' starts at -1 and is incremented before use, so list item k lands
                                ' in row k.
                                GroupRelatedObjectsList.Rows.Add(Lista_Successivo.Count)
                                Dim nriga As Integer = -1
                                For Each it As DatiRicerca In Lista_Successivo
                                    nriga += 1
                                    ' An object is painted gray when its descriptor is neither
                                    ' empty nor CurrentCalibrationTypeID. Example: with
                                    ' CurrentCalibrationTypeID "T1", descriptors "T1" and "" stay
                                    ' white and "T2" turns gray. AttivaOggetto refuses to jump
                                    ' from a gray cell.
                                    Dim weakcheck As Boolean = (it.AttributoOutput = CurrentCalibrationTypeID) Or (it.AttributoOutput = "")

                                    For Each cell As DataGridViewCell In GroupRelatedObjectsList.Rows(nriga).Cells
                                        If weakcheck = False Then
                                            cell.Style.BackColor = Color.Gray
                                        Else
                                            cell.Style.BackColor = Color.White
                                        End If
                                    Next
                                    GroupRelatedObjectsList.Rows(nriga).Cells("FactoryName").Value = it.GrupponeOutput
                                    GroupRelatedObjectsList.Rows(nriga).Cells("TableName").Value = it.NomeParentTable
                                    GroupRelatedObjectsList.Rows(nriga).Cells("Descriptor").Value = it.AttributoOutput
                                    ' Channels show their OffsetTable and every calibration table
                                    ' shows its OffsetLogico. AttivaOggetto later compares this
                                    ' value with TabAdr for channels and with OffsetByte for the
                                    ' other kinds. A table name not listed here leaves the caption
                                    ' and offset cells unset.
                                    Select Case (it.NomeParentTable)
                                        Case "Channels"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt1
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetTable

                                        Case "CalibrationValues"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt2
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetLogico
                                        Case "CalibrationSharedAxes"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt4
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetLogico
                                        Case "CalibrationCurves"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt5
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetLogico
                                        Case "CalibrationMaps"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt6
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetLogico
                                        Case "CalibrationCuboids"
                                            GroupRelatedObjectsList.Rows(nriga).Cells("TableTranslatedName").Value = txt7
                                            GroupRelatedObjectsList.Rows(nriga).Cells("Offset").Value = it.OffsetLogico

                                    End Select
                                Next
                            End If
                        End If
                    End If
                End If
            End If

        Else
            ' When the application is not ready, only the rows are cleared; the freshly built
            ' columns remain.
            GroupRelatedObjectsList.Rows.Clear()
        End If
        ' The Delete button is enabled only while Groups has rows. Select with no filter returns
        ' every current (not deleted) row, so its length is the live row count.
        If GetGroupsControl() IsNot Nothing Then GetGroupsControl().Groups_Navigator_Elimina.Enabled = (DeviceDataSet.Tables("Groups").Select.Length > 0)

        ' Sizing is applied after the rows are filled. AutoSizeColumnsMode was set to None at the
        ' top, so each column's own mode or fixed width takes effect.
        GroupRelatedObjectsList.Columns("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        GroupRelatedObjectsList.Columns("TableTranslatedName").Width = 70
        GroupRelatedObjectsList.Columns("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        GroupRelatedObjectsList.Columns("Offset").Width = 60

        GroupRelatedObjectsList.Visible = True

    End Sub

    ''' <summary>
    ''' Copies the current group's Notes field into the notes box. With no current group, or before
    ''' the application is ready, the box keeps its previous text.
    ''' </summary>
    Sub Aggiorna_Note()

        If StartupModule.ApplicationReady = True Then

            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then
                    If GroupsNavigator.BindingSource.Current IsNot Nothing Then

                        Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                        Dim valore As String = CStr(Ricordo("Notes"))
                        NotesControl.Text = valore

                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gestisce la popolazione del DataGrid Unmapped Outputs
    ''' </summary>
    ''' <remarks></remarks>
    Sub Aggiorna_ListaOggettiCollegatiANessunGruppo()

        ' Unlike the related list, this grid is bound to a DataTable built here. Its columns come
        ' from that table, so only headers, widths and visibility are set afterwards.
        GroupFreeObjectsList.Visible = False
        GroupFreeObjectsList.ReadOnly = True
        GroupFreeObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Dim txt1, txt2, txt4, txt5, txt6, txt7 As String

        txt1 = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
        txt2 = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
        txt4 = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        txt5 = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
        txt6 = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
        txt7 = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)

        ' All five columns are strings, including Offset, which consumers convert back with CType
        ' or CInt. The column names match those of GroupRelatedObjectsList, so AttivaOggetto and
        ' the move handlers read either grid the same way.
        Dim tabelladati As New DataTable
        tabelladati.Columns.Add("FactoryName", Type.GetType("System.String"))
        tabelladati.Columns.Add("TableName", Type.GetType("System.String"))
        tabelladati.Columns.Add("TableTranslatedName", Type.GetType("System.String"))
        tabelladati.Columns.Add("Descriptor", Type.GetType("System.String"))
        tabelladati.Columns.Add("Offset", Type.GetType("System.String"))

        Dim Lista_Successivo As List(Of DatiRicerca) = New List(Of DatiRicerca)
        Dim nriga As Integer = -1

        If StartupModule.ApplicationReady = True Then

            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then

                    ' Cerco gli oggetti senza gruppi
                    OttieniOggettiSenzaGruppi(Lista_Successivo)

                    If Lista_Successivo.Count > 0 Then
                        nriga = -1
                        For Each it As DatiRicerca In Lista_Successivo
                            nriga += 1
                            Dim tabellaTradotta As String = ""
                            Dim offset As String = ""
                            ' Uses the same table-to-caption and offset mapping as the related
                            ' list. Here a table name not listed yields two empty strings.
                            Select Case (it.NomeParentTable)
                                Case "Channels"
                                    tabellaTradotta = txt1
                                    offset = it.OffsetTable.ToString
                                Case "CalibrationValues"
                                    tabellaTradotta = txt2
                                    offset = it.OffsetLogico.ToString
                                Case "CalibrationSharedAxes"
                                    tabellaTradotta = txt4
                                    offset = it.OffsetLogico.ToString
                                Case "CalibrationCurves"
                                    tabellaTradotta = txt5
                                    offset = it.OffsetLogico.ToString
                                Case "CalibrationMaps"
                                    tabellaTradotta = txt6
                                    offset = it.OffsetLogico.ToString
                                Case "CalibrationCuboids"
                                    tabellaTradotta = txt7
                                    offset = it.OffsetLogico.ToString
                                Case Else
                            End Select
                            ' Rows are added in list order. The colouring loop below relies on
                            ' this order.
                            tabelladati.Rows.Add(it.GrupponeOutput, it.NomeParentTable, tabellaTradotta, it.AttributoOutput, offset)

                        Next

                    End If

                End If
            End If
        Else
        End If
        ' Binding replaces any previous table, so the grid holds exactly the rows built in this
        ' call. When the application is not ready the table is empty, but its columns still exist
        ' for the header setup below.
        GroupFreeObjectsList.DataSource = tabelladati
        GroupFreeObjectsList.Columns("FactoryName").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
        GroupFreeObjectsList.Columns("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        GroupFreeObjectsList.Columns("TableName").HeaderText = ""
        GroupFreeObjectsList.Columns("TableName").Visible = False
        GroupFreeObjectsList.Columns("TableTranslatedName").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing)
        GroupFreeObjectsList.Columns("TableTranslatedName").Width = 70
        GroupFreeObjectsList.Columns("Descriptor").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing)
        GroupFreeObjectsList.Columns("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        GroupFreeObjectsList.Columns("Offset").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing)
        GroupFreeObjectsList.Columns("Offset").Width = 60

        ' Colouring has to run after binding, because bound grid rows exist only then. It assumes
        ' grid row k matches list item k. Gray marks the same descriptor mismatch as in the
        ' related list, but it is set on the row's default style.
        nriga = -1
        For Each it As DatiRicerca In Lista_Successivo
            nriga += 1
            Dim weakcheck As Boolean = (it.AttributoOutput = CurrentCalibrationTypeID) Or (it.AttributoOutput = "")
            If weakcheck = False Then
                GroupFreeObjectsList.Rows(nriga).DefaultCellStyle.BackColor = Color.Gray
            Else
            End If
        Next
        GroupFreeObjectsList.Visible = True

    End Sub

    ''' <summary>
    ''' Commits an edit made in the group grid. gestioneeditdadatagrid runs before
    ''' AggiornaVisualizzazioneDati and gestioneeditdadatagrid2 runs after it. Cambio_ID_Di_Gruppo
    ''' and GROUP_VISIBLE_Validating put the same pair of calls around their data changes.
    ''' </summary>
    Private Sub GROUP_DATAGRID_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles GROUP_DATAGRID.CellEndEdit

        Call gestioneeditdadatagrid(GROUP_DATAGRID)
        ' Mi aspetto che venga commitata una modifica con aggiornamento di tutto

        Call SetChangedflag(True)
        Call AggiornaVisualizzazioneDati()
        Call gestioneeditdadatagrid2(GROUP_DATAGRID)
        Call OpzioniSalvaStruttura()

    End Sub

    Private Sub GROUP_DATAGRID_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles GROUP_DATAGRID.CellValidated
    End Sub

    Private Sub GROUP_DATAGRID_KeyDown(sender As Object, e As KeyEventArgs) Handles GROUP_DATAGRID.KeyDown
        ' Every key press in the group grid is passed to gestionecaricadatonelgriglia with its
        ' event args. The structure options are then saved on every key, not only on keys that
        ' changed data.
        Call gestionecaricadatonelgriglia(GROUP_DATAGRID, e)

        Call OpzioniSalvaStruttura()

    End Sub

    Private Sub ID_DoubleClick(sender As Object, e As EventArgs) Handles GROUP_ID.DoubleClick
    End Sub

    ''' <summary>
    ''' Renames the current group everywhere it is used. The steps are: read the navigator position,
    ''' read the old ID, stop if the ID is unchanged, and check that the new ID is free. It then
    ''' rewrites the GroupID lists in Channels and in every table whose name contains Calibration.
    ''' Last, it changes the ID on the Groups row found by the old ID.
    ''' </summary>
    Private Sub Cambio_ID_Di_Gruppo(ByVal NuovoID As String)
        ' Resetinco il bastardo a mano per evitare side effects
        If CambioInCorso Then Exit Sub
        CambioInCorso = True
        ' mi piazzo su me stesso che e' poi quello che mi importa al fine della sorte dell'oggetto
        Dim n As Integer
        Dim nuovoGruppone As String = NuovoID
        Dim ricordo As DataRow
        Dim vecchioID As String

        Dim oldtable As DataTable


        ' Reading Position can throw. The catch and the negative-position test both release the
        ' guard before returning.
        Try
            n = GroupsNavigator.BindingSource.Position
        Catch
            SuperDebugPrint("catch")
            CambioInCorso = False
            Exit Sub
        End Try
        If n < 0 Then
            CambioInCorso = False
            Exit Sub
        End If

        ' The row is taken from the binding list at the current position, so it follows the
        ' navigator's current sort order.
        ricordo = CType(GroupsNavigator.BindingSource.List.Item(n), System.Data.DataRowView).Row
        vecchioID = ricordo("ID").ToString
        If nuovoGruppone = vecchioID Then
            CambioInCorso = False
            Exit Sub
        End If

        Dim curs As Windows.Forms.Cursor

        ' The uniqueness check runs only when the new ID differs from the old one beyond letter
        ' case. Example: old "Abc" and new "ABC" skip it, while new "XYZ" runs it. On a hit, the
        ' message is shown, GROUP_ID is reset to the old ID and the rename stops.
        If nuovoGruppone.ToUpper <> vecchioID.ToUpper Then
            ' Controllo l'unicita' del nuovo gruppo
            Dim nuoviFiltri As String
            nuoviFiltri = "ID='" & nuovoGruppone & "'"

            If uTrovaRecord("Groups", nuoviFiltri, nuovoGruppone, vecchioID) Then
                Dim msgboxstring() As String = {""}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DictionaryMessageEditor.MSG13, msgboxstring)
                GROUP_ID.Text = vecchioID
                CambioInCorso = False
                Exit Sub

            End If
        End If
        ' The cursor is changed only after every early return, so the restore further down covers
        ' each path that sets the wait cursor.
        curs = Windows.Forms.Cursor.Current
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Only tables named Channels, or whose name contains Calibration, and that have a GroupID
        ' column are rewritten. Groups itself is skipped here and changed below.
        ' SostituisciNomeGruppoInElemento leaves any row that does not list the old ID unedited.
        For Each oldtable In DeviceDataSet.Tables
            ' mi riguardo tutte le tabelle che hanno il gruppone e le cambio.
            If oldtable.TableName <> "Groups" Then

                If oldtable.TableName.Contains("Calibration") = True Or oldtable.TableName = "Channels" Then
                    If oldtable.Columns.Contains("GroupID") Then
                        For Each ricordo In oldtable.Rows
                            Call SostituisciNomeGruppoInElemento(ricordo, vecchioID, nuovoGruppone)
                        Next
                    End If
                End If
            End If
        Next

        Call gestioneeditdadatagrid(GROUP_DATAGRID)
        ' The Groups row is found again by the old ID with Select, not through the navigator
        ' position. If no row matches, only the displays are refreshed.
        Dim Ricordi() As DataRow = DeviceDataSet.Tables("Groups").Select("ID='" & vecchioID & "'")
        If Ricordi.Length > 0 Then
            Ricordi(0).BeginEdit()
            Ricordi(0).Item("ID") = nuovoGruppone
            Ricordi(0).EndEdit()
            Call SetChangedflag(True)

        End If
        Call AggiornaVisualizzazioneDati()
        Call gestioneeditdadatagrid2(GROUP_DATAGRID)

        Windows.Forms.Cursor.Current = curs

        CambioInCorso = False
    End Sub

    ''' <summary>
    ''' Adds a group after prompting for its name. Input is limited to ASCII letters, digits,
    ''' underscore and dot, and is upper-cased.
    ''' </summary>
    Private Sub Groups_Navigator_Aggiungi_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_Aggiungi.Click

        Dim exist As Boolean
        Dim lista() As String = {}
        Dim risposta As String

        risposta = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, DictionaryCommonLabels.MSG_GROUPS03, lista, "", "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_.", exist, False).ToUpper
        ' An empty answer or a set exist flag cancels. Or evaluates both sides, which is harmless
        ' since both are plain values.
        If risposta = "" Or exist = True Then Exit Sub
        ' Controllo se esiste un gruppo con questo nome
        Dim nuoviFiltri As String
        nuoviFiltri = "ID='" & risposta & "'"
        ' A name already present in Groups shows the duplicate message and adds nothing.
        If uTrovaRecord("Groups", nuoviFiltri, risposta, "") Then
            Dim msgboxstring() As String = {""}
            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DictionaryMessageEditor.MSG13, msgboxstring)
            Exit Sub
        End If
        Dim insRic As DataRow
        insRic = DeviceDataSet.Tables("Groups").NewRow
        ' The new row uses the name as its ID and as its VarNameL0 and VarNameL1 texts, and starts
        ' visible.
        insRic("ID") = risposta
        insRic("VarNameL0") = risposta
        insRic("VarNameL1") = risposta
        insRic("Visible") = True

        DeviceDataSet.Tables("Groups").Rows.Add(insRic)

        Call SetChangedflag(True)
        Call AggiornaVisualizzazioneDati()
        Call CaricaImpostazioniDataGrid()
        Call OpzioniSalvaStruttura()
    End Sub

    Private Sub GroupsControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Built-in column sorting is switched off for every group-grid column. Sorting is offered
        ' instead by the header-click handler, which reorders the Groups rows after a
        ' confirmation.
        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)

        Dim c As DataGridViewColumn
        For Each c In GROUP_DATAGRID.Columns
            c.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        Call SistemaAspettoTabellaGruppi()

    End Sub

    ''' <summary>
    ''' Orders and labels the per-language name columns VarNameL0, VarNameL1 and so on. The selected
    ''' language's column comes first, and in ModalitaAvanzata its header omits the language name.
    ''' The other language columns follow in index order and are hidden in ModalitaAvanzata.
    ''' Example: with languages 0 to 2 and language 1 selected, the display order is VarNameL1 at 1,
    ''' VarNameL0 at 2 and VarNameL2 at 3.
    ''' </summary>
    Public Sub SistemaAspettoTabellaGruppi()
        Dim conta As Integer = 0
        Dim c As DataGridViewColumn = New DataGridViewColumn()
        Dim testo As String = ""
        Dim testo2 As String = ""

        testo = "VarNameL"

        testo2 = GetLangItem("frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing).Replace(":", "")


        ' Str puts a leading space before a non-negative number, so Trim is needed to build
        ' "VarNameL1" rather than "VarNameL 1".
        If GROUP_DATAGRID.Columns.Contains(testo & Trim(Str(SharedVars.extern_Selected_Language))) Then


            c = GROUP_DATAGRID.Columns(testo & Trim(Str(SharedVars.extern_Selected_Language)))
            If ModalitaAvanzata Then
                c.HeaderText = testo2
            Else
                c.HeaderText = testo2 & " (" & SharedVars.LanguageNames(SharedVars.extern_Selected_Language) & ")"

            End If

            c.Visible = True
            conta = conta + 1
            c.DisplayIndex = conta
            Call AdattaDimensioni(GROUP_DATAGRID.Columns(testo & Trim(Str(SharedVars.extern_Selected_Language))), c)

        End If
        Dim I As Integer

        ' Walks every index up to the upper bound of LanguageNames and skips the selected
        ' language, which was placed above. Indexes with no matching column are skipped and take
        ' no display slot.
        For I = 0 To UBound(SharedVars.LanguageNames)
            If I = SharedVars.extern_Selected_Language Then

            ElseIf GROUP_DATAGRID.Columns.Contains(testo & Trim(Str(I))) Then
                c = GROUP_DATAGRID.Columns(testo & Trim(Str(I)))

                c.HeaderText = testo2 & " (" & SharedVars.LanguageNames(I) & ")"
                c.Visible = Not (ModalitaAvanzata)
                conta = conta + 1
                c.DisplayIndex = conta
                Call AdattaDimensioni(GROUP_DATAGRID.Columns(testo & Trim(Str(I))), c)

            End If
        Next

        ' Runs after the display order and widths are final.
        CorreggiRappresentazioneVerticalScrollBarDataGridView(GROUP_DATAGRID)

    End Sub

    Private Sub RICERCATO_Group_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Group.KeyDown
        ' Enter in the search box runs GeneralControlFind on the typed text against
        ' GroupsNavigator.
        If e.KeyCode = Keys.Enter Then
            Call GeneralControlFind(RICERCATO_Group.Text, GroupsNavigator)
        End If
    End Sub

    ''' <summary>
    ''' Writes the visibility checkbox into the current group's Visible field. It takes the
    ''' CambioInCorso guard, stops when the checkbox already matches the stored value, and releases
    ''' the guard on every path.
    ''' </summary>
    Private Sub GROUP_VISIBLE_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GROUP_VISIBLE.Validating
        If CambioInCorso Then Exit Sub
        CambioInCorso = True
        ' mi piazzo su me stesso che e' poi quello che mi importa al fine della sorte dell'oggetto
        Dim n As Integer
        Dim nuovovalore As Boolean = CType(sender, CheckBox).Checked
        Dim ricordo As DataRow


        Try
            n = GroupsNavigator.BindingSource.Position
        Catch
            SuperDebugPrint("catch")
            CambioInCorso = False
            Exit Sub
        End Try
        If n < 0 Then
            CambioInCorso = False
            Exit Sub
        End If

        ricordo = CType(GroupsNavigator.BindingSource.List.Item(n), System.Data.DataRowView).Row
        Dim vecchiovalore As Boolean = CType(ricordo("Visible"), Boolean)
        If nuovovalore = vecchiovalore Then
            CambioInCorso = False
            Exit Sub
        End If
        ' The row to change is found by the ID shown in GROUP_ID. The navigator position read
        ' above only serves the comparison with the stored value.
        Dim vecchioID As String = GROUP_ID.Text

        Call gestioneeditdadatagrid(GROUP_DATAGRID)

        Dim Ricordi() As DataRow = DeviceDataSet.Tables("Groups").Select("ID='" & vecchioID & "'")
        If Ricordi.Length > 0 Then
            Ricordi(0).BeginEdit()
            Ricordi(0).Item("Visible") = nuovovalore
            Ricordi(0).EndEdit()
            Call SetChangedflag(True)
        End If
        Call AggiornaVisualizzazioneDati()
        Call gestioneeditdadatagrid2(GROUP_DATAGRID)
        CambioInCorso = False
    End Sub

    ''' <summary>
    ''' Prompts for a new group name, prefilled with the current ID, using the same character limit
    ''' and upper-casing as adding a group. A cancel or an empty answer does nothing.
    ''' </summary>
    Private Sub BUTTON_CHANGEGROUPNAME_Click(sender As Object, e As EventArgs) Handles BUTTON_CHANGEGROUPNAME.Click

        Dim lista() As String = {}
        Dim exist As Boolean
        Dim Nuovogruppo As String

        Nuovogruppo = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, DictionaryCommonLabels.MSG_GROUPS02, lista, GROUP_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_.", exist, False).ToUpper
        If exist Then Exit Sub
        If Nuovogruppo = "" Then Exit Sub


        ' The rename runs before the structure options are saved and the views rebuilt, so the
        ' lists show the renamed group.
        Call Cambio_ID_Di_Gruppo(Nuovogruppo)
        Call OpzioniSalvaStruttura()

        Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Call Aggiorna_Note()
        Call CaricaImpostazioniDataGrid()
    End Sub

    Private Sub GROUP_DATAGRID_Sorted(sender As Object, e As EventArgs) Handles GROUP_DATAGRID.Sorted
        ' After a grid sort, the side lists, notes and grid settings are rebuilt for the group
        ' that is then current.
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()
        CaricaImpostazioniDataGrid()
    End Sub

    ''' <summary>
    ''' Deletes every group that GruppoUtilizzato reports as unused and logs each deletion to
    ''' LOGGING_STRING. The passes repeat until one full pass deletes nothing.
    ''' </summary>
    Private Sub Groups_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_EliminaInutilizzati.Click
        Dim ph As Boolean
        ' Risistemo lo sguardo
        Me.Cursor = Cursors.WaitCursor

        Do
            ph = False
            ' Select takes a snapshot array of the rows, so deleting rows inside the For Each does
            ' not disturb the iteration.
            Dim Ricordi() As DataRow = DeviceDataSet.Tables("Groups").Select
            For Each ricordo As DataRow In Ricordi
                Dim GroupID As String = ricordo("ID")
                If Not (GruppoUtilizzato(DeviceDataSet, GroupID)) Then
                    ricordo.Delete()
                    ' AcceptChanges on the whole DeviceDataSet commits every pending change in
                    ' every table, not only this deletion, and physically removes the deleted row.
                    DeviceDataSet.AcceptChanges()   ' Chiude l'operazione di patch da Default a VO
                    Call SetChangedflag(True)
                    NeedToBeSavedDBSet = True
                    LOGGING_STRING += vbCrLf + "Groups Delete " + GroupID
                    ph = True
                End If
            Next
        Loop While ph = True
        ' The refresh runs once after all passes, not after each deletion.
        Call AggiornaVisualizzazioneDati()
        Call CaricaImpostazioniDataGrid()
        Call OpzioniSalvaStruttura()
        Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Call Aggiorna_Note()
        Call CaricaImpostazioniDataGrid()

        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Runs when the tab holding this control is shown or hidden; hiding does nothing. On show,
    ''' every group-grid column is sized on all cells. The side lists and notes are rebuilt so that
    ''' edits made on other tabs appear here.
    ''' </summary>
    Private Sub GroupsControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Chiamata ogni volta che passo su un altro tab
        If Visible = False Then Exit Sub
        GROUP_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Dim c As DataGridViewColumn
        For Each c In GROUP_DATAGRID.Columns
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next
        GetGroupsControl().GROUP_DATAGRID.Refresh()
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()
        CaricaImpostazioniDataGrid()
    End Sub

    ''' <summary>
    ''' Jumps from a side-list row to the object it names. It stops on an empty grid, with no
    ''' current row, or when the current cell is gray. Otherwise it selects the matching main tab
    ''' and calibration sub-tab, then scans that tab's navigator for the first row whose TabAdr
    ''' (channels) or OffsetByte (calibration objects) equals the listed offset, and makes it
    ''' current. With no match, the tab still changes but its position stays.
    ''' </summary>
    Public Sub AttivaOggetto(Lista As DataGridView)
        If Lista.Rows.Count = 0 Then Exit Sub
        If Lista.CurrentRow Is Nothing Then Exit Sub
        If Lista.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub
        ' Offset holds the value shown in the list: OffsetTable for channels and OffsetLogico for
        ' the other kinds.
        Dim offset As Integer = CInt(Lista.CurrentRow.Cells("Offset").Value)
        If Lista.Rows.Count > 0 Then
            If Lista.CurrentCell.RowIndex >= 0 Then
                Select Case CStr(Lista.CurrentRow.Cells("TableName").Value)
                    Case "Channels"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageChannels")
                        ' Linear scan over the binding list in its current order; Exit For keeps
                        ' the first match.
                        For riga As Integer = 0 To GetChannelsControl().ChannelsNavigator.BindingSource.Count - 1
                            Dim ricordo As DataRow = CType(GetChannelsControl().ChannelsNavigator.BindingSource.List(riga), System.Data.DataRowView).Row
                            If CInt(ricordo("TabAdr")) = offset Then
                                GetChannelsControl().ChannelsNavigator.BindingSource.Position = riga
                                Exit For
                            End If
                        Next
                    Case "CalibrationValues"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues")
                        For riga As Integer = 0 To GetCalibrationValuesControl().Values_Navigator.BindingSource.Count - 1
                            Dim ricordo As DataRow = CType(GetCalibrationValuesControl().Values_Navigator.BindingSource.List(riga), System.Data.DataRowView).Row
                            If CInt(ricordo("OffsetByte")) = offset Then
                                GetCalibrationValuesControl().Values_Navigator.BindingSource.Position = riga
                                Exit For
                            End If
                        Next
                    Case "CalibrationCurves"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")

                        For riga As Integer = 0 To GetCalibrationCurvesControl().MyNavigator.BindingSource.Count - 1
                            Dim ricordo As DataRow = CType(GetCalibrationCurvesControl().MyNavigator.BindingSource.List(riga), System.Data.DataRowView).Row
                            If CInt(ricordo("OffsetByte")) = offset Then
                                GetCalibrationCurvesControl().MyNavigator.BindingSource.Position = riga
                                Exit For
                            End If
                        Next
                    Case "CalibrationMaps"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                        For riga As Integer = 0 To GetCalibrationMapsControl().MyNavigator.BindingSource.Count - 1
                            Dim ricordo As DataRow = CType(GetCalibrationMapsControl().MyNavigator.BindingSource.List(riga), System.Data.DataRowView).Row
                            If CInt(ricordo("OffsetByte")) = offset Then
                                GetCalibrationMapsControl().MyNavigator.BindingSource.Position = riga
                                Exit For
                            End If
                        Next
                    Case "CalibrationCuboids"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                        For riga As Integer = 0 To GetCalibrationCuboidsControl().MyNavigator.BindingSource.Count - 1
                            Dim ricordo As DataRow = CType(GetCalibrationCuboidsControl().MyNavigator.BindingSource.List(riga), System.Data.DataRowView).Row
                            If CInt(ricordo("OffsetByte")) = offset Then
                                GetCalibrationCuboidsControl().MyNavigator.BindingSource.Position = riga
                                Exit For
                            End If
                        Next

                    ' The shared-axes tab may be absent from TabCalibrationsObjects. In that case
                    ' only the main tab changes.
                    Case "CalibrationSharedAxes"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        If frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") IsNot Nothing Then
                            frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes")
                            For riga As Integer = 0 To GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Count - 1
                                Dim ricordo As DataRow = CType(GetCalibrationSharedAxesControl().MyNavigator.BindingSource.List(riga), System.Data.DataRowView).Row
                                If CInt(ricordo("OffsetByte")) = offset Then
                                    GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Position = riga
                                    Exit For
                                End If
                            Next
                        End If
                    Case Else
                End Select

            End If
        End If
    End Sub

    Private Sub GroupFreeObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles GroupFreeObjectsList.DoubleClick
        ' Double-click and Enter on either side list both call AttivaOggetto with the grid that
        ' raised the event.
        AttivaOggetto(CType(sender, DataGridView))
    End Sub

    Private Sub GroupFreeObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupFreeObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto(CType(sender, DataGridView))
        End If
    End Sub

    Private Sub GroupRelatedObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles GroupRelatedObjectsList.DoubleClick
        AttivaOggetto(CType(sender, DataGridView))
    End Sub

    Private Sub GroupRelatedObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto(CType(sender, DataGridView))
        End If
    End Sub

    ''' <summary>
    ''' On right-click, builds a menu with one submenu listing every group in GROUP_DATAGRID except
    ''' the current one. Picking an entry calls spostaingruppo_GroupRelatedObjectsList_Click, which
    ''' uses the entry's text as the target group. No menu opens when no cell is selected.
    ''' </summary>
    Private Sub GroupRelatedObjectsList_MouseDown(sender As Object, e As MouseEventArgs) Handles GroupRelatedObjectsList.MouseDown
        If e.Button = MouseButtons.Right Then
            If StartupModule.ApplicationReady = True Then
                If GroupsNavigator IsNot Nothing Then
                    If GroupsNavigator.BindingSource IsNot Nothing Then
                        If GroupRelatedObjectsList.SelectedCells.Count > 0 Then
                            ContextMenuStrip1.Items.Clear()
                            Dim c2 As ToolStripMenuItem = New ToolStripMenuItem(GetLangItem("frmDeviceEditor", "MENU_MOVEITEMTOGROUP", Nothing))
                            ContextMenuStrip1.Items.Add(c2)

                            Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                            Dim GroupID As String = Ricordo("ID")
                            ' Scorro tutta la griglia gruppi
                            For i As Integer = 0 To GROUP_DATAGRID.RowCount - 1
                                ' Group IDs are read from the grid's ID column, so the submenu
                                ' lists the groups in the grid's display order.
                                Dim row As String = GROUP_DATAGRID.Rows(i).Cells("ID").Value.ToString

                                If row <> GroupID Then
                                    c2.DropDownItems.Add(row, Nothing, AddressOf spostaingruppo_GroupRelatedObjectsList_Click)
                                End If
                            Next
                            ContextMenuStrip1.Show(CType(sender, Control), e.X, e.Y)

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds every object selected in the free list to the current group. Cells, not rows, are
    ''' walked, so a row with several selected cells is handled once per cell. The duplicate check
    ''' in AggiungiNomeGruppoInElemento leaves the row unchanged on the later passes.
    ''' </summary>
    Public Sub spostaingruppocorrente_Click(sender As Object, e As EventArgs)
        Dim n As Integer
        Dim c As DataGridViewCell

        ' Recupero le informazioni del gruppo corrente
        Dim nuovoGruppone As String
        Try
            n = GroupsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try

        ' The target group is the Groups row at the navigator position, read by its ID.
        nuovoGruppone = CType(GroupsNavigator.BindingSource.List.Item(n), System.Data.DataRowView).Row("ID").ToString

        For Each c In GroupFreeObjectsList.SelectedCells

            Dim indexriga As Integer
            indexriga = c.RowIndex
            Dim descrittore As String = GroupFreeObjectsList.Rows(indexriga).Cells("Descriptor").Value.ToString
            Dim offsette As Integer = CType(GroupFreeObjectsList.Rows(indexriga).Cells("Offset").Value, Integer)
            Dim tabella As String = GroupFreeObjectsList.Rows(indexriga).Cells("TableName").Value.ToString()
            ' Each case finds the first data row for the listed object and adds the group to it.
            ' Channels are matched on TabAdr alone across the whole table. Calibration tables are
            ' first filtered by CalibrationTypeID equal to the row's descriptor, then matched on
            ' OffsetByte. The label-and-GoTo loops advance t until the first match or the end of
            ' the array, which is the same as the For Each with Exit For used for cuboids.
            Select Case tabella
                Case "Channels"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("Channels").Select
                    Dim t As Integer = 0
Tabella_ricerca_ricordo:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("TabAdr")) = offsette Then
                            Call AggiungiNomeGruppoInElemento(ricordo, nuovoGruppone)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo
                        End If
                    End If
                Case "CalibrationValues"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo2:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            AggiungiNomeGruppoInElemento(ricordo, nuovoGruppone)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo2
                        End If
                    End If

                Case "CalibrationCurves"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo3:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            Call AggiungiNomeGruppoInElemento(ricordo, nuovoGruppone)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo3
                        End If
                    End If
                Case "CalibrationMaps"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo4:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            Call AggiungiNomeGruppoInElemento(ricordo, nuovoGruppone)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo4
                        End If
                    End If
                Case "CalibrationCuboids"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & descrittore & "'")
                    For Each ricordo As DataRow In elenco_ricordi
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            Call AggiungiNomeGruppoInElemento(ricordo, nuovoGruppone)
                            Exit For
                        End If
                    Next
            End Select
        Next
        ' Rebuilding both side lists moves the objects out of the free list and into the current
        ' group's list.
        Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Call Aggiorna_Note()
        Call AggiornaVisualizzazioneDati()
    End Sub

    ''' <summary>
    ''' Handlers for the two context menus. The clicked item's text is the target group ID.
    ''' </summary>
    Public Sub spostaingruppo_GroupRelatedObjectsList_Click(sender As Object, e As EventArgs)
        Dim newone As String = CType(sender, ToolStripMenuItem).Text
        spostaingruppo_Click(GroupRelatedObjectsList, newone)

    End Sub

    Public Sub spostaingruppo_GroupFreeObjectsList_Click(sender As Object, e As EventArgs)
        Dim newone As String = CType(sender, ToolStripMenuItem).Text
        spostaingruppo_Click(GroupFreeObjectsList, newone)
    End Sub

    ''' <summary>
    ''' Moves the selected rows of either side list into Nuovogruppo. For GroupRelatedObjectsList,
    ''' the current group's ID is replaced by the target in each object's GroupID list, so the
    ''' object leaves the current group. For GroupFreeObjectsList, the target is appended. The row
    ''' lookup matches spostaingruppocorrente_Click, but SelectedRows is walked, so each selected
    ''' row is handled once.
    ''' </summary>
    Public Sub spostaingruppo_Click(Lista As DataGridView, Nuovogruppo As String)


        Dim r As DataGridViewRow
        If Nuovogruppo = "" Then Exit Sub

        Dim nuovoGruppone As String
        Dim vecchioGruppone As String
        Dim n As Integer

        Try
            n = GroupsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try

        nuovoGruppone = CType(GroupsNavigator.BindingSource.List.Item(n), System.Data.DataRowView).Row("ID").ToString
        ' vecchioGruppone is the group being left, which is the current group, read before any row
        ' changes.
        vecchioGruppone = nuovoGruppone
        For Each r In Lista.SelectedRows

            Dim indexriga As Integer
            indexriga = r.Index
            Dim descrittore As String = Lista.Rows(indexriga).Cells("Descriptor").Value.ToString
            Dim offsette As Integer = CType(Lista.Rows(indexriga).Cells("Offset").Value, Integer)
            Dim tabella As String = Lista.Rows(indexriga).Cells("TableName").Value.ToString()
            Select Case tabella
                Case "Channels"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("Channels").Select
                    Dim t As Integer = 0
Tabella_ricerca_ricordo:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("TabAdr")) = offsette Then
                            ' Single-line If with Else If: the related list replaces, the free
                            ' list appends, and any other grid does nothing. The two grids are
                            ' told apart by their Name.
                            If Lista.Name = GroupRelatedObjectsList.Name Then SostituisciNomeGruppoInElemento(ricordo, vecchioGruppone, Nuovogruppo) Else If Lista.Name = GroupFreeObjectsList.Name Then AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo
                        End If
                    End If
                Case "CalibrationValues"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo2:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then SostituisciNomeGruppoInElemento(ricordo, vecchioGruppone, Nuovogruppo) Else If Lista.Name = GroupFreeObjectsList.Name Then AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo2
                        End If
                    End If

                Case "CalibrationCurves"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo3:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then SostituisciNomeGruppoInElemento(ricordo, vecchioGruppone, Nuovogruppo) Else If Lista.Name = GroupFreeObjectsList.Name Then AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo3
                        End If
                    End If
                Case "CalibrationMaps"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & descrittore & "'")
                    Dim t As Integer = 0
Tabella_ricerca_ricordo4:
                    If t < elenco_ricordi.Length Then
                        Dim ricordo As DataRow = elenco_ricordi(t)
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then SostituisciNomeGruppoInElemento(ricordo, vecchioGruppone, Nuovogruppo) Else If Lista.Name = GroupFreeObjectsList.Name Then AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                        Else
                            t += 1
                            GoTo Tabella_ricerca_ricordo4
                        End If
                    End If
                Case "CalibrationCuboids"
                    Dim elenco_ricordi() As Data.DataRow = DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & descrittore & "'")
                    For Each ricordo As DataRow In elenco_ricordi
                        If CInt(ricordo("OffsetByte")) = offsette Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then SostituisciNomeGruppoInElemento(ricordo, vecchioGruppone, Nuovogruppo) Else If Lista.Name = GroupFreeObjectsList.Name Then AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            Exit For
                        End If
                    Next
            End Select
        Next
        Call Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Call Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Call Aggiorna_Note()
        Call AggiornaVisualizzazioneDati()

    End Sub


    ''' <summary>
    ''' Appends NuovoID to a row's semicolon-separated GroupID list, in upper case. DBNull or an
    ''' empty list starts a one-item list. An ID already in the list returns early, without editing
    ''' the row or raising the changed flag. Example: "G1;G2" plus "G3" gives "G1;G2;G3", while
    ''' "G1;G2" plus "G2" leaves the row as it is.
    ''' </summary>
    Public Sub AggiungiNomeGruppoInElemento(ByRef ricordo As DataRow, NuovoID As String)
        ' Legge a partire dall'elemento un vettore
        Dim vecchioGruppone As String
        Dim laStringa() As String
        If IsDBNull(ricordo("GroupID")) Then
            vecchioGruppone = ""
        Else
            vecchioGruppone = CType(ricordo("GroupID"), String).ToUpper
        End If

        If vecchioGruppone <> "" Then
            laStringa = Split(vecchioGruppone, ";")
            Dim w As Integer
            For w = 0 To UBound(laStringa)
                ' The comparison is exact. The stored entries were upper-cased above, while
                ' NuovoID is compared as passed.
                If laStringa(w) = NuovoID Then
                    Exit Sub
                End If
            Next
            ' ReDim Preserve to Length grows the array by one slot, because the new upper bound
            ' equals the old count. Example: entries at bounds 0..1 become bounds 0..2, and slot 2
            ' receives NuovoID.
            ReDim Preserve laStringa(laStringa.Length)
        Else
            ReDim laStringa(0)
        End If
        laStringa(laStringa.Length - 1) = NuovoID.ToUpper
        ricordo.BeginEdit()
        Dim stringfinale As String = Join(laStringa, ";")
        ricordo("GroupID") = stringfinale.ToUpper

        ricordo.EndEdit()
        Call SetChangedflag(True)
    End Sub

    ''' <summary>
    ''' Replaces the first entry equal to VecchioID in the row's GroupID list with NuovoID in upper
    ''' case, keeping its position. Example: "G1;G2;G3" with G2 changed to G9 gives "G1;G9;G3". When
    ''' VecchioID is not listed, the row is not edited and the changed flag stays as it was. This is
    ''' what allows the rename to pass every row of a table.
    ''' </summary>
    Public Sub SostituisciNomeGruppoInElemento(ByRef ricordo As DataRow, VecchioID As String, NuovoID As String)
        ' Legge a partire dall'elemento un vettore
        Dim trovato As Boolean = False
        Dim vecchioGruppone As String
        If IsDBNull(ricordo("GroupID")) Then
            vecchioGruppone = ""
        Else
            vecchioGruppone = CType(ricordo("GroupID"), String).ToUpper
        End If
        ' Split of an empty string yields a single empty entry, so a row with no groups is scanned
        ' but never matches a non-empty VecchioID.
        Dim laStringa() As String = Split(vecchioGruppone, ";")

        For w As Integer = 0 To UBound(laStringa)
            If laStringa(w) = (VecchioID) Then
                laStringa(w) = NuovoID.ToUpper
                trovato = True
                Exit For
            End If
        Next

        If trovato = True Then
            ricordo.BeginEdit()
            Dim stringFinale As String
            stringFinale = Join(laStringa, ";")
            ricordo("GroupID") = stringFinale.ToUpper
            ricordo.EndEdit()
            Call SetChangedflag(True)

        End If

    End Sub

    ''' <summary>
    ''' Sorts the Groups rows themselves by the clicked column after a yes/no confirmation, rather
    ''' than sorting only the view. The control is disabled for the duration. Headers, sizes, side
    ''' lists and notes are then rebuilt, as after a tab switch.
    ''' </summary>
    Private Sub GROUP_DATAGRID_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles GROUP_DATAGRID.ColumnHeaderMouseClick
        If GROUP_DATAGRID.Rows.Count = 0 Then Exit Sub
        Dim col As Integer
        col = e.ColumnIndex
        Dim nomecolonna As String
        ' The sort key is the column's DataPropertyName, the field name in the table. The header
        ' text is used only in the confirmation message.
        nomecolonna = GROUP_DATAGRID.Columns(col).DataPropertyName
        Dim Msgboxstring() As String = {GROUP_DATAGRID.Columns(col).HeaderText}
        Dim risposta As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, DictionaryMessageEditor.MSG1, Msgboxstring)
        If risposta = MsgBoxResult.No Then Exit Sub
        GetGroupsControl().Enabled = False
        ' A copy of Groups is sorted with SortDataTable. The original is cleared and refilled from
        ' the copy, so its physical row order follows the chosen column, and DefaultView.Sort is
        ' set to the same column.
        Dim nuovatabella As DataTable = DeviceDataSet.Tables("Groups").Copy
        CopyTables(DeviceDataSet.Tables("Groups"), nuovatabella, "")
        SortDataTable(nuovatabella, nomecolonna, " ASC")
        DeviceDataSet.Tables("Groups").Clear()
        CopyTables(nuovatabella, DeviceDataSet.Tables("Groups"), "")
        DeviceDataSet.Tables("Groups").DefaultView.Sort = nomecolonna
        Call SetChangedflag(True)
        ' AcceptChanges on Groups commits the clear and refill as unchanged rows. SetChangedflag
        ' has already been raised just above.
        DeviceDataSet.Tables("Groups").AcceptChanges()
        Call AggiornaVisualizzazioneDati()
        Call SistemaAspettoTabellaGruppi()

        GROUP_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Dim c As DataGridViewColumn
        For Each c In GROUP_DATAGRID.Columns
            c.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next
        GetGroupsControl().GROUP_DATAGRID.Refresh()
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()
        Call CaricaImpostazioniDataGrid()
        GetGroupsControl().Enabled = True
    End Sub

    ''' <summary>
    ''' On right-click, offers to move the selected free objects either into the current group,
    ''' through spostaingruppocorrente_Click, or into any other group from GROUP_DATAGRID, through
    ''' spostaingruppo_GroupFreeObjectsList_Click.
    ''' </summary>
    Private Sub GroupFreeObjectsList_MouseDown(sender As Object, e As MouseEventArgs) Handles GroupFreeObjectsList.MouseDown
        If e.Button = MouseButtons.Right Then
            If StartupModule.ApplicationReady = True Then
                If GroupsNavigator IsNot Nothing Then
                    If GroupsNavigator.BindingSource IsNot Nothing Then
                        ' With no group there is no current group to move an object to.
                        If GroupFreeObjectsList.SelectedCells.Count > 0 AndAlso GroupsNavigator.BindingSource.Current IsNot Nothing Then
                            ContextMenuStrip1.Items.Clear()
                            ContextMenuStrip1.Items.Add(GetLangItem("frmDeviceEditor", "MENU_MOVEITEMTOCURRENTGROUP", Nothing), Nothing, AddressOf spostaingruppocorrente_Click)
                            Dim c2 As ToolStripMenuItem = New ToolStripMenuItem(GetLangItem("frmDeviceEditor", "MENU_MOVEITEMTOGROUP", Nothing))
                            ContextMenuStrip1.Items.Add(c2)
                            Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                            Dim GroupID As String = Ricordo("ID")
                            For i As Integer = 0 To GROUP_DATAGRID.RowCount - 1
                                Dim row As String = GROUP_DATAGRID.Rows(i).Cells("ID").Value.ToString
                                If row <> GroupID Then
                                    c2.DropDownItems.Add(row, Nothing, AddressOf spostaingruppo_GroupFreeObjectsList_Click)
                                End If
                            Next

                            ContextMenuStrip1.Show(CType(sender, Control), e.X, e.Y)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each of the three notes handlers passes the current group row and the notes box to
    ''' frmS.ValidaCampoScalatura. Losing focus and pressing Enter pass False as the fifth argument;
    ''' the text-change handler passes True.
    ''' </summary>
    Private Sub NotesControl_LostFocus(sender As Object, e As EventArgs) Handles NotesControl.LostFocus
        If StartupModule.ApplicationReady = True Then
            ' The IsExecuted test gates the focus-loss and text-change handlers, but not the Enter
            ' handler.
            If IsExecuted = False Then

                If CType(sender, TextBox).Enabled = True Then
                    Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                    Call frmS.ValidaCampoScalatura(Ricordo, CType(sender, TextBox), False, "", False, False)

                End If
            End If
        End If
    End Sub

    Private Sub Notestxt_TextChanged(sender As Object, e As EventArgs) Handles NotesControl.TextChanged
        If StartupModule.ApplicationReady = True Then
            If IsExecuted = False Then

                If CType(sender, TextBox).Enabled = True Then
                    Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                    ' Same call as on focus loss, except that the fifth argument is True, so it
                    ' runs on every text change while the box is enabled.
                    Call frmS.ValidaCampoScalatura(Ricordo, CType(sender, TextBox), False, "", True, False)

                End If
            End If
        End If
    End Sub

    Private Sub NotesControl_KeyDown(sender As Object, e As KeyEventArgs) Handles NotesControl.KeyDown
        If StartupModule.ApplicationReady = True Then

            ' A disabled notes box skips the call. Only the Enter key triggers it.
            If CType(sender, TextBox).Enabled = True Then
                If e.KeyCode = Keys.Enter Then
                    Dim Ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                    Call frmS.ValidaCampoScalatura(Ricordo, CType(sender, TextBox), False, "", False, False)

                End If
            End If
        End If
    End Sub


    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles GroupRelatedObjectsList.CellContentClick

    End Sub

End Class
End Namespace
