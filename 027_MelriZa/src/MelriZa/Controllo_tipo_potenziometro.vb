' Builds the potentiometer's layout in the constructor and holds, as public fields, the
' calibration description that other code fills in and reads: the data row, up to three break
' points and the bound table. The shown and default values are kept in private two-dimensional
' arrays. The third break point's offsets and values are kept in private arrays that grow as
' needed. Both are reached only through the get, let and Ridimensiona methods here. Inizializza
' clears the read state without touching those arrays.
Imports DevComponents.Instrumentation
Imports TalvaLor

Namespace MelriZa
''' <summary>
''' The potentiometer of a display page (control type 5): a title, the value and a linear cursor
''' that sets a calibration value, with a side grid for the calibration array it is bound to
''' (curve or map, up to a third break point). The array shown, its defaults and the table bytes
''' read from the ECU are kept here for the calibration tools.
''' </summary>
Public Class Controllo_tipo_potenziometro
    Inherits UserControl

    Public CtrlWinKey As String
    Public ReadOnly MyLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1}
    ' The title, cursor and value fill the width the display's layout gives the column (SetOrientation), with no margins.
    Public ReadOnly MyCursorLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3, .Margin = Padding.Empty}
    Public ReadOnly MyPotTitle As New DevComponents.DotNetBar.LabelX With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Margin = Padding.Empty}
    Public ReadOnly MyPotValue As New TextBox With {.Dock = DockStyle.Fill, .TextAlign = HorizontalAlignment.Center, .ReadOnly = True, .Margin = Padding.Empty}
    ''' <summary>
    ''' Holds one vertical linear scale, added in the constructor, with two pointers in this order:
    ''' State at index 0 and Value at index 1.
    ''' </summary>
    Public ReadOnly MyCursor As New GaugeControl With {.Dock = DockStyle.Fill, .Margin = Padding.Empty}
    ''' <summary>
    ''' Hidden, and placed in a column the constructor gives a width of 0. Showing it takes both
    ''' Visible and a wider second column style.
    ''' </summary>
    Public ReadOnly MySideGrid As New CalneZa.DBDataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .Visible = False}

    ''' <summary>
    ''' The text box is read-only only for the user. Setting this property from code replaces its
    ''' text.
    ''' </summary>
    Public Property MyValueText As String
        Get
            Return MyPotValue.Text
        End Get
        Set(ByVal value As String)
            MyPotValue.Text = value
        End Set
    End Property

    ' the calibration the cursor edits
    Public DeviceName As String = ""
    Public PotArrayType As Integer
    Public ReadOnlyCalibration As Boolean
    Public POT_PageSize As Integer
    Public POT_ByteUpdateDelay As Long
    Public ContenutoCampoPerAperturaMappa As String = ""
    Public Parola_richiesta As Boolean
    Public IndirizzoAssolutoWwTabSelezionata As CalneZa.AddressS
    Public NByteSingleValue As Integer
    Public EquiSpaced As Boolean
    Public SharedAxesBased As Boolean
    Public LimitBasedCalibrationScalings As Boolean
    Public FormulaBasedCalibrationScalings As Boolean
    Public LimitsData As Boolean
    Public FormulaData As Boolean

    Public DataRow_FactoryName As String = ""
    Public DataRow_Var_Label As String = ""
    Public DataRow_Var_Format As String = ""
    Public DataRow_Var_ScalingOrFormula As New DorroLio.DtbScalingOrFormula
    Public DataRow_OffsetByte As Integer
    Public DataRow_Size As Integer
    Public DataRow_Signed As Boolean
    Public DataRow_Float As Boolean
    Public DataRow_ReferenceChannel As OnTheFlyChannel = NewChannel()

    Public BreakPoint1_Count As Integer
    Public BreakPoint1_Label As String = ""
    Public BreakPoint1_Format As String = ""
    Public BreakPoint1_Signed As Boolean
    Public BreakPoint1_ScalingOrFormula As New DorroLio.DtbScalingOrFormula
    Public BreakPoint1_ReferenceChannel As OnTheFlyChannel = NewChannel()
    Public BreakPoint1_SA_FactoryName As String = ""
    Public BreakPoint1_SA_Offset As Integer
    Public BreakPoint1_SA_NbyteSingleValue As Integer

    Public BreakPoint2_Exists As Boolean
    Public BreakPoint2_Count As Integer
    Public BreakPoint2_Label As String = ""
    Public BreakPoint2_Format As String = ""
    Public BreakPoint2_Signed As Boolean
    Public BreakPoint2_ScalingOrFormula As New DorroLio.DtbScalingOrFormula
    Public BreakPoint2_ReferenceChannel As OnTheFlyChannel = NewChannel()
    Public BreakPoint2_SA_FactoryName As String = ""
    Public BreakPoint2_SA_Offset As Integer
    Public BreakPoint2_SA_Nbyte As Integer

    Public BreakPoint3_Exists As Boolean
    Public BreakPoint3_Label As String = ""
    Public BreakPoint3_Format As String = ""
    Public BreakPoint3_Signed As Boolean
    Public BreakPoint3_ScalingOrFormula As New DorroLio.DtbScalingOrFormula
    Public BreakPoint3_ReferenceChannel As OnTheFlyChannel = NewChannel()
    Public numero_di_break_3d As Integer
    Public bp_3d_corrente As Integer
    ''' <summary>
    ''' Both arrays start with a single element at index 0 and grow only through the let methods
    ''' below.
    ''' </summary>
    Private break_3d_byte_inizio(0) As Integer
    Private break_3d_valore(0) As Double

    ' the table bound to the cursor and the state of the side grid
    Public iniziotabella As Long
    Public NumBytesTabella As Integer
    Public tabellaCollegatacaricataCorrettamente As Boolean
    Public condizioneReferenceChannel As Integer
    Public lastdato1 As String = ""
    Public lastdato2 As String = ""
    Public ultimaRigaModificata As Integer
    Public ultimaColonnaModificata As Integer
    Public UltimoColoreSfondoEvidenziato As Color
    ''' <summary>
    ''' Both arrays start with one element and get their real size only from the Ridimensiona
    ''' methods.
    ''' </summary>
    Private vettore_visualizzato(0, 0) As Double
    Private vettore_default(0, 0) As Double

    Public Sub New()
        Size = New Size(160, 220)
        Dim scale As New GaugeLinearScale(MyCursor) With {.Orientation = DevComponents.Instrumentation.Orientation.Vertical}
        MyCursor.LinearScales.Add(scale)
        scale.Pointers.Add(New GaugePointer With {.Name = "State"})
        scale.Pointers.Add(New GaugePointer With {.Name = "Value"})
        MyCursorLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        MyCursorLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        MyCursorLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        MyCursorLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 20))
        MyCursorLayout.Controls.Add(MyPotTitle, 0, 0)
        MyCursorLayout.Controls.Add(MyCursor, 0, 1)
        MyCursorLayout.Controls.Add(MyPotValue, 0, 2)
        ' The first column is fixed at 160 pixels, the control's starting width. The second is
        ' fixed at 0, so the side grid takes no room until this style is changed.
        MyLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160))
        MyLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 0))
        MyLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        MyLayout.Controls.Add(MyCursorLayout, 0, 0)
        MyLayout.Controls.Add(MySideGrid, 1, 0)
        Controls.Add(MyLayout)
    End Sub

    ''' <summary>
    ''' Each channel field calls this when an instance is built. It binds to whichever device is
    ''' first in AppContext.Devices at that moment, or to Nothing if the list is missing or empty.
    ''' </summary>
    Private Shared Function NewChannel() As OnTheFlyChannel
        Dim devices = AppContext.AppContext.Devices
        Return New OnTheFlyChannel(If(devices IsNot Nothing AndAlso devices.Count > 0, devices(0).ECTCommObj, Nothing))
    End Function

    ''' <summary>
    ''' ReDim without Preserve drops every stored value. The bounds are inclusive, so (3, 4) gives 4
    ''' rows by 5 columns, indices 0 to 3 and 0 to 4.
    ''' </summary>
    Public Sub Ridimensiona_vettore_visualizzato(ByVal rows As Integer, ByVal columns As Integer)
        ReDim vettore_visualizzato(rows, columns)
    End Sub

    Public Sub Ridimensiona_vettore_default(ByVal rows As Integer, ByVal columns As Integer)
        ReDim vettore_default(rows, columns)
    End Sub

    ''' <summary>
    ''' No bounds check is made: an index past the sizes last given to
    ''' Ridimensiona_vettore_visualizzato throws IndexOutOfRangeException.
    ''' </summary>
    Public Function vettore_visualizzato_get(ByVal row As Integer, ByVal column As Integer) As Double
        Return vettore_visualizzato(row, column)
    End Function

    Public Sub vettore_visualizzato_let(ByVal row As Integer, ByVal column As Integer, ByVal value As Double)
        vettore_visualizzato(row, column) = value
    End Sub

    Public Sub vettore_default_let(ByVal row As Integer, ByVal column As Integer, ByVal value As Double)
        vettore_default(row, column) = value
    End Sub

    Public Function get_break_3d_byte_inizio(ByVal index As Integer) As Integer
        ' An index out of range reads as 0, the same as a slot that was never set or was set to 0.
        Return If(index >= 0 AndAlso index <= break_3d_byte_inizio.GetUpperBound(0), break_3d_byte_inizio(index), 0)
    End Function

    Public Sub let_break_3d_byte_inizio(ByVal index As Integer, ByVal offset As Integer)
        ' Growing keeps earlier entries and fills the gap with zeros. For example,
        ' let_break_3d_byte_inizio(3, 40) on the one-element start gives 0, 0, 0, 40. A negative
        ' index is not caught here and throws.
        If index > break_3d_byte_inizio.GetUpperBound(0) Then ReDim Preserve break_3d_byte_inizio(index)
        break_3d_byte_inizio(index) = offset
    End Sub

    Public Function get_break_3d_valore(ByVal index As Integer) As Double
        Return If(index >= 0 AndAlso index <= break_3d_valore.GetUpperBound(0), break_3d_valore(index), 0)
    End Function

    Public Sub let_break_3d_valore(ByVal index As Integer, ByVal value As Double)
        If index > break_3d_valore.GetUpperBound(0) Then ReDim Preserve break_3d_valore(index)
        break_3d_valore(index) = value
    End Sub

    ''' <summary>Forgets the table read, so that the next poll reads it again.</summary>
    Public Sub Inizializza()
        ' Only these counters and the last values are cleared.
        ' tabellaCollegatacaricataCorrettamente, the value arrays and the break-point arrays keep
        ' what they hold.
        iniziotabella = 0
        NumBytesTabella = 0
        lastdato1 = ""
        lastdato2 = ""
        ultimaRigaModificata = 0
        ultimaColonnaModificata = 0
        bp_3d_corrente = 0
    End Sub

    ''' <summary>The byte at index of the table read from the ECU.</summary>
    Public Function TabellaGetByte(ByVal index As Integer, ByRef table() As Byte) As Byte
        ' Unlike TabellaLetByte, this never grows the array, so an index past its end throws.
        Return table(index)
    End Function

    Public Sub TabellaLetByte(ByVal index As Integer, ByVal value As Byte, ByRef table() As Byte)
        ' table is ByRef so the array grown by ReDim Preserve replaces the caller's own variable.
        ' With ByVal, the caller would keep the old, shorter array without the new byte.
        If index > table.GetUpperBound(0) Then ReDim Preserve table(index)
        table(index) = value
    End Sub
End Class
End Namespace
