' Builds and drives the property panel (BpBar) for one axis of a calibration array. The
' constructor fills the panel with item groups keyed by integer IDs, and
' BpBar_SomethingHasHappened routes each panel event to pickers, row writes and checks. Every kind
' of control (TipoControllo 0 to 3) reads and writes the current row of the navigator of the
' enclosing ArrayContainerControl. Column names are PrefissoCalibrations followed by a field name.
' The check methods set item error flags, and EsaminaStatoDelPrefisso turns those flags into
' BPPrefixStatusChanged, raised only when the combined state flips.
Imports ValnoTix.Types
Imports GallaNor
Imports CalneZa

Namespace IxdeLio
Partial Public Class BpControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Parallel lists filled by the constructor: the description at index i belongs to the
    ''' monotonicity ID at the same index, so both lists must grow together. The two lookup
    ''' functions rely on that pairing.
    ''' </summary>
    Public MonoNameList As New List(Of String)
    Public MonoIDList As New List(Of Integer)

    ''' <summary>
    ''' Shared-axis mode, set through SetBpAsseCondiviso. When True, TextBox_Leave does nothing, the
    ''' reference-channel picker and clear are blocked, and CallAssociatedRow reads the shared row;
    ''' several ChangeItem calls pass its negation.
    ''' </summary>
    Private AsseCondivisoBool As Boolean
    ''' <summary>
    ''' Declared with upper bound -1, so it starts with zero elements. CallAssociatedRow reads its
    ''' BreakPoint1_ columns only when it holds exactly one row.
    ''' </summary>
    Public righessecondiviso(-1) As DataRow

    Friend TipoControllo As Byte            '0 per BP main, 1 per save param, 2 per verif.bord.corr., 3 per assi condivisi
    ''' <summary>
    ''' Column-name prefix for every row field this control touches, such as "BreakPoint1_" followed
    ''' by "Min". IndiceDaPrefisso maps it to 0 to 3.
    ''' </summary>
    Friend PrefissoCalibrations As String

    ''' <summary>
    ''' Last status reported through BPPrefixStatusChanged. It starts True, so the first event fires
    ''' only when errors first appear.
    ''' </summary>
    Private old_prefixStatus As Boolean

    ' evento del custom control associato BP main, save param e verifica bordi / correlazioni
    Public Event BPCountChanged()

    ' evento dello status prefisso per backcolor tabcontrol del custom control associato BP main, save param e verifica bordi / correlazioni
    Public Event BPPrefixStatusChanged(ByVal Prefisso As String, ByVal PrefissoOk As Boolean)

    ' evento reload bparray ed entry form device editor
    Public Event ReloadArrayItemFromBP()
    ' evento per check export to asap2 da BP
    Public Event CheckExportToAsap2()

    ''' <summary>
    ''' Gate read by the event handler, the check routines and CurrentBPUsesFormula; until it is
    ''' True they do nothing or report no formula.
    ''' </summary>
    Public Navigator_inizializzato As Boolean

    ''' <summary>The array panel the control is in: its navigator holds the array row that every kind of control edits.</summary>
    Private Function DeviceEditor_InstancePtr() As ArrayContainerControl
        ' Walks up the parent chain. If no ancestor is an ArrayContainerControl, the loop ends on
        ' Nothing and the cast returns Nothing, so callers that go on to MyNavigator need the
        ' control already placed inside such a container.
        Dim contenitore As Control = Parent
        While contenitore IsNot Nothing AndAlso TypeOf contenitore IsNot ArrayContainerControl
            contenitore = contenitore.Parent
        End While
        Return DirectCast(contenitore, ArrayContainerControl)
    End Function

    ''' <summary>
    ''' The text stored in column colonna of the row, in the column's type (empty: no value); True when the value changed,
    ''' the device then marked changed when segnaModifica. colore and errore give the item's look: plain, no error.
    ''' </summary>
    Private Function ChangeItemValueEx(ByVal riga As DataRow, ByVal colonna As String, ByVal testo As String, ByVal segnaModifica As Boolean, ByRef colore As Color, ByRef errore As Boolean, ByVal forza As Boolean, ByVal silenzioso As Boolean) As Boolean
        ' The look outputs are set before any check, so a caller gets plain text and no error on
        ' every path, including the early returns.
        colore = SystemColors.WindowText
        errore = False
        ' A column missing from the table is not an error; the call just reports no change.
        If Not riga.Table.Columns.Contains(colonna) Then Return False
        ' Compares the stored value's string form with the new text, so writing the same text
        ' again leaves the row untouched and returns False. A DBNull cell reads as empty text, so
        ' clearing an already empty cell also returns False.
        If Convert.ToString(riga(colonna)) = testo Then Return False
        ' Empty text on a non-string column stores DBNull. Other text is converted with the
        ' invariant culture, so a Double column needs a dot as decimal separator; for example
        ' "2.5" is stored as 2.5. A string column keeps empty text as an empty string.
        riga(colonna) = If(testo = "" AndAlso riga.Table.Columns(colonna).DataType IsNot GetType(String), CObj(DBNull.Value), Convert.ChangeType(testo, riga.Table.Columns(colonna).DataType, Globalization.CultureInfo.InvariantCulture))
        ' segnaModifica lets the picker paths write the row without flagging the device as
        ' changed, while panel edits pass True.
        If segnaModifica Then SetChangedflag(True)
        Return True
    End Function

    ''' <summary>The box's text stored in its column (the prefix and the box's name) of the row.</summary>
    Private Function ChangeItemValueEx(ByVal riga As DataRow, ByVal box As TextBox, ByVal segnaModifica As Boolean, ByVal prefisso As String, ByVal forza As Boolean, ByVal silenzioso As Boolean) As Boolean
        ' Throwaway look outputs that this overload discards.
        Dim colore As Color, errore As Boolean
        ' The target column is the prefix followed by the box's Name; for example a box named
        ' "Unit" with prefix "Var_" writes column "Var_Unit".
        Return ChangeItemValueEx(riga, prefisso & box.Name, box.Text, segnaModifica, colore, errore, forza, silenzioso)
    End Function

    Public Sub SetBpAsseCondiviso(ByVal valore As Boolean)
        AsseCondivisoBool = valore
    End Sub

    Public Function GetBpAsseCondiviso() As Boolean
        Dim retboolfunc As Boolean = AsseCondivisoBool
        Return retboolfunc
    End Function

    ''' <summary>
    ''' True only when a current row exists and its Type is 72, 73, 74 or 75.
    ''' VerificaMinimoMassimoBP tests the same set before calling CheckMinMaxVisibility_BP.
    ''' </summary>
    Public Function GetBpSenzaAssi() As Boolean
        Dim myBoolean As Boolean = False
        Dim mydrv As DataRowView = Me.GetBindingSource
        If Not mydrv Is Nothing Then
            Dim mytype As Integer = mydrv.Row("Type")
            If mytype = 72 OrElse mytype = 73 OrElse mytype = 74 OrElse mytype = 75 Then
                myBoolean = True
            End If
        End If
        Return myBoolean
    End Function


    ''' <summary>
    ''' Sets the prefix and kind before the panel is built, because every item name below is
    ''' PrefissoCalibrations plus a field name, and the handler matches events against those same
    ''' composed names. The integer keys given to the items (96, 90, 91, 95, 92, 20 to 26, 33, 34,
    ''' 93, 94) are the IDs that ChangeItem, SetItemIsInError and GetItemIsInError use throughout
    ''' the class, so they must stay in step.
    ''' </summary>
    Public Sub New(Tipo As Byte, ByVal Sezione As Byte, ByVal ExtPrefisso As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ImpostaControllo(Me)
        PrefissoCalibrations = ExtPrefisso
        TipoControllo = Tipo

        ' Matches the assumed error-free starting state, so EsaminaStatoDelPrefisso raises its
        ' first event only on a change to False.
        old_prefixStatus = True

        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, frmDeviceEditor.Name, True)

        '###### Monotonicity ##########################################################################################
        MonoNameList.Clear()
        MonoIDList.Clear()
        ' Five entries pair descriptions with IDs 0 to 4. The Monotonicity combo box lists
        ' MonoNameList, and the handler turns the chosen text back into its ID by position.
        MonoNameList.Add(GetLangItem("Lists", "MONO100"))
        MonoIDList.Add(0)
        MonoNameList.Add(GetLangItem("Lists", "MONO101"))
        MonoIDList.Add(1)
        MonoNameList.Add(GetLangItem("Lists", "MONO102"))
        MonoIDList.Add(2)
        MonoNameList.Add(GetLangItem("Lists", "MONO103"))
        MonoIDList.Add(3)
        MonoNameList.Add(GetLangItem("Lists", "MONO104"))
        MonoIDList.Add(4)

        '###### inizialiamo e definiamo la propertycontrol
        BpBar.Init("", 1.0, PropertyControlFontSize)
        Dim mypropertyGroups As New Dictionary(Of Integer, ValnoTix.Types.propertyGroup)

        '###### gruppo principale ######################################################################################
        Dim BpItems As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' Factory name select
        Dim FactoryNameCtl As New ValnoTix.EditSelectRowControl
        ' The picker's Name carries no prefix; the handler matches the prefixed name of the item
        ' that hosts it.
        FactoryNameCtl.Name = "FactoryName"
        FactoryNameCtl.Font = New System.Drawing.Font(FactoryNameCtl.Font.FontFamily, FactoryNameCtl.Font.Size * BpBar.FontScale)
        ' Only Select is shown, because the factory name is changed through the shared-axis picker
        ' in CaricaAsseCondiviso.
        FactoryNameCtl.Clear.Visible = False
        FactoryNameCtl.Edit.Visible = False
        FactoryNameCtl.Select.Visible = True
        BpItems.Add(96, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "FactoryName", GetLangItem("frmDeviceEditor", "LABEL_CH_FACTORYNAME"), PROPERTYCONTROL_ITEMTYPE.CUSTOM, FactoryNameCtl, Nothing, Nothing, True, False, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        BpItems.Add(90, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Label", GetLangItem("frmDeviceEditor", "LABEL_C_LABEL"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, False, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        ' Limits for the Count item: 1 and 65535 go in the two Double slots, where the other items
        ' pass NaN.
        Dim MinDefault As Double = 1
        Dim MaxDefault As Double = 65535
        BpItems.Add(91, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Count", GetLangItem("frmDeviceEditor", "LABEL_C_BPCOUNT"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, False, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, MinDefault, MaxDefault, "", False))

        Dim IncrementSelectedCtl As New ValnoTix.EditSelectRowControl
        IncrementSelectedCtl.Name = "IncrementID"
        IncrementSelectedCtl.Font = New System.Drawing.Font(IncrementSelectedCtl.Font.FontFamily, IncrementSelectedCtl.Font.Size * BpBar.FontScale)
        ' All three buttons are shown, matching the Clear, Edit and Select cases the handler has
        ' for IncrementID.
        IncrementSelectedCtl.Clear.Visible = True
        IncrementSelectedCtl.Edit.Visible = True
        IncrementSelectedCtl.Select.Visible = True
        Me.ToolTip1.SetToolTip(IncrementSelectedCtl.Edit, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_GO_TO_INCREMENT"))
        Me.ToolTip1.SetToolTip(IncrementSelectedCtl.Select, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_INCREMENT_LIST"))
        BpItems.Add(95, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "IncrementID", GetLangItem("frmDeviceEditor", "LABEL_X_USEDINCREMENTID"), PROPERTYCONTROL_ITEMTYPE.CUSTOM, IncrementSelectedCtl, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))

        ' The combo box gets MonoNameList as its choices, so the values it reports are
        ' descriptions, not IDs.
        BpItems.Add(92, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Monotonicity", GetLangItem("frmDeviceEditor", "LABEL_C_MONO"), PROPERTYCONTROL_ITEMTYPE.Combobox, Nothing, Nothing, MonoNameList, False, True, BpBar.EnabledControlForeColor, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        mypropertyGroups.Add(0, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP"), BpItems, True, True))

        '###### gruppo scalings #######################################################################################
        Dim ScalingsItems As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' The scaling or formula name box starts empty; the shown value is filled later through
        ' ChangeItem.
        Dim mystring As String = ""
        ' Scaling ID name select
        Dim myScalingsSelectedCtl As New ValnoTix.EditSelectScalingAndFormulaRowControl
        myScalingsSelectedCtl.Name = PrefissoCalibrations & "ScalingID"
        myScalingsSelectedCtl.ScalingFormula_Name.Font = New System.Drawing.Font(myScalingsSelectedCtl.ScalingFormula_Name.Font.FontFamily, myScalingsSelectedCtl.ScalingFormula_Name.Font.Size * BpBar.FontScale)
        myScalingsSelectedCtl.ScalingFormula_Name.Text = mystring
        Me.ToolTip1.SetToolTip(myScalingsSelectedCtl.EditScalingOrFormula, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA"))
        Me.ToolTip1.SetToolTip(myScalingsSelectedCtl.SelectScaling, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST"))
        Me.ToolTip1.SetToolTip(myScalingsSelectedCtl.SelectFormula, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_FORMULA_LIST"))

        ' Item 20 hosts the scaling-or-formula picker. The handler's cases for this item use the
        ' same three names as its buttons: EditScalingOrFormula, SelectScaling and SelectFormula.
        ScalingsItems.Add(20, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "ScalingOrFormulaID", GetLangItem("frmDeviceEditor", "LABEL_C_SCALINGID"), PROPERTYCONTROL_ITEMTYPE.CUSTOM, myScalingsSelectedCtl, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ' Items 21 (Min) and 26 (Max) are refilled from the row after a scaling is chosen.
        ' VerificaMinimoMassimoBP copies MinEdit and MaxEdit into them when a formula or ELF type
        ' 3 is in use.
        ScalingsItems.Add(21, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Min", GetLangItem("frmDeviceEditor", "LABEL_C_MIN"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, True, BpBar.EnabledControlForeColor, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ' Items 22 (MinEdit) and 25 (MaxEdit) get their Double bounds from ChangeItem after a
        ' scaling or formula choice. Their error flags come from VerificaMinimoMassimoBP.
        ScalingsItems.Add(22, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "MinEdit", GetLangItem("frmDeviceEditor", "LABEL_C_MINEDIT"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ScalingsItems.Add(25, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "MaxEdit", GetLangItem("frmDeviceEditor", "LABEL_C_MAXEDIT"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ScalingsItems.Add(26, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Max", GetLangItem("frmDeviceEditor", "LABEL_C_MAX"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, True, BpBar.EnabledControlForeColor, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        mypropertyGroups.Add(2, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP"), ScalingsItems, True, True))

        '###### gruppo ui #############################################################################################
        Dim UIItems As New Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        ' Item 33's error flag comes from VerificaCorrettezzaFormat, which runs after each change
        ' that sets the reload flag.
        UIItems.Add(33, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Format", GetLangItem("frmDeviceEditor", "LABEL_C_FORMAT"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        UIItems.Add(34, New ValnoTix.Types.propertyItem(PrefissoCalibrations & "Unit", GetLangItem("frmDeviceEditor", "LABEL_C_UNIT"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        mypropertyGroups.Add(3, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP"), UIItems, True, True))

        '###### gruppo reference channel #############################################################################
        Dim cItem As New Dictionary(Of Integer, propertyItem)
        Dim ReferenceChannelCtl As New ValnoTix.EditSelectRowControl
        ' Clear and Select are shown, matching the two reference-channel cases in the handler;
        ' Edit stays hidden.
        ReferenceChannelCtl.Name = "ReferenceChannel"
        ReferenceChannelCtl.Font = New System.Drawing.Font(ReferenceChannelCtl.Font.FontFamily, ReferenceChannelCtl.Font.Size * BpBar.FontScale)
        ReferenceChannelCtl.Select.Visible = True
        ReferenceChannelCtl.Clear.Visible = True
        ReferenceChannelCtl.Edit.Visible = False
        cItem.Add(93, New propertyItem(PrefissoCalibrations & "ReferenceChannel", GetLangItem("frmDeviceEditor", "LABEL_C_REFERENCECHANNEL"), PROPERTYCONTROL_ITEMTYPE.CUSTOM, ReferenceChannelCtl, Nothing, Nothing, False, False, System.Drawing.Color.Empty, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        ' Item 94 has an empty name, so the handler ignores its events. It only shows the
        ' reference channel's scaling ID, which TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel
        ' writes.
        cItem.Add(94, New propertyItem("", GetLangItem("frmDeviceEditor", "LABEL_C_REFERENCECHANNELSCALING"), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, False, False, BpBar.EnabledControlForeColor, System.Drawing.Color.Empty, -1, Double.NaN, Double.NaN, "", False))
        mypropertyGroups.Add(8, New ValnoTix.Types.propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_REFERENCECHANNELPROPERTYGROUP"), cItem, True, True))

        '###### finalizziamo l'add dei group ##########################################################################
        BpBar.AddGroups(mypropertyGroups)

        '###### e associamo infine l'handler ##########################################################################
        AddHandler BpBar.SomethingHasHappened, AddressOf BpBar_SomethingHasHappened
    End Sub

    ''' <summary>
    ''' Reads the last panel event's group, item, event name, event type and value, then dispatches
    ''' first by item type and then by item name. Branches that change data set
    ''' mot_to_reload_ig_array, so the limit, format and prefix checks run once at the end.
    ''' </summary>
    Private Sub BpBar_SomethingHasHappened(sender As Object, e As EventArgs)
        Dim myCtl As ValnoTix.PropertyControl = DirectCast(sender, ValnoTix.PropertyControl)

        Dim GroupID As Integer = -1
        Dim myGroup As ValnoTix.Types.propertyGroup = Nothing
        Dim ItemID As Integer = 0
        Dim Item As ValnoTix.Types.propertyItem = Nothing
        Dim Item_event As String = ""
        Dim Item_eventType As String = ""
        Dim Item_value As Object = Nothing

        myCtl.GetLatestEventAttributes(GroupID, myGroup, ItemID, Item, Item_event, Item_eventType, Item_value)

        Dim mytextboxenabled As System.Drawing.Color = System.Drawing.SystemColors.WindowText
        Dim BackColorNow As Boolean = False
        Dim mot_to_reload_ig_array As Boolean = False

        ' The guards run after the attributes are read. Nothing is done while form building is
        ' stopped, before the navigator is ready, during a navigator load, with no current row,
        ' for nameless items such as 94, or for disabled items.
        If StopBuildingForm Then Exit Sub
        If Me.Navigator_inizializzato = False Then Exit Sub
        If Carico_navigator_In_corso Then Exit Sub
        If Me.GetBindingSource Is Nothing Then Exit Sub
        If Item.Name = "" Then Exit Sub
        If Item.Enabled = False Then Exit Sub

        Select Case Item.PropertyItemType
            Case PROPERTYCONTROL_ITEMTYPE.CUSTOM
                ' The event value as a non-null string. Branches that open a picker first replace
                ' it with the row's current column value.
                Dim orig_item_value As String = StringaNonNull(Item_value)
                Dim item_name As String = Item.Name

                Select Case item_name
                    ' Case labels are built at run time from the prefix, so one handler serves
                    ' every prefix.
                    Case PrefissoCalibrations & "FactoryName"
                        '###### FactoryName select #############################################################################
                        mot_to_reload_ig_array = False
                        If Item_event = "Select" Then
                            If Item_eventType = "Click" Then
                                ' CaricaAsseCondiviso gets the stored row value, not the event
                                ' value, so the pick starts from what the row holds.
                                orig_item_value = Me.GetBindingSource.Row(PrefissoCalibrations & "FactoryName")
                                Dim nome_asse_scelto As String = orig_item_value
                                CaricaAsseCondiviso(nome_asse_scelto)
                                ' CaricaAsseCondiviso writes the row only for control kinds 1 and
                                ' 2, so for the other kinds the stored name stays and no reload
                                ' follows. For example, a kind-1 control whose name goes from "A"
                                ' to "B" sets the flag.
                                If orig_item_value <> CStr(Me.GetBindingSource.Row(PrefissoCalibrations & "FactoryName")) Then mot_to_reload_ig_array = True
                            End If
                        End If
                    Case PrefissoCalibrations & "IncrementID"
                        '###### Increment selected #############################################################################
                        Select Case Item_event
                            Case "Clear"
                                ' The confirmation answer alone decides. When confirmed, empty
                                ' text is written with the device marked changed, and the display,
                                ' flag and prefix status are refreshed only if the stored value
                                ' actually changed.
                                If Clear_Increment_Code(orig_item_value) Then
                                    If ChangeItemValueEx(Me.GetBindingSource.Row, Item.Name, "", True, mytextboxenabled, BackColorNow, False, False) Then
                                        ' Passes Not AsseCondivisoBool in the fifth slot, as the
                                        ' increment Select branch below does.
                                        Me.BpBar.ChangeItem(ItemID, Nothing, "", Nothing, Not AsseCondivisoBool, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        mot_to_reload_ig_array = True
                                        Me.EsaminaStatoDelPrefisso()
                                    End If
                                End If
                            Case "Edit"
                                If Item_eventType = "Click" Then
                                    VaiAllIncrement(orig_item_value)
                                End If
                            Case "Select"
                                If Item_eventType = "Click" Then
                                    ' The picker starts from the stored IncrementID. The row is
                                    ' written only when the string it comes back with differs from
                                    ' that stored value.
                                    orig_item_value = Me.GetBindingSource.Row(PrefissoCalibrations & "IncrementID")
                                    SelezionaIncrement_Code(orig_item_value)
                                    If CStr(Me.GetBindingSource.Row(PrefissoCalibrations & "IncrementID")) <> orig_item_value Then
                                        ' The display is updated first, then the row, then
                                        ' AcceptChanges and UpdateDB(True), so the new ID is
                                        ' committed in the data set before
                                        ' VerificaCorrettezzaIncrements reads it.
                                        Me.BpBar.ChangeItem(ItemID, Nothing, orig_item_value, Nothing, Not AsseCondivisoBool, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        Me.GetBindingSource.Row(PrefissoCalibrations & "IncrementID") = orig_item_value
                                        DeviceDataSet.AcceptChanges()
                                        UpdateDB(True)
                                        VerificaCorrettezzaIncrements()
                                        mot_to_reload_ig_array = True
                                    End If
                                End If
                        End Select
                    Case PrefissoCalibrations & "ReferenceChannel"
                        '###### ReferenceChannel select #######################################################################
                        Select Case Item_event
                            Case "Clear"
                                ' ClearReferenceChannel_Code empties this copy only after
                                ' confirmation and outside shared-axis mode, so a differing value
                                ' means the clear took place.
                                Dim tobecleared As String = orig_item_value
                                ClearReferenceChannel_Code(tobecleared)
                                If orig_item_value <> tobecleared Then
                                    BpBar.ChangeItem(ItemID, Nothing, tobecleared, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                    ' Item 94 is emptied too, since the scaling it showed belonged
                                    ' to the removed channel.
                                    Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                    mot_to_reload_ig_array = True
                                End If
                            Case "Select"
                                ' In shared-axis mode the reference channel cannot be picked, but
                                ' the validity check after this Select still runs.
                                If AsseCondivisoBool = True Then Exit Select
                                Dim tobecleared As String = orig_item_value
                                ChangeReferenceChannel_Code(tobecleared)
                                If orig_item_value <> tobecleared Then
                                    BpBar.ChangeItem(ItemID, Nothing, tobecleared, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                    ' The sixth slot of item 94 gets whether a channel is now set,
                                    ' so an empty result passes False.
                                    Me.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, False, tobecleared <> "", Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                    mot_to_reload_ig_array = True
                                End If
                        End Select
                        ' Runs for every reference-channel event, changed or not, and refreshes
                        ' item 93's error flag and item 94's scaling text.
                        Me.EsaminaSituazioneDiValidityDelReferenceChannel()
                    Case PrefissoCalibrations & "ScalingOrFormulaID"
                        '###### Scaling_or_formula ID name select #############################################################
                        Select Case Item_event
                            Case "EditScalingOrFormula"
                                If Item_eventType = "Click" Then
                                    ' Jumps to the scaling or formula page for the shown ID. The
                                    ' reload flag is set even though the row does not change.
                                    Dafaiscalingoformula(orig_item_value)
                                    mot_to_reload_ig_array = True
                                End If
                            Case "SelectScaling"
                                If Item_eventType = "Click" Then
                                    ' ScalingID is read null-safe from the row and handed to the
                                    ' picker. Nothing is written unless the picker returns True.
                                    orig_item_value = StringaNonNull(Me.GetBindingSource.Row, PrefissoCalibrations & "ScalingID")
                                    Dim old_scaling_val As String = orig_item_value
                                    If SelezionaScalings_Code(orig_item_value) = True Then
                                        ' FormulaID is cleared before ScalingID is written, so
                                        ' CurrentBPUsesFormula is False for the checks that
                                        ' follow, and Min and Max are treated as scaling limits.
                                        Me.GetBindingSource.Row(PrefissoCalibrations & "FormulaID") = ""
                                        Me.GetBindingSource.Row(PrefissoCalibrations & "ScalingID") = orig_item_value
                                        ' Checked right after ScalingID changes;
                                        ' CheckExportToAsap2 is then raised for the new scaling.
                                        VerificaMinimoMassimoBP()
                                        RaiseEvent CheckExportToAsap2()
                                        BpBar.ChangeItem(ItemID, Nothing, orig_item_value, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ' DBSetCalibrationLimitsOFF acts on the row before items
                                        ' 21, 26, 22 and 25 are refilled from it, so the panel
                                        ' shows the values as they stand after that call.
                                        DBSetCalibrationLimitsOFF(Me.GetBindingSource.Row)
                                        BpBar.ChangeItem(21, Nothing, NUM_to_STRINGA_decimali_significativi(Me.GetBindingSource.Row(PrefissoCalibrations & "Min"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        BpBar.ChangeItem(26, Nothing, NUM_to_STRINGA_decimali_significativi(Me.GetBindingSource.Row(PrefissoCalibrations & "Max"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ' MinEdit is bounded by Min and MaxEdit, and MaxEdit by
                                        ' MinEdit and Max. With Min 0, MinEdit 10, MaxEdit 90 and
                                        ' Max 100, item 22 gets 0 and 90 and item 25 gets 10 and
                                        ' 100.
                                        BpBar.ChangeItem(22, Nothing, NUM_to_STRINGA_decimali_significativi(Me.GetBindingSource.Row(PrefissoCalibrations & "MinEdit"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Me.GetBindingSource.Row(PrefissoCalibrations & "Min"), Me.GetBindingSource.Row(PrefissoCalibrations & "MaxEdit"), Nothing)
                                        BpBar.ChangeItem(25, Nothing, NUM_to_STRINGA_decimali_significativi(Me.GetBindingSource.Row(PrefissoCalibrations & "MaxEdit"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Me.GetBindingSource.Row(PrefissoCalibrations & "MinEdit"), Me.GetBindingSource.Row(PrefissoCalibrations & "Max"), Nothing)
                                        RaiseEvent ReloadArrayItemFromBP()
                                        ' A second pass checks the limits as they stand after
                                        ' DBSetCalibrationLimitsOFF and the reload event.
                                        VerificaMinimoMassimoBP()
                                        mot_to_reload_ig_array = True
                                    End If
                                End If
                            Case "SelectFormula"
                                If Item_eventType = "Click" Then
                                    orig_item_value = StringaNonNull(Me.GetBindingSource.Row, PrefissoCalibrations & "FormulaID")
                                    Dim old_scaling_val As String = orig_item_value
                                    If SelezionaFormula_Code(orig_item_value) = True Then
                                        ' Nothing is written when the picker returns the formula
                                        ' that was already set.
                                        If orig_item_value <> old_scaling_val Then
                                            Me.GetBindingSource.Row(PrefissoCalibrations & "FormulaID") = orig_item_value
                                            DeviceDataSet.AcceptChanges()
                                            UpdateDB(True)
                                            ' A fresh picker control is handed to the item, its
                                            ' SelectFormula button enabled unless in shared-axis
                                            ' mode, and then handed again together with the new
                                            ' ID.
                                            Dim testslcc As New ValnoTix.EditSelectScalingAndFormulaRowControl
                                            BpBar.ChangeItem(ItemID, testslcc, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                            testslcc.SelectFormula.Enabled = Not AsseCondivisoBool
                                            BpBar.ChangeItem(ItemID, testslcc, orig_item_value, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                            ' With a formula, MinEdit and MaxEdit get the full
                                            ' Double range. This matches VerificaMinimoMassimoBP,
                                            ' which skips its Min/Max bound checks when a formula
                                            ' is in use.
                                            BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.MinValue, Double.MaxValue, Nothing)
                                            BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.MinValue, Double.MaxValue, Nothing)
                                            mot_to_reload_ig_array = True
                                        End If
                                    End If
                                End If
                        End Select
                    Case Else
                End Select

            Case PROPERTYCONTROL_ITEMTYPE.Combobox
                Select Case Item.Name
                    Case PrefissoCalibrations & "Monotonicity"
                        ' The combo box value is a description. An unknown text maps to 0, the
                        ' same ID as the first entry.
                        Dim tempint As Integer = Me.GetIDMonotonicyDaDescrizioneMonotonicity(CStr(Item_value))
                        ' The ID is written as text only when it differs from the row's current
                        ' monotonicity, with the device marked changed.
                        If tempint <> GetMonotonicy(Me.GetBindingSource.Row) Then
                            ChangeItemValueEx(Me.GetBindingSource.Row, Item.Name, tempint.ToString(), True, mytextboxenabled, BackColorNow, False, False)
                            mot_to_reload_ig_array = True
                        End If
                    Case Else
                End Select

            Case PROPERTYCONTROL_ITEMTYPE.TEXT
                Dim mytext As String = CStr(Item_value)
                ' Double columns are normalised first: ValVirgole parses the typed text and
                ' GET_range_variabile gets the value with the row view. Then "R" formatting, with
                ' commas replaced by dots, gives text that ChangeItemValueEx converts with the
                ' invariant culture. For example, 0.1 formatted as "0,1" under a comma culture is
                ' stored from "0.1".
                If Me.GetBindingSource.Row.Table.Columns(Item.Name).DataType.Name.Equals("Double") Then
                    Dim appoit As String = mytext
                    Dim varappito As Double = ValVirgole(appoit, False)
                    GET_range_variabile(PrefissoCalibrations, Me.GetBindingSource, varappito)
                    mytext = varappito.ToString("R").Replace(",", ".")
                End If
                ' Only a real change to the row sets the reload flag.
                If ChangeItemValueEx(Me.GetBindingSource.Row, Item.Name, mytext, True, mytextboxenabled, BackColorNow, False, False) Then mot_to_reload_ig_array = True
                ' The shown text is rebuilt from the normalised text by Val, which reads dots as
                ' decimal separators, and then NUM_to_STRINGA_decimali_significativi with 10 as
                ' its second argument.
                If Me.GetBindingSource.Row.Table.Columns(Item.Name).DataType.Name.Equals("Double") Then
                    Dim myvaldouble As Double
                    myvaldouble = Val(mytext)
                    mytext = NUM_to_STRINGA_decimali_significativi(myvaldouble, 10, ".")
                End If
                ' The item is refreshed even when the row did not change, so the panel always
                ' shows the normalised text.
                Me.BpBar.ChangeItem(ItemID, Nothing, mytext, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            Case Else
        End Select

        ' After any branch that changed data, the checks run once: limits first, then the format
        ' flag, then the prefix status that combines the flags.
        If mot_to_reload_ig_array Then
            VerificaMinimoMassimoBP()
            VerificaCorrettezzaFormat()
            EsaminaStatoDelPrefisso()
            ' BPCountChanged is raised only for the Count item, and not when the prefix equals
            ' "BreakPoint3_".
            If Item.Name = PrefissoCalibrations & "Count" Then
                If PrefissoCalibrations <> "BreakPoint3_" Then
                    RaiseEvent BPCountChanged()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear search where the first matching description wins; for example, the text listed for
    ''' MONO102 gives 2. A text not in the list gives 0.
    ''' </summary>
    Public Function GetIDMonotonicyDaDescrizioneMonotonicity(ByVal DescrizioneMonotonicity As String) As Integer
        Dim myMonotonicity As Integer = 0 ' default 0 se la descrizione non viene trovata
        Dim x As Integer
        For x = 0 To Me.MonoNameList.Count - 1
            If Me.MonoNameList(x) = DescrizioneMonotonicity Then
                myMonotonicity = Me.MonoIDList(x)
                Exit For
            End If
        Next
        Return myMonotonicity
    End Function

    ''' <summary>
    ''' Reverse of the previous lookup; an ID outside 0 to 4 gives an empty string.
    ''' </summary>
    Public Function GetDescrizioneMonotonicityDaIDMonotonicy(ByVal IDMonotonicity As Integer) As String
        Dim myMonoDesc As String = ""
        Dim x As Integer
        For x = 0 To Me.MonoIDList.Count - 1
            If Me.MonoIDList(x) = IDMonotonicity Then
                myMonoDesc = Me.MonoNameList(x)
                Exit For
            End If
        Next
        Return myMonoDesc
    End Function

    ''' <summary>
    ''' All four control kinds read the same thing: the Current item of the enclosing panel's
    ''' navigator. They get Nothing when there is no binding source or no current item, and any
    ''' other TipoControllo also gives Nothing. Each call walks the parent chain again through
    ''' DeviceEditor_InstancePtr.
    ''' </summary>
    Public Function GetBindingSource() As DataRowView
        Select Case Me.TipoControllo
            Case 0 'TypeBreakPointMain
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource IsNot Nothing Then
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Case 1 'TypeSaveParamOnFileBindingSource
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource IsNot Nothing Then
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Case 2 'TypeVerifyBoarders
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource IsNot Nothing Then
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If

            Case 3 'TypeConfigAssiCondivisi
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource IsNot Nothing Then
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        Return DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Case Else
                Return Nothing
        End Select
    End Function


    ''' <summary>
    ''' Lets the user choose a reference channel and writes it into the prefix's ReferenceChannel
    ''' column without marking the device changed. With SQL it offers validated channels by factory
    ''' name; without SQL it asks for a TabAdr number until one exists. On cancel, or when the name
    ''' matches no channel or several, it returns before the ByRef text is set, so the caller's text
    ''' stays unchanged.
    ''' </summary>
    Public Sub ChangeReferenceChannel_Code(ByRef ReferenceChannelBoxText As String)

        Dim myRows() As DataRow
        Dim test As String
        test = ReferenceChannelBoxText

        Dim My_Color As Color
        Dim My_ErrState As Boolean
        If IsTheApplicationConnectedToAnSQLdatabase = True Then
            Dim mylist As New FrmListaStringhePlain
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, mylist, "frmListaStringhePlain", True)
            mylist.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SOURCE")
            mylist.My_MultiSelectFlag = False
            mylist.My_RecordsCount = 0
            mylist.My_Record = Nothing
            mylist.My_List = New DataTable
            mylist.My_Rowfilter = ""
            ' Only channels with a non-empty factory name and Validated set are listed.
            Dim myrowfilter As String = "(FactoryName <> '')"

            Dim mystringatipovarconfilter As String = ""
            ' For the Var_ prefix the list is narrowed further to odd Type values.
            If PrefissoCalibrations = "Var_" Then
                mystringatipovarconfilter = "(Type % 2 = 1)" ' estensione a tutte single mono e multi
            Else
                mystringatipovarconfilter = ""
            End If

            If mystringatipovarconfilter = "" Then
                myrowfilter = myrowfilter & " AND (Validated=true)"
            Else
                myrowfilter = myrowfilter & " AND " & mystringatipovarconfilter & " AND (Validated=true)"
            End If

            mylist.My_ColumnNameToSort = ""
            ' The list is built from a copy of the Channels table, then filtered and sorted by
            ' DataTableSelect.
            mylist.My_List = DeviceDataSet.Tables("Channels").Copy
            DataTableSelect(mylist.My_List, myrowfilter, "FactoryName")
            mylist.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {{"FactoryName", GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME")}}
            mylist.CaricaValori()
            ' AllowEdit is forced True only while the dialog is open and is restored afterwards.
            Dim BakAllowEdit As Boolean = AllowEdit
            AllowEdit = True
            mylist.ShowDialog(frmDeviceEditor)
            AllowEdit = BakAllowEdit
            If mylist.My_Record IsNot Nothing Then
                test = mylist.My_Record(0).Item("FactoryName")
                mylist.Dispose()
            Else
                mylist.Dispose()
                test = ""
                Exit Sub
            End If

            If mystringatipovarconfilter = "" Then
                ' The chosen name is looked up again in the data set's own table, now also
                ' requiring a non-empty Address. Apostrophes in the name are doubled so the Select
                ' filter stays well formed.
                myRows = DeviceDataSet.Tables("Channels").Select("(FactoryName = '" & test.Replace("'", "''") & "') AND (Address <> '') AND (Validated=true)")
            Else
                myRows = DeviceDataSet.Tables("Channels").Select("(FactoryName = '" & test.Replace("'", "''") & "') AND (Address <> '') AND " & mystringatipovarconfilter & " AND (Validated=true)")
            End If

            ' The matches pass through RiduciRigheInBaseACase2 before counting. No match ends the
            ' pick, one match is accepted, and more than one shows message 92 and ends the pick.
            RiduciRigheInBaseACase2(myRows, "FactoryName", test, True)

            Dim numrowstrovate As Integer = myRows.Length
            If numrowstrovate = 0 Then
                test = ""
                Exit Sub
            ElseIf numrowstrovate = 1 Then

            ElseIf numrowstrovate > 1 Then
                Dim mystringtable() As String = {}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 92, mystringtable)
                test = ""
                Exit Sub
            End If

        Else
            Dim mytestvar As String = ReferenceChannelBoxText
            Dim TestBoolean As Boolean

            myRows = New DataRow(0) {}
            Array.Resize(myRows, 0)

            ' Without SQL the channel is a TabAdr number. The input box accepts digits only and
            ' asks again until the number matches a Channels row; a True TestBoolean ends the pick
            ' without change.
            Do

                Dim myownrequester As String() = New String() {}

                Dim mystringa As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 20, myownrequester, mytestvar, "0123456789", TestBoolean, False)
                If TestBoolean Then Exit Sub

                If Trim(mystringa) <> "" Then
                    test = Trim(mystringa)
                    myRows = DeviceDataSet.Tables("Channels").Select("TabAdr=" & Trim(Str(test)))
                Else
                    ' An empty entry yields no rows, so the loop asks again.
                    Array.Resize(myRows, 0)
                    test = ""
                End If
            Loop While myRows.Length = 0

        End If

        ReferenceChannelBoxText = test

        ' The four kinds write the same navigator row, and the value is stored without marking the
        ' device changed.
        If StopBuildingForm = False Then
            Select Case Me.TipoControllo
                Case 0 'TypeBreakPointMain
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 1
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 2
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 3
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
            End Select

        End If
        ' Runs on every path that reaches the end of the method.
        EsaminaStatoDelPrefisso()

    End Sub

    ''' <summary>
    ''' Asks for confirmation with message 67 and the current channel text, with No as the default
    ''' button. Only a No answer stops it, and in shared-axis mode it does nothing. Otherwise the
    ''' ByRef text becomes empty and the column is written empty, which stores DBNull if the column
    ''' is not a string column.
    ''' </summary>
    Public Sub ClearReferenceChannel_Code(ByRef ReferenceChannelBoxText As String)

        If AsseCondivisoBool = True Then Exit Sub

        Dim test As String
        test = ReferenceChannelBoxText
        Dim mystringtable() As String = {test}

        Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 67, mystringtable)
            Case MsgBoxResult.No
                Exit Sub
            Case MsgBoxResult.Yes
        End Select

        ReferenceChannelBoxText = ""

        Dim My_Color As Color
        Dim My_ErrState As Boolean

        If StopBuildingForm = False Then
            Select Case Me.TipoControllo
                Case 0 'TypeBreakPointMain
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations + "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 1
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations + "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 2
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations + "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
                Case 3
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations + "ReferenceChannel", ReferenceChannelBoxText, False, My_Color, My_ErrState, False, False)
                    End If
            End Select
        End If
        EsaminaStatoDelPrefisso()

    End Sub

    ''' <summary>
    ''' Reads the four limits of the current row, applies the formula or ELF rule, and sets the
    ''' error flags of items 22 (MinEdit) and 25 (MaxEdit). It then updates the Min and Max items
    ''' for the row's Type and refreshes the prefix status.
    ''' </summary>
    Public Sub VerificaMinimoMassimoBP() ' verifica colore minimo massimo eng range
        Dim rowofcurrent As DataRow = Nothing

        Select Case Me.TipoControllo
            Case 0 'BreakPointMain
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                rowofcurrent = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 1 'SaveParam
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                rowofcurrent = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 2 'Verifica bordi/correlazioni
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                rowofcurrent = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 3 'Configurazione assi condivise
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                rowofcurrent = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
        End Select

        Dim minimo_current As Double = rowofcurrent.Item(PrefissoCalibrations + "Min")
        Dim massimo_current As Double = rowofcurrent.Item(PrefissoCalibrations + "Max")

        Dim minimoedit_current As Double = rowofcurrent.Item(PrefissoCalibrations + "MinEdit")
        Dim massimoedit_current As Double = rowofcurrent.Item(PrefissoCalibrations + "MaxEdit")

        Dim myelftype As Byte = 0
        ' The ELF type is read only with SQL and when the row has an ELFVarType column; otherwise
        ' it stays 0.
        If IsTheApplicationConnectedToAnSQLdatabase And rowofcurrent.Table.Columns.Contains("ELFVarType") Then myelftype = CType(rowofcurrent.Item("ELFVarType"), Byte)

        Dim is_equispaced As Boolean = False
        If rowofcurrent.Table.Columns.Contains("EquiSpaced") Then
            is_equispaced = CType(rowofcurrent.Item("EquiSpaced"), Boolean)
        End If

        Dim errmin As Boolean = False
        Dim errmax As Boolean = False


        ' The checks apply to the Var_ prefix and to non-equispaced axes. An equispaced breakpoint
        ' axis keeps both flags False, so any earlier errors on it are cleared.
        If PrefissoCalibrations = "Var_" Or Not is_equispaced Then

            ' With ELF type 3 or a formula, Min and Max are overwritten with MinEdit and MaxEdit.
            ' The locals are updated after this copy, so the checks below compare against the new
            ' Min and Max.
            If myelftype = 3 Or Me.CurrentBPUsesFormula Then
                rowofcurrent.Item(PrefissoCalibrations + "Min") = rowofcurrent.Item(PrefissoCalibrations + "MinEdit")
                rowofcurrent.Item(PrefissoCalibrations + "Max") = rowofcurrent.Item(PrefissoCalibrations + "MaxEdit")
                minimo_current = minimoedit_current
                massimo_current = massimoedit_current
                Me.BpBar.ChangeItem(21, Nothing, NUM_to_STRINGA_decimali_significativi(rowofcurrent.Item(PrefissoCalibrations + "Min"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Me.BpBar.ChangeItem(26, Nothing, NUM_to_STRINGA_decimali_significativi(rowofcurrent.Item(PrefissoCalibrations + "Max"), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

            If Not Me.CurrentBPUsesFormula Then
                ' Each edit limit must lie between Min and Max; for example, Min 0, Max 100,
                ' MinEdit -5 and MaxEdit 50 flags only MinEdit. These bounds are not checked when
                ' a formula is used.
                If minimoedit_current < minimo_current Then errmin = True
                If minimoedit_current > massimo_current Then errmin = True
                If massimoedit_current < minimo_current Then errmax = True
                If massimoedit_current > massimo_current Then errmax = True
            End If

            ' Reversed edit limits flag both items, even with a formula; for example, MinEdit 60
            ' with MaxEdit 40 sets both flags.
            If minimoedit_current > massimoedit_current Then
                errmin = True
                errmax = True
            End If

        End If

        ' The flags are written on every call, so a passing check clears an earlier error.
        Me.BpBar.SetItemIsInError(22, errmin)
        Me.BpBar.SetItemIsInError(25, errmax)

        Dim mysenzaassebool As Boolean = False
        '
        Dim myConvertedInteger As Integer = Convert.ToInt32(rowofcurrent.Item("Type"))
        '
        Select Case myConvertedInteger
            Case 72, 73, 74, 75
                mysenzaassebool = True
        End Select

        Me.CheckMinMaxVisibility_BP(myelftype, mysenzaassebool)

        EsaminaStatoDelPrefisso()
    End Sub


    ''' <summary>
    ''' Writes a text box's text into its prefixed column for any of the four kinds, without marking
    ''' the device changed. It does nothing during a navigator load or in shared-axis mode. The
    ''' write is skipped for a disabled box, before the navigator is ready, or while form building
    ''' is stopped.
    ''' </summary>
    Private Sub TextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)

        If Carico_navigator_In_corso Then Exit Sub
        If AsseCondivisoBool = True Then Exit Sub

        If Me.Navigator_inizializzato Then
            If DirectCast(sender, System.Windows.Forms.TextBox).Enabled Then
                If StopBuildingForm = False Then
                    Select Case Me.TipoControllo
                        Case 0
                            If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                                ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, System.Windows.Forms.TextBox), False, Me.PrefissoCalibrations, False, False)
                            End If
                        Case 1
                            If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                                ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, System.Windows.Forms.TextBox), False, Me.PrefissoCalibrations, False, False)
                            End If
                        Case 2
                            If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                                ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, System.Windows.Forms.TextBox), False, Me.PrefissoCalibrations, False, False)
                            End If
                        Case 3
                            If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                                ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, DirectCast(sender, System.Windows.Forms.TextBox), False, Me.PrefissoCalibrations, False, False)
                            End If
                    End Select
                End If
            End If
        End If

        ' Runs even when the write was skipped for a disabled box or a navigator that is not
        ' ready.
        EsaminaStatoDelPrefisso()

    End Sub

    ''' <summary>
    ''' Shows in item 94 the scaling ID of the chosen reference channel, with an Orange background
    ''' when it differs from this axis's own scaling or formula ID. An empty reference empties item
    ''' 94 and gives it the disabled background.
    ''' </summary>
    Public Sub TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()

        If Me.Navigator_inizializzato = False Then Exit Sub
        Dim ref_chan_nome_selected As String = CStr(Me.GetBindingSource.Row(PrefissoCalibrations & "ReferenceChannel")).Trim

        If ref_chan_nome_selected = "" Then
            Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, False, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
            Exit Sub
        End If

        Dim a_x_scalingid As String = ""

        Select Case Me.TipoControllo
            Case 0 'TypeBreakPointMain
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                ' The axis's own ID is FormulaID when set, otherwise ScalingID; for example,
                ' ScalingID "S1" with FormulaID "F2" is compared as "F2".
                a_x_scalingid = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row(PrefissoCalibrations & "ScalingID")
                Dim formula_asse_condiviso As String = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row(PrefissoCalibrations & "FormulaID")
                If formula_asse_condiviso <> "" Then
                    a_x_scalingid = formula_asse_condiviso
                End If
            Case 1 'TypeSaveParamOnFileBindingSource
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub

                Dim fattorefinalerow As DataRow = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row

                Dim prefisso As String = ""
                ' Kinds 1 and 2 take the axis IDs from the row GetLegacyRow returns, using the
                ' column prefix it hands back. If that row is missing or lacks the ScalingID
                ' column, the axis ID stays empty.
                Dim fattorefinalerow_legacy As DataRow = GetLegacyRow(fattorefinalerow, Me.PrefissoCalibrations, prefisso)
                '
                If Not fattorefinalerow_legacy Is Nothing Then
                    If fattorefinalerow_legacy.Table.Columns.Contains(prefisso & "ScalingID") Then
                        a_x_scalingid = fattorefinalerow_legacy.Item(prefisso & "ScalingID")
                        Dim temptext As String = fattorefinalerow_legacy.Item(prefisso & "FormulaID")
                        If temptext <> "" Then
                            a_x_scalingid = temptext
                        End If
                    End If
                End If

            Case 2 'VerifyBoarders
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub

                Dim fattorefinalerow As DataRow = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row

                Dim prefisso As String = ""
                Dim fattorefinalerow_legacy As DataRow = GetLegacyRow(fattorefinalerow, Me.PrefissoCalibrations, prefisso)
                '
                If Not fattorefinalerow_legacy Is Nothing Then
                    If fattorefinalerow_legacy.Table.Columns.Contains(prefisso & "ScalingID") Then
                        a_x_scalingid = fattorefinalerow_legacy.Item(prefisso & "ScalingID")
                        Dim temptext As String = fattorefinalerow_legacy.Item(prefisso & "FormulaID")
                        If temptext <> "" Then
                            a_x_scalingid = temptext
                        End If
                    End If
                End If

            Case 3 'Configurazione assi condivisi
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                a_x_scalingid = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row(PrefissoCalibrations & "ScalingID")
                Dim formula_asse_condiviso As String = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row(PrefissoCalibrations & "FormulaID")
                If formula_asse_condiviso <> "" Then
                    a_x_scalingid = formula_asse_condiviso
                End If
        End Select

        If IsTheApplicationConnectedToAnSQLdatabase Then
            ' Uses the same channel filter as the picker, including the odd-Type rule for Var_ and
            ' the reduction step. Only an exact single match is compared; any other count leaves
            ' item 94 empty.
            Dim oggi_e_stringa_sqlextfilter As String = "(FactoryName ='" & ref_chan_nome_selected.Replace("'", "''") & "') AND (Address <> '')"
            Dim mystringatovedere As String = ""

            If PrefissoCalibrations = "Var_" Then
                mystringatovedere = "(Type % 2 = 1)" ' estensione a tutte single mono e multi
            Else
                mystringatovedere = ""
            End If

            If mystringatovedere = "" Then
                oggi_e_stringa_sqlextfilter = oggi_e_stringa_sqlextfilter & " AND (Validated=true)"
            Else
                oggi_e_stringa_sqlextfilter = oggi_e_stringa_sqlextfilter & " AND " & mystringatovedere & " AND (Validated=true)"
            End If

            Dim myrowsdr() As DataRow = DeviceDataSet.Tables("Channels").Select(oggi_e_stringa_sqlextfilter) 'calcolo rows ref channel
            RiduciRigheInBaseACase2(myrowsdr, "FactoryName", ref_chan_nome_selected, True)

            If myrowsdr.Length = 1 Then
                ' A match keeps the disabled background and a mismatch turns it Orange; the
                ' channel's ID is shown either way.
                Dim scaling_scaling_or_formulaid_rif_chan As String = myrowsdr(0).Item("Channel_ScalingID")
                If scaling_scaling_or_formulaid_rif_chan = a_x_scalingid Then
                    Me.BpBar.ChangeItem(94, Nothing, scaling_scaling_or_formulaid_rif_chan, Nothing, False, True, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
                Else
                    Me.BpBar.ChangeItem(94, Nothing, scaling_scaling_or_formulaid_rif_chan, Nothing, False, True, Nothing, System.Drawing.Color.Orange, Double.NaN, Double.NaN, Nothing)
                End If
            Else
                Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
            End If
        Else
            ' Without SQL the reference must be numeric before it goes into the TabAdr filter, and
            ' only the first matching row is compared.
            If IsNumeric(ref_chan_nome_selected) Then
                Dim myrowsdr_selected() As DataRow = DeviceDataSet.Tables("Channels").Select("TabAdr=" & ref_chan_nome_selected)
                If myrowsdr_selected.Length > 0 Then
                    Dim scaling_scaling_or_formulaid_rif_chan As String = myrowsdr_selected(0).Item("Channel_ScalingID")
                    If scaling_scaling_or_formulaid_rif_chan = a_x_scalingid Then
                        Me.BpBar.ChangeItem(94, Nothing, scaling_scaling_or_formulaid_rif_chan, Nothing, False, True, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
                    Else
                        Me.BpBar.ChangeItem(94, Nothing, scaling_scaling_or_formulaid_rif_chan, Nothing, False, True, Nothing, System.Drawing.Color.Orange, Double.NaN, Double.NaN, Nothing)
                    End If
                Else
                    Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
                End If
            Else
                Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Me.BpBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns a field of this axis by its bare name. In shared-axis mode with exactly one shared
    ''' row, the text, limit and integer fields come from that row's BreakPoint1_ columns, whatever
    ''' this control's prefix; without exactly one shared row they fall back to empty text or 0.
    ''' Other fields, and every field outside shared-axis mode, come from the current row under the
    ''' control's own prefix. With no current row, Count gives 0 and the rest give empty text.
    ''' </summary>
    Friend Function CallAssociatedRow(ByVal campo As String) As Object
        If AsseCondivisoBool = True Then
            If Me.righessecondiviso.Length = 1 Then
                Select Case campo
                    Case "Label", "Format", "Unit", "ReferenceChannel"
                        Return CStr(Me.righessecondiviso(0).Item("BreakPoint1_" + campo))
                    Case "MinEdit", "MaxEdit", "Min", "Max"
                        Return CDbl(Me.righessecondiviso(0).Item("BreakPoint1_" + campo))
                    Case "Monotonicity", "Count"
                        Return CInt(Me.righessecondiviso(0).Item("BreakPoint1_" + campo))
                    Case Else
                        Return Me.GetBindingSource.Row(PrefissoCalibrations + campo)
                End Select
            Else
                Select Case campo
                    Case "Label", "Format", "Unit", "ReferenceChannel"
                        Return ""
                    Case "MinEdit", "MaxEdit", "Min", "Max"
                        Return 0
                    Case "Monotonicity", "Count"
                        Return 0
                    Case Else
                        Return Me.GetBindingSource.Row(PrefissoCalibrations + campo)
                End Select
            End If
        Else
            Dim mydrv As DataRowView = Me.GetBindingSource
            If Not mydrv Is Nothing Then
                Return mydrv.Row(PrefissoCalibrations + campo)
            Else
                Select Case campo
                    Case "Count"
                        Return 0
                    Case Else
                        Return ""
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Sets item 93's error flag from whether the chosen reference channel exists. With SQL,
    ''' exactly one validated channel with an address must match the name; without SQL, the text
    ''' must be a number matching a TabAdr. An empty reference is never an error. Item 94 is emptied
    ''' when the reference fails, and the scaling comparison runs last, even when the navigator is
    ''' not ready, since that method checks readiness itself.
    ''' </summary>
    Public Sub EsaminaSituazioneDiValidityDelReferenceChannel()
        If Me.Navigator_inizializzato Then

            Dim ref_chan_nome_selected As String = CStr(Me.GetBindingSource.Row(PrefissoCalibrations & "ReferenceChannel")).Trim

            If ref_chan_nome_selected <> "" Then
                If IsTheApplicationConnectedToAnSQLdatabase Then
                    Dim oggi_e_stringa_sqlextfilter As String = "(FactoryName ='" & ref_chan_nome_selected.Replace("'", "''") & "') AND (Address <> '')"
                    Dim mystringatovedere As String = ""

                    If PrefissoCalibrations = "Var_" Then
                        mystringatovedere = "(Type % 2 = 1)" ' estensione a tutte single mono e multi
                    Else
                        mystringatovedere = ""
                    End If

                    If mystringatovedere = "" Then
                        oggi_e_stringa_sqlextfilter = oggi_e_stringa_sqlextfilter & " AND (Validated=true)"
                    Else
                        oggi_e_stringa_sqlextfilter = oggi_e_stringa_sqlextfilter & " AND " & mystringatovedere & " AND (Validated=true)"
                    End If
                    Dim myrowsdr() As DataRow = DeviceDataSet.Tables("Channels").Select(oggi_e_stringa_sqlextfilter)
                    RiduciRigheInBaseACase2(myrowsdr, "FactoryName", ref_chan_nome_selected, True)
                    ' No match and several matches are both errors.
                    If myrowsdr.Length <> 1 Then
                        BpBar.SetItemIsInError(93, True) ' nessun canale o piu canali con lo stesso nome
                        Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    Else
                        BpBar.SetItemIsInError(93, False)
                    End If
                Else
                    If IsNumeric(ref_chan_nome_selected) Then
                        Dim myrowsdr() As DataRow = DeviceDataSet.Tables("Channels").Select("TabAdr = " & ref_chan_nome_selected)
                        If myrowsdr.Length = 0 Then
                            BpBar.SetItemIsInError(93, True)
                            Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        Else
                            BpBar.SetItemIsInError(93, False)
                        End If
                    Else
                        If ref_chan_nome_selected = "" Then
                            BpBar.SetItemIsInError(93, False)
                        Else
                            BpBar.SetItemIsInError(93, True)
                        End If
                        Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    End If
                End If

            Else
                BpBar.SetItemIsInError(93, False)
                Me.BpBar.ChangeItem(94, Nothing, "", Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

            EsaminaStatoDelPrefisso()
        End If

        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()

    End Sub

    ''' <summary>
    ''' Combines the panel's error flags into one status for the prefix and raises
    ''' BPPrefixStatusChanged only when it differs from the last reported status. For example, when
    ''' MinEdit becomes flagged the event fires once with False; later checks with the same flags
    ''' raise nothing until the status returns to True.
    ''' </summary>
    Public Sub EsaminaStatoDelPrefisso()
        If Me.Navigator_inizializzato = False Then Exit Sub

        Dim non_ci_sono_errori As Boolean = True

        Dim drv_row_corrente As DataRow = Nothing


        Select Case Me.TipoControllo
            Case 0 'BreakPointMain
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drv_row_corrente = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 1 'SaveParam
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drv_row_corrente = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
            Case 2 'Verifica bordi/correlazioni
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drv_row_corrente = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row

            Case 3 'Configurazione assi condivisi
                If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current Is Nothing Then Exit Sub
                drv_row_corrente = DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row
        End Select

        Dim is_equispaced As Boolean = False
        If drv_row_corrente.Table.Columns.Contains("EquiSpaced") Then
            is_equispaced = CType(drv_row_corrente.Item("EquiSpaced"), Boolean)
        End If

        ' The flags are tested in order and the first one found decides. Count matters only for
        ' prefixes other than Var_, and like MinEdit and MaxEdit, only on non-equispaced axes.
        If Me.BpBar.GetItemIsInError(96) Then ' Factory name
            non_ci_sono_errori = False
        ElseIf Me.BpBar.GetItemIsInError(90) Then 'label
            non_ci_sono_errori = False
        ElseIf Me.BpBar.GetItemIsInError(20) Then 'scaling or formula
            non_ci_sono_errori = False
        ElseIf Me.BpBar.GetItemIsInError(33) Then 'format
            non_ci_sono_errori = False
        ElseIf Me.BpBar.GetItemIsInError(34) Then 'unit
            non_ci_sono_errori = False
        ElseIf Me.BpBar.GetItemIsInError(93) Then 'reference channel
            non_ci_sono_errori = False
        ElseIf Me.IndiceDaPrefisso > 0 And Not is_equispaced And Me.BpBar.GetItemIsInError(91) Then 'count
            non_ci_sono_errori = False
        ElseIf Not is_equispaced And Me.BpBar.GetItemIsInError(22) Then 'minedit
            non_ci_sono_errori = False
        ElseIf Not is_equispaced And Me.BpBar.GetItemIsInError(25) Then 'maxedit
            non_ci_sono_errori = False
        End If

        If non_ci_sono_errori <> old_prefixStatus Then
            old_prefixStatus = non_ci_sono_errori
            RaiseEvent BPPrefixStatusChanged(PrefissoCalibrations, non_ci_sono_errori)
        Else
        End If

    End Sub

    ''' <summary>
    ''' Var_ gives 0, and BreakPoint1_ to BreakPoint3_ give 1 to 3. Any other prefix also gives 0,
    ''' the Integer default.
    ''' </summary>
    Public Function IndiceDaPrefisso() As Integer
        Dim IndiceDaPrefisso_ref As Integer
        Select Case PrefissoCalibrations
            Case "Var_"
                IndiceDaPrefisso_ref = 0
            Case "BreakPoint1_"
                IndiceDaPrefisso_ref = 1
            Case "BreakPoint2_"
                IndiceDaPrefisso_ref = 2
            Case "BreakPoint3_"
                IndiceDaPrefisso_ref = 3
            Case Else
        End Select
        Return IndiceDaPrefisso_ref
    End Function


    ''' <summary>
    ''' Opens the page for the axis's scaling or formula and moves that navigator onto the row whose
    ''' ID text equals idora. Whether a formula is in use is read from the current row, not from
    ''' idora. With no matching ID the position stays where it was.
    ''' </summary>
    Private Sub Dafaiscalingoformula(ByVal idora As String)

        If Me.CurrentBPUsesFormula() = False Then
            frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageScalings")
            Dim x As Integer
            For x = 0 To GetScalingsControl().ScalingsNavigator.BindingSource.Count - 1
                Dim currentcmdsqlrow As DataRow = DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.List(x), DataRowView).Row
                If CStr(currentcmdsqlrow.Item("ID")) = idora Then
                    GetScalingsControl().ScalingsNavigator.BindingSource.Position = x
                    Exit For
                End If
            Next
        Else
            frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas")
            Dim x As Integer
            For x = 0 To GetFormulasControl().Formulas_Navigator.BindingSource.Count - 1
                Dim currentcmdsqlrow As DataRow = DirectCast(GetFormulasControl().Formulas_Navigator.BindingSource.List(x), DataRowView).Row
                If CStr(currentcmdsqlrow.Item("ID")) = idora Then
                    GetFormulasControl().Formulas_Navigator.BindingSource.Position = x
                    Exit For
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Sets item 33's error flag from FormatoCorretto on the stored Format text. It does not
    ''' refresh the prefix status, so the handler runs EsaminaStatoDelPrefisso right after it.
    ''' </summary>
    Public Sub VerificaCorrettezzaFormat()
        If FormatoCorretto(CStr(Me.GetBindingSource.Row(PrefissoCalibrations + "Format"))) = False Then
            Me.BpBar.SetItemIsInError(33, True)
            Exit Sub
        End If
        Me.BpBar.SetItemIsInError(33, False)

    End Sub

    ''' <summary>
    ''' An empty or blank ScalingID flags item 20. The flag is set before the prefix status is
    ''' recomputed, so the new value counts.
    ''' </summary>
    Public Sub VerificaCorrettezzaScalings()
        If IsNothing(Me.GetBindingSource) Then Exit Sub

        If CStr(Me.GetBindingSource.Row(PrefissoCalibrations + "ScalingID")).Trim = "" Then
            Me.BpBar.SetItemIsInError(20, True)
        Else
            Me.BpBar.SetItemIsInError(20, False)
        End If

        EsaminaStatoDelPrefisso()

        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
    End Sub

    Public Sub VerificaCorrettezzaFormulas()
        If CStr(Me.GetBindingSource.Row(PrefissoCalibrations + "FormulaID")).Trim <> "" Then
        End If

        ' Refreshes the prefix status and the reference channel's scaling comparison, which
        ' prefers FormulaID over ScalingID.
        EsaminaStatoDelPrefisso()

        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
    End Sub

    Public Sub VerificaCorrettezzaIncrements()
        If CStr(Me.GetBindingSource.Row(PrefissoCalibrations + "IncrementID")).Trim = "" Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' Selection hook that only refreshes item 94's comparison, and is skipped while the navigator
    ''' loads.
    ''' </summary>
    Private Sub ReferenceChanSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        If Carico_navigator_In_corso Then Exit Sub
        TrovaEEsaminaCoerenzaScalaturaDelReferenceChannel()
    End Sub

    ''' <summary>
    ''' Lets the user pick a validated shared axis with calibration type CurrentCalibrationTypeID. Row counts
    ''' follow the same rules as for the reference channel, with message 93 for duplicates. The row
    ''' is written and the arrays reloaded only for control types 1 and 2. Without SQL, the incoming
    ''' name is written back unchanged.
    ''' </summary>
    Public Sub CaricaAsseCondiviso(ByRef FactoryNameText As String)
        ' Returns at once while the navigator is loading.
        If Carico_navigator_In_corso Then Exit Sub

        Dim myRows() As DataRow
        Dim mystringatok As String = FactoryNameText

        Dim My_Color As Color
        Dim My_ErrState As Boolean
        If IsTheApplicationConnectedToAnSQLdatabase = True Then
            Dim mylist As New FrmListaStringhePlain
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, mylist, "frmListaStringhePlain", True)
            mylist.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SHAREDAXIS")
            mylist.My_MultiSelectFlag = False
            mylist.My_RecordsCount = 0
            mylist.My_Record = Nothing
            mylist.My_List = New DataTable
            mylist.My_List = DeviceDataSet.Tables("CalibrationSharedAxes").Copy
            ' Only validated shared axes with a factory name and the current calibration type are
            ' listed, sorted by name, from a copy of the CalibrationSharedAxes table.
            mylist.My_Rowfilter = "(FactoryName <> '') AND (Validated=true) AND (CalibrationTypeID='" & CurrentCalibrationTypeID & "')"
            mylist.My_ColumnNameToSort = "FactoryName"

            mylist.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {{"FactoryName", GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME")}}
            mylist.CaricaValori()
            Dim BakAllowEdit As Boolean = AllowEdit
            AllowEdit = True
            mylist.ShowDialog(frmDeviceEditor)
            AllowEdit = BakAllowEdit

            ' A cancelled dialog returns before the ByRef text is set, so the caller keeps the
            ' name it passed in.
            If mylist.My_Record IsNot Nothing Then
                mystringatok = mylist.My_Record(0).Item("FactoryName")
                mylist.Dispose()
            Else
                mylist.Dispose()
                mystringatok = ""
                Exit Sub
            End If

            ' The chosen name is checked again in the data set's own table with a non-empty
            ' Address and the same type filter, then reduced by RiduciRigheInBaseACase2.
            myRows = DeviceDataSet.Tables("CalibrationSharedAxes").Select("(FactoryName = '" & mystringatok.Replace("'", "''") & "') AND (Address <> '') AND (Validated=true) AND (CalibrationTypeID='" & CurrentCalibrationTypeID & "')")

            RiduciRigheInBaseACase2(myRows, "FactoryName", mystringatok, True)
            Dim numrowstrovate As Integer = myRows.Length

            If numrowstrovate = 0 Then
                mystringatok = ""
                Exit Sub
            ElseIf numrowstrovate = 1 Then

            ElseIf numrowstrovate > 1 Then
                Dim mystringtable() As String = {}
                ' Several shared axes with the same name show message 93 and end the pick without
                ' change.
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 93, mystringtable)

                mystringatok = ""
                Exit Sub
            End If

        End If

        FactoryNameText = mystringatok

        'Viene gestita l'aggiornamento della eventuale DEFINITION
        If StopBuildingForm = False Then
            Select Case Me.TipoControllo
                Case 1
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ' The row is written without marking the device changed. The panel's
                        ' editable array variables are then updated for this prefix before
                        ' ReloadArrayItemFromBP and BPCountChanged are raised, in that order.
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "FactoryName", FactoryNameText, False, My_Color, My_ErrState, False, False)
                        DeviceEditor_InstancePtr().AggiornaVariabiliModificabiliBpArray(Me, PrefissoCalibrations)
                        RaiseEvent ReloadArrayItemFromBP()
                        RaiseEvent BPCountChanged()
                    End If
                Case 2
                    If DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current IsNot Nothing Then
                        ChangeItemValueEx(DirectCast(DeviceEditor_InstancePtr().MyNavigator.BindingSource.Current, DataRowView).Row, PrefissoCalibrations & "FactoryName", FactoryNameText, False, My_Color, My_ErrState, False, False)
                        DeviceEditor_InstancePtr().AggiornaVariabiliModificabiliBpArray(Me, PrefissoCalibrations)
                        RaiseEvent ReloadArrayItemFromBP()
                        RaiseEvent BPCountChanged()
                    End If
            End Select
        End If
        ' Runs for every kind, including kinds 0 and 3, whose row is not written here.
        EsaminaStatoDelPrefisso()


    End Sub

    Private Sub FactoryNameBoxTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub txtb_lostfoc(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub Amax1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Switches the main tabs to the increments page and moves its navigator onto the row whose ID
    ''' text equals e; e itself is not changed.
    ''' </summary>
    Private Sub VaiAllIncrement(ByRef e As String)
        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageIncrements")
        Dim x As Integer
        For x = 0 To GetIncrementsControl().IncrementsNavigator.BindingSource.Count - 1
            Dim currentcmdsqlrow As DataRow = DirectCast(GetIncrementsControl().IncrementsNavigator.BindingSource.List(x), DataRowView).Row
            If CStr(currentcmdsqlrow.Item("ID")) = e Then
                GetIncrementsControl().IncrementsNavigator.BindingSource.Position = x
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks with message 66 and the increment text whether to clear, with No as the default button.
    ''' Yes gives True; No or any other answer gives False.
    ''' </summary>
    Public Function Clear_Increment_Code(ByVal IncrementsText As String) As Boolean
        Dim incremento_cancellato As Boolean = False

        Dim test As String
        test = IncrementsText
        Dim mystringtable() As String = {test}

        Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 66, mystringtable)
            Case MsgBoxResult.No
                incremento_cancellato = False
                Return incremento_cancellato
            Case MsgBoxResult.Yes
                incremento_cancellato = True
                Return incremento_cancellato
        End Select

        Return incremento_cancellato

    End Function

    ''' <summary>
    ''' True when the current row's FormulaID for this prefix is non-empty. It is False before the
    ''' navigator is ready, or when there is no binding source or current row. All four kinds look
    ''' at the same navigator.
    ''' </summary>
    Public Function CurrentBPUsesFormula() As Boolean


        If Me.Navigator_inizializzato = False Then

            Return False
        End If

        Dim xbindingsourceatualmenteattiva As BindingNavigator = Nothing

        Select Case Me.TipoControllo
            Case 0 'TypeBreakPointMain
                xbindingsourceatualmenteattiva = DeviceEditor_InstancePtr().MyNavigator
            Case 1 'TypeSaveParamOnFileBindingSource
                xbindingsourceatualmenteattiva = DeviceEditor_InstancePtr().MyNavigator
            Case 2 'VerifyBoarders
                xbindingsourceatualmenteattiva = DeviceEditor_InstancePtr().MyNavigator
            Case 3 'Configurazione assi condivisi
                xbindingsourceatualmenteattiva = DeviceEditor_InstancePtr().MyNavigator
        End Select

        If Not xbindingsourceatualmenteattiva Is Nothing Then
            If Not xbindingsourceatualmenteattiva.BindingSource Is Nothing Then
                If Not xbindingsourceatualmenteattiva.BindingSource.Current Is Nothing Then
                    Return CStr(DirectCast(xbindingsourceatualmenteattiva.BindingSource.Current, DataRowView).Row.Item(PrefissoCalibrations + "FormulaID")) <> ""
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Sets the same ChangeItem flag on items 21 (Min) and 26 (Max). It is False for axis-less
    ''' types, for ELF type 3, and when a formula is used; the last two are the cases where
    ''' VerificaMinimoMassimoBP copies MinEdit and MaxEdit into Min and Max. It is True otherwise.
    ''' </summary>
    Public Sub CheckMinMaxVisibility_BP(ByVal elfvartype As Byte, ByVal TipoSenzaAsse As Boolean)

        If TipoSenzaAsse Then

            Me.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Me.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Exit Sub

        End If

        If elfvartype = 3 Or Me.CurrentBPUsesFormula Then
            Me.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Me.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            Me.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Me.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' With SQL and no formula, takes the box's number through the scaling named by the prefisso
    ''' argument's ScalingID column, not PrefissoCalibrations. It converts the number with
    ''' Ingtobin_X and back with Bintoing_X, using the row's NByteSinglevalue and Signed. The
    ''' result, formatted by NUM_to_STRINGA_decimali_significativi, replaces the box text. Any
    ''' exception leaves the text as it was.
    ''' </summary>
    Public Sub AggiustaMinimoOMassioValoreBPPersonalizzatiScalati(ByVal controllo As System.Windows.Forms.TextBox, ByVal prefisso As String)
        If IsTheApplicationConnectedToAnSQLdatabase Then

            Dim bak_mybindingnavigator As BindingNavigator = Nothing

            Select Case Me.TipoControllo
                Case 0 'TypeBreakPointMain
                    bak_mybindingnavigator = DeviceEditor_InstancePtr().MyNavigator
                Case 1 'TypeSaveParamOnFileBindingSource
                    bak_mybindingnavigator = DeviceEditor_InstancePtr().MyNavigator
                Case 2 'VerifyBoarders
                    bak_mybindingnavigator = DeviceEditor_InstancePtr().MyNavigator
                Case 3 'Configurazione Assi Condivisi
                    bak_mybindingnavigator = DeviceEditor_InstancePtr().MyNavigator
            End Select

            If Not bak_mybindingnavigator Is Nothing Then
                If CurrentBPUsesFormula() = False Then
                    Try

                        Dim ConvertTo_myscaling_can_MIN As New ScaleConverter
                        GetScalingParameters(DirectCast(bak_mybindingnavigator.BindingSource.Current, DataRowView).Row, DeviceDataSet.Tables("CalibrationScalings"), prefisso + "ScalingID", ConvertTo_myscaling_can_MIN)
                        Dim Nbyte_MIN As Integer = CType(DirectCast(bak_mybindingnavigator.BindingSource.Current, DataRowView).Row("NByteSinglevalue"), Integer)
                        Dim Sign_MIN As Boolean = CType(DirectCast(bak_mybindingnavigator.BindingSource.Current, DataRowView).Row("Signed"), Boolean)
                        Dim overflow_MIN As Boolean
                        Dim ing_MIN_temp As ULong = ConvertTo_myscaling_can_MIN.Ingtobin_X(Val(controllo.Text), Nbyte_MIN, Sign_MIN, overflow_MIN)
                        Dim bin_MIN_temp As Double = ConvertTo_myscaling_can_MIN.Bintoing_X(ing_MIN_temp, Nbyte_MIN, Sign_MIN)
                        controllo.Text = NUM_to_STRINGA_decimali_significativi(bin_MIN_temp, 10, ".")
                    Catch
                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks the panel to refresh each time its visibility changes.
    ''' </summary>
    Private Sub Cambiafrom_dellupdating(ByVal sender As Object, ByVal e As System.EventArgs) Handles BpBar.VisibleChanged

        Me.BpBar.PropertyControlRefresh()

    End Sub

End Class
End Namespace
