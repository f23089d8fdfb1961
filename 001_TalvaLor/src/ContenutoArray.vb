' Holds three parallel 3-D arrays indexed by window, row and column: displayed integers, default
' integers and colors. The constructor sizes the window dimension and gives each window a one-cell
' grid. Dimensioni_vettore_visualizzato grows the row and column bounds of all three arrays
' together and copies the old contents back. ReDim Preserve can only change the last dimension, so
' this copy must be done by hand. Grids never shrink, so indices valid before a resize stay valid
' after it.
Imports System.Drawing
Public Class ContenutoArray

    ''' <summary>
    ''' Empty until the constructor runs; indexing before then fails.
    ''' </summary>
    Private mVettore_visualizzato(-1, -1, -1) As Integer
    Private mVettore_default(-1, -1, -1) As Integer
    Private mVettore_colori(,,) As Color

    ''' <summary>
    ''' d is the 1-based dimension number: 1 for windows, 2 for rows, 3 for columns.
    ''' </summary>
    Public Function UBound_vettore_default(ByVal d As Integer) As Integer
        Return UBound(mVettore_default, d)
    End Function

    Public Function UBound_vettore_visualizzato(ByVal d As Integer) As Integer
        Return UBound(mVettore_visualizzato, d)
    End Function

    Public Function UBound_vettore_colori(ByVal d As Integer) As Integer
        Return UBound(mVettore_colori, d)
    End Function

    ''' <summary>
    ''' As the default property, obj(f, r, c) reads or writes the displayed value directly.
    ''' </summary>
    Default Public Property Vettore_visualizzato(ByVal finestra As Integer, ByVal row As Integer, ByVal Col As Integer) As Integer
        Get
            Return mVettore_visualizzato(finestra, row, Col)
        End Get

        Set(ByVal Value As Integer)
            mVettore_visualizzato(finestra, row, Col) = Value
        End Set
    End Property

    ''' <summary>
    ''' rowCount and colCount become upper bounds, not counts, so rowCount 5 allows rows 0..5. The
    ''' ByRef outputs only echo the two inputs.
    ''' </summary>
    Public Sub Dimensioni_vettore_visualizzato(ByVal rowCount As Integer, ByVal colCount As Integer, ByRef fstate_GridTotRows As Integer, ByRef fstate_GridTotCols As Integer)
        fstate_GridTotRows = rowCount   'dimensione dell'array vettore_visualizzato
        fstate_GridTotCols = colCount   'dimensione dell'array vettore_visualizzato

        ' Nothing happens unless one bound must grow. For example, bounds (3,4,4) with a request
        ' of 10 rows and 2 columns become (3,10,4).
        If fstate_GridTotRows > UBound(mVettore_visualizzato, 2) Or fstate_GridTotCols > UBound(mVettore_visualizzato, 3) Then
            Dim fstate_oldGridTotRows As Integer
            Dim fstate_oldGridTotCols As Integer

            ' Despite its name, this variable holds the new bound, which is the larger of the
            ' requested and current bounds.
            If fstate_GridTotRows > UBound(mVettore_visualizzato, 2) Then
                fstate_oldGridTotRows = fstate_GridTotRows
            Else
                fstate_oldGridTotRows = UBound(mVettore_visualizzato, 2)
            End If

            If fstate_GridTotCols > UBound(mVettore_visualizzato, 3) Then
                fstate_oldGridTotCols = fstate_GridTotCols
            Else
                fstate_oldGridTotCols = UBound(mVettore_visualizzato, 3)
            End If
            ' One integer buffer is reused for the default array because both integer arrays are
            ' always resized to the same bounds.
            Dim vettore_vis(UBound(mVettore_visualizzato, 1), fstate_oldGridTotRows, fstate_oldGridTotCols) As Integer
            Dim vettore_col(UBound(mVettore_visualizzato, 1), fstate_oldGridTotRows, fstate_oldGridTotCols) As Color

            'copia in array temporaneo
            Dim f As Integer
            Dim i, j As Integer
            ' These loops run over the old bounds, since the array has not been resized yet.
            For f = 0 To UBound(mVettore_visualizzato, 1)
                For i = 0 To UBound(mVettore_visualizzato, 2)
                    For j = 0 To UBound(mVettore_visualizzato, 3)
                        vettore_vis(f, i, j) = mVettore_visualizzato(f, i, j)
                    Next
                Next
            Next

            'cambio dimensione array

            ReDim mVettore_visualizzato(UBound(mVettore_visualizzato, 1), fstate_oldGridTotRows, fstate_oldGridTotCols)

            'copia a ritroso
            For f = 0 To UBound(mVettore_visualizzato, 1)
                For i = 0 To UBound(mVettore_visualizzato, 2)
                    For j = 0 To UBound(mVettore_visualizzato, 3)
                        mVettore_visualizzato(f, i, j) = vettore_vis(f, i, j)
                    Next
                Next
            Next

            'secondo array
            For f = 0 To UBound(mVettore_default, 1)
                For i = 0 To UBound(mVettore_default, 2)
                    For j = 0 To UBound(mVettore_default, 3)
                        vettore_vis(f, i, j) = mVettore_default(f, i, j)
                    Next
                Next
            Next

            'cambio dimensione array

            ReDim mVettore_default(UBound(mVettore_default, 1), fstate_oldGridTotRows, fstate_oldGridTotCols)

            'copia a ritroso
            For f = 0 To UBound(mVettore_default, 1)
                For i = 0 To UBound(mVettore_default, 2)
                    For j = 0 To UBound(mVettore_default, 3)
                        mVettore_default(f, i, j) = vettore_vis(f, i, j)
                    Next
                Next
            Next

            '3 array
            For f = 0 To UBound(mVettore_colori, 1)
                For i = 0 To UBound(mVettore_colori, 2)
                    For j = 0 To UBound(mVettore_colori, 3)
                        vettore_col(f, i, j) = mVettore_colori(f, i, j)
                    Next
                Next
            Next

            'cambio dimensione array

            ReDim mVettore_colori(UBound(mVettore_colori, 1), fstate_oldGridTotRows, fstate_oldGridTotCols)

            'copia a ritroso
            For f = 0 To UBound(mVettore_colori, 1)
                For i = 0 To UBound(mVettore_colori, 2)
                    For j = 0 To UBound(mVettore_colori, 3)
                        mVettore_colori(f, i, j) = vettore_col(f, i, j)
                    Next
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' max_num_finestre is an upper bound, so windows 0 through max_num_finestre are usable.
    ''' </summary>
    Public Sub New(ByVal max_num_finestre As Integer) 'numero max file aperti contemp.ref. 4.09.31

        ReDim mVettore_visualizzato(max_num_finestre, 0, 0)    'inizializzamenti
        ReDim mVettore_default(max_num_finestre, 0, 0)    'inizializzamenti
        ReDim mVettore_colori(max_num_finestre, 0, 0)    'inizializzamenti

    End Sub

    Public Property Vettore_default(ByVal finestra As Integer, ByVal row As Integer, ByVal Col As Integer) As Integer
        Get
            Return mVettore_default(finestra, row, Col)
        End Get
        Set(ByVal Value As Integer)
            mVettore_default(finestra, row, Col) = Value
        End Set
    End Property

    Public Property Vettore_colori(ByVal finestra As Integer, ByVal row As Integer, ByVal Col As Integer) As Color
        Get
            Return mVettore_colori(finestra, row, Col)
        End Get
        Set(ByVal Value As Color)
            mVettore_colori(finestra, row, Col) = Value
        End Set
    End Property
End Class
