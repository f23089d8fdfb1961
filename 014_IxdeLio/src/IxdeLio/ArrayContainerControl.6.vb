' Provides a hidden-at-start WinForms control for editing array records: the constructor sets up
' the grid, status icons and localized labels, then fills ArrayBar with four groups of property
' items keyed by integer ids. When ArrayBar raises SomethingHasHappened, the handler reads the
' latest edit and writes it into the current row of MyNavigator.BindingSource. It does so only
' when PROGRAMMING_MODE is off and DISCONNETTI_SOFT is on. After an accepted change it runs
' ControllaRecordArray, VerificaIndirizzoESizePerDatabaseNonELF_array and CambiaRecordSecco in
' that order. TypeNameList is public, is cleared in the constructor and is handed to the Type
' combobox item, so other code fills the choices.
Imports IxdeLio
Imports ValnoTix
Imports ValnoTix.Types
Imports CalneZa

Namespace IxdeLio
Partial Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    Private StatusIcons As ImageList

    Public TypeNameList As New List(Of String)
    Public TypeIDList As New List(Of Integer)

    Private nLwOhlT7k5T As Boolean = False
    Sub New()
        InitializeComponent()
        Visible = False
        ARRAY_ALL.RowTemplate.Height = AltezzaRigaDgv            'Altezza riga

        ' Enter in the search box reaches its KeyDown (the search).
        AddHandler RICERCATO_Array.Control.PreviewKeyDown, AddressOf SearchText_PreviewKeyDown
        RICERCATO_Array.ToolTipText = SearchToolTipText

        ' Images get indexes 0, 1 and 2 in the order they are added, so reordering these three
        ' lines changes which icon each index shows.
        StatusIcons = New ImageList()
        StatusIcons.Images.Clear()
        StatusIcons.Images.Add(My.Resources.ExclamationMark)        '0
        StatusIcons.Images.Add(My.Resources.Wrong)                  '1
        StatusIcons.Images.Add(My.Resources.Good)                   '2

        InizializzaDgv(Me)                                            'Inizializza il datagrid delle variabili e imposta i default per le colonne

        ' The "frmDeviceEditor" section passed here is the same section every GetLangItem call
        ' below reads its labels from.
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        MainBand.Tooltip = GetLangItem("frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND", Nothing)


        'Creazione dell'arraybar
        '========================================================================================================
        TypeNameList.Clear()
        TypeIDList.Clear()
        ' The bar is initialized with the control font size before any group is built; the items
        ' below read ArrayBar.EnabledControlForeColor and ArrayBar.FontScale from it.
        ArrayBar.Init("", 1, PropertyControlFontSize)

        ' Group keys are 0, 1, 6 and 7. Item keys are distinct across all groups (0, 1, 3, 5,
        ' 7–12, 15–18, 30, 60, 61, 70), and the handler later names an item only by this key when
        ' it calls ArrayBar.ChangeItem.
        Dim AvailableGroups As New Dictionary(Of Integer, ValnoTix.Types.propertyGroup)

        '*****************MAIN*******************************
        Dim MainProps As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        MainProps.Add(0, New ValnoTix.Types.propertyItem("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_CH_FACTORYNAME", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ArrayBar.EnabledControlForeColor, Nothing))
        MainProps.Add(30, New ValnoTix.Types.propertyItem("Type", GetLangItem("frmDeviceEditor", "LABEL_C_TYPE", Nothing), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, Nothing, TypeNameList))
        ' The second boolean is the one the Exportable comment below calls visibility. Here it is
        ' ModalitaAvanzata, so Address, like UseMaxSize and Float, appears only in advanced mode,
        ' while FactoryName, OffsetByte, NByte and Signed swap the two flags.
        MainProps.Add(1, New ValnoTix.Types.propertyItem("Address", GetLangItem("frmDeviceEditor", "LABEL_CH_ADDRESS", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, ModalitaAvanzata, ArrayBar.EnabledControlForeColor, Nothing))
        Dim MinV As Double
        Dim MaxV As Double
        ' The two trailing numbers bound the value: 0 to &H7FFFFFFF, which is 2147483647.
        MainProps.Add(3, New ValnoTix.Types.propertyItem("OffsetByte", GetLangItem("frmDeviceEditor", "LABEL_C_OFFSETBYTE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ArrayBar.EnabledControlForeColor, Nothing, -1, 0, &H7FFFFFFFL))
        ' NByte keeps the same upper bound as OffsetByte but starts at 1 instead of 0.
        MinV = 1
        MaxV = &H7FFFFFFFL
        MainProps.Add(5, New ValnoTix.Types.propertyItem("NByte", GetLangItem("frmDeviceEditor", "LABEL_C_NBYTE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ArrayBar.EnabledControlForeColor, Nothing, -1, MinV, MaxV))
        MainProps.Add(7, New ValnoTix.Types.propertyItem("UseMaxSize", GetLangItem("frmDeviceEditor", "LABEL_X_USEMAXSIZE", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, False, ModalitaAvanzata, ArrayBar.EnabledControlForeColor, Nothing))
        MainProps.Add(8, New ValnoTix.Types.propertyItem("Signed", GetLangItem("frmDeviceEditor", "LABEL_CH_SIGNED", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ArrayBar.EnabledControlForeColor, Nothing))
        MainProps.Add(9, New ValnoTix.Types.propertyItem("Float", GetLangItem("frmDeviceEditor", "LABEL_CH_FLOAT", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, False, ModalitaAvanzata, ArrayBar.EnabledControlForeColor, Nothing))
        MainProps.Add(12, New ValnoTix.Types.propertyItem("NByteSingleValue", GetLangItem("frmDeviceEditor", "LABEL_C_NBYTESINGLEVALUE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, True, ArrayBar.EnabledControlForeColor, Nothing))
        MainProps.Add(10, New ValnoTix.Types.propertyItem("EquiSpaced", GetLangItem("frmDeviceEditor", "LABEL_C_EQUISPACED", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX))

        ' This item has an empty name, and the handler skips items with an empty Name, so an edit
        ' here is never written to the record.
        MainProps.Add(11, New ValnoTix.Types.propertyItem("", GetLangItem("frmDeviceEditor", "LABEL_C_THEORETICALSIZE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, True, ArrayBar.EnabledControlForeColor, Nothing))

        'Name
        AvailableGroups.Add(0, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP", Nothing), MainProps, True, True))

        '****************NAME*********************************
        Dim NameProps As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' Str puts a leading space before a non-negative number and Trim removes it. For language
        ' 2 the name becomes "VarNameL2", and the handler uses item.Name as the column name in the
        ' current row.
        NameProps.Add(15, New ValnoTix.Types.propertyItem("VarNameL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT))

        NameProps.Add(16, New ValnoTix.Types.propertyItem("DescL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT))

        ' Both booleans follow Asap3Abilitato, so the two ASAP3 items change together.
        NameProps.Add(17, New ValnoTix.Types.propertyItem("ASAPName", GetLangItem("frmDeviceEditor", "LABEL_CH_ASAP3", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, "", Nothing, Asap3Abilitato, Asap3Abilitato, ArrayBar.EnabledControlForeColor, Nothing))

        NameProps.Add(18, New ValnoTix.Types.propertyItem("ASAP3UsesELFAddress", GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, Asap3Abilitato, Asap3Abilitato, ArrayBar.EnabledControlForeColor, Nothing))
        'Name
        AvailableGroups.Add(1, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP", Nothing), NameProps, True, True))

        '****************EV*********************************
        Dim EVProps As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' The item is shown only when both ModalitaAvanzata and EnableAsap2 hold.
        EVProps.Add(60, New ValnoTix.Types.propertyItem("Exportable", GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTTOASAP2", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, True, ModalitaAvanzata And EnableAsap2))
        ' NaN for both bounds leaves this checkbox without numeric limits; the last argument is
        ' its localized tooltip.
        EVProps.Add(61, New ValnoTix.Types.propertyItem("Open", GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, True, True, Nothing, Nothing, -1, Double.NaN, Double.NaN, GetLangItem("ToolTip", "OPENVARIABLE", Nothing)))

        'Name
        AvailableGroups.Add(6, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP", Nothing), EVProps, True, True))

        '****************NOTES*********************************
        Dim NotesProps As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        Dim txtMulti As New MultiLineTextBox(PropertyControlFontSize)
        txtMulti.Name = "Notes"
        ' The font is rescaled by the bar's factor: a 9 pt font with FontScale 1.5 becomes 13.5
        ' pt.
        txtMulti.Font = New Font(txtMulti.Font.FontFamily, txtMulti.Font.Size * ArrayBar.FontScale)
        ' The integer argument comes from the scaled font: 13.5 pt gives CInt(135.0) = 135. The
        ' editor's Name matches the item name "Notes".
        NotesProps.Add(70, New ValnoTix.Types.propertyItem("Notes", GetLangItem("frmDeviceEditor", "LABEL_C_NOTES", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, txtMulti, Nothing, Nothing, True, True, Nothing, Nothing, CInt(txtMulti.Font.Size * 10)))

        'Name
        AvailableGroups.Add(7, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NOTESGROUP", Nothing), NotesProps, True, True))

        ArrayBar.AddGroups(AvailableGroups)
        ' The change handler is attached only after every group has been added to the bar.
        AddHandler ArrayBar.SomethingHasHappened, AddressOf ArrayBar_SomethingHasHappened

        '========================================================================================================
    End Sub


    ''' <summary>
    ''' Handles property changes and their impact on other properties
    ''' </summary>
    Private Sub ArrayBar_SomethingHasHappened(ByVal e As Object, ByVal m As System.EventArgs)
        ' The sender must be a PropertyControl, otherwise CType throws InvalidCastException.
        Dim props As PropertyControl = CType(e, PropertyControl)
        ' Assigning Nothing to Integer gives 0. All of these are placeholders that
        ' GetLatestEventAttributes fills.
        Dim cookie As Integer = Nothing
        Dim group As ValnoTix.Types.propertyGroup = Nothing
        Dim itemId As Integer = Nothing
        Dim item As ValnoTix.Types.propertyItem = Nothing
        Dim UndoCommand As String = ""
        Dim UndoDescription As String = ""
        Dim ValueToSend As Object = Nothing

        'Recupera gli attributi dell'ultimo evento lanciato dal property control
        props.GetLatestEventAttributes(cookie, group, itemId, item, UndoCommand, UndoDescription, ValueToSend)

        'BarColor è quello di default, ovvero il colore che assume quando devo modificare la descrizione
        'di una proprietà che prima non aveva valore.
        'ResetColor viene utilizzato quando resetto la descrizione di una proprietà
        Dim BarColor As Color = SystemColors.WindowText
        ' BarColor and ResetColor are handed to InserisciValoreNelRecord with each text write.
        Dim ResetColor As Boolean = False
        ' ProjectChange decides whether the record check, the address/size check and
        ' CambiaRecordSecco run after the Select.
        Dim ProjectChange As Boolean = False
        ' Edits take effect only when PROGRAMMING_MODE is off and DISCONNETTI_SOFT is on;
        ' otherwise the event is read and dropped.
        If Not PROGRAMMING_MODE Then

            If DISCONNETTI_SOFT Then
                ' Items with an empty name or that are disabled are ignored, which excludes the
                ' theoretical-size item (key 11).
                If item.Name <> "" And item.Enabled Then
                    Select Case item.PropertyItemType
                        Case PROPERTYCONTROL_ITEMTYPE.TEXT
                            Select Case item.Name
                                Case "Notes"
                                    ' Notes is the only long-text item written back.
                                    ' InserisciValoreNelRecord returns True when the text is
                                    ' taken (written when it differs).
                                    If InserisciValoreNelRecord(CType(MyNavigator.BindingSource.Current, DataRowView).Row, item.Name, CStr(ValueToSend), True, BarColor, ResetColor, False, False) Then
                                        ProjectChange = True
                                    End If
                            End Select
                        Case PROPERTYCONTROL_ITEMTYPE.COMBOBOX
                            Select Case item.Name
                                Case "Type"
                                    ' get_ID_type turns the chosen combobox text into a type id,
                                    ' which is compared with the type stored in the current row;
                                    ' choosing the same type does nothing.
                                    Dim newID As Integer = get_ID_type(CStr(ValueToSend))
                                    Dim OldID As Integer = GetIDType_DataRow(CType(MyNavigator.BindingSource.Current, DataRowView).Row)
                                    If newID <> OldID Then
                                        Dim NomeCombo As String = ""
                                        ' CheckedID starts equal to newID. A different value after
                                        ' TYPES_LIST_SelectedIndexChanged_Code means another type
                                        ' was applied, and that id is shown padded to two digits:
                                        ' 7 becomes "07", 12 stays "12".
                                        Dim CheckedID As Integer = newID
                                        TYPES_LIST_SelectedIndexChanged_Code(CheckedID)
                                        'Cambiato
                                        If CheckedID <> newID Then
                                            ' NomeCombo stays "" and is passed as the last
                                            ' ChangeItem argument in both branches.
                                            ArrayBar.ChangeItem(itemId, Nothing, CStr(CheckedID).PadLeft(2, "0"c), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, NomeCombo)
                                        Else
                                            ArrayBar.ChangeItem(itemId, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, NomeCombo)
                                        End If
                                        ProjectChange = True
                                    End If
                            End Select

                        Case PROPERTYCONTROL_ITEMTYPE.TEXT

                            Dim NewString As String = CStr(ValueToSend)
                            If InserisciValoreNelRecord(CType(MyNavigator.BindingSource.Current, DataRowView).Row, item.Name, NewString, True, BarColor, ResetColor, False, False) Then
                                'stringa cambiata
                                ArrayBar.ChangeItem(itemId, Nothing, NewString, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                ProjectChange = True
                            End If

                        Case PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX

                            ' The row is written only when the stored value converted to Boolean
                            ' differs from the new checkbox value.
                            Dim newValue As Boolean = CBool(ValueToSend)
                            If Convert.ToBoolean(CType(MyNavigator.BindingSource.Current, DataRowView).Row(item.Name)) <> newValue Then
                                'La proprietà è diversa
                                EnableEventsOnCustomDgv(ARRAY_ALL)
                                'Reset del campo master
                                CType(MyNavigator.BindingSource.Current, DataRowView).Row(item.Name) = newValue 'il cambiamento della property bar va applicato sia a tutte che a quella visibile

                                ' This runs after a change to any checkbox item, not only
                                ' EquiSpaced.
                                GestisciEquispaced(True)
                                SettaFontARecord()
                                AbilitaEventi_DGV_Array(ARRAY_ALL)
                                ProjectChange = True
                            End If

                        Case PROPERTYCONTROL_ITEMTYPE.TEXT
                        Case PROPERTYCONTROL_ITEMTYPE.TEXT
                    End Select
                    ' All three calls act on the same current row, and CambiaRecordSecco comes
                    ' last, after the row has been checked and its address and size verified.
                    If ProjectChange Then
                        'Fa scattare il controllo e applica il cambiamento su ARRAY_ALL
                        ControllaRecordArray(CType(MyNavigator.BindingSource.Current, DataRowView).Row)

                        'Aggiorna il record master e il record visibile sul datagrid

                        'Cambia il colore del BAR_NAVIGATOR
                        VerificaIndirizzoESizePerDatabaseNonELF_array(CType(MyNavigator.BindingSource.Current, DataRowView).Row)
                        CambiaRecordSecco()

                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns at once while FLAG_PROGRAMMATICALLY_ENTERED_DATA is set. Empty text is ignored, so
    ''' clearing the box leaves the record as it was.
    ''' </summary>
    Private Sub ArrayTypeJocker_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles ArrayTypeJocker.TextChanged

        If FLAG_PROGRAMMATICALLY_ENTERED_DATA Then Exit Sub
        If ArrayTypeJocker.Text <> "" Then
            ' Builds the encoded type name from the box text into the current row, then
            ' CambiaRecordSecco runs just as after a property-bar edit.
            ImpostaNomeCodificaGLOBALE_Da_testo(CType(MyNavigator.BindingSource.Current, DataRowView).Row, ArrayTypeJocker, False, "", False, False)

            CambiaRecordSecco()
        End If

    End Sub

    ''' <summary>
    ''' The per-value byte count is updated before the theoretical size for table NomeTabella.
    ''' </summary>
    Public Sub RicalcolaSize()
        'Bisogna aggiornare le proprietà del campo master
        AggiornaNBytesSingleValueArray()
        AggiornaSizeTeoricaArray(NomeTabella)


    End Sub

    ''' <summary>
    ''' The delete button only delegates to EliminaArray; all removal work happens there.
    ''' </summary>
    Private Sub Array_Navigator_Elimina_Click(ByVal e As Object, ByVal m As System.EventArgs) Handles Array_Navigator_Elimina.Click

        EliminaArray()


    End Sub


End Class
End Namespace
