' Part of the Values_Control user control, which edits rows of the "CalibrationValues" table
' through Values_Navigator and its BindingSource. CambiaRecordSecco is the central refresh: it
' reads the current row and, by element type, sets the ValuesBar items and groups, the group-link
' panel, the field colours and the address colour from the bootloader address limits. It runs only
' while the frmBackTo_BlindUp_Load field and flag_dataSetChanging are both False, and it raises
' the data-set-changing flag while it loads the fields. Grid handlers snapshot the grid before a
' cell edit, compare it afterwards and mark the data as changed. The min/max routines colour limit
' fields red when the editable limits fall outside the absolute ones or cross each other.
Imports ECTCheckSumProvider.CheckSum
Imports CalneZa
Imports CalneZa.StringModule
Imports IxdeLio.Form1


Namespace IxdeLio
Partial Public Class Values_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' While True, CambiaRecordSecco returns without doing anything; the Load handler sets it back
    ''' to False.
    ''' </summary>
    Private frmBackTo_BlindUp_Load As Boolean

    ''' <summary>
    ''' Rebuilds the editor for the row that is current in Values_Navigator. Each nested check must
    ''' pass before any control is touched, so a missing navigator or binding source leaves the
    ''' screen as it is instead of raising an error.
    ''' </summary>
    Public Sub CambiaRecordSecco()

        ' Stops re-entry while the data set is being changed, for example by the
        ' SetFlagDataSetChanging(True) call further down.
        If flag_dataSetChanging Then Exit Sub

        If EditorPanel.Enabled Then
            If StartupModule.ApplicationReady Then
                If Not frmBackTo_BlindUp_Load Then
                    If Me.Values_Navigator IsNot Nothing Then
                        If Me.Values_Navigator.BindingSource IsNot Nothing Then
                            ' With no rows there is nothing to show, so the whole split container
                            ' is hidden rather than showing stale fields.
                            If Me.Values_Navigator.BindingSource.List.Count = 0 Then
                                Me.MainSplitContainer.Visible = False
                            Else

                                ' The value returned here is passed back to SetFlagDataSetChanging
                                ' once the fields are loaded, so the flag stays raised only while
                                ' the controls are filled.
                                Dim temp1 As Boolean = SetFlagDataSetChanging(True)

                                If Not MainSplitContainer.Visible Then MainSplitContainer.Visible = True

                                AggiornaTitoloBarra()

                                ' Item 1 shows the Address column of the current row; its back
                                ' colour is set at the end of this method from the bootloader
                                ' range check.
                                ValuesBar.ChangeItem(1, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Address")))

                                Dim tipoElementoDaDb As String = ""

                                ' LeggiTipo fills tipoElementoDaDb through its ByRef argument with
                                ' the type text of the current record.
                                LeggiTipo(Values_Navigator, tipoElementoDaDb)

                                ' Val returns 0 for text it cannot read, so such text is handled
                                ' as type 0, by the size text and by the cases below.
                                Dim tipoElemento As Integer = CInt(Val(tipoElementoDaDb))
                                ' Item 30 shows the size text that ELFVarSizeToDBType derives from
                                ' the numeric type.
                                Dim tmpstr As String = ELFVarSizeToDBType(tipoElemento)


                                ValuesBar.ChangeItem(30, , tmpstr, , , , , , , , "")

                                ' Types 10 and 50 hide the group panel and disable most items,
                                ' type 6 keeps the groups, and every other type gets the full
                                ' editor with limits, size and validation colours.
                                Select Case tipoElemento

                                    Case 10
                                        Dim subtype = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType"), CheckSumTypeId)

                                        ' A SubType that is not in SubTypeIDList falls back to
                                        ' BootloaderAndOtherStuff. Only in this case 10 branch is
                                        ' the fallback also written back into the row; the other
                                        ' branches use it just for display.
                                        If Not SubTypeIDList.Contains(subtype) Then
                                            subtype = CheckSumTypeId.BootloaderAndOtherStuff
                                            CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType") = subtype
                                        End If
                                        ' Item 31 (the subtype name) is enabled only for type 10;
                                        ' the other branches pass False in the same position.
                                        ValuesBar.ChangeItem(31, , GetSubTypeNameFromId(CInt(subtype)), , , True)
                                        Values_GroupsLayOut.Visible = False
                                        GruppiPanel.BackgroundImage = My.Resources.unavailable_icon20x20
                                        GroupBoxGruppi.Enabled = False
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)
                                        ValuesBar.ChangeItem(8, , , , , False)
                                        ValuesBar.ChangeItem(9, , , , , False)
                                        ValuesBar.ChangeItem(6, , , , , False)
                                        ValuesBar.ChangeItem(4, , , , , False)
                                        ValuesBar.ChangeItem(5, , , , , True)
                                        ValuesBar.ChangeItem(20, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_ScalingID")), , , False)
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)
                                        GroupBoxGruppi.Enabled = False
                                        Values_GroupsLayOut.Visible = False

                                    ' Type 50 follows the type 10 layout, with two differences:
                                    ' the subtype item stays disabled, and item 30 gets the
                                    ' NAMEANDDATEFIELD_CONVENTION tooltip.
                                    Case 50
                                        Dim subtype = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType"), CheckSumTypeId)

                                        If Not SubTypeIDList.Contains(subtype) Then
                                            subtype = CheckSumTypeId.BootloaderAndOtherStuff
                                        End If
                                        ValuesBar.ChangeItem(31, , GetSubTypeNameFromId(CInt(subtype)), , , False)
                                        Dim notUsed As String() = {}
                                        ValuesBar.ChangeItem(30, , , , , , , , , , GetLangItem("ToolTip", "NAMEANDDATEFIELD_CONVENTION", notUsed))
                                        Values_GroupsLayOut.Visible = False
                                        GruppiPanel.BackgroundImage = My.Resources.unavailable_icon20x20
                                        GroupBoxGruppi.Enabled = False
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)
                                        ValuesBar.ChangeItem(8, , , , , False)
                                        ValuesBar.ChangeItem(9, , , , , False)
                                        ValuesBar.ChangeItem(6, , , , , False)
                                        ValuesBar.ChangeItem(4, , , , , False)
                                        ValuesBar.ChangeItem(5, , , , , True)
                                        ValuesBar.ChangeItem(20, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_ScalingID")), , , False)
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)
                                        GroupBoxGruppi.Enabled = False
                                        Values_GroupsLayOut.Visible = False

                                    ' Type 6 enables group 3 and shows the group layout, unlike
                                    ' types 10 and 50. Group 2 stays disabled and items 4, 6, 8
                                    ' and 9 are turned off.
                                    Case 6
                                        Dim subtype = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType"), CheckSumTypeId)

                                        If Not SubTypeIDList.Contains(subtype) Then
                                            subtype = CheckSumTypeId.BootloaderAndOtherStuff
                                        End If
                                        ValuesBar.ChangeItem(31, , GetSubTypeNameFromId(CInt(subtype)), , , False)

                                        GroupBoxGruppi.Enabled = True
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)
                                        ValuesBar.ChangeItem(8, , , , , False)
                                        ValuesBar.ChangeItem(9, , , , , False)
                                        ValuesBar.ChangeItem(6, , , , , False)
                                        ValuesBar.ChangeItem(4, , , , , False)
                                        ValuesBar.ChangeItem(5, , , , , True)
                                        ValuesBar.ChangeItem(20, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_ScalingID")), , , False)
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , True)
                                        Values_GroupsLayOut.Visible = True
                                        GruppiPanel.BackgroundImage = Nothing
                                        GroupBoxGruppi.Enabled = True
                                        LayOut_Main_Split.Panel2Collapsed = False
                                    ' Every other type gets the full editor. Item 8 shows whether
                                    ' the record is an integer. Item 9 shows whether it inherits
                                    ' limits, and that item can be edited only in advanced mode
                                    ' (ModalitaAvanzata).
                                    Case Else

                                        Dim subtype = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("SubType"), CheckSumTypeId)

                                        If Not SubTypeIDList.Contains(subtype) Then
                                            subtype = CheckSumTypeId.BootloaderAndOtherStuff
                                        End If
                                        ValuesBar.ChangeItem(31, , GetSubTypeNameFromId(CInt(subtype)), , , False)

                                        ValuesBar.ChangeItem(8, , CType(CurrentRecordIsInteger(), Object), , , True)
                                        ValuesBar.ChangeItem(9, , CurrentRecordInheritsLimits(), , , ModalitaAvanzata)
                                        GroupBoxGruppi.Enabled = True
                                        ValuesBar.ChangeGroup(2, , False)
                                        ValuesBar.ChangeGroup(3, , False)

                                        Select Case tipoElemento
                                            ' Type 9 has no byte size. Item 5 is forced to show
                                            ' "0", and if the row still holds a nonzero NByte or
                                            ' NByteSingleValue, both are zeroed. The row is then
                                            ' marked as changed, and the size change goes through
                                            ' CambiaNbyteDaEditoreEsterno.
                                            Case 9
                                                ValuesBar.ChangeItem(5, , "0", , False, True)

                                                If CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByte")) <> 0 Or CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByteSingleValue")) <> 0 Then
                                                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByte") = 0
                                                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByteSingleValue") = 0
                                                    SetChangedflag(True)
                                                    CambiaNbyteDaEditoreEsterno()
                                                End If

                                                ValuesBar.ChangeItem(6, , , , , True)
                                                ValuesBar.ChangeItem(4, , , , , True)
                                            ' For the other types, item 5 shows the stored NByte,
                                            ' and items 6 and 4 are disabled.
                                            Case Else
                                                ValuesBar.ChangeItem(5, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByte")), , , True)
                                                ValuesBar.ChangeItem(6, , , , , False)
                                                ValuesBar.ChangeItem(4, , , , , False)

                                        End Select

                                        ' Item 33 turns red when FormatoCorretto rejects the
                                        ' Var_Format text.
                                        If Not FormatoCorretto(CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Format"))) Then
                                            ValuesBar.ChangeItem(33, , , , , , , Color.Red)
                                        Else
                                            ValuesBar.ChangeItem(33, , , , , , , ValuesBar.EnabledControlBackColor)
                                        End If

                                        ' The column name is built from "DescL" plus the
                                        ' LanguageEnum.en value. An empty English description
                                        ' turns item 16 red.
                                        If CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("DescL" & LanguageEnum.en)) = "" Then
                                            ValuesBar.ChangeItem(16, , , , , , , Color.Red)
                                        Else
                                            ValuesBar.ChangeItem(16, , , , , , , ValuesBar.EnabledControlBackColor)
                                        End If
                                        ValuesBar.ChangeItem(20, , CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_ScalingID")), , , True)
                                        ValuesBar.ChangeGroup(2, , True)
                                        ValuesBar.ChangeGroup(3, , True)
                                        Values_GroupsLayOut.Visible = True
                                        GruppiPanel.BackgroundImage = Nothing
                                        GroupBoxGruppi.Enabled = True
                                        LayOut_Main_Split.Panel2Collapsed = False
                                End Select

                                ' This call refreshes the group grid for the current variable.
                                ' After it, the delete-link button is enabled only if a group row
                                ' is selected.
                                ModifyVarGroupLink(Values_Navigator, Values_Groups, "", "")

                                VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0

                                ' Loads every column with the "Var_" prefix of CalibrationValues
                                ' into the editor, and then applies the background styling, both
                                ' for the current record.
                                LoadingCore_MAIN("CalibrationValues", Values_Navigator, Nothing, "Var_")
                                LoadingCore_SetFondoAzzurro("CalibrationValues", Values_Navigator, Nothing, "Var_")


                                ' The flag is restored before the address/size check below runs,
                                ' so that check and any changes it makes happen outside the
                                ' guarded load.
                                SetFlagDataSetChanging(temp1)

                                VerificaIndirizzoESizePerDatabaseNonELF(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                                ' Item 7 (UseMaxSize) is editable only in advanced mode, for a row
                                ' whose table has an IsArray column that is true and that also has
                                ' a UseMaxSize column. In every other case it shows False and is
                                ' disabled.
                                If ModalitaAvanzata Then

                                    If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("IsArray") Then
                                        If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("IsArray") Then

                                            If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("UseMaxSize") Then
                                                ValuesBar.ChangeItem(7, , CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("UseMaxSize")), , , True)
                                            Else
                                                ValuesBar.ChangeItem(7, , False, , , False)
                                            End If

                                        Else
                                            ValuesBar.ChangeItem(7, , False, , , False)
                                        End If

                                    Else
                                        ValuesBar.ChangeItem(7, , False, , , False)
                                    End If


                                Else
                                    ValuesBar.ChangeItem(7, , False, , , False)
                                End If

                                ' Checks whether the byte range of the current variable fits
                                ' inside the bootloader address limits. Only the first limits row
                                ' whose Limiti equals s_IndirizziBootloader is used, because of
                                ' the Exit For.
                                Dim flag_IndirizzoFuoriDalBootloaderArea As Boolean = False

                                Dim rowLimitiDBBootloader As New List(Of NEW_AndOnlyCode_LimitiDati)
                                GetLimitiDBBootloader(rowLimitiDBBootloader)
                                For i As Integer = 0 To rowLimitiDBBootloader.Count - 1
                                    Dim row = rowLimitiDBBootloader(i)
                                    If row.Limiti = s_IndirizziBootloader Then
                                        'indirizzo esadecimale
                                        Dim strIndirizzoComparazione As String = "NByte"
                                        Dim tmprowCampioneBootDefaultValues As DataRow = CType(Values_Navigator.BindingSource.Current, DataRowView).Row
                                        Dim Min As Long = CLng(ValTollerante_EsaDecSeparatori(CStr(tmprowCampioneBootDefaultValues.Item("Address")), False))
                                        ' Max is the last byte covered. For example, an Address
                                        ' parsed to 4096 with NByte 16 gives Max = 4096 + 16 - 1 =
                                        ' 4111, so the range 4096 to 4111 must lie within row.Min
                                        ' to row.Max. An NByte of 0 gives Max one below Min.
                                        Dim Max As Long = Min + CLng(ValTollerante_EsaDecSeparatori(CStr(tmprowCampioneBootDefaultValues.Item(strIndirizzoComparazione)), False)) - 1
                                        If Min < row.Min Or Max > row.Max Then
                                            flag_IndirizzoFuoriDalBootloaderArea = True
                                        End If
                                        Exit For
                                    End If
                                Next


                                ' An out-of-range address paints item 1 red. Otherwise it gets the
                                ' disabled back colour, because the address field is shown
                                ' read-only.
                                If flag_IndirizzoFuoriDalBootloaderArea Then
                                    ValuesBar.ChangeItem(1, , , , , , , Color.Red)
                                Else
                                    ValuesBar.ChangeItem(1, , , , , , , ValuesBar.DisabledControlBackColor)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares the control when it loads. It sets the search tooltip, clears the
    ''' frmBackTo_BlindUp_Load gate so CambiaRecordSecco can run, and initialises the editor before
    ''' the grid and toolbar are set up.
    ''' </summary>
    Private Sub Values_Control_Load(ByVal e As Object, ByVal m As System.EventArgs) Handles MyBase.Load
        cerca.ToolTipText = GetLangItem("frmDeviceEditor", "TXT35", Nothing)
        frmBackTo_BlindUp_Load = False

        InizializzaEditor()

        ' Header-click sorting is turned off for every column, so the grid keeps the row order
        ' given by its data source.
        For Each c As DataGridViewColumn In VALUES_ALL.Columns
            c.SortMode = DataGridViewColumnSortMode.NotSortable
        Next

        ' Groups 6 and 7 are enabled only when CalibrationValues has at least one row.
        ValuesBar.ChangeGroup(7, , DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0)
        ValuesBar.ChangeGroup(6, , DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0)

    End Sub


    ''' <summary>
    ''' Paired with VALUES_ALL_CellEndEdit. The state saved here is what VerificaModificheGriglia
    ''' compares against once the edit ends.
    ''' </summary>
    Private Sub VALUES_ALL_CellBeginEdit(ByVal e As Object, ByVal m As DataGridViewCellCancelEventArgs) Handles VALUES_ALL.CellBeginEdit

        'Faccio la foto degli attributi di ogni record prima della modifica
        SalvaStatoGriglia(VALUES_ALL)

    End Sub


    ''' <summary>
    ''' After an edit, the grid is compared with the saved snapshot and the data is marked as
    ''' changed. A checkbox cell applies the change to the current row and refreshes the tree; any
    ''' other cell is treated as a possible size change. The grid colours are then recalculated.
    ''' </summary>
    Private Sub VALUES_ALL_CellEndEdit(ByVal e As Object, ByVal m As System.Windows.Forms.DataGridViewCellEventArgs) Handles VALUES_ALL.CellEndEdit

        VerificaModificheGriglia(VALUES_ALL)

        SetChangedflag(True)

        ' The sender argument, here named e, is cast to the DataGridView so the edited cell's type
        ' can be checked by its class name.
        If CType(e, Windows.Forms.DataGridView).Rows(m.RowIndex).Cells(m.ColumnIndex).GetType.Name = "DataGridViewCheckBoxCell" Then

            ApplicaModificheRiga(GetRigaCorrente())
            AggiornaAlbero()

        Else
            CambiaNbyteDaEditoreEsterno()
        End If

        AggiornaColoriGriglia(VALUES_ALL)

    End Sub


    ''' <summary>
    ''' Key handling for the grid goes to the shared GestisciTastiGriglia routine.
    ''' </summary>
    Private Sub VALUES_ALL_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles VALUES_ALL.KeyDown
        GestisciTastiGriglia(VALUES_ALL, m)
    End Sub


    ''' <summary>
    ''' Pressing Enter in the search box runs GeneralControlFind on the typed text against
    ''' Values_Navigator.
    ''' </summary>
    Private Sub RICERCATO_Value_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Value.KeyDown
        If m.KeyCode = Keys.Enter Then
            GeneralControlFind(RICERCATO_Value.Text, Values_Navigator)
        End If
    End Sub


    ''' <summary>
    ''' After the values are inherited into the grid, CambiaRecordSecco redraws the editor so it
    ''' shows the new values of the current row.
    ''' </summary>
    Private Sub Values_pulsante_eredita_Click(ByVal e As Object, ByVal m As EventArgs) Handles Values_pulsante_eredita.Click
        EreditaValori("CalibrationValues", VALUES_ALL)

        CambiaRecordSecco()

    End Sub


    ''' <summary>
    ''' Adds a new record to CalibrationValues through the shared AggiungiRecord routine.
    ''' </summary>
    Private Sub Values_Pulsante_Aggiungi_Click(ByVal e As Object, ByVal m As EventArgs) Handles Values_Pulsante_Aggiungi.Click
        AggiungiRecord("CalibrationValues")
    End Sub


    Private Sub SimpleButtonEditRecord_Click()

    End Sub


    ''' <summary>
    ''' When the current record inherits its limits or uses a formula, the editable limits become
    ''' the absolute ones. Var_MinEdit is copied into Var_Min and Var_MaxEdit into Var_Max, each
    ''' only if the two differ. For example, MinEdit 5 against Min 0 sets Min to 5.
    ''' </summary>
    Public Sub RicalcoloMinMax()

        If CurrentRecordInheritsLimits() Or CurrentRecordUsesFormula() Then
            'Minimo e Massimo Assoluti
            Dim Min As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), Double)
            Dim Max As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), Double)

            'Minimo e massimo modificabili dall'utente
            Dim MinEdit As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MinEdit"), Double)
            Dim MaxEdit As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MaxEdit"), Double)

            If Min <> MinEdit Then CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min") = MinEdit
            If Max <> MaxEdit Then CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max") = MaxEdit
        End If

    End Sub

    ''' <summary>
    ''' The flags are misleadingly named: True means the limit is invalid, and it paints item 22
    ''' (minimum) or item 25 (maximum) red.
    ''' </summary>
    Public Sub CheckMinEditMaxEditColors()
        'Here Colors for validation errors are set or reset

        'Minimo e Massimo Assoluti
        Dim Min As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min"), Double)
        Dim Max As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max"), Double)

        'Minimo e massimo modificabili dall'utente
        Dim MinEdit As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MinEdit"), Double)
        Dim MaxEdit As Double = CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MaxEdit"), Double)

        Dim flagMinOK As Boolean = False
        Dim flagMaxOK As Boolean = False

        ' Without a formula, each editable limit must lie within the absolute range. For example,
        ' with Min 0 and Max 100, a MinEdit of -5 or a MaxEdit of 120 is flagged.
        If Not CurrentRecordUsesFormula() Then

            If MinEdit < Min Then flagMinOK = True
            If MinEdit > Max Then flagMinOK = True

            If MaxEdit < Min Then flagMaxOK = True
            If MaxEdit > Max Then flagMaxOK = True

        End If

        ' Crossed editable limits are flagged even when a formula is used. For example, MinEdit 50
        ' with MaxEdit 40 paints both items red.
        If MinEdit > MaxEdit Then
            flagMinOK = True
            flagMaxOK = True
        End If


        If flagMinOK Then
            ValuesBar.ChangeItem(22, , , , , , , Color.Red)
        Else
            ValuesBar.ChangeItem(22, , , , , , , ValuesBar.EnabledControlBackColor)
        End If

        If flagMaxOK Then
            ValuesBar.ChangeItem(25, , , , , , , Color.Red)
        Else
            ValuesBar.ChangeItem(25, , , , , , , ValuesBar.EnabledControlBackColor)
        End If

    End Sub

    ''' <summary>
    ''' The text box version of the limit check. It works on the four boxes passed in rather than on
    ''' the row values: both custom boxes are reset to white and then painted red by the same rules
    ''' as CheckMinEditMaxEditColors.
    ''' </summary>
    Public Sub VerificaMinimoMassimoValue(ByVal minAbs As Windows.Forms.TextBox, ByVal maxAbs As Windows.Forms.TextBox, ByVal minCus As Windows.Forms.TextBox, ByVal maxCus As Windows.Forms.TextBox, ByVal ELFVarType As Byte)

        ' Commas become dots because Val reads only a dot as the decimal separator. For example,
        ' "2,5" becomes "2.5", which Val reads as 2.5.
        Dim tmps1 As String = (minCus.Text.Replace(",", "."))
        Dim minc As Double = Val(tmps1)

        Dim tmps2 As String = (maxCus.Text.Replace(",", "."))
        Dim maxc As Double = Val(tmps2)

        minCus.BackColor = Color.White
        maxCus.BackColor = Color.White

        ' For an inherited or formula record, the absolute boxes take the custom text. The
        ' absolute-range checks below then compare the custom values with themselves.
        If CurrentRecordInheritsLimits() Or CurrentRecordUsesFormula() Then
            minAbs.Text = minCus.Text
            maxAbs.Text = maxCus.Text
        End If


        'Verifico Minimo e Massimo Custom
        Dim mina As Double
        Try
            mina = Val(minAbs.Text.Replace(",", "."))
        Catch
            mina = CType(0, Double)
        End Try

        Dim maxa As Double
        Try
            maxa = Val(maxAbs.Text.Replace(",", "."))
        Catch
            maxa = CType(0, Double)
        End Try

        ' The range checks run only when Var_FormulaID is empty. For example, with absolute limits
        ' 0 and 10, a custom maximum of 12 turns maxCus red.
        If CType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_FormulaID"), String) = "" Then 'Non verifico nulla se uso la formula


            If minc < mina Then minCus.BackColor = Color.Red
            If minc > maxa Then minCus.BackColor = Color.Red

            If maxc < mina Then maxCus.BackColor = Color.Red
            If maxc > maxa Then maxCus.BackColor = Color.Red

        End If


        ' A custom minimum above the custom maximum marks both boxes red, whatever the formula
        ' setting.
        If minc > maxc Then
            minCus.BackColor = Color.Red
            maxCus.BackColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Keeps the remove-link button enabled only while at least one linked group row is selected.
    ''' </summary>
    Private Sub Values_Groups_SelectionChanged(ByVal e As Object, ByVal m As EventArgs) Handles Values_Groups.SelectionChanged
        VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0

    End Sub

    ''' <summary>
    ''' Keeps the add-link button enabled only while at least one available group row is selected.
    ''' </summary>
    Private Sub VALUES_AvailableGroups_SelectionChanged(ByVal e As Object, ByVal m As EventArgs) Handles VALUES_AvailableGroups.SelectionChanged

        VALUES_AggiungiLinkAGruppo.Enabled = VALUES_AvailableGroups.SelectedRows.Count > 0

    End Sub

End Class
End Namespace
