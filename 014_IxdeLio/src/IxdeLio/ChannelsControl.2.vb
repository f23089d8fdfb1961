' Edits the channel records of a device: property-grid events write values into the current row of
' the "Channels" table in DeviceDataSet. Numeric values are first snapped to what the channel's
' byte width and scaling can hold, and the group rows, need lists, database and chart are then
' refreshed. Navigator buttons reload the table from the database and run add, delete, inherit and
' complete actions. A text filter hides grid rows, and an Enter-key search wraps around the table.
' Most methods share IndiceRecordCanaleCorrenteBase0, the zero-based index of the current channel;
' the reload, filter and search paths reset or restore it and then call VisualizzaCanale to
' redisplay.
Option Explicit On
Option Strict On


Imports System.Data.OleDb
Imports System.Windows.Forms.TrackBar
Imports GallaNor
Imports CalneZa
Imports CalneZa.StringModule
Imports IxdeLio.ModuloGlobal
Imports IxdeLio.Form1
Imports ValnoTix.Types
Imports IxdeLio.ModuloVisualEct
Imports DorroLio.Types
Imports System.Data.SqlClient
Imports ValnoTix
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports RemoteDeviceManagementStartStop
Imports MineRix
Imports IxdeLio.ModuloCFrmLogger
Imports DevComponents.DotNetBar.Schedule
Imports System.ComponentModel
Imports Arction.WinForms.Charting
Imports Arction.WinForms.Charting.Annotations
Imports Arction.WinForms.Charting.Axes
Imports Arction.WinForms.Charting.LightningChartSeries
Imports Arction.WinForms.Charting.SeriesData

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Single entry point for property-control events. The details of the last event come back
    ''' through ByRef arguments of GetLatestEventAttributes, and the method then branches on item
    ''' number, item type, item name, event name and action name.
    ''' </summary>
    Private Sub SelectionChangedChannelParameters(
                                                 ByVal sender As Object,
                                                 ByVal e As EventArgs
                                                 )

        Dim somethingHasChanged As Boolean
        Dim ctrl As ValnoTix.PropertyControl
        Dim wRecNo As Integer
        Dim gruppoPropertyControl As propertyGroup
        Dim itemNumber As Integer
        Dim itm As propertyItem
        Dim eventName As String = ""
        Dim actionName As String = ""
        Dim value As Object
        Dim recCorr As DataRow
        Dim wPrevForeColor As Color
        Dim wPrevBackColor As Color
        Dim valDouble As Double
        Dim wScalingID As String
        Dim allignValueToVisibFormat As Boolean


        ctrl = CType(sender, PropertyControl)

        ctrl.GetLatestEventAttributes(wRecNo, gruppoPropertyControl, itemNumber, itm, eventName, actionName, value)

        ' Default text colour passed to InserisciValoreNelRecord; only the scaled default-value
        ' branch below swaps in the item's own colours.
        wPrevForeColor = Drawing.SystemColors.WindowText
        allignValueToVisibFormat = False

        Select Case itemNumber

            ' Item 53 skips the name/enabled check, the group refresh and the final redisplay;
            ' only a Button Click on it does anything, calling UpdateProprietàLocali.
            Case 53

                Select Case eventName
                    Case "Button"

                        Select Case actionName
                            Case "Click"

                                UpdateProprietàLocali()

                        End Select

                End Select

            Case Else

                ' Only items with a name that are enabled are processed; everything else falls
                ' through without touching the row or redisplaying.
                If itm.Name <> "" And itm.Enabled Then

                    Select Case itm.PropertyItemType

                        Case PROPERTYCONTROL_ITEMTYPE.CUSTOM
                            Select Case itm.Name

                                Case "Notes"

                                    Dim wNote As String

                                    wNote = CStr(value)
                                    ' Notes are stored as typed, with no numeric conversion or
                                    ' snapping.
                                    InserisciValoreNelRecord(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), itm.Name, wNote, True, wPrevForeColor, allignValueToVisibFormat, False, False)

                                Case "Channel_ScalingID"


                                    ' "Edit"/"Click" opens the scaling editing path, while
                                    ' "Select"/"Click" starts a scaling search seeded with the
                                    ' row's current scaling ID.
                                    Select Case eventName

                                        Case "Edit"
                                            Select Case actionName

                                                Case "Click"
                                                    Edit_Scaling_Code()

                                            End Select

                                        Case "Select"
                                            Select Case actionName

                                                Case "Click"
                                                    wScalingID = StringaNonNull(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), "Channel_ScalingID")
                                                    Search_Scaling_Code(wScalingID)
                                                    ' Whatever wScalingID holds after
                                                    ' Search_Scaling_Code returns is written back into
                                                    ' the current channel row.
                                                    InserisciValoreNelRecord(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), itm.Name, wScalingID, True, wPrevForeColor, allignValueToVisibFormat, False, False)
                                            End Select

                                    End Select

                            End Select


                        Case PROPERTYCONTROL_ITEMTYPE.COMBOBOX

                            Select Case itm.Name

                                Case "SelDataType"

                                    ' Each combo passes its display text through
                                    ' GetIndexOfItemInList against its own list, and the resulting
                                    ' zero-based position goes to that combo's handler.
                                    SelDataType_SelectedIndexChanged_Code(GetIndexOfItemInList(Convert.ToString(value), ListaTipiDatoBase0))

                                Case "SelConvType"

                                    SelConvType_SelectedIndexChanged_Code(GetIndexOfItemInList(Convert.ToString(value), ListaConversioniBase0))

                                Case "LoggerNBytes"

                                    SelPer_SelectedIndexChanged_Code(GetIndexOfItemInList(Convert.ToString(value), NByte_Channel_Preload))

                                Case "ListaCorrezioni"

                                    ListaCorrezioni_SelectedIndexChanged_Code(GetIndexOfItemInList(Convert.ToString(value), ListaCorrezioniBase0))

                            End Select


                        Case PROPERTYCONTROL_ITEMTYPE.TEXT

                            Select Case itm.Name

                                ' The scaled default value only updates the bar item here; this
                                ' branch does not call InserisciValoreNelRecord.
                                Case "CanDatiDefault_Scalato"

                                    Dim wCanDati As String

                                    wCanDati = CStr(value)

                                    valDouble = ValVirgole(wCanDati)
                                    AllineaValoreAllaRisoluzione(valDouble)
                                    ' "R" keeps full round-trip precision and the Replace forces a
                                    ' dot separator, so under a comma culture 1.5 becomes "1.5"
                                    ' rather than "1,5".
                                    wCanDati = valDouble.ToString("R").Replace(",", ".")

                                    wPrevForeColor = itm.Foregroundcolor
                                    wPrevBackColor = itm.Backgroundcolor
                                    ' LimitaAlCampoNumerico receives the text together with the
                                    ' item's current fore and back colours, and the same variables
                                    ' are then handed to ChangeItem.
                                    LimitaAlCampoNumerico(wCanDati, wPrevForeColor, wPrevBackColor)
                                    ' The value is reformatted with up to 10 significant decimals
                                    ' and a dot separator for display only.
                                    wCanDati = NUM_to_STRINGA_decimali_significativi(Val(wCanDati), 10, ".")

                                    GetChannelsControl().ChannelsBar.ChangeItem(itemNumber, Nothing, wCanDati, Nothing, Nothing, Nothing, wPrevForeColor, wPrevBackColor, Double.NaN, Double.NaN, Nothing)

                                Case Else

                                    Dim wCanDati As String

                                    wCanDati = CStr(value)

                                    Select Case itm.Name
                                        ' Graph limits get the same resolution snapping as the
                                        ' default value; other text items are stored exactly as
                                        ' entered.
                                        Case "MinGraph", "MaxGraph"
                                            valDouble = ValVirgole(wCanDati)
                                            AllineaValoreAllaRisoluzione(valDouble)
                                            wCanDati = valDouble.ToString("R").Replace(",", ".")
                                    End Select

                                    ' The bar is refreshed only when InserisciValoreNelRecord
                                    ' returns True. The row keeps the full "R" text, while
                                    ' MinGraph and MaxGraph are shortened to 10 significant
                                    ' decimals for display only.
                                    If InserisciValoreNelRecord(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), itm.Name, wCanDati, True, wPrevForeColor, allignValueToVisibFormat, False, False) Then

                                        Select Case itm.Name
                                            Case "MinGraph", "MaxGraph"
                                                wCanDati = NUM_to_STRINGA_decimali_significativi(Val(wCanDati), 10, ".")
                                        End Select
                                        GetChannelsControl().ChannelsBar.ChangeItem(itemNumber, Nothing, wCanDati, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                    End If
                            End Select

                        Case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX

                            Dim WFlagSelected As Boolean

                            WFlagSelected = CBool(value)

                            ' When property-grid events are disabled, the whole handler ends here,
                            ' so neither the group refresh nor VisualizzaCanale runs.
                            If Not PropertyGridEventsEnabled Then Exit Sub

                            'controllo se l'evento è generato dal programma o da una modifica dell'utente da gui
                            If Not (Convert.ToBoolean(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(itm.Name)) = WFlagSelected) Then

                                'aggiornamento controlli
                                ClearNeedListChild(CHANNELS_ALL)

                                ' The write sits inside a fixed sequence: the child need list is
                                ' cleared first, then after the write the need list is rebuilt,
                                ' the database is updated and the grid need list is refreshed.
                                DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(itm.Name) = WFlagSelected

                                SD10s_CHANNELS_UPDATENEEDLIST(True)
                                UpdateDB()

                                SD10s_CHANNELS_UPDATENEEDLIST_ALL(CHANNELS_ALL)

                            End If

                        Case PROPERTYCONTROL_ITEMTYPE.COMMAND

                        Case PROPERTYCONTROL_ITEMTYPE.TEXT

                    End Select


                    ' After an edit, change flags are recomputed and the text boxes are
                    ' normalised. Parent and then child groups are then reconciled against the
                    ' current row. The Boolean somethingHasChanged is shared by both group passes
                    ' and is not reset between them.
                    If Not DisabledChangeIndexEvent Then

                        If IndiceRecordCanaleCorrenteBase0 > -1 Then

                            ImpostaModificheCanali(VerificaModificheCanali())
                            RiempiCaselleTestoNonNumericheOCancellaENormalizzaCaselleTestoNumeriche()

                            'gestione dei reletivi Gruppi (Parent o Child o Grand Parents)
                            recCorr = DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)
                            GestisciItemGruppiParent_Code(GruppiAbilitati, recCorr, somethingHasChanged)
                            ' recCorr is read again before the child pass so it refers to the row
                            ' as it stands after the parent pass.
                            recCorr = DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)
                            GestisciItemGruppiChild_Code(GruppiAbilitati, recCorr, DeviceDataSet, somethingHasChanged)
                            ' The need lists, database, group links and chart are refreshed only
                            ' when a group pass reported a change.
                            If somethingHasChanged Then
                                SD10s_CHANNELS_UPDATENEEDLIST(True)
                                ClearNeedListChild(CHANNELS_ALL)
                                UpdateDB()
                                SD10s_CHANNELS_UPDATENEEDLIST_ALL(CHANNELS_ALL)
                                ModifyVarGroupLink(ChannelsNavigator, CHANNELS_Groups, "", "")
                                AggiornaGraficoCanali()
                            End If
                        End If

                    End If

                    ' Every processed item ends by redisplaying the current channel, so the
                    ' property grid reflects the stored row.
                    VisualizzaCanale(GetChannelsControl().IndiceRecordCanaleCorrenteBase0, False)

                End If

        End Select

    End Sub

    ''' <summary>
    ''' Snaps a value to the nearest one the channel can store by converting scaled to raw and back.
    ''' The converter is built from the two gain/offset text boxes. Floating types pass through
    ''' Single for 4 bytes or Double for 8 bytes; any other byte count leaves the value unchanged.
    ''' For an identity scaling and 4 bytes, 0.1 comes back as 0.100000001490116.
    ''' </summary>
    Private Sub AllineaValoreAllaRisoluzione(ByRef valore As Double)

        Dim nByte As Integer
        Dim conv As ScaleConverter
        Dim valSingle As Single
        Dim valDoppio As Double
        Dim bigEndian As Boolean
        Dim overflow As Boolean
        Dim valBin As ULong

        ' The byte count is read from the current channel row, so a valid current index is needed
        ' before calling.
        nByte = CInt(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0).Item("NByteSingleValue"))
        ' Val parses with a dot separator regardless of culture and yields 0 for text with no
        ' leading number; the remaining constructor arguments are fixed constants.
        conv = New ScaleConverter(Val(CanDatiG1.Text), Val(CanDatiO1.Text), Val(CanDatiG2.Text), Val(CanDatiO2.Text), 1.0, 0.0, 1, 0, 0, 0, 0)

        If TipoDatoInVirgolaMobile() Then
            If nByte = 4 Then
                valSingle = conv.IngToIng_Scaled_to_Orig_X_Single(CSng(valore))
                valore = conv.IngOrigToScaledIng_X_Single(valSingle)
            ElseIf nByte = 8 Then
                valDoppio = conv.IngToIng_Scaled_to_Orig_X_Double(valore)
                valore = conv.IngOrigToScaledIng_X_Double(valDoppio)
            End If
        Else
            ' Integer types are encoded into nByte bytes with the row's byte order and then
            ' decoded, so the value is replaced by the integer level it maps to.
            bigEndian = FormatoBigEndian()
            valBin = conv.Ingtobin_X(valore, nByte, bigEndian, overflow)
            valore = conv.Bintoing_X(valBin, nByte, bigEndian)
        End If

    End Sub

    ''' <summary>
    ''' Turns automatic validation on and mirrors it in the editor checkbox. It then reloads the
    ''' Channels table from the database and restores the selection. The control stays hidden from
    ''' the reload until the grid has been refreshed.
    ''' </summary>
    Private Sub ChannelsNavigator_Validazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_Validazione.Click
        If Not AUTOMATICVALIDATIONENABLED Then
            AUTOMATICVALIDATIONENABLED = True
            frmDeviceEditor.AutomaticValidationIsEnabled.Checked = AUTOMATICVALIDATIONENABLED
        End If

        Dim OLDindiceCorrenteBase0 As Int32
        Dim wDataRiferimento As DateTime
        Dim wStringaTempo As String

        ' The index is saved before the reload because the reload and the category change can
        ' leave IndiceRecordCanaleCorrenteBase0 pointing elsewhere.
        OLDindiceCorrenteBase0 = IndiceRecordCanaleCorrenteBase0


        ClearNeedListChild(GetChannelsControl().CHANNELS_ALL)
        GetChannelsControl().Visible = False
        wStringaTempo = baseEndInit(wDataRiferimento)
        CaricaDB_SuCMemTable(wStringaTempo, False, True, "Channels", True, True)



        ScegliLaCategoriaCorrente_Code()

        ' The old index is kept if it is still in range, and -1 becomes 0 when rows exist. If it
        ' is past the end, the last row is shown: an old index of 7 with 5 rows shows row 4. With
        ' an empty table and an old index of -1, VisualizzaCanale is called with -1.
        If OLDindiceCorrenteBase0 < DeviceDataSet.Tables("Channels").Rows.Count Then
            If OLDindiceCorrenteBase0 = -1 And DeviceDataSet.Tables("Channels").Rows.Count > 0 Then OLDindiceCorrenteBase0 = 0
            VisualizzaCanale(OLDindiceCorrenteBase0, False)
        Else
            If DeviceDataSet.Tables("Channels").Rows.Count > 0 Then
                VisualizzaCanale(DeviceDataSet.Tables("Channels").Rows.Count - 1, False)
            Else
                IndiceRecordCanaleCorrenteBase0 = -1
            End If
        End If


        UpdateDB()
        SD10s_CHANNELS_UPDATENEEDLIST_ALL(GetChannelsControl().CHANNELS_ALL)
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(GetChannelsControl().CHANNELS_ALL)
        GetChannelsControl().Visible = True

    End Sub

    ''' <summary>
    ''' The navigator buttons for add, delete, inheritance and completion pass straight to their
    ''' worker routines.
    ''' </summary>
    Private Sub ChannelsNavigator_AddNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_AddNewItem.Click

        AggiungiCanaliAlle()


    End Sub

    Private Sub ChannelsNavigator_DeleteItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_DeleteItem.Click

        DeleteRowFromChannels()

    End Sub

    Private Sub ChannelsNavigator_Inherits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_Inherits.Click

        ApriEreditarietaCanaliSelezionati()

    End Sub

    Private Sub ChannelsNavigator_CompleteWithDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_CompleteWithDevice.Click

        CompletaCanaliConAltroDevice()

    End Sub

    ''' <summary>
    ''' Filters the grid by a case-insensitive substring match. Only visible columns named
    ''' VarNameL*, DescL* or FactoryName are searched. Binding is suspended while rows are hidden,
    ''' because a bound DataGridView refuses to hide the row at the currency manager's position.
    ''' </summary>
    Private Sub FiltratoChannel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FiltratoChannel.TextChanged
        Dim SearchString As String


        SearchString = FiltratoChannel.Text.Trim()

        Dim current As CurrencyManager = CType(Me.BindingContext(CHANNELS_ALL.DataSource), CurrencyManager)

        current.SuspendBinding()

        Dim index As Integer = -1


        Dim columnsToSearch As New List(Of String)()

        'determino su quali colonne fare la ricerca
        For Each col As DataGridViewColumn In CHANNELS_ALL.Columns
            If col.Visible AndAlso
                    (col.Name.StartsWith("VarNameL") Or col.Name.StartsWith("DescL") Or col.Name = "FactoryName") Then
                columnsToSearch.Add(col.Name)
            End If
        Next

        SearchString = SearchString.ToUpper()

        Dim sw As New Stopwatch()
        sw.Start()

        'backup autosize
        'La modalità Fill impiega molto tempo perchè il calcolo è effetuati tenendo conto dell'interezza del datagridview.
        'la modalità "all cells" richiede meno tempo perchè il calcolo si basa solo su quelle mostrate.
        Dim tempColAutoSize(CHANNELS_ALL.Columns.Count) As DataGridViewAutoSizeColumnMode

        'adjustment
        For Each col As DataGridViewColumn In CHANNELS_ALL.Columns
            tempColAutoSize(col.Index) = col.AutoSizeMode
            col.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Next

        ' SearchIsEnabled is cleared while rows are toggled and set again once they are done.
        SearchIsEnabled = False


        If SearchString = "" Then
            'reset - all record are visible
            For Each row As DataGridViewRow In CHANNELS_ALL.Rows
                row.Visible = True
                ' index records the first row made visible, so an empty search points at row 0.
                If index < 0 Then index = row.Index
            Next row
        Else
            For Each row As DataGridViewRow In CHANNELS_ALL.Rows
                Dim Visible As Boolean = False

                'search in ChannelsDatagridview.Columns collection - string comparison
                For Each columnName As String In columnsToSearch
                    If row.Cells(columnName).Value.ToString().ToUpper().Contains(SearchString) Then
                        Visible = True
                        If index < 0 Then index = row.Index
                        Exit For
                    End If
                Next columnName

                ' A row stays visible when any searched column contains the text; the first hit
                ' ends the column loop for that row.
                row.Visible = Visible
            Next row
        End If

        SearchIsEnabled = True

        'return autosize
        For Each col As DataGridViewColumn In CHANNELS_ALL.Columns
            col.AutoSizeMode = tempColAutoSize(col.Index)
        Next

        sw.Stop()


        current.ResumeBinding()

        ' If there is no current channel or its row was filtered out, the first match is shown.
        ' For example, when filtering hides current row 3 and row 10 is the first match, row 10 is
        ' displayed. With no match at all, the channel bar and group box are hidden.
        If IndiceRecordCanaleCorrenteBase0 < 0 OrElse (CHANNELS_ALL.Rows(IndiceRecordCanaleCorrenteBase0).Visible = False) Then

            If index > -1 Then
                VisualizzaCanale(index, False)
            Else
                'in questo caso lo nascondo il componente ChannelBar
                CType(ChannelsBar, System.Windows.Forms.Control).Visible = False

                GroupBoxGruppi.Visible = False

            End If
        Else
            VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, False)
        End If

    End Sub

    ''' <summary>
    ''' On Enter, searches FactoryName, then the name column and then the description column for the
    ''' selected language, using a VB Like pattern built by LikeStringWildcardsPlain on the
    ''' upper-cased text. The search starts after the current row and then wraps to the start. With
    ''' 10 rows and current row 5, rows 6 to 9 are checked, then rows 0 to 5.
    ''' </summary>
    Private Sub RICERCATO_Channel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Channel.KeyDown

        Dim IndiceRec As Integer = -1
        Dim FactoryName, Varname, Desc As String
        Dim indexReset As Integer

        Select Case e.KeyCode
            Case Keys.Enter

                indexReset = IndiceRecordCanaleCorrenteBase0

                Varname = "VarNameL" & Trim(Str(SharedVars.extern_Selected_Language))
                Desc = "DescL" & Trim(Str(SharedVars.extern_Selected_Language))
                FactoryName = LikeStringWildcardsPlain(UCase(Trim(RICERCATO_Channel.Text)))
                ' The shared current index serves as the loop variable, so it is restored from
                ' indexReset at the end before any match is shown.
                For IndiceRecordCanaleCorrenteBase0 = IndiceRecordCanaleCorrenteBase0 + 1 To DeviceDataSet.Tables("Channels").Rows.Count - 1
                    If UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item("FactoryName"))) Like FactoryName Then
                        IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                        Exit For
                    ElseIf UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(Varname))) Like FactoryName Then
                        IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                        Exit For
                    ElseIf UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(Desc))) Like FactoryName Then
                        IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                        Exit For
                    End If
                Next

                If IndiceRec = -1 Then

                    For IndiceRecordCanaleCorrenteBase0 = 0 To DeviceDataSet.Tables("Channels").Rows.Count - 1
                        ' The wrap pass stops once it passes the starting row; when the start was
                        ' -1 the forward pass has already covered every row, and this loop exits
                        ' at once.
                        If IndiceRecordCanaleCorrenteBase0 > indexReset Then Exit For
                        If UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item("FactoryName"))) Like FactoryName Then
                            IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                            Exit For
                        ElseIf UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(Varname))) Like FactoryName Then
                            IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                            Exit For
                        ElseIf UCase(CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0).Item(Desc))) Like FactoryName Then
                            IndiceRec = CShort(IndiceRecordCanaleCorrenteBase0)
                            Exit For
                        End If
                    Next

                End If

                ' The index is restored before VisualizzaCanale, so a failed search leaves the
                ' selection unchanged.
                IndiceRecordCanaleCorrenteBase0 = indexReset
                If IndiceRec >= 0 Then
                    VisualizzaCanale(IndiceRec, False)
                End If

        End Select

    End Sub


    ''' <summary>
    ''' The sender must be a TextBox or CType throws InvalidCastException. The text change is passed
    ''' to PersoScala.
    ''' </summary>
    Private Sub Filtro_TastoVirgolaEn_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        PersoScala(CType(sender, System.Windows.Forms.TextBox))

    End Sub

    ''' <summary>
    ''' The key-up event is forwarded with its key data to TastoScala, with the same TextBox
    ''' requirement on the sender.
    ''' </summary>
    Private Sub Filtro_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        TastoScala(CType(sender, System.Windows.Forms.TextBox), e)

    End Sub
End Class
End Namespace
