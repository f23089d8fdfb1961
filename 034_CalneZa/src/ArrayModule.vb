''' <summary>
''' Sorts arrays of value/index pairs in place and offers two small array checks. Both sorts are
''' recursive quicksorts over an inclusive index range that order elements by Value. They swap whole
''' structures, so each Index stays with its value. The two checks stand apart from the sorts.
''' </summary>
Public Module ArrayModule

    ''' <summary>
    ''' Pairs a numeric sort key with an integer tag that moves with it during sorting.
    ''' </summary>
    Public Structure QtypElement
        Dim Value As Double
        Dim Index As Integer
    End Structure


    Public Structure QtypElementString
        Dim Value As String
        Dim Index As Integer
    End Structure


    ''' <summary>
    ''' Sorts positions lngLBound to lngUBound inclusive by ascending Value, pivoting on the first
    ''' element; equal values may change order. Example: Values 5,3,8,1 over 0..3 swap 8 and 1 to
    ''' give 5,3,1,8, the pivot moves to slot 2 giving 1,3,5,8, then ranges 0..1 and 3..3 recurse.
    ''' </summary>
    Public Sub QuickSortNumbers(ByRef MyArray() As QtypElement, ByVal lngLBound As Integer, ByVal lngUBound As Integer)


        Dim lngLast As Integer, lngI As Integer, vntPivot As QtypElement, vntTemp As QtypElement

        ' Ranges of zero or one element end the recursion here.
        If lngLBound >= lngUBound Then GoTo ExitSub

        If lngUBound = lngLBound + 1 Then
            'sort a two-element list by swapping elements if necessary
            If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                vntTemp = MyArray(lngLBound)
                MyArray(lngLBound) = MyArray(lngUBound)
                MyArray(lngUBound) = vntTemp
            End If
        Else

            'select the first element as pivot
            vntPivot = MyArray(lngLBound)
            lngLast = lngUBound

            'partition the list
            lngI = lngLBound + 1
            Do Until MyArray(lngI).Value > vntPivot.Value Or lngI >= lngUBound
                lngI = lngI + 1
            Loop
            ' This scan stops at lngLBound at the latest, since the pivot there is not greater
            ' than itself.
            Do Until MyArray(lngLast).Value <= vntPivot.Value
                lngLast = lngLast - 1
            Loop

            ' Swaps each too-large left value with a too-small right value until the two scans
            ' meet or cross.
            Do Until lngI >= lngLast
                vntTemp = MyArray(lngI)
                MyArray(lngI) = MyArray(lngLast)
                MyArray(lngLast) = vntTemp

                Do
                    lngI = lngI + 1
                Loop Until MyArray(lngI).Value > vntPivot.Value

                Do
                    lngLast = lngLast - 1
                Loop Until MyArray(lngLast).Value <= vntPivot.Value
            Loop

            ' lngLast is the last slot whose value does not exceed the pivot, so the pivot lands
            ' between the two halves.
            vntTemp = MyArray(lngLast)
            MyArray(lngLast) = MyArray(lngLBound)
            MyArray(lngLBound) = vntTemp

            'recursively call the QuickSort procedure
            QuickSortNumbers(MyArray, lngLBound, lngLast - 1)
            QuickSortNumbers(MyArray, lngLast + 1, lngUBound)

        End If

ExitSub:

    End Sub

    ''' <summary>
    ''' Same algorithm as QuickSortNumbers; the String comparisons follow the project's Option
    ''' Compare setting.
    ''' </summary>
    Public Sub QuickSortStrings(ByRef MyArray() As QtypElementString, ByVal lngLBound As Integer, ByVal lngUBound As Integer)

        Dim lngLast As Integer, lngI As Integer, vntPivot As QtypElementString, vntTemp As QtypElementString

        If lngLBound >= lngUBound Then GoTo ExitSub

        If lngUBound = lngLBound + 1 Then
            'sort a two-element list by swapping elements if necessary
            If MyArray(lngLBound).Value > MyArray(lngUBound).Value Then
                vntTemp = MyArray(lngLBound)
                MyArray(lngLBound) = MyArray(lngUBound)
                MyArray(lngUBound) = vntTemp
            End If
        Else

            'select the first element as pivot
            vntPivot = MyArray(lngLBound)
            lngLast = lngUBound

            'partition the list
            lngI = lngLBound + 1
            Do Until MyArray(lngI).Value > vntPivot.Value Or lngI >= lngUBound
                lngI = lngI + 1
            Loop
            Do Until MyArray(lngLast).Value <= vntPivot.Value
                lngLast = lngLast - 1
            Loop

            Do Until lngI >= lngLast
                vntTemp = MyArray(lngI)
                MyArray(lngI) = MyArray(lngLast)
                MyArray(lngLast) = vntTemp

                Do
                    lngI = lngI + 1
                Loop Until MyArray(lngI).Value > vntPivot.Value

                Do
                    lngLast = lngLast - 1
                Loop Until MyArray(lngLast).Value <= vntPivot.Value
            Loop

            vntTemp = MyArray(lngLast)
            MyArray(lngLast) = MyArray(lngLBound)
            MyArray(lngLBound) = vntTemp

            'recursively call the QuickSort procedure
            QuickSortStrings(MyArray, lngLBound, lngLast - 1)
            QuickSortStrings(MyArray, lngLast + 1, lngUBound)

        End If

ExitSub:
    End Sub

    ''' <summary>
    ''' True when ValueIndex is 0 and Ai is non-empty, or when ValueIndex occurs in Ai; an empty Ai
    ''' gives False even for 0.
    ''' </summary>
    Public Function GroupArrayINTContieneCommon(Ai() As Integer, ValueIndex As Integer) As Boolean
        If Ai.Length > 0 Then
            If ValueIndex = 0 Then Return True
            For j As Integer = 0 To UBound(Ai)
                If Ai(j) = ValueIndex Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Arrays match only with equal length and equal bytes at every position; two empty arrays
    ''' match.
    ''' </summary>
    Public Function ByteArrayCompare(ByVal a1() As Byte, ByVal a2() As Byte) As Boolean
        If a1.Length <> a2.Length Then Return False
        For i As Integer = 0 To a1.Length - 1

            If a1(i) <> a2(i) Then Return False
        Next
        Return True
    End Function

End Module
