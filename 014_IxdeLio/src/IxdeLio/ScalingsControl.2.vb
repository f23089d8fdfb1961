' Loads the scaling selected in ScalingsNavigator into the coefficient textboxes, the type radio
' buttons and a grid of objects that use it, and handles adding, renaming and searching scalings.
' CaricaDatiScala is the central refresh: it sets the layout, then the texts, type, limits and
' related-objects list in that order, and most handlers end by calling it or VerificaLimiti. State
' is shared through the navigator's BindingSource current row, and through frmS.DatiScalatura,
' which passes a row to FrmScalingEdit and reports back whether the edit was confirmed.
' SpostamentoInCorso stops SCALING_ID changes from reloading the scaling during navigation.
Option Strict Off
Option Explicit On


Imports DevComponents.DotNetBar
Imports CalneZa.CommonModuleAC
Imports CalneZa.StringModule
Imports DorroLio
Imports IxdeLio.DeviceEditorUtils
Namespace IxdeLio
''' <summary>
''' The portion of <see cref="ScalingsControl"/> that holds the linked-objects list, the
''' current scaling's values and the toolbar / limit-box / scaling-list event handlers.
''' </summary>
Partial Public Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    ' Flag for the scaling navigation
    Private SpostamentoInCorso As Boolean

    ' ----- Scaling-related-objects list -----

    ''' <summary>Refreshes the grid with every object linked to the current scaling.</summary>
    Public Sub AggiornaListaScalingCollegati()
        ' The grid is hidden while it is rebuilt and shown again at the end even when an exception
        ' is caught. Column auto-sizing is turned off so the fixed widths set below are kept.
        ScalingRelatedObjectsList.Visible = False
        ScalingRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' The translated labels are read once, before the loop, rather than once per related
        ' object.
        Dim sChannels As String = GetLangItem("frmDeviceEditor", "TAB_CHANNELS", Nothing)
        Dim sVirtualChannels As String = GetLangItem("frmDeviceEditor", "TAB_VIRTUALCHANNELS", Nothing)
        Dim sValues As String = GetLangItem("frmDeviceEditor", "TAB_VALUES", Nothing)
        Dim sAxes As String = GetLangItem("frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        Dim sCurves As String = GetLangItem("frmDeviceEditor", "TAB_CURVES", Nothing)
        Dim sMaps As String = GetLangItem("frmDeviceEditor", "TAB_MAPS", Nothing)
        Dim sCuboids As String = GetLangItem("frmDeviceEditor", "TAB_CUBOIDS", Nothing)

        Dim sC_var As String = GetLangItem("frmDeviceEditor", "TAB_C_VAR", Nothing)
        Dim sC_BP1 As String = GetLangItem("frmDeviceEditor", "TAB_C_BP1", Nothing)
        Dim sC_BP2 As String = GetLangItem("frmDeviceEditor", "TAB_C_BP2", Nothing)
        Dim sC_BP3 As String = GetLangItem("frmDeviceEditor", "TAB_C_BP3", Nothing)

        ' TableName and DimensionIndex keep the raw values beside their translated forms but are
        ' hidden later, so only the translated text is shown.
        Dim oDataTable As New DataTable
        oDataTable.Columns.Add("FactoryName", Type.GetType("System.String"))
        oDataTable.Columns.Add("TableName", Type.GetType("System.String"))
        oDataTable.Columns.Add("TableTranslatedName", Type.GetType("System.String"))
        oDataTable.Columns.Add("DimensionIndex", Type.GetType("System.Int32"))
        oDataTable.Columns.Add("DimensionIndexTranslatedName", Type.GetType("System.String"))
        oDataTable.Columns.Add("Descriptor", Type.GetType("System.String"))
        oDataTable.Columns.Add("Offset", Type.GetType("System.Int32"))

        ' The counter starts at -1 so that its first increment gives row index 0.
        Dim rowsAdded As Integer = -1
        If IsProjectOpen Then
            Try
                If ScalingsNavigator.BindingSource.Current IsNot Nothing Then
                    Dim row As DataRow = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
                    Dim m_idScaling As String = row("ID")
                    ' With an empty ID nothing below runs and the grid keeps the DataSource it
                    ' already had.
                    If m_idScaling <> "" Then
                        Dim LISTA_SCALING_RELATED_OBJECTS As New List(Of _RelatedScaling)
                        GET_SCALING_related_objects(DeviceDataSet, m_idScaling, LISTA_SCALING_RELATED_OBJECTS)
                        If LISTA_SCALING_RELATED_OBJECTS.Count > 0 Then
                            rowsAdded = -1
                            For Each Ris As _RelatedScaling In LISTA_SCALING_RELATED_OBJECTS
                                rowsAdded += 1
                                Dim TabellaContainer As String = ""
                                Dim IndiceDimensione As Integer = 0

                                ' The Offset column comes from ScalingOFFSET for channels and from
                                ' IndexDim1 for calibration tables. VirtualChannels and any
                                ' unlisted table keep 0, and an unlisted table also gets an empty
                                ' container name.
                                Select Case Ris.tableName
                                    Case "Channels"
                                        TabellaContainer = sChannels
                                        IndiceDimensione = Ris.ScalingOFFSET
                                    Case "VirtualChannels"
                                        TabellaContainer = sVirtualChannels
                                    Case "CalibrationValues"
                                        TabellaContainer = sValues
                                        IndiceDimensione = Ris.IndexDim1
                                    Case "CalibrationCurves"
                                        TabellaContainer = sCurves
                                        IndiceDimensione = Ris.IndexDim1
                                    Case "CalibrationMaps"
                                        TabellaContainer = sMaps
                                        IndiceDimensione = Ris.IndexDim1
                                    Case "CalibrationCuboids"
                                        TabellaContainer = sCuboids
                                        IndiceDimensione = Ris.IndexDim1
                                    Case "CalibrationSharedAxes"
                                        TabellaContainer = sAxes
                                        IndiceDimensione = Ris.IndexDim1
                                End Select
                                Dim DimensionIndex_INT As Integer = 0

                                Dim DimensionIndex_STR As String = ""
                                DimensionIndex_INT = Ris.Dimension
                                ' Dimension 0 is the variable itself and 1 to 3 are breakpoint
                                ' axes. Any other value is kept in the hidden column and gets a
                                ' blank label.
                                Select Case Ris.Dimension
                                    Case 0
                                        DimensionIndex_STR = sC_var
                                    Case 1
                                        DimensionIndex_STR = sC_BP1
                                    Case 2
                                        DimensionIndex_STR = sC_BP2
                                    Case 3
                                        DimensionIndex_STR = sC_BP3
                                    Case Else
                                        DimensionIndex_STR = ""
                                End Select

                                Dim mOffset As Integer
                                mOffset = IndiceDimensione
                                oDataTable.Rows.Add(New Object() {Ris.factoryName, Ris.tableName, TabellaContainer, DimensionIndex_INT, DimensionIndex_STR, Ris.Descriptor, mOffset})
                            Next
                        End If
                        ' The DataSource is set even when the list is empty, so a scaling with no
                        ' users shows an empty grid instead of the previous scaling's objects.
                        ScalingRelatedObjectsList.DataSource = oDataTable
                        ScalingRelatedObjectsList.Columns("FactoryName").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                        ScalingRelatedObjectsList.Columns("TableName").Visible = False
                        ScalingRelatedObjectsList.Columns("TableTranslatedName").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing)
                        ScalingRelatedObjectsList.Columns("DimensionIndex").Visible = False
                        ' The dimension label column gets an empty header text.
                        ScalingRelatedObjectsList.Columns("DimensionIndexTranslatedName").HeaderText = ""

                        ScalingRelatedObjectsList.Columns("Descriptor").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing)
                        ScalingRelatedObjectsList.Columns("Offset").HeaderText = GetLangItem("frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing)

                        ' FactoryName takes whatever width the fixed and cell-sized columns leave
                        ' over.
                        ScalingRelatedObjectsList.Columns("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

                        ScalingRelatedObjectsList.Columns("TableTranslatedName").Width = 70

                        ScalingRelatedObjectsList.Columns("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                        ScalingRelatedObjectsList.Columns("Offset").Width = 60

                        ' The second pass relies on each list item having added exactly one grid
                        ' row, in list order, so rowsAdded is the grid index of the matching row.
                        rowsAdded = -1
                        For Each Ris As _RelatedScaling In LISTA_SCALING_RELATED_OBJECTS
                            rowsAdded += 1
                            ' A row is greyed when its Descriptor is neither empty nor the current
                            ' calibration type ID. For example, if the current type is "A", rows
                            ' with "A" or "" keep their colour and a row with "B" turns grey.
                            Dim scalingCorretto As Boolean = (Ris.Descriptor = CommonModule.CurrentCalibrationTypeID Or Ris.Descriptor = "")
                            If Not scalingCorretto Then
                                ScalingRelatedObjectsList.Rows(rowsAdded).DefaultCellStyle.BackColor = Color.Gray
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' Failures are only written to the debug output. The grid is still made visible
                ' below, with whatever content it had reached.
                SuperDebugPrint("catch " & ex.Message)
            End Try
        End If

        ScalingRelatedObjectsList.Visible = True
    End Sub


    ''' <summary>Loads the scaling currently selected in the navigator and refreshes every dependent panel.</summary>
    Public Sub CaricaDatiScala()
        ' The layout is adjusted even when no project is open; the data panels are filled only
        ' when one is.
        RegolaLayoutScalature()

        If IsProjectOpen Then
            ' The texts are filled before the type and limits so that VerificaLimiti works on
            ' values that already belong to the current scaling.
            AssegnaTestiScaling()
            AssegnaTipoScalatura()
            VerificaLimiti()
            AggiornaListaScalingCollegati()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>Sets the scaling type radio buttons according to the current scaling's <c>Type</c> cell.</summary>
    Public Sub AssegnaTipoScalatura()
        If IsProjectOpen Then
            ' The row is taken from List at Position instead of Current, and the Count guard keeps
            ' an empty list from being indexed. Type 2 checks the second button; 1 and any other
            ' value check the first.
            If GetScalingsControl().ScalingsNavigator.BindingSource.List.Count > 0 Then
                Dim row As DataRow = CType(GetScalingsControl().ScalingsNavigator.BindingSource.List(GetScalingsControl().ScalingsNavigator.BindingSource.Position), DataRowView).Row
                Select Case CInt(row("Type"))
                    Case 1
                        SCALINGTYPE_1.Checked = True
                        SCALINGTYPE_2.Checked = False
                    Case 2
                        SCALINGTYPE_1.Checked = False
                        SCALINGTYPE_2.Checked = True
                    Case Else
                        SCALINGTYPE_1.Checked = True
                        SCALINGTYPE_2.Checked = False
                End Select
            End If
        End If
    End Sub

    ''' <summary>Pushes the current scaling's <c>G1 / O1 / G2 / O2</c> values and breakpoint settings into the textboxes.</summary>
    Public Sub AssegnaTestiScaling()
        If IsProjectOpen Then
            If ScalingsNavigator.BindingSource.Current IsNot Nothing Then
                ' blockEvt returns its previous state, which is passed back after the writes, so a
                ' caller that had already blocked events stays blocked.
                Dim sendevt As Boolean = blockEvt(True)
                SCALING_G1.Text = NUM_to_STRINGA_decimali_significativi(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("G1"), 10, ".")
                SCALING_O1.Text = NUM_to_STRINGA_decimali_significativi(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("O1"), 10, ".")
                SCALING_G2.Text = NUM_to_STRINGA_decimali_significativi(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("G2"), 10, ".")
                SCALING_O2.Text = NUM_to_STRINGA_decimali_significativi(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("O2"), 10, ".")

                ' The breakpoint count and range mode are copied from the row unformatted, unlike
                ' the four coefficients above.
                SCALING_LIMIT_BPCOUNT.Text = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("EquiSpacedBPCount")
                SCALING_LIMIT_BPRANGE.Text = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("RangeCorrectionModeForEquiSpacedBP")

                ' The scaling description is rebuilt from the four textboxes just filled and the
                ' row's Type.
                frmS.AggiornaDescrizioneScalatura(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row("Type"))
                blockEvt(sendevt)
            End If
        End If
    End Sub

    Private Sub Scalings_Navigator_Aggiungi_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scalings_Navigator_Aggiungi.Click
        ' Without the CalibrationScalings table the button does nothing.
        Dim tableName = "CalibrationScalings"
        If Not DeviceDataSet.Tables.Contains(tableName) Then
            Exit Sub
        End If
        Dim G1 As Double = 0
        Dim O1 As Double = 0
        Dim G2 As Double = 0
        Dim O2 As Double = 0
        ' The first ID is built from type 1 with all four coefficients at 0. It is recomputed from
        ' the edited values after the dialog.
        Dim id As String = FORMULA_TEXT_ID_SCALING_get(1, G1, O1, G2, O2, "", 0, 0, 0)
        ' NewRow does not add the row to the table; that happens only after confirmation and a
        ' unique name, so a cancel leaves the table unchanged.
        Dim row As DataRow = DeviceDataSet.Tables(tableName).NewRow
        row("ID") = id
        row("Type") = 1
        row("LimitType") = "0"
        row("LimitMode") = 0
        row("RangeCorrectionModeForEquiSpacedBP") = 0
        row("EquiSpacedBPCount") = 0
        row("G1") = G1
        row("O1") = O1
        row("G2") = G2
        row("O2") = O2
        Dim formScalingEdit As FrmScalingEdit = New FrmScalingEdit
        ' The shared DatiScalatura must hold the row and mode 1 before Inizializza runs, because
        ' the dialog edits that same row.
        frmS.DatiScalatura.RigaSelezionata = row
        frmS.DatiScalatura.Modalita = 1
        formScalingEdit.Inizializza()
        ' The global dialog-active flag is set for the modal dialog and then returned to its
        ' previous value, not simply cleared.
        Dim bSuperInsert As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        formScalingEdit.ShowDialog(frmDeviceEditor)
        SharedVars.extern_DialogIsActive = bSuperInsert
        If frmS.DatiScalatura.ConfermaModifiche Then
            ' The proposed name is derived from the coefficients as edited in the dialog.
            id = FORMULA_TEXT_ID_SCALING_get(1, CDbl(frmS.DatiScalatura.RigaSelezionata("G1")), CDbl(frmS.DatiScalatura.RigaSelezionata("O1")), CDbl(frmS.DatiScalatura.RigaSelezionata("G2")), CDbl(frmS.DatiScalatura.RigaSelezionata("O2")), "", 0, 0, 0)
            Dim inputKey As String = id
            Dim percorsoFileIntero As String
            Dim err As Boolean
            ' The prompt repeats until the name is free. A cancel or an empty answer leaves
            ' without adding the row.
            Do
                Dim badChars() As String = {}
                ' Prompt 12 asks the name; keys take the listed characters and are stored
                ' upper-cased. The proposal is the ID derived from the edited values.
                inputKey = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 12, badChars, id, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", err, False).ToUpper
                If err Then Exit Sub
                If inputKey = "" Then
                    Exit Sub
                End If
                ' The answer can contain only letters, digits, '_' and '-', so it can be placed
                ' between quotes in the filter expression.
                percorsoFileIntero = "ID='" & inputKey & "'"
                If uTrovaRecord("CalibrationScalings", percorsoFileIntero, inputKey, "") Then
                    Dim msgArgs() As String = {""}
                    ' Message 11 is shown for a name that already exists, and the loop then asks
                    ' again.
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, msgArgs)
                Else
                    Exit Do
                End If
            Loop
            frmS.DatiScalatura.RigaSelezionata("ID") = inputKey
            DeviceDataSet.Tables(tableName).Rows.Add(frmS.DatiScalatura.RigaSelezionata)
            ' The navigator moves to Rows.Count - 1, the index of the row that was just appended
            ' to the table.
            GetScalingsControl().ScalingsNavigator.BindingSource.Position = DeviceDataSet.Tables(tableName).Rows.Count - 1
            ' The new row is loaded into the panels, the editor is updated, and the toolbar
            ' buttons are re-enabled now that the list has at least one row.
            CaricaDatiScala()
            AggiornaEditor()
            AbilitaPulsantiScaling()
        End If
    End Sub
#Region "Controlli Navigator Scaling"
    ''' <summary>
    ''' This handler and the three below follow one pattern: the edited box is checked against the
    ''' current row by ValidaCampoScalatura, then VerificaLimiti re-evaluates the limits.
    ''' </summary>
    Private Sub SCALING_LIMIT_CODE_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SCALING_LIMIT_CODE.TextChanged
        Dim eventRow As DataRow = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
        frmS.ValidaCampoScalatura(eventRow, SCALING_LIMIT_CODE, False, "", False, False)
        VerificaLimiti()
    End Sub

    Private Sub SCALING_LIMIT_MODE_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SCALING_LIMIT_MODE.TextChanged
        Dim eventRow As DataRow = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
        frmS.ValidaCampoScalatura(eventRow, SCALING_LIMIT_MODE, False, "", False, False)
        VerificaLimiti()
    End Sub

    Private Sub SCALING_LIMIT_BPCOUNT_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SCALING_LIMIT_BPCOUNT.TextChanged
        Dim eventRow As DataRow = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
        frmS.ValidaCampoScalatura(eventRow, SCALING_LIMIT_BPCOUNT, False, "", False, False)
        VerificaLimiti()
    End Sub

    Private Sub SCALING_LIMIT_BPRANGE_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SCALING_LIMIT_BPRANGE.TextChanged
        Dim eventRow As DataRow = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
        frmS.ValidaCampoScalatura(eventRow, SCALING_LIMIT_BPRANGE, False, "", False, False)
        VerificaLimiti()
    End Sub

    Private Sub SCALING_ID_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SCALING_ID.TextChanged
        ' While navigation is under way the ID change is ignored, because the navigation step
        ' loads the scaling itself.
        If SpostamentoInCorso Then Exit Sub
        CaricaDatiScala()
    End Sub

    Private Sub cerca_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)
    End Sub

    ''' <summary>
    ''' Enter in the search box starts GeneralControlFind on ScalingsNavigator with the typed text;
    ''' other keys are ignored.
    ''' </summary>
    Private Sub RICERCATO_Scaling_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Scaling.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        If KeyCode = System.Windows.Forms.Keys.Enter Then
            GeneralControlFind(RICERCATO_Scaling.Text, ScalingsNavigator)
        End If
    End Sub

    Private Sub ScalingsControl_VisibleChanged(sender As Object, e As EventArgs)
        ' When the control becomes visible, the buttons are enabled from the row count before the
        ' current scaling is loaded.
        If Me.Visible Then
            AbilitaPulsantiScaling()
            CaricaDatiScala()
        End If
    End Sub
    ''' <summary>
    ''' Delete, delete-unused, edit and rename need at least one scaling. With none, the coefficient
    ''' boxes are cleared here because AssegnaTestiScaling fills them only when there is a current
    ''' row.
    ''' </summary>
    Private Sub AbilitaPulsantiScaling()
        If frmDeviceEditor IsNot Nothing Then
            If GetScalingsControl().ScalingsNavigator IsNot Nothing Then
                If GetScalingsControl().ScalingsNavigator.BindingSource IsNot Nothing Then
                    Scalings_Navigator_Elimina.Enabled = (GetScalingsControl().ScalingsNavigator.BindingSource.Count > 0)
                    Scalings_Navigator_EliminaInutilizzati.Enabled = (GetScalingsControl().ScalingsNavigator.BindingSource.Count > 0)
                    Button_Edit_Scaling.Enabled = (GetScalingsControl().ScalingsNavigator.BindingSource.Count > 0)
                    BUTTON_CHANGESCALINGNAME.Enabled = (GetScalingsControl().ScalingsNavigator.BindingSource.Count > 0)
                    If GetScalingsControl().ScalingsNavigator.BindingSource.Count = 0 Then
                        SCALING_G1.Text = ""
                        SCALING_G2.Text = ""
                        SCALING_O1.Text = ""
                        SCALING_O2.Text = ""
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub BUTTON_CHANGESCALINGNAME_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BUTTON_CHANGESCALINGNAME.Click
        Dim AllowedChars() As String = {}
        Dim checkCancelled As Boolean
        ' Prompt 22 asks the new name (prompt 12 when adding). The answer is
        ' upper-cased before validation.
        Dim CondId_answer As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 22, AllowedChars, SCALING_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", checkCancelled, False).ToUpper

        ' A cancelled or empty answer leaves the name unchanged; otherwise validanuovonomescaling
        ' receives the upper-cased answer.
        If checkCancelled Then Exit Sub
        If CondId_answer = "" Then Exit Sub
        validanuovonomescaling(CondId_answer)
    End Sub
    Private Sub Scalings_Navigator_text_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Scalings_Navigator_text.TextChanged
        If Not ScalingsNavigator.BindingSource Is Nothing Then
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a row in the related-objects grid calls AttivaOggetto.
    ''' </summary>
    Private Sub RelatedObjectsList_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScalingRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub

#End Region
End Class
End Namespace
