' Turns raw calibration-table bytes into computed limits and scaling for the Calibration class.
' Leggi_byte_da_tabella, backed by RICEVI_BYTE for device reads, serves each byte either from a
' cached byte array or from the device. The higher-level readers build multi-byte values in the
' device's LSBMSB byte order and mark each object GiaLetto once read, so later reads come from the
' array. Calcola_limite stores per-type limits in limiticalcolati, and Calcola_conv_da_padre uses
' them to rebuild a child row's edit range and ScaleConverter, so limits must be computed before
' the conversions that depend on them. Helpers also check group membership through the group tree,
' fill trailing empty entries of the group and object arrays, and format table dates.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports MILALIN
Imports CALVILIO
Imports System.Math
Imports System.IO
Imports System.IO.File
Imports System.IO.Directory
Imports CalneZa.EvneZa
Imports GallaNor.FileAccessModule
Imports CalneZa.MathModule
Imports CalneZa.StringModule
Imports GallaNor.StructProvider
Imports CalneZa.Costanti
Imports GallaNor.Strutture
Imports CalneZa.CommonModuleAC
Imports MILALIN.ModuloCRC16
Imports MILALIN.CRCModule
Imports GallaNor
Imports CalneZa

#End Region

Partial Public Class Calibration
#Region "Variabili"

#End Region


