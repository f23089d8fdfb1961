' Reads one element of a calibration array from raw bytes into an integer. It copies up to
' BytesUsed bytes into a 4-byte buffer, in either byte order, then has CalcolavaloreDaArray build
' the value.
Partial Public Module ECTCalibrationMethods
#Region "Gestione quadridimensionali"
    Public Function GetBinValueOfCalibrationarray(ByVal oggetto As OggettoDescrittoreClass, ByVal data() As Byte, ByVal byte_inizio As Integer, ByVal LSBMSB As Boolean, ByRef VALORE As ULong) As Boolean
        'carica elemento di una calibrarray nell' oggetto di appoggio
        '**************************************************************
        Dim VALORE_appoggio(3) As Byte
        Dim BytesUsed As Integer

        Dim W_step As Integer
        Dim W_stop As Integer
        Dim i As Integer
        Dim j As Integer
        Dim valoretmp As Short

        BytesUsed = LimitaIntegerA(4, oggetto.BytesSingolaVar)


        If BytesUsed = 1 Then
            i = 0
            W_step = 1
            W_stop = 0
        Else
            ' LSBMSB keeps the source order. Otherwise the bytes are reversed: with two bytes 12
            ' 34, the buffer becomes 34 12 00 00.
            If LSBMSB Then
                i = 0
                W_stop = BytesUsed - 1
                W_step = 1
            Else
                i = BytesUsed - 1
                W_stop = 0
                W_step = -1
            End If
        End If

        Array.Clear(VALORE_appoggio, 0, VALORE_appoggio.Length)
        j = -1

        ' j walks the source forward from byte_inizio while i fills the buffer forward or
        ' backward.
        For i = i To W_stop Step W_step
            j = j + 1
            valoretmp = data(byte_inizio + j)
            VALORE_appoggio(i) = CType(valoretmp, Byte)
        Next
        'CALCOLO DEL VALORE DATO IL NUMERO DI BYTE CHE COMPONGONO
        VALORE = CalcolavaloreDaArray(VALORE_appoggio)

        Return True
    End Function
#End Region
End Module
