Public Module ArrayModule   'MODULO NECESSARIO PER L'ORDINAMENTO VELOCE DI ARRAY CON QUICK SORT
    ''' <summary>
    ''' Index carries the element's original position, so after sorting it maps each value back to
    ''' where it came from.
    ''' </summary>
    Structure QtypElement
        Public Value As Double
        Public Index As Integer
    End Structure

    Structure QtypElementString
        Public Value As String
        Public Index As Integer
    End Structure

    ''' <summary>
    ''' In-place ascending sort between inclusive bounds; not stable. With the first element as
    ''' pivot, already sorted input gives the deepest recursion, one level per element. Example:
    ''' [5,3,8,1] over 0..3 partitions to [1,3,5,8], then recurses on 0..1 and 3..3.
    ''' </summary>
    Public Sub QuickSortNumbers(ByRef MyArray() As QtypElement, ByVal lngLBound As Integer, ByVal lngUBound As Integer)
        Dim I As Integer
        Dim j As Integer
        Dim PivotVal As QtypElement
        Dim TempVal As QtypElement
        If lngLBound < lngUBound Then
            I = lngLBound + 1
            If lngUBound = I Then
                'The array only contains two elements, swap them if necessary
                If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                    TempVal = MyArray(lngLBound)
                    MyArray(lngLBound) = MyArray(lngUBound)
                    MyArray(lngUBound) = TempVal
                End If
            Else
                'More than two elements, sort
                PivotVal = MyArray(lngLBound)
                j = lngUBound
                'Find the larger element at the start of list
                Do While MyArray(I).Value <= PivotVal.Value And I < lngUBound
                    I = I + 1
                Loop
                'Find the smaller element at the end of list
                Do While MyArray(j).Value > PivotVal.Value
                    j = j - 1
                Loop
                Do While I < j
                    'Swap the two out-of-place elements
                    TempVal = MyArray(I)
                    MyArray(I) = MyArray(j)
                    MyArray(j) = TempVal
                    'Find the next larger element from start of list
                    Do
                        I = I + 1
                    Loop Until MyArray(I).Value > PivotVal.Value

                    'Find the next smaller element from end of list
                    Do
                        j = j - 1
                    Loop Until MyArray(j).Value <= PivotVal.Value

                Loop
                'Move the pivot value to it's sorted position
                TempVal = MyArray(j)
                MyArray(j) = MyArray(lngLBound)
                MyArray(lngLBound) = TempVal
                'Repeat with the left and right sides of the pivot
                QuickSortNumbers(MyArray, lngLBound, j - 1)
                QuickSortNumbers(MyArray, j + 1, lngUBound)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the VB string operators, so ordering follows the file's Option Compare setting and
    ''' Nothing compares as an empty string.
    ''' </summary>
    Public Sub QuickSortStrings(ByRef MyArray() As QtypElementString, ByVal lngLBound As Integer, ByVal lngUBound As Integer)
        Dim I As Integer
        Dim j As Integer
        Dim PivotVal As QtypElementString
        Dim TempVal As QtypElementString
        If lngLBound < lngUBound Then
            I = lngLBound + 1
            If lngUBound = I Then
                'The array only contains two elements, swap them if necessary
                If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                    TempVal = MyArray(lngLBound)
                    MyArray(lngLBound) = MyArray(lngUBound)
                    MyArray(lngUBound) = TempVal
                End If
            Else
                'More than two elements, sort
                PivotVal = MyArray(lngLBound)
                j = lngUBound
                'Find the larger element at the start of list
                Do While MyArray(I).Value <= PivotVal.Value And I < lngUBound
                    I = I + 1
                Loop
                'Find the smaller element at the end of list
                Do While MyArray(j).Value > PivotVal.Value
                    j = j - 1
                Loop
                Do While I < j
                    'Swap the two out-of-place elements
                    TempVal = MyArray(I)
                    MyArray(I) = MyArray(j)
                    MyArray(j) = TempVal
                    'Find the next larger element from start of list
                    Do
                        I = I + 1
                    Loop Until MyArray(I).Value > PivotVal.Value

                    'Find the next smaller element from end of list
                    Do
                        j = j - 1
                    Loop Until MyArray(j).Value <= PivotVal.Value

                Loop
                'Move the pivot value to it's sorted position
                TempVal = MyArray(j)
                MyArray(j) = MyArray(lngLBound)
                MyArray(lngLBound) = TempVal
                'Repeat with the left and right sides of the pivot
                QuickSortStrings(MyArray, lngLBound, j - 1)
                QuickSortStrings(MyArray, j + 1, lngUBound)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A ValueIndex of 0 counts as contained in any non-empty array, even without a 0 element. An
    ''' empty array always gives False, and Nothing throws on Length.
    ''' </summary>
    Public Function GroupArrayINTContieneCommon(ByVal Ai() As Integer, ByVal ValueIndex As Integer) As Boolean
        If Ai.Length > 0 Then
            If ValueIndex = 0 Then
                GroupArrayINTContieneCommon = True
                Return GroupArrayINTContieneCommon
            End If
            For i As Integer = 0 To UBound(Ai)
                If Ai(i) = ValueIndex Then
                    GroupArrayINTContieneCommon = True
                    Return GroupArrayINTContieneCommon
                End If
            Next
        End If
        GroupArrayINTContieneCommon = False
        Return GroupArrayINTContieneCommon
    End Function

    Public Function ByteArrayCompare(ByVal a1 As Byte(), ByVal a2 As Byte()) As Boolean
        ' Starts True so a full loop with no mismatch returns True, including two empty arrays.
        ' Either argument being Nothing throws.
        ByteArrayCompare = True
        Dim LunghezzaArray1 As Integer = a1.Length
        Dim LunghezzaArray2 As Integer = a2.Length

        If LunghezzaArray1 <> LunghezzaArray2 Then
            ByteArrayCompare = False
            Return ByteArrayCompare
        End If

        For i As Integer = 0 To LunghezzaArray1 - 1
            If a1(i) <> a2(i) Then
                ByteArrayCompare = False
                Return ByteArrayCompare
            End If
        Next
    End Function


End Module