#Region "Funzioni legate agli oggetti"

    ''' <summary>
    ''' Reads two 16-bit words for the object (the first at byte_inizio, the second right after it)
    ''' and derives a limit stored in limiticalcolati keyed by the object's type, so objects of the
    ''' same type share one slot. Returns False when a byte read fails or the type is not handled
    ''' below.
    ''' </summary>
    Public Function Calcola_limite(on_line_mode As Boolean, indice_oggetto As Integer, DeviceName As String, iniziotabella As ULong, assegnazione_a_vettore_tabella As Boolean, ByRef Generica_Tabella_array_0based() As Byte) As Boolean
        ' Four-byte buffers, of which Leggi_2_valori_per_limite fills only indices 0 and 1.
        Dim D_T_disgiunto(0 To 3) As Byte
        Dim Y_disgiunto(0 To 3) As Byte
        Dim D_T_unito As Double
        Dim Y_unito As Double
        Dim Maschera1 As ULong
        Select Case OGGETTI_ARRAY(indice_oggetto).tipo

            Case constTipoOggettoSW
                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                ' Index 1 is the high byte and index 0 the low byte: bytes 0x34 and 0x12 give
                ' 0x1234 = 4660. Byte order in the table has already been resolved by the reader.
                D_T_unito = D_T_disgiunto(1) * 256 + D_T_disgiunto(0)
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)

                'Tipo C16 Sorgente = "16#I01#V00#U11#B0" (B0) 'Blocchi di 16 bit con scala in Frequenza (f)
                '                                     0           ' Offset
                '                                     1/(2^9)   ' fattore
                '                                     17000000     ' unita di misura (17 MHz)
                '                                     4000000000   ' sovrascrioo unita di misura
                '                                     0 
                Dim fattore, fattoreU, fattoreScalaB, CC, DD As Double
                Dim unita_di_misura As Double
                Dim unita_di_misura2 As Double

                CC = D_T_unito
                DD = Y_unito

                ' Both words zero marks an unset entry: the limit is forced to 0, which also
                ' avoids the 0/0 division below.
                If CC = 0 And DD = 0 Then
                    limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = 0
                    Return True
                End If
                ' ParaDes2 of row 4 is a final divisor; zero is treated as 1.
                fattore = CType(OGGETTI_ARRAY(indice_oggetto).riga(4), RigaClass).ParaDes2
                If fattore = 0 Then fattore = 1
                unita_di_misura = 17000000
                ' Limit = 17,000,000 * DD / (CC * 2^ParaDes1) / fattore. Example: DD = 512, CC =
                ' 1000, ParaDes1 = 9, fattore = 1 gives 17e6 * 512 / 512000 = 17000.
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = (unita_di_misura * DD) / ((CC) * (2 ^ (CType(OGGETTI_ARRAY(indice_oggetto).riga(4), RigaClass).ParaDes1))) / fattore

            ' Same computation as SW, followed by a second term that has a 3.84e9 numerator and no
            ' DD factor.
            Case constTipoOggettoLF

                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                D_T_unito = D_T_disgiunto(1) * 256 + D_T_disgiunto(0)
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)

                'Tipo C16 Sorgente = "16#I01#V00#U11#B0" (B0) 'Blocchi di 16 bit con scala in Frequenza (f)
                '                                     0           ' Offset
                '                                     1/(2^9)   ' fattore
                '                                     17000000     ' unita di misura (17 MHz)
                '                                     4000000000   ' sovrascrioo unita di misura
                '                                     0 
                Dim fattore, fattoreU, fattoreScalaB, CC, DD As Double
                Dim unita_di_misura As Double
                Dim unita_di_misura2 As Double

                CC = D_T_unito
                DD = Y_unito

                If CC = 0 And DD = 0 Then
                    limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = 0
                    Return True
                End If
                fattore = CType(OGGETTI_ARRAY(indice_oggetto).riga(4), RigaClass).ParaDes2
                If fattore = 0 Then fattore = 1
                unita_di_misura = 17000000
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = (unita_di_misura * DD) / ((CC) * (2 ^ (CType(OGGETTI_ARRAY(indice_oggetto).riga(4), RigaClass).ParaDes1))) / fattore
                unita_di_misura2 = 3840000000           '3.84GHz
                ' Adds 3.84e9 / (CC * 2^ParaDes1) / fattore to the first term. With CC = 1000,
                ' ParaDes1 = 9 and fattore = 1 that term is 7500, so DD = 512 gives 17000 + 7500 =
                ' 24500.
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = (unita_di_misura2) / ((CC) * (2 ^ (CType(OGGETTI_ARRAY(indice_oggetto).riga(4), RigaClass).ParaDes1))) / fattore + limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo)


            Case constTipoOggettoCD
                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                D_T_unito = D_T_disgiunto(1) * 256 + D_T_disgiunto(0)
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)
                ' Packs the two words as D_T * 256 + Y. Example: D_T = 258, Y = 3 gives 66051.
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = D_T_unito * 256 + Y_unito
            Case constTipoOggettoIC
                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                ' Only the second word is used; the first is read but takes no part in the limit.
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = Y_unito
            ' Limit = (first word + signed second word) / 10^ParaDes4, with the sign rule taken
            ' from ParaDes3 of row 3.
            Case constTipoOggettoTC25, constTipoOggettoTC27, constTipoOggettoTC30, constTipoOggettoTC35, constTipoOggettoTC40, constTipoOggettoTC42, constTipoOggettoSS

                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                D_T_unito = D_T_disgiunto(1) * 256 + D_T_disgiunto(0)
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)
                ' CODIFICATO forces the second word negative and RIDONDANZA forces it
                ' non-negative. COMPLEMENTodue passes it, with a 16-bit mask, to
                ' CONV_COMP2_Limite_con_segno. Any other value leaves the word as read.
                Select Case CType(OGGETTI_ARRAY(indice_oggetto).riga(3), RigaClass).ParaDes3
                    Case constSegnoTipoCODIFICATO
                        Y_unito = -Abs(Y_unito)
                    Case constSegnoTipoRIDONDANZA
                        Y_unito = Abs(Y_unito)
                    Case constSegnoTipoCOMPLEMENTodue
                        Maschera1 = &HFFFF
                        CONV_COMP2_Limite_con_segno(Y_unito, Maschera1)
                End Select
                ' Example: D_T = 1000 and Y = 250 with CODIFICATO and ParaDes4 = 1 gives (1000 -
                ' 250) / 10 = 75.
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = (D_T_unito + Y_unito) / (10 ^ (CType(OGGETTI_ARRAY(indice_oggetto).riga(3), RigaClass).ParaDes4))
            ' Same sign handling as above, but the limit is only the signed second word, scaled by
            ' 10^ParaDes4.
            Case constTipoOggettoTC28, constTipoOggettoTC33, constTipoOggettoTC34, constTipoOggettoTC37, constTipoOggettoTC38, constTipoOggettoTC39, constTipoOggettoTC41
                If Leggi_2_valori_per_limite(on_line_mode, OGGETTI_ARRAY(indice_oggetto), D_T_disgiunto, Y_disgiunto, DeviceName, iniziotabella, 0, assegnazione_a_vettore_tabella, Generica_Tabella_array_0based) = False Then Return False
                Y_unito = Y_disgiunto(1) * 256 + Y_disgiunto(0)
                Select Case CType(OGGETTI_ARRAY(indice_oggetto).riga(3), RigaClass).ParaDes3
                    Case constSegnoTipoCODIFICATO
                        Y_unito = -Abs(Y_unito)
                    Case constSegnoTipoRIDONDANZA
                        Y_unito = Abs(Y_unito)
                    Case constSegnoTipoCOMPLEMENTodue
                        Maschera1 = &HFFFF
                        CONV_COMP2_Limite_con_segno(Y_unito, Maschera1)
                End Select
                ' Example: Y = 1234 with ParaDes4 = 2 and no sign change gives 12.34.
                limiticalcolati(OGGETTI_ARRAY(indice_oggetto).tipo) = Y_unito / (10 ^ (CType(OGGETTI_ARRAY(indice_oggetto).riga(3), RigaClass).ParaDes4))
            Case Else
                ' Unknown types compute nothing and report failure.
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Reads the two values used by Calcola_limite. The first starts at byte_inizio.QByte +
    ''' OFFSETESTERNO and the second starts incremento_byte bytes later. Both arrays are zeroed
    ''' first and need at least two elements. The function returns its default False as soon as any
    ''' byte read fails, leaving GiaLetto unchanged.
    ''' </summary>
    Public Function Leggi_2_valori_per_limite(on_line_mode As Boolean, ByRef oggetto As OggettoDescrittoreClass, ByRef valore1() As Byte, ByRef valore2() As Byte, DeviceName As String, iniziotabella As ULong, OFFSETESTERNO As Long, assegnazione_a_vettore_tabella As Boolean, ByRef Generica_Tabella_array_0based() As Byte) As Boolean
        Dim ok As Boolean = False
        Dim ii As Integer
        Dim ind1 As Integer
        Dim ind2 As Integer
        Dim inc1 As Integer
        Dim inc2 As Integer
        Dim NUMERO_INCREMENTI As Integer
        Dim incremento_byte As Integer
        Dim risultato As Short

        'minima var significativa
        If oggetto.BytesSingolaVar = 2 Then
            ' The second 2-byte value starts two bytes after the first. With LSBMSB the loop runs
            ' I = 0..1, so the first byte read lands in index 0 (low). Otherwise it runs I = 1..0
            ' step -1, so the first byte lands in index 1 (high), which gives big-endian table
            ' data the same low/high layout.
            incremento_byte = 2
            If _communication.DevIDVAR(DeviceName).LSBMSB Then
                ind1 = 0
                inc1 = 1
                ind2 = 0
                inc2 = 1
                NUMERO_INCREMENTI = 1
            Else
                ind1 = 1
                inc1 = 0
                ind2 = 1
                inc2 = 0
                NUMERO_INCREMENTI = -1
            End If
        Else
            ' For any other width each value is one byte. The first goes to valore1(0) and the
            ' next byte to valore2(1), the high slot, so the combined second word equals that byte
            ' times 256.
            incremento_byte = 1
            NUMERO_INCREMENTI = +1
            ind1 = 0
            inc1 = 0
            ind2 = 1
            inc2 = 1
        End If

        Array.Clear(valore1, 0, valore1.Length)
        ii = -1
        For I = ind1 To inc1 Step NUMERO_INCREMENTI
            ii = ii + 1
            risultato = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte + ii + OFFSETESTERNO, oggetto.GiaLetto, assegnazione_a_vettore_tabella, ok, Generica_Tabella_array_0based)
            If ok = False Then Exit Function
            valore1(I) = risultato
        Next

        Array.Clear(valore2, 0, valore2.Length)
        ii = -1
        For I = ind2 To inc2 Step NUMERO_INCREMENTI
            ii = ii + 1
            ' Same walk as the first value, shifted by incremento_byte.
            risultato = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, oggetto.byte_inizio.QByte + ii + incremento_byte + OFFSETESTERNO, oggetto.GiaLetto, assegnazione_a_vettore_tabella, ok, Generica_Tabella_array_0based)
            If ok = False Then Exit Function
            valore2(I) = risultato
        Next


        ' Marks the object as read so later reads come from the table array instead of the device.
        oggetto.GiaLetto = True
        Return True

    End Function

    ''' <summary>
    ''' Recomputes the scaling and edit range of row indriga from its link indice_correlato. A link
    ''' of 0 changes nothing and -1 evaluates the row's formula through GestoreVariabiliLF. Any
    ''' other value names a parent object: the parent's type limit is the maximum and the next
    ''' object's type limit is the minimum. The row is edited in place inside OGGETTI_ARRAY, and
    ''' both parent limits must already be filled by Calcola_limite.
    ''' </summary>
    Public Function Calcola_conv_da_padre(finestra As Integer, indice_oggetto As Integer, indriga As Integer, ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), Optional ByRef ScalaturaModificata As Boolean = Nothing) As Boolean
        ScalaturaModificata = False
        Dim lValoriCalcolatiModificatiConFormule As OggettoDescrittoreClass
        Dim riga_clone As RigaClass
        Dim oggetto_padre As Integer
        Dim ridefinizione_del_limite_max_min_scala As Double
        Dim ridefinizione_del_limite_In_una_scala As Double
        Dim ridefinizione_del_OFFSET_scala As Double

        Calcola_conv_da_padre = False
        lValoriCalcolatiModificatiConFormule = OGGETTI_ARRAY(indice_oggetto)
        ' Snapshot taken before any change so the comparison at the end can detect what was
        ' modified.
        riga_clone = lValoriCalcolatiModificatiConFormule.riga(indriga).Clone
        oggetto_padre = lValoriCalcolatiModificatiConFormule.riga(indriga).indice_correlato

        If oggetto_padre = 0 Then
        ElseIf oggetto_padre = -1 Then
            ' A failed formula returns False with ScalaturaModificata still False.
            If Not GestoreVariabiliLF.Build().CalcolaFormula(lValoriCalcolatiModificatiConFormule, indriga, ListaVariabiliFormule, lValoriCalcolatiModificatiConFormule.BytesSingolaVar) Then Exit Function

        Else

            ' With span = max - min, Tipo_di_aggancio_al_limite 1 gives the range 0..span and 2
            ' gives a range centred on zero. Any other value uses the parent limits directly.
            If (CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).Tipo_di_aggancio_al_limite = 1) Then
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MaxEdit = (limiticalcolati(OGGETTI_ARRAY(oggetto_padre).tipo) - limiticalcolati(OGGETTI_ARRAY(oggetto_padre + 1).tipo))
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MinEdit = 0
            ElseIf (CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).Tipo_di_aggancio_al_limite = 2) Then
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MaxEdit = (limiticalcolati(OGGETTI_ARRAY(oggetto_padre).tipo) - limiticalcolati(OGGETTI_ARRAY(oggetto_padre + 1).tipo)) / 2
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MinEdit = -CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MaxEdit
            Else
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MaxEdit = limiticalcolati(OGGETTI_ARRAY(oggetto_padre).tipo)
                CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MinEdit = limiticalcolati(OGGETTI_ARRAY(oggetto_padre + 1).tipo)
            End If

            ' One scale step spreads the span over 256 counts. Example: max 100 and min -28 give
            ' span 128 and step 0.5. Mode 2 then sets MaxEdit 64, MinEdit -64 and offset -0.5 *
            ' 128 = -64, so count 0 maps to the bottom of the range.
            ridefinizione_del_limite_In_una_scala = (limiticalcolati(OGGETTI_ARRAY(oggetto_padre).tipo) - limiticalcolati(OGGETTI_ARRAY(oggetto_padre + 1).tipo)) / 256

            If CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).Tipo_di_aggancio_al_limite = 1 Then
                ridefinizione_del_OFFSET_scala = 0
            ElseIf CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).Tipo_di_aggancio_al_limite = 2 Then
                ridefinizione_del_OFFSET_scala = -((ridefinizione_del_limite_In_una_scala) * (256 / 2))
            Else
                ridefinizione_del_OFFSET_scala = limiticalcolati(OGGETTI_ARRAY(oggetto_padre + 1).tipo)
            End If

            ' The new converter replaces the row's scaling; only the step and offset vary, the
            ' other arguments are fixed.
            lValoriCalcolatiModificatiConFormule.riga(indriga).Scaling = New ScaleConverter(ridefinizione_del_limite_In_una_scala, ridefinizione_del_OFFSET_scala, 0, 1, 1, 0, IngegneristicaDefault.AutoChoose, IngegneristicaDefault.CustomDecimalPoints)
        End If
        ' True if the scaling, MinEdit or MaxEdit differs from the snapshot; for link 0 nothing is
        ' touched, so it stays False.
        ScalaturaModificata = (Not riga_clone.Scaling.IsEqual(lValoriCalcolatiModificatiConFormule.riga(indriga).Scaling)) Or (riga_clone.MinEdit <> CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MinEdit) Or (riga_clone.MaxEdit <> CType(lValoriCalcolatiModificatiConFormule.riga(indriga), RigaClass).MaxEdit)

        ' Only the local reference is dropped; the object itself stays in OGGETTI_ARRAY.
        lValoriCalcolatiModificatiConFormule = Nothing

        Return True
    End Function

    ''' <summary>
    ''' Returns one byte at posizione_assoluta and sets Risultato. When TabelType is 0 or the object
    ''' was already read, the byte comes from the array. Otherwise it is read from the device at
    ''' iniziotabella + posizione_assoluta.
    ''' </summary>
    Public Function Leggi_byte_da_tabella(on_line_mode As Boolean, DeviceName As String, iniziotabella As ULong, posizione_assoluta As Long, GiaLetto As Boolean, _
      assegnazione_a_vettore_tabella As Boolean, ByRef Risultato As Boolean, ByRef Generica_Tabella_array_0based() As Byte) As Byte
        Dim DATO As Byte
        If BasicCalibrationInfo.TabelType = 0 Or GiaLetto Then
            'oggetto già letto o letta da file il valore sta in tabella esatto nella posizione
            If posizione_assoluta <= UBound(Generica_Tabella_array_0based) Then
                Leggi_byte_da_tabella = Generica_Tabella_array_0based(posizione_assoluta)
                Risultato = True
            Else
                ' Past the end of the array, the array is grown to reach the position. The new
                ' slot is zero, so the result is 0 but is still reported as a success.
                ReDim Preserve Generica_Tabella_array_0based(0 To posizione_assoluta)
                Leggi_byte_da_tabella = Generica_Tabella_array_0based(posizione_assoluta)
                Risultato = True
            End If
            Exit Function
        End If
        ' Device path: a failed read returns 0 with Risultato False.
        If RICEVI_BYTE(on_line_mode, DeviceName, iniziotabella + CType(posizione_assoluta, Long), DATO) = True Then
            'lettura effettuata
            Leggi_byte_da_tabella = DATO
            ' When requested, the byte is cached at the same position, growing the array first, so
            ' a later GiaLetto read finds it there.
            If assegnazione_a_vettore_tabella Then
                If UBound(Generica_Tabella_array_0based) < CInt(posizione_assoluta) Then ReDim Preserve Generica_Tabella_array_0based(0 To posizione_assoluta)
                Generica_Tabella_array_0based(posizione_assoluta) = DATO
            End If
            Risultato = True
        Else
            'caso di non lettura effettuata 
            Leggi_byte_da_tabella = 0
            Risultato = False
        End If
    End Function

    ''' <summary>
    ''' Reads one byte from the device. Offline mode returns False with morso 0 and no
    ''' communication. Success requires SCO_ReadCAN_versioni to return 1, and the data byte is taken
    ''' from index 1 of the returned buffer.
    ''' </summary>
    Public Function RICEVI_BYTE(On_Line_mode As Boolean, ByVal DeviceName As String, ByVal POSIZIONE As ULong, ByRef morso As Byte) As Boolean
        RICEVI_BYTE = False
        If On_Line_mode = False Then
            morso = 0
            Exit Function
        End If

        Dim buffer() As Byte
        buffer = {}
        Dim iform As Boolean
        If _communication.SCO_ReadCAN_versioni(On_Line_mode, DeviceName, POSIZIONE, 1, buffer, iform) = 1 Then
            morso = buffer(1)
            Return True
        Else
            morso = 0
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the raw value of one object into valore1, using the class table Tabella_array_0based
    ''' rather than a caller-supplied array. Type 9 objects are bit fields, while other types are
    ''' multi-byte values laid out by the device's byte order. Returns False on the first failed
    ''' byte read and sets GiaLetto only on success.
    ''' </summary>
    Public Function Leggi_1_valore_per_oggetto(on_line_mode As Boolean, finestra As Integer, ByRef oggetto As OggettoDescrittoreClass, ByRef valore1() As Byte, _
               DeviceName As String, iniziotabella As ULong, assegnazione_a_vettore_tabella As Boolean) As Boolean
        Dim ok As Boolean = False
        Dim valore2 As Byte()
        Dim ii As Integer
        Dim ind1 As Integer
        Dim ind2 As Integer
        Dim inc1 As Integer
        Dim inc2 As Integer
        Dim NUMERO_INCREMENTI As Integer
        Dim risultato As Short


        If oggetto.tipo = 9 Then
            Dim valore3 As Integer
            valore3 = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, _
                                                 oggetto.byte_inizio.QByte, _
                                                 oggetto.GiaLetto, _
                                                 assegnazione_a_vettore_tabella, _
                                                 ok, _
                                                 Tabella_array_0based)
            If ok = False Then Return False

            Dim valore4 As Integer
            ' The field spills into the next byte when start bit plus bit length exceeds 8.
            ' Example: QBit 6 with 4 bits gives 10, so bits 6..9 span two bytes. Otherwise the
            ' second byte is 0.
            If CType(oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit, Byte) > 8 Then
                valore4 = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, _
                                                           oggetto.byte_inizio.QByte + 1, _
                                                           oggetto.GiaLetto, _
                                                           assegnazione_a_vettore_tabella, _
                                                           ok, _
                                                           Tabella_array_0based)
                If ok = False Then Return False
            Else
                valore4 = 0
            End If
            ' valore_dei_bit_integer extracts bits QBit through QBit + length - 1 from the two
            ' bytes, honouring LSBMSB, and the result goes into valore1(0).
            valore1(0) = valore_dei_bit_integer(CType(valore3, Byte), CType(valore4, Byte), oggetto.byte_inizio.QBit, CType(oggetto.byte_inizio.QBit + (oggetto.lunghezza_in_bytes.QBit - 1), Byte), _communication.DevIDVAR(DeviceName).LSBMSB)
        Else

            Dim NBytes As Integer
            ' NBytes only selects the single-byte case; the loop bounds below use BytesSingolaVar.
            NBytes = LimitaIntegerA(4, oggetto.BytesSingolaVar)
            If NBytes = 1 Then
                NUMERO_INCREMENTI = +1
                ind1 = 0
                inc1 = 0
                ind2 = 1
                inc2 = 1
            ElseIf _communication.DevIDVAR(DeviceName).LSBMSB Then
                ind1 = 0
                inc1 = oggetto.BytesSingolaVar - 1
                ind2 = 0
                inc2 = oggetto.BytesSingolaVar - 1
                NUMERO_INCREMENTI = 1
            Else
                ind1 = oggetto.BytesSingolaVar - 1
                inc1 = 0
                ind2 = oggetto.BytesSingolaVar - 1
                inc2 = 0
                NUMERO_INCREMENTI = -1
            End If

            Array.Clear(valore1, 0, valore1.Length)
            ii = -1
            For I = ind1 To inc1 Step NUMERO_INCREMENTI
                ii = ii + 1
                risultato = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, _
                                                 oggetto.byte_inizio.QByte + ii, _
                                                 oggetto.GiaLetto, _
                                                 assegnazione_a_vettore_tabella, _
                                                 ok, _
                                                 Tabella_array_0based)
                If ok = False Then Return False
                valore1(I) = risultato
            Next
        End If

        oggetto.GiaLetto = True
        Return True
    End Function

    ''' <summary>
    ''' True when GroupIndex is one of the object's groups or an ancestor of one. It checks for a
    ''' direct match, then recurses into the children of GRUPPI_ARRAY(GroupIndex). An empty list
    ''' always gives False, and GroupIndex 0 matches any non-empty list.
    ''' </summary>
    Public Function GroupArrayINTContiene(ListaIndiciGruppiDiUnOggetto() As Integer, finestra As Integer, GroupIndex As Integer) As Boolean
        If ListaIndiciGruppiDiUnOggetto.Length > 0 Then
            If GroupIndex = 0 Then Return True
            For cont = 0 To UBound(ListaIndiciGruppiDiUnOggetto)
                If ListaIndiciGruppiDiUnOggetto(cont) = GroupIndex Then Return True
            Next
            If Not GRUPPI_ARRAY(GroupIndex).ChildrenIndexes Is Nothing Then
                For Each child As Integer In GRUPPI_ARRAY(GroupIndex).ChildrenIndexes
                    If GroupArrayINTContiene(ListaIndiciGruppiDiUnOggetto, finestra, child) Then Return True
                Next
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Copies Nbytes consecutive bytes from byte_inizio into VALORE(0..Nbytes-1) in table order,
    ''' with no byte-order swap, so the caller must size VALORE. Nbytes 0 reads nothing, returns
    ''' True and still sets GiaLetto.
    ''' </summary>
    Public Function Leggi_n_bytes_per_oggetto(on_line_mode As Boolean, ByRef oggetto As OggettoDescrittoreClass, ByRef VALORE() As Short, DeviceName As String, iniziotabella As ULong, Nbytes As Integer, _
                                       assegnazione_a_vettore_tabella As Boolean, ByRef Generica_Tabella_array_0based() As Byte) As Boolean 'costruita per le CRC ma usabile per tutto con verifica di routine chiamanente
        Dim ok As Boolean = False
        Dim ii, risultato As Integer

        For ii = 0 To CShort(Nbytes - 1)
            risultato = Leggi_byte_da_tabella(on_line_mode, DeviceName, iniziotabella, _
                                              oggetto.byte_inizio.QByte + ii, _
                                              oggetto.GiaLetto, _
                                              assegnazione_a_vettore_tabella, _
                                              ok, _
                                              Generica_Tabella_array_0based)
            ' Stops at the first failed byte; bytes already copied stay in VALORE and GiaLetto is
            ' not set.
            If ok = False Then Return False
            VALORE(ii) = risultato
        Next

        oggetto.GiaLetto = True
        Return True
    End Function

    ''' <summary>
    ''' Walks GRUPPI_ARRAY from the end and initializes entries whose nome is Nothing. It stops at
    ''' the first named entry, so only the trailing run of unnamed groups is touched.
    ''' </summary>
    Public Sub InizializzaNomiGruppiSeNonInizializzati()
        'Gruppi
        For indice_gruppo As Integer = UBound(GRUPPI_ARRAY) To 0 Step -1
            If Not (GRUPPI_ARRAY(indice_gruppo).nome Is Nothing) Then Exit For
            GRUPPI_ARRAY(indice_gruppo).Initialize()
        Next
    End Sub

    ''' <summary>
    ''' Same backward walk for OGGETTI_ARRAY: trailing Nothing entries get a new descriptor, and the
    ''' loop stops at the first existing object.
    ''' </summary>
    Public Sub InizializzaOggettiSeNonInizializzati()
        For indice_oggetto As Integer = UBound(OGGETTI_ARRAY) To 0 Step -1
            If Not (OGGETTI_ARRAY(indice_oggetto) Is Nothing) Then Exit For
            OGGETTI_ARRAY(indice_oggetto) = New OggettoDescrittoreClass
        Next
    End Sub

    ''' <summary>
    ''' Converts a table date to dd/MMM/yy. A 10-character string is taken as MM-dd-yyyy as it
    ''' stands. Any other length is parsed with CDate and rewritten in that layout, and an
    ''' unparsable value gives an empty string. Empty or blank input also gives an empty string.
    ''' </summary>
    Public Function FormattaData(DataIntabella As String) As String
        Dim AA As String
        Dim GG As String
        Dim MM As String
        DataIntabella = Trim(DataIntabella)
        If Len(DataIntabella) = 0 Then
            FormattaData = ""
            Exit Function
        End If
        If Len(DataIntabella) <> 10 Then
            'geshione vecchia
            Try
                DataIntabella = Format(CDate(DataIntabella).Month, "00") + "-" + Format(CDate(DataIntabella).Day, "00") + "-" + Format(CDate(DataIntabella).Year, "0000")
                If Len(DataIntabella) <> 10 Then
                    Return ""
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                Return ""
            End Try
        End If

        ' Positions in MM-dd-yyyy: the day is at characters 4-5 and the year at 7-10, of which the
        ' last two digits are kept. The month at 1-2 becomes an abbreviation.
        GG = Mid(DataIntabella, 4, 2)
        AA = Right(Mid(DataIntabella, 7, 4), 2)
        MM = FormatMonthAbbreviation(CInt(Mid(DataIntabella, 1, 2)))

        FormattaData = GG + "/" + MM + "/" + AA
    End Function

    ''' <summary>
    ''' Returns the abbreviated month name in the current culture. A month outside 1..12 makes
    ''' DateTime throw, and the number is returned zero-padded instead: 13 gives 13 and 0 gives 00.
    ''' </summary>
    Private Function FormatMonthAbbreviation(mese As Integer) As String
        Dim risultato As String
        Try
            risultato = New DateTime(1, mese, 1).ToString("MMM")
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            risultato = mese.ToString().PadLeft(2, "0"c).Trim()
        End Try
        Return risultato
    End Function


#End Region

End Class
