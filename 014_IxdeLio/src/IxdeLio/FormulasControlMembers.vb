Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>An object that uses a formula: its name, table, descriptor (calibration type), channel address or offset, and part (0 value, 1–3 breakpoints).</summary>
Public Class RelatedObjectsType
    Public FACTORY_NAME As String
    Public TABLE_NAME As String
    Public DESCRIPTOR As String
    Public TAB_ADRESS As Integer
    Public OffsetByte As Integer
    Public DimensionIndex As Integer
End Class

''' <summary>The editor's state that its panels share and read by this name.</summary>
Module VariabiliLocali
    ''' <summary>Set while a panel fills its fields from the data set.</summary>
    Public CaricamentoInCorso As Boolean
    ''' <summary>The channels grid may be sorted by a click on a column header.</summary>
    Public OrdinamentoCanaliAbilitato As Boolean
End Module

Partial Public Class FormulasControl

    ''' <summary>Whether unused formulas were deleted, and which, in this session.</summary>
    Private DELETE_COUNTER As Boolean
    Private DeletingLog As String = ""

    Private tabOrderAttivo As Boolean

    ''' <summary>The panel shown on the device's formulas when it loads, the ID label on the current formula (its change shows the formula).</summary>
    Private Sub FormulasControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CollegaNavigatore(Formulas_Navigator, "CalibrationFormulas")
        If FORMULA_ID.DataBindings.Count = 0 AndAlso Formulas_Navigator.BindingSource IsNot Nothing Then FORMULA_ID.DataBindings.Add("Text", Formulas_Navigator.BindingSource, "ID")
        CaricaPagina(False)
    End Sub

    ''' <summary>The panel's fields, references and buttons shown again from the current formula.</summary>
    Private Sub CaricaPagina(ByVal ricarica As Boolean)
        If ricarica AndAlso Formulas_Navigator.BindingSource IsNot Nothing Then Formulas_Navigator.BindingSource.ResetBindings(False)
        AggiornaListaFormulaCollegati()
        AggiornaNavigationBar()
    End Sub

    ''' <summary>Tab order row by row on (True) or left as designed; gives back the previous state.</summary>
    Private Function TabOrderAbilitato(ByVal attivo As Boolean) As Boolean
        TabOrderAbilitato = tabOrderAttivo
        If attivo AndAlso Not tabOrderAttivo Then Call New SMcMaster.TabOrderManager(Me).SetTabOrder(SMcMaster.TabOrderManager.TabScheme.AcrossFirst)
        tabOrderAttivo = attivo
    End Function

    ''' <summary>A name for a new formula: FORMULA_n, the first n no formula has.</summary>
    Private Function formcambia(ByRef formula As String) As String
        Dim n As Integer = 1
        While uTrovaRecord("CalibrationFormulas", "ID='FORMULA_" & n & "'", "", "")
            n += 1
        End While
        Return "FORMULA_" & n
    End Function

End Class

Partial Module CommonModule

    ''' <summary>Each channel, virtual channel and calibration object part that uses formula idFormula.</summary>
    Public Sub trova_riferimento_formula(ByVal idFormula As String, ByVal descrittore As String, ByVal lista As List(Of RelatedObjectsType))
        For Each uso As KeyValuePair(Of DataRow, Integer) In OggettiCollegati(DeviceDataSet, "FormulaID", idFormula)
            lista.Add(New RelatedObjectsType With {.FACTORY_NAME = StringaNonNull(uso.Key, "FactoryName"), .TABLE_NAME = uso.Key.Table.TableName, .DESCRIPTOR = StringaNonNull(uso.Key, "CalibrationTypeID"),
                .TAB_ADRESS = CInt(Val(StringaNonNull(uso.Key, "TabAdr"))), .OffsetByte = CInt(Val(StringaNonNull(uso.Key, "OffsetByte"))), .DimensionIndex = uso.Value})
        Next
    End Sub

    ''' <summary>Sets whether a panel is filling its fields; gives back the previous state.</summary>
    Public Function ImpostaCaricamentoInCorso(ByVal inCorso As Boolean) As Boolean
        ImpostaCaricamentoInCorso = VariabiliLocali.CaricamentoInCorso
        VariabiliLocali.CaricamentoInCorso = inCorso
    End Function

End Module
End Namespace
