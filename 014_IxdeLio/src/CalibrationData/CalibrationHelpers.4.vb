' Brings the tables of AppDataContainer.CalibrationDataSet up to the column layout the calibration
' code works with. It goes table by table in a fixed order: formulas, shared axes, types, groups,
' scalings, increments, limits, values, curves, maps, cuboids. Most tables first pass a cleanup
' test that drops the whole table, rows included, when key columns are absent, so the create step
' that follows rebuilds it empty with the full column list. A table that survives is patched by
' appending each absent column, sometimes backfilling its existing rows. Every table or column
' change is reported to CalibrationSession through ModificheVariabili(True), Istruzioni = True and
' a line appended to StrIstruzioni.
Imports ChangeTracker
Imports ProjectSession
Namespace CalibrationData
Partial Module CalibrationHelpers

    ''' <summary>
    ''' Single pass with no parameters and no return value; all input and output go through the
    ''' shared AppDataContainer.CalibrationDataSet and the CalibrationSession members. Every add or
    ''' remove sits behind a Contains test, so calling it again on an upgraded data set does not add
    ''' or remove anything a second time. ConvertSignedColumns and UpdateTableLayout, however, run
    ''' on each existing table of the types that use them on every call. The sections must stay in
    ''' this order because later cleanup tests look at columns that earlier blocks never touch.
    ''' </summary>
    Public Sub UpgradeCalibrationSchema()
        ' One variable reused by every section. Each section assigns it, either from Tables.Add or
        ' from the Tables indexer, before reading it, so no section depends on the table a
        ' previous section left here. The Groups, CalibrationScalings and cleanup blocks do not
        ' use it at all and go through the full data set path instead.
        Dim table As DataTable
        'CALIBRATION_FORMULAS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationFormulas") Then
            ' Tables.Add(name) creates the table, registers it in the data set and returns it, so
            ' the columns below go straight into the live table. In a fresh table the columns keep
            ' exactly this order. In an upgraded table, missing columns are appended after the
            ' existing ones, so ordinals can differ between the two cases and only lookups by name
            ' match.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationFormulas")
            ' Each column comes from AggiungiCampo(name, code, value); the name becomes the column
            ' name checked by the Contains tests further down. The same name, code and third value
            ' are repeated in the matching upgrade branch, so a fresh table and a patched one get
            ' the same definition for that column.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Formula", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("InverseFormula", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            ' The reporting pattern used after every change in this method:
            ' ModificheVariabili(True), Istruzioni set to True, then one more line appended to
            ' StrIstruzioni. Copying a block without all three steps would change the schema
            ' without the session hearing of it.
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            ' StrIstruzioni is built up with &=, so it collects one entry per change, each
            ' prefixed by vbNewLine. A call that creates this table and nothing else therefore
            ' adds exactly one line, "add table CalibrationFormulas".
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationFormulas"
        Else
            ' An existing formulas table is checked for all five columns, each test independent of
            ' the others. A table that has only ID and Formula gets CalibrationTypeID,
            ' InverseFormula and Notes appended, in that order, with three log lines. Unlike most
            ' upgraded tables, this branch ends without an UpdateTableLayout call.
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationFormulas")
            If Not table.Columns.Contains("ID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                ' Messages built from table.TableName read "CalibrationFormulas add field ID". The
                ' text is formed from the table's current name rather than a literal.
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ID"
            End If
            If Not table.Columns.Contains("CalibrationTypeID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field CalibrationTypeID"
            End If
            If Not table.Columns.Contains("Formula") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Formula", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Formula"
            End If
            If Not table.Columns.Contains("InverseFormula") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("InverseFormula", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field InverseFormula"
            End If
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
        End If
        'CALIBRATION_SHARED_AXES
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationSharedAxes") Then
            ' New shared-axes table with one breakpoint axis described by the BreakPoint1_* group.
            ' Unlike the curve, map and cuboid tables, it has no Var_* group, no Var_IncrementID
            ' and no BreakPoint1_FactoryName.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationSharedAxes")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
            ' ELFVarType gets 0 as its third value here and in every other create and upgrade step
            ' for this column.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Count", 3, Nothing))
            ' BreakPoint1_Monotonicity is passed 1 as its third value, consistently with the
            ' curves, maps and cuboids tables and with the upgrade step below.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
            ' IsArray and UseMaxSize get True here, as in the types, curves, maps and cuboids
            ' tables. Only CalibrationValues creates them with False.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationSharedAxes"
        Else
            ' An existing shared-axes table is checked only for BreakPoint1_FormulaID, Open,
            ' ELFVarType, Notes and BreakPoint1_Monotonicity. Any other column in the create list
            ' above is left as the table already has it.
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationSharedAxes")
            'add sharedaxes <Formula>
            If Not table.Columns.Contains("BreakPoint1_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FormulaID"
            End If
            'add sharedaxes <Open>
            If Not table.Columns.Contains("Open") Then
                ' Open is passed False as its third value wherever it is created or added in this
                ' method.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If
            'add sharedaxes <ELFVarType>
            If Not table.Columns.Contains("ELFVarType") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ELFVarType"
            End If
            'add sharedaxes <Notes>
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
            'add sharedaxes <BreakPoint1_Monotonicity>
            If Not table.Columns.Contains("BreakPoint1_Monotonicity") Then
                ' Existing rows are not looped over here. The only per-row backfills in this
                ' method are for Category, Validated, Visible and some Notes columns.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_Monotonicity"
            End If
            ' Called only on the upgrade path, after all column additions, so it sees the final
            ' column set. A freshly created table does not get this call in the same pass. The
            ' second argument is True for every table except CalibrationValues.
            CalibrationSession.UpdateTableLayout(table, True)
        End If
        'CLEANUP <CalibrationTypes> without ID
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
            ' A CalibrationTypes table without an ID column is removed outright, rows included,
            ' and the block below then rebuilds it empty. Example: a table with FactoryName and
            ' Address but no ID is dropped, and the recreated table has all nine columns and no
            ' rows.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes").Columns.Contains("ID") Then
                ' DataTableCollection.Remove throws ArgumentException when the table takes part in
                ' a DataRelation or a foreign-key constraint. Each removal in this method
                ' therefore relies on no such relation pointing at the table.
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationTypes")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationTypes"
            End If
        End If
        'CALIBRATION_TYPES 
        'add tipocaltypes <Categoria>
        'add calibrationtypes <Validated>
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
            ' Reached both when the table never existed and when the cleanup above has just
            ' removed it. In the second case the log gains two lines, "remove table
            ' CalibrationTypes" followed by "add table CalibrationTypes".
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationTypes")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Size", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Category", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationTypes"
        Else
            ' Only a table that already has ID reaches this branch. Each of the remaining columns
            ' is checked on its own and appended when absent.
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes")
            'add tipocaltypes <FactoryName>
            If Not table.Columns.Contains("FactoryName") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                ' This section writes the literal "CalibrationTypes" into its messages instead of
                ' table.TableName. For this table both give the same text.
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field FactoryName"
            End If
            'add tipocaltypes <Address>
            If Not table.Columns.Contains("Address") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field Address"
            End If
            'add tipocaltypes <Size>
            If Not table.Columns.Contains("Size") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Size", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field Size"
            End If
            'add tipocaltypes <Categoria>
            If Not table.Columns.Contains("Category") Then
                ' Category is the one column whose existing rows are backfilled with a Byte. After
                ' the column is added, each row gets CByte(1). Example: a three-row table ends
                ' with Category = 1 in all three rows. Rows added later do not get this value from
                ' the loop.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Category", 4, Nothing))
                ' On an empty table the loop body never runs, and only the reporting lines below
                ' take effect.
                For Each row As DataRow In table.Rows
                    row("Category") = CByte(1)
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field Category"
            End If
            'add calibrationtypes <Validated>
            If Not table.Columns.Contains("Validated") Then
                ' The Validated backfill writes False into each row that existed before the
                ' upgrade, in this table and in the limits, values, curves, maps and cuboids
                ' tables.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field Validated"
            End If
            'add calibrationtypes <Notes>
            If Not table.Columns.Contains("Notes") Then
                ' Notes is added here without a row loop. Existing CalibrationTypes rows therefore
                ' keep whatever the new column gives them, unlike the limits, values, curves, maps
                ' and cuboids tables, which write "" into each row.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationTypes add field Notes"
            End If
            CalibrationSession.UpdateTableLayout(table, True)
        End If

        'CLEANUP <Groups> without VarNameL0
        If AppDataContainer.CalibrationDataSet.Tables.Contains("Groups") Then
            ' The same drop-and-rebuild rule applies to Groups: a table without VarNameL0 loses
            ' all its rows and is recreated by the next block.
            If Not AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Contains("VarNameL0") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("Groups")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table Groups"
            End If
        End If
        'GROUPS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("Groups") Then
            ' New Groups table. ID and VarNameL0 come first, so a table built here always passes
            ' the cleanup test above on later calls.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("Groups")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Visible", 1, Nothing))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table Groups"
        Else
            'add groups <DescL0> + <DescL1>
            If Not AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Contains("DescL0") Then
                AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
                AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                ' Both added columns are reported in a single log line, "Groups add field DescL0
                ' DescL1".
                CalibrationSession.StrIstruzioni &= vbNewLine & "Groups add field DescL0 DescL1"
            End If
            'add groups <Visible>
            If Not AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Contains("Visible") Then
                ' Visible is added and then set to True in each existing row, so groups present
                ' before the upgrade keep a True value. This loop does not set Istruzioni per row.
                ' The flag is set once after the loop.
                AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Visible", 1, Nothing))
                For Each row As DataRow In AppDataContainer.CalibrationDataSet.Tables("Groups").Rows
                    row("Visible") = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "Groups add field Visible"
            End If
        End If

        'CLEANUP <CalibrationScalings>
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationScalings") Then
            ' The table is dropped if any of the three columns is absent. VB's Or evaluates all
            ' three Contains calls. Example: a table with ID and
            ' RangeCorrectionModeForEquiSpacedBP but no EquiSpacedBPCount is removed with its
            ' rows.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationScalings").Columns.Contains("RangeCorrectionModeForEquiSpacedBP") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationScalings").Columns.Contains("EquiSpacedBPCount") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationScalings").Columns.Contains("ID") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationScalings")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationScalings"
            ElseIf AppDataContainer.CalibrationDataSet.Tables("CalibrationScalings").Columns.Contains("CalibrationTypeID") Then
                ' Columns.Remove drops the column together with the values it held in every row.
                ' The table with its other data stays in place, and the create block below is
                ' skipped because the table still exists.
                AppDataContainer.CalibrationDataSet.Tables("CalibrationScalings").Columns.Remove("CalibrationTypeID")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "CalibrationScalings remove field CalibrationTypeID"
            End If
        End If

        'CALIBRATION_SCALINGS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationScalings") Then
            ' CalibrationScalings has no upgrade branch. After the cleanup above, an existing
            ' table is either accepted as it is or was removed and is recreated here.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationScalings")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("LimitType", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("LimitMode", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("RangeCorrectionModeForEquiSpacedBP", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("EquiSpacedBPCount", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("G1", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("O1", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("G2", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("O2", 7, Nothing))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationScalings"
        End If

        'INCREMENTS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("Increments") Then
            ' Increments has neither a cleanup test nor an upgrade branch. It is created only when
            ' absent, and an existing table is never touched.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("Increments")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("AlgebraicSmallIncrement", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("AlgebraicLargeIncrement", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("PercentageSmallIncrement", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("PercentageLargeIncrement", 7, Nothing))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table Increments"
        End If


        'CLEANUP <CalibrationLimits>
        'add limiti <Validated>
        'add limiti <Notes>
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationLimits") Then
            ' CalibrationLimits is dropped when either FactoryName or GroupID is absent. The
            ' comments above name the columns the Else branch of the next block adds.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationLimits").Columns.Contains("FactoryName") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationLimits").Columns.Contains("GroupID") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationLimits")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationLimits"
            End If
        End If

        'CALIBRATION_LIMITS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationLimits") Then
            ' New limits table. It has a single flat value description (Format, Unit, MinEdit,
            ' MaxEdit) and the XD1, XD2, ZN1 and ZN2 columns. It has no OffsetBit and no
            ' breakpoint groups.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationLimits")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("XD1", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("XD2", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ZN1", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ZN2", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationLimits"
        Else
            ' An existing limits table is checked only for Open, Validated and Notes. This branch
            ' makes no UpdateTableLayout call.
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationLimits")
            'add limiti <Open>
            If Not table.Columns.Contains("Open") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If

            'add calibrationlimit <Validated>
            If Not table.Columns.Contains("Validated") Then
                ' A limits row that existed before Validated was added ends up with Validated =
                ' False, set by the loop that follows.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Validated"
            End If
            'add calibrationlimit <Notes>
            If Not table.Columns.Contains("Notes") Then
                ' Notes is backfilled with "" in each existing row, so earlier rows hold an empty
                ' string in this column.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                For Each row As DataRow In table.Rows
                    row("Notes") = ""
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
        End If

        'CLEANUP <CalibrationValues>
        'add <Exportable>
        'add <ELFVarType>
        'add <Validated>
        'add <Notes>
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationValues") Then
            ' CalibrationValues is dropped if any of FactoryName, Var_Min, NByteSingleValue or
            ' GroupID is absent. All four Contains calls are evaluated because Or does not
            ' short-circuit.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationValues").Columns.Contains("FactoryName") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationValues").Columns.Contains("Var_Min") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationValues").Columns.Contains("NByteSingleValue") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationValues").Columns.Contains("GroupID") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationValues")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationValues"
            End If
        End If

        'CALIBRATION_VALUES
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationValues") Then
            ' New values table. It is the only table here with SubType and NBit columns, and it
            ' has a Var_* group but no breakpoint columns and no Var_IncrementID.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationValues")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("SubType", 3, 0))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MaxEdit", 7, Nothing))
            ' IsArray and UseMaxSize get False as their third value in this table only. Every
            ' other table that has these columns passes True.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationValues"
        Else
            ' ConvertSignedColumns runs only on a values table that survived the cleanup and
            ' existed before this call. It runs before any column is added here, so it sees the
            ' table as it was loaded. A table created in this same pass never goes through it.
            ConvertSignedColumns("CalibrationValues")
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationValues")
            'add value, breakpoint <FormulaID>
            If Not table.Columns.Contains("Var_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_FormulaID"
            End If
            'add values <Exportable>
            If Not table.Columns.Contains("Exportable") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Exportable"
            ElseIf CType(table.Columns("Exportable").DefaultValue, Boolean) = False Then
                ' Changing DataColumn.DefaultValue affects only rows created afterwards. Rows
                ' already in the table keep their stored Exportable value.
                table.Columns("Exportable").DefaultValue = True
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " field default value Exportable"
            End If
            'add values <Open>
            If Not table.Columns.Contains("Open") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If
            'add values <ELFVarType>
            If Not table.Columns.Contains("ELFVarType") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ELFVarType"
            End If
            'add values <SubType>
            If Not table.Columns.Contains("SubType") Then
                ' SubType is added with 0 as its third value, the same as at creation. It is
                ' checked only in CalibrationValues.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("SubType", 3, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field SubType"
            End If
            'add values <Validated>
            If Not table.Columns.Contains("Validated") Then
                ' Added after Exportable, Open, ELFVarType and SubType, so in an upgraded table
                ' Validated comes after those columns, unlike the create order.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Validated"
            End If
            'add values <Notes>
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                For Each row As DataRow In table.Rows
                    row("Notes") = ""
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
            ' Same call as for the other upgraded tables, but with False as the second argument.
            ' It runs after all column additions for this table.
            CalibrationSession.UpdateTableLayout(table, False)
        End If

        'CLEANUP <CalibrationCurves>
        'add value <ELFVarType>
        'add value <Validated>
        'add value <Notes>  
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationCurves") Then
            ' CalibrationCurves is dropped when EquiSpaced, Var_Min, NByteSingleValue or GroupID
            ' is missing. Maps use the same four-column test.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCurves").Columns.Contains("EquiSpaced") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCurves").Columns.Contains("Var_Min") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCurves").Columns.Contains("NByteSingleValue") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCurves").Columns.Contains("GroupID") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationCurves")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationCurves"
            End If
        End If

        'CALIBRATION_CURVES
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationCurves") Then
            ' New curves table with one value group (Var_*) and one breakpoint group
            ' (BreakPoint1_*). It has BreakPoint1_FactoryName but no SubType or NBit.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationCurves")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("EquiSpaced", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ReferenceChannel", 10, Nothing))
            ' Var_IncrementID gets "" as its third value, unlike the other *ID columns, which get
            ' Nothing. The upgrade step below repeats "" for this column.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Count", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationCurves"
        Else
            ' As for values, the conversion runs only on a curves table that existed before this
            ' pass and survived the cleanup, and before any column is appended.
            ConvertSignedColumns("CalibrationCurves")
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationCurves")
            'add curves <FormulaID>
            If Not table.Columns.Contains("Var_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_FormulaID"
            End If
            ' This breakpoint FormulaID check has no comment of its own in the code. It adds the
            ' column under the same rule as Var_FormulaID just above.
            If Not table.Columns.Contains("BreakPoint1_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FormulaID"
            End If
            'add curves <IncrementID>
            If Not table.Columns.Contains("Var_IncrementID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_IncrementID"
            End If
            'add curves <Exportable>
            If Not table.Columns.Contains("Exportable") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Exportable"
            ElseIf CType(table.Columns("Exportable").DefaultValue, Boolean) = False Then
                table.Columns("Exportable").DefaultValue = True
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " field default value Exportable"
            End If
            'add curves <Open>
            If Not table.Columns.Contains("Open") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If
            'add curves <ELFVarType>
            If Not table.Columns.Contains("ELFVarType") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ELFVarType"
            End If
            'add curves breakpoint <FactoryName>
            If Not table.Columns.Contains("BreakPoint1_FactoryName") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FactoryName"
            End If
            'add curves <Validated>
            If Not table.Columns.Contains("Validated") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Validated"
            End If
            'add curves <Notes>
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                ' The Notes loop and the Validated loop above each assign a value in every
                ' existing row. On a large table these loops account for most of the work done in
                ' this section.
                For Each row As DataRow In table.Rows
                    row("Notes") = ""
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
            'curves <BreakPoint1_Monotonicity>
            If Not table.Columns.Contains("BreakPoint1_Monotonicity") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_Monotonicity"
            End If

            ' Called after every column check for curves, so the added columns at the end of the
            ' table are already in place.
            CalibrationSession.UpdateTableLayout(table, True)
        End If
        'CLEANUP <CalibrationMaps>
        'add map var <FormulaID>
        'add map var <IncrementID>
        'add map var <Exportable>
        'add map var <ELFVarType>
        'add map breakpoint 1 <FactoryName>
        'add map breakpoint 2 <FactoryName>
        'add map <Validated>
        'add map <Notes>
        'add map <BreakPoint1_Monotonicity>
        'add map <BreakPoint2_Monotonicity>
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationMaps") Then
            ' CalibrationMaps uses exactly the four-column test applied to curves. A map table
            ' lacking GroupID, for example, is dropped with all its rows.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationMaps").Columns.Contains("EquiSpaced") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationMaps").Columns.Contains("Var_Min") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationMaps").Columns.Contains("NByteSingleValue") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationMaps").Columns.Contains("GroupID") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationMaps")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationMaps"
            End If
        End If

        'CALIBRATION_MAPS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationMaps") Then
            ' New maps table. It adds a second breakpoint group (BreakPoint2_*), built the same
            ' way as BreakPoint1_*, to the curve layout.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationMaps")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("EquiSpaced", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Count", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
            ' The BreakPoint2_* columns mirror BreakPoint1_* one for one, with the same codes and
            ' third values, including Monotonicity = 1.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Count", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationMaps"
        Else
            ' Conversion first, then column additions, in the same order as for values and curves.
            ConvertSignedColumns("CalibrationMaps")
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationMaps")
            'add map var <FormulaID>
            If Not table.Columns.Contains("Var_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_FormulaID"
            End If
            'add map breakpoint 1 <Formula>
            If Not table.Columns.Contains("BreakPoint1_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FormulaID"
            End If
            'add map breakpoint 2 <Formula>
            If Not table.Columns.Contains("BreakPoint2_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_FormulaID"
            End If
            'add map var <IncrementID>
            If Not table.Columns.Contains("Var_IncrementID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_IncrementID"
            End If
            'add maps <Exportable>
            If Not table.Columns.Contains("Exportable") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Exportable"
            ElseIf CType(table.Columns("Exportable").DefaultValue, Boolean) = False Then
                table.Columns("Exportable").DefaultValue = True
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " field default value Exportable"
            End If
            'add maps <Open>
            If Not table.Columns.Contains("Open") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If
            'add maps <ELFVarType>
            If Not table.Columns.Contains("ELFVarType") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ELFVarType"
            End If
            'add map breakpoint 1 <FactoryName>
            If Not table.Columns.Contains("BreakPoint1_FactoryName") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FactoryName"
            End If
            'add map breakpoint 2 <FactoryName>
            If Not table.Columns.Contains("BreakPoint2_FactoryName") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_FactoryName"
            End If
            'add map <Validated>
            If Not table.Columns.Contains("Validated") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Validated"
            End If
            'add map <Notes>
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                For Each row As DataRow In table.Rows
                    row("Notes") = ""
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
            'Maps <BreakPoint1_Monotonicity> e <BreakPoint2_Monotonicity>
            If Not table.Columns.Contains("BreakPoint1_Monotonicity") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_Monotonicity"
            End If
            ' BreakPoint2_Monotonicity is checked independently of BreakPoint1_Monotonicity, so a
            ' table with only the first still gets the second with 1 as its third value.
            If Not table.Columns.Contains("BreakPoint2_Monotonicity") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_Monotonicity"
            End If
            ' Final layout call for maps. It runs whether or not any column was added above.
            CalibrationSession.UpdateTableLayout(table, True)
        End If

        'CLEANUP <CalibrationCuboids>
        If AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationCuboids") Then
            ' The cuboids test differs from the others in one part. Besides dropping the table
            ' when Var_Min, NByteSingleValue or GroupID is absent, it also drops it when an
            ' EquiSpaced column is present. The table built below has no EquiSpaced, so it passes
            ' this test on later calls.
            If Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCuboids").Columns.Contains("Var_Min") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCuboids").Columns.Contains("NByteSingleValue") Or Not AppDataContainer.CalibrationDataSet.Tables("CalibrationCuboids").Columns.Contains("GroupID") Or AppDataContainer.CalibrationDataSet.Tables("CalibrationCuboids").Columns.Contains("EquiSpaced") Then
                AppDataContainer.CalibrationDataSet.Tables.Remove("CalibrationCuboids")
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & "remove table CalibrationCuboids"
            End If
        End If

        'CALIBRATION_CUBOIDS
        If Not AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationCuboids") Then
            ' New cuboids table with a value group and three breakpoint groups. It is the only
            ' table here with no EquiSpaced column, which the cleanup above relies on.
            table = AppDataContainer.CalibrationDataSet.Tables.Add("CalibrationCuboids")
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("CalibrationTypeID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Address", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetByte", 4, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("OffsetBit", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("GroupID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Type", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByte", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("NByteSingleValue", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Signed", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("VarNameL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL0", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("DescL1", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Count", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FactoryName", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Count", 3, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
            ' BreakPoint3_* is a shorter group. It has no FactoryName, Count or Monotonicity
            ' columns, and the upgrade branch below adds none of them.
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_Label", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_ScalingID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_FormulaID", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_Format", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_Unit", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_Min", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_Max", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_MinEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_MaxEdit", 7, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_ReferenceChannel", 10, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("IsArray", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("UseMaxSize", 1, True))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
            table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
            CalibrationSession.ModificheVariabili(True)
            CalibrationSession.Istruzioni = True
            CalibrationSession.StrIstruzioni &= vbNewLine & "add table CalibrationCuboids"
        Else
            ' Conversion runs on an existing cuboids table before any column is appended, as for
            ' the other tables that call it.
            ConvertSignedColumns("CalibrationCuboids")
            table = AppDataContainer.CalibrationDataSet.Tables("CalibrationCuboids")
            'add cuboids <FormulaID>
            If Not table.Columns.Contains("Var_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_FormulaID"
            End If
            'add cuboids 1 bp <FormulaID>
            If Not table.Columns.Contains("BreakPoint1_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FormulaID"
            End If
            'add cuboids 2 bp <FormulaID>
            If Not table.Columns.Contains("BreakPoint2_FormulaID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_FormulaID"
            End If
            'add cuboids 3 bp <FormulaID>
            If Not table.Columns.Contains("BreakPoint3_FormulaID") Then
                ' Each breakpoint FormulaID is checked by itself. An old table lacking all three
                ' gets BreakPoint1, BreakPoint2 and BreakPoint3 FormulaID appended in that order,
                ' with three log lines.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint3_FormulaID", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint3_FormulaID"
            End If
            'add cuboids <IncrementID>
            If Not table.Columns.Contains("Var_IncrementID") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Var_IncrementID", 10, ""))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Var_IncrementID"
            End If
            'add cuboids <Exportable>
            If Not table.Columns.Contains("Exportable") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Exportable", 1, True))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Exportable"
            ElseIf CType(table.Columns("Exportable").DefaultValue, Boolean) = False Then
                table.Columns("Exportable").DefaultValue = True
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " field default value Exportable"
            End If
            'add cuboids <Open>
            If Not table.Columns.Contains("Open") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Open", 1, False))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Open"
            End If
            'add cuboids <ELFVarType>
            If Not table.Columns.Contains("ELFVarType") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ELFVarType", 2, 0))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field ELFVarType"
            End If
            'add cuboids 1 bp <FactoryName>
            If Not table.Columns.Contains("BreakPoint1_FactoryName") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_FactoryName"
            End If
            'add cuboids 2 bp <FactoryName>
            If Not table.Columns.Contains("BreakPoint2_FactoryName") Then
                ' Only breakpoints 1 and 2 are checked for FactoryName, matching the create list,
                ' which has no BreakPoint3_FactoryName.
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_FactoryName", 10, Nothing))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_FactoryName"
            End If
            'add cuboids <Validated>
            If Not table.Columns.Contains("Validated") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Validated", 1, Nothing))
                For Each row As DataRow In table.Rows
                    row("Validated") = False
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Validated"
            End If
            'add cubuids <Notes>
            If Not table.Columns.Contains("Notes") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Notes", 10, ""))
                For Each row As DataRow In table.Rows
                    row("Notes") = ""
                    CalibrationSession.Istruzioni = True
                Next
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field Notes"
            End If
            'cuboids <BreakPoint1_Monotonicity> e <BreakPoint2_Monotonicity>
            If Not table.Columns.Contains("BreakPoint1_Monotonicity") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint1_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint1_Monotonicity"
            End If
            ' As for maps, the second monotonicity column is added independently, with 1 as its
            ' third value.
            If Not table.Columns.Contains("BreakPoint2_Monotonicity") Then
                table.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BreakPoint2_Monotonicity", 3, 1))
                CalibrationSession.ModificheVariabili(True)
                CalibrationSession.Istruzioni = True
                CalibrationSession.StrIstruzioni &= vbNewLine & table.TableName & " add field BreakPoint2_Monotonicity"
            End If
            ' Last step of the method: layout update for an upgraded cuboids table. A newly
            ' created cuboids table skips it, and nothing runs after this block.
            CalibrationSession.UpdateTableLayout(table, True)
        End If
    End Sub

End Module
End Namespace
