' Holds a rectangle's left, top, width and height plus an index, and provides four non-generic
' IComparer orderings for sorting such rectangles, for example with Array.Sort or ArrayList.Sort.
' Two comparers order strictly by Left or by Top. The two Middle variants treat two rectangles as
' level unless one starts past the other's midpoint, so boxes that overlap by more than half
' compare equal.
Option Strict On
Option Explicit On
Namespace MelriZa
Public Class PositionAndSize

    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer
    Public Index As Integer

    ''' <summary>
    ''' Copies the five values as given with no checks, so negative or zero sizes are kept.
    ''' </summary>
    Public Sub New(ByVal left_in As Integer, ByVal top_in As Integer, ByVal width_in As Integer, ByVal height_in As Integer, ByVal Index_in As Integer)

        Left = left_in
        Top = top_in
        Width = width_in
        Height = height_in
        Index = Index_in

    End Sub

    Public Function GetLeft() As Integer

        GetLeft = Left

    End Function

    Public Function GetTop() As Integer

        GetTop = Top

    End Function

    Public Function GetWidth() As Integer

        GetWidth = Width

    End Function

    Public Function GetHeight() As Integer

        GetHeight = Height

    End Function

End Class

Public Class PositionComparerLeft
    Implements IComparer

    ''' <summary>
    ''' This is a plain three-way comparison of Left. An element that is not a PositionAndSize makes
    ''' CType throw InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim dr1 As PositionAndSize = CType(x, PositionAndSize)
        Dim dr2 As PositionAndSize = CType(y, PositionAndSize)
        Dim left1 As Integer
        Dim left2 As Integer

        left1 = dr1.GetLeft
        left2 = dr2.GetLeft

        If left1 < left2 Then
            Return -1
        ElseIf left1 > left2 Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class

Public Class PositionComparerLeftMiddle
    Implements IComparer

    ''' <summary>
    ''' x comes first only when its Left is smaller and y starts to the right of x's horizontal
    ''' midpoint. Example: x has Left 0 and Width 100, so its midpoint is 50; y at Left 40 gives 0
    ''' and y at Left 60 gives -1. GetWidth / 2 is a Double division, so Width 101 gives 50.5 with
    ''' no rounding.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim dr1 As PositionAndSize = CType(x, PositionAndSize)
        Dim dr2 As PositionAndSize = CType(y, PositionAndSize)

        If (dr1.GetLeft < dr2.GetLeft) And (dr2.GetLeft > (dr1.GetLeft + (dr1.GetWidth / 2))) Then
            Return -1
        ElseIf (dr2.GetLeft < dr1.GetLeft) And (dr1.GetLeft > (dr2.GetLeft + (dr2.GetWidth / 2))) Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class

Public Class PositionComparerTop
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim dr1 As PositionAndSize = CType(x, PositionAndSize)
        Dim dr2 As PositionAndSize = CType(y, PositionAndSize)
        Dim top1 As Integer
        Dim top2 As Integer

        top1 = dr1.GetTop
        top2 = dr2.GetTop

        If top1 < top2 Then
            Return -1
        ElseIf top1 > top2 Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class

Public Class PositionComparerTopMiddle
    Implements IComparer

    ''' <summary>
    ''' Applies the midpoint rule of the Left version to Top and Height. Example: x has Top 0 and
    ''' Height 50, so y at Top 20 gives 0 because 20 is not past 25, while y at Top 30 gives -1.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Dim dr1 As PositionAndSize = CType(x, PositionAndSize)
        Dim dr2 As PositionAndSize = CType(y, PositionAndSize)

        If (dr1.GetTop < dr2.GetTop) And (dr2.GetTop > (dr1.GetTop + (dr1.GetHeight / 2))) Then
            Return -1
        ElseIf (dr2.GetTop < dr1.GetTop) And (dr1.GetTop > (dr2.GetTop + (dr2.GetHeight / 2))) Then
            Return 1
        Else
            Return 0
        End If

    End Function

End Class

End Namespace
