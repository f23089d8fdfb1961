' Copies the fields of the record currently selected in Values_Navigator into numbered items of
' ValuesBar, and converts between type or subtype ids and their display names.
' UpdateValuesBarFromCurrentRecord reads each column from the current DataRowView, formats
' numbers, and passes them to ValuesBar.ChangeItem by item index. It wraps the writes between two
' GestioneIncrizzamento calls, saving and then restoring its Boolean state. The four lookup
' functions scan the parallel lists TypeIDList/TypeNameList and SubTypeIDList/SubTypeNameList,
' where a value and its name share the same position.
Imports CalneZa.StringModule
Imports ECTSCLibrary2.PERMISSIONS_DB
Imports System.Runtime.InteropServices

Namespace IxdeLio
    Partial Public Class Values_Control
        Inherits System.Windows.Forms.UserControl

        ''' <summary>
        ''' The current row is re-read from the binding source on every access rather than cached,
        ''' so all values come from whichever record is current when this runs. CStr, CBool, CByte
        ''' and CDbl throw on DBNull, so the columns read with them must hold values. Only
        ''' FactoryName and ASAPName go through StringaNonNull.
        ''' </summary>
        Private Sub UpdateValuesBarFromCurrentRecord()

            Dim IncrizzamentoDiDefault As Boolean

            ' Without a device loaded the sidebar is left untouched.
            If DeviceDataSet IsNot Nothing Then

                ' The Boolean returned here is kept and passed back in at the end, so the state in
                ' force before the update is restored once every item is written.
                IncrizzamentoDiDefault = GestioneIncrizzamento(True)

                ValuesBar.ChangeItem(33, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Format")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(34, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Unit")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ' The column name is built from the language index, so index 2 reads "VarNameL2". A
                ' matching column must exist for every language in use.
                ValuesBar.ChangeItem(15, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("VarNameL" & CStr(SharedVars.extern_Selected_Language))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(16, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("DescL" & CStr(SharedVars.extern_Selected_Language))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(70, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Notes")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                ' ASAPName is optional in the table. When it is missing, item 17 gets Nothing and
                ' False in the sixth argument instead of a value and True.
                If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAPName") Then
                    ValuesBar.ChangeItem(17, Nothing, StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "ASAPName"), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    ValuesBar.ChangeItem(17, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If

                ' Same optional-column pattern for item 18. A missing ASAP3UsesELFAddress column
                ' shows False with False in the sixth argument.
                If CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("ASAP3UsesELFAddress") Then
                    ValuesBar.ChangeItem(18, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("ASAP3UsesELFAddress")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    ValuesBar.ChangeItem(18, Nothing, False, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If

                ValuesBar.ChangeItem(0, Nothing, StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "FactoryName"), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(5, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NByte")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(3, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("OffsetByte")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(6, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("NBit")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(4, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("OffsetBit")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


                ValuesBar.ChangeItem(8, Nothing, TipoEncoding(), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(9, Nothing, TipoVar(), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                ' When ELFVarType is 3 or the record uses a formula, items 21 and 26 get False in
                ' the sixth argument; otherwise they get True. Or evaluates both sides, so
                ' CurrentRecordUsesFormula runs even when the type is 3.
                If CByte(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("ELFVarType")) = 3 _
                    Or CurrentRecordUsesFormula() Then
                    ValuesBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    ValuesBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    ValuesBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    ValuesBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If
                ' Var_Min and Var_Max are written to items 21 and 26 whichever branch was taken
                ' above. The two-step order lets the sixth argument and the text be set by
                ' separate calls.
                ValuesBar.ChangeItem(21, Nothing, CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(26, Nothing, CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ' Each edit limit is given the bounds it must stay within. MinEdit ranges from
                ' Var_Min to the current MaxEdit, and MaxEdit from the current MinEdit to Var_Max.
                ' For example, with Min 0, Max 100, MinEdit 10 and MaxEdit 90, item 22 gets bounds
                ' 0 and 90, and item 25 gets bounds 10 and 100.
                ValuesBar.ChangeItem(22, Nothing, CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MinEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Min")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MaxEdit")), Nothing)
                ValuesBar.ChangeItem(25, Nothing, CalneZa.StringModule.NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MaxEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_MinEdit")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Var_Max")), Nothing)

                ' Runs only after all four limit items hold the new record's values, so it sees a
                ' consistent set.
                CheckMinEditMaxEditColors()

                ' The empty Then branch means item 60 is changed only when the extended role is
                ' enabled. Otherwise it keeps whatever it last showed.
                If Not Main.RoleExtendedEnabled Then
                Else
                    ' A formula record cannot stay exportable. If its Exportable flag is set, it
                    ' is cleared in the row itself, the change flag is raised and the change state
                    ' is refreshed. Item 60 then shows the cleared value with False in the sixth
                    ' argument.
                    If CurrentRecordUsesFormula() Then
                        'Disponibile solo per variabili che non usano formule
                        If CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Exportable")) Then
                            CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Exportable") = False
                            SetChangedflag(True)
                            AggiornaStatoModifiche()
                        End If
                        ValuesBar.ChangeItem(60, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Exportable")), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    Else
                        ValuesBar.ChangeItem(60, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Exportable")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    End If
                End If

                ValuesBar.ChangeItem(61, Nothing, CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row.Item("Open")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                GestioneIncrizzamento(IncrizzamentoDiDefault)

            End If

        End Sub


        ''' <summary>
        ''' Linear search returning the name at the first position whose id matches. For example,
        ''' with TypeIDList {1, 5} and TypeNameList {"A", "B"}, an id of 5 gives "B". An id that is
        ''' not present gives "". With duplicate ids the earliest entry wins. TypeNameList must be
        ''' at least as long as TypeIDList for the index to be valid.
        ''' </summary>
        Private Function GetTypeNameFromId(ByVal VarType As Integer) As String

            Dim array_pos As Integer = 0
            Dim VarTypeName As String = ""

            For array_pos = 0 To TypeIDList.Count - 1
                If TypeIDList.Item(array_pos) = VarType Then
                    VarTypeName = TypeNameList.Item(array_pos)
                    Exit For
                End If
            Next

            Return VarTypeName

        End Function


        ''' <summary>
        ''' Reverse of GetTypeNameFromId. Name comparison uses VB string equality, and the first
        ''' match wins. An unknown name returns 0, which a caller cannot tell apart from a listed id
        ''' of 0.
        ''' </summary>
        Private Function GetTypeIdFromName(ByVal VarTypeName As String) As Integer

            Dim array_pos As Integer = 0
            Dim VarTypeId As Integer = 0

            For array_pos = 0 To TypeNameList.Count - 1
                If TypeNameList.Item(array_pos) = VarTypeName Then
                    VarTypeId = TypeIDList.Item(array_pos)
                    Exit For
                End If
            Next

            Return VarTypeId

        End Function


        ''' <summary>
        ''' Same search over the subtype lists. Each stored id is converted with CInt before
        ''' comparing, so an entry that cannot convert to Integer throws instead of being skipped.
        ''' </summary>
        Private Function GetSubTypeNameFromId(ByVal CalcType As Integer) As String

            Dim array_pos As Integer = 0
            Dim VarTypeName As String = ""

            For array_pos = 0 To SubTypeIDList.Count - 1
                If CInt(SubTypeIDList.Item(array_pos)) = CalcType Then
                    VarTypeName = SubTypeNameList.Item(array_pos)
                    Exit For
                End If
            Next


            Return VarTypeName

        End Function


        ''' <summary>
        ''' Returns the CInt of the subtype id at the first matching name, or 0 when no name
        ''' matches.
        ''' </summary>
        Private Function GetSubTypeIdFromName(ByVal VarTypeName As String) As Integer

            Dim array_pos As Integer = 0
            Dim dataTypeId As Integer = 0

            For array_pos = 0 To SubTypeNameList.Count - 1
                If SubTypeNameList.Item(array_pos) = VarTypeName Then
                    dataTypeId = CInt(SubTypeIDList.Item(array_pos))
                    Exit For
                End If
            Next

            Return dataTypeId

        End Function


    End Class
End Namespace
