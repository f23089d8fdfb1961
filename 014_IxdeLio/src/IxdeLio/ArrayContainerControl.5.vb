' Keeps the array editor's toolbar (ArrayBar) in step with the array record selected in
' MyNavigator. The byte width of one value is set from the array type code and written back into
' the current row. The theoretical array size is computed from the row counts of the binding
' sources picked by _codTipo and compared with the stored byte count to flag a mismatch. The type
' names shown in the toolbar's list are loaded, in the current language, into two parallel name
' and ID lists.
Imports CalneZa.StringModule

Namespace IxdeLio

Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    Private eXIOhU2wV6H As Byte


    ''' <summary>
    ''' Sets toolbar item 12 and the row's NByteSingleValue to 0, 1 or 2 from the type code. The
    ''' value is 0 when POD_TypeModification is on and the row's Address is empty. Otherwise types
    ''' 60, 2, 3, 7, 8, 62, 63, 67, 68, 72 and 73 get 1, and types 61, 4, 5, 64, 65, 74 and 75 get
    ''' 2. Any other code only resets item 10.
    ''' </summary>
    Public Sub AggiornaNBytesSingleValueArray()
        ' Returns early until the navigator is set up, so neither the toolbar nor the row is
        ' touched during initialisation.
        If Navigator_inizializzato = False Then
            Exit Sub
        End If
        ' Val reads the leading number of the text, so empty or non-numeric text gives 0. Since 0
        ' matches no case, it falls to Case Else.
        Select Case Val(ArrayTypeJocker.Text)
            Case 60
                ' And is not short-circuiting, so StringaNonNull reads the Address column even
                ' when POD_TypeModification is False.
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    ' The column is written only when its value differs, so a row already holding
                    ' the right width is not assigned again.
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "1",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1
                    End If
                End If
                ' Every branch except 2 and 3 sends item 10 False in the third, fifth and sixth
                ' arguments.
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            Case 61
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "2",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2
                    End If
                End If
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            Case 2, 3
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "1",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1
                    End If
                End If
                ' Types 2 and 3 are the only ones that send True to item 10, in the fifth and
                ' sixth arguments, and they leave its third argument unset.
                ArrayBar.ChangeItem(10,,,, True, True,,)
            Case 4, 5
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "2",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2
                    End If
                End If
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            Case 7, 8
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "1",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1
                    End If
                End If
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            Case 62, 63, 67, 68, 72, 73
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "1",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 1 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 1
                    End If
                End If
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            Case 64, 65, 74, 75
                If POD_TypeModification = True And StringaNonNull(CType(MyNavigator.BindingSource.Current, DataRowView).Row, "Address") = "" Then
                    ArrayBar.ChangeItem(12, , "0",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    End If
                Else
                    ArrayBar.ChangeItem(12, , "2",,,,,)
                    If CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 2 Then
                        CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 2
                    End If
                End If
                ArrayBar.ChangeItem(10,, False,, False, False,,)
            ' Unlisted types leave item 12 and NByteSingleValue as they are and only reset item
            ' 10.
            Case Else
                ArrayBar.ChangeItem(10,, False,, False, False,,)
        End Select
    End Sub

    ''' <summary>
    ''' Computes the theoretical byte size of the current array, shows it in toolbar item 11 and
    ''' marks item 5 as in error when it differs from the stored NByte. NomeTabella is not read.
    ''' </summary>
    Public Sub AggiornaSizeTeoricaArray(ByVal NomeTabella As String)
        If MyNavigator.BindingSource.Current Is Nothing Then
            Exit Sub
        End If
        ' The counts stay 0 for any _codTipo other than 0 to 3. Only types 2 and 3 supply
        ' breakpoints, and only type 3 sets a column step of 1.
        Dim intMyNOfRowSteps As Integer = 0
        Dim intMyNOfRowBreakPoints As Integer = 0
        Dim intMyNOfColStep As Integer = 0

        Select Case _codTipo
            Case 0
                intMyNOfRowSteps = CInt(ArrayArrayFix1BindingSource.Count)
            Case 1
                intMyNOfRowSteps = CInt(ArrayArray1BindingSource.Count)
            Case 2
                intMyNOfRowSteps = CInt(ArrayArray2RowBindingSource.Count)
                intMyNOfRowBreakPoints = CInt(ArrArray2RowBindingSource.Count)
            Case 3
                intMyNOfRowSteps = CInt(ArrayArray3RowBindingSource.Count)
                intMyNOfRowBreakPoints = CInt(ArrArray3RowBindingSource.Count)
                intMyNOfColStep = 1
        End Select

        'calcola teorica array


        Dim intCurrArrayNByte As Integer
        Dim intCurrArrayNByteSingleValue As Integer
        ' If either read fails, the empty Catch leaves the remaining value at its default of 0.
        ' For example, a failed NByte read gives 0 for both values, which are then passed on to
        ' the size calculation.
        Try
            intCurrArrayNByte = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByte"))
            intCurrArrayNByteSingleValue = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("NByteSingleValue"))
        Catch
        End Try

        Dim bEquiSpaced As Boolean = False
        ' EquiSpaced is optional. Tables without that column are treated as not equispaced.
        If CType(MyNavigator.BindingSource.Current, DataRowView).Row.Table.Columns.Contains("EquiSpaced") = True Then
            bEquiSpaced = CBool(CType(MyNavigator.BindingSource.Current, DataRowView).Row("EquiSpaced"))
        End If
        ' Type is read outside the Try, so a missing or null Type value raises an exception to the
        ' caller.
        Dim intCurrArrayType As Integer = CInt(CType(MyNavigator.BindingSource.Current, DataRowView).Row("Type"))

        Dim intArrayTheoreticalSize As Integer = TheoreticalArraySize(intMyNOfRowSteps, intMyNOfRowBreakPoints, intMyNOfColStep, intCurrArrayNByte, intCurrArrayNByteSingleValue, bEquiSpaced, intCurrArrayType)
        ' Str puts a leading space before non-negative numbers, so Trim is needed. For example, 24
        ' becomes " 24" and then "24".
        ArrayBar.ChangeItem(11,, Trim(Str(intArrayTheoreticalSize)),,,,,)
        ' A theoretical size of 24 against a stored NByte of 20 marks item 5 in error and reports
        ' the Home prefix status as False. Equal values clear the error and report True.
        If intArrayTheoreticalSize <> intCurrArrayNByte Then

            ArrayBar.SetItemIsInError(5, True)
            ArrayBPPrefixStatusChanged("Home", False)
        Else
            ArrayBar.SetItemIsInError(5, False)
            ArrayBPPrefixStatusChanged("Home", True)
        End If
    End Sub
    ''' <summary>
    ''' Reloads the toolbar's type list from dt, using the column for the selected language.
    ''' </summary>
    Public Sub FillTypeLlist(ByVal dt As DataTable)

        TypeNameList.Clear()
        TypeIDList.Clear()
        ' Rows are read through DefaultView.ToTable, so the list follows the view's current sort
        ' and filter, not the raw table order.
        For Each pDtRow As DataRow In dt.DefaultView.ToTable().Rows
            ' The column name is built from the language number: language 2 reads column "L2".
            ' Names and IDs are added together, so the same index in both lists refers to the same
            ' type.
            TypeNameList.Add(CStr(pDtRow.Item("L" & Trim(Str(SharedVars.extern_Selected_Language)))))
            TypeIDList.Add(CInt(pDtRow.Item("ID")))
        Next
        ' Only the names go to toolbar item 30. A selected index there can be mapped back to an ID
        ' through TypeIDList.
        ArrayBar.ChangeItem(30,,, TypeNameList,,,,,,,)

    End Sub

End Class
End Namespace
