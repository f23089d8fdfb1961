' Builds the channel editor's user control: the constructor localizes the toolbar and search box,
' then fills four lists from numbered menu keys in the "frmDeviceEditor" section. It then
' assembles eight property groups for ChannelsBar, with item keys from 0 to 70. The lists must be
' filled before the groups are built, because the combo-box items take those same list objects.
' The control subscribes to ChannelsBar's SomethingHasHappened event only at the very end.
Imports System.Data.SqlClient
Imports System.Math
Imports CalneZa.EvneZa
Imports ValnoTix
Imports ValnoTix.Types
Imports IxdeLio.SC_Library
Imports System.IO.Directory

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

#Region "DECLARATIONS"

#Region "Navigatore"

    ''' <summary>
    ''' Zero-based position of the current channel record; -1 lies below every valid row index, so
    ''' no record is current at first.
    ''' </summary>
    Private IndiceRecordCanaleCorrenteBase0 As Integer = -1

#End Region

#End Region

#Region "INITIALIZE"

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows.
        InitializeComponent()

        ' Sets the index back to -1 so that construction always starts with no current channel.
        Me.IndiceRecordCanaleCorrenteBase0 = -1

        ' Applies the shared setup to this control before any of its parts are localized or
        ' configured.
        ImpostaControllo(Me)

        ' Gives every new grid row the common row height.
        CHANNELS_ALL.RowTemplate.Height = AltezzaRigaDgv

        ' Listens for key presses on the control hosted inside the search item, not on the
        ' tool-strip item.
        AddHandler RICERCATO_Channel.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown

        RICERCATO_Channel.ToolTipText = RicercaToolTipText

        ' Lets RicercatoEvents attach its own behaviour to this control's search box.
        RicercatoEvents.Set_Tool_On_RICERCATO(Me)

        'Inizializzzioni varii textbox e combobox
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        ' Cleared first so the list holds only the entries read in this pass.
        ListaTipiDatoBase0.Clear()

        ' Set by each GetMenuItem call; the loops below stop when it comes back False.
        Dim Trovato As Boolean
        Dim sItem As String
        Dim nItem As Short = 0

        ' Keys are the prefix plus the index, giving "LISTDTYPE0", "LISTDTYPE1" and so on. Trim
        ' only guards the CStr text of the Short.
        sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTDTYPE" & CStr(nItem).Trim, "", Nothing, Trovato)

        ' Reads consecutive indices until one is missing. If keys 0, 1 and 3 exist, only 0 and 1
        ' are loaded, because the gap at 2 ends the loop.
        Do While Trovato

            ListaTipiDatoBase0.Add(sItem)

            nItem += 1

            sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTDTYPE" & CStr(nItem).Trim, "", Nothing, Trovato)
        Loop

        ' Same numbered-key scheme as the data-type list, using the "LISTCONV" prefix.
        ListaConversioniBase0.Clear()

        nItem = 0

        sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTCONV" & CStr(nItem).Trim, "", Nothing, Trovato)

        Do While Trovato

            ListaConversioniBase0.Add(sItem)

            nItem += 1

            sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTCONV" & CStr(nItem).Trim, "", Nothing, Trovato)
        Loop

        ' Runs between filling the conversion list and the preload list.
        ResetRicercato()

        ' Same numbered-key scheme, using the "LISTPER" prefix.
        NByte_Channel_Preload.Clear()

        nItem = 0

        sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTPER" & CStr(nItem).Trim, "", Nothing, Trovato)

        Do While Trovato

            NByte_Channel_Preload.Add(sItem)

            nItem += 1

            sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTPER" & CStr(nItem).Trim, "", Nothing, Trovato)
        Loop

        ' Appended after the loop, so the undefined entry is always last; it is the only entry
        ' when no LISTPER key exists. A literal False is passed where the other calls pass
        ' Trovato, so the found flag is not kept here.
        NByte_Channel_Preload.Add(GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "UNDEFINED_VALUE", "", Nothing, False))

        ' Same numbered-key scheme, using the "LISTCORRTDTB" prefix.
        ListaCorrezioniBase0.Clear()

        nItem = 0

        sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTCORRTDTB" & CStr(nItem).Trim, "", Nothing, Trovato)

        Do While Trovato

            ListaCorrezioniBase0.Add(sItem)

            nItem += 1

            sItem = GetMenuItem(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel, "LISTCORRTDTB" & CStr(nItem).Trim, "", Nothing, Trovato)
        Loop

        ' Toolbar tooltips all come from the "frmDeviceEditor" section of the language table.
        ChannelsNavigator_DeleteItem.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_DELETE", Nothing)
        ChannelsNavigator_AddNewItem.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_CHANNEL_APPEND", Nothing)
        ChannelsNavigator_Inherits.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_INHERITS", Nothing)
        ChannelsNavigator_CompleteWithDevice.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE", Nothing)
        ChannelsNavigator_Validazione.ToolTipText = GetLangItem("frmDeviceEditor", "CMD31", Nothing)
        ChannelsNavigator_TSSizeChecker.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_CHANNEL_SIZECHECKER", Nothing)
        ChannelsNavigator_Links.ToolTipText = GetLangItem("frmDeviceEditor", "BUTTON_COMMON_LINKS", Nothing)
        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)

        ' Initialized before any group is built; the items below read its EnabledControlForeColor
        ' and FontScale.
        ChannelsBar.Init(GetLangItem("frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND", Nothing), 1.0F, MenuTableCurrentLanguageAsDictionary(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel))

        ' Group keys run from 0 to 7. Each item key is unique across all groups, and a repeated
        ' key inside one dictionary would make Add throw.
        Dim NewGroups As New Dictionary(Of Integer, propertyGroup)
        Dim MainGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With MainGroupItemsDictionary
            ' The two boolean arguments of these items depend on ModalitaAvanzata, so the main
            ' group's setup changes with that mode.
            .Add(0, New propertyItem("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_CH_FACTORYNAME", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, String.Empty, Nothing, Not ModalitaAvanzata, True, ChannelsBar.EnabledControlForeColor))
            .Add(1, New propertyItem("Address", GetLangItem("frmDeviceEditor", "LABEL_CH_ADDRESS", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, ModalitaAvanzata, ChannelsBar.EnabledControlForeColor))
            .Add(2, New propertyItem("TabAdr", GetLangItem("frmDeviceEditor", "LABEL_CH_INDEX", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, True, Not ModalitaAvanzata, ChannelsBar.EnabledControlForeColor))
            ' Bounds handed to the NByte item below, which allow from 1 to 255.
            Dim minA As Double = 1
            Dim maxA As Double = 255
            .Add(5, New propertyItem("NByte", GetLangItem("frmDeviceEditor", "LABEL_CH_NBYTE", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, String.Empty, Nothing, Not ModalitaAvanzata, True, ChannelsBar.EnabledControlForeColor, , , minA, maxA))
            .Add(7, New propertyItem("UseMaxSize", GetLangItem("frmDeviceEditor", "LABEL_X_USEMAXSIZE", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, True))
            .Add(8, New propertyItem("Signed", GetLangItem("frmDeviceEditor", "LABEL_CH_SIGNED", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, False, ModalitaAvanzata))
            .Add(9, New propertyItem("Float", GetLangItem("frmDeviceEditor", "LABEL_CH_FLOAT", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, False, ModalitaAvanzata))
            NewGroups.Add(0, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP", Nothing), MainGroupItemsDictionary))
        End With

        Dim NamesGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With NamesGroupItemsDictionary
            ' Str puts a leading space before a non-negative number, and Trim removes it. Language
            ' 2 gives " 2", then "VarNameL2".
            .Add(15, New propertyItem("VarNameL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT))
            .Add(16, New propertyItem("DescL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT))
            ' Both flags of the ASAP name item follow Asap3Abilitato.
            .Add(17, New propertyItem("ASAPName", GetLangItem("frmDeviceEditor", "LABEL_CH_ASAP3", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, String.Empty, Nothing, Asap3Abilitato, Asap3Abilitato))
            NewGroups.Add(1, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP", Nothing), NamesGroupItemsDictionary))
        End With

        Dim EngGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        Dim CSVariableName As String = ""
        ' Custom editor for the scaling ID, placed in the bar as a CUSTOM item; its name matches
        ' the property name used at key 20.
        Dim ScalingIDSearchBar As New EditSelectRowControl With {
            .Name = "Channel_ScalingID"
        }
        With ScalingIDSearchBar.VariableName
            ' Scales the font by ChannelsBar.FontScale so the custom control matches the bar's
            ' other items.
            .Font = New Font(.Font.FontFamily, .Font.Size * ChannelsBar.FontScale)
            ' Starts with empty text, so no scaling name is shown yet.
            .Text = CSVariableName
        End With
        ' Only the Edit and Select buttons are offered; Clear stays hidden.
        ScalingIDSearchBar.Clear.Visible = False
        ScalingIDSearchBar.Edit.Visible = True
        ScalingIDSearchBar.Select.Visible = True
        'Init Tooltip
        ToolTip1.SetToolTip(ScalingIDSearchBar.Edit, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA", Nothing))
        ToolTip1.SetToolTip(ScalingIDSearchBar.Select, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST", Nothing))

        With EngGroupItemsDictionary
            .Add(20, New propertyItem("Channel_ScalingID", GetLangItem("frmDeviceEditor", "LABEL_CH_SCALINGID", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.CUSTOM, ScalingIDSearchBar, Nothing))
            .Add(21, New propertyItem("Min", GetLangItem("frmDeviceEditor", "LABEL_CH_MINVAL", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, True, ChannelsBar.EnabledControlForeColor))
            .Add(22, New propertyItem("MinGraph", GetLangItem("frmDeviceEditor", "LABEL_CH_MINCUST", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT))
            .Add(23, New propertyItem("CanDatiDefault_Scalato", GetLangItem("frmDeviceEditor", "TXT27", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT))
            .Add(24, New propertyItem("WriteDefaultValueIfDisabled", GetLangItem("frmDeviceEditor", "LABEL_CH_WRITEDEFAULTVALUEIFDISABLED", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False))
            .Add(25, New propertyItem("MaxGraph", GetLangItem("frmDeviceEditor", "LABEL_CH_MAXCUST", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TEXT))
            .Add(26, New propertyItem("Max", GetLangItem("frmDeviceEditor", "LABEL_CH_MAXVAL", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, True, ChannelsBar.EnabledControlForeColor))
            NewGroups.Add(2, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP", Nothing), EngGroupItemsDictionary))
        End With

        Dim UIGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With UIGroupItemsDictionary
            ' These combo boxes get the list objects filled above, which is why the loops must run
            ' first.
            .Add(30, New propertyItem("SelDataType", GetLangItem("frmDeviceEditor", "TXT26", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, String.Empty, ListaTipiDatoBase0))
            .Add(32, New propertyItem("SelConvType", GetLangItem("frmDeviceEditor", "TXT28", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, String.Empty, ListaConversioniBase0))
            .Add(33, New propertyItem("Format", GetLangItem("frmDeviceEditor", "TXT24", Nothing)))
            .Add(34, New propertyItem("Unit", GetLangItem("frmDeviceEditor", "TXT25", Nothing)))
            .Add(35, New propertyItem("ListaCorrezioni", GetLangItem("frmDeviceEditor", "LABEL_CH_CORRECTION", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, String.Empty, ListaCorrezioniBase0))
            NewGroups.Add(3, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP", Nothing), UIGroupItemsDictionary))
        End With

        Dim DataloggerGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With DataloggerGroupItemsDictionary
            .Add(40, New propertyItem("Logger", GetLangItem("frmDeviceEditor", "LABEL_CH_DATALOGGERENABLE", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False))
            ' The list of choices ends with the undefined entry appended earlier.
            .Add(41, New propertyItem("LoggerNBytes", GetLangItem("frmDeviceEditor", "TXT31", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, String.Empty, NByte_Channel_Preload))
            NewGroups.Add(4, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_DATALOGGERPROPERTYGROUP", Nothing), DataloggerGroupItemsDictionary))
        End With

        Dim OnlineGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With OnlineGroupItemsDictionary
            ' The online group's items have empty property names and fixed white text on an ARGB
            ' (255, 0, 128, 128) background; key 53 is a COMMAND item captioned from CMD15.
            .Add(50, New propertyItem(String.Empty, GetLangItem("frmDeviceEditor", "TXT4", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, True, Color.White, Color.FromArgb(255, 0, 128, 128)))
            .Add(51, New propertyItem(String.Empty, GetLangItem("frmDeviceEditor", "TXT14", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, True, Color.White, Color.FromArgb(255, 0, 128, 128)))
            .Add(52, New propertyItem(String.Empty, GetLangItem("frmDeviceEditor", "TXT18", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, String.Empty, Nothing, False, True, Color.White, Color.FromArgb(255, 0, 128, 128)))
            .Add(53, New propertyItem(String.Empty, String.Empty, Types.PROPERTYCONTROL_ITEMTYPE.COMMAND, Nothing, GetLangItem("frmDeviceEditor", "CMD15", Nothing), Nothing, True, True))
            NewGroups.Add(5, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ONLINEPROPERTYGROUP", Nothing), OnlineGroupItemsDictionary))
        End With

        Dim EVGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)

        With EVGroupItemsDictionary
            .Add(60, New propertyItem("Exportable", GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTTOASAP2", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False))
            .Add(61, New propertyItem("Open", GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, True, True, , , , , , GetLangItem("ToolTip", "OPENVARIABLE", Nothing)))
            ' And does not short-circuit, so the Channels table is looked up even when COMPANY_007
            ' is False. DeviceDataSet must already contain that table when the constructor runs.
            .Add(62, New propertyItem("Oscilloscope", GetLangItem("frmDeviceEditor", "LABEL_C_OSCILLOSCOPE", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, False, Nothing, True, COMPANY_007 And DeviceDataSet.Tables("Channels").Columns.Contains("Oscilloscope")))
            NewGroups.Add(6, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP", Nothing), EVGroupItemsDictionary))
        End With

        Dim NOTESGroupItemsDictionary As New Dictionary(Of Integer, propertyItem)
        ' Gets the language dictionary for the current language, the same one passed to
        ' ChannelsBar.Init.
        Dim NotesTextBOX As New MultiLineTextBox(MenuTableCurrentLanguageAsDictionary(SharedVars.ApplicationMenu, "frmDeviceEditor", SharedVars.Extern_LinguaSel)) With {.Name = "Notes"}
        With NotesTextBOX
            .Font = New Font(.Font.FontFamily, .Font.Size * ChannelsBar.FontScale)
        End With
        ' The height argument is ten times the scaled font size; a 9-point font gives 90.
        NOTESGroupItemsDictionary.Add(70, New propertyItem("Notes", GetLangItem("frmDeviceEditor", "LABEL_C_NOTES", Nothing), Types.PROPERTYCONTROL_ITEMTYPE.CUSTOM, NotesTextBOX, String.Empty, Nothing, True, True, Nothing, Nothing, NotesTextBOX.Font.Size * 10))
        NewGroups.Add(7, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NOTESGROUP", Nothing), NOTESGroupItemsDictionary))

        ChannelsBar.AddGroups(NewGroups)
        ' Stores the same dictionary that was given to the bar, so later reads of BarGroups see
        ' the groups the bar holds.
        BarGroups = NewGroups

        ' Subscribed only after every group is added, so events raised while the bar was being
        ' built do not reach SelectionChangedChannelParameters.
        AddHandler ChannelsBar.SomethingHasHappened, AddressOf SelectionChangedChannelParameters

    End Sub

#End Region

End Class
End Namespace
