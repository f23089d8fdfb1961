' Exports the control's in-memory calibration data to an XML file shaped as a symbol database. The
' method builds a fresh DataSet with two tables: "Conversion", filled from the scaling rows, and
' "Symbol", filled with one row per channel, scalar value, curve, map and shared axis. Each source
' table in MyDataSet is read only if present, so any missing kind is skipped. The source column
' names are mapped onto a fixed schema in which each symbol has a variable part and up to two axis
' parts. The result is written together with its schema, so a reader recovers the column types and
' defaults.
Imports System.Xml.Serialization
Imports CalneZa

Partial Public Class GallaDorForm
    Inherits UserControl

    ''' <summary>
    ''' Takes the target path from DatabaseFileName and writes only when SalvaSecco returns True for
    ''' it. Nothing is written to disk until the last step, so an exception while reading any source
    ''' row leaves no file behind.
    ''' </summary>
    Public Sub ExportToSymbolDatabaseCode()
        Dim FileName As String = ""
        ' The path is copied into a local, and the same local goes to both SalvaSecco and
        ' WriteXml.
        FileName = DatabaseFileName
        If SalvaSecco(FileName) Then
            ' A new DataSet is built on each call and reads nothing from MyDataSet's schema, so
            ' the output layout depends only on the columns defined below.
            Dim varFileSymbolDataSet As New DataSet
            Dim varFileSymbolDataColumn As DataColumn
            Dim varFileSymbolDataTable As DataTable
            Dim varFileCalibrationScalingDataTable As DataTable
            Dim varFileSymbolDataRow As DataRow
            Dim varFileCalibrationScalingDataRow As DataRow

            ' The Symbol table has one flat row per exported item: a Variable_ group, then Axis1_
            ' and Axis2_ groups with the same six fields each, then the Dimension counts and the
            ' SharedAxis/NoAxis flags. Description is never assigned in this method, so every row
            ' keeps its empty default.
            varFileSymbolDataTable = New DataTable("Symbol")

            varFileSymbolDataColumn = New DataColumn("Description", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Size", Type.GetType("System.Int32"))
            varFileSymbolDataColumn.DefaultValue = 0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Signed", Type.GetType("System.Boolean"))
            varFileSymbolDataColumn.DefaultValue = False
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Float", Type.GetType("System.Boolean"))
            varFileSymbolDataColumn.DefaultValue = False
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Adjustable", Type.GetType("System.Boolean"))
            varFileSymbolDataColumn.DefaultValue = False
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_FactoryName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_ConversionName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_WeakLowerBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_WeakUpperBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_Unit", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Variable_Format", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Dimension1_ElementCount", Type.GetType("System.Int32"))
            ' The element counts default to 1 rather than 0, so a row that never sets them still
            ' reads as a single element. Every loop below sets both counts explicitly anyway.
            varFileSymbolDataColumn.DefaultValue = 1
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Dimension2_ElementCount", Type.GetType("System.Int32"))
            varFileSymbolDataColumn.DefaultValue = 1
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_FactoryName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_ConversionName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_WeakLowerBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_WeakUpperBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_Unit", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis1_Format", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_FactoryName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_ConversionName", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_WeakLowerBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_WeakUpperBound", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_Unit", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("Axis2_Format", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("SharedAxis", Type.GetType("System.Boolean"))
            varFileSymbolDataColumn.DefaultValue = False
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("NoAxis", Type.GetType("System.Boolean"))
            varFileSymbolDataColumn.DefaultValue = False
            varFileSymbolDataTable.Columns.Add(varFileSymbolDataColumn)

            ' The Conversion table holds the scaling definitions that the Symbol rows refer to by
            ' name through the *_ConversionName columns. The same column variable is reused here,
            ' which is harmless because each New DataColumn is a separate instance and has already
            ' been added to its table.
            varFileCalibrationScalingDataTable = New DataTable("Conversion")

            varFileSymbolDataColumn = New DataColumn("Name", Type.GetType("System.String"))
            varFileSymbolDataColumn.DefaultValue = ""
            varFileCalibrationScalingDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("NumeratorGain", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileCalibrationScalingDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("NumeratorOffset", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileCalibrationScalingDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("DenominatorGain", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileCalibrationScalingDataTable.Columns.Add(varFileSymbolDataColumn)

            varFileSymbolDataColumn = New DataColumn("DenominatorOffset", Type.GetType("System.Double"))
            varFileSymbolDataColumn.DefaultValue = 0.0
            varFileCalibrationScalingDataTable.Columns.Add(varFileSymbolDataColumn)


            ' Each CalibrationScalings row becomes one Conversion row: ID becomes Name, G1/O1
            ' become the numerator gain and offset, and G2/O2 become the denominator gain and
            ' offset. The values are copied raw without Convert, so a DBNull in the source is
            ' stored as null rather than as the 0.0 column default.
            If MyDataSet.Tables.Contains("CalibrationScalings") Then
                For i As Integer = 0 To MyDataSet.Tables("CalibrationScalings").Rows.Count - 1
                    varFileCalibrationScalingDataRow = varFileCalibrationScalingDataTable.NewRow
                    varFileCalibrationScalingDataRow("Name") = MyDataSet.Tables("CalibrationScalings").Rows(i)("ID")
                    varFileCalibrationScalingDataRow("NumeratorGain") = MyDataSet.Tables("CalibrationScalings").Rows(i)("G1")
                    varFileCalibrationScalingDataRow("NumeratorOffset") = MyDataSet.Tables("CalibrationScalings").Rows(i)("O1")
                    varFileCalibrationScalingDataRow("DenominatorGain") = MyDataSet.Tables("CalibrationScalings").Rows(i)("G2")
                    varFileCalibrationScalingDataRow("DenominatorOffset") = MyDataSet.Tables("CalibrationScalings").Rows(i)("O2")
                    varFileCalibrationScalingDataTable.Rows.Add(varFileCalibrationScalingDataRow)
                Next
            End If

            ' Channels are exported as measured symbols. Adjustable is False, there is no axis
            ' (NoAxis True), and bounds come from MinGraph/MaxGraph instead of the edit limits
            ' that the calibration tables use.
            If MyDataSet.Tables.Contains("Channels") Then
                With MyDataSet.Tables("Channels")
                    For i As Integer = 0 To .Rows.Count - 1
                        varFileSymbolDataRow = varFileSymbolDataTable.NewRow
                        ' Size, Signed and FactoryName are copied directly and converted by the
                        ' DataColumn to its type, while the other fields go through Convert first.
                        varFileSymbolDataRow("Size") = .Rows(i)("NByteSingleValue")
                        varFileSymbolDataRow("Signed") = .Rows(i)("Signed")
                        ' Float is True only when ELFVarType converts to exactly 3. Any other
                        ' integer gives False, and a DBNull here throws InvalidCastException out
                        ' of the method.
                        varFileSymbolDataRow("Float") = Convert.ToInt32(.Rows(i)("ELFVarType")) = 3
                        varFileSymbolDataRow("Adjustable") = False
                        varFileSymbolDataRow("Variable_FactoryName") = .Rows(i)("FactoryName")
                        ' Convert.ToString turns DBNull into an empty string, so a channel without
                        ' a scaling ID gets an empty conversion name instead of failing.
                        varFileSymbolDataRow("Variable_ConversionName") = Convert.ToString(.Rows(i)("Channel_ScalingID"))
                        varFileSymbolDataRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(i)("MinGraph"))
                        varFileSymbolDataRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(i)("MaxGraph"))
                        varFileSymbolDataRow("Variable_Unit") = Convert.ToString(.Rows(i)("Unit"))
                        ' Every "0" digit placeholder in the format becomes "#". For example,
                        ' "0.00" is exported as "#.##" and "00" as "##"; other characters are left
                        ' unchanged.
                        varFileSymbolDataRow("Variable_Format") = Replace(Convert.ToString(.Rows(i)("Format")), "0", "#")
                        Try
                            ' The element count is the total byte length divided by the bytes per
                            ' value. VB's "/" yields a Double, so NByte 8 and NByteSingleValue 2
                            ' give 4.0, which is stored as 4.
                            varFileSymbolDataRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(i)("NByte")) / Convert.ToInt32(.Rows(i)("NByteSingleValue"))
                        Catch
                            ' If either byte count can't be converted, or the quotient can't be
                            ' stored as an Int32 (for example NByteSingleValue 0 gives an infinite
                            ' quotient), the channel is exported as a single element. This is the
                            ' only guarded conversion in the method.
                            varFileSymbolDataRow("Dimension1_ElementCount") = 1
                        End Try
                        varFileSymbolDataRow("Dimension2_ElementCount") = 1
                        ' The axis fields are set explicitly to the same values as their column
                        ' defaults, so the row content doesn't depend on those defaults.
                        varFileSymbolDataRow("Axis1_FactoryName") = ""
                        varFileSymbolDataRow("Axis1_ConversionName") = ""
                        varFileSymbolDataRow("Axis1_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis1_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis1_Unit") = ""
                        varFileSymbolDataRow("Axis1_Format") = ""
                        varFileSymbolDataRow("Axis2_FactoryName") = ""
                        varFileSymbolDataRow("Axis2_ConversionName") = ""
                        varFileSymbolDataRow("Axis2_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis2_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis2_Unit") = ""
                        varFileSymbolDataRow("Axis2_Format") = ""
                        varFileSymbolDataRow("SharedAxis") = False
                        varFileSymbolDataRow("NoAxis") = True
                        varFileSymbolDataTable.Rows.Add(varFileSymbolDataRow)
                    Next
                End With
            End If


            ' CalibrationValues rows are exported as adjustable scalars. They use the Var_ columns
            ' for conversion, edit bounds, unit and format, and both dimensions are fixed at 1
            ' with no axes.
            If MyDataSet.Tables.Contains("CalibrationValues") Then
                With MyDataSet.Tables("CalibrationValues")
                    For i As Integer = 0 To .Rows.Count - 1
                        varFileSymbolDataRow = varFileSymbolDataTable.NewRow
                        varFileSymbolDataRow("Size") = .Rows(i)("NByteSingleValue")
                        varFileSymbolDataRow("Signed") = .Rows(i)("Signed")
                        ' The float test is the same as for channels: True only when ELFVarType is
                        ' 3.
                        varFileSymbolDataRow("Float") = Convert.ToInt32(.Rows(i)("ELFVarType")) = 3
                        varFileSymbolDataRow("Adjustable") = True
                        varFileSymbolDataRow("Variable_FactoryName") = .Rows(i)("FactoryName")
                        varFileSymbolDataRow("Variable_ConversionName") = Convert.ToString(.Rows(i)("Var_ScalingID"))
                        varFileSymbolDataRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(i)("Var_MinEdit"))
                        varFileSymbolDataRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(i)("Var_MaxEdit"))
                        varFileSymbolDataRow("Variable_Unit") = Convert.ToString(.Rows(i)("Var_Unit"))
                        ' The same "0"-to-"#" substitution is applied, here to Var_Format.
                        varFileSymbolDataRow("Variable_Format") = Replace(Convert.ToString(.Rows(i)("Var_Format")), "0", "#")
                        varFileSymbolDataRow("Dimension1_ElementCount") = 1
                        varFileSymbolDataRow("Dimension2_ElementCount") = 1
                        varFileSymbolDataRow("Axis1_FactoryName") = ""
                        varFileSymbolDataRow("Axis1_ConversionName") = ""
                        varFileSymbolDataRow("Axis1_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis1_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis1_Unit") = ""
                        varFileSymbolDataRow("Axis1_Format") = ""
                        varFileSymbolDataRow("Axis2_FactoryName") = ""
                        varFileSymbolDataRow("Axis2_ConversionName") = ""
                        varFileSymbolDataRow("Axis2_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis2_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis2_Unit") = ""
                        varFileSymbolDataRow("Axis2_Format") = ""
                        varFileSymbolDataRow("SharedAxis") = False
                        varFileSymbolDataRow("NoAxis") = True
                        varFileSymbolDataTable.Rows.Add(varFileSymbolDataRow)
                    Next
                End With
            End If

            ' Curves are one-dimensional. Dimension1 comes from BreakPoint1_Count, the Axis1
            ' fields come from the BreakPoint1_ columns, and the Axis2 fields stay empty.
            If MyDataSet.Tables.Contains("CalibrationCurves") Then
                With MyDataSet.Tables("CalibrationCurves")
                    For i As Integer = 0 To .Rows.Count - 1
                        varFileSymbolDataRow = varFileSymbolDataTable.NewRow
                        varFileSymbolDataRow("Size") = .Rows(i)("NByteSingleValue")
                        varFileSymbolDataRow("Signed") = .Rows(i)("Signed")
                        varFileSymbolDataRow("Float") = Convert.ToInt32(.Rows(i)("ELFVarType")) = 3
                        varFileSymbolDataRow("Adjustable") = True
                        varFileSymbolDataRow("Variable_FactoryName") = .Rows(i)("FactoryName")
                        varFileSymbolDataRow("Variable_ConversionName") = Convert.ToString(.Rows(i)("Var_ScalingID"))
                        varFileSymbolDataRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(i)("Var_MinEdit"))
                        varFileSymbolDataRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(i)("Var_MaxEdit"))
                        varFileSymbolDataRow("Variable_Unit") = Convert.ToString(.Rows(i)("Var_Unit"))
                        varFileSymbolDataRow("Variable_Format") = Replace(Convert.ToString(.Rows(i)("Var_Format")), "0", "#")
                        ' Convert.ToInt32 on a DBNull count throws, so every curve row needs a
                        ' BreakPoint1_Count.
                        varFileSymbolDataRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(i)("BreakPoint1_Count"))
                        varFileSymbolDataRow("Dimension2_ElementCount") = 1
                        ' A curve's axis gets its own factory name, conversion, edit bounds, unit
                        ' and format, all taken from the BreakPoint1_ columns of the same row.
                        varFileSymbolDataRow("Axis1_FactoryName") = Convert.ToString(.Rows(i)("BreakPoint1_FactoryName"))
                        varFileSymbolDataRow("Axis1_ConversionName") = Convert.ToString(.Rows(i)("BreakPoint1_ScalingID"))
                        varFileSymbolDataRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MinEdit"))
                        varFileSymbolDataRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MaxEdit"))
                        varFileSymbolDataRow("Axis1_Unit") = Convert.ToString(.Rows(i)("BreakPoint1_Unit"))
                        ' The axis format gets the same digit substitution, so "0.0" becomes
                        ' "#.#".
                        varFileSymbolDataRow("Axis1_Format") = Replace(Convert.ToString(.Rows(i)("BreakPoint1_Format")), "0", "#")
                        varFileSymbolDataRow("Axis2_FactoryName") = ""
                        varFileSymbolDataRow("Axis2_ConversionName") = ""
                        varFileSymbolDataRow("Axis2_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis2_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis2_Unit") = ""
                        varFileSymbolDataRow("Axis2_Format") = ""
                        ' The Type code of the row decides NoAxis. Type must convert to an
                        ' integer, or the export throws.
                        Dim varType As Integer = Convert.ToInt32(.Rows(i)("Type"))
                        varFileSymbolDataRow("SharedAxis") = False
                        ' Only the codes 62, 64, 67, 72 and 74 mark a curve as having no axis. Any
                        ' other code, including ones not listed, leaves NoAxis False even though
                        ' the Axis1 fields were filled above. For example, Type 64 gives NoAxis
                        ' True and Type 66 gives False.
                        Select Case varType
                            Case 62, 64, 67, 72, 74
                                varFileSymbolDataRow("NoAxis") = True
                            Case Else
                                varFileSymbolDataRow("NoAxis") = False
                        End Select

                        ' Curve rows follow the channel and value rows in the Symbol table,
                        ' because rows are appended in the order the source tables are processed.
                        varFileSymbolDataTable.Rows.Add(varFileSymbolDataRow)
                    Next
                End With
            End If

            ' Maps are two-dimensional. Dimension1 and Dimension2 come from BreakPoint1_Count and
            ' BreakPoint2_Count, and each axis is filled from its own BreakPoint1_ or BreakPoint2_
            ' column group.
            If MyDataSet.Tables.Contains("CalibrationMaps") Then
                With MyDataSet.Tables("CalibrationMaps")
                    For i As Integer = 0 To .Rows.Count - 1
                        varFileSymbolDataRow = varFileSymbolDataTable.NewRow
                        varFileSymbolDataRow("Size") = .Rows(i)("NByteSingleValue")
                        varFileSymbolDataRow("Signed") = .Rows(i)("Signed")
                        varFileSymbolDataRow("Float") = Convert.ToInt32(.Rows(i)("ELFVarType")) = 3
                        varFileSymbolDataRow("Adjustable") = True
                        varFileSymbolDataRow("Variable_FactoryName") = .Rows(i)("FactoryName")
                        varFileSymbolDataRow("Variable_ConversionName") = Convert.ToString(.Rows(i)("Var_ScalingID"))
                        varFileSymbolDataRow("Variable_WeakLowerBound") = Convert.ToDouble(.Rows(i)("Var_MinEdit"))
                        varFileSymbolDataRow("Variable_WeakUpperBound") = Convert.ToDouble(.Rows(i)("Var_MaxEdit"))
                        varFileSymbolDataRow("Variable_Unit") = Convert.ToString(.Rows(i)("Var_Unit"))
                        varFileSymbolDataRow("Variable_Format") = Replace(Convert.ToString(.Rows(i)("Var_Format")), "0", "#")
                        varFileSymbolDataRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(i)("BreakPoint1_Count"))
                        ' The two counts are kept separately rather than multiplied, so a map of 8
                        ' by 16 breakpoints is exported as 8 and 16, not as 128 elements.
                        varFileSymbolDataRow("Dimension2_ElementCount") = Convert.ToInt32(.Rows(i)("BreakPoint2_Count"))
                        varFileSymbolDataRow("Axis1_FactoryName") = Convert.ToString(.Rows(i)("BreakPoint1_FactoryName"))
                        varFileSymbolDataRow("Axis1_ConversionName") = Convert.ToString(.Rows(i)("BreakPoint1_ScalingID"))
                        varFileSymbolDataRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MinEdit"))
                        varFileSymbolDataRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MaxEdit"))
                        varFileSymbolDataRow("Axis1_Unit") = Convert.ToString(.Rows(i)("BreakPoint1_Unit"))
                        varFileSymbolDataRow("Axis1_Format") = Replace(Convert.ToString(.Rows(i)("BreakPoint1_Format")), "0", "#")
                        ' The second axis fills the Axis2_ group with the same conversions as the
                        ' first, so a DBNull in BreakPoint2_MinEdit or BreakPoint2_MaxEdit throws
                        ' just as it would for axis 1.
                        varFileSymbolDataRow("Axis2_FactoryName") = Convert.ToString(.Rows(i)("BreakPoint2_FactoryName"))
                        varFileSymbolDataRow("Axis2_ConversionName") = Convert.ToString(.Rows(i)("BreakPoint2_ScalingID"))
                        varFileSymbolDataRow("Axis2_WeakLowerBound") = Convert.ToDouble(.Rows(i)("BreakPoint2_MinEdit"))
                        varFileSymbolDataRow("Axis2_WeakUpperBound") = Convert.ToDouble(.Rows(i)("BreakPoint2_MaxEdit"))
                        varFileSymbolDataRow("Axis2_Unit") = Convert.ToString(.Rows(i)("BreakPoint2_Unit"))
                        ' The "0"-to-"#" substitution is applied to the second axis format too.
                        varFileSymbolDataRow("Axis2_Format") = Replace(Convert.ToString(.Rows(i)("BreakPoint2_Format")), "0", "#")
                        ' Maps use their own code set for NoAxis, distinct from the curve set
                        ' above.
                        Dim varType As Integer = Convert.ToInt32(.Rows(i)("Type"))
                        varFileSymbolDataRow("SharedAxis") = False
                        ' For maps, only 63, 65, 68, 73 and 75 set NoAxis True. For example, Type
                        ' 63 gives True and Type 62, which is a no-axis code for curves, gives
                        ' False here.
                        Select Case varType
                            Case 63, 65, 68, 73, 75
                                varFileSymbolDataRow("NoAxis") = True
                            Case Else
                                varFileSymbolDataRow("NoAxis") = False
                        End Select
                        varFileSymbolDataTable.Rows.Add(varFileSymbolDataRow)
                    Next
                End With
            End If

            ' Shared axes are exported as adjustable symbols flagged SharedAxis True and NoAxis
            ' False. Their data is described entirely through the Axis1 fields, and the Variable
            ' fields stay empty.
            If MyDataSet.Tables.Contains("CalibrationSharedAxes") Then
                With MyDataSet.Tables("CalibrationSharedAxes")
                    For i As Integer = 0 To .Rows.Count - 1
                        varFileSymbolDataRow = varFileSymbolDataTable.NewRow
                        varFileSymbolDataRow("Size") = .Rows(i)("NByteSingleValue")
                        varFileSymbolDataRow("Signed") = .Rows(i)("Signed")
                        varFileSymbolDataRow("Float") = Convert.ToInt32(.Rows(i)("ELFVarType")) = 3
                        varFileSymbolDataRow("Adjustable") = True
                        ' The Variable group is cleared because a shared axis has no variable part
                        ' of its own. Its FactoryName goes to Axis1_FactoryName below, not to
                        ' Variable_FactoryName.
                        varFileSymbolDataRow("Variable_FactoryName") = ""
                        varFileSymbolDataRow("Variable_ConversionName") = ""
                        varFileSymbolDataRow("Variable_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Variable_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Variable_Unit") = ""
                        varFileSymbolDataRow("Variable_Format") = ""
                        ' Only the breakpoint count sets the size of a shared axis. Dimension2
                        ' stays 1.
                        varFileSymbolDataRow("Dimension1_ElementCount") = Convert.ToInt32(.Rows(i)("BreakPoint1_Count"))
                        varFileSymbolDataRow("Dimension2_ElementCount") = 1
                        varFileSymbolDataRow("Axis1_FactoryName") = Convert.ToString(.Rows(i)("FactoryName"))
                        varFileSymbolDataRow("Axis1_ConversionName") = Convert.ToString(.Rows(i)("BreakPoint1_ScalingID"))
                        varFileSymbolDataRow("Axis1_WeakLowerBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MinEdit"))
                        varFileSymbolDataRow("Axis1_WeakUpperBound") = Convert.ToDouble(.Rows(i)("BreakPoint1_MaxEdit"))
                        varFileSymbolDataRow("Axis1_Unit") = Convert.ToString(.Rows(i)("BreakPoint1_Unit"))
                        varFileSymbolDataRow("Axis1_Format") = Replace(Convert.ToString(.Rows(i)("BreakPoint1_Format")), "0", "#")
                        varFileSymbolDataRow("Axis2_FactoryName") = ""
                        varFileSymbolDataRow("Axis2_ConversionName") = ""
                        varFileSymbolDataRow("Axis2_WeakLowerBound") = 0.0
                        varFileSymbolDataRow("Axis2_WeakUpperBound") = 0.0
                        varFileSymbolDataRow("Axis2_Unit") = ""
                        varFileSymbolDataRow("Axis2_Format") = ""
                        ' Type is read and converted here too, so a row whose Type can't be
                        ' converted still throws, even though the flags below don't depend on it.
                        Dim varType As Integer = Convert.ToInt32(.Rows(i)("Type"))
                        varFileSymbolDataRow("SharedAxis") = True
                        varFileSymbolDataRow("NoAxis") = False
                        varFileSymbolDataTable.Rows.Add(varFileSymbolDataRow)
                    Next
                End With
            End If

            ' Conversion is added before Symbol, so it comes first in the written XML. Tables can
            ' belong to only one DataSet, and these two were never added anywhere else.
            varFileSymbolDataSet.Tables.Add(varFileCalibrationScalingDataTable)
            varFileSymbolDataSet.Tables.Add(varFileSymbolDataTable)

            ' WriteSchema embeds the XSD for both tables alongside the data, so a reader gets the
            ' column types (Int32, Double, Boolean) and default values back, not just strings. An
            ' existing file at FileName is overwritten.
            varFileSymbolDataSet.WriteXml(FileName, XmlWriteMode.WriteSchema)
        End If
    End Sub

End Class
