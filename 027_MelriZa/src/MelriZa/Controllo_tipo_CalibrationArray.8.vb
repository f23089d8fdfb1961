' Computes value ranges, cell colours and text for a calibration-array grid whose row 0 and column
' 0 hold the header breakpoints, while the other cells hold values. Positions use header-inclusive
' coordinates, where index 0 is the header line, and are shifted by one whenever Grid_New itself
' is read. The range and colour routines both read state from
' MelriZaCommonModule.FormStates(_currentIndex) and mContenutoArray, so both must be filled before
' either runs.
Imports CalneZa.EvneZa
Imports CalneZa.Costanti
Imports vb = Microsoft.VisualBasic


Imports System.Data.SqlClient
Imports GallaNor
Imports CalneZa
Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl

    ''' <summary>
    ''' Supplies raw displayed values (Vettore_visualizzato) and colours (Vettore_colori), both
    ''' indexed as (0, row, column) in header-inclusive coordinates.
    ''' </summary>
    Private mContenutoArray As TalvaLor.ContenutoArray

#Region "Routine che definiscono le proprietà del Controllo Grid"

    ''' <summary>
    ''' Returns in Bottom and Top the scaled values of a header cell's two neighbours along its
    ''' header line; for a cell with both indices above zero, Bottom and Top are left unchanged.
    ''' </summary>
    Private Sub ComputeRangeBounds(ByRef Bottom As Double, ByRef Top As Double, ByVal Riga As Integer, ByVal Colonna As Integer)
        If Riga > 0 And Colonna > 0 Then Exit Sub

        Dim Byte0TypeElementValues As Byte
        Dim ElementValue As ULong
        Dim Rows1, Rows2, Columns1, Columns2 As Integer
        Dim BoundingBoxValueX1Y1, BoundingBoxValueX2Y2 As ULong
        Dim ValoreMinimo, ValoreMassimo As Double
        Dim MaxColumn, MaxRow As Integer
        Dim LimInfRows, LimInfColumns As Integer

        ' These counts cap neighbour indices, and the GetRowCount2/GetColumnCount2 results set the
        ' lowest index a neighbour may have.
        MaxColumn = GetRowCount()
        MaxRow = GetColumnCount()
        LimInfRows = GetRowCount2()
        LimInfColumns = GetColumnCount2()

        ' For Riga = 0 and Colonna = 3, the neighbours are (0, 2) and (0, 4); for Riga = 5 and
        ' Colonna = 0, they are (4, 0) and (6, 0).
        If Riga = 0 Then
            Rows1 = 0
            Rows2 = 0
            Columns1 = Colonna - 1
            Columns2 = Colonna + 1
        Else
            Rows1 = Riga - 1
            Rows2 = Riga + 1
            Columns1 = 0
            Columns2 = 0
        End If
        Dim ElementValuesDataRow As System.Data.DataRow
        Dim ScaleConverter1 As GallaNor.ScaleConverter = New GallaNor.ScaleConverter()

        ' The scaling object and data row are chosen by the same cases, so the conversion matches
        ' the header being checked.
        If Riga = 0 Then
            ScaleConverter1 = CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScaling1Object.Clone(), ScaleConverter)
            ElementValuesDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp1DataRow

        ElseIf Colonna = 0 Then
            ScaleConverter1 = CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScaling2Object.Clone(), ScaleConverter)
            ElementValuesDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementBp2DataRow
        Else
            ScaleConverter1 = CType(MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone(), ScaleConverter)
            ElementValuesDataRow = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow
        End If

        With ElementValuesDataRow
            ' A lower neighbour outside the bounds, or below the lower limit, contributes raw 0.
            If Rows1 >= 0 And Columns1 >= 0 And Rows1 <= MaxColumn And Columns1 <= MaxRow And ((Colonna = 0 And Rows1 >= LimInfRows) Or (Riga = 0 And Columns1 >= LimInfColumns)) Then
                BoundingBoxValueX1Y1 = mContenutoArray.Vettore_visualizzato(0, Rows1, Columns1)
            Else
                BoundingBoxValueX1Y1 = 0
            End If

            If Rows2 >= 0 And Columns2 >= 0 And Rows2 <= MaxColumn And Columns2 <= MaxRow And ((Colonna = 0 And Rows2 >= LimInfRows) Or (Riga = 0 And Columns2 >= LimInfColumns)) Then
                BoundingBoxValueX2Y2 = mContenutoArray.Vettore_visualizzato(0, Rows2, Columns2)
            Else
                ' With no upper neighbour, the range ends at the largest raw value for the size
                ' returned by GetDataSize.
                BoundingBoxValueX2Y2 = MAXBYTEWORD(DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow))
            End If

            ' When GetDataSize gives 1, raw values are narrowed to Byte before conversion;
            ' otherwise they are passed as ULong.
            If DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow) = 1 Then
                Byte0TypeElementValues = BoundingBoxValueX1Y1
                ValoreMinimo = ScaleConverter1.Bintoing_X(Byte0TypeElementValues, DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow), ElementValuesDataRow("Signed"))
                Byte0TypeElementValues = BoundingBoxValueX2Y2
                ValoreMassimo = ScaleConverter1.Bintoing_X(Byte0TypeElementValues, DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow), ElementValuesDataRow("Signed"))
            Else
                ElementValue = BoundingBoxValueX1Y1
                ValoreMinimo = ScaleConverter1.Bintoing_X(ElementValue, DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow), ElementValuesDataRow("Signed"))
                ElementValue = BoundingBoxValueX2Y2
                ValoreMassimo = ScaleConverter1.Bintoing_X(ElementValue, DialogService.MessageBoxHelper.GetDataSize(ElementValuesDataRow), ElementValuesDataRow("Signed"))
            End If
        End With

        'ritorna sempre minimo e massimo in coda
        If ValoreMinimo < ValoreMassimo Then
            Bottom = ValoreMinimo
            Top = ValoreMassimo
        Else
            Bottom = ValoreMassimo
            Top = ValoreMinimo
        End If
    End Sub

    ''' <summary>
    ''' Chooses the header colour when either index is 0, otherwise the value colour, and repaints
    ''' only when refresh is set and SetCellColor reports success.
    ''' </summary>
    Private Sub ApplyCellColor(ByVal refresh As Boolean, ByVal iColonna As Integer, ByVal iRiga As Integer, ByRef ControlloPercorri As Boolean)
        ' iColonna becomes the row offset and iRiga the column offset, so callers pass them in
        ' that order.
        Dim myRowOffset1 As Integer = iColonna
        Dim myColumnOffset1 As Integer = iRiga

        Dim Result As Boolean
        If (myRowOffset1 = 0 Or myColumnOffset1 = 0) Then
            SetCellColor(myRowOffset1, myColumnOffset1, ECTConst.COLORE_INTESTAZIONI, Result, ControlloPercorri)
        Else
            SetCellColor(myRowOffset1, myColumnOffset1, ECTConst.COLORE_VALORI, Result, ControlloPercorri)
        End If

        If refresh Then
            If Result Then SetHeaderBackColor(Grid_New, myRowOffset1, myColumnOffset1, mContenutoArray.Vettore_colori(0, myRowOffset1, myColumnOffset1))
        End If

        ' Set on every call, whether or not a repaint happened.
        MelriZaCommonModule.FormStates(_currentIndex).MandatoryGridRefresh = True
    End Sub

    ''' <summary>
    ''' Maps header-inclusive coordinates onto the grid: (0, 0) gives the top-left header, (0, c)
    ''' gives the header of column c - 1, (r, 0) gives the header of row r - 1, and (2, 3) gives
    ''' Rows(1).Cells(2).
    ''' </summary>
    Private Function GetHeaderText(ByVal myRow As Integer, ByVal myColumn As Integer) As String
        Dim routineresult As String

        Select Case myRow
            Case 0
                Select Case myColumn
                    Case 0
                        routineresult = Grid_New.TopLeftHeaderCell.Value
                    Case Else
                        routineresult = Grid_New.Columns(myColumn - 1).HeaderText
                End Select
            Case Else
                Select Case myColumn
                    Case 0
                        routineresult = Grid_New.Rows(myRow - 1).HeaderCell.Value
                    Case Else
                        routineresult = Grid_New.Rows(myRow - 1).Cells(myColumn - 1).Value
                End Select
        End Select

        Return routineresult
    End Function

#End Region

End Class
End Namespace
