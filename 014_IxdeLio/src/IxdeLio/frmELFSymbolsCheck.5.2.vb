' Keeps the record selected in the grid in step with the shared `SessionHelpers.ArraySettings`,
' the size and name controls, and the ELF symbol lookup. `AggiornaUIDaDatabase` copies the record
' into the settings and controls, then calls `AggiornaDatabase(True)` so that only the size
' display is adjusted. A plain `AggiornaDatabase()` writes the settings and the edited name back
' into the bound `DataRow` and then fixes its `Type` by the rules of the current table.
' `ErrorCount` checks every row through `RecordConErroreNomeELFCheck` and `NomeErrato` and fills
' the 1-based `ErrorRowIndices`, which `ChiarisciMessaggiSuErrori` then searches for
' `CurrentRowIndex`.
Imports BRISATIXTabOrder
Imports ECTSCLibrary2

Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
  Inherits System.Windows.Forms.Form

  Public Sub AggiornaDatabase(Optional ByVal justcheck As Boolean = False)

    If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

    ' The row comes from the navigator's binding source, but the lookalike names further down are
    ' read from the grid's current row, so both must point at the same record.
    Dim lcR As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

    If lcR.Table.Columns.Contains("UseMaxSize") Then
      ' When `justcheck` is set, the stored `UseMaxSize` is left untouched; the scrollbar and size
      ' label below are still aligned.
      If CBool(lcR("UseMaxSize")) <> SessionHelpers.ArraySettings.UseMaxSize AndAlso Not justcheck Then
        lcR("UseMaxSize") = SessionHelpers.ArraySettings.UseMaxSize
      End If
    End If


    ' With `UseMaxSize` on, the size is the full array, e.g. 4 bytes per value with the scrollbar
    ' at 8 gives "32". `Trim(Str(...))` drops the leading space that `Str` puts before positive
    ' numbers, so the comparison with the label text is exact.
    If SessionHelpers.ArraySettings.UseMaxSize Then
      If ArrayPortionScrollbar.Value <> ArrayPortionScrollbar.Maximum Then
        ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
      End If

      If SizeLab.Text <> Trim(Str(SessionHelpers.ArraySettings.NByteSingleValue * ArrayPortionScrollbar.Value)) Then
        SizeLab.Text = Trim(Str(SessionHelpers.ArraySettings.NByteSingleValue * ArrayPortionScrollbar.Value))
      End If

      SistemaAspettoArrayPortionScrollBarESize()
    End If

    ' Check only (a record shown): the size is shown, the record is neither changed nor saved.
    If justcheck Then Exit Sub


    Dim FactoryNameChanged As Boolean = False
    Dim CambiatoElementoNelloStorico As Boolean = False
    Dim StructData_FormatChanged As Boolean = False

    ' A rename sets `IsArray` and may overwrite the per-language names. A row whose old name
    ' starts with "-" also has `MinGraph` and `MaxGraph` reset to 0.
    If CStr(lcR("FactoryName")) <> NewName.Text Then
      If CStr(lcR.Item("FactoryName")).StartsWith("-") Then
        lcR.Item("MinGraph") = 0
        lcR.Item("MaxGraph") = 0
      End If
      lcR.Item("FactoryName") = NewName.Text
      FactoryNameChanged = True

      If lcR.Table.Columns.Contains("IsArray") Then
        lcR.Item("IsArray") = SessionHelpers.ArraySettings.IsArray
      End If

      'cerco se ci sono symbol lookalike da aggiornare
      Dim SymbolLookalike As String: SymbolLookalike = ""
      ' This gathers every `VarNameL<n>` and `DescL<n>` for languages 0 to `MaxLanguageIndex`,
      ' plus `ASAPName`, only to learn whether any of them holds text.
      For x As Integer = 0 To SettingsRoot.AppContext.MaxLanguageIndex
        Dim s As String = "VarNameL" & Trim(Str(x))

        If lcR.Table.Columns.Contains(s) Then
          SymbolLookalike &= CStr(CurrentTableGrid.CurrentRow.Cells(s).Value)
        End If

        s = "DescL" & Trim(Str(x))

        If lcR.Table.Columns.Contains(s) Then
          SymbolLookalike &= CStr(CurrentTableGrid.CurrentRow.Cells(s).Value)
        End If

        s = "ASAPName"

        If lcR.Table.Columns.Contains(s) Then
          SymbolLookalike &= CStr(CurrentTableGrid.CurrentRow.Cells(s).Value)
        End If

      Next

      Dim RenameSymbolLookalikes As Boolean = False
      ' The names are overwritten when they are all empty, or when the user answers No to the
      ' question.
      If SymbolLookalike <> "" Then
        Dim risp() As String = {}
        If UiHelpers.MessageHelper.ShowMessage(Localization.LanguageCatalog.LookalikeConflictsQuestion, Localization.LanguageCatalog.LookalikeConflictsTitle, AppState.ProjectContext.OwnerForm, MsgBoxStyle.YesNo, 82, risp) = MsgBoxResult.No Then
          RenameSymbolLookalikes = True
        End If
      Else
        RenameSymbolLookalikes = True
      End If

      ' Every existing `VarNameL<n>`, `DescL<n>` and `ASAPName` column receives the new factory
      ' name.
      If RenameSymbolLookalikes Then
        For x As Integer = 0 To SettingsRoot.AppContext.MaxLanguageIndex
          Dim s As String = "VarNameL" & Trim(Str(x))

          If lcR.Table.Columns.Contains(s) Then
            lcR.Item(s) = NewName.Text
          End If

          s = "DescL" & Trim(Str(x))

          If lcR.Table.Columns.Contains(s) Then
            lcR.Item(s) = NewName.Text
          End If

          s = "ASAPName"

          If lcR.Table.Columns.Contains(s) Then
            lcR.Item(s) = NewName.Text
          End If
        Next

      End If

    End If


    Dim NByteChanged As Boolean = False


    If lcR.Table.Columns.Contains("NByte") Then
      ' The label value is capped to bytes per value times the scrollbar position, e.g. 40 with 4
      ' × 8 becomes 32, before it is stored as `NByte`.
      If Val(SizeLab.Text) > SessionHelpers.ArraySettings.NByteSingleValue * ArrayPortionScrollbar.Value Then
        SizeLab.Text = Trim(Str(SessionHelpers.ArraySettings.NByteSingleValue * ArrayPortionScrollbar.Value))
      End If

      If CInt(lcR.Item("NByte")) <> Val(SizeLab.Text) Then
        lcR.Item("NByte") = Val(SizeLab.Text)
      End If
    End If


    ' `NByteChanged` is set only here, when the bytes per value differ. The `NByte` write above
    ' does not set it, and later `MyTypeManagement` calls depend on this flag.
    If lcR.Table.Columns.Contains("NByteSingleValue") Then
      If CInt(lcR.Item("NByteSingleValue")) <> SessionHelpers.ArraySettings.NByteSingleValue Then
        lcR.Item("NByteSingleValue") = SessionHelpers.ArraySettings.NByteSingleValue
        NByteChanged = True
      End If
    End If


    If lcR.Table.Columns.Contains("Address") Then
      If CStr(lcR.Item("Address")) <> SessionHelpers.ArraySettings.Address Then
        lcR.Item("Address") = SessionHelpers.ArraySettings.Address
      End If
    End If

    If lcR.Table.Columns.Contains("Signed") Then
      ' The `Signed` flag is derived from `ELFVarType` through `IsSignedType` rather than edited
      ' on its own.
      If CBool(lcR.Item("Signed")) <> SessionHelpers.ArraySettings.IsSignedType(SessionHelpers.ArraySettings.ELFVarType) Then
        lcR.Item("Signed") = SessionHelpers.ArraySettings.IsSignedType(SessionHelpers.ArraySettings.ELFVarType)
      End If
    End If


    If lcR.Table.Columns.Contains("ELFVarType") Then
      If CInt(lcR.Item("ELFVarType")) <> SessionHelpers.ArraySettings.ELFVarType Then
        lcR.Item("ELFVarType") = SessionHelpers.ArraySettings.ELFVarType
      End If
    End If

    Select Case AppState.ProjectContext.CurrentTable.TableName
      Case "Channels"
        Dim canmodifystructured As Boolean = False
        Dim oldtype As Integer = CInt(lcR.Item("Type"))
        Dim newtype As Integer

        ' The case is several bytes with 1 byte per value. A `Type` of 512, 768, 1024 or 1280 is
        ' kept; any other becomes 1024 and is written at once.
        If CInt(lcR.Item("NByte")) <> CInt(lcR.Item("NByteSingleValue")) And CInt(lcR.Item("NByteSingleValue")) = 1 Then

          Select Case oldtype
            Case 512, 768, 1024, 1280
              newtype = oldtype

            Case Else
              newtype = 1024
          End Select

          If CInt(lcR.Item("Type")) <> newtype Then
            lcR.Item("Type") = newtype
          End If

        Else

          'direi che questa e' la decisione giusta
          Select Case SessionHelpers.ArraySettings.ELFVarType
            ' For `ELFVarType` 2 the result is 256; for 1, 3 and any other value it is 0.
            Case 1 'unsigned

              newtype = 0

            Case 2 'signed
              newtype = 256

            Case 3 ' floating point

              newtype = 0

            Case Else
              newtype = 0

          End Select

        End If

        ' Outside the case above, the computed type is applied only when the stored type is
        ' negative; a non-negative type is left for `ManageChannelType`.
        If oldtype < 0 Then
          If CInt(lcR.Item("Type")) <> newtype Then
            lcR.Item("Type") = newtype
          End If
        End If


        TypeRules.RecordTypeManager.ManageChannelType(CalibrationData.CalibrationStore.AutoTypeEnabled, lcR, False, canmodifystructured)

      Case "CalibrationValues"
        Dim atype As Integer = 1
        Dim currenttype As Integer = CInt(lcR.Item("Type"))
        ' A zero type is treated as 1.
        If currenttype = 0 Then currenttype = atype


        Dim newtype As Integer = currenttype
        ' For a byte array whose type is neither 50 nor 6, the table is scanned for a row already
        ' of type 50. The first such array becomes 50 and any later one becomes 6.
        If CInt(lcR.Item("NByte")) <> CInt(lcR.Item("NByteSingleValue")) And CInt(lcR.Item("NByteSingleValue")) = 1 Then
          If Not (currenttype = 50 Or currenttype = 6) Then
            Dim gotthestructure As Boolean = False

            For Each currentDr As DataRow In lcR.Table.Rows
              If CInt(currentDr("Type")) = 50 Then
                gotthestructure = True
                Exit For

              End If
            Next

            If Not gotthestructure Then
              newtype = 50
            Else
              newtype = 6
            End If

          End If

        End If

        If CInt(lcR.Item("Type")) <> newtype Then
          lcR.Item("Type") = newtype
        End If
        ' Types 6 and 50 get no further handling here. Types 1 and 10 are re-evaluated only when
        ' the bytes per value changed.
        Select Case CInt(lcR.Item("Type"))
          Case 6, 50
          Case 1
            If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)
          Case 10
            If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)
        End Select

        TypeRules.RecordTypeManager.ManageType(lcR, False, False)

      Case "CalibrationSharedAxes"
        Dim currenttype As Integer = CInt(lcR.Item("Type"))
        ' An axis whose type is 0 takes the type currently selected in `TYPES_LIST`.
        Dim atype As Integer = CInt(TYPES_LIST.SelectedValue) 'non mi piace tantissimo ma per l'asse non c'è scampo
        If currenttype = 0 Then
          If CInt(lcR.Item("Type")) <> atype Then
            lcR.Item("Type") = atype
          End If
        End If

        If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)

        ' A breakpoint monotonicity of 0 is replaced by 1 before `ManageType` runs.
        If CInt(lcR.Item("BreakPoint1_Monotonicity")) = 0 Then lcR.Item("BreakPoint1_Monotonicity") = 1

        TypeRules.RecordTypeManager.ManageType(lcR, False, False)

      Case "CalibrationCurves"
        Dim currenttype As Integer = CInt(lcR.Item("Type"))
        ' This follows the same steps as for shared axes: a zero type comes from `TYPES_LIST`, and
        ' monotonicity 0 becomes 1.
        Dim atype As Integer = CInt(TYPES_LIST.SelectedValue) 'non mi piace tantissimo ma per l'asse non c'è scampo
        If currenttype = 0 Then
          If CInt(lcR.Item("Type")) <> atype Then
            lcR.Item("Type") = atype
          End If
        End If

        If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)


        If CInt(lcR.Item("BreakPoint1_Monotonicity")) = 0 Then lcR.Item("BreakPoint1_Monotonicity") = 1

        TypeRules.RecordTypeManager.ManageType(lcR, False, False)

      Case "CalibrationMaps"

        Dim currenttype As Integer = CInt(lcR.Item("Type"))
        ' Maps do the same for both breakpoint columns.
        Dim atype As Integer = CInt(TYPES_LIST.SelectedValue) 'non mi piace tantissimo ma per l'asse non c'è scampo
        If currenttype = 0 Then
          If CInt(lcR.Item("Type")) <> atype Then
            lcR.Item("Type") = atype
          End If
        End If

        If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)

        If CInt(lcR.Item("BreakPoint1_Monotonicity")) = 0 Then lcR.Item("BreakPoint1_Monotonicity") = 1
        If CInt(lcR.Item("BreakPoint2_Monotonicity")) = 0 Then lcR.Item("BreakPoint2_Monotonicity") = 1

        TypeRules.RecordTypeManager.ManageType(lcR, False, False)

      Case "CalibrationCuboids"

        Dim currenttype As Integer = CInt(lcR.Item("Type"))
        ' Cuboids fill a zero type from the project default rather than from the list.
        Dim atype As Integer = AppState.ProjectContext.DefaultDataType
        If currenttype = 0 Then
          lcR.Item("Type") = atype
        End If
        If NByteChanged Then SessionHelpers.ArraySettings.MyTypeManagement(lcR)

        If CInt(lcR.Item("BreakPoint1_Monotonicity")) = 0 Then lcR.Item("BreakPoint1_Monotonicity") = 1
        If CInt(lcR.Item("BreakPoint2_Monotonicity")) = 0 Then lcR.Item("BreakPoint2_Monotonicity") = 1

        TypeRules.RecordTypeManager.ManageType(lcR, False, False)
      Case "CalibrationTypes"

      Case "CalibrationLimits"

        Dim oldtypeint As Integer

        ' A `Type` that `CInt` cannot convert, such as a null value, falls back to the project
        ' default.
        Try
          oldtypeint = CInt(lcR.Item("Type"))
        Catch ex As Exception
          oldtypeint = AppState.ProjectContext.DefaultDataType

        End Try

        ' Only types 12–20 and 22–30 are kept; 21 or any other value is replaced by the project
        ' default.
        Select Case oldtypeint
          Case 12 To 20, 22 To 30
            lcR.Item("Type") = oldtypeint

          Case Else
            lcR.Item("Type") = AppState.ProjectContext.DefaultDataType
        End Select

    End Select

    ' This runs for every table, including `CalibrationTypes`, after the table-specific rules have
    ' finished changing the row.
    Dim lcV As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
    SessionHelpers.ArraySettings.MyTypeManagement(lcV)
    Call TypeRules.RecordTypeManager.Impose8CharactersToFactoryName(True, lcV, lcV.Table.DataSet, False)

  End Sub

  ''' <summary>
  ''' The caller's index is wrapped by one grid length, e.g. with 10 rows 12 becomes 2 and -1
  ''' becomes 9. As a side effect, `CurrentRowIndex` is moved to the checked row.
  ''' </summary>
  Public Function RecordConErroreNomeELFCheck(ByVal IndiceDtb As Integer, ByRef factoryname As String) As Boolean

    factoryname = ""

    If IndiceDtb >= CurrentTableGrid.Rows.Count Then
      IndiceDtb = IndiceDtb - CurrentTableGrid.Rows.Count
    ElseIf IndiceDtb < 0 Then
      IndiceDtb = IndiceDtb + CurrentTableGrid.Rows.Count
    End If

    CurrentRowIndex = IndiceDtb

    factoryname = Trim(CStr(CurrentTableGrid.Rows(CurrentRowIndex).Cells("FactoryName").Value))

    Return NomeErrato(factoryname)

  End Function

  ''' <summary>
  ''' Returns True (an error) for an empty name, for a name the ELF navigator cannot find (`indx`
  ''' stays -1), or for one whose matched name differs from the given one. It returns False only for
  ''' an exact match.
  ''' </summary>
  Public Function NomeErrato(ByVal NomeDtb As String) As Boolean

    Dim indx As Integer: indx = -1
    Dim AskForExactType As Boolean = False
    Dim displayedname As Boolean = False
    Dim extendedelf As String: extendedelf = ""
    Dim existingtablename As String: existingtablename = ""

    If NomeDtb <> "" Then

      Dim sklm As New ElfClass.ELFChildType
      sklm.NewName = ""

      ' The lookup mode depends on the table: Channels passes 8 and CalibrationValues passes 4,
      ' both as non-array searches. Every other table passes 2 with array search on.
      Dim justarray As Boolean = True
      Dim typeofvar As Integer = 2

      Select Case AppState.ProjectContext.CurrentTable.TableName
        Case "Channels"
          typeofvar = 8
          justarray = False

        Case "CalibrationValues"
          typeofvar = 4
          justarray = False

      End Select

      SettingsRoot.AppContext.ElfNavigator.Naviga2(NomeDtb, justarray, typeofvar, indx, existingtablename, sklm)


      If indx = -1 Then Return True
      If existingtablename <> NomeDtb Then
        Return True

      End If
    Else
      Return True
    End If

    Return False

  End Function


  ''' <summary>
  ''' This must run after the grid's current row changes. It loads that row into the shared settings
  ''' and controls, and ends by recomputing the error position.
  ''' </summary>
  Public Sub AggiornaUIDaDatabase(Optional ByVal KeepTheSameSearchString As Boolean = False)

    If CurrentTableGrid.Enabled Then

      If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

      CurrentRowIndex = CurrentTableGrid.CurrentRow.Index

      ' An index past the last row resets the selection to row 0, at the first visible column.
      If CurrentRowIndex >= CurrentTableGrid.Rows.Count Then
        CurrentRowIndex = 0
        CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(0).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
      End If

      UpdateDimensionsLayout()

      ' Both flags are cleared before they are read from the row, so a table without those columns
      ' leaves them False. The enable check runs again once `UseMaxSize` is known.
      SessionHelpers.ArraySettings.IsArray = False
      SessionHelpers.ArraySettings.UseMaxSize = False
      frmELFSymbolsCheck_UseMaxSize.Visible = False


      If CurrentTableGrid.Columns.Contains("IsArray") Then
        If CBool(CurrentTableGrid.Rows(CurrentRowIndex).Cells("IsArray").Value) Then
          SessionHelpers.ArraySettings.IsArray = True
        End If
      End If
      VerificavisibilityUseMaxSize()
      VerificaVisibilityArrayPortionScrollBar()
      VerificaAbilitazioneArrayPortionScrollBar()

      If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
        SessionHelpers.ArraySettings.UseMaxSize = CBool(CurrentTableGrid.Rows(CurrentRowIndex).Cells("UseMaxSize").Value)
      End If
      frmELFSymbolsCheck_UseMaxSize.Checked = SessionHelpers.ArraySettings.UseMaxSize
      VerificaAbilitazioneArrayPortionScrollBar()


      ' Without an `ELFVarType` column, the type comes from `Signed` (2 if signed, otherwise 1),
      ' or is 1 when that column is missing too.
      If CurrentTableGrid.Columns.Contains("ELFVarType") Then
        SessionHelpers.ArraySettings.ELFVarType = CType(CurrentTableGrid.Rows(CurrentRowIndex).Cells("ELFVarType").Value, Byte)
      Else
        If CurrentTableGrid.Columns.Contains("Signed") Then
          If CBool(CurrentTableGrid.Rows(CurrentRowIndex).Cells("Signed").Value) Then
            SessionHelpers.ArraySettings.ELFVarType = 2
          Else
            SessionHelpers.ArraySettings.ELFVarType = 1
          End If
        Else
          SessionHelpers.ArraySettings.ELFVarType = 1
        End If
      End If


      SessionHelpers.ArraySettings.Address = CStr(CurrentTableGrid.Rows(CurrentRowIndex).Cells("Address").Value)


      Dim wasenabled As Boolean = NewName.Enabled
      NewName.Enabled = False
      ' With `KeepTheSameSearchString`, the text already typed in `NewName` is kept as the search
      ' string for the variable list.
      If Not KeepTheSameSearchString Then NewName.Text = CStr(CurrentTableGrid.Rows(CurrentRowIndex).Cells("FactoryName").Value)
      NewName.Enabled = wasenabled


      Call AggiornaListaVariabili(NewName.Text, False)

      If CurrentTableGrid.Columns.Contains("NByte") Then
        Dim NByte As Integer = CInt(CurrentTableGrid.Rows(CurrentRowIndex).Cells("NByte").Value)
        Dim NByteSingleValue As Integer
        Dim NumberOfSingleValues As Integer

        If CurrentTableGrid.Columns.Contains("NByteSingleValue") Then
          NByteSingleValue = CInt(CurrentTableGrid.Rows(CurrentRowIndex).Cells("NByteSingleValue").Value)
          ' `CInt` rounds the quotient, e.g. 10 bytes at 4 per value gives 2.5, which becomes 2. A
          ' zero size per value leaves the count at 0.
          If NByteSingleValue > 0 Then NumberOfSingleValues = CInt(NByte / NByteSingleValue)


          ' When the variable list shows exactly one match, its size per value wins. In the
          ' structured tab its array element count also wins.
          If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            If PrimaryElfVariables.ListaElfa.Rows.Count = 1 Then
              NByteSingleValue = CInt(PrimaryElfVariables.ListaElfa.Rows(0).Cells("NByte").Value)

              NumberOfSingleValues = CInt(PrimaryElfVariables.ListaElfa.Rows(0).Cells(Structured_Colonna_VAR_ArrayElementsCount).Value)

            End If
          Else
            If FlatVariablesList.ListaElfa.Rows.Count = 1 Then
              NByteSingleValue = CInt(FlatVariablesList.ListaElfa.Rows(0).Cells("NByte").Value)

              If NByteSingleValue > 0 Then NumberOfSingleValues = CInt(NByte / NByteSingleValue)

            End If


          End If
        Else
          ' Without a per-value column the record is taken as a single value. A channel of type
          ' 1024 is instead counted byte by byte, e.g. `NByte` 16 gives 16 values of 1 byte.
          NByteSingleValue = NByte
          If NByteSingleValue > 0 Then NumberOfSingleValues = CInt(NByte / NByteSingleValue)
          If AppState.ProjectContext.CurrentTable.TableName = "Channels" Then

            Dim lcR As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

            If CInt(lcR.Item("Type")) = 1024 Then
              NByteSingleValue = 1
              NumberOfSingleValues = CInt(NByte / NByteSingleValue)
            End If


            If ListsTabControl.SelectedTab.Name = "Strutturata" Then
              If PrimaryElfVariables.ListaElfa.Rows.Count = 1 Then
                NByteSingleValue = CInt(PrimaryElfVariables.ListaElfa.Rows(0).Cells("NByte").Value)
                NumberOfSingleValues = CInt(PrimaryElfVariables.ListaElfa.Rows(0).Cells(Structured_Colonna_VAR_ArrayElementsCount).Value)
              End If
            Else
              If FlatVariablesList.ListaElfa.Rows.Count = 1 Then
                NByteSingleValue = CInt(FlatVariablesList.ListaElfa.Rows(0).Cells("NByte").Value)

                If NByteSingleValue > 0 Then NumberOfSingleValues = CInt(NByte / NByteSingleValue)

              End If


            End If

          End If

        End If
        SizeLab.Text = Trim(Str(NByte))


        Call SistemaSizeArray(NByteSingleValue, NByte, NumberOfSingleValues, GetCurrentIndex(NewName.Text), NByte)

      Else
        SizeLab.Visible = False

      End If

      ' Only a check: the row is written by Update, not by showing it.
      Call AggiornaDatabase(True)
      Call AggiornaTipoInLista()
      Call ChiarisciMessaggiSuErrori()

    End If

  End Sub


  ''' <summary>
  ''' The total shows `UBound(ErrorRowIndices)`, which is 0 when there are no errors. The bar and
  ''' current label change only if the current row is in the list.
  ''' </summary>
  Public Sub ChiarisciMessaggiSuErrori()
    LabelErroreCorrente.Text = "-"
    LabelErroriTot.Text = CStr(UBound(ErrorRowIndices))

    For i As Integer = 1 To UBound(ErrorRowIndices)
      If ErrorRowIndices(i) = CurrentRowIndex Then

        ' `i` is the 1-based position of the current row among the rows with errors.
        BarErrori.Value = i
        LabelErroreCorrente.Text = CStr(BarErrori.Value)
        LabelErroriTot.Text = CStr(BarErrori.Maximum)

        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' Returns the number of rows with a name error, and through the argument the 0-based index of
  ''' the first one, or -1 if none. Because each check moves `CurrentRowIndex`, it ends on the last
  ''' row.
  ''' </summary>
  Public Function ErrorCount(ByRef FirstErrorIndexBase0 As Integer) As Integer
    Dim ErroriPresenti As Integer = 0
    FirstErrorIndexBase0 = -1
    ' The array is sized for the worst case, where every row has an error. Slot 0 stays unused, so
    ' entries run from 1 to the error count.
    ReDim ErrorRowIndices(CurrentTableGrid.Rows.Count)

    For I As Integer = 0 To CurrentTableGrid.Rows.Count - 1
      Dim factoryname As String = ""
      If RecordConErroreNomeELFCheck(I, factoryname) Then
        ErroriPresenti += 1
        ErrorRowIndices(ErroriPresenti) = I

        'Base 0
        If FirstErrorIndexBase0 = -1 Then FirstErrorIndexBase0 = I
      End If
    Next

    ' The array is trimmed so that `UBound` equals the error count, e.g. 3 errors in 10 rows
    ' leaves `UBound` 3; no errors leaves `UBound` 0.
    If ErroriPresenti > 0 Then
      ReDim Preserve ErrorRowIndices(ErroriPresenti)
    Else
      ReDim ErrorRowIndices(0)
    End If
    Return ErroriPresenti
  End Function

End Class
End Namespace
