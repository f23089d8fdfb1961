Imports CalneZa.StringModule
Imports System.Data.OleDb
Imports System.IO
Imports ValnoTix
Imports DorroLio.BRISATIXDbClass
Imports System.Math
Imports System.Windows.Forms.ColumnHeader
Imports System.Windows.Forms
Imports GallaNor.ModuleFunzioniLowClass_AC
Imports DevComponents.DotNetBar.SuperGrid
Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Fills the grid from the columns named prefisso plus a field, e.g. "BreakPoint1_" reads
    ''' "BreakPoint1_Label" and "BreakPoint1_Min". Every such column but the optional Count must exist
    ''' and be non-null, since CStr on DBNull throws.
    ''' </summary>
    Sub AggiornaVariabiliModificabiliBpArray_AssiInclusi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)
        ' variabili uguali per tutti gli asselli e sempre editabili (descrizione)
        V_Control.BpBar.ChangeItem(90, , , , True)

        ' variabili uguali per tutti gli asselli ma non sempre editabili
        V_Control.BpBar.ChangeItem(20, , , , True)
        V_Control.BpBar.ChangeItem(22, , , , True)
        V_Control.BpBar.ChangeItem(25, , , , True)
        V_Control.BpBar.ChangeItem(21, , , , True)
        V_Control.BpBar.ChangeItem(26, , , , True)
        V_Control.BpBar.ChangeItem(33, , , , True)
        V_Control.BpBar.ChangeItem(34, , , , True)

        ' modifico la variabile che contiene il nome della pagina grafica dalla quale selezionare le variabili
        Dim row As ValnoTix.EditSelectRowControl = New ValnoTix.EditSelectRowControl
        ' The selector row is passed in, its buttons are set, and it is passed again so the grid
        ' gets the final button state.
        V_Control.BpBar.ChangeItem(93, row, , , True, True)
        row.Edit.Visible = False
        row.Select.Enabled = True
        row.Clear.Enabled = True
        V_Control.BpBar.ChangeItem(93, row)

        ' colore link label
        V_Control.BpBar.ChangeItem(94, , , , True, row.VariableName.Text.Trim <> "")

        'variabili locali setting automatici e manuali
        V_Control.BpBar.ChangeItem(90, , CStr(riga.Item(prefisso & "Label")), , , True)
        ' identificativo formula e scaling
        V_Control.BpBar.ChangeItem(20, , , , , True)
        V_Control.BpBar.ChangeItem(33, , , , , True)
        V_Control.BpBar.ChangeItem(34, , , , , True)
        ' For BreakPoint3_ row 92 is switched on here, but the monotonicity step below writes no
        ' value into it.
        V_Control.BpBar.ChangeItem(92, , , , , prefisso <> "Var_")
        'valori min e max letti dal file dat 
        V_Control.BpBar.ChangeItem(22, , NUM_to_STRINGA_decimali_significativi(riga.Item(prefisso & "MinEdit"), 10, "."), , , , , , riga.Item(prefisso & "Min"), riga.Item(prefisso & "MaxEdit"))
        V_Control.BpBar.ChangeItem(25, , NUM_to_STRINGA_decimali_significativi(riga.Item(prefisso & "MaxEdit"), 10, "."), , , , , , riga.Item(prefisso & "MinEdit"), riga.Item(prefisso & "Max"))
        'valori forzati dai vincolioltre la ridondanza su formato minimo e massimo
        V_Control.BpBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(riga.Item(prefisso & "Min"), 10, "."))
        V_Control.BpBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(riga.Item(prefisso & "Max"), 10, "."))
        ' Runs only after all four limit rows (21, 22, 25, 26) hold their new text, so the check
        ' compares values from the same axis.
        V_Control.VerificaMinimoMassimoBP()

        ' monotonicity 
        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" Then V_Control.BpBar.ChangeItem(92, , V_Control.GetDescrizioneMonotonicityDaIDMonotonicy(riga.Item(prefisso & "Monotonicity")))

        ' count
        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" AndAlso riga.Table.Columns.Contains(prefisso & "Count") Then V_Control.BpBar.ChangeItem(91, , CStr(riga.Item(prefisso & "Count")), , True, True) Else V_Control.BpBar.ChangeItem(91, , , , False, False)

        ' formato
        V_Control.BpBar.ChangeItem(33, , CStr(riga.Item(prefisso & "Format")))
        ' The error flag is set in both branches so a flag left by a previously shown axis is
        ' cleared.
        If FormatoCorretto(riga.Item(prefisso & "Format")) = False Then
            V_Control.BpBar.SetItemIsInError(33, True)
        Else
            V_Control.BpBar.SetItemIsInError(33, False)
        End If

        ' unità di misura
        V_Control.BpBar.ChangeItem(34, , CStr(riga.Item(prefisso & "Unit")))

        ' asse di riferimento
        Dim XReferenceChannel As String = CStr(riga.Item(prefisso & "ReferenceChannel")).Trim
        ' An empty trimmed channel name turns off the link label colour set just below.
        V_Control.BpBar.ChangeItem(93, , XReferenceChannel)

        'colore link label
        V_Control.BpBar.ChangeItem(94, , , , , XReferenceChannel <> "")

    End Sub

    ''' <summary>
    ''' Locks every row for an axis that is absent; only the count row can stay active, and only
    ''' when its column exists.
    ''' </summary>
    Sub AggiornaVariabiliModificabiliBpArray_SenzaAssi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)
        ' variabili che allargo
        V_Control.BpBar.ChangeItem(90, , , , False)

        ' variabili non uguali per tutti gli asselli e non sempre editabili
        V_Control.BpBar.ChangeItem(20, , , , False)
        V_Control.BpBar.ChangeItem(22, , , , False)
        V_Control.BpBar.ChangeItem(25, , , , False)
        V_Control.BpBar.ChangeItem(21, , , , False)
        V_Control.BpBar.ChangeItem(26, , , , False)
        V_Control.BpBar.ChangeItem(33, , , , False)
        V_Control.BpBar.ChangeItem(34, , , , False)

        ' modifico la variabile che contiene il nome della pagina grafica dalla quale selezionare le variabili
        Dim row As ValnoTix.EditSelectRowControl = New ValnoTix.EditSelectRowControl
        V_Control.BpBar.ChangeItem(93, row, , , , False)

        'colore link label
        V_Control.BpBar.ChangeItem(94, , , , , False)

        'variabili escluse e non editabili
        V_Control.BpBar.ChangeItem(90, , , , , False)
        V_Control.BpBar.ChangeItem(20, , , , , False)
        'minimo e massimo lasciato libero dai vincoli
        V_Control.BpBar.ChangeItem(22, , , , , False)
        V_Control.BpBar.ChangeItem(25, , , , , False)
        V_Control.BpBar.ChangeItem(21, , , , , False)
        V_Control.BpBar.ChangeItem(26, , , , , False)
        V_Control.BpBar.ChangeItem(33, , , , , False)
        V_Control.BpBar.ChangeItem(34, , , , , False)
        ' monotonicity
        V_Control.BpBar.ChangeItem(92, , , , , False)
        'count no add remove
        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" Then
            ' The Count column is optional in this table, and reading a missing column from a
            ' DataRow throws.
            If riga.Table.Columns.Contains(prefisso & "Count") Then V_Control.BpBar.ChangeItem(91, , CStr(riga.Item(prefisso & "Count")), , True, True) Else V_Control.BpBar.ChangeItem(91, , , , False, False)
        Else
            V_Control.BpBar.ChangeItem(91, , , , False, False)
        End If

    End Sub

    ''' <summary>
    ''' Rows are first switched on and then locked, so a shared axis is shown but cannot be edited
    ''' here.
    ''' </summary>
    Sub AggiornaVariabiliModificabiliBpArray_AssiCondivisi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)
        V_Control.BpBar.ChangeItem(20, , , , False, True)

        ' variabili uguali per tutti gli asselli ma non sempre editabili
        V_Control.BpBar.ChangeItem(33, , , , , True)
        V_Control.BpBar.ChangeItem(34, , , , , True)

        ' monotonicity
        V_Control.BpBar.ChangeItem(92, , , , , (prefisso <> "Var_"))

        ' variabili uguali per tutti gli asselli e sempre editabili (descrizione allargato)
        V_Control.BpBar.ChangeItem(90, , , , , True)

        ' modifico la variabile che contiene il nome della pagina grafica dalla quale selezionare le variabili
        Dim row As ValnoTix.EditSelectRowControl = New ValnoTix.EditSelectRowControl
        V_Control.BpBar.ChangeItem(93, row, , , False, True)
        row.Edit.Visible = False
        row.Select.Enabled = False
        row.Clear.Enabled = False

        'colore link label
        V_Control.BpBar.ChangeItem(94, , , , False, row.VariableName.Text.Trim <> "")

        ' variabili non uguali per tutti gli asselli e non sempre editabili
        V_Control.BpBar.ChangeItem(90, , , , False)
        V_Control.BpBar.ChangeItem(20, , , , False)
        V_Control.BpBar.ChangeItem(22, , , , False)
        V_Control.BpBar.ChangeItem(25, , , , False)
        V_Control.BpBar.ChangeItem(21, , , , False)
        V_Control.BpBar.ChangeItem(26, , , , False, True)
        V_Control.BpBar.ChangeItem(33, , , , False)
        V_Control.BpBar.ChangeItem(34, , , , False)

        ' variabili escluse e non editabili
        V_Control.BpBar.ChangeItem(91, , , , False, True)


        ' Only one shared row fills the grid; with zero or several rows every value below is
        ' blanked instead.
        If V_Control.righessecondiviso.Length = 1 Then
            V_Control.BpBar.ChangeItem(90, , CStr(V_Control.righessecondiviso(0).Item("BreakPoint1_Label")))
            V_Control.BpBar.ChangeItem(22, , NUM_to_STRINGA_decimali_significativi(V_Control.righessecondiviso(0).Item("BreakPoint1_MinEdit"), 10, "."), , , , , , V_Control.righessecondiviso(0).Item("BreakPoint1_Min"), V_Control.righessecondiviso(0).Item("BreakPoint1_MaxEdit"))
            V_Control.BpBar.ChangeItem(25, , NUM_to_STRINGA_decimali_significativi(V_Control.righessecondiviso(0).Item("BreakPoint1_MaxEdit"), 10, "."), , , , , , V_Control.righessecondiviso(0).Item("BreakPoint1_MinEdit"), V_Control.righessecondiviso(0).Item("BreakPoint1_Max"))
            V_Control.BpBar.ChangeItem(21, , NUM_to_STRINGA_decimali_significativi(V_Control.righessecondiviso(0).Item("BreakPoint1_Min"), 10, "."))
            V_Control.BpBar.ChangeItem(26, , NUM_to_STRINGA_decimali_significativi(V_Control.righessecondiviso(0).Item("BreakPoint1_Max"), 10, "."))
            ' The stored monotonicity value is used directly as an index into MonoNameList, unlike
            ' the lookup used for built-in axes, so it must lie within the list's range.
            V_Control.BpBar.ChangeItem(92, , V_Control.MonoNameList.Item(V_Control.righessecondiviso(0).Item("BreakPoint1_Monotonicity")))
            ' Both branches write the same format text; only the error flag differs.
            If FormatoCorretto(V_Control.righessecondiviso(0).Item("BreakPoint1_Format")) = False Then
                V_Control.BpBar.SetItemIsInError(33, True)
                V_Control.BpBar.ChangeItem(33, , CStr(V_Control.righessecondiviso(0).Item("BreakPoint1_Format")))
            Else
                V_Control.BpBar.SetItemIsInError(33, False)
                V_Control.BpBar.ChangeItem(33, , CStr(V_Control.righessecondiviso(0).Item("BreakPoint1_Format")))
            End If
            V_Control.BpBar.ChangeItem(34, , CStr(V_Control.righessecondiviso(0).Item("BreakPoint1_Unit")))
            ' Unlike built-in axes, this channel name is not trimmed, so a name of only spaces
            ' still turns the link label colour on.
            Dim XReferenceChannel As String = V_Control.righessecondiviso(0).Item("BreakPoint1_ReferenceChannel")
            V_Control.BpBar.ChangeItem(93, , XReferenceChannel)

            'colore link label
            V_Control.BpBar.ChangeItem(94, , , , , XReferenceChannel <> "")

            ' scaling and formula
            Dim ScalingIdVar As String = ""
            Dim FormulaIdVar As String = ""
            If V_Control.righessecondiviso(0).Table.Columns.Contains("BreakPoint1_ScalingID") Then ScalingIdVar = V_Control.righessecondiviso(0).Item("BreakPoint1_ScalingID")
            If V_Control.righessecondiviso(0).Table.Columns.Contains("BreakPoint1_FormulaID") Then FormulaIdVar = V_Control.righessecondiviso(0).Item("BreakPoint1_FormulaID")
            ' The formula identifier takes precedence over the scaling identifier in row 20; when
            ' neither column exists the row gets an empty string.
            If FormulaIdVar <> "" Then
                V_Control.BpBar.ChangeItem(20, , FormulaIdVar)
            Else
                V_Control.BpBar.ChangeItem(20, , ScalingIdVar)
            End If

            ' The Count column is looked up in the table named by NomeTabella, not in the shared
            ' row's own table, so NomeTabella must be set before this runs.
            If DeviceDataSet.Tables(NomeTabella).Columns.Contains("BreakPoint1_Count") Then V_Control.BpBar.ChangeItem(91, , CStr(V_Control.righessecondiviso(0).Item("BreakPoint1_Count")))
            ' Modifiche per gestione assi mixati 21/01/2013
            RecuperaValoriAssiMixati(riga, prefisso)
        Else
            V_Control.BpBar.ChangeItem(90, , "")
            V_Control.BpBar.ChangeItem(22, , "", , False)
            V_Control.BpBar.ChangeItem(25, , "", , False)
            V_Control.BpBar.ChangeItem(21, , "")
            V_Control.BpBar.ChangeItem(26, , "")
            ' The first MonoNameList entry serves as the blank choice.
            V_Control.BpBar.ChangeItem(92, , V_Control.MonoNameList.Item(0))
            V_Control.BpBar.ChangeItem(33, , "")
            V_Control.BpBar.ChangeItem(34, , "")
            V_Control.BpBar.ChangeItem(93, , "")
            V_Control.BpBar.ChangeItem(94, , "", , , False)
            V_Control.BpBar.ChangeItem(91, , "")
        End If

    End Sub
End Class

End Namespace
