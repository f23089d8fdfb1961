Imports CalneZa

Namespace IxdeLio
Partial Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

#Region "Variabili e dichiarazioni"

    Private PrimaryElfVariables As New ListaVariabiliElfe
    Private FlatVariablesList As New ListaVariabiliElfe
    Private RowFlags() As Byte
    Private RowSelection() As Byte
    Private ErrorRowIndices() As Integer

#End Region

    Public Sub New()
        InitializeComponent()
        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf GridSupport.ArraySettings.SearchPreviewKeyDown
        RICERCATO.ToolTipText = GridSupport.ArraySettings.SearchToolTipText
        ReDim ErrorRowIndices(0)
        RicercatoIcon.ToolTipText = SettingsRoot.AppContext.GetLocalizedText(Me.Name, "SearchText", Nothing)
        Carico_lingua_form(Localization.LanguageCatalog.GetCurrentLanguageNameID, AppState.ProjectContext.Licence, Me, "frmELFSymbolsCheck", True)
    End Sub

    Public Sub CaricaMulti()
        Dim strShowAllExistingItems As Boolean
        Dim strCompleteArrays As Boolean
        Dim strShowStaticVariables As Boolean
        Dim strShowStructuredVariablesAsArrays As Boolean
        Dim machine As New frmListaOggettiELF

        strCompleteArrays = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                            SettingsRoot.AppContext.AlterDevice, _
                                            SettingsRoot.AppContext.DeviceId, "ELFObjectList", "CompleteArrays", False)) = 1
        strShowAllExistingItems = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                    SettingsRoot.AppContext.AlterDevice, _
                                    SettingsRoot.AppContext.DeviceId, "ELFObjectList", "ShowAllExistingItems", False)) = 1
        strShowStaticVariables = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                            SettingsRoot.AppContext.AlterDevice, _
                            SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StaticVariables", False)) = 1
        strShowStructuredVariablesAsArrays = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                        SettingsRoot.AppContext.AlterDevice, _
                                        SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StructuredVariables", False)) = 1

        If CheckDev() = False Then
            strShowStructuredVariablesAsArrays = False
        End If

        Carico_lingua_form(Localization.LanguageCatalog.GetCurrentLanguageNameID, AppState.ProjectContext.Licence, machine, "frmListaOggettiELF", True)
        machine.Text = SettingsRoot.AppContext.GetLocalizedText("frmDeviceEditor", "LISTTITLE_SYMBOLS_COLLECTION", Nothing)
        machine.My_ShowAllExistingItems = strShowAllExistingItems
        machine.My_CompleteArrays = strCompleteArrays
        machine.My_ShowStaticVariables = strShowStaticVariables
        machine.My_ShowStructuredVariablesAsArrays = strShowStructuredVariablesAsArrays

        machine.My_MultiSelectFlag = True
        machine.My_RecordsCount = 0
        machine.My_Record = Nothing
        If machine.My_Dataset.Tables.Count = 0 Then machine.My_Dataset.Tables.Add("Tabella0")
        machine.My_Rowfilter = ""

        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("_isUsed", 1, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Index", 4, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Livello", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Static", 1, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Module", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Function", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Name", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Address", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("Size", 4, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("NByteSingleValue", 4, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("ELFVarType", 2, 0))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("First", 1, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("FullName", 10, Nothing))
        machine.My_Dataset.Tables(0).Columns.Add(AggiungiCampo("StructuredVariables", 1, Nothing))

        machine.My_ColumnNameToSort = "Address"
        ReDim machine.My_ElfColumnsToShow(8, 1)
        machine.My_ElfColumnsToShow(0, 0) = "_isUsed"
        machine.My_ElfColumnsToShow(0, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT112", Nothing)
        machine.My_ElfColumnsToShow(1, 0) = "Livello"
        machine.My_ElfColumnsToShow(1, 1) = "-"
        machine.My_ElfColumnsToShow(2, 0) = "Static"
        machine.My_ElfColumnsToShow(2, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT107", Nothing)
        machine.My_ElfColumnsToShow(3, 0) = "Module"
        machine.My_ElfColumnsToShow(3, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT110", Nothing)
        machine.My_ElfColumnsToShow(4, 0) = "Function"
        machine.My_ElfColumnsToShow(4, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT111", Nothing)
        machine.My_ElfColumnsToShow(5, 0) = "Name"
        machine.My_ElfColumnsToShow(5, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT100", Nothing)
        machine.My_ElfColumnsToShow(6, 0) = "Address"
        machine.My_ElfColumnsToShow(6, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT101", Nothing)
        machine.My_ElfColumnsToShow(7, 0) = "Size"
        machine.My_ElfColumnsToShow(7, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT102", Nothing)
        machine.My_ElfColumnsToShow(8, 0) = "StructuredVariables"
        machine.My_ElfColumnsToShow(8, 1) = SettingsRoot.AppContext.GetLocalizedText("frmELFSymbolsCheck", "TXT113", Nothing)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        machine.CaricaValoriElfici()
        machine.SetAllValues()
        machine.SetShowAllExistingItems()
        machine.SetStaticVariables()
        machine.SetStructuredVariablesAsArrays()
        System.Windows.Forms.Cursor.Current = Cursors.Default

        Dim thLockcurrentsymbolsloading As Boolean = FormLocalizer.FormState.FrmLockCurrentSymbolsLoading
        FormLocalizer.FormState.FrmLockCurrentSymbolsLoading = True
        Me.Visible = False
        machine.ShowDialog(SettingsRoot.AppContext.MainWindow)
        Me.Visible = True
        FormLocalizer.FormState.FrmLockCurrentSymbolsLoading = thLockcurrentsymbolsloading

        SettingsRoot.AppContext.SharedData.Salva_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                             SettingsRoot.AppContext.AlterDevice, _
                                             SettingsRoot.AppContext.DeviceId, "ELFObjectList", "ShowAllExistingItems", _
                                             CStr(CalneZa.BoolToInt01(machine.My_ShowAllExistingItems)), False, False)
        SettingsRoot.AppContext.SharedData.Salva_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                              SettingsRoot.AppContext.AlterDevice, _
                                              SettingsRoot.AppContext.DeviceId, "ELFObjectList", "CompleteArrays", _
                                              CStr(CalneZa.BoolToInt01(machine.My_CompleteArrays)), False, False)
        SettingsRoot.AppContext.SharedData.Salva_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                              SettingsRoot.AppContext.AlterDevice, _
                                              SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StaticVariables", _
                                              CStr(CalneZa.BoolToInt01(machine.My_ShowStaticVariables)), False, False)
        SettingsRoot.AppContext.SharedData.Salva_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                              SettingsRoot.AppContext.AlterDevice, _
                                              SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StructuredVariables", _
                                              CStr(CalneZa.BoolToInt01(machine.My_ShowStructuredVariablesAsArrays)), False, False)

        strCompleteArrays = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                    SettingsRoot.AppContext.AlterDevice, _
                                    SettingsRoot.AppContext.DeviceId, "ELFObjectList", "CompleteArrays", False)) = 1
        strShowAllExistingItems = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                            SettingsRoot.AppContext.AlterDevice, _
                            SettingsRoot.AppContext.DeviceId, "ELFObjectList", "ShowAllExistingItems", False)) = 1
        strShowStaticVariables = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                            SettingsRoot.AppContext.AlterDevice, _
                            SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StaticVariables", False)) = 1
        strShowStructuredVariablesAsArrays = Val(SettingsRoot.AppContext.SharedData.Carica_Settaggi(SettingsRoot.AppContext.RemoteDevice, _
                                        SettingsRoot.AppContext.AlterDevice, _
                                        SettingsRoot.AppContext.DeviceId, "ELFObjectList", "StructuredVariables", False)) = 1

        If Not machine.My_Record Is Nothing Then
            LogSupport.MessageHelper.writelog("aggiunta N - inizio", True)

            Dim reccount As Integer
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            CurrentTableGrid.Enabled = False
            CurrentTableGrid.Visible = False

            For reccount = machine.My_RecordsCount - 1 To 0 Step -1

                Dim NewSize As Int32 = machine.My_Record(reccount).Item("Size")
                Dim CompleteFullName As String = machine.My_Record(reccount).Item("FullName")

                Dim typeinfo As Integer
                If AppState.ProjectContext.CurrentTable.TableName = "Channels" Then
                    If CInt(machine.My_Record(reccount).Item("Size")) <> CInt(machine.My_Record(reccount).Item("NByteSingleValue")) And CInt(machine.My_Record(reccount).Item("NByteSingleValue")) = 1 Then
                        typeinfo = 1024
                    Else
                        Select Case CByte(machine.My_Record(reccount).Item("ELFVarType"))
                            Case 1
                                typeinfo = 0
                            Case 2
                                typeinfo = 256
                            Case 3
                                typeinfo = 0
                            Case Else
                                typeinfo = 0
                        End Select
                    End If
                Else
                    Select Case AppState.ProjectContext.CurrentTable.TableName
                        Case "CalibrationValues"
                            typeinfo = 1 ' Valore calibrabile 1 byte
                        Case "CalibrationSharedAxes"
                            If NewSize = 2 Then typeinfo = 61 Else typeinfo = 60
                        Case "CalibrationCurves"
                            If NewSize = 2 Then typeinfo = 4 Else typeinfo = 2
                        Case "CalibrationMaps"
                            If NewSize = 2 Then typeinfo = 5 Else typeinfo = 3
                        Case "CalibrationCuboids"
                            typeinfo = AppState.ProjectContext.CustomTypeInfo
                        Case Else
                            typeinfo = AppState.ProjectContext.CustomTypeInfo 'tipo custom
                    End Select
                End If

                Dim structuredvariables As Boolean = CStr(machine.My_Record(reccount).Item("FullName")).Trim().EndsWith("]")

                Dim UseNewelementSize As Boolean
                Dim UsedSize As Integer = NewSize

                If structuredvariables Then
                    Dim ParentIndex As Integer = -1
                    Dim ParentName As String = ""
                    Dim ChildInfo As New ElfClass.ELFChildType
                    ChildInfo.NewName = ""
                    Dim ExpandChildren As Boolean = True
                    Dim NavigationMode As Integer = 2
                    Select Case AppState.ProjectContext.CurrentTable.TableName
                        Case "Channels"
                            NavigationMode = 8
                            ExpandChildren = False
                        Case "CalibrationValues"
                            NavigationMode = 4
                            ExpandChildren = False
                    End Select
                    SettingsRoot.AppContext.ElfNavigator.Naviga2(CompleteFullName, ExpandChildren, NavigationMode, ParentIndex, ParentName, ChildInfo)
                    If ChildInfo.NewName <> "" Then UsedSize = CInt(ChildInfo.Originale.DaDll.byteSize * ChildInfo.ArrayElementsCount)
                End If

                If structuredvariables And Not strCompleteArrays Then
                    'modifica la dimensione dell'array da (tot dimensione Array = nElementi * Size) a
                    'size
                    Select Case AppState.ProjectContext.CurrentTable.TableName
                        Case "CalibrationValues", "Channels"
                            UseNewelementSize = False
                        Case "CalibrationSharedAxes", "CalibrationCurves", _
                            "CalibrationMaps", "CalibrationCuboids", _
                            "CalibrationTypes"
                            NewSize = UsedSize
                            UseNewelementSize = True
                        Case Else
                            UseNewelementSize = False
                    End Select
                Else
                    UseNewelementSize = False
                End If

                CurrentRowIndex = ElfIntegration.ELFIntegrationTools.AddElfElementToTable(AppState.ProjectContext.CurrentTable, _
                                          machine.My_Record(reccount).Item("FullName"), _
                                          machine.My_Record(reccount).Item("Address"), _
                                          machine.My_Record(reccount).Item("FullName"), _
                                          machine.My_Record(reccount).Item("FullName"), _
                                          "", _
                                          CInt(machine.My_Record(reccount).Item("NByteSingleValue")), _
                                          NewSize, _
                                          "", _
                                          "", _
                                          typeinfo, _
                                          0, _
                                          machine.My_Record(reccount).Item("FullName"), _
                                          0, _
                                          1, _
                                          False, _
                                          CByte(machine.My_Record(reccount).Item("ELFVarType")), True, "", structuredvariables, UseNewelementSize, False, False)
            Next

            AppState.ProjectContext.CurrentTable.AcceptChanges()
            GridSupport.ArraySettings.RefreshArrayView(True)

            ReDim RowFlags(AppState.ProjectContext.CurrentTable.Rows.Count - 1)
            ReDim RowSelection(AppState.ProjectContext.CurrentTable.Rows.Count - 1)

            CurrentTableGrid.Enabled = True
            CurrentTableGrid.Visible = True

            CorreggiRappresentazioneVerticalScrollBarDataGridView(CurrentTableGrid)
            AggiornaColoriRighe()

            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
            System.Windows.Forms.Cursor.Current = Cursors.Default

            Dim rettcount As Integer
            ModificaInterfacciaInBaseAPresenzaErrori(rettcount)

            machine.Dispose()

            AggiornaUIDaDatabase(False)

            LogSupport.MessageHelper.writelog("aggiunta N - fine", False)
        Else
            machine.Dispose()

        End If


    End Sub

End Class
End Namespace
