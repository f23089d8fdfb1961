' Refreshes an array editor's side bar (ArrayBar) and its list of allowed types whenever the
' navigator's current record changes. CambiaRecordSecco checks several guards, then picks the
' recordsets to refresh from _codTipo (0 to 3) and calls AggiornaTipoInListaArray before filling
' fields, highlights and sizes. It then copies the current row's columns into bar items and checks
' the row's address span against one entry-point region, marking bar item 1 in error when the span
' falls outside it. Two pieces of shared state, EditorGeneral.StopCambiaRecord and the
' ImpostaBlocco lock, are set during the refresh and reset in a Finally block, so a nested call
' returns early and the lock state from before the call is restored.
Imports System.Data.OleDb, System.Drawing, System.Xml, System.Collections.Generic
Imports ValnoTix
Imports DevComponents.DotNetBar, DevComponents.DotNetBar.Controls
Imports System.Windows.Forms
Imports DevComponents.Editors
Imports TALDARIO
Imports ManagingEditors
Imports DeviceDatabase
Imports ArrayEditors
Imports EditorLanguages

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    'variabile booleana che indica se è avvenuto un cambiamento di 
    'una variabile non legata al mynavigator
    Dim CambiamentoNonNavigatorVariabile As Boolean



    ''' <summary>
    ''' Entry point for refreshing everything tied to the navigator's current row. Nothing happens
    ''' unless every nested guard holds: StopCambiaRecord off, no ASAP3 file being read,
    ''' CalibrationsItem enabled, navigator initialized, no pending non-navigator change, and a
    ''' navigator with a binding source. With an empty list it only hides the splitter.
    ''' </summary>
    Public Sub CambiaRecordSecco()
        ' The refresh sets StopCambiaRecord to True below, so any nested call made while the
        ' refresh runs returns here at once instead of refreshing again.
        If EditorGeneral.StopCambiaRecord Then
            Exit Sub
        End If
        ' No refresh happens while DeviceGlobals.ReadingAsap3File is set. The bar and fields are
        ' left as they are until a later call.
        If DeviceGlobals.ReadingAsap3File Then
            Exit Sub
        End If

        ' Each If in this chain must pass. A missing navigator or binding source ends the call
        ' quietly, without touching the splitter or the bar.
        If ArrayGlobals.CalibrationsItem.Enabled Then 'per fare test sulla bar porre il piccolo a false
            If Navigator_inizializzato Then
                If Not CambiamentoNonNavigatorVariabile Then
                    If Not MyNavigator Is Nothing Then
                        If Not MyNavigator.BindingSource Is Nothing Then
                            ' An empty list hides the splitter and skips everything else. That
                            ' includes the range check and the final address verification, which
                            ' both read BindingSource.Current.
                            If MyNavigator.BindingSource.List.Count = 0 Then
                                MainSplitter.Visible = False
                            Else
                                Dim PreviousLock As Boolean
                                ' ImpostaBlocco returns the lock state it replaces. The Finally
                                ' block passes that value back, so a caller that already held the
                                ' lock still holds it after this call returns.
                                PreviousLock = EditorGeneral.ImpostaBlocco(True)
                                Try

                                ' When Navigator_text is disabled, the whole field and bar refresh
                                ' is skipped. The entry-point range check after End If still runs.
                                If Navigator_text.Enabled Then
                                    ' Set before the first ChangeItem call, so calls back into
                                    ' this method during the refresh exit at the first guard. The
                                    ' Finally block also clears it if anything below throws.
                                    EditorGeneral.StopCambiaRecord = True

                                    'make splitter visible if hidden (for volat and ram 0 with zero objects...
                                    If Not MainSplitter.Visible Then
                                        MainSplitter.Visible = True
                                    End If

                                    ' Bar item 1 receives the row's Address as a string. CStr on a
                                    ' DBNull value would throw, and the Finally block would then
                                    ' still restore the flag and lock.
                                    ArrayBar.ChangeItem(1, Nothing, _
                                                        CStr(CType(MyNavigator.BindingSource.Current, DataRowView).Item("Address")), _
                                                        Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                                    Dim Type As Integer
                                    ' _codTipo selects which recordsets are refreshed. Case 0 uses
                                    ' VariableArrayRecordset, case 1 uses Var_Array plus
                                    ' CalibrationArray, case 2 uses Var_Map plus two breakpoint
                                    ' sets, and case 3 uses Var_Cuboid plus three. Any other value
                                    ' skips this block, but the bar items below are still
                                    ' refreshed.
                                    Select Case Me._codTipo
                                        Case 0
                                            ' The type list is rebuilt first in every case, so it
                                            ' matches the row's current NbyteSingleValue before
                                            ' popola_campi_vettore fills the fields.
                                            AggiornaTipoInListaArray()

                                            Type = CType(MyNavigator.BindingSource.Current, DataRowView).Item("Type")
                                            ' Fills the fields from the navigator and Groups. The
                                            ' delete-group link is then enabled only if at least
                                            ' one Groups row is selected.
                                            popola_campi_vettore(MyNavigator, Groups)
                                            eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                                            ' The prefix passed with the recordset names its field
                                            ' group. Case 0 has a single recordset and uses
                                            ' "BreakPoint1_".
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.VariableArrayRecordset, "BreakPoint1_")

                                            ' The highlight and spin-edit refreshes read the same
                                            ' recordset that was just updated, so they must follow
                                            ' AggiornaVariabiliModificabiliBpArray.
                                            HighlightChangedField(ArrayGlobals.VariableArrayRecordset)
                                            SpinEditChangedField(ArrayGlobals.VariableArrayRecordset)
                                            RicalcolaSize()
                                            ' Case 0 loads combo types from
                                            ' LoadingSharedAxesRecordset against the
                                            ' CalibrationSharedAxes table. RicalcolaSize runs just
                                            ' before it.
                                            ComboTypeChangedField(ArrayGlobals.LoadingSharedAxesRecordset, DeviceDataSet.Tables("CalibrationSharedAxes"))

                                        Case 1
                                            AggiornaTipoInListaArray()
                                            Type = CType(MyNavigator.BindingSource.Current, DataRowView).Item("Type")

                                            ' notequispaced defaults to False. It only takes a row
                                            ' value when the EquiSpaced column exists.
                                            Dim EditingLB, notequispaced As Boolean
                                            EditingLB = True : notequispaced = False
                                            ' Only tables that have an EquiSpaced column reach the
                                            ' Type check and bar item 10.
                                            If (CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("EquiSpaced")) Then
                                                ' notequispaced holds the row's EquiSpaced value as
                                                ' read, with no inversion.
                                                notequispaced = CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("EquiSpaced")
                                                Select Case Type
                                                    Case 7, 8 'LBArray
                                                        ' For Type 7 or 8 with EquiSpaced True, the row is
                                                        ' written back as False, the grid is refreshed, and
                                                        ' ArrayBar1IsClicked runs. Example: Type 7 with
                                                        ' EquiSpaced True sends False to item 10, while Type
                                                        ' 2 with EquiSpaced True sends True.
                                                        If notequispaced Then
                                                            CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("EquiSpaced") = False
                                                            notequispaced = False
                                                            EditingLB = False
                                                            ' The grid refresh follows the row write, so the
                                                            ' grid shows the forced False value.
                                                            EditorGeneral.RefreshGridLBArray(True)
                                                            ArrayBar1IsClicked()
                                                        End If
                                                End Select
                                                ' Item 10 gets the value after the forcing step
                                                ' above. When the column is missing, this call is
                                                ' skipped and item 10 keeps whatever it held before.
                                                ArrayBar.ChangeItem(10, Nothing, _
                                                                    CBool(notequispaced), _
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                            Else
                                                EditingLB = False
                                            End If

                                            popola_campi_vettore(MyNavigator, Groups)

                                            eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                                            ' Case 1 updates two recordsets in turn:
                                            ' Var_ArrayRecordset with "Var_", then
                                            ' CalibrationArrayRecordset with "BreakPoint1_".
                                            ' VarTypeChangedField runs only for the Var_ set.
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.Var_ArrayRecordset, "Var_")

                                            HighlightChangedField(ArrayGlobals.Var_ArrayRecordset)
                                            SpinEditChangedField(ArrayGlobals.Var_ArrayRecordset)
                                            VarTypeChangedField(ArrayGlobals.Var_ArrayRecordset)

                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.CalibrationArrayRecordset, "BreakPoint1_")

                                            HighlightChangedField(ArrayGlobals.CalibrationArrayRecordset)
                                            SpinEditChangedField(ArrayGlobals.CalibrationArrayRecordset)
                                            RicalcolaSize()
                                            ' Case 1 loads combo types from LoadingCurvesRecordset
                                            ' against the CalibrationCurves table.
                                            ComboTypeChangedField(ArrayGlobals.LoadingCurvesRecordset, DeviceDataSet.Tables("CalibrationCurves"))

                                        Case 2
                                            AggiornaTipoInListaArray()

                                            Type = CType(MyNavigator.BindingSource.Current, DataRowView).Item("Type")

                                            ' Unlike case 1, case 2 passes EquiSpaced to item 10
                                            ' unchanged and never rewrites the row.
                                            If (CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("EquiSpaced")) Then
                                                ArrayBar.ChangeItem(10, Nothing, _
                                                                    CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("EquiSpaced")), _
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                            End If

                                            popola_campi_vettore(MyNavigator, Groups)
                                            eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                                            ' Case 2 refreshes the value recordset first, then
                                            ' each breakpoint set with its own prefix. Only the
                                            ' value set gets VarTypeChangedField.
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.Var_MapRecordset, "Var_")

                                            HighlightChangedField(ArrayGlobals.Var_MapRecordset)
                                            SpinEditChangedField(ArrayGlobals.Var_MapRecordset)
                                            VarTypeChangedField(ArrayGlobals.Var_MapRecordset)

                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint1_MapRecordset, "BreakPoint1_")
                                            HighlightChangedField(ArrayGlobals.BreakPoint1_MapRecordset)
                                            SpinEditChangedField(ArrayGlobals.BreakPoint1_MapRecordset)

                                            ' The second breakpoint set repeats the same
                                            ' three-step update as the first.
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint2_MapRecordset, "BreakPoint2_")
                                            HighlightChangedField(ArrayGlobals.BreakPoint2_MapRecordset)
                                            SpinEditChangedField(ArrayGlobals.BreakPoint2_MapRecordset)
                                            RicalcolaSize()
                                            ' Case 2 loads combo types from LoadingMapsRecordset
                                            ' against the CalibrationMaps table.
                                            ComboTypeChangedField(ArrayGlobals.LoadingMapsRecordset, DeviceDataSet.Tables("CalibrationMaps"))

                                        ' Case 3 follows case 2, with one more breakpoint set
                                        ' (BreakPoint3_CuboidRecordset).
                                        Case 3
                                            AggiornaTipoInListaArray()
                                            Type = CType(MyNavigator.BindingSource.Current, DataRowView).Item("Type")

                                            If (CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("EquiSpaced")) Then
                                                ArrayBar.ChangeItem(10, Nothing, _
                                                                    CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("EquiSpaced")), _
                                                                    Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                            End If

                                            popola_campi_vettore(MyNavigator, Groups)
                                            eliminaLinkAGruppo.Enabled = (Groups.SelectedRows.Count > 0)
                                            ' The Var_ prefix and VarTypeChangedField are kept for
                                            ' the value recordset only, as in cases 1 and 2.
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.Var_CuboidRecordset, "Var_")

                                            HighlightChangedField(ArrayGlobals.Var_CuboidRecordset)
                                            SpinEditChangedField(ArrayGlobals.Var_CuboidRecordset)
                                            VarTypeChangedField(ArrayGlobals.Var_CuboidRecordset)

                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint1_CuboidRecordset, "BreakPoint1_")
                                            HighlightChangedField(ArrayGlobals.BreakPoint1_CuboidRecordset)
                                            SpinEditChangedField(ArrayGlobals.BreakPoint1_CuboidRecordset)

                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint2_CuboidRecordset, "BreakPoint2_")
                                            HighlightChangedField(ArrayGlobals.BreakPoint2_CuboidRecordset)
                                            SpinEditChangedField(ArrayGlobals.BreakPoint2_CuboidRecordset)

                                            ' The third breakpoint set uses the prefix
                                            ' "BreakPoint3_" and finishes the per-recordset
                                            ' refresh before RicalcolaSize.
                                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint3_CuboidRecordset, "BreakPoint3_")
                                            HighlightChangedField(ArrayGlobals.BreakPoint3_CuboidRecordset)
                                            SpinEditChangedField(ArrayGlobals.BreakPoint3_CuboidRecordset)
                                            RicalcolaSize()
                                            ' Case 3 loads combo types from
                                            ' LoadingCuboidsRecordset against the
                                            ' CalibrationCuboids table.
                                            ComboTypeChangedField(ArrayGlobals.LoadingCuboidsRecordset, DeviceDataSet.Tables("CalibrationCuboids"))

                                    End Select

                                    '*********************************************
                                    'Aggiornamento della barra a fianco; si aggiorna leggendo i dati dal datasource collegato al navigatore
                                    'in condizioni di solo movimento del navigatore, la barra viene aggiornata senza spargimenti di dati
                                    '(non serve piazzare dei listeners sull'evento di movimento del navigatore)
                                    If MyNavigator.BindingSource.List.Count > 0 Then
                                        ' The name and description columns are chosen by appending
                                        ' SharedVars.extern_Selected_Language to the column
                                        ' prefix. Example: a language value of 2 reads VarNameL2
                                        ' and DescL2. Both values go through StringaNonNull before
                                        ' reaching the bar.
                                        ArrayBar.ChangeItem(15, Nothing, _
                                         CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "VarNameL" & SharedVars.extern_Selected_Language), _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ArrayBar.ChangeItem(16, Nothing, _
                                                             CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "DescL" & SharedVars.extern_Selected_Language), _
                                                            Nothing, Nothing, _
                                                            Nothing, Nothing, Nothing, _
                                                            Double.NaN, Double.NaN, Nothing)

                                        ' When the table has an ASAPName column, item 17 gets its
                                        ' value with True as the sixth argument. Otherwise it gets
                                        ' Nothing with False.
                                        If CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAPName") Then
                                            ArrayBar.ChangeItem(17, Nothing, _
                                                                CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "ASAPName"), _
                                                                Nothing, Nothing, CType(True, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                        Else
                                            ArrayBar.ChangeItem(17, Nothing, _
                                                                Nothing, _
                                                                Nothing, Nothing, CType(False, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                        End If

                                        ' ASAP3UsesELFAddress follows the same pattern for item
                                        ' 18. Without the column, item 18 gets False with a False
                                        ' sixth argument.
                                        If CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAP3UsesELFAddress") Then
                                            ArrayBar.ChangeItem(18, Nothing, _
                                                                CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("ASAP3UsesELFAddress")), _
                                                                Nothing, Nothing, CType(True, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                        Else
                                            ArrayBar.ChangeItem(18, Nothing, _
                                                                CBool(False), _
                                                                Nothing, Nothing, CType(False, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                        End If

                                        ArrayBar.ChangeItem(70, Nothing, _
                                                            CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Notes"), _
                                                            Nothing, Nothing, _
                                                            Nothing, Nothing, Nothing, _
                                                            Double.NaN, Double.NaN, Nothing)


                                        ArrayBar.ChangeItem(0, Nothing, _
                                                            CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "FactoryName"), _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ' NByte and OffsetByte go to items 5 and 3 as strings, so
                                        ' an empty column value passes through StringaNonNull
                                        ' rather than CBool or CByte.
                                        ArrayBar.ChangeItem(5, Nothing, _
                                                            CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "NByte"), _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ArrayBar.ChangeItem(3, Nothing, _
                                                            CalneZa.StringModule.StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "OffsetByte"), _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ' Signed is read through CBool, and ELFVarType through
                                        ' CByte on the next call. A DBNull in either column would
                                        ' throw, leaving cleanup to the Finally block.
                                        ArrayBar.ChangeItem(8, Nothing, _
                                                            CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("Signed")), _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


                                        ' Item 9 gets True only when ELFVarType equals 3. Example:
                                        ' 3 gives True, and 2 gives False. Both branches below
                                        ' then send item 9 another call.
                                        ArrayBar.ChangeItem(9, Nothing, _
                                                            CByte(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("ELFVarType")) = 3, _
                                                            Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        ' Without ASAP2, items 7 and 9 both get False with a False
                                        ' sixth argument. Item 60 and CheckExportToAsap2_Method
                                        ' are skipped.
                                        If Not EnableAsap2 Then
                                            'rimuovo exportable e usemaxsize bar e menu
                                            ArrayBar.ChangeItem(7, Nothing, _
                                                                False, _
                                                                Nothing, Nothing, CType(False, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                            ArrayBar.ChangeItem(9, Nothing, _
                                                                False, _
                                                                Nothing, Nothing, CType(False, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                Double.NaN, Double.NaN, Nothing)
                                        Else
                                            ' CheckExportToAsap2_Method runs before item 60 is set
                                            ' from the Exportable column.
                                            CheckExportToAsap2_Method()
                                            ArrayBar.ChangeItem(60, Nothing, _
                                                                CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("Exportable")), _
                                                                Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                                            ' Item 7 follows the UseMaxSize column when it exists
                                            ' (sixth argument True). Otherwise it gets Nothing
                                            ' with False.
                                            If CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("UseMaxSize") Then
                                                ArrayBar.ChangeItem(7, Nothing, _
                                                                    CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("UseMaxSize")), _
                                                                    Nothing, Nothing, CType(True, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                    Double.NaN, Double.NaN, Nothing)
                                            Else
                                                ArrayBar.ChangeItem(7, Nothing, _
                                                                    Nothing, _
                                                                    Nothing, Nothing, CType(False, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                      Double.NaN, Double.NaN, Nothing)
                                            End If

                                            ' With ASAP2 enabled, item 9 gets a second call with
                                            ' Nothing as value and True as the sixth argument.
                                            ' This comes after the ELFVarType value was sent
                                            ' above.
                                            ArrayBar.ChangeItem(9, Nothing, _
                                                                Nothing, _
                                                                Nothing, Nothing, CType(True, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                                  Double.NaN, Double.NaN, Nothing)
                                        End If


                                        ' Item 61 is refreshed from Open whether or not ASAP2 is
                                        ' enabled. It is the last bar update before the stop flag
                                        ' is cleared.
                                        ArrayBar.ChangeItem(61, Nothing, _
                                                            CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("Open")), _
                                                            Nothing, Nothing, CType(True, System.Nullable(Of Boolean)), Nothing, Nothing, _
                                                            Double.NaN, Double.NaN, Nothing)
                                    End If
                                    '*********************************************

                                    EditorGeneral.StopCambiaRecord = False

                                End If

                                ' The range check below runs on every call that reaches the Try
                                ' block, even when Navigator_text is disabled.
                                Dim Out_of_Range As Boolean = False
                                Dim AllRec As New List(Of EditorGeneral.EntryPoint_Data)
                                ' GetEntryPointRecords fills AllRec. If it returns no records, the
                                ' loop is skipped, Out_of_Range stays False, and item 1 is shown
                                ' as not in error.
                                EditorGeneral.GetEntryPointRecords(AllRec)
                                For i As Integer = 0 To AllRec.Count - 1
                                    Dim Rec As EditorGeneral.EntryPoint_Data = AllRec(i)

                                    ' Only the first record whose ident_name equals
                                    ' ArrayGlobals.NameELF_KF is checked, and Exit For ends the
                                    ' loop there. Later records with the same name are ignored.
                                    If Rec.ident_name = ArrayGlobals.NameELF_KF Then
                                        Dim fieldNameF As String = "NByte"
                                        ' Reads the current row again, because the field refresh
                                        ' above may have run only partly, or not at all, when
                                        ' Navigator_text is disabled.
                                        Dim tmp0 As System.Data.DataRow = CType(MyNavigator.BindingSource.Current, System.Data.DataRowView).Row
                                        Dim Indirizzo As String = CStr(tmp0.Item("Address"))
                                        Dim startaddr_Long, endaddr_Long As Long
                                        Dim errorOccured As Boolean = False
                                        'L'editor mantiene anche interi in esadecimale per gli indirizzi var

                                        startaddr_Long = CType(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(Indirizzo, errorOccured), Long)
                                        ' The end address starts equal to the start, and the
                                        ' parsed NByte length is added to make an inclusive end.
                                        ' The errorOccured flags are reset but not read afterwards
                                        ' in this block.
                                        endaddr_Long = startaddr_Long
                                        Dim lung As String = CStr(tmp0.Item(fieldNameF))

                                        errorOccured = False
                                        ' Example: Address 0x1000 (4096) with NByte 8 gives an end
                                        ' of 4103. With a region of 4096 to 4100, the end exceeds
                                        ' End_addr_4Hex and the span is out of range.
                                        endaddr_Long += CType(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(lung, errorOccured), Long) - 1 '- 1 , altrimenti length appiccica 
                                        'fietro start + length (in bytes) al primo indirizzo disponibile al turno in cui si applica il contatore
                                        If startaddr_Long < Rec.Start_addr_4Hex Or endaddr_Long > Rec.End_addr_4Hex Then
                                            ' The span is out of range if it starts before
                                            ' Start_addr_4Hex or ends after End_addr_4Hex. A span
                                            ' lying exactly on both bounds is in range.
                                            Out_of_Range = True
                                        End If
                                        Exit For
                                    End If

                                Next

                                ' Item 1 is set in both branches, so an error mark left by a
                                ' previous record is cleared when the new record fits.
                                If Out_of_Range Then
                                    ArrayBar.SetItemIsInError(1, True) 'rosso
                                Else
                                    ArrayBar.SetItemIsInError(1, False) 'nero
                                End If


                                Finally
                                    ' Runs even if a cast or ChangeItem call throws, so later
                                    ' record changes are not blocked by a stale StopCambiaRecord.
                                    ' The Finally block also hands back the lock state saved at
                                    ' the start.
                                    EditorGeneral.StopCambiaRecord = False
                                    EditorGeneral.ImpostaBlocco(PreviousLock)
                                End Try
                                ' Runs after the lock is restored and outside the Try, so
                                ' exceptions from it skip no cleanup. It is reached only when the
                                ' list is non-empty.
                                VerificaIndirizzoESizePerDatabaseNonELF_array(CType(MyNavigator.BindingSource.Current, DataRowView).Row)
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the type list for the current _codTipo from the row's NbyteSingleValue, but only
    ''' when EnableAsap2 is set. It then shows the name of the type typed in ArrayTypeJocker in bar
    ''' item 30. It reads BindingSource.Current, so callers need a current row.
    ''' </summary>
    Public Sub AggiornaTipoInListaArray()

        If Navigator_inizializzato Then
            If EnableAsap2 Then
                ' Convert.ToInt32 on a DBNull value would throw, so NbyteSingleValue must hold a
                ' number. The values 1 and 2 pick narrower ID sets, and every other value falls to
                ' Case Else.
                Select Case Convert.ToInt32(CType(MyNavigator.BindingSource.Current, DataRowView).Row.Item("NbyteSingleValue"))
                    Case 1
                        Select Case Me._codTipo
                            Case 0
                                ' Each filter keeps rows of Type CalibrationObjectType whose ID is
                                ' in a fixed list, then reloads the type list from that dataset.
                                ' Example: NbyteSingleValue 2 with _codTipo 1 keeps IDs 04, 64 and
                                ' 74.
                                FilterTable("(Type='CalibrationObjectType') AND (ID='60')", _dsTipiVariabileArray)
                                FillTypeLlist(_dsTipiVariabileArray)
                            Case 1
                                ' The width-1 lists for _codTipo 1 and 2 hold IDs that never
                                ' appear in the width-2 lists, so switching NbyteSingleValue swaps
                                ' the whole set.
                                FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='07' OR ID='62' OR ID='67' OR ID='72')", _dsTipiArray1D)
                                FillTypeLlist(_dsTipiArray1D)
                            Case 2
                                FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='08' OR ID='63' OR ID='68' OR ID='73' OR ID='73')", _dsTipiArray2D)
                                FillTypeLlist(_dsTipiArray2D)
                            Case 3
                                FilterTable("(Type='CalibrationObjectType') AND (ID='03')", _dsTipiArrayHibrid)
                                FillTypeLlist(_dsTipiArrayHibrid)

                        End Select
                    Case 2
                        Select Case Me._codTipo
                            Case 0
                                FilterTable("(Type='CalibrationObjectType') AND (ID='61')", _dsTipiVariabileArray)
                                FillTypeLlist(_dsTipiVariabileArray)
                            Case 1
                                FilterTable("(Type='CalibrationObjectType') AND (ID='04' OR ID='64' OR ID='74')", _dsTipiArray1D)
                                FillTypeLlist(_dsTipiArray1D)
                            Case 2
                                FilterTable("(Type='CalibrationObjectType') AND (ID='05' OR ID='65' OR ID='75')", _dsTipiArray2D)
                                FillTypeLlist(_dsTipiArray2D)
                            Case 3
                                FilterTable("(Type='CalibrationObjectType') AND (ID='05')", _dsTipiArrayHibrid)
                                FillTypeLlist(_dsTipiArrayHibrid)
                        End Select
                    ' Any other width gets the union of the width-1 and width-2 lists for the same
                    ' _codTipo. Example: _codTipo 1 gets 02, 04, 07, 62, 64, 67, 72 and 74.
                    Case Else
                        Select Case Me._codTipo
                            Case 0
                                FilterTable("(Type='CalibrationObjectType') AND (ID='60' OR ID='61')", _dsTipiVariabileArray)
                                FillTypeLlist(_dsTipiVariabileArray)
                            Case 1
                                FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='62' OR ID='64' OR ID='67' OR ID='72' OR ID='74')", _dsTipiArray1D)
                                FillTypeLlist(_dsTipiArray1D)
                            Case 2
                                FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='63' OR ID='65' OR ID='68' OR ID='73' OR ID='75')", _dsTipiArray2D)
                                FillTypeLlist(_dsTipiArray2D)
                            Case 3
                                FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", _dsTipiArrayHibrid)
                                FillTypeLlist(_dsTipiArrayHibrid)
                        End Select
                End Select
            End If

            ' Runs whether or not ASAP2 is enabled. Example: the text "7" pads to "07" and CInt
            ' gives 7, while an empty text pads to "00" and gives 0. Non-numeric text makes CInt
            ' throw.
            Dim Filtro As String
            Filtro = ArrayTypeJocker.Text
            Filtro = Filtro.PadLeft(2, "0"c)

            ' Item 30 gets the name that get_name_type returns for the padded, converted code.
            ArrayBar.ChangeItem(30, Nothing, _
                                get_name_type(CInt(Filtro)), _
                                Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub


End Class
End Namespace
