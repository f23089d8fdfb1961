' Edits the Increments table of the shared DeviceDataSet. It adds, renames, deletes and prunes
' increment rows, edits their algebraic and percentage small and large values and their type, and
' lists which channels and calibration objects use the current increment. IncrementsNavigator's
' binding source supplies the current row. CaricaDatiIncremento pushes that row into the text
' boxes and radio buttons, and the key, focus and check handlers write edits back through
' frmS.ValidaCampoScalatura or straight into the row. AggiornaListaIncrementCollegati rebuilds the
' reference grid after each structural change; that grid drives both jumping to a referencing
' object and moving references to another increment, while PermetteModificare, assigned at Load,
' gates most handlers.
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.CommonModuleAC

Namespace IxdeLio
''' <summary>
''' Most handlers test PermetteModificare first, and the value-editing ones also FreezeFormeChannels
''' and Bloccodone_eventi; committed edits end with SetChangedflag(True) and
''' frmDeviceEditor.MakeSaveButtonsAvailable(False).
''' </summary>
Public Class IncrementsControl

    ''' <summary>
    ''' Hooks PreviewKeyDown of the search box's hosted control and localizes the control with
    ''' Carico_lingua_form under the frmDeviceEditor key. It then sets the three navigator button
    ''' captions from the shared add, delete and delete-unused language items before
    ''' ImpostaNavigator is applied to the navigator.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler RICERCATO_Increment.Control.PreviewKeyDown, AddressOf Ricerca_PreviewKeyDown
        RICERCATO_Increment.ToolTipText = RicercaToolTipText
        ImpostaControllo(Me)
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        IncrementsNavigator.Visible = True
        Increments_Navigator_Aggiungi.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_ADD", Nothing)
        Increments_Navigator_Elimina.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Increments_Navigator_EliminaInutilizzati.Text = GetLangItem(frmDeviceEditor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)
        ImpostaNavigator(IncrementsNavigator)
    End Sub

    ''' <summary>
    ''' Builds a new increment row with defaults (Type 0, algebraic 0 and 0, percentage 0.5 and 5)
    ''' and asks the user for its ID. The row is appended only once a non-empty ID not already in
    ''' Increments is given; cancelling or an empty answer returns before Rows.Add, so the table is
    ''' untouched.
    ''' </summary>
    Private Sub Increments_Navigator_Aggiungi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Increments_Navigator_Aggiungi.Click
        Dim IncrementsTable As String = "Increments"
        If DeviceDataSet.Tables.Contains(IncrementsTable) = False Then Exit Sub

        Dim nuovoID As String
        Dim minimo As Double = 0
        Dim massimo As Double = 0
        Dim perc_min As Double = 0.5
        Dim perc_max As Double = 5
        ' The generated name is only a proposal: it becomes the prompt's default text, and the
        ' row's ID is overwritten with whatever the prompt returns.
        nuovoID = NomeUnivocoIncremento(1, minimo, massimo, perc_min, perc_max)
        Dim nuovaRiga As DataRow = DeviceDataSet.Tables(IncrementsTable).NewRow
        nuovaRiga("ID") = nuovoID
        nuovaRiga("Type") = 0
        nuovaRiga("AlgebraicSmallIncrement") = minimo
        nuovaRiga("AlgebraicLargeIncrement") = massimo
        nuovaRiga("PercentageSmallIncrement") = perc_min
        nuovaRiga("PercentageLargeIncrement") = perc_max

        nuovoID = NomeUnivocoIncremento(1, minimo, massimo, perc_min, perc_max)
        Dim IDIncrement As String = nuovoID
        Dim bAnnulla As Boolean
        ' Repeats the prompt until the entered name is free. The answer is upper-cased, so typing
        ' inc_a yields INC_A, and the character string passed to the prompt lists letters, digits,
        ' underscore and hyphen.
        While (1)
            Dim parametri(-1) As String
            IDIncrement = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 12, parametri, nuovoID, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", bAnnulla, False).ToUpper
            If bAnnulla Then Exit Sub

            If IDIncrement = "" Then Exit Sub

            ' When uTrovaRecord reports a match, message 11 is shown and the loop asks again;
            ' otherwise the loop ends with IDIncrement holding the accepted name.
            If uTrovaRecord("Increments", "ID='" + IDIncrement + "'", IDIncrement, "") Then
                Dim append_Table() As String = {""}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, append_Table)
            Else
                Exit While
            End If
        End While
        nuovaRiga("ID") = IDIncrement

        ' After the row is added, the navigator is set to position Rows.Count - 1 (4 rows gives
        ' position 3). The reference list, change flag, save buttons and button states are then
        ' refreshed.
        DeviceDataSet.Tables(IncrementsTable).Rows.Add(nuovaRiga)
        GetIncrementsControl().IncrementsNavigator.BindingSource.Position = DeviceDataSet.Tables(IncrementsTable).Rows.Count - 1
        AggiornaListaIncrementCollegati()
        SetChangedflag(True)
        frmDeviceEditor.MakeSaveButtonsAvailable(False)
        AggiornaStatoPulsanti()

    End Sub

    ''' <summary>
    ''' Skipped while validanuovonomeIncrement runs, so reloading the editors does not interleave
    ''' with the rename's table edits; otherwise any change of the shown ID reloads the current
    ''' increment.
    ''' </summary>
    Private Sub INCREMENT_ID_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles INCREMENT_ID.TextChanged
        If bValidanuovonomeIncrement Then Exit Sub
        CaricaDatiIncremento()
    End Sub

    ''' <summary>
    ''' Binds the navigator to the Increments table at Load; PermetteModificare is assigned only
    ''' here in the shown code, from ModificaAbilitata.
    ''' </summary>
    Private Sub IncrementsControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)
        CollegaNavigatore(IncrementsNavigator, "Increments")
        PermetteModificare = ModificaAbilitata
    End Sub

    ''' <summary>
    ''' Enter in the search box runs GeneralControlFind over IncrementsNavigator with the typed
    ''' text.
    ''' </summary>
    Private Sub RICERCATO_Increment_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles RICERCATO_Increment.KeyDown
        If e.KeyCode = Keys.Enter Then
            GeneralControlFind(Me.RICERCATO_Increment.Text, Me.IncrementsNavigator)
        End If
    End Sub

    ''' <summary>
    ''' Each time the control becomes visible, button states, editor contents and the reference list
    ''' are refreshed so they reflect the dataset as it is now.
    ''' </summary>
    Private Sub IncrementsControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged

        If Me.Visible Then
            AggiornaStatoPulsanti()
            CaricaDatiIncremento()
            AggiornaListaIncrementCollegati()
        End If
    End Sub

    ''' <summary>
    ''' Delete, delete-unused and rename are enabled only while the binding source has rows. With
    ''' zero rows the editors are disabled and cleared and AlgebraicIncrement is checked. That check
    ''' raises Cambiatipo, which stops at its Count &gt; 0 test, so no row is touched.
    ''' </summary>
    Private Sub AggiornaStatoPulsanti()
        Increments_Navigator_Elimina.Enabled = GetIncrementsControl().IncrementsNavigator.BindingSource.Count > 0
        Increments_Navigator_EliminaInutilizzati.Enabled = GetIncrementsControl().IncrementsNavigator.BindingSource.Count > 0
        BUTTON_CHANGEIncrementNAME.Enabled = GetIncrementsControl().IncrementsNavigator.BindingSource.Count > 0

        If GetIncrementsControl().IncrementsNavigator.BindingSource.Count = 0 Then
            Me.AlgebraicIncrement.Enabled = False
            Me.PercentageIncrement.Enabled = False
            Increment_ASI.Enabled = False
            Increment_PSI.Enabled = False
            Increment_ALI.Enabled = False
            Increment_PLI.Enabled = False
            Me.AlgebraicIncrement.Checked = True
            Increment_ASI.Text = ""
            Increment_PSI.Text = ""
            Increment_ALI.Text = ""
            Increment_PLI.Text = ""
        End If
    End Sub

    Private Sub BUTTON_CHANGEIncrementNAME_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BUTTON_CHANGEIncrementNAME.Click
        Dim append_Table(-1) As String
        Dim bAnnulla As Boolean

        Dim IDIncrement As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 22, append_Table, INCREMENT_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", bAnnulla, False).ToUpper

        If bAnnulla Then Exit Sub
        If IDIncrement = "" Then Exit Sub
        validanuovonomeIncrement(IDIncrement)

    End Sub

    ''' <summary>
    ''' Re-entrancy guard, true while validanuovonomeIncrement is working; INCREMENT_ID_TextChanged
    ''' also reads it to skip reloading.
    ''' </summary>
    Dim bValidanuovonomeIncrement As Boolean

    ''' <summary>
    ''' Renames the current increment to nome_Increment in the Increments table and in every listed
    ''' reference column of the other tables. Each exit taken after the guard is set restores the
    ''' saved cursor, clears the guard and re-enables Increments_Navigator_text. A new exit path
    ''' must do the same, or every later rename returns at the guard test.
    ''' </summary>
    Sub validanuovonomeIncrement(ByVal nome_Increment As String)

        Dim byRefCursor As Cursor = System.Windows.Forms.Cursor.Current
        If bValidanuovonomeIncrement Then Exit Sub
        bValidanuovonomeIncrement = True
        Increments_Navigator_text.Enabled = Not bValidanuovonomeIncrement
        Dim ID_Nome_NUOVO As String = nome_Increment
        Dim Position As Integer = IncrementsNavigator.BindingSource.Position
        ' The old name is read from the row at the binding source position, not from INCREMENT_ID,
        ' so the rename acts on the navigator's current row.
        Dim ID_Nome_OLD As String = CType(CType(IncrementsNavigator.BindingSource.List(Position), DataRowView).Row, DataRow).Item("ID").ToString

        ' Same name as before: nothing to rename, only the guard state is undone.
        If ID_Nome_NUOVO = ID_Nome_OLD Then
            System.Windows.Forms.Cursor.Current = byRefCursor
            bValidanuovonomeIncrement = False
            Increments_Navigator_text.Enabled = Not bValidanuovonomeIncrement
            Exit Sub

        End If

        ' Parsed as (new.ToUpper = old.ToUpper) = False, so the duplicate lookup runs only when
        ' the names differ beyond letter case. A change that only alters case, such as inc_a to
        ' INC_A, skips the lookup.
        If ID_Nome_NUOVO.ToUpper = ID_Nome_OLD.ToUpper = False Then
            Dim selez_filtro As String = "ID='" + ID_Nome_NUOVO + "'"
            ' uTrovaRecord also receives the old name. On a hit, message 11 is shown and the
            ' rename is abandoned before any table is changed.
            If uTrovaRecord("Increments", selez_filtro, ID_Nome_NUOVO, ID_Nome_OLD) Then
                Dim append_Table() As String = {""}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, append_Table)
                System.Windows.Forms.Cursor.Current = byRefCursor
                bValidanuovonomeIncrement = False
                Increments_Navigator_text.Enabled = Not bValidanuovonomeIncrement
                Exit Sub
            End If
        End If

        '***** Macchinina di attesa *****
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        'Rinomino in tutte le tabelle
        For Each Table1 As DataTable In DeviceDataSet.Tables
            ' References in other tables are renamed first: any row whose increment column
            ' (variable, channel or breakpoint) equals the old name takes the new one. The
            ' Increments table itself is skipped here and renamed below.
            If Table1.TableName <> "Increments" Then
                For Each colonna As String In New String() {"Var_IncrementID", "Channel_IncrementID", "BreakPoint1_IncrementID", "BreakPoint2_IncrementID", "BreakPoint3_IncrementID"}
                    ' Only the five listed columns count as references, and a table lacking a
                    ' column is skipped for that column. Values are compared through
                    ' StringaNonNull, so renaming INC_A to INC_B rewrites, say, a curve whose
                    ' BreakPoint2_IncrementID is INC_A, and every rewritten row raises the change
                    ' flag.
                    If Table1.Columns.Contains(colonna) Then
                        For Each campo As DataRow In Table1.Rows
                            If StringaNonNull(campo, colonna) = ID_Nome_OLD Then
                                campo.BeginEdit()
                                campo.Item(colonna) = ID_Nome_NUOVO
                                campo.EndEdit()
                                SetChangedflag(True)
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Dim results() As DataRow
        ' The Increments row itself is renamed last, after references already carry the new name.
        ' If no row with the old ID is found, references are still renamed but the reference list
        ' is not refreshed.
        results = DeviceDataSet.Tables("Increments").Select("ID='" + ID_Nome_OLD + "'")
        If results.Length > 0 Then
            results(0).BeginEdit()
            results(0).Item("ID") = nome_Increment
            results(0).EndEdit()
            SetChangedflag(True)
            AggiornaListaIncrementCollegati()
        End If

        frmDeviceEditor.MakeSaveButtonsAvailable(False)

        System.Windows.Forms.Cursor.Current = byRefCursor
        bValidanuovonomeIncrement = False
        Increments_Navigator_text.Enabled = Not bValidanuovonomeIncrement

    End Sub

    Private Sub Increments_Navigator_text_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Increments_Navigator_text.TextChanged
        If IncrementsNavigator.BindingSource IsNot Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current increment only when nothing uses it. riempi_oggetti_IncrementID fills
    ''' Elenco_Tuple with the referencing objects. If there are any, their Factory_name values are
    ''' joined with spaces and appended after a line break to message 13 (objects CURVE1 and MAP2
    ''' give "CURVE1 MAP2"), and nothing is deleted.
    ''' </summary>
    Private Sub Increments_Navigator_Elimina_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Increments_Navigator_Elimina.Click
        Dim IncrementsTable As String = "Increments"
        If DeviceDataSet.Tables.Contains(IncrementsTable) = False Then Exit Sub

        If IncrementsNavigator.BindingSource.List.Count > 0 Then
            Dim drv As DataRow = CType(IncrementsNavigator.BindingSource.Current, System.Data.DataRowView).Row
            Dim IDIncrement As String = drv("ID")
            Dim nondefinito As Boolean = True
            Dim stringa As String = ""
            Dim Elenco_Tuple As New List(Of PunteggioOggetto)
            Call riempi_oggetti_IncrementID(IDIncrement, Elenco_Tuple)
            nondefinito = (Elenco_Tuple.Count = 0)
            If nondefinito = False Then
                Dim arrayList(Elenco_Tuple.Count - 1) As String
                For Val As Integer = 0 To Elenco_Tuple.Count - 1
                    arrayList(Val) = Elenco_Tuple.Item(Val).Factory_name
                Next
                stringa = Join(arrayList, " ")
                Dim append_Table() As String = {vbCrLf + stringa}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 13, append_Table)
                Exit Sub
            End If

            ' Delete marks the row deleted in its DataTable; the refresh calls that follow update
            ' the grid and buttons for whichever row is current afterwards.
            drv.Delete()

            SetChangedflag(True)
            frmDeviceEditor.MakeSaveButtonsAvailable(False)
            AggiornaListaIncrementCollegati()
            AggiornaListaIncrementCollegati()

            AggiornaStatoPulsanti()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the reference grid from scratch on every call. Columns are cleared and recreated
    ''' with localized headers, then one row is filled per object that riempi_oggetti_IncrementID
    ''' returns for the current increment's ID. TableName and DimensionIndex are hidden columns that
    ''' AttivaOggetto and spostainIncremento_Click read back by name.
    ''' </summary>
    Public Sub AggiornaListaIncrementCollegati()
        IncrementRelatedObjectsList.Rows.Clear()
        IncrementRelatedObjectsList.Columns.Clear()

        'definizione colonne
        IncrementRelatedObjectsList.Columns.Add("FactoryName", GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing))
        IncrementRelatedObjectsList.Columns.Add("TableName", "")
        IncrementRelatedObjectsList.Columns("TableName").Visible = False

        IncrementRelatedObjectsList.Columns.Add("TableTranslatedName", GetLangItem("frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing))

        IncrementRelatedObjectsList.Columns.Add("DimensionIndex", "")
        IncrementRelatedObjectsList.Columns("DimensionIndex").ValueType = Type.GetType("System.Int16")
        IncrementRelatedObjectsList.Columns("DimensionIndex").Visible = False

        IncrementRelatedObjectsList.Columns.Add("DimensionIndexTranslatedName", "")

        IncrementRelatedObjectsList.Columns.Add("Descriptor", GetLangItem("frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing))
        IncrementRelatedObjectsList.Columns.Add("Offset", GetLangItem("frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing))

        ' The grid is hidden and autosizing turned off while rows are filled. Autosizing over all
        ' cells and visibility are set again at the end, also when the fill is skipped or throws.
        IncrementRelatedObjectsList.Visible = False
        IncrementRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' Without edit permission, with no current row or with an empty ID, the grid ends up with
        ' its columns but no rows.
        If PermetteModificare Then
            Try
                If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
                    ' define the underlying data row 
                    Dim drv As DataRow = CType(IncrementsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                    Dim IDIncrement As String = drv("ID")
                    If IDIncrement <> "" Then
                        'Riempimento tabella degli incrementi collegati
                        Dim Elenco_Tuple As New List(Of PunteggioOggetto)
                        Call riempi_oggetti_IncrementID(IDIncrement, Elenco_Tuple)
                        If Elenco_Tuple.Count > 0 Then
                            ' Rows.Add(n) appends n empty rows at once, and index then walks them
                            ' in the same order as Elenco_Tuple.
                            IncrementRelatedObjectsList.Rows.Add(Elenco_Tuple.Count)
                            Dim index As Integer = -1
                            For Each element In Elenco_Tuple
                                index = index + 1
                                ' A row is white when its Descriptor is empty or equals
                                ' CurrentCalibrationTypeID, and gray otherwise; AttivaOggetto
                                ' refuses to navigate from a gray cell. For example, with current
                                ' type X, an entry with Descriptor Y is gray, while one with X or
                                ' an empty Descriptor is white.
                                Dim nondefinito1 As Boolean = (element.Descriptor = CurrentCalibrationTypeID) Or (element.Descriptor = "")
                                For Each cella As DataGridViewCell In IncrementRelatedObjectsList.Rows(index).Cells
                                    If Not nondefinito1 Then
                                        cella.Style.BackColor = Color.Gray
                                    Else
                                        cella.Style.BackColor = Color.White
                                    End If
                                Next

                                IncrementRelatedObjectsList.Rows(index).Cells("FactoryName").Value = element.Factory_name
                                IncrementRelatedObjectsList.Rows(index).Cells("TableName").Value = element.TableName
                                IncrementRelatedObjectsList.Rows(index).Cells("Descriptor").Value = element.Descriptor
                                ' Channels supply their offset as AddrOff, while the calibration
                                ' tables use AddrOff_Byte; a table name not listed here leaves
                                ' TableTranslatedName and Offset empty.
                                Select Case element.TableName
                                    Case "Channels"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff
                                    Case "CalibrationValues"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff_Byte
                                    Case "CalibrationCurves"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff_Byte
                                    Case "CalibrationMaps"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff_Byte
                                    Case "CalibrationCuboids"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff_Byte
                                    Case "CalibrationSharedAxes"
                                        IncrementRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
                                        IncrementRelatedObjectsList.Rows(index).Cells("Offset").Value = element.AddrOff_Byte
                                End Select
                                IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndex").Value = element.DimIndex
                                ' DimIndex 0 gets the variable label and 1 to 3 the breakpoint
                                ' labels. Any other value, such as -1, shows an empty label while
                                ' the raw number stays in the hidden DimensionIndex cell.
                                Select Case element.DimIndex
                                    Case 0
                                        IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_VAR", Nothing)
                                    Case 1
                                        IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP1", Nothing)
                                    Case 2
                                        IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP2", Nothing)
                                    Case 3
                                        IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = GetLangItem("frmDeviceEditor", "TAB_C_BP3", Nothing)
                                    Case Else
                                        IncrementRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = ""
                                End Select

                            Next
                        End If
                    End If
                End If
            Catch
                ' Any exception during the fill is swallowed after logging, and the rows filled so
                ' far stay in the grid.
                SuperDebugPrint("catch")
            End Try

        End If
        IncrementRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        IncrementRelatedObjectsList.Visible = True
    End Sub

    ''' <summary>
    ''' Loads the navigator's current increment into the editors: it enables them, then sets the
    ''' texts, the type radio buttons and the reference list. Nothing is loaded without edit
    ''' permission or a current row, so the editors keep the state AggiornaStatoPulsanti last gave
    ''' them.
    ''' </summary>
    Public Sub CaricaDatiIncremento()


        RegolaLayoutIncrementi()

        If PermetteModificare Then
            If IncrementsNavigator.BindingSource.Current IsNot Nothing Then

                Me.AlgebraicIncrement.Enabled = True
                Me.PercentageIncrement.Enabled = True

                Increment_ASI.Enabled = True
                Increment_ALI.Enabled = True
                Increment_PSI.Enabled = True
                Increment_PLI.Enabled = True

                AssegnaTestiIncrement()

                AssegnaTipoIncremento()

                AggiornaListaIncrementCollegati()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps the Type column onto the radio buttons: 1 means percentage, any other value algebraic.
    ''' The Checked assignments raise CheckedChanged, but Cambiatipo then finds Type and the buttons
    ''' in agreement and writes nothing. For example, Type 1 leaves AlgebraicIncrement unchecked,
    ''' which Cambiatipo leaves as is.
    ''' </summary>
    Public Sub AssegnaTipoIncremento()
        If PermetteModificare Then
            If GetIncrementsControl().IncrementsNavigator.BindingSource.List.Count > 0 Then
                Dim selectedRowView As System.Data.DataRowView
                selectedRowView = GetIncrementsControl().IncrementsNavigator.BindingSource.List(GetIncrementsControl().IncrementsNavigator.BindingSource.Position)

                Dim drv As DataRow = selectedRowView.Row
                Dim segno As Integer = Convert.ToInt32(drv("Type"))
                Select Case segno
                    Case 1
                        Me.AlgebraicIncrement.Checked = False
                        Me.PercentageIncrement.Checked = True
                    Case Else
                        Me.PercentageIncrement.Checked = False
                        Me.AlgebraicIncrement.Checked = True
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes the four numeric columns of the current row into their text boxes through
    ''' NUM_to_STRINGA_decimali_significativi. AttivaDisattivaEventi_UC(True) is called first and
    ''' its returned value is passed back afterwards. This brackets the four text assignments, each
    ''' of which raises Increment_TextChanged.
    ''' </summary>
    Public Sub AssegnaTestiIncrement()

        If PermetteModificare Then
            If IncrementsNavigator.BindingSource.Current IsNot Nothing Then

                Dim bInibisciAggiornamento As Boolean
                bInibisciAggiornamento = AttivaDisattivaEventi_UC(True)
                Increment_ASI.Text = NUM_to_STRINGA_decimali_significativi(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("AlgebraicSmallIncrement"), 10, ".")
                Increment_ALI.Text = NUM_to_STRINGA_decimali_significativi(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("AlgebraicLargeIncrement"), 10, ".")
                Increment_PSI.Text = NUM_to_STRINGA_decimali_significativi(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("PercentageSmallIncrement"), 10, ".")
                Increment_PLI.Text = NUM_to_STRINGA_decimali_significativi(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("PercentageLargeIncrement"), 10, ".")
                AttivaDisattivaEventi_UC(bInibisciAggiornamento)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Double-click and Enter (see IncrementRelatedObjectsList_KeyDown) both go through
    ''' AttivaOggetto.
    ''' </summary>
    Private Sub IncrementRelatedObjectsList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles IncrementRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub
    ''' <summary>
    ''' Jumps from the selected reference row to the object it names. For curves, maps and cuboids
    ''' it selects the calibrations tab and its sub-tab, then makes current the first navigator row
    ''' whose OffsetByte equals the grid row's Offset. It also opens the array tab for the row's
    ''' dimension via DimensionIndexToTabIndex. Rows of other tables, gray rows and an empty grid do
    ''' nothing.
    ''' </summary>
    Public Sub AttivaOggetto()
        If IncrementRelatedObjectsList.Rows.Count = 0 Then Exit Sub
        If IncrementRelatedObjectsList.CurrentRow Is Nothing Then Exit Sub
        If IncrementRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub
        Dim Tipo_dimensione As Integer = IncrementRelatedObjectsList.CurrentRow.Cells("DimensionIndex").Value
        ' For calibration rows the Offset cell holds AddrOff_Byte, which is why it is compared
        ' with each object's OffsetByte below.
        Dim OffsetAddress As Integer = IncrementRelatedObjectsList.CurrentRow.Cells("Offset").Value
        If IncrementRelatedObjectsList.Rows.Count > 0 Then
            If IncrementRelatedObjectsList.CurrentCell.RowIndex < 0 Then Exit Sub

            Dim table_name As String = IncrementRelatedObjectsList.CurrentRow.Cells("TableName").Value
            Select Case table_name
                Case "CalibrationCurves"
                    frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                    frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")
                    ' Linear scan in binding-source order; if no row matches, the tabs are still
                    ' switched but the position stays as it was.
                    For k = 0 To GetCalibrationCurvesControl().MyNavigator.BindingSource.Count - 1
                        Dim drv As DataRow = CType(GetCalibrationCurvesControl().MyNavigator.BindingSource.List(k), System.Data.DataRowView).Row
                        If CType(drv("OffsetByte"), Integer) = OffsetAddress Then
                            GetCalibrationCurvesControl().MyNavigator.BindingSource.Position = k
                            GetCalibrationCurvesControl().ArrayTabControl.SelectedTab = GetCalibrationCurvesControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Tipo_dimensione))
                            Exit For
                        End If
                    Next
                Case "CalibrationMaps"
                    frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                    frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                    For k = 0 To GetCalibrationMapsControl().MyNavigator.BindingSource.Count - 1
                        Dim drv As DataRow = CType(GetCalibrationMapsControl().MyNavigator.BindingSource.List(k), System.Data.DataRowView).Row
                        If CType(drv("OffsetByte"), Integer) = OffsetAddress Then
                            GetCalibrationMapsControl().MyNavigator.BindingSource.Position = k
                            GetCalibrationMapsControl().ArrayTabControl.SelectedTab = GetCalibrationMapsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Tipo_dimensione))
                            Exit For
                        End If
                    Next
                Case "CalibrationCuboids"
                    frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                    frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                    For k = 0 To GetCalibrationCuboidsControl().MyNavigator.BindingSource.Count - 1
                        Dim drv As DataRow = CType(GetCalibrationCuboidsControl().MyNavigator.BindingSource.List(k), System.Data.DataRowView).Row
                        If CType(drv("OffsetByte"), Integer) = OffsetAddress Then
                            GetCalibrationCuboidsControl().MyNavigator.BindingSource.Position = k
                            GetCalibrationCuboidsControl().ArrayTabControl.SelectedTab = GetCalibrationCuboidsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(Tipo_dimensione))
                            Exit For
                        End If
                    Next
            End Select
        End If
    End Sub

    Private Sub IncrementRelatedObjectsList_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles IncrementRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto()
        End If
    End Sub

    ''' <summary>
    ''' Deletes every increment that riempi_oggetti_IncrementID reports as unused, with the editor
    ''' form disabled and a wait cursor shown meanwhile. Each deletion is followed by
    ''' DeviceDataSet.AcceptChanges, which commits all pending changes of the whole DataSet and
    ''' removes the deleted row. Example: with IDs A, B and C and only B unused, the first pass
    ''' deletes B at k=1 and restarts; the second pass finds A and C used, and the loop ends.
    ''' </summary>
    Private Sub Increments_Navigator_EliminaInutilizzati_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Increments_Navigator_EliminaInutilizzati.Click
        frmDeviceEditor.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Dim bConsump As Boolean

        Do
            bConsump = False
            ' The For bound is fixed when the scan starts and rows shift down after each removal,
            ' which is why the scan exits and restarts from index 0 right after a deletion.
            For k = 0 To DeviceDataSet.Tables("Increments").Rows.Count - 1
                Dim str_tupla As String = DeviceDataSet.Tables("Increments").Rows(k)("ID")
                Dim Elenco_Tuple As New List(Of PunteggioOggetto)
                Call riempi_oggetti_IncrementID(str_tupla, Elenco_Tuple)
                If Elenco_Tuple.Count = 0 Then
                    DeviceDataSet.Tables("Increments").Rows(k).Delete()
                    DeviceDataSet.AcceptChanges()
                    SetChangedflag(True)
                    ' Changed_remover is set and Changed_remover_cause gains one line per deleted
                    ' ID.
                    Changed_remover = True
                    Changed_remover_cause = Changed_remover_cause + vbCrLf + "Increments Delete " + str_tupla
                    bConsump = True 'verifica di nuovo perchè potergli aggiuntivi incremenrti in cascata
                    Exit For
                End If
            Next
        Loop While bConsump
        ' The refreshes run once after all deletions rather than per deleted row.
        frmDeviceEditor.MakeSaveButtonsAvailable(False)
        AggiornaStatoPulsanti()
        CaricaDatiIncremento()
        AggiornaListaIncrementCollegati()
        Me.Cursor = Cursors.Default
        frmDeviceEditor.Enabled = True

    End Sub

    Public Sub RegolaLayoutIncrementi()

    End Sub

    ''' <summary>
    ''' On right-click with at least one selected grid cell, rebuilds the context menu with a single
    ''' item and shows it at the click point. That item's sub-items are all increment IDs except the
    ''' current one, each wired to spostainIncremento_Click.
    ''' </summary>
    Private Sub IncrementRelatedObjectsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IncrementRelatedObjectsList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If PermetteModificare Then
                If IncrementsNavigator IsNot Nothing Then
                    If IncrementsNavigator.BindingSource IsNot Nothing Then
                        If IncrementRelatedObjectsList.SelectedCells.Count > 0 Then
                            ContextMenuStrip1.Items.Clear()
                            Dim Item1 As New System.Windows.Forms.ToolStripMenuItem(GetLangItem("frmDeviceEditor", "MENU_MOVEITEMTOIncrement", Nothing))
                            ContextMenuStrip1.Items.Add(Item1)

                            ' define the underlying data row 
                            Dim drv As DataRow = CType(IncrementsNavigator.BindingSource.Current, System.Data.DataRowView).Row
                            Dim IDIncrement As String = drv("ID")

                            For k = 0 To DeviceDataSet.Tables("Increments").Rows.Count - 1
                                Dim Increment_ID_tupla As String = DeviceDataSet.Tables("Increments").Rows(k)("ID")
                                If Increment_ID_tupla <> IDIncrement Then
                                    Item1.DropDownItems.Add(Increment_ID_tupla, Nothing, AddressOf spostainIncremento_Click)
                                End If
                            Next

                            ContextMenuStrip1.Show(CType(sender, System.Windows.Forms.Control), e.X, e.Y)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the references shown in the selected grid rows from the current increment to the
    ''' increment named by the clicked menu item's text. Each selected cell is processed, so a row
    ''' with two selected cells is visited twice. The second visit finds nothing, because every
    ''' filter requires the old ID.
    ''' </summary>
    Sub spostainIncremento_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim FinalIncrement_name As String = CType(sender, ToolStripMenuItem).Text
        If FinalIncrement_name = "" Then Exit Sub
        Dim Initialposition As Integer
        Try
            Initialposition = IncrementsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try
        ' Initial_ID_Nome is the current increment; the filters below only touch rows still
        ' pointing at it.
        Dim Initial_ID_Nome As String = CType(CType(IncrementsNavigator.BindingSource.List(Initialposition), DataRowView).Row, DataRow).Item("ID").ToString

        For Each cella As DataGridViewCell In IncrementRelatedObjectsList.SelectedCells
            Dim righe As Integer = cella.RowIndex
            Dim FactoryNameInt As String = IncrementRelatedObjectsList.Rows(righe).Cells("FactoryName").Value.ToString
            Dim TableNameInt As String = IncrementRelatedObjectsList.Rows(righe).Cells("TableName").Value.ToString
            Dim DescriptorInt As String = IncrementRelatedObjectsList.Rows(righe).Cells("Descriptor").Value.ToString
            Dim OffsetAddrInt As Integer = IncrementRelatedObjectsList.Rows(righe).Cells("Offset").Value
            If TableNameInt.Contains("Calibration") Then
                'ramo calibrazione
                Dim IndiciInt As Integer = IncrementRelatedObjectsList.Rows(righe).Cells("DimensionIndex").Value
                Dim table_read As DataTable = DeviceDataSet.Tables(TableNameInt)
                ' Any table name containing Calibration lands here. DimensionIndex -1 or 0 moves
                ' the variable column, and 1 to 3 move the matching breakpoint column. Rows are
                ' picked by OffsetByte equal to the grid's Offset, CalibrationTypeID equal to its
                ' Descriptor, and the column equal to the old ID.
                Select Case IndiciInt
                    Case -1, 0
                        If table_read.Columns.Contains("Var_IncrementID") Then
                            Dim filteredRows As DataRow() = table_read.Select("OffsetByte = " + OffsetAddrInt.ToString + " AND CalibrationTypeID = '" + DescriptorInt + "' AND Var_IncrementID = '" + Initial_ID_Nome + "'")
                            For Each campo As DataRow In filteredRows
                                If StringaNonNull(campo, "Var_IncrementID") = Initial_ID_Nome Then
                                    campo.BeginEdit()
                                    campo.Item("Var_IncrementID") = FinalIncrement_name
                                    campo.EndEdit()
                                    ' After each moved reference the edited row is handed to
                                    ' AggiornaItemsDaRules_remover, as in the three breakpoint
                                    ' cases below.
                                    AggiornaItemsDaRules_remover(campo)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 1
                        If table_read.Columns.Contains("BreakPoint1_IncrementID") Then
                            Dim filteredRows As DataRow() = table_read.Select("OffsetByte = " + OffsetAddrInt.ToString + " AND CalibrationTypeID = '" + DescriptorInt + "' AND BreakPoint1_IncrementID = '" + Initial_ID_Nome + "'")
                            For Each campo As DataRow In filteredRows
                                If StringaNonNull(campo, "BreakPoint1_IncrementID") = Initial_ID_Nome Then
                                    campo.BeginEdit()
                                    campo.Item("BreakPoint1_IncrementID") = FinalIncrement_name
                                    campo.EndEdit()
                                    AggiornaItemsDaRules_remover(campo)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 2
                        If table_read.Columns.Contains("BreakPoint2_IncrementID") Then
                            Dim filteredRows As DataRow() = table_read.Select("OffsetByte = " + OffsetAddrInt.ToString + " AND CalibrationTypeID = '" + DescriptorInt + "' AND BreakPoint2_IncrementID = '" + Initial_ID_Nome + "'")
                            For Each campo As DataRow In filteredRows
                                If StringaNonNull(campo, "BreakPoint2_IncrementID") = Initial_ID_Nome Then
                                    campo.BeginEdit()
                                    campo.Item("BreakPoint2_IncrementID") = FinalIncrement_name
                                    campo.EndEdit()
                                    AggiornaItemsDaRules_remover(campo)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                    Case 3
                        If table_read.Columns.Contains("BreakPoint3_IncrementID") Then
                            Dim filteredRows As DataRow() = table_read.Select("OffsetByte = " + OffsetAddrInt.ToString + " AND CalibrationTypeID = '" + DescriptorInt + "' AND BreakPoint3_IncrementID = '" + Initial_ID_Nome + "'")
                            For Each campo As DataRow In filteredRows
                                If StringaNonNull(campo, "BreakPoint3_IncrementID") = Initial_ID_Nome Then
                                    campo.BeginEdit()
                                    campo.Item("BreakPoint3_IncrementID") = FinalIncrement_name
                                    campo.EndEdit()
                                    AggiornaItemsDaRules_remover(campo)
                                    SetChangedflag(True)
                                End If
                            Next
                        End If
                End Select
            Else
                'ramo canali
                If TableNameInt = "Channels" Then
                    ' Channels are matched on TabAdr against the Offset cell, which for channels
                    ' holds AddrOff, and only Channel_IncrementID is rewritten.
                    ' SetQuotaItemInizio_Rules then receives the edited row and the dataset. Table
                    ' names that neither contain Calibration nor equal Channels are left alone.
                    Dim table_read As DataTable = DeviceDataSet.Tables("Channels")
                    Dim filteredRows As DataRow() = table_read.Select("TabAdr = " + OffsetAddrInt.ToString + " AND Channel_IncrementID = '" + Initial_ID_Nome + "'")
                    For Each campo As DataRow In filteredRows
                        If StringaNonNull(campo, "Channel_IncrementID") = Initial_ID_Nome Then
                            campo.BeginEdit()
                            campo.Item("Channel_IncrementID") = FinalIncrement_name
                            campo.EndEdit()
                            Dim append_rule_item As Boolean = True
                            SetQuotaItemInizio_Rules(append_rule_item, campo, DeviceDataSet, False)
                            SetChangedflag(True)
                        End If
                    Next
                End If

            End If
        Next

        ' The grid is rebuilt once after all moves, so the moved references drop out of the
        ' current increment's list.
        AggiornaListaIncrementCollegati()

        frmDeviceEditor.MakeSaveButtonsAvailable(False)

    End Sub

    ''' <summary>
    ''' Enter (key code 13) in any of the four value boxes commits it. ValidaCampoScalatura receives
    ''' the current row and the box, and only when it returns True are the editors reloaded and the
    ''' change flagged. A disabled box, no current row, FreezeFormeChannels, Bloccodone_eventi or
    ''' missing edit permission each skip the commit.
    ''' </summary>
    Private Sub Increment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Increment_ASI.KeyDown, Increment_ALI.KeyDown, Increment_PLI.KeyDown, Increment_PSI.KeyDown
        If FreezeFormeChannels Then Exit Sub
        If PermetteModificare Then
            If Not Bloccodone_eventi Then
                If e.KeyCode = 13 Then
                    If CType(sender, TextBox).Enabled Then
                    Else
                        Exit Sub
                    End If

                    If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
                    Else
                        Exit Sub
                    End If

                    If frmS.ValidaCampoScalatura(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row, CType(sender, TextBox), False, "", False, False) Then
                        CaricaDatiIncremento()
                        SetChangedflag(True)
                        frmDeviceEditor.MakeSaveButtonsAvailable(False)
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaving a value box runs the same commit as Enter, so a value is validated whether the user
    ''' presses Enter or moves away.
    ''' </summary>
    Private Sub Increment_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Increment_ASI.LostFocus, Increment_ALI.LostFocus, Increment_PLI.LostFocus, Increment_PSI.LostFocus
        If FreezeFormeChannels Then Exit Sub
        If PermetteModificare Then
            If Not Bloccodone_eventi Then
                If CType(sender, TextBox).Enabled Then
                Else
                    Exit Sub
                End If

                If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
                Else
                    Exit Sub
                End If

                If frmS.ValidaCampoScalatura(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row, CType(sender, TextBox), False, "", False, False) Then
                    CaricaDatiIncremento()
                    SetChangedflag(True)
                    frmDeviceEditor.MakeSaveButtonsAvailable(False)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each text change calls ValidaCampoScalatura with its fifth argument True instead of False
    ''' and ignores the result. No reload or change flag happens here; that is left to Enter and
    ''' LostFocus.
    ''' </summary>
    Private Sub Increment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Increment_ASI.TextChanged, Increment_ALI.TextChanged, Increment_PLI.TextChanged, Increment_PSI.TextChanged
        If FreezeFormeChannels Then Exit Sub
        If PermetteModificare Then
            If Not Bloccodone_eventi Then
                If CType(sender, TextBox).Enabled Then
                Else
                    Exit Sub
                End If

                If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
                Else
                    Exit Sub
                End If

                frmS.ValidaCampoScalatura(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row, CType(sender, TextBox), False, "", True, False)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Only AlgebraicIncrement's change drives the type update; Cambiatipo reads that one button to
    ''' decide.
    ''' </summary>
    Private Sub AlgebraicIncrement_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AlgebraicIncrement.CheckedChanged
        Cambiatipo()
    End Sub

    ''' <summary>
    ''' Writes the radio state back to the Type column only when the two disagree. Type 1 with
    ''' AlgebraicIncrement checked becomes 0, and any other Type with AlgebraicIncrement unchecked
    ''' becomes 1; for example, Type 0 turns into 1 when percentage is picked. When they agree
    ''' nothing is written or flagged, so the programmatic checks in AssegnaTipoIncremento raise no
    ''' change.
    ''' </summary>
    Public Sub Cambiatipo()
        If FreezeFormeChannels Then Exit Sub
        If PermetteModificare Then
            If Not Bloccodone_eventi Then 'la Bloccodone agisce in maniera analoga alla freeze solo che è temporanea
                If GetIncrementsControl().IncrementsNavigator.BindingSource IsNot Nothing Then
                    If GetIncrementsControl().IncrementsNavigator.BindingSource.Count > 0 Then

                        ' The row is taken from the list at Position; a negative position means
                        ' there is no current row and nothing is written.
                        If GetIncrementsControl().IncrementsNavigator.BindingSource.Position >= 0 Then
                            Dim drv As DataRow = CType(GetIncrementsControl().IncrementsNavigator.BindingSource.List(GetIncrementsControl().IncrementsNavigator.BindingSource.Position), System.Data.DataRowView).Row
                            Dim segno As Integer = Convert.ToInt32(drv("Type"))
                            If segno = 1 Then
                                If Me.AlgebraicIncrement.Checked = True Then
                                    drv("Type") = 0
                                    SetChangedflag(True)
                                    frmDeviceEditor.MakeSaveButtonsAvailable(False)
                                End If
                            Else
                                If Me.AlgebraicIncrement.Checked = True Then
                                Else
                                    drv("Type") = 1
                                    SetChangedflag(True)
                                    frmDeviceEditor.MakeSaveButtonsAvailable(False)
                                End If
                            End If
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    Private Sub PercentageIncrement_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PercentageIncrement.CheckedChanged
    End Sub


End Class
End Namespace
