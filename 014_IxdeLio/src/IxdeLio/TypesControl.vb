' Runs the user control that edits calibration-type descriptors, the rows of the CalibrationTypes
' table in DeviceDataSet. The TypesNavigator binding source decides which row counts as current
' for each handler. Field handlers usually stop early unless UserEnabled and GestioneEventiAttiva
' are set; otherwise they validate the edit through frmS.ValidaCampoScalatura, then refresh the
' record view and re-run ValidateNumericRangeControls and ValidateCustomControls. The three
' selector fields (address text, size combo and value spinner) are checked against the other rows
' of the same Category: red marks invalid input, and orange marks a clash with, or a difference
' from, those rows. Other commands rename a type in every table with a CalibrationTypeID column,
' pick the factory variable from the loaded ELF symbol list, export to a descriptor or CSV file,
' and list ELF variables that overlap the descriptor's address range but are not referenced.
Imports DorroLioAC.objects
Imports DorroLioAC.resources
Imports CalneZa
Imports ECTSCLibrary2
Imports System.Data.OleDb
Imports System.IO
Imports System.IO.File
Imports System.Windows.Forms.NumericUpDown
Imports System.Windows.Forms.ComboBox

Namespace IxdeLio
Public Class TypesControl
    ''' <summary>
    ''' Set only in the VisibleChanged handler. It is white when both the professional and the
    ''' advanced visibility flags are on, and SystemColors.Control otherwise; other code reads it to
    ''' paint the variable-name field.
    ''' </summary>
    Public BackGroundColorFor_TYPE_VARIABLE_NAME As Color

    ''' <summary>
    ''' Applies ImpostaControllo, then loads the language strings under the "frmDeviceEditor"
    ''' section so that captions match the hosting editor form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ImpostaControllo(Me)
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        TypesNavigator.Visible = True ' non cancellare
        ' Button captions are fetched one by one from the editor's language section, so they
        ' follow the selected language rather than the designer text.
        EsportaADES.Text = GetLangItem(frmDeviceEditor.Name, "CMD40", Nothing)
        ImportaDES.Text = GetLangItem(frmDeviceEditor.Name, "CMD42", Nothing)
        EsportaACSV.Text = GetLangItem(frmDeviceEditor.Name, "CMD49", Nothing)
        AggiungiNuovoDescrittore.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        EliminaDescrittore.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)
    End Sub

    ''' <summary>
    ''' Import and add-new share AddDescriptor; the Boolean picks the import path. Unlike the add
    ''' button, this handler does not disable the editor form around the call.
    ''' </summary>
    Private Sub ImportaDES_Click(sender As Object, e As EventArgs) Handles ImportaDES.Click
        AddDescriptor(True)
    End Sub

    Private Sub EliminaDescrittore_Click(sender As Object, e As EventArgs) Handles EliminaDescrittore.Click
        DeleteDescriptor()     'cancellazione record corrente
    End Sub


    Private Sub TYPE_CODE_TextChanged(sender As Object, e As EventArgs) Handles TYPE_CODE.TextChanged
        AggiornaHeader()
    End Sub


    ''' <summary>
    ''' Renames the current calibration type. It loops until the user cancels or supplies a name
    ''' that passes NomeErrato, differs from the old ID and is not already in use. It then rewrites
    ''' every CalibrationTypeID reference in the data set and marks the data as changed.
    ''' </summary>
    Private Sub BUTTON_CHANGEDESCRIPTORNAME_Click(sender As Object, e As EventArgs) Handles BUTTON_CHANGEDESCRIPTORNAME.Click

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' 1b. Rinominare tipo già esistente
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' cambia nome a descrittore e in tutti record dove working ID
        ' appare come TypeID

        Dim Annullato As Boolean
        Dim CalibrationTypeNewId As String
        Dim CalibrationTypeOldId As String = CurrentCalibrationTypeID

        ' Verifica che nome sia sintatticamente corretto
        ' Se id già esiste, non esce finche non inserito nome diverso o cancel

        Do
            ' Inner loop: it asks again while the name is malformed or equal to the old ID. Cancel
            ' leaves the sub before anything is modified.
            Do
                Dim Items(-1) As String
                CalibrationTypeNewId = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 4, Items, CalibrationTypeOldId, "", Annullato, False)

                If Annullato Then
                    Exit Sub
                End If

                ' VB's And evaluates both sides. Entering the unchanged old ID therefore re-opens
                ' the input box rather than exiting.
                If Not NomeErrato(CalibrationTypeNewId) And CalibrationTypeNewId <> CalibrationTypeOldId Then
                    Exit Do
                End If
            Loop

            ' The clash check ignores case, so renaming to "abc" is refused when "ABC" exists.
            ' When a clash is found, the outer loop asks for a name again.
            Dim TipoGiaEsistente As Boolean = False
            'verifica che nuovo ID non sia già in uso
            For Each tabellarow As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
                If CType(tabellarow("ID"), String).ToUpper = CalibrationTypeNewId.ToUpper Then
                    TipoGiaEsistente = True
                    Exit For
                End If
            Next
            If Not TipoGiaEsistente Then
                Exit Do
            End If
        Loop

        ' The control stays disabled while all tables are rewritten, so no handler can act on a
        ' half-renamed data set.
        Me.Enabled = False
        ' The row is taken from the list at the binding source's Position, the same row that
        ' supplied CurrentCalibrationTypeID.
        Dim datarow As DataRow = CType(GetTypesControl().TypesNavigator.BindingSource.List(GetTypesControl().TypesNavigator.BindingSource.Position), DataRowView).Row
        datarow("ID") = CalibrationTypeNewId

        'Aggiorna tutte altre tabelle
        For Each Table As DataTable In DeviceDataSet.Tables
            For Each COLUMN As DataColumn In Table.Columns
                If COLUMN.ColumnName = "CalibrationTypeID" Then
                    For indice As Integer = 0 To Table.Rows.Count - 1
                        ' Unlike the clash check above, this comparison is exact and
                        ' case-sensitive, so only cells that hold the old ID exactly are
                        ' rewritten.
                        If CType(Table.Rows(indice)(COLUMN), String) = CalibrationTypeOldId Then Table.Rows(indice)(COLUMN) = CalibrationTypeNewId
                    Next
                End If
            Next
        Next

        ' The changed flag and the working-index table are refreshed after the rewrite, so they
        ' see the new ID.
        SetChangedflag(True)
        Tabella_WorkingIndex_Aggiorna()
        ' CurrentCalibrationTypeID is cleared after the rename, before the header is refreshed.
        CurrentCalibrationTypeID = ""
        AggiornaHeader()
        Me.Enabled = True

    End Sub

    Private Sub AggiungiNuovoDescrittore_Click(sender As Object, e As EventArgs) Handles AggiungiNuovoDescrittore.Click
        ' The editor's previous Enabled state is saved and restored, so a form that was already
        ' disabled stays disabled after AddDescriptor returns.
        Dim w As Boolean = frmDeviceEditor.Enabled
        frmDeviceEditor.Enabled = False
        AddDescriptor(False)
        frmDeviceEditor.Enabled = w
    End Sub

    Private Sub TYPE_CATEGORY_TextChanged(sender As Object, e As EventArgs) Handles TYPE_CATEGORY.TextChanged
        ' The translation key is "LISTCATEGORY" plus the trimmed category text; for example, " 2 "
        ' looks up "LISTCATEGORY2".
        TYPE_CATEGORY_TRANSLATION.Text = GetLangItem("frmDeviceEditor", "LISTCATEGORY" & Trim(TYPE_CATEGORY.Text), Nothing)
    End Sub

    Private Sub Types_Navigator_Text_TextChanged(sender As Object, e As EventArgs) Handles Types_Navigator_Text.TextChanged
        ' Typing a 1-based record number moves the shared binding source and refreshes the header.
        If Not UserEnabled Then Exit Sub
        If GestioneEventiAttiva Then
            Try
                If TypesNavigator.BindingSource IsNot Nothing Then
                    ' For example, "3" moves to position 2. Non-numeric text makes CInt throw, and
                    ' the Catch only prints a debug line, so the position stays as it was.
                    GetTypesControl().TypesNavigator.BindingSource.Position = CInt(Types_Navigator_Text.Text) - 1
                    AggiornaHeader()
                End If
            Catch
                SuperDebugPrint("catch")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Return commits the value in the same way as leaving the field. It does so only while the
    ''' field is enabled and editable.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_KeyDown(sender As Object, e As KeyEventArgs) Handles TYPE_MAXSIZE.KeyDown
        If Not UserEnabled Then Exit Sub
        If GestioneEventiAttiva Then
            If e.KeyCode = Keys.Return Then
                If TYPE_MAXSIZE.Enabled And TYPE_MAXSIZE.ReadOnly = False Then
                    TYPE_MAXSIZE_ApplyChanges()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Commits the maximum size of the current descriptor. When validation succeeds, the header is
    ''' refreshed and, in the advanced view, the variable name is recomputed with the editor form
    ''' disabled. The record view and range checks are refreshed in every case.
    ''' </summary>
    Public Sub TYPE_MAXSIZE_ApplyChanges()
        Dim Datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim FlagForzatura As Boolean
        Dim aDummy As DateTime
        ' The fifth argument is False here, while the TextChanged handler passes True for the same
        ' field.
        If frmS.ValidaCampoScalatura(Datarow,
                                TYPE_MAXSIZE,
                                False, "",
                                False, False) Then
            frmDeviceEditor.Enabled = False
            AggiornaHeader()
            ' Only the advanced view recomputes the variable name, using the mode string from
            ' forza_date_frmimp_string.
            If VisibilitaVersioneAvanzata Then
                forza_date_frmimp(False, False, FlagForzatura)
                Dim ut As String = forza_date_frmimp_string(aDummy)

                AggiornaVariabileName(ut, False, False, "", False, True)
            End If
            frmDeviceEditor.Enabled = True
        End If
        ' The row is read again from the binding source after the calls above, so the display uses
        ' whichever row is current at this point.
        Datarow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Aggiorna_visualizzazione_singolo_record(Datarow)
        ValidateNumericRangeControls()
        ValidateCustomControls()
    End Sub

    ''' <summary>
    ''' Losing focus commits the typed size through the same path as the Return key.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_LostFocus(sender As Object, e As EventArgs) Handles TYPE_MAXSIZE.LostFocus
        If Not UserEnabled Then Exit Sub
        If GestioneEventiAttiva Then
            If TYPE_MAXSIZE.Enabled And TYPE_MAXSIZE.ReadOnly = False Then
                TYPE_MAXSIZE_ApplyChanges()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every keystroke. It validates with the fifth argument True and refreshes the view,
    ''' but it skips the header and variable-name updates that ApplyChanges performs.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_TextChanged(sender As Object, e As EventArgs) Handles TYPE_MAXSIZE.TextChanged
        If Not UserEnabled Then Exit Sub
        If GestioneEventiAttiva Then
            If TYPE_MAXSIZE.Enabled And TYPE_MAXSIZE.ReadOnly = False Then
                Dim Datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

                frmS.ValidaCampoScalatura(Datarow,
                                TYPE_MAXSIZE,
                                False, "",
                                True, False)

                Aggiorna_visualizzazione_singolo_record(Datarow)
                ValidateNumericRangeControls()
                ValidateCustomControls()
            End If
        End If
    End Sub

    ''' <summary>
    ''' An address edit only redraws the current record and re-runs both range checks; no validation
    ''' call is made here.
    ''' </summary>
    Private Sub TYPE_ADDRESS_TextChanged(sender As Object, e As EventArgs) Handles TYPE_ADDRESS.TextChanged

        If Not UserEnabled Then Exit Sub
        If GestioneEventiAttiva Then
            Dim row2 As DataRow
            row2 = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
            Aggiorna_visualizzazione_singolo_record(row2)
            ValidateNumericRangeControls()
            ValidateCustomControls()
        End If
    End Sub

    ''' <summary>
    ''' Each time the control becomes visible and enabled, it reapplies the version-dependent
    ''' visibility, colour and tooltips, then redraws the record at the current position.
    ''' </summary>
    Private Sub TypesControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If UserEnabled Then
            ' A disabled control skips the refresh completely, including the visibility and
            ' tooltip settings below.
            If Not Me.Enabled Then
                Exit Sub
            End If
            GetTypesControl().LabelMaxSize.Visible = VisibilitaVersioneAvanzata
            GetTypesControl().TYPE_MAXSIZE.Visible = VisibilitaVersioneAvanzata
            GetTypesControl().FactoryNameButton_Separator.Visible = GetTypesControl().FactoryNameButton.Visible
            ' Both flags must be on for the variable-name field to get a white background and its
            ' tooltip; otherwise the tooltip is cleared.
            If VisibilitaVersioneProfessionale And VisibilitaVersioneAvanzata Then
                BackGroundColorFor_TYPE_VARIABLE_NAME = Color.White
                ToolTip1.SetToolTip(TYPE_VARIABLENAME, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
            Else
                BackGroundColorFor_TYPE_VARIABLE_NAME = SystemColors.Control
                ToolTip1.SetToolTip(TYPE_VARIABLENAME, "")
            End If
            AggiornaTooltip()
            'carica prima riga dati
            If GetTypesControl().TypesNavigator.BindingSource IsNot Nothing Then
                If GetTypesControl().TypesNavigator.BindingSource.List.Count > 0 Then
                    ' The record is redrawn only when the list is non-empty and a position is
                    ' selected.
                    If GetTypesControl().TypesNavigator.BindingSource.Position >= 0 Then
                        ' A pending BlockReading state is cleared before the row is displayed.
                        If BlockReading Then SetBlockReading(False)
                        Dim datarow As DataRow = CType(GetTypesControl().TypesNavigator.BindingSource.List(GetTypesControl().TypesNavigator.BindingSource.Position), DataRowView).Row
                        Aggiorna_visualizzazione_singolo_record(datarow)
                        ValidateNumericRangeControls()
                        ValidateCustomControls()
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Exports the current descriptor. The file extension follows the row's Category; the user
    ''' confirms any overwrite; CreaExportCSV then writes the file for that category.
    ''' </summary>
    Private Sub EsportaACSV_Click(sender As Object, e As EventArgs) Handles EsportaACSV.Click
        Dim nomefile As String = ""
        Dim category As Integer = 1
        ' Without a Category column every descriptor is treated as category 1.
        If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("Category") Then
            Dim datarow As DataRow = CType(GetTypesControl().TypesNavigator.BindingSource.List(GetTypesControl().TypesNavigator.BindingSource.Position), DataRowView).Row
            category = CInt(datarow.Item("Category"))
        Else
            category = 1
        End If
        '''''''''''''''''''' calcola estensione file '''''''''
        Dim extention As String = ""
        ' Replace removes the dot, so category 1 gives "DES", 2 gives "LDS" and 3 gives "CDS".
        ' Other categories leave the extension empty.
        Select Case category
            Case 1
                extention = Microsoft.VisualBasic.Strings.Replace(".DES", ".", "")
            Case 2
                extention = Microsoft.VisualBasic.Strings.Replace(".LDS", ".", "")
            Case 3
                extention = Microsoft.VisualBasic.Strings.Replace(".CDS", ".", "")
        End Select
        '''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim Filtro As String = ""
        ' For category 2 the filter starts "File (*.LDS)|*.LDS|" and continues with the shared CSV
        ' filter from ECTConst.
        Filtro &= "File (*." & extention & ")|*." & extention
        Filtro &= "|"
        Filtro &= ECTConst.filtroCSV
        ' Cancelling the save dialog ends the export. If the chosen file exists, Yes overwrites
        ' it, Cancel aborts, and any other answer reopens the dialog.
        Do
            If SalvaFile(frmDeviceEditor, nomefile, Determina_titolo_filedialog(SharedVars, "SAVE_MIXEDDES_TITLE", "STANDARD_SAVE"), "", extention, Filtro, "", False) Then
                If File.Exists(nomefile) Then
                    Dim messaggio() As String = {vbCrLf & nomefile}
                    ' The message text is the chosen path on a new line, shown with message 25 of
                    ' the language tables.
                    Select Case Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 25, messaggio)
                        Case MsgBoxResult.Yes
                            Exit Do
                        Case MsgBoxResult.Cancel
                            Exit Sub
                        Case Else
                            Continue Do
                    End Select
                Else
                    Exit Do
                End If
            Else
                Exit Sub
            End If
        Loop
        '''''''''''''''''''''
        CreaExportCSV(nomefile, category)
    End Sub


    ''' <summary>
    ''' Lets the user pick the factory variable of the current descriptor from the compact ELF
    ''' variable list, loading the ELF first if needed. It returns True when a record was picked,
    ''' even if nothing changed, and False when the ELF load failed or the dialog was cancelled. The
    ''' dialog form is disposed on every return path.
    ''' </summary>
    Public Function CambiaVariabileInizio() As Boolean
        Dim StringaVariabile As String = ""
        Dim mFrm As New FrmListaStringhePlain
        EvneZa.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, mFrm, "frmListaStringhePlain", True)
        mFrm.InizializzaRicerca(GetLangItem("frmListaStringhePlain", "SearchText", Nothing))
        mFrm.Text = GetLangItem("frmDeviceEditor", "LISTTITLE_SYMBOL_ID", Nothing)

        Dim indirizzo As Integer
        Dim start As String = ""
        Dim Mode_String As String = ""
        Dim NomeStringaID As String = ""
        Dim indirizzoStringaID As Long
        Dim aDummy As DateTime

        ' The mode string is computed once and reused both for the ELF load and for the
        ' variable-name updates below.
        Mode_String = forza_date_frmimp_string(aDummy)

        ' The ID string's name, address and size come from the first ELFData row. Val turns
        ' non-numeric text into 0.
        NomeStringaID = StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
        indirizzoStringaID = CLng(Val(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress")))

        Dim lunghezza As Integer = CType(Val(StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize")), Integer)

        Dim datarow As DataRow = CType(GetTypesControl().TypesNavigator.BindingSource.List(GetTypesControl().TypesNavigator.BindingSource.Position), DataRowView).Row
        Dim vname As String = CType(datarow.Item("FactoryName"), String)

        ' An ELF that is not yet loaded is loaded here using the ID-string parameters read above,
        ' and the variable names are then refreshed with the same mode.
        If DeviceModule.ElfClassObject.ElfIsLoaded = False Then
            Dim Caricamento_OK As Boolean
            '''''''''' carica automaticamente elf
            Dim Messaggio As String = ""

            Caricamento_OK = DeviceModule.ElfClassObject.LoadElfForValidation(FlagRamFactory, Mode_String,
                       Get_signature_list_from_ObjXmlDoc(),
                       flagbranchcode(),
                       LoadElfForced(False), AssemblyVersion(DeviceDataSet),
                       NomeStringaID,
                       lunghezza,
                       Messaggio, indirizzoStringaID)

            ' On a failed load the dialog is discarded and the descriptor is left unchanged.
            If Caricamento_OK = False Then
                mFrm.Dispose()
                Return False
            End If
            AggiornaVariabileName(Mode_String)
        End If
        ' Single selection, with Cancel shown. My_Record starts as Nothing, so it stays Nothing
        ' when the user cancels.
        mFrm.My_CancelVisibility = True
        mFrm.My_MultiSelectFlag = False
        mFrm.My_RecordsCount = 0
        mFrm.My_Record = Nothing
        mFrm.My_List = New DataTable
        mFrm.My_Rowfilter = ""

        ''''''''''''''''' costruisci tabella
        mFrm.My_List.Columns.Add(AggiungiCampo("Index", 4, Nothing))
        mFrm.My_List.Columns.Add(AggiungiCampo("Name", 10, Nothing))
        mFrm.My_List.Columns.Add(AggiungiCampo("Address", 10, Nothing))
        ' tabella unica
        For index As Integer = 0 To DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta.Length - 1
            Dim datarow2 As DataRow = mFrm.My_List.NewRow
            datarow2("Index") = index
            datarow2("Name") = DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.Name
            ' The address column shows a "0x" prefix followed by FixedSizeAddressHex of the
            ' variable address.
            datarow2("Address") = "0x" & FixedSizeAddressHex(CULng(DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.Address), 4)
            mFrm.My_List.Rows.Add(datarow2)
        Next

        ' The dialog searches the Name column for the descriptor's current FactoryName, so the
        ' existing choice is found when it opens.
        mFrm.My_ElementToFindField = "Name"
        mFrm.My_ElementToFind = vname
        mFrm.My_ColumnNameToSort = "Name"
        'Prima colonna = colonna da ordinare.
        'Seconda colonna = colonna MOSTRATA
        mFrm.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
        mFrm.My_ColumnNamesToShowInTheVariableList(0, 0) = "Name"
        mFrm.My_ColumnNamesToShowInTheVariableList(0, 1) = NomeCampoTradotto("ELFVar", "Name")
        mFrm.My_ColumnNamesToShowInTheVariableList(1, 0) = "Address"
        mFrm.My_ColumnNamesToShowInTheVariableList(1, 1) = NomeCampoTradotto("ELFVar", "Address")

        mFrm.CaricaValori()
        Dim Flag_TrovatoFullMatch As Boolean
        ' FullStringMatch is forced to True while the dialog is open and then restored to its
        ' previous value.
        Flag_TrovatoFullMatch = Ftp_TelnetClass.FullStringMatch
        Ftp_TelnetClass.FullStringMatch = True
        mFrm.ShowDialog(frmDeviceEditor)
        Ftp_TelnetClass.FullStringMatch = Flag_TrovatoFullMatch
        If mFrm.My_Record IsNot Nothing Then

            Dim Indice_invariante As Integer
            ' The Index column maps the chosen row back to the same entry in the compact list.
            Indice_invariante = CType(mFrm.My_Record(0).Item("Index"), Integer)

            Dim Elemento As ElfClass.ELFChildType
            Elemento = New ElfClass.ELFChildType
            Elemento.NewName = ""

            ' Aggiorna tutto. 
            Dim AggiornaIstanze As Boolean = True
            Dim Mode As Integer = 4

            ' Naviga2 runs in mode 4 with instance updating enabled and fills Elemento. An empty
            ' NewName afterwards means nothing was chosen to apply.
            DeviceModule.ElfClassObject.Naviga2(DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(Indice_invariante).oggettobase.DaDll.Name, AggiornaIstanze, Mode, indirizzo, start, Elemento)
            If Elemento.NewName <> "" Then
                ' Conversazione necessaria per gestire nomi vecchi (non interni)

                Dim ultimo_indice_cambiato As Integer = ObtainLastChangedVariableElfIndexVariableAC()
                ' The name is normalised before comparing; for example, "t[1].SL[2]" becomes
                ' "t[1][2]". The row is rewritten only when the name or the address differs.
                If CType(datarow.Item("FactoryName"), String) <> Elemento.NewName.Replace("].SL[", "][") Or CType(datarow.Item("Address"), String) <> CStr(Elemento.Originale.DaDll.Address) Then

                    datarow.BeginEdit()
                    datarow.Item("FactoryName") = Elemento.NewName.Replace("].SL[", "][")
                    datarow.Item("Address") = Elemento.Originale.DaDll.Address
                    ' IsArray is derived from the new name: a name ending in "]" marks an array.
                    ' UseMaxSize is reset to False.
                    datarow.Item("IsArray") = CType(datarow.Item("FactoryName"), String).EndsWith("]")
                    datarow.Item("UseMaxSize") = False
                    datarow.EndEdit()
                    SetChangedflag(True)

                    AggiornaVariabileName(Mode_String, False, False, "", False, True)

                    ' The grid refresh uses the last changed index, read before this edit was
                    ' applied.
                    FillDescriptorGrid(ultimo_indice_cambiato)

                    ValidateNumericRangeControls()
                    ValidateCustomControls()
                End If

            End If
            ' True is returned whenever a record was picked, whether or not the row actually
            ' changed.
            mFrm.Dispose()
            Return True
        Else
            mFrm.Dispose()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Double-clicking opens the variable picker in the professional view only; its result is
    ''' ignored.
    ''' </summary>
    Private Sub TYPE_VARIABLENAME_DoubleClick(sender As Object, e As EventArgs) Handles TYPE_VARIABLENAME.DoubleClick
        If VisibilitaVersioneProfessionale Then
            CambiaVariabileInizio()
        End If
    End Sub

    ''' <summary>
    ''' Notes are validated and redrawn without a UserEnabled check and without the range checks the
    ''' other fields run.
    ''' </summary>
    Private Sub TYPE_NOTES_TextChanged(sender As Object, e As EventArgs) Handles TYPE_NOTES.TextChanged
        If GestioneEventiAttiva Then
            If TYPE_NOTES.Enabled Then
                Dim Datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                frmS.ValidaCampoScalatura(Datarow,
                                TYPE_NOTES,
                                False, "",
                                False, False)
                Aggiorna_visualizzazione_singolo_record(Datarow)

            End If
        End If
    End Sub
    ''' <summary>
    ''' The selector-address tooltip is shown only in the professional view; otherwise it is
    ''' cleared.
    ''' </summary>
    Public Sub AggiornaTooltip()
        If VisibilitaVersioneProfessionale Then
            ToolTip1.SetToolTip(TextSelectorAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE", Nothing))
        Else
            ToolTip1.SetToolTip(TextSelectorAddress, "")
        End If
    End Sub

    ''' <summary>
    ''' After an accepted address edit, offset, size and value are checked in that order. The
    ''' address decides whether size and value are enabled, and the size sets the value's range.
    ''' </summary>
    Private Sub TextSelectorOffset_TextChanged(sender As Object, e As EventArgs) Handles TextSelectorAddress.TextChanged
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        If GestioneEventiAttiva Then
            If TextSelectorAddress.Enabled Then
                Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                If frmS.ValidaCampoScalatura(datarow,
                                  TextSelectorAddress,
                                 False, "",
                                  False,
                                  False) Then
                    ' The offset check runs first because it enables or disables the size and
                    ' value controls that the next two checks rely on.
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A value edit re-checks offset and value only; the size is unaffected by the value.
    ''' </summary>
    Private Sub TextSelectorValue_ValueChanged(sender As Object, e As EventArgs) Handles TextSelectorValue.ValueChanged

        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        If GestioneEventiAttiva Then
            If TextSelectorValue.Enabled Then
                Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                If frmS.ValidaCampoScalatura(datarow,
                        TextSelectorValue,
                        False, "",
                        False,
                        False) Then
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks the selector size. An empty address clears and disables size and value. Otherwise a
    ''' missing size defaults to the first entry, and the value spinner's Maximum is limited to what
    ''' the size can hold.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        Dim correttezzaDati As Boolean
        correttezzaDati = True
        ' Concatenation with "" turns a Nothing text into an empty string before the test.
        If "" & TextSelectorAddress.Text & "" <> "" Then
            If TextSelectorSize.SelectedIndex = -1 Then
                ' Selecting index 0 by code does not save it, because the change handler stops
                ' while the control is not ready, so salvasize writes the default explicitly.
                TextSelectorSize.SelectedIndex = 0
                salvasize()
            End If
        Else
            ' Even with no address, the combo turns orange when another descriptor of the same
            ' category has a different selector size.
            If descrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() Then
                TextSelectorSize.BackColor = Color.Orange
            Else
                TextSelectorSize.BackColor = SystemColors.Window
            End If
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False
            Exit Sub
        End If
        Try
            Dim size As Integer = CInt(Val(TextSelectorSize.SelectedItem.ToString))
            Select Case size
                Case 1, 2, 4
                    ' For size 2 the limit is 2^16 = 65536: a value of 70000 is reset to 0 and the
                    ' Maximum becomes 65535.
                    If CType((TextSelectorValue.Value), Double) >= 2 ^ (size * 8) Then TextSelectorValue.Value = 0
                    TextSelectorValue.Maximum = 2 ^ (size * 8) - 1
                Case Else
                    correttezzaDati = False
                    ' Any size other than 1, 2 or 4 is marked invalid and the spinner is limited
                    ' to 255.
                    TextSelectorValue.Maximum = 255
            End Select


        Catch ex As Exception
            ' A missing selection makes SelectedItem.ToString throw, which is reported as an
            ' invalid size.
            correttezzaDati = False
        End Try
        If correttezzaDati = False Then
            TextSelectorSize.BackColor = Color.Red
        Else
            If descrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() Then
                TextSelectorSize.BackColor = Color.Orange
            Else
                TextSelectorSize.BackColor = SystemColors.Window
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when no descriptor in the current row's category has a non-empty
    ''' SelectorVariableOffset. It also returns True when events are inactive or the column does not
    ''' exist, which turns off the three comparison checks below.
    ''' </summary>
    Public Function tuttaLaCategoriaIsVuota() As Boolean
        If GestioneEventiAttiva Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                Dim category As Integer = CType(datarow("Category"), Integer)
                For Each temprow As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
                    If CType(temprow("Category"), Integer) = category And CType(temprow("SelectorVariableOffset"), String) <> "" Then
                        Return False
                    End If
                Next
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' True when some descriptor in the same category has a different SelectorVariableSize. The
    ''' current row matches itself, so only other rows can produce True.
    ''' </summary>
    Public Function descrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() As Boolean
        If GestioneEventiAttiva Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If tuttaLaCategoriaIsVuota() = False Then
                    Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim category As Integer = CType(datarow("Category"), Integer)
                    Dim Offset As String = CType(datarow("SelectorVariableOffset"), String)
                    Dim size As Integer = CType(datarow("SelectorVariableSize"), Integer)
                    For Each temprow As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(temprow("Category"), Integer) = category And (CType(temprow("SelectorVariableSize"), Integer) <> size) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same rule as the size check, applied to the offset text; the comparison is an exact,
    ''' case-sensitive string comparison.
    ''' </summary>
    Public Function descrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() As Boolean
        If GestioneEventiAttiva Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If tuttaLaCategoriaIsVuota() = False Then
                    Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim category As Integer = CType(datarow("Category"), Integer)
                    Dim Offset As String = CType(datarow("SelectorVariableOffset"), String)
                    For Each temprow As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(temprow("Category"), Integer) = category And (CType(temprow("SelectorVariableOffset"), String) <> Offset) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' True when another descriptor (matched by a different ID) in the same category uses the same
    ''' SelectorVariableValue, which would make the selector ambiguous.
    ''' </summary>
    Public Function descrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() As Boolean
        If GestioneEventiAttiva Then
            If DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If tuttaLaCategoriaIsVuota() = False Then
                    Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim ID As String = CType(datarow("ID"), String)
                    Dim category As Integer = CType(datarow("Category"), Integer)
                    Dim value As Integer = CType(datarow("SelectorVariableValue"), Integer)
                    For Each temprow As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(temprow("Category"), Integer) = category And CType(temprow("ID"), String) <> ID And (CType(temprow("SelectorVariableValue"), Integer) = value) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Checks the selector address. Empty text clears and disables size and value. Text rejected by
    ''' Lavora_con_stringa turns red and disables them. Accepted text is marked orange when it
    ''' differs from the category's other offsets, and size and value are enabled only in the
    ''' professional view.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        Dim valore As String
        valore = TextSelectorAddress.Text
        Dim noFlag As Boolean = False
        Dim AssolutoOFlag As Boolean = False
        Dim relScmostroFlag As Boolean = False
        Dim relcScmostrooFlag As Boolean = False
        AssolutoOFlag = False
        relScmostroFlag = True
        relcScmostrooFlag = True

        ' The neutral colour depends on the view: Window in the professional view and Control
        ' otherwise, matching a field the user cannot edit.
        If valore.Trim = "" Then
            If VisibilitaVersioneProfessionale Then
                If descrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                    TextSelectorAddress.BackColor = Color.Orange

                Else
                    TextSelectorAddress.BackColor = SystemColors.Window
                End If
            Else
                If descrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                    TextSelectorAddress.BackColor = Color.Orange
                Else
                    TextSelectorAddress.BackColor = SystemColors.Control
                End If
            End If
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False
            Exit Sub
        Else

            ' Lavora_con_stringa parses the address with the absolute flag off and both relative
            ' flags on.
            If Lavora_con_stringa( _
            valore, noFlag, AssolutoOFlag,
                   relScmostroFlag, relcScmostrooFlag,
                   False, "") = False Then

                TextSelectorAddress.BackColor = Color.Red
                TextSelectorSize.Enabled = False
                TextSelectorValue.Enabled = False

            Else
                If VisibilitaVersioneProfessionale Then
                    If descrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                        TextSelectorAddress.BackColor = Color.Orange
                    Else
                        TextSelectorAddress.BackColor = SystemColors.Window
                    End If
                Else
                    If descrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                        TextSelectorAddress.BackColor = Color.Orange
                    Else
                        TextSelectorAddress.BackColor = SystemColors.Control
                    End If
                End If
                ' Size and value become editable only in the professional view.
                TextSelectorSize.Enabled = VisibilitaVersioneProfessionale
                TextSelectorValue.Enabled = VisibilitaVersioneProfessionale

                Dim primacifra As String
                primacifra = TextSelectorAddress.Text.Trim

                If primacifra.StartsWith("*") Then
                    TextSelectorSize.Enabled = VisibilitaVersioneProfessionale
                Else
                    If IsHexChar(primacifra) Then
                        TextSelectorSize.Enabled = VisibilitaVersioneProfessionale
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the selector value against the selected size. An empty address clears and disables
    ''' both controls, an invalid size or out-of-range value turns red, and a value shared with
    ''' another descriptor of the category turns orange.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        Dim size As Integer
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        If TextSelectorAddress.Text.Trim = "" Then
            If descrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() Then
                TextSelectorValue.BackColor = Color.Orange
            Else
                TextSelectorValue.BackColor = SystemColors.Window
            End If
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False
            Exit Sub
        End If
        Dim sizeOK As Boolean = True
        Try
            ' Only sizes 1, 2 and 4 are accepted. A missing selection throws and counts as an
            ' invalid size.
            size = CInt(Val(TextSelectorSize.SelectedItem.ToString))
            Select Case size
                Case 1, 2, 4
                Case Else
                    sizeOK = False
            End Select

        Catch ex As Exception
            sizeOK = False
        End Try
        If sizeOK = False Then
            TextSelectorValue.BackColor = Color.Red
        Else
            Dim value As UInteger
            Dim valueOK As Boolean
            Try

                ' Val returns 0 for non-numeric text, which then passes. A negative number makes
                ' CUInt throw, and the value is marked red. For size 1, 255 passes and 256 fails.
                value = CUInt(Val(TextSelectorValue.Text))
                If value >= 0 And value < 2 ^ (8 * size) Then valueOK = True Else valueOK = False

            Catch ex As Exception
                valueOK = False

            End Try

            If valueOK = False Then
                TextSelectorValue.BackColor = Color.Red
            Else

                If descrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() Then
                    TextSelectorValue.BackColor = Color.Orange
                Else
                    TextSelectorValue.BackColor = SystemColors.Window
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the selected size into the current row, passing the combo's Tag as the second
    ''' argument. It is used when the size check picks the default entry by code.
    ''' </summary>
    Public Sub salvasize()
        Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        AggiornaTabella_CalibrationTypes(datarow,
                                      CStr(TextSelectorSize.Tag),
                                       TextSelectorSize.SelectedItem.ToString,
                                       False, False)
    End Sub
    ''' <summary>
    ''' Saves a size picked by the user; both checks are repeated only if the table update reports
    ''' success.
    ''' </summary>
    Private Sub TextSelectorSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TextSelectorSize.SelectedIndexChanged
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        If GestioneEventiAttiva Then
            If TextSelectorSize.Enabled Then 'questa verifica non va in SubAggiornaHeaderBidirectionalEvent
                Dim datarow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                ' SelectedItem is Nothing after the checks set SelectedIndex to -1, and that case
                ' is skipped here.
                If TextSelectorSize.SelectedItem IsNot Nothing Then
                    'può essere chiamato anche mentre non è pronto (vedi sopra menu Category della lista delle categorie)
                    If AggiornaTabella_CalibrationTypes(datarow,
                                       CStr(TextSelectorSize.Tag),
                                       TextSelectorSize.SelectedItem.ToString,
                                       False, False) Then
                        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
                        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Computes the calibration size of the current descriptor, writes it into the max-size field
    ''' and commits it as if the user had entered it.
    ''' </summary>
    Private Sub CalibrationSizeCalculator_Click(sender As Object, e As EventArgs) Handles CalibrationSizeCalculator.Click
        If UserEnabled = False Then Exit Sub
        If SupressAggiornaHeaderBidirectionalEvent Then Exit Sub
        Dim datarow As DataRow
        Dim calibrationsize As Long
        If GestioneEventiAttiva Then
            datarow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
            If CalcolaSize(datarow, calibrationsize) Then
                Dim mess As String = calibrationsize.ToString
                ' The hex form is kept when the field already starts with "0x"; otherwise the size
                ' is written in decimal.
                If GetTypesControl().TYPE_MAXSIZE.Text.StartsWith("0x") Then mess = "0x" & HEX_From_Dec(CULng(calibrationsize))
                TYPE_MAXSIZE.Text = mess
                TYPE_MAXSIZE_ApplyChanges()
            End If
        End If
    End Sub

    Private Sub DescriptorValidationStatusGroup_Enter(sender As Object, e As EventArgs) Handles DescriptorValidationStatusGroup.Enter

    End Sub
    ''' <summary>
    ''' Lists the non-static ELF variables that overlap the descriptor's address range and are
    ''' absent from the referenced-variable list, in a message box the user can copy from.
    ''' </summary>
    Private Sub UnreferencedVariablesList_Click(sender As Object, e As EventArgs) Handles UnreferencedVariablesList.Click
        Dim datarow As DataRow = CType(GetTypesControl().TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim Offset As String = CType(datarow("Address"), String)
        Dim val1 As Long
        Dim val2 As Long
        Dim nonReferenziate As List(Of String)
        Dim referenziate As List(Of String)
        ' The range is inclusive: an address of 256 with a size of 16 gives 256 to 271.
        val1 = CLng(ValTollerante_EsaDecSeparatori(Offset, False))
        val2 = val1 + CLng(ValTollerante_EsaDecSeparatori(CType(datarow("Size"), String), False)) - 1
        nonReferenziate = New List(Of String)
        referenziate = New List(Of String)
        CaricaVariabiliReferenziate(referenziate, True)
        For index As Integer = 0 To UBound(DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta)
            ' Variables whose flagStatic is set are skipped.
            If Not Int01ToBool(CInt(DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.flagStatic)) Then
                Dim inizioVariabile As UInteger = DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.Address
                Dim fineVariabile As UInteger = 0
                Dim ultimoByte As Long = CLng(inizioVariabile + DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.byteSize) - 1
                ' A zero byte size makes the last byte fall one below the start, so the end is
                ' clamped to the start address.
                If ultimoByte < inizioVariabile Then
                    fineVariabile = inizioVariabile
                Else
                    fineVariabile = CUInt(ultimoByte)
                End If
                ' In VB And binds tighter than Or, so a variable is listed when its first byte or
                ' its last byte lies inside the range. A variable that starts before the range and
                ' ends after it is listed too.
                If inizioVariabile >= val1 And inizioVariabile <= val2 Or fineVariabile >= val1 And fineVariabile <= val2 Or inizioVariabile < val1 And fineVariabile > val2 Then
                    Dim nome As String = NomeBaseVariabile(DeviceModule.ElfClassObject.ListaVariabiliElfOriginaleCompatta(index).oggettobase.DaDll.Name)
                    ' Names are reduced by NomeBaseVariabile before the lookup, so they are
                    ' compared with the referenced list by base name.
                    If Not referenziate.Contains(nome) Then nonReferenziate.Add(nome)
                End If
            End If
        Next
        ' The names are joined one per line. No overlap gives an empty message.
        MostraMessageBoxConPossibiltaDiCopiareTestoErrore(Join(nonReferenziate.ToArray, vbCrLf))

    End Sub
End Class
End Namespace
