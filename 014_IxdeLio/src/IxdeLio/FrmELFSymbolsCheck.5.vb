' Keeps the selected database record of the symbols-check form in step with its ELF variable.
' AggiornaUIDaDatabase reads the record shown in CurrentTableGrid into the shared globale settings
' and the form controls, then calls AggiornaDatabase(True), which only lines up the size display.
' A full AggiornaDatabase call copies the edited name, size, address and sign back into the bound
' DataRow. It then applies Type and monotonicity rules for each table, refreshes symbols and saves
' the row. NomeErrato and RecordConErroreNomeELFCheck test whether a record's FactoryName is found
' in the ELF data, and ChiarisciMessaggiSuErrori places the current record within
' ErrorRecordIndexes.
Imports DorroLio

Imports ECTLowClassLibrary

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    ''' <summary>
    ''' Grid row index of the record being worked on; set by AggiornaUIDaDatabase and by
    ''' RecordConErroreNomeELFCheck, and looked up in ErrorRecordIndexes by
    ''' ChiarisciMessaggiSuErrori.
    ''' </summary>
    Private CurrentRecordIndex As Integer
    ''' <summary>
    ''' Grid row indexes of records with errors, read from position 1 up to UBound; position 0 is
    ''' never read, so UBound is the error count. It must hold an array before
    ''' ChiarisciMessaggiSuErrori runs, because UBound needs one.
    ''' </summary>
    Private ErrorRecordIndexes As Integer()

    ''' <summary>
    ''' Writes the form's state for the current record into the DataRow behind MyObjectsNavigator
    ''' and saves it; with justcheck = True only the UseMaxSize display part runs and the row is not
    ''' changed. Names are read from the grid's current row but written to the bound row, so both
    ''' must be the same record.
    ''' </summary>
    Public Sub AggiornaDatabase(Optional ByVal justcheck As Boolean = False)

        ' With no rows there is no current record in the BindingSource to cast.
        If CurrentTableGrid.Rows.Count = 0 Then Return

        Dim row As DataRow
        row = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

        'x gestione arraygrande
        If row.Table.Columns.Contains("UseMaxSize") = True Then
            ' The row takes the flag chosen on the form; in check mode this is skipped, so showing
            ' a record leaves it untouched.
            If CBool(row("UseMaxSize")) <> globale.UseMaxSize AndAlso Not justcheck Then
                row("UseMaxSize") = globale.UseMaxSize
            End If
        End If

        'x gestione arraygrande
        If globale.UseMaxSize = True Then

            ' With UseMaxSize the whole array is used: the scrollbar is pinned to its Maximum and
            ' the size label shows ELFVarSize times that count, e.g. 4 bytes × 25 gives "100".
            If ArrayPortionScrollbar.Value <> ArrayPortionScrollbar.Maximum Then
                ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
            End If

            If SizeLab.Text <> Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value)) Then
                SizeLab.Text = Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value))
            End If

            'x cambio aspetto ad array di grandi dimensioni
            'x mostra il nome della variabile diverso x ogni posizione dell'array
            SistemaAspettoArrayPortionScrollBarESize()

        End If

        ' Check only (a record shown): the size is shown, the record is neither changed nor saved.
        If justcheck Then Return

        Dim NameErrors As Boolean = False
        Dim GraphErrors As Boolean = False
        Dim FlagSignedOrType As Boolean = False
        Dim UseFromFile As Boolean

        ' A changed name resets MinGraph and MaxGraph when the old name began with "-", then
        ' stores the new name and the IsArray flag.
        If CStr(row("FactoryName")) <> NewName.Text Then
            If CStr(row("FactoryName")).StartsWith("-") Then
                row("MinGraph") = 0
                row("MaxGraph") = 0
            End If
            row("FactoryName") = NewName.Text
            NameErrors = True
            If row.Table.Columns.Contains("IsArray") Then row("IsArray") = globale.IsArray
            ' Joins the grid's per-language names and descriptions, plus ASAPName, for languages 0
            ' to extern_UltimoIndicelingua, only to learn whether any text is present.
            Dim tmpvalue As String = ""
            For i As Integer = 0 To SharedVars.extern_UltimoIndicelingua
                If row.Table.Columns.Contains("VarNameL" & Trim(Str(i))) Then tmpvalue &= CStr(CurrentTableGrid.CurrentRow.Cells("VarNameL" & Trim(Str(i))).Value)
                If row.Table.Columns.Contains("DescL" & Trim(Str(i))) Then tmpvalue &= CStr(CurrentTableGrid.CurrentRow.Cells("DescL" & Trim(Str(i))).Value)
                If row.Table.Columns.Contains("ASAPName") Then tmpvalue &= CStr(CurrentTableGrid.CurrentRow.Cells("ASAPName").Value)
            Next

            Dim DoNonUpdateAll As Boolean = False
            ' If some text is present the user is asked with message 82. Answering No, or having
            ' no text at all, makes every existing VarNameL, DescL and ASAPName column take the
            ' new name, while Yes leaves them as they are.
            If tmpvalue <> "" Then
                Dim items_auto(-1) As String
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 82, items_auto) = MsgBoxResult.No Then DoNonUpdateAll = True
            Else
                DoNonUpdateAll = True
            End If
            If DoNonUpdateAll = True Then
                For i As Integer = 0 To SharedVars.extern_UltimoIndicelingua
                    If row.Table.Columns.Contains("VarNameL" & Trim(Str(i))) Then row("VarNameL" & Trim(Str(i))) = NewName.Text
                    If row.Table.Columns.Contains("DescL" & Trim(Str(i))) Then row("DescL" & Trim(Str(i))) = NewName.Text
                    If row.Table.Columns.Contains("ASAPName") Then row("ASAPName") = NewName.Text
                Next
            End If
        End If


        ' Set only when the single-element size changes; the calibration cases use it to refresh
        ' symbols from the ELF data.
        UseFromFile = False

        If row.Table.Columns.Contains("NByte") Then
            ' NByte may not exceed ELFVarSize times the scrollbar's element count: with ELFVarSize
            ' 4 and value 10, a label of 64 is cut to 40 before it is stored.
            If Val(SizeLab.Text) > globale.ELFVarSize * ArrayPortionScrollbar.Value Then SizeLab.Text = Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value))
            If CInt(row("NByte")) <> Val(SizeLab.Text) Then
                row("NByte") = Val(SizeLab.Text)
            End If

        End If


        If row.Table.Columns.Contains("NByteSingleValue") Then
            If CInt(row("NByteSingleValue")) <> globale.ELFVarSize Then
                row("NByteSingleValue") = globale.ELFVarSize
                UseFromFile = True
            End If
        End If

        If row.Table.Columns.Contains("Address") Then
            If CStr(row("Address")) <> globale.ELFVarAddress Then
                row("Address") = globale.ELFVarAddress
            End If
        End If

        ' Signed and ELFVarType both come from ELFVarSignChar, the first through
        ' globale.ELFVarIsSigned.
        If row.Table.Columns.Contains("Signed") Then
            If CBool(row("Signed")) <> globale.ELFVarIsSigned(globale.ELFVarSignChar) Then
                row("Signed") = globale.ELFVarIsSigned(globale.ELFVarSignChar)
            End If
        End If

        If row.Table.Columns.Contains("ELFVarType") Then
            If CInt(row("ELFVarType")) <> globale.ELFVarSignChar Then
                row("ELFVarType") = globale.ELFVarSignChar
            End If
        End If

        ' The Type rules for each table run after the sizes above are written, so NByte and
        ' NByteSingleValue already hold the new values here.
        Select Case CurrentTable.TableName
            Case "Channels"
                Dim KnownVar As Boolean = IsFactoryNameInElfFile(CStr(row("FactoryName")))
                Dim OldType As Integer = CInt(row("Type"))
                Dim UpdatedTypeDependingOnSize As Integer
                ' A byte array (total size differs from a 1-byte element) keeps Type 512, 768,
                ' 1024 or 1280 and turns any other Type into 1024; e.g. NByte 8, NByteSingleValue
                ' 1 and Type 0 give 1024.
                If CInt(row("NByte")) <> CInt(row("NByteSingleValue")) _
                    And CInt(row("NByteSingleValue")) = 1 Then
                    Select Case OldType
                        Case 512
                            UpdatedTypeDependingOnSize = 512
                        Case 768
                            UpdatedTypeDependingOnSize = 768
                        Case 1024
                            UpdatedTypeDependingOnSize = 1024

                        Case 1280
                            UpdatedTypeDependingOnSize = 1280

                        Case Else
                            UpdatedTypeDependingOnSize = 1024
                    End Select
                    If CInt(row("Type")) <> UpdatedTypeDependingOnSize Then row("Type") = UpdatedTypeDependingOnSize
                Else
                    ' Otherwise a Type is derived from the sign code (2 gives 256, anything else
                    ' 0), but it is written only when the old Type is negative.
                    Select Case globale.ELFVarSignChar
                        Case 1
                            UpdatedTypeDependingOnSize = 0

                        Case 2
                            UpdatedTypeDependingOnSize = 256

                        Case 3
                            UpdatedTypeDependingOnSize = 0

                        Case Else
                            UpdatedTypeDependingOnSize = 0
                    End Select

                End If
                'se tipo è minore di 0 allora il canale è bit e SeveralBit non apporta modifiche (con integer da 4 byte)
                If OldType < 0 Then
                    'se è un tipo bitN quello attuale (tipo<0) e l'aggiornamento MB non indica variazioni, allora ricalcola tipo relativo a varsize
                    If CInt(row("Type")) <> UpdatedTypeDependingOnSize Then row("Type") = UpdatedTypeDependingOnSize
                End If

                ' KnownVar, taken from the new FactoryName, is passed to the channel check.
                GestoreDb.VerificaCanale(Impostazioni.SoloControllo, row, False, KnownVar)

            Case "CalibrationValues"

                'multistream
                Dim istreamset = 1
                ' A Type of 0 is treated as stream 1 and is written back as 1 below.
                Dim candidatecurrentstream As Integer = CInt(row("Type"))
                If candidatecurrentstream = 0 Then candidatecurrentstream = istreamset
                Dim currentstream As Integer = candidatecurrentstream

                If CInt(row("NByte")) <> CInt(row("NByteSingleValue")) _
                    And CInt(row("NByteSingleValue")) = 1 Then
                    ' For a byte array, Types 50 and 6 are kept; otherwise the record becomes 50
                    ' if no row of the table has Type 50 yet, else 6. E.g. Type 1, NByte 8 and
                    ' NByteSingleValue 1, with another row already at 50, give 6.
                    If candidatecurrentstream = 50 Or candidatecurrentstream = 6 Then
                        'tutto ok
                    Else
                        Dim flagfoundaxis As Boolean = False
                        For Each r As DataRow In row.Table.Rows
                            If CInt(r("Type")) = 50 Then
                                flagfoundaxis = True
                                Exit For
                            End If
                        Next
                        If Not flagfoundaxis Then
                            currentstream = 50
                        Else
                            currentstream = 6
                        End If
                    End If

                End If

                If CInt(row("Type")) <> currentstream Then row("Type") = currentstream
                ' Only Types 1 and 10 refresh symbols here, and only when the element size
                ' changed; Types 6 and 50 do nothing extra.
                Select Case CInt(row("Type"))
                    Case 6, 50
                    Case 1
                        If UseFromFile = True Then globale.AggiornaSimboli(row)
                    Case 10
                        If UseFromFile = True Then globale.AggiornaSimboli(row)
                End Select


                GestoreDb.VerificaCalibrazione(row, False, False)


            Case "CalibrationSharedAxes"

                Dim candidatecurrentstream As Integer = CInt(row("Type"))
                ' Shared axes, curves and maps take a zero Type from the TYPES_LIST selection, and
                ' a zero monotonicity becomes 1.
                Dim istreamset = CInt(TYPES_LIST.SelectedValue)
                If candidatecurrentstream = 0 Then
                    If CInt(row("Type")) <> istreamset Then row("Type") = istreamset
                End If

                If UseFromFile = True Then globale.AggiornaSimboli(row)
                If CInt(row("BreakPoint1_Monotonicity")) = 0 Then row("BreakPoint1_Monotonicity") = 1
                GestoreDb.VerificaCalibrazione(row, False, False)

            Case "CalibrationCurves"

                Dim candidatecurrentstream As Integer = CInt(row("Type"))
                Dim istreamset = CInt(TYPES_LIST.SelectedValue)
                If candidatecurrentstream = 0 Then
                    If CInt(row("Type")) <> istreamset Then row("Type") = istreamset
                End If

                If UseFromFile = True Then globale.AggiornaSimboli(row)

                If CInt(row("BreakPoint1_Monotonicity")) = 0 Then row("BreakPoint1_Monotonicity") = 1

                GestoreDb.VerificaCalibrazione(row, False, False)


            Case "CalibrationMaps"

                Dim candidatecurrentstream As Integer = CInt(row("Type"))
                Dim istreamset = CInt(TYPES_LIST.SelectedValue)
                If candidatecurrentstream = 0 Then
                    If CInt(row("Type")) <> istreamset Then row("Type") = istreamset
                End If

                If UseFromFile = True Then globale.AggiornaSimboli(row)

                If CInt(row("BreakPoint1_Monotonicity")) = 0 Then row("BreakPoint1_Monotonicity") = 1
                If CInt(row("BreakPoint2_Monotonicity")) = 0 Then row("BreakPoint2_Monotonicity") = 1

                GestoreDb.VerificaCalibrazione(row, False, False)

            Case "CalibrationCuboids"

                Dim candidatecurrentstream As Integer = CInt(row("Type"))
                ' Cuboids take a zero Type from TabCorrente.TipoSalvataggioPredefinito instead of
                ' the list selection.
                Dim istreamset = TabCorrente.TipoSalvataggioPredefinito
                If candidatecurrentstream = 0 Then
                    row("Type") = istreamset
                End If

                If UseFromFile = True Then globale.AggiornaSimboli(row)

                If CInt(row("BreakPoint1_Monotonicity")) = 0 Then row("BreakPoint1_Monotonicity") = 1
                If CInt(row("BreakPoint2_Monotonicity")) = 0 Then row("BreakPoint2_Monotonicity") = 1

                GestoreDb.VerificaCalibrazione(row, False, False)

            Case "CalibrationTypes"

            Case "CalibrationLimits"
                Dim currenttype As Integer
                Try
                    currenttype = CInt(row("Type"))
                Catch ex As Exception
                    currenttype = TabCorrente.TipoSalvataggioPredefinito 'forza valore di default se type in Db entra in un overflow (-32768 invece di 32768).
                End Try

                ' Only Types 12–20 and 22–30 are kept; any other, e.g. 21 or 0, is replaced by
                ' TabCorrente.TipoSalvataggioPredefinito.
                Select Case currenttype

                    Case 12 To 20, 22 To 30

                        row("Type") = currenttype

                    Case Else

                        row("Type") = TabCorrente.TipoSalvataggioPredefinito

                End Select

            Case Else

        End Select

        ' Symbols are refreshed for every table before the row is saved, so calibration cases that
        ' already called AggiornaSimboli run it a second time.
        Dim rowX = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        globale.AggiornaSimboli(rowX)

        'aggiorna
        GestoreDb.SalvaRiga(True, rowX, rowX.Table.DataSet, False)

    End Sub

    ''' <summary>
    ''' Selects a grid record by index, stores it in CurrentRecordIndex and returns True when its
    ''' trimmed FactoryName fails NomeErrato. The index wraps by one grid length only: with 10 rows,
    ''' -1 becomes 9 and 10 becomes 0, so valid input runs from -10 to 19.
    ''' </summary>
    Public Function RecordConErroreNomeELFCheck(ByVal IndiceDtb As Integer, ByRef factoryname As String) As Boolean

        factoryname = ""
        If IndiceDtb < CurrentTableGrid.Rows.Count Then
            If IndiceDtb < 0 Then IndiceDtb += CurrentTableGrid.Rows.Count
        Else
            IndiceDtb -= CurrentTableGrid.Rows.Count
        End If
        CurrentRecordIndex = IndiceDtb
        factoryname = Trim(CType(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("FactoryName").Value, String))
        Return NomeErrato(factoryname)
    End Function

    ''' <summary>
    ''' Returns True for an error: an empty name, a name Naviga2 does not find (PItemFind stays -1),
    ''' or a found name that differs from NomeDtb. The search depth and parent flag depend on the
    ''' table: Channels use 8 without parent, CalibrationValues 4 without parent, and all others 2
    ''' with parent.
    ''' </summary>
    Public Function NomeErrato(ByVal NomeDtb As String) As Boolean

        Dim PItemFind As Integer = -1
        Dim first_symbol As Boolean = False
        Dim all_symbols As Boolean = False
        Dim TipoSalvato As String = ""
        Dim LocFactoryName As String = ""

        If NomeDtb <> "" Then
            'esiste variabile elfa related with current datarow

            Dim DataElementChild As ElfClass.ELFChildType
            DataElementChild = New ElfClass.ELFChildType With {.NewName = ""}
            Dim depth_parent As Boolean = True
            Dim depth_ainiziare As Integer = 2
            Dim currentTableInModify As String = CurrentTable.TableName
            Select Case currentTableInModify
                Case "Channels"
                    depth_ainiziare = 8
                    depth_parent = False
                Case "CalibrationValues"
                    depth_ainiziare = 4
                    depth_parent = False
            End Select

            ElfClassObject.Naviga2(NomeDtb, depth_parent, depth_ainiziare, PItemFind, LocFactoryName, DataElementChild)

            If PItemFind = -1 Then
                Return True
            Else
                If LocFactoryName <> NomeDtb Then
                    Return True
                End If
            End If
        Else
            Return True
        End If
        Return False 'ritorna false, non c'è errore

    End Function

#Region " FUNZIONI DI AGGIORNAMENTO UI DA DB"

    ''' <summary>
    ''' Loads the current grid record into globale and the form controls, then runs AggiornaDatabase
    ''' in check-only mode. With KeepTheSameSearchString the text already in NewName is kept rather
    ''' than replaced by the record's FactoryName.
    ''' </summary>
    Public Sub AggiornaUIDaDatabase(Optional ByVal KeepTheSameSearchString As Boolean = False)

        If CurrentTableGrid.Enabled = False Then Exit Sub
        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

        CurrentRecordIndex = CurrentTableGrid.CurrentRow.Index
        ' An index past the last row falls back to row 0, which also becomes the grid's current
        ' cell.
        If CurrentRecordIndex >= CurrentTableGrid.Rows.Count Then
            CurrentRecordIndex = 0
            CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(0).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
        End If
        AggiornaIndicatori()

        ' The flags are cleared first, so a record without IsArray or UseMaxSize columns does not
        ' inherit them from the previous record. The visibility checks run after IsArray is read
        ' but before UseMaxSize is, and enabling is checked again once UseMaxSize is known.
        globale.IsArray = False
        globale.UseMaxSize = False    'proprietà globale

        frmELFSymbolsCheck_UseMaxSize.Visible = False

        If CurrentTableGrid.Columns.Contains("IsArray") Then
            If CBool(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("IsArray").Value) Then
                globale.IsArray = True
            End If
        End If
        VerificavisibilityUseMaxSize()
        VerificaVisibilityArrayPortionScrollBar()
        VerificaAbilitazioneArrayPortionScrollBar()


        'x gestione arraygrande
        If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
            globale.UseMaxSize = CBool(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("UseMaxSize").Value)
        End If
        frmELFSymbolsCheck_UseMaxSize.Checked = globale.UseMaxSize
        VerificaAbilitazioneArrayPortionScrollBar()

        ' Sign code: ELFVarType when present; otherwise Signed gives 2 for signed and 1 for
        ' unsigned; 1 when neither column exists.
        If CurrentTableGrid.Columns.Contains("ELFVarType") Then
            globale.ELFVarSignChar = CType(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("ELFVarType").Value, Byte)
        Else
            If CurrentTableGrid.Columns.Contains("Signed") Then
                If CBool(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("Signed").Value) Then
                    globale.ELFVarSignChar = 2
                Else
                    globale.ELFVarSignChar = 1
                End If
            Else
                globale.ELFVarSignChar = 1
            End If
        End If

        ' Every table shown here needs an Address column, which is read without a Contains check.
        globale.ELFVarAddress = CStr(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("Address").Value)

        ' NewName is disabled while its text is set, and its earlier Enabled state is put back
        ' afterwards.
        Dim changeevents = NewName.Enabled
        NewName.Enabled = False
        If KeepTheSameSearchString Then
        Else
            NewName.Text = CStr(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("FactoryName").Value)
        End If
        NewName.Enabled = changeevents


        AggiornaListaVariabili(NewName.Text, False)


        If CurrentTableGrid.Columns.Contains("NByte") Then

            ' The element count is NByte divided by the element size, rounded by CInt, so 40 and 4
            ' give 10. A zero element size leaves the count at 0.
            Dim NByte As Integer = CInt(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("NByte").Value)
            Dim NByteSingleValue As Integer
            Dim TotalArrayElements As Integer

            If CurrentTableGrid.Columns.Contains("NByteSingleValue") Then
                NByteSingleValue = CInt(CurrentTableGrid.Rows(CurrentRecordIndex).Cells("NByteSingleValue").Value)
                If NByteSingleValue > 0 Then TotalArrayElements = CInt(NByte / NByteSingleValue)
                ' When the active ELF list shows exactly one variable, its size replaces the
                ' record's. The structured list also supplies its element count, while the complex
                ' list's count is recomputed from NByte.
                If ListsTabControl.SelectedTab.Name = "Strutturata" Then
                    If ListaStrutturatainVB6.ListaElfa.Rows.Count = 1 Then
                        NByteSingleValue = CInt(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells("NByte").Value)
                        TotalArrayElements = CInt(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells(Structured_Colonna_VAR_ArrayElementsCount).Value)
                    End If
                Else
                    If ListaComplessainVB6.ListaElfa.Rows.Count = 1 Then
                        NByteSingleValue = CInt(ListaComplessainVB6.ListaElfa.Rows(0).Cells("NByte").Value)
                        If NByteSingleValue > 0 Then TotalArrayElements = CInt(NByte / NByteSingleValue)
                    End If
                End If
            Else
                ' Without a NByteSingleValue column the record is one element of NByte bytes. The
                ' exception is a channel of Type 1024, which is read as NByte elements of 1 byte.
                NByteSingleValue = NByte
                If NByteSingleValue > 0 Then TotalArrayElements = CInt(NByte / NByteSingleValue)

                If CurrentTable.TableName = "Channels" Then
                    Dim rowcanale As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                    If CInt(rowcanale("Type")) = 1024 Then
                        'CharasBool nbytesinglevalue=1, nbyte=1;array>1
                        NByteSingleValue = 1
                        TotalArrayElements = CInt(NByte / NByteSingleValue)
                    End If
                    If ListsTabControl.SelectedTab.Name = "Strutturata" Then
                        If ListaStrutturatainVB6.ListaElfa.Rows.Count = 1 Then
                            NByteSingleValue = CInt(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells("NByte").Value)
                            TotalArrayElements = CInt(ListaStrutturatainVB6.ListaElfa.Rows(0).Cells(Structured_Colonna_VAR_ArrayElementsCount).Value)
                        End If
                    Else
                        If ListaComplessainVB6.ListaElfa.Rows.Count = 1 Then
                            NByteSingleValue = CInt(ListaComplessainVB6.ListaElfa.Rows(0).Cells("NByte").Value)
                            If NByteSingleValue > 0 Then TotalArrayElements = CInt(NByte / NByteSingleValue)
                        End If
                    End If
                End If

            End If
            ' The label shows the record's total size; SistemaSizeArray receives the element data
            ' and the position of NewName's variable.
            SizeLab.Text = Trim(Str(NByte))
            Dim nbytearray As Integer = NByte

            SistemaSizeArray(NByteSingleValue, NByte, TotalArrayElements, GetCurrentIndex(NewName.Text), nbytearray)

        Else
            ' Tables without NByte hide the size label.
            SizeLab.Visible = False

        End If

        ' Showing a record runs AggiornaDatabase only as a check: the record is written by Update.
        AggiornaDatabase(True)
        AggiornaTipoInLista()

        ChiarisciMessaggiSuErrori()

    End Sub

    ''' <summary>
    ''' Shows where the current record lies among the error records. The total is
    ''' UBound(ErrorRecordIndexes), and the current position stays "-" unless the record is found.
    ''' E.g. entries 1 to 3 holding 3, 7 and 12, with current record 7, set BarErrori to 2 and the
    ''' total to BarErrori.Maximum.
    ''' </summary>
    Public Sub ChiarisciMessaggiSuErrori()

        LabelErroreCorrente.Text = "-"
        LabelErroriTot.Text = CStr(UBound(ErrorRecordIndexes))

        For ok = 1 To UBound(ErrorRecordIndexes)
            If ErrorRecordIndexes(ok) = CurrentRecordIndex Then
                BarErrori.Value = ok
                LabelErroreCorrente.Text = CStr(BarErrori.Value)
                LabelErroriTot.Text = CStr(BarErrori.Maximum)
                Exit For
            End If
        Next ok

    End Sub

#End Region

End Class
End Namespace
