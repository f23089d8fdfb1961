Imports ValnoTix
Imports ValnoTix.Types
Imports CalneZa

Namespace IxdeLio
Partial Class Values_Control
    Inherits System.Windows.Forms.UserControl

    Private checkSumTypes() As ECTCheckSumProvider.CheckSum.CheckSumType
    Private checkSumTypeCount As Integer
    Private isLoaded As Boolean = False

#Region "Public declaration"
    Public TypeNameList As New List(Of String)
    Public TypeIDList As New List(Of Integer)
    Public SubTypeNameList As New List(Of String)
    Public SubTypeIDList As New List(Of ECTCheckSumProvider.CheckSum.CheckSumTypeId)

#End Region

#Region "Methods"
    Public Sub New()
        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        VALUES_ALL.RowTemplate.Height = AltezzaRigaDgv

        AddHandler RICERCATO_Value.Control.PreviewKeyDown, AddressOf SearchText_PreviewKeyDown
        RICERCATO_Value.ToolTipText = SearchToolTipText
        InitSearchControl(Me)

        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, frmDeviceEditor.Name, True)

        Values_Navigator.Visible = True
        Values_Pulsante_validazione.Text = GetLangItem(frmDeviceEditor.Name, "CMD45", Nothing)
        Values_pulsante_eredita.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_INHERITS", Nothing)
        Values_Pulsante_Aggiungi.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        Values_Pulsante_CompleteWithDevice.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE", Nothing)
        Values_pulsante_Esporta.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_EXPORT", Nothing)
        Values_Pulsante_Elimina.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)

        SetDayOfTheWeekToComponent(Values_Navigator)

        TypeNameList.Clear()
        TypeIDList.Clear()

        Dim i As Integer

        For Each Riga As DataRow In CalibrationIdTable.DefaultView.ToTable.Rows
            TypeNameList.Add(Riga("L" & Trim(Str(SharedVars.extern_Selected_Language))))
            TypeIDList.Add(Riga("ID"))
        Next


        SubTypeNameList.Clear()
        SubTypeIDList.Clear()
        Dim checkSumProvider = New ECTCheckSumProvider.CheckSum
        checkSumTypeCount = checkSumProvider.GetCheckSumTypes(checkSumTypes)
        If (checkSumTypeCount > 0) Then
            For i = 0 To checkSumTypeCount - 1
                SubTypeNameList.Add(checkSumTypes(i).Name)
                SubTypeIDList.Add(checkSumTypes(i).Type)
            Next
        End If

        '**** variabli
        ValuesBar.Init(GetLangItem("frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND", Nothing), 1, PropertyControlFontSize)

        Dim tmpPropertyGroups = New Dictionary(Of Integer, propertyGroup)
        Dim tmpPropertyItems As Dictionary(Of Integer, propertyItem)
        '---------- tab generali--------
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)
        tmpPropertyItems.Add(0, New propertyItem("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_CH_FACTORYNAME", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ValuesBar.EnabledControlForeColor))
        tmpPropertyItems.Add(30, New propertyItem("Type", GetLangItem("frmDeviceEditor", "LABEL_C_TYPE", Nothing), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, Nothing, TypeNameList, True, True))
        tmpPropertyItems.Add(31, New propertyItem("SubType", GetLangItem("frmDeviceEditor", "LABEL_C_SUBTYPE", Nothing), PROPERTYCONTROL_ITEMTYPE.COMBOBOX, Nothing, Nothing, SubTypeNameList, True, True))
        tmpPropertyItems.Add(1, New propertyItem("Address", GetLangItem("frmDeviceEditor", "LABEL_CH_ADDRESS", Nothing), PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, Nothing, Nothing, False, ModalitaAvanzata, ValuesBar.EnabledControlForeColor))
        Dim nBitMin As Double = 0
        Dim nBitMax As Double = 7
        tmpPropertyItems.Add(3, New propertyItem("OffsetByte", GetLangItem("frmDeviceEditor", "LABEL_C_OFFSETBYTE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ValuesBar.EnabledControlForeColor, , , 0, &H7FFFFFFF))
        tmpPropertyItems.Add(4, New propertyItem("OffsetBit", GetLangItem("frmDeviceEditor", "LABEL_C_OFFSETBIT", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ValuesBar.EnabledControlForeColor, , , 0, &H7FFFFFFF))
        Dim nByteMin As Double = 0
        Dim nByteMax As Double = 32767
        tmpPropertyItems.Add(5, New propertyItem("NByte", GetLangItem("frmDeviceEditor", "LABEL_C_NBYTE", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ValuesBar.EnabledControlForeColor, , , nByteMin, nByteMax))
        tmpPropertyItems.Add(6, New propertyItem("NBit", GetLangItem("frmDeviceEditor", "LABEL_C_NBIT", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True, ValuesBar.EnabledControlForeColor, , , nBitMin, nBitMax))

        tmpPropertyItems.Add(7, New propertyItem("UseMaxSize", GetLangItem("frmDeviceEditor", "LABEL_X_USEMAXSIZE", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, False, ModalitaAvanzata))
        tmpPropertyItems.Add(8, New propertyItem("Signed", GetLangItem("frmDeviceEditor", "LABEL_CH_SIGNED", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, Not ModalitaAvanzata, True))
        tmpPropertyItems.Add(9, New propertyItem("Float", GetLangItem("frmDeviceEditor", "LABEL_CH_FLOAT", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, False, ModalitaAvanzata))

        tmpPropertyGroups.Add(0, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP", Nothing), tmpPropertyItems, True, True))

        '-------- tab nomi
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)

        tmpPropertyItems.Add(15, New propertyItem("VarNameL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))
        tmpPropertyItems.Add(16, New propertyItem("DescL" & Trim(Str(SharedVars.extern_Selected_Language)), GetLangItem("frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))
        '-----------ASAP3 tab 
        tmpPropertyItems.Add(17, New propertyItem("ASAPName", GetLangItem("frmDeviceEditor", "LABEL_CH_ASAP3", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, "", Nothing, Asap3Abilitato, Asap3Abilitato, Nothing, Nothing))
        tmpPropertyItems.Add(18, New propertyItem("ASAP3UsesELFAddress", GetLangItem("frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, Asap3Abilitato, Asap3Abilitato))
        tmpPropertyGroups.Add(1, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP", Nothing), tmpPropertyItems, True, True))

        '-------------- tab ui
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)

        tmpPropertyItems.Add(33, New propertyItem("Var_Format", GetLangItem("frmDeviceEditor", "TXT24", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))
        tmpPropertyItems.Add(34, New propertyItem("Var_Unit", GetLangItem("frmDeviceEditor", "TXT25", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))


        tmpPropertyGroups.Add(3, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP", Nothing), tmpPropertyItems, True, True))


        '-------------- tab Engineering
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)

        Dim ScalingName As String = ""
        Dim customScalingOrFormula As New EditSelectScalingAndFormulaRowControl()
        customScalingOrFormula.Name = "Var_ScalingID"
        customScalingOrFormula.ScalingFormula_Name.Font = New Font(customScalingOrFormula.ScalingFormula_Name.Font.FontFamily, customScalingOrFormula.ScalingFormula_Name.Font.Size * ValuesBar.FontScale)
        customScalingOrFormula.ScalingFormula_Name.Text = ScalingName
        ToolTip1.SetToolTip(customScalingOrFormula.EditScalingOrFormula, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA", Nothing))
        ToolTip1.SetToolTip(customScalingOrFormula.SelectScaling, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST", Nothing))
        ToolTip1.SetToolTip(customScalingOrFormula.SelectFormula, GetLangItem("frmDeviceEditor", "BUTTON_COMMON_FORMULA_LIST", Nothing))

        tmpPropertyItems.Add(20, New propertyItem("Var_ScalingOrFormulaID", GetLangItem("frmDeviceEditor", "LABEL_CH_SCALINGID", Nothing), PROPERTYCONTROL_ITEMTYPE.CUSTOM, customScalingOrFormula, Nothing, Nothing, True, True))

        tmpPropertyItems.Add(21, New propertyItem("Var_Min", GetLangItem("frmDeviceEditor", "LABEL_CH_MINVAL", Nothing), PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, Nothing, Nothing, False, True, ValuesBar.EnabledControlForeColor))
        tmpPropertyItems.Add(22, New propertyItem("Var_MinEdit", GetLangItem("frmDeviceEditor", "LABEL_CH_MINCUST", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))
        tmpPropertyItems.Add(25, New propertyItem("Var_MaxEdit", GetLangItem("frmDeviceEditor", "LABEL_CH_MAXCUST", Nothing), PROPERTYCONTROL_ITEMTYPE.TEXT, Nothing, Nothing, Nothing, True, True))
        tmpPropertyItems.Add(26, New propertyItem("Var_Max", GetLangItem("frmDeviceEditor", "LABEL_CH_MAXVAL", Nothing), PROPERTYCONTROL_ITEMTYPE.LABEL, Nothing, Nothing, Nothing, False, True, ValuesBar.EnabledControlForeColor))

        tmpPropertyGroups.Add(2, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP", Nothing), tmpPropertyItems, True, True))
        '------------------ tab eventi
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)


        tmpPropertyItems.Add(60, New propertyItem("Exportable", GetLangItem("frmDeviceEditor", "LABEL_C_EXPORTTOASAP2", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, True, ModalitaAvanzata And EnableAsap2))
        tmpPropertyItems.Add(61, New propertyItem("Open", GetLangItem("frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing), PROPERTYCONTROL_ITEMTYPE.TRUEFALSECHECKBOX, Nothing, Nothing, Nothing, True, True, , , , , , GetLangItem("ToolTip", "OPENVARIABLE", Nothing)))


        tmpPropertyGroups.Add(6, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP", Nothing), tmpPropertyItems, True, True))
        '----------------------tab note
        tmpPropertyItems = New Dictionary(Of Integer, propertyItem)

        Dim tmpMultilineTextBox = New MultiLineTextBox(PropertyControlFontSize)
        tmpMultilineTextBox.Name = "Notes"
        tmpMultilineTextBox.Font = New Font(tmpMultilineTextBox.Font.FontFamily, tmpMultilineTextBox.Font.Size * ValuesBar.FontScale)
        tmpPropertyItems.Add(70, New propertyItem("Notes", GetLangItem("frmDeviceEditor", "LABEL_C_NOTES", Nothing),
                    PROPERTYCONTROL_ITEMTYPE.CUSTOM, tmpMultilineTextBox, Nothing, Nothing, True, True, Nothing, Nothing, tmpMultilineTextBox.Font.Size * 10))

        tmpPropertyGroups.Add(7, New propertyGroup(GetLangItem("frmDeviceEditor", "LABEL_CH_NOTESGROUP", Nothing), tmpPropertyItems, True, True))
        ValuesBar.AddGroups(tmpPropertyGroups)

        AddHandler ValuesBar.SomethingHasHappened, AddressOf PropertyControl1_PropertyChanged
    End Sub


#End Region

End Class
End Namespace
