' A user control that edits the virtual channels table of the loaded device through a sortable
' grid, a search box, a toolbar and a grouped properties bar. The field
' IndiceRecordCanaleVirtualeCorrenteBase0 is the shared cursor: the grid, the search, the
' properties bar and the add, delete, inherit and import routines all read it, and most of them
' finish with Record_Corrente and a grid reload so the selection and the bar show the same row.
' Edits go straight into DeviceDataSet rows and then set the changed flag. The import routine can
' also add rows to the CalibrationScalings and Groups tables.
Imports GallaNor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.FormAndControlModule

Namespace IxdeLio
Public Class VirtualChannelsControl

    ''' <summary>
    ''' Zero-based index of the virtual channel row shown in the properties bar, or -1 when no row
    ''' is current. Code that indexes table rows with it, such as AggiornaFormato,
    ''' AggiornaLimitiGrafico and Edit_Scaling_Code, needs a value from 0 to row count minus one.
    ''' The search handler briefly uses this field as its loop variable and then restores it.
    ''' </summary>
    Public IndiceRecordCanaleVirtualeCorrenteBase0 As Integer = -1

#Region "New"

    ''' <summary>
    ''' Sets the cursor to -1, loads the localized captions, and fills the properties bar. Groups
    ''' get keys 0, 1, 2, 3, 5, 6 and 7, and items get numeric keys. The event handler later
    ''' switches on these item keys, and ChangeItem calls use them to address single items, so a key
    ''' changed here must also be changed in those places.
    ''' </summary>
    Public Sub New()
        ' reset current record channel
        IndiceRecordCanaleVirtualeCorrenteBase0 = -1

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ' change the height of rows in the data view
        VIRTUALCHANNELS_ALL.RowTemplate.Height = AltezzaRigaDgv

        ' Add delegate to control itself and handle events.
        AddHandler RICERCATO_VirtualChannel.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown
        ' The PreviewKeyDown handler is attached to the hosted control of the search box, not to
        ' the toolbar item, so key previews from the text box itself reach Ricerca_PreviewKeyDown.
        RICERCATO_VirtualChannel.ToolTipText = RicercaToolTipText

        ' Create the context menus.
        INIT_CONTEXT_MENUS(Me)

        'Carico le risorse che devono essere caricate al momento della creazione
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        ' Navigator tool tips.
        Me.VirtualChannelsNavigator_DeleteItem.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_DELETE", Nothing)
        ' Each navigator button takes its tooltip text from the frmDeviceEditor language table, so
        ' the tooltips follow the selected language.
        Me.VirtualChannelsNavigator_AddNewItem.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_CHANNEL_APPEND", Nothing)
        Me.VirtualChannelsNavigator_CompleteWithDevice.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE", Nothing)
        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)

        ' Initialize the layout of the properties control.
        Me.VirtualChannelsBar.Init(GetLangItem("frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND", Nothing), 1.0F, MenuTableCurrentLanguageAsDictionary(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel))

        ' Add the property groups and items to the properties control.
        Dim MainPropertyGroupsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyGroup)

        Dim GeneralPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' ID and Formula are LABEL items, and the event handler only stores edits for items whose
        ' Name is not empty. Their names must therefore match column names of the VirtualChannels
        ' table.
        GeneralPropertyItemsDictionary.Add(80, New ValnoTix.Types.propertyItem("ID", GetLangItem("frmDeviceEditor", "LABEL_CH_ID", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        GeneralPropertyItemsDictionary.Add(81, New ValnoTix.Types.propertyItem("Formula", GetLangItem("frmDeviceEditor", "LABEL_CH_FORMULA", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(0, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP", Nothing), GeneralPropertyItemsDictionary, True, True))

        Dim NamesPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' The column name carries the selected language number. Str returns a leading space for
        ' positive numbers and Trim removes it, so language 2 gives "VarNameL2". The search
        ' handler builds its column names the same way.
        NamesPropertyItemsDictionary.Add(15, New ValnoTix.Types.propertyItem("VarNameL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        NamesPropertyItemsDictionary.Add(16, New ValnoTix.Types.propertyItem("DescL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ' The ASAP3 name item takes Asap3Abilitato in the argument position where the other items
        ' pass True.
        NamesPropertyItemsDictionary.Add(17, New ValnoTix.Types.propertyItem("ASAPName", GetLangItem("frmDeviceEditor", "LABEL_CH_ASAP3", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, Asap3Abilitato, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(1, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP", Nothing), NamesPropertyItemsDictionary, True, True))

        Dim EngineeringPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)

        ' The scaling row control starts with an empty name. It hides the formula selector and
        ' shows only the scaling list and the edit button. Clicks on it reach the handler as the
        ' tags "SelectScaling" and "EditScalingOrFormula".
        Dim scalingID As String = ""
        Dim c2 As New ValnoTix.EditSelectScalingAndFormulaRowControl
        c2.Name = "VirtualChannel_ScalingID"
        ' The font is multiplied by the bar's FontScale, so this embedded control matches the text
        ' size of the bar.
        c2.ScalingFormula_Name.Font = New System.Drawing.Font(c2.ScalingFormula_Name.Font.FontFamily, c2.ScalingFormula_Name.Font.Size * VirtualChannelsBar.FontScale)
        c2.ScalingFormula_Name.Text = scalingID
        c2.SelectFormula.Visible = False
        c2.SelectScaling.Visible = True
        c2.EditScalingOrFormula.Visible = True

        ToolTip1.SetToolTip(c2.EditScalingOrFormula, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA", Nothing))
        ToolTip1.SetToolTip(c2.SelectScaling, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST", Nothing))
        ' Item 20 is a TEXT item hosting the scaling row control. Search_Scaling_Code later
        ' updates it through ChangeItem(20, ...).
        EngineeringPropertyItemsDictionary.Add(20, New ValnoTix.Types.propertyItem("VirtualChannel_ScalingID", GetLangItem("frmDeviceEditor", "LABEL_CH_SCALINGID", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT, c2, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ' MinGraph (22) and MaxGraph (25) are converted through a ScaleConverter in the event
        ' handler before being stored. AggiornaLimitiGrafico writes them back to the bar using
        ' these same keys.
        EngineeringPropertyItemsDictionary.Add(22, New ValnoTix.Types.propertyItem("MinGraph", GetLangItem("frmDeviceEditor", "LABEL_CH_MINCUST", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        EngineeringPropertyItemsDictionary.Add(25, New ValnoTix.Types.propertyItem("MaxGraph", GetLangItem("frmDeviceEditor", "LABEL_CH_MAXCUST", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(2, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP", Nothing), EngineeringPropertyItemsDictionary, True, True))

        Dim UIPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' Item 33 shows the Format column. AggiornaFormato refreshes it by this key after a
        ' successful validation.
        UIPropertyItemsDictionary.Add(33, New ValnoTix.Types.propertyItem("Format", GetLangItem("frmDeviceEditor", "TXT24", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        UIPropertyItemsDictionary.Add(34, New ValnoTix.Types.propertyItem("Unit", GetLangItem("frmDeviceEditor", "TXT25", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(3, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP", Nothing), UIPropertyItemsDictionary, True, True))

        Dim OnlinePropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' Item 52 is a header label with white text on a teal background. Its Name is empty, so
        ' value events from it never pass the handler's name check.
        OnlinePropertyItemsDictionary.Add(52, New ValnoTix.Types.propertyItem("", GetLangItem("frmDeviceEditor", "TXT18", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, "", Nothing, False, True, System.Drawing.Color.White, System.Drawing.Color.FromArgb(0, 128, 128), -1, Double.NaN, Double.NaN, "", False))
        ' Item 53 is a COMMAND button. Its click is the only event that the handler routes by item
        ' key and not by item name, and it triggers LEGGI_VALORE_ONLINE.
        OnlinePropertyItemsDictionary.Add(53, New ValnoTix.Types.propertyItem("", "", ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.COMMAND, Nothing, GetLangItem("frmDeviceEditor", "CMD15", Nothing), Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(5, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ONLINEPROPERTYGROUP", Nothing), OnlinePropertyItemsDictionary, True, True))

        Dim EventsPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' The Open flag is a checkbox item. The handler writes its value into the row only when
        ' the value differs from the stored one and ModificaAbilitata is set.
        EventsPropertyItemsDictionary.Add(61, New ValnoTix.Types.propertyItem("Open", GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, GetLangItem("ToolTip", "OPENVARIABLE", Nothing), False))

        MainPropertyGroupsDictionary.Add(6, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP", Nothing), EventsPropertyItemsDictionary, True, True))

        Dim NotesPropertyItemsDictionary As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        'create multiline textbox
        Dim t2 As New ValnoTix.MultiLineTextBox(MenuTableCurrentLanguageAsDictionary(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel))
        t2.Name = "Notes"
        t2.Font = New System.Drawing.Font(t2.Font.FontFamily, t2.Font.Size * VirtualChannelsBar.FontScale)
        ' The height argument is ten times the scaled font size. For example, a 9 point font gives
        ' CInt(90) = 90.
        NotesPropertyItemsDictionary.Add(70, New ValnoTix.Types.propertyItem("Notes", GetLangItem("frmDeviceEditor", "LABEL_C_NOTES", Nothing), ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT, t2, "", Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, CInt(t2.Font.Size * 10), Double.NaN, Double.NaN, "", False))

        MainPropertyGroupsDictionary.Add(7, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NOTESGROUP", Nothing), NotesPropertyItemsDictionary, True, True))

        ' All groups are added in one call, and only afterwards is SomethingHasHappened wired. The
        ' handler is therefore attached to a bar that already holds every item.
        Me.VirtualChannelsBar.AddGroups(MainPropertyGroupsDictionary)

        ' Add delegate to properties control in order to handle events.
        AddHandler Me.VirtualChannelsBar.SomethingHasHappened, AddressOf PROPERTYCONTROL_SomethingHasHappened
    End Sub

#End Region

#Region "Properties control"

    ''' <summary>
    ''' Central handler for the properties bar. It fetches the latest event attributes from the
    ''' sending PropertyControl, then branches on the item key. Key 53 runs the online read. Every
    ''' other key is handled by item type: notes and scaling text, label values, or checkboxes. The
    ''' new value is written into the current VirtualChannels row. When no other window is open, it
    ''' runs the validation pair and, if that passes, refreshes the grid, the limits and the format.
    ''' </summary>
    Private Sub PROPERTYCONTROL_SomethingHasHappened(ByVal sender As Object, e As EventArgs)
        Dim OK_leggiCONTROLLO As Boolean
        Dim ctrl As ValnoTix.PropertyControl = CType(sender, ValnoTix.PropertyControl)

        ' Variables to hold information about the event.
        Dim PropertyControlID As Integer = 0
        Dim GroupProperty As ValnoTix.Types.propertyGroup = Nothing
        Dim ItemPropertyID As Integer = 0
        Dim ItemProperty As ValnoTix.Types.propertyItem = Nothing
        Dim EventItemProperty_TagName As String = ""
        Dim EventItemProperty_EventCaller As String = ""

        Dim EventItemProperty As Object = Nothing

        ' The attributes are returned through ByRef arguments: the item key, the item, a tag
        ' naming the sub-control, the caller event name and the raw value.
        ctrl.GetLatestEventAttributes(PropertyControlID, GroupProperty, ItemPropertyID, ItemProperty, EventItemProperty_TagName, EventItemProperty_EventCaller, EventItemProperty)

        Dim colore As System.Drawing.Color
        colore = System.Drawing.SystemColors.WindowText
        ' The color and the error flag are passed by reference to InserisciValoreNelRecord on
        ' every write. Their values after the call are not used in this method.
        Dim trovato_errore_vasco As Boolean = False

        ' Variables to hold current record indexes in current table.
        Dim INDICE_RECORD_CORRENTE As Integer = IndiceRecordCanaleVirtualeCorrenteBase0

        ' Try to retrieve the propertyItem that will handle the event.
        Select Case ItemPropertyID

            ' The button press arrives as tag "Button" with caller "Click". Both are checked, so
            ' other events on the same item do nothing.
            Case 53

                ' Event handler for the button in the properties bar.

                ' This structure allows us to easily "peel back the layers" of the event, narrowing to a specific data point that was clicked.
                If EventItemProperty_TagName = "Button" Then

                    ' We've narrowed the event down to this specific item.
                    If EventItemProperty_EventCaller = "Click" Then

                        LEGGI_VALORE_ONLINE()

                    End If

                End If

            Case Else

                ' Event handler for the value being changing in the properties bar.
                '-------------------------------------------------------------------

                ' This will make sure the event is reacting to a cell change that actually belongs in the properties bar.
                If ItemProperty.Name <> "" And ItemProperty.Enabled Then

                    ' Copy changes to base management tables structure.
                    Select Case ItemProperty.PropertyItemType

                        Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TEXT

                            ' Event handler for specific controls within the properties bar.
                            '----------------------------------------------------------------

                            Select Case ItemProperty.Name
                                Case "Notes"
                                    Dim VALORE As String = CStr(EventItemProperty)
                                    ' The notes text is stored as the raw value of the event,
                                    ' using the item name as the column name.
                                    InserisciValoreNelRecord(DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), ItemProperty.Name, VALORE, True, colore, trovato_errore_vasco, False, False)

                                Case "VirtualChannel_ScalingID"

                                    ' The scaling row reports which inner button raised the event
                                    ' through the tag name. Edit jumps to the scalings tab. Select
                                    ' opens the lookup.
                                    If EventItemProperty_TagName = "EditScalingOrFormula" Then

                                        If EventItemProperty_EventCaller = "Click" Then
                                            Edit_Scaling_Code()
                                        End If

                                    ElseIf EventItemProperty_TagName = "SelectScaling" Then

                                        If EventItemProperty_EventCaller = "Click" Then
                                            ' The current ID is read from the row and then passed
                                            ' ByRef to the lookup. If FindScalingID does not
                                            ' accept a new code, the variable keeps the old value,
                                            ' and the old ID is written back unchanged.
                                            Dim codiceScalatura As String = StringModule.StringaNonNull(DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), "VirtualChannel_ScalingID")
                                            Search_Scaling_Code(codiceScalatura)
                                            InserisciValoreNelRecord(DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), ItemProperty.Name, codiceScalatura, True, colore, trovato_errore_vasco, False, False)
                                        End If
                                    End If

                            End Select

                        Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.LABEL

                            Dim VALORE As String = CStr(EventItemProperty) ' stringa

                            Select Case ItemProperty.Name
                                Case "MinGraph", "MaxGraph"
                                    ' The converter is built from the four texts CanDatiG1,
                                    ' CanDatiO1, CanDatiG2 and CanDatiO2, parsed with Val. The
                                    ' typed value is converted from scaled to original and then
                                    ' back to scaled. The result is the value as it passes through
                                    ' that scaling in both directions.
                                    Dim temp_scalature As New ScaleConverter(Val(CanDatiG1.Text), Val(CanDatiO1.Text), Val(CanDatiG2.Text), Val(CanDatiO2.Text), 1.0, 0.0, 1, 0, 0, 0, 0)

                                    Dim tempvaloreOrig As Double = temp_scalature.IngToIng_Scaled_to_Orig_X_Double(StringModule.ValVirgole(VALORE, False), False)

                                    ' The "R" format keeps the full double precision. The comma
                                    ' replacement makes the stored text use a dot whatever the
                                    ' culture, so "1,5" becomes "1.5".
                                    VALORE = temp_scalature.IngOrigToScaledIng_X_Double(tempvaloreOrig).ToString("R").Replace(",", ".")

                            End Select
                            ' The bar is updated only when InserisciValoreNelRecord returns True.
                            ' A rejected value leaves the bar item as the user typed it until
                            ' Record_Corrente refreshes it.
                            If InserisciValoreNelRecord(DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), ItemProperty.Name, VALORE, True, colore, trovato_errore_vasco, False, False) = True Then

                                Select Case ItemProperty.Name

                                    Case "MinGraph", "MaxGraph"
                                        ' For the graph limits, the text shown in the bar is
                                        ' reformatted with up to ten significant decimals and a
                                        ' dot separator. The row keeps the "R" text.
                                        VALORE = StringModule.NUM_to_STRINGA_decimali_significativi(Val(VALORE), 10, ".")

                                End Select

                                VirtualChannelsBar.ChangeItem(ItemPropertyID, Nothing, VALORE, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                            End If

                        Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX

                            Dim VALORE As Boolean = CBool(EventItemProperty) ' bool

                            ' When editing is not enabled, the handler returns at once. It also
                            ' skips the validation and the Record_Corrente refresh below.
                            If Not ModificaAbilitata Then Return

                            ' An unchanged checkbox value does nothing. A changed value is written
                            ' directly into the column, and the grid is rebuilt.
                            If Convert.ToBoolean(DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE)(ItemProperty.Name)) = VALORE Then
                            Else
                                Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)

                                DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE)(ItemProperty.Name) = VALORE
                                SetChangedflag(True)
                                DIM_REALE_TABELLEBase()
                                Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)

                            End If

                    End Select

                    ' Validation runs only when no other window is open and a row is current. The
                    ' two checks share OK_leggiCONTROLLO through ByRef, so the refresh below
                    ' depends on the outcome of the second call.
                    If ApertaQualcheFinestra = False Then
                        If INDICE_RECORD_CORRENTE > -1 Then
                            Call_LeggiPropertyInDeviceEditorCSectionGridView(ModalitaAvanzata, DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), OK_leggiCONTROLLO)
                            CONTROLLA_READ_X1_e_CTRLS_from_Obj(ModalitaAvanzata, DeviceDataSet.Tables("VirtualChannels").Rows(INDICE_RECORD_CORRENTE), DeviceDataSet, OK_leggiCONTROLLO)

                            If OK_leggiCONTROLLO Then

                                SetChangedflag(True)
                                Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
                                DIM_REALE_TABELLEBase()
                                Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
                                ' The limit and format items are pushed back to the bar only after
                                ' a successful check. Both routines index the row with the cursor,
                                ' which at this point is known to be at least 0.
                                AggiornaLimitiGrafico()
                                AggiornaFormato()

                            End If

                        End If
                    End If

                    ' Update the datagridview.
                    Record_Corrente(INDICE_RECORD_CORRENTE, False)

                End If

        End Select
    End Sub

#End Region

    ''' <summary>
    ''' Opens the scaling lookup only while table loading is allowed. It starts from the code passed
    ''' in. When FindScalingID accepts a code, it stores that code in the ByRef argument and shows
    ''' it in bar item 20. Otherwise the caller's value is left untouched.
    ''' </summary>
    Public Sub Search_Scaling_Code(ByRef value As String)

        If PERMETTI_CARICA_TABELLE_ Then
            Dim codice As String = value
            If FindScalingID(codice) Then
                value = codice
                Dim EditSelectRowControl As ValnoTix.EditSelectRowControl = Nothing

                VirtualChannelsBar.ChangeItem(20, EditSelectRowControl, value, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the device editor to the scalings tab and moves that tab's binding source to the
    ''' scaling whose ID equals the current channel's VirtualChannel_ScalingID. The comparison uses
    ''' the = operator on strings, so the ID must match with the same case. If nothing matches, the
    ''' position is left where it was. The cursor must point to an existing row.
    ''' </summary>
    Public Sub Edit_Scaling_Code()

        If PERMETTI_CARICA_TABELLE_ Then
            frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageScalings")

            For I As Integer = 0 To GetScalingsControl().ScalingsNavigator.BindingSource.Count - 1
                Dim RiferimentoRecordBase_ As System.Data.DataRow = CType(GetScalingsControl().ScalingsNavigator.BindingSource.List(I), System.Data.DataRowView).Row
                If CStr(RiferimentoRecordBase_("ID")) = StringModule.StringaNonNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0), "VirtualChannel_ScalingID") Then
                    GetScalingsControl().ScalingsNavigator.BindingSource.Position = I
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole page. It first turns automatic validation on and mirrors it on the
    ''' editor's checkbox. It hides the properties bar while the grid data is reloaded, then brings
    ''' the cursor back into range before showing the bar again.
    ''' </summary>
    Private Sub RicaricaPaginaCanaliVirtuali(sender As Object, e As System.EventArgs)
        If Not VABUONOQUESTO Then
            VABUONOQUESTO = True
            frmDeviceEditor.AutomaticValidationIsEnabled.Checked = VABUONOQUESTO
        End If

        ' The cursor is saved before the reload and then clamped. With 5 rows, -1 becomes 0, 3
        ' stays 3, and 7 becomes 4, the last row. With an empty table it is set to -1 without
        ' calling Record_Corrente.
        Dim INDICE_RECORD_CHE_SICURAMENTE_C_È_ As Integer = IndiceRecordCanaleVirtualeCorrenteBase0
        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)

        VirtualChannelsBar.Visible = False
        Dim DATA_OGGI As DateTime
        ' buttobase receives DATA_OGGI and returns the text that AGGIORNA_GRIGLIA_DATI takes as
        ' its first argument.
        Dim TESTO_DATA_AGGIORNAMENTO_SELEZIONE As String = buttobase(DATA_OGGI)

        AGGIORNA_GRIGLIA_DATI(TESTO_DATA_AGGIORNAMENTO_SELEZIONE, False, True, "VirtualChannels", True, True)

        seleziona_dimensioni_datagrand_3colonne_sinistra()
        If INDICE_RECORD_CHE_SICURAMENTE_C_È_ < DeviceDataSet.Tables("VirtualChannels").Rows.Count Then
            If INDICE_RECORD_CHE_SICURAMENTE_C_È_ = -1 And DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
                INDICE_RECORD_CHE_SICURAMENTE_C_È_ = 0
            End If

            Record_Corrente(INDICE_RECORD_CHE_SICURAMENTE_C_È_, False)
        Else

            If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then

                Record_Corrente(DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1, False)
            Else
                IndiceRecordCanaleVirtualeCorrenteBase0 = -1
            End If

        End If

        DIM_REALE_TABELLEBase()

        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
        CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)

        VirtualChannelsBar.Visible = True
    End Sub

#Region "Toolbar"

    ''' <summary>
    ''' Deletion runs the rules in OnDeleteVariable. Outside expert mode only the last row can be
    ''' deleted, and in expert mode the user must confirm.
    ''' </summary>
    Private Sub VirtualChannelsNavigator_DeleteItem_Click(sender As System.Object, e As System.EventArgs) Handles VirtualChannelsNavigator_DeleteItem.Click

        OnDeleteVariable()
    End Sub

    Private Sub VirtualChannelsNavigator_AddNewItem_Click(sender As Object, e As EventArgs) Handles VirtualChannelsNavigator_AddNewItem.Click

        OnAddVariables()
    End Sub

    Private Sub VirtualChannelsNavigator_Inherit_Click(sender As System.Object, e As System.EventArgs)
        OnInheritVariable()
    End Sub

    Private Sub VirtualChannelsNavigator_CompleteWithDevice_Click(sender As System.Object, e As System.EventArgs) Handles VirtualChannelsNavigator_CompleteWithDevice.Click
        OnOtherVariableSelectVariables()
    End Sub

    ''' <summary>
    ''' Enter searches forward from the row after the current one to the end of the table, then
    ''' wraps from row 0 up to and including the current row. The match runs against ID, then the
    ''' localized name column, then the localized description column. The first row where any of
    ''' them matches is selected.
    ''' </summary>
    Private Sub RICERCATO_VirtualChannel_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_VirtualChannel.KeyDown
        ' ricerca
        Dim qwer As String
        Dim trovato_VirtualChannel As Integer = -1
        Dim IDcanale As String
        Dim Desccanale As String
        Dim temp_indice_record_corrente As Integer

        Select Case e.KeyCode

            Case System.Windows.Forms.Keys.Return

                temp_indice_record_corrente = IndiceRecordCanaleVirtualeCorrenteBase0

                IDcanale = "VarNameL" & Trim(Str(SharedVars.extern_Selected_Language))
                Desccanale = "DescL" & Trim(Str(SharedVars.extern_Selected_Language))

                ' The typed text is trimmed and upper-cased before it becomes the Like pattern.
                ' Each column value is also upper-cased, so the match ignores case.
                qwer = LikeStringWildcardsPlain(UCase(Trim(RICERCATO_VirtualChannel.Text)))
                ' The loop counter is the shared cursor field itself. The original value kept in
                ' temp_indice_record_corrente is restored after both passes, before
                ' Record_Corrente is called.
                For IndiceRecordCanaleVirtualeCorrenteBase0 = IndiceRecordCanaleVirtualeCorrenteBase0 + 1 To DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1

                    ' ricerca con wildcards
                    If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("ID"))) Like qwer Then
                        trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                        Exit For ' trovato
                    End If
                    ' ricerca con wildcards
                    If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)(IDcanale))) Like qwer Then
                        trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                        Exit For ' trovato
                    End If
                    ' ricerca con wildcards
                    If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)(Desccanale))) Like qwer Then
                        trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                        Exit For ' trovato
                    End If
                Next

                ' ricerca con wildcards non trovato, loop del numero
                If trovato_VirtualChannel = -1 Then
                    ' Wrap-around pass. It stops as soon as it passes the starting index. With 5
                    ' rows and current 2, the first pass checks rows 3 and 4, and this pass checks
                    ' 0, 1 and 2. With current -1, the first pass already covered every row and
                    ' this pass stops at once.
                    For IndiceRecordCanaleVirtualeCorrenteBase0 = 0 To DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1
                        If IndiceRecordCanaleVirtualeCorrenteBase0 > temp_indice_record_corrente Then
                            Exit For
                        End If

                        ' ricerca con wildcards
                        If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("ID"))) Like qwer Then
                            trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                            Exit For ' trovato
                        End If
                        ' ricerca con wildcards
                        If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)(IDcanale))) Like qwer Then
                            trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                            Exit For ' trovato
                        End If
                        ' ricerca con wildcards
                        If UCase(CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)(Desccanale))) Like qwer Then
                            trovato_VirtualChannel = CShort(IndiceRecordCanaleVirtualeCorrenteBase0)
                            Exit For ' trovato
                        End If
                    Next
                End If

                IndiceRecordCanaleVirtualeCorrenteBase0 = temp_indice_record_corrente
                If trovato_VirtualChannel >= 0 Then
                    ' When nothing matches, trovato_VirtualChannel stays -1 and the current row
                    ' does not change.
                    Record_Corrente(trovato_VirtualChannel, False)
                End If

        End Select

    End Sub

    Private Sub RICERCATO_VirtualChannel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RICERCATO_VirtualChannel.Click
        If PERMETTI_CARICA_TABELLE_ Then
        End If
    End Sub

#End Region

#Region "Data grid view and its controls"

    Private Sub CanDatiScala_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        PersoScala(CType(sender, TextBox))
    End Sub

    Private Sub CanDatiScala_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        TastoScala(CType(sender, TextBox), e)
    End Sub

    Private Sub CanDatiScala_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")
    End Sub

    ''' <summary>
    ''' Handles focus leaving a scaling text box. The common handler writes the text into the
    ''' current row. If a row is current, CONTROLLA_SCALATURE_from_Obj checks the scaling, and on
    ''' success the row is redisplayed. Nothing happens while another window is open.
    ''' </summary>
    Public Sub PersoScala(ByVal ctrl As TextBox)
        Dim OK_leggiCONTROLLO As Boolean

        If Not ApertaQualcheFinestra Then
            CommonModule1.TextBoxLostFocusHandler(ctrl, IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")
            If Not (IndiceRecordCanaleVirtualeCorrenteBase0 < 0) Then
                CONTROLLA_SCALATURE_from_Obj(ModalitaAvanzata, DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0), DeviceDataSet, OK_leggiCONTROLLO)
                If OK_leggiCONTROLLO Then Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does the same as PersoScala, but only for the Enter key. Other keys are ignored entirely,
    ''' including by the common key handler.
    ''' </summary>
    Public Sub TastoScala(ByVal ctrl As TextBox, e As KeyEventArgs)
        Dim OK_leggiCONTROLLO As Boolean

        If Not ApertaQualcheFinestra Then
            If e.KeyCode = Keys.Return Then
                CommonModule1.TextBoxKeyDownHandler(ctrl, e, IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")
                If Not (IndiceRecordCanaleVirtualeCorrenteBase0 < 0) Then
                    CONTROLLA_SCALATURE_from_Obj(ModalitaAvanzata, DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0), DeviceDataSet, OK_leggiCONTROLLO)
                    If OK_leggiCONTROLLO Then Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' These plain data text box handlers forward to CommonModule1 with the shared cursor and the
    ''' table name. Like the scaling handlers, they do nothing while another window is open.
    ''' </summary>
    Private Sub CanDatiKeyDown(ByVal sender As Object, e As KeyEventArgs)

        If Not ApertaQualcheFinestra Then CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")

    End Sub

    Private Sub CanDatiTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)

        If Not ApertaQualcheFinestra Then CommonModule1.TextBoxLostFocusHandler(CType(sender, TextBox), IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")

    End Sub

    Private Sub CanDatiTextChanged(ByVal sender As Object, ByVal e As EventArgs)

        If Not ApertaQualcheFinestra Then CommonModule1.TextBoxTextChangedHandler(CType(sender, TextBox), IndiceRecordCanaleVirtualeCorrenteBase0, "VirtualChannels")

    End Sub

    Private Sub OnlineValue_Click(ByVal sender As Object, ByVal e As EventArgs)
        LEGGI_VALORE_ONLINE()
    End Sub

    ''' <summary>
    ''' Imports virtual channels from another device file. A file dialog repeats until the user
    ''' picks a readable device, other than the one loaded, whose VirtualChannels table has ID and
    ''' Formula columns. Each source channel whose ID is not already present is copied into a new
    ''' row with column defaults. Scaling IDs are matched to or added to CalibrationScalings, and
    ''' missing groups are copied into Groups. A log of the run is shown as a report, followed by a
    ''' message with the number of channels added.
    ''' </summary>
    Private Sub OnOtherVariableSelectVariables()

        Dim Lista_namodificato_Padre As New List(Of String)
        Dim padr_e As String = "VirtualChannels"
        Dim DATASETS_ As String() = New String(0) {}
        Dim ds As DataSet
        Dim percorso As String
        Dim trovatodefault As Boolean = False
        ' The start directory comes from the user's saved LoadExtraVariablesDevice setting. An
        ' empty result falls back to the DEVICE folder under the data directory.
        percorso = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", trovatodefault)

        If percorso = "" Then
            percorso = EvneZa.GET_Directory_Data_ECT("") & "\DEVICE\"
        End If

        Dim TEMP_Result As Boolean
        Dim flagLettura As Boolean
        Dim fileNonAmmesso As Boolean

        Do
            ' Replace removes the dot, so the dialog receives "XML" as its extension. A cancelled
            ' dialog leaves the routine before anything is changed.
            TEMP_Result = DialogModule.ApriFile(frmDeviceEditor, DATASETS_,
            Determina_titolo_filedialog(SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), "", Replace(".XML", ".", "", 1, -1, CompareMethod.Binary), percorso, "", False)

            If TEMP_Result = False Then Exit Sub

            ' devo escludere che sia il file del device attualmente caricato perche non posso fare overwrite con quello
            If UCase(DATASETS_(0)) <> "" Then
                ' Choosing the file of the device currently loaded is refused silently, and the
                ' dialog opens again. The paths are compared after upper-casing both.
                If UCase(DATASETS_(0)) <> UCase(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(extern_shared_IndiceDevice)) Then
                    ds = New DataSet

                    If SharedVars.ECTDevicesXMLClassObj.MyReadXML_general(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, ds, DATASETS_(0), flagLettura, fileNonAmmesso) Then 'BUONO
                        ' A file read correctly but flagged as not allowed ends the whole import,
                        ' not just this attempt.
                        If fileNonAmmesso Then
                            ds.Dispose()
                            Exit Sub
                        End If

                        If ds.Tables.Contains(padr_e) Then
                            If ds.Tables(padr_e).Columns.Contains("ID") And ds.Tables(padr_e).Columns.Contains("Formula") Then
                                trovatodefault = False
                                ' The folder of the accepted file is saved as the new start
                                ' directory. Exit Do then leaves ds holding that file's data for
                                ' the copy loop. Rejected datasets are disposed before the dialog
                                ' repeats.
                                SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", CalneZa.FileModule.GetPath(DATASETS_(0)), trovatodefault, False)
                                Exit Do
                            End If
                        End If
                    End If

                    ds.Dispose()
                End If
            End If
        Loop

        Lista_namodificato_Padre.Add("Start of virtual channel import job: " & DateTime.Now.ToString)
        Lista_namodificato_Padre.Add("")
        Lista_namodificato_Padre.Add("All virtual channels will be imported")

        Dim contatore_record_Virtualchannels_inseriti As Integer = 0
        Dim VirtualChannels_che_e_gia_presente As New List(Of String)
        Dim MAXVirtualChannel As Integer
        Dim filtered_records_a As System.Data.DataRow()

        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
        MAXVirtualChannel = DeviceDataSet.Tables(padr_e).Rows.Count - 1
        ' The editor form stays disabled for the whole copy and log phase and is enabled again
        ' only after the final message.
        frmDeviceEditor.Enabled = False
        For Each sorgrgenteVirtualChannels As DataRow In ds.Tables(padr_e).Rows

            ' Quotes in the ID are doubled for the Select filter. RiduciRigheInBaseACase2 then
            ' narrows the matches by ID. Channels already present are skipped, not updated.
            filtered_records_a = DeviceDataSet.Tables(padr_e).Select("(ID = '" & CStr(sorgrgenteVirtualChannels("ID")).Replace("'", "''") & "')")

            RiduciRigheInBaseACase2(filtered_records_a, "ID", CStr(sorgrgenteVirtualChannels("ID")), False)

            If filtered_records_a.Length = 0 Then

                Lista_namodificato_Padre.Add("")
                Lista_namodificato_Padre.Add("Adding virtual channel " & CStr(sorgrgenteVirtualChannels("ID")) & "...")

                Dim rowMobD As DataRow = DeviceDataSet.Tables(padr_e).NewRow

                ' Every column of the new row is first given a value: the column default if there
                ' is one, otherwise "" for strings, False for booleans and 0 for any other type.
                ' Columns missing from the source file are therefore never left null.
                For Each columnMobD As DataColumn In DeviceDataSet.Tables(padr_e).Columns
                    If columnMobD.DataType.Name.Equals("String") Then
                        If columnMobD.DefaultValue IsNot Nothing AndAlso Not IsDBNull(columnMobD.DefaultValue) Then
                            rowMobD(columnMobD.ColumnName) = columnMobD.DefaultValue
                        Else
                            rowMobD(columnMobD.ColumnName) = ""
                        End If
                    Else
                        If columnMobD.DataType.Name.Equals("Boolean") Then
                            If columnMobD.DefaultValue IsNot Nothing AndAlso Not IsDBNull(columnMobD.DefaultValue) Then
                                rowMobD(columnMobD.ColumnName) = columnMobD.DefaultValue
                            Else
                                rowMobD(columnMobD.ColumnName) = False
                            End If
                        Else
                            If columnMobD.DefaultValue IsNot Nothing AndAlso Not IsDBNull(columnMobD.DefaultValue) Then
                                rowMobD(columnMobD.ColumnName) = columnMobD.DefaultValue
                            Else
                                rowMobD(columnMobD.ColumnName) = 0
                            End If
                        End If
                    End If
                Next

                ' Only columns that exist in both tables are copied. Source columns unknown to the
                ' current device are dropped.
                For Each columnMobD As DataColumn In ds.Tables(padr_e).Columns

                    If DeviceDataSet.Tables(padr_e).Columns.Contains(columnMobD.ColumnName) Then
                        rowMobD(columnMobD.ColumnName) = sorgrgenteVirtualChannels(columnMobD.ColumnName)

                        If columnMobD.ColumnName.Contains("_ScalingID") Then
                            Dim scalete As String
                            Dim T1, O1, T2, O2 As Double

                            ' The scaling ID is upper-cased before the lookups. The comparison
                            ' against the current device below ignores case, so an ID stored in
                            ' lower case there is recognised.
                            scalete = CStr(sorgrgenteVirtualChannels(columnMobD.ColumnName)).ToUpper ' stringa

                            ' Scaling parameters come from the source file's CalibrationScalings
                            ' by the upper-cased ID. When it has no such row, the defaults G1 1,
                            ' O1 0, G2 0, O2 1 are used.
                            Dim filtered_records_Scaling_a As DataRow() = ds.Tables("CalibrationScalings").Select("ID='" & scalete.Replace("'", "''") & "'")

                            If filtered_records_Scaling_a.Length > 0 Then

                                T1 = filtered_records_Scaling_a(0).Item("G1")
                                O1 = filtered_records_Scaling_a(0).Item("O1")

                                T2 = filtered_records_Scaling_a(0).Item("G2")
                                O2 = filtered_records_Scaling_a(0).Item("O2")

                            Else
                                T1 = 1.0#
                                O1 = 0.0#

                                T2 = 0.0#
                                O2 = 1.0#

                            End If

                            Dim scaleta_esistente As String = ""
                            Dim scaleta_identica As Boolean = False

                            ' The first scaling in the current device with the same ID, ignoring
                            ' case, wins. Its own ID spelling is kept. The parameters are compared
                            ' only to choose the log line: on a difference, the current device's
                            ' scaling is kept unchanged.
                            For Each TabellaGenerica_a As DataRow In DeviceDataSet.Tables("CalibrationScalings").Rows
                                If String.Equals(CStr(TabellaGenerica_a.Item("ID")), scalete, StringComparison.OrdinalIgnoreCase) Then
                                    scaleta_esistente = CStr(TabellaGenerica_a.Item("ID"))
                                    If CDbl(TabellaGenerica_a.Item("G1")) = T1 And CDbl(TabellaGenerica_a.Item("O1")) = O1 And CDbl(TabellaGenerica_a.Item("G2")) = T2 And CDbl(TabellaGenerica_a.Item("O2")) = O2 Then
                                        scaleta_identica = True
                                    End If
                                    Exit For
                                End If
                            Next
                            If scaleta_esistente <> "" Then
                                Lista_namodificato_Padre.Add(" Scaling " & scalete & " exists in the current device")

                                If scaleta_identica Then
                                    Lista_namodificato_Padre.Add("  and the Scalings of the 2 devices have the same parameters")
                                Else
                                    Lista_namodificato_Padre.Add("  but the Scaling of the imported device has different parameters.")
                                    Lista_namodificato_Padre.Add("  The parameters of the Scaling of the current device will be used instead.")

                                End If

                                rowMobD(columnMobD.ColumnName) = scaleta_esistente
                            Else

                                Lista_namodificato_Padre.Add(" Scaling " & scalete & " do NOT exist in the current device and will be added to the Scaling " & "list.")

                                ' A scaling with the same four parameters under another ID
                                ' produces only a warning in the log. The new scaling is still
                                ' added under the imported ID.
                                For Each TabellaGenerica_a As DataRow In DeviceDataSet.Tables("CalibrationScalings").Rows
                                    If (CDbl(TabellaGenerica_a.Item("G1")) = T1 And
                                    CDbl(TabellaGenerica_a.Item("O1")) = O1 And
                                    CDbl(TabellaGenerica_a.Item("G2")) = T2 And
                                    CDbl(TabellaGenerica_a.Item("O2")) = O2) Then

                                        Lista_namodificato_Padre.Add("  warning error. The Scaling " & CStr(TabellaGenerica_a.Item("ID")) & " of the current device has the same parameters as Scaling " & scalete & " of the imported device")

                                        Exit For
                                    End If
                                Next

                                Dim scaleta_nuova As String = scalete
                                Dim TabellaGenerica_b As DataRow = DeviceDataSet.Tables("CalibrationScalings").NewRow
                                ' The added scaling has the upper-cased imported ID, Type "1"
                                ' (Trim drops the leading space that Str gives), empty LimitType,
                                ' zero mode and counts, and the four parameters found above.
                                TabellaGenerica_b("ID") = scaleta_nuova
                                TabellaGenerica_b("Type") = Trim(Str(1))
                                TabellaGenerica_b("LimitType") = ""
                                TabellaGenerica_b("LimitMode") = 0
                                TabellaGenerica_b("RangeCorrectionModeForEquiSpacedBP") = 0
                                TabellaGenerica_b("EquiSpacedBPCount") = 0
                                TabellaGenerica_b("G1") = T1
                                TabellaGenerica_b("O1") = O1
                                TabellaGenerica_b("G2") = T2
                                TabellaGenerica_b("O2") = O2

                                DeviceDataSet.Tables("CalibrationScalings").Rows.Add(TabellaGenerica_b)
                                rowMobD(columnMobD.ColumnName) = scaleta_nuova

                            End If

                        ElseIf columnMobD.ColumnName.Contains("GroupID") Then

                            ' The group field holds IDs separated by semicolons. Each ID missing
                            ' from Groups is copied from the source's Groups table, or from
                            ' CalibrationGroups only when the source has no Groups table. The
                            ' field itself keeps the original string.
                            Dim respars As String = CStr(sorgrgenteVirtualChannels(columnMobD.ColumnName))
                            Dim risultato() As String = Split(respars, ";") ' stringa
                            For ifenest As Integer = 0 To UBound(risultato)

                                If DeviceDataSet.Tables("Groups").Select("ID='" & risultato(ifenest).Replace("'", "''") & "'").Length = 0 Then

                                    Dim filtered_Groups_a As DataRow() = New DataRow(0) {}
                                    Dim contagrup As Integer = 0

                                    If ds.Tables.Contains("Groups") Then
                                        filtered_Groups_a = ds.Tables("Groups").Select("ID='" & risultato(ifenest).Replace("'", "''") & "'")
                                        contagrup = filtered_Groups_a.Length
                                    ElseIf ds.Tables.Contains("CalibrationGroups") Then
                                        filtered_Groups_a = ds.Tables("CalibrationGroups").Select("ID='" & risultato(ifenest).Replace("'", "''") & "'")
                                        contagrup = filtered_Groups_a.Length
                                    End If

                                    If contagrup > 0 Then
                                        Dim tabRowGruppo As System.Data.DataRow = DeviceDataSet.Tables("Groups").NewRow
                                        'Copy All Values From New Table (source) into Current Table (Destination)
                                        For Each tabColumnGroup As DataColumn In DeviceDataSet.Tables("Groups").Columns
                                            ' Only columns present in both group tables are
                                            ' copied. The other columns of the new group row keep
                                            ' whatever NewRow gives them.
                                            If filtered_Groups_a(0).Table.Columns.Contains(tabColumnGroup.ColumnName) Then
                                                tabRowGruppo(tabColumnGroup.ColumnName) = filtered_Groups_a(0)(tabColumnGroup.ColumnName)
                                            End If
                                        Next

                                        DeviceDataSet.Tables("Groups").Rows.Add(tabRowGruppo)
                                    End If

                                End If

                            Next

                            rowMobD(columnMobD.ColumnName) = respars

                        End If
                    End If

                Next

                MAXVirtualChannel = MAXVirtualChannel + 1

                DeviceDataSet.Tables(padr_e).Rows.Add(rowMobD)

                contatore_record_Virtualchannels_inseriti = contatore_record_Virtualchannels_inseriti + 1
                VirtualChannels_che_e_gia_presente.Add(CStr(sorgrgenteVirtualChannels("ID")))
            End If

        Next
        Lista_namodificato_Padre.Add("")
        Lista_namodificato_Padre.Add("End of virtual channel import job: " & DateTime.Now.ToString)

        ' The log lines are joined with CR LF and passed to Imposta_Fastreport_Testo_2_realize as
        ' one text, even when no channel was added.
        Imposta_Fastreport_Testo_2_realize(Join(Lista_namodificato_Padre.ToArray, vbCrLf))

        If contatore_record_Virtualchannels_inseriti > 0 Then
            Form_Build_IMPOSTAZIONI_LINGUA_and_Recipes()
            Tabs_Translation(ModalitaAvanzata)

            DIM_REALE_TABELLE_IMPOSTAZIONI_LINGUA()
            SetChangedflag(True)

            ' IMPOSTA_EDITA_TABELLE(True) returns the previous editing state. The changes are
            ' committed with editing turned on, and then that previous state is restored. Other
            ' routines in this control use the same pattern.
            Dim modifiche_a_altre_tabelle_ As Boolean = IMPOSTA_EDITA_TABELLE(True)
            DeviceDataSet.AcceptChanges()

            IMPOSTA_EDITA_TABELLE(modifiche_a_altre_tabelle_)
            DIM_REALE_TABELLEBase()
            ' record_corrente dovrebbe essere giusta anche qui

            If DeviceDataSet.Tables(padr_e).Rows.Count > 0 Then
                ' After an import that added rows, the last row becomes current. New rows are
                ' appended, so this is the last imported channel.
                Record_Corrente(DeviceDataSet.Tables(padr_e).Rows.Count - 1, False)
            End If

            CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)
            Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
            seleziona_dimensioni_datagrand_3colonne_sinistra()

        End If

        Dim Stringataaaa_(1) As String
        Stringataaaa_(0) = Trim(Str(contatore_record_Virtualchannels_inseriti))
        Stringataaaa_(1) = ""
        ' Message 59 receives the count of added channels as its first parameter.
        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, Stringataaaa_)
        frmDeviceEditor.Enabled = True

    End Sub
#End Region

    ''' <summary>
    ''' Runs inheritance on the grid's selected rows, then redisplays the current row and reloads
    ''' the grid.
    ''' </summary>
    Private Sub OnInheritVariable()

        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
        InheritSelectedRows()
        Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, False)

        DIM_REALE_TABELLEBase()

        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)

    End Sub

    Private Sub ContextGridChannelsGruppi_DataGridView1_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles VIRTUALCHANNELS_ALL.CellBeginEdit
        ' griglia
        PREPARA_MODIFICA_GRIGLIA(VIRTUALCHANNELS_ALL)
    End Sub

    ''' <summary>
    ''' After a cell edit, the document is marked changed. A checkbox cell runs the recipe copy and
    ''' link recovery pair. Any other cell only recomputes the tables. Both paths then reload the
    ''' grid rows.
    ''' </summary>
    Private Sub ContextGridChannelsGruppi_DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles VIRTUALCHANNELS_ALL.CellEndEdit
        ' griglia
        If PERMETTI_CARICA_TABELLE_ Then
            Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
            SetChangedflag(True)

            If CType(sender, DataGridView).Rows(e.RowIndex).Cells(e.ColumnIndex).GetType.Name = "DataGridViewCheckBoxCell" Then
                Copy_data_from_recipeES(PULISCI_se_record_due_volte())
                ELABORA_RECUPERA_TUTTI_I_collegamenti_CON_Spostamento_RECUPERI()
            Else
                DIM_REALE_TABELLEBase()
            End If

            Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)

        End If
    End Sub

    Private Sub ContextGridChannelsGruppi_DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles VIRTUALCHANNELS_ALL.KeyDown
        ' griglia
        If PERMETTI_CARICA_TABELLE_ Then
            axcontext_DataGridView1_KeyDown(VIRTUALCHANNELS_ALL, e)

        End If
    End Sub

    ''' <summary>
    ''' Entering a row only updates the delete button through RowEnterAttivo. The cursor is changed
    ''' elsewhere, by CellEnter.
    ''' </summary>
    Private Sub ContextGridChannelsGrupp_DataGridView1_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles VIRTUALCHANNELS_ALL.RowEnter
        ' griglia
        If PERMETTI_CARICA_TABELLE_ Then
            RowEnterAttivo(e.RowIndex)
        End If
    End Sub

    ''' <summary>
    ''' When the control becomes visible, it first calls IMPOSTA_EDITA_TABELLE(False) if another
    ''' window is open. It then redisplays the current row, passing True as the second argument to
    ''' Record_Corrente, which the other calls in this control do not do.
    ''' </summary>
    Private Sub VirtualChannelsControl_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        If PERMETTI_CARICA_TABELLE_ Then
            If CType(sender, VirtualChannelsControl).Visible Then
                If ApertaQualcheFinestra Then IMPOSTA_EDITA_TABELLE(False)
                Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the grid becomes visible while the control is visible, the grid selection is aligned
    ''' with the cursor, and the delete button is updated for the grid's current row.
    ''' </summary>
    Private Sub CHANNELS_ALL_VISIBLE(sender As Object, e As System.EventArgs) Handles VIRTUALCHANNELS_ALL.VisibleChanged
        ' griglia
        If PERMETTI_CARICA_TABELLE_ Then
            If Me.Visible Then
                sincronizza_selezione_griglia_indice_corrente(VIRTUALCHANNELS_ALL, Me)
                If VIRTUALCHANNELS_ALL.CurrentRow IsNot Nothing Then
                    RowEnterAttivo(VIRTUALCHANNELS_ALL.CurrentRow.Index)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorting from a header click rewrites the table itself, not only the grid view. After a Yes
    ''' to message 5, which shows the column header, the rows are copied out, sorted ascending by
    ''' the column's DataPropertyName, cleared, copied back and accepted. The new row order becomes
    ''' permanent.
    ''' </summary>
    Private Sub OnGridDataGridView1_MouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles VIRTUALCHANNELS_ALL.ColumnHeaderMouseClick
        ' griglia

        If VIRTUALCHANNELS_ALL.Rows.Count = 0 Then Exit Sub

        Dim columnIndex As Integer = e.ColumnIndex
        Dim PIPPO As String = VIRTUALCHANNELS_ALL.Columns(columnIndex).DataPropertyName
        Dim qwe(0) As String
        qwe(0) = VIRTUALCHANNELS_ALL.Columns(columnIndex).HeaderText

        If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, qwe) = MsgBoxResult.No Then
            Exit Sub
        End If

        frmDeviceEditor.Enabled = False
        Dim dt_sorgente As System.Data.DataTable = DeviceDataSet.Tables("VirtualChannels").Copy
        DataSetUtilitiesModule.CopyTables(DeviceDataSet.Tables("VirtualChannels"), dt_sorgente, "")

        DataSetUtilitiesModule.SortDataTable(dt_sorgente, PIPPO, " ASC")
        DeviceDataSet.Tables("VirtualChannels").Clear()
        DataSetUtilitiesModule.CopyTables(dt_sorgente, DeviceDataSet.Tables("VirtualChannels"), "")
        SetChangedflag(True)
        DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
        DIM_REALE_TABELLEBase()
        frmDeviceEditor.Enabled = True

    End Sub

    ''' <summary>
    ''' The cursor is refreshed only when PULISCI_se_record_due_volte returns True. Otherwise the
    ''' cell entry is ignored.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles VIRTUALCHANNELS_ALL.CellEnter
        ' griglia
        If PULISCI_se_record_due_volte() Then
        Else
            Exit Sub
        End If

        Record_Corrente(IndiceRecordCanaleVirtualeCorrenteBase0, False)

    End Sub

    Private Sub VIRTUALCHANNELS_ALL_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles VIRTUALCHANNELS_ALL.CellPainting

        SwitchVisualizationGrid(sender, e)
    End Sub

    ''' <summary>
    ''' Reload used while the device editor loads. It hides the control, rebuilds the scaling fields
    ''' and clamps the cursor. An index past the end goes to the last row, and an empty table gives
    ''' -1. Unlike RicaricaPaginaCanaliVirtuali, a cursor of -1 with rows present is passed to
    ''' Record_Corrente as -1, not 0.
    ''' </summary>
    Private Sub DeviceEditorLoading(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim INDICE_RECORD_CHE_SICURAMENTE_C_È_ As Integer = IndiceRecordCanaleVirtualeCorrenteBase0

        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
        Me.Visible = False

        Campi_ScalingsBase()

        If INDICE_RECORD_CHE_SICURAMENTE_C_È_ < DeviceDataSet.Tables("VirtualChannels").Rows.Count Then
            Record_Corrente(INDICE_RECORD_CHE_SICURAMENTE_C_È_, False)
        Else
            If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
                Record_Corrente(DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1, False)
            Else
                IndiceRecordCanaleVirtualeCorrenteBase0 = -1
            End If

        End If

        DIM_REALE_TABELLEBase()

        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)

        CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)
        Me.Visible = True
    End Sub

#Region "Gruppi"

    ''' <summary>
    ''' Links the one selected available group to the current channel. It needs at least one
    ''' channel, a non-empty available list and exactly one selected row. A group already in the
    ''' linked list, compared by ID text, is not added again.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_AggiungiLinkAGruppo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VIRTUALCHANNELS_AggiungiLinkAGruppo.Click
        Dim GroupIDToAdd As String
        Dim GroupIDFound As Boolean

        If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then

            If VIRTUALCHANNELS_AvailableGroups.Rows.Count > 0 Then

                If VIRTUALCHANNELS_AvailableGroups.SelectedRows.Count = 1 Then
                    GroupIDToAdd = VIRTUALCHANNELS_AvailableGroups.SelectedRows(0).Cells("ID").Value

                    GroupIDFound = False

                    For COLONNA_GRUPPO As Integer = 0 To VIRTUALCHANNELS_Groups.Rows.Count - 1
                        If CStr(VIRTUALCHANNELS_Groups.Rows(COLONNA_GRUPPO).Cells("ID").Value) = GroupIDToAdd Then
                            GroupIDFound = True
                            Exit For
                        End If
                    Next

                    If GroupIDFound = False Then
                        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)

                        ' ModifyVarGroupLink takes the ID to add and the ID to remove. The empty
                        ' string in the other slot means only an addition.
                        ModifyVarGroupLink(VirtualChannelsNavigator, VIRTUALCHANNELS_Groups, GroupIDToAdd, "")

                        VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = (VIRTUALCHANNELS_Groups.SelectedRows.Count > 0)

                        Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub VIRTUALCHANNELS_eliminaLinkAGruppo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles VIRTUALCHANNELS_eliminaLinkAGruppo.Click

        If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
            If VIRTUALCHANNELS_Groups.Rows.Count > 0 Then
                If VIRTUALCHANNELS_Groups.SelectedCells.Count > 0 Then
                    Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)

                    ' The group to unlink is taken from the row of the first selected cell, not
                    ' from the selected rows. Selecting a single cell is therefore enough.
                    ModifyVarGroupLink(VirtualChannelsNavigator, VIRTUALCHANNELS_Groups, "", CStr(VIRTUALCHANNELS_Groups.Rows(VIRTUALCHANNELS_Groups.SelectedCells(0).RowIndex).Cells("ID").Value))

                    VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = (VIRTUALCHANNELS_Groups.SelectedRows.Count > 0)
                    Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
                End If
            End If
        End If
    End Sub

    Private Sub VIRTUALCHANNELS_ALL_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles VIRTUALCHANNELS_ALL.CellMouseClick
        ' griglia
        OnDataGridViewMouseClick(CType(sender, DataGridView), e)
    End Sub

#End Region

#Region "Add, delete and inherit"

    ''' <summary>
    ''' Asks for how many channels to add. The answer must be from 1 to 100, and the input box takes
    ''' only digits. Values such as 0 or 150 make it ask again. The new rows are appended, and if
    ''' the table already had rows the user may fill them by inheritance. The last row becomes
    ''' current. OPERAZIONE_IN_CORSO is set during the operation and cleared on every exit,
    ''' including cancel.
    ''' </summary>
    Private Sub OnAddVariables()
        OPERAZIONE_IN_CORSO = True
        Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)

        Dim PrimaRiga As Integer
        Dim UltimaRiga As Integer
        Dim risposta As String
        Dim annullato As Boolean
        Dim parametri() As String

        Do
            parametri = New String() {}
            risposta = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 1, parametri, "1", "0123456789", annullato, False)
            If annullato Then
                OPERAZIONE_IN_CORSO = False
                Exit Sub
            End If
        Loop While Val(risposta) = 0 Or Val(risposta) > 100

        Me.Visible = False
        PrimaRiga = DeviceDataSet.Tables("VirtualChannels").Rows.Count
        ' The new rows occupy indexes from the old count onward. With 10 rows and an answer of 3,
        ' PrimaRiga is 10 and UltimaRiga is 12.
        UltimaRiga = DeviceDataSet.Tables("VirtualChannels").Rows.Count + CInt(Val(risposta)) - 1

        For contatore As Integer = 1 To CInt(Val(risposta))
            Dim nuovoIndice As Integer = ChannelsFunctions.NewRowChannels(DeviceDataSet.Tables("VirtualChannels"), "", "", "", "", "", 1, 1, "", "", 0, 0.0, "", 0, 1, False, 0, True, "", False, False, False, False)
        Next

        ' Inheritance is offered only when rows existed before this addition. On an empty table
        ' the count minus the answer is 0, so the new rows are left as NewRowChannels created
        ' them.
        If DeviceDataSet.Tables("VirtualChannels").Rows.Count - Val(risposta) > 0 Then
            VIRTUALCHANNELS_ALL.ClearSelection()
            For riga As Integer = PrimaRiga To UltimaRiga
                ' One cell per new row is selected, in the first visible column. This is enough
                ' for InheritSelectedRows, which collects distinct row indexes from the selected
                ' cells.
                VIRTUALCHANNELS_ALL.Rows(riga).Cells(VIRTUALCHANNELS_ALL.FirstDisplayedScrollingColumnIndex).Selected = True
            Next
            InheritSelectedRows()
        End If

        DIM_REALE_TABELLEBase()
        seleziona_dimensioni_datagrand_3colonne_sinistra()
        ' In expert mode the table dimensions are recomputed a second time, after the left
        ' three-column sizing.
        If ModalitaAvanzata Then DIM_REALE_TABELLEBase()
        CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)

        If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then Record_Corrente(DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1, False)

        CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)
        RowEnterAttivo(INDICE_RIGA_CORRENTE_GRIGLIA(VIRTUALCHANNELS_ALL))
        Me.Visible = True
        OPERAZIONE_IN_CORSO = False
    End Sub

    ''' <summary>
    ''' Outside expert mode, only the current row is deleted, and only when it is the last one
    ''' (otherwise message 29 appears). In expert mode, every row with a selected cell is deleted
    ''' after a Yes/No confirmation that defaults to No. Afterwards the table is committed, the
    ''' language and recipe data are rebuilt, and the cursor stays in range.
    ''' </summary>
    Private Sub OnDeleteVariable()
        If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
            Dim RecordCorrente As Integer
            Dim vecchioStatoEdita As Boolean

            ' Outside expert mode only the last channel can be deleted.
            If Not ModalitaAvanzata Then
                If Not (IndiceRecordCanaleVirtualeCorrenteBase0 = DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1) Then
                    Dim parametriMessaggio() As String = {""}
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 29, parametriMessaggio)
                    Return
                End If
            End If

            OPERAZIONE_IN_CORSO = True
            Select_and_Scroll_first_Row(VIRTUALCHANNELS_ALL)
            RecordCorrente = IndiceRecordCanaleVirtualeCorrenteBase0

            If Not ModalitaAvanzata Then
                ELIMINA_CANALE_VIRTUALE(IndiceRecordCanaleVirtualeCorrenteBase0)
            Else
                Dim parametri() As String = {""}
                Dim elencoID As String = ""
                Dim righeSelezionate As New List(Of Integer)

                ' Rows are collected once each from the selected cells. Three selected cells in
                ' the same row count as one row in the confirmation.
                For i As Integer = 0 To VIRTUALCHANNELS_ALL.SelectedCells.Count - 1
                    If Not righeSelezionate.Contains(VIRTUALCHANNELS_ALL.SelectedCells(i).RowIndex) Then
                        Dim riga As Integer = VIRTUALCHANNELS_ALL.SelectedCells(i).RowIndex
                        righeSelezionate.Add(riga)
                        Dim rigaDati As DataRow = CType(VIRTUALCHANNELS_ALL.Rows(riga).DataBoundItem, DataRowView).Row
                        elencoID &= CStr(rigaDati("ID"))
                    End If
                Next
                elencoID &= vbCrLf

                parametri = New String(0) {}
                parametri(0) = CStr(righeSelezionate.Count)

                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, parametri) = MsgBoxResult.Yes Then
                    ' Rows are deleted from the highest index down. Deleting a row removes it from
                    ' the bound view, which shifts the grid indexes of rows below it, but not of
                    ' rows above it. The grid row is mapped to its DataRow through DataBoundItem
                    ' before deletion.
                    righeSelezionate.Sort()
                    For k As Integer = righeSelezionate.Count - 1 To 0 Step -1
                        Dim indiceRiga As Integer = righeSelezionate(k)
                        If Not (DeviceDataSet.Tables("VirtualChannels").Rows(indiceRiga).RowState = DataRowState.Deleted) Then
                            Dim rigaDaEliminare As DataRow = CType(VIRTUALCHANNELS_ALL.Rows(indiceRiga).DataBoundItem, DataRowView).Row
                            rigaDaEliminare.Delete()
                        End If
                    Next
                    DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
                End If
            End If

            Me.Visible = False
            vecchioStatoEdita = IMPOSTA_EDITA_TABELLE(True)
            DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
            IMPOSTA_EDITA_TABELLE(vecchioStatoEdita)
            SetChangedflag(True)
            DIM_REALE_TABELLEBase()
            Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
            seleziona_dimensioni_datagrand_3colonne_sinistra()
            SetChangedflag(True)
            DIM_REALE_TABELLEBase()
            Form_Build_IMPOSTAZIONI_LINGUA_and_Recipes()
            Tabs_Translation(ModalitaAvanzata)
            CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)

            ' The old cursor is kept if still in range, otherwise the last row is used. With 5
            ' rows and the cursor at 4, deleting the last row leaves 4 rows, and row 3 becomes
            ' current. If the table becomes empty, Record_Corrente is not called.
            If RecordCorrente < DeviceDataSet.Tables("VirtualChannels").Rows.Count Then
                Record_Corrente(RecordCorrente, False)
            Else
                If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
                    RecordCorrente = DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1
                    Record_Corrente(RecordCorrente, False)
                End If
            End If

            Me.Visible = True
            Carica_RIGHE_DATAGRAND_ORDINABILE(VIRTUALCHANNELS_ALL)
            CorreggiRappresentazioneVerticalScrollBarDataGridView(VIRTUALCHANNELS_ALL)
            RowEnterAttivo(INDICE_RIGA_CORRENTE_GRIGLIA(VIRTUALCHANNELS_ALL))
        End If
        OPERAZIONE_IN_CORSO = False
    End Sub

    ''' <summary>
    ''' Sets the delete button state. It is disabled on an empty table. In expert mode it is always
    ''' enabled. Otherwise it is enabled only on the last row, matching the rule enforced in
    ''' OnDeleteVariable.
    ''' </summary>
    Private Sub RowEnterAttivo(ByVal rowIndex As Integer)
        If DeviceDataSet.Tables("VirtualChannels").Rows.Count > 0 Then
            If Not ModalitaAvanzata Then
                If Not (rowIndex = DeviceDataSet.Tables("VirtualChannels").Rows.Count - 1) Then
                    VirtualChannelsNavigator_DeleteItem.Enabled = False
                Else
                    VirtualChannelsNavigator_DeleteItem.Enabled = True
                End If
            Else
                VirtualChannelsNavigator_DeleteItem.Enabled = True
            End If
        Else
            VirtualChannelsNavigator_DeleteItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick one source channel and a set of fields, then copies those fields from the
    ''' source into every selected row. Nothing happens with no rows or no selection. It is
    ''' cancelled if the dialog returns no record, or if the chosen ID does not resolve to exactly
    ''' one row. The selected rows are rechecked one by one, and the table is committed with editing
    ''' temporarily turned on.
    ''' </summary>
    Private Sub InheritSelectedRows()
        Dim righeOrigine As DataRow() = New DataRow(-1) {}
        Dim annulla As Boolean = False

        If DeviceDataSet.Tables("VirtualChannels").Rows.Count = 0 Then Return
        If VIRTUALCHANNELS_ALL.SelectedCells.Count = 0 Then Return

        Dim righeSelezionate As New List(Of Integer)
        Dim frm As FrmListaOggettiDaEreditare
        Dim trovatoMinMax As Boolean
        Dim filtro As String
        Dim statoDialogo As Boolean
        Dim riga As Integer

        For i As Integer = 0 To VIRTUALCHANNELS_ALL.SelectedCells.Count - 1
            If Not righeSelezionate.Contains(VIRTUALCHANNELS_ALL.SelectedCells(i).RowIndex) Then
                riga = VIRTUALCHANNELS_ALL.SelectedCells(i).RowIndex
                righeSelezionate.Add(riga)
            End If
        Next

        If righeSelezionate.Count = 0 Then Return

        OPERAZIONE_IN_CORSO = True
        frm = New FrmListaOggettiDaEreditare()
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, frm, "frmListaStringhePlain", True)
        frm.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SOURCE", Nothing)

        frm.My_FieldList = New DataTable()
        ' The field list is a copy of the VirtualChannels_FieldSettings table with an added
        ' translated name column. The dialog edits this copy, and SalvaImpostazioniCampi later
        ' saves it back.
        frm.My_FieldList = DeviceDataSet.Tables("VirtualChannels_FieldSettings").Copy()
        frm.My_FieldList.Columns.Add("TranslatedName", System.Type.GetType("System.String"))
        For Each campo As DataRow In frm.My_FieldList.Rows
            campo("TranslatedName") = NomeCampoTradotto("VirtualChannels", CStr(campo("Name")))
        Next

        ' Min and Max cannot be inherited.
        Do
            trovatoMinMax = False
            For Each campo As DataRow In frm.My_FieldList.Rows
                Select Case CStr(campo("Name"))
                    Case "Min", "Max"
                        campo.Delete()
                        trovatoMinMax = True
                        Exit For
                End Select
            Next
            frm.My_FieldList.AcceptChanges()
        Loop While trovatoMinMax

        ' Each row of these two-dimensional arrays holds a column name and its localized header.
        frm.My_FieldColumnNamesToShow = New String(2, 1) {}
        frm.My_FieldColumnNamesToShow(0, 0) = "Inheritable"
        frm.My_FieldColumnNamesToShow(0, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_INHERITABLE", Nothing)
        frm.My_FieldColumnNamesToShow(1, 0) = "TranslatedName"
        frm.My_FieldColumnNamesToShow(1, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_FIELDNAME", Nothing)
        frm.My_FieldColumnNamesToShow(2, 0) = "Content"
        frm.My_FieldColumnNamesToShow(2, 1) = GetLangItem("frmDeviceEditor", "LIST_FIELDLIST_CONTENT", Nothing)
        frm.CaricaCampi()

        frm.My_RecordsCount = 0
        frm.My_Record = Nothing
        frm.My_List = New DataTable()
        filtro = "(ID <> '')"
        frm.My_VariableListRowfilter = ""
        ' The dialog lists a copy of the channels filtered to non-empty IDs. If that leaves no
        ' rows, the dialog is disposed and inheritance ends without a change.
        frm.My_List = DeviceDataSet.Tables("VirtualChannels").Copy()
        DataSetUtilitiesModule.DataTableSelect(frm.My_List, filtro)
        frm.My_List.AcceptChanges()
        If frm.My_List.Rows.Count = 0 Then
            frm.Dispose()
            OPERAZIONE_IN_CORSO = False
            Return
        End If

        frm.My_ColumnNameToSort = "ID"
        frm.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
        frm.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
        frm.My_ColumnNamesToShowInTheVariableList(0, 1) = NomeCampoTradotto("VirtualChannels", "ID")
        frm.My_SourceName = NomiSorgentiEreditarieta(0)
        frm.CaricaValoriEreditari()

        statoDialogo = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        ' The global dialog flag is set while the modal dialog is open and then restored to its
        ' earlier value, not cleared, so nested dialogs keep the outer state.
        frm.ShowDialog(frmDeviceEditor)
        SharedVars.extern_DialogIsActive = statoDialogo

        ' The source name the dialog returns is remembered in slot 0 for the next time, unless it
        ' is empty.
        If frm.My_SourceName <> "" Then NomiSorgentiEreditarieta(0) = frm.My_SourceName

        Dim filtroRecord As String
        If frm.My_Record IsNot Nothing Then
            SalvaImpostazioniCampi(frm.My_FieldList, "VirtualChannels")
            filtroRecord = "(ID = '" & CStr(frm.My_Record(0)("ID")).Replace("'", "''") & "')"
            righeOrigine = DeviceDataSet.Tables("VirtualChannels").Select(filtroRecord)
            RiduciRigheInBaseACase2(righeOrigine, "ID", CStr(frm.My_Record(0)("ID")), True)
            If Not (righeOrigine.Length = 1) Then annulla = True
        Else
            annulla = True
        End If

        Dim vecchioStatoEdita As Boolean
        Dim rigaDestinazione As Integer
        Dim OK_leggiCONTROLLO As Boolean
        Dim campoTrovato As Boolean

        If Not annulla Then
            For k As Integer = 0 To righeSelezionate.Count - 1
                rigaDestinazione = righeSelezionate(k)

                For Each colonna As DataColumn In DeviceDataSet.Tables("VirtualChannels").Columns
                    campoTrovato = False
                    For Each campo As DataRow In frm.My_FieldList.Rows
                        If CStr(campo("Name")) = colonna.ColumnName Then
                            campoTrovato = True
                            Exit For
                        End If
                    Next
                    ' A column is copied only when its name appears in the field list returned by
                    ' the dialog and CampoEreditabile also allows it. CampoEreditabile is called
                    ' after SalvaImpostazioniCampi has saved that list.
                    If campoTrovato And CampoEreditabile("VirtualChannels", colonna.ColumnName) Then
                        DeviceDataSet.Tables("VirtualChannels").Rows(rigaDestinazione)(colonna) = righeOrigine(0)(colonna)
                    End If
                Next

                ' Each destination row is run through the property check right after its fields
                ' are copied. The result flag is not used here.
                Call_LeggiPropertyInDeviceEditorCSectionGridView(ModalitaAvanzata, DeviceDataSet.Tables("VirtualChannels").Rows(rigaDestinazione), OK_leggiCONTROLLO)
            Next

            SetChangedflag(True)
            vecchioStatoEdita = IMPOSTA_EDITA_TABELLE(True)
            DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
            IMPOSTA_EDITA_TABELLE(vecchioStatoEdita)
        End If

        frm.Dispose()
        DIM_REALE_TABELLEBase()
        OPERAZIONE_IN_CORSO = False
    End Sub

    ''' <summary>
    ''' Pushes the current row's Format to bar item 33 unless it is null. The cursor must point to
    ''' an existing row.
    ''' </summary>
    Private Sub AggiornaFormato()
        If Not IsDBNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Format")) Then
            VirtualChannelsBar.ChangeItem(33, Nothing, CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Format")), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Shows the graph limits and the Min and Max values in the bar. A null in any of the four
    ''' columns is first replaced by 0 in the row itself, so this display routine can change the
    ''' data. The cursor must point to an existing row.
    ''' </summary>
    Private Sub AggiornaLimitiGrafico()
        If IsDBNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MinGraph")) Then
            DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MinGraph") = 0
        End If
        VirtualChannelsBar.ChangeItem(22, Nothing, CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MinGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MaxGraph")) Then
            DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MaxGraph") = 0
        End If
        VirtualChannelsBar.ChangeItem(25, Nothing, CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("MaxGraph")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Min")) Then
            DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Min") = 0
        End If
        VirtualChannelsBar.ChangeItem(21, Nothing, CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Min")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        If IsDBNull(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Max")) Then
            DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Max") = 0
        End If
        VirtualChannelsBar.ChangeItem(26, Nothing, CStr(DeviceDataSet.Tables("VirtualChannels").Rows(IndiceRecordCanaleVirtualeCorrenteBase0)("Max")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
    End Sub

#End Region

End Class
End Namespace
