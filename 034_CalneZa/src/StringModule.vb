Option Explicit On
Imports System
Imports System.ComponentModel
Imports System.Data
Imports system.Drawing
Imports System.IO
Imports System.Resources
Imports System.Text
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Windows.Forms


Public Module StringModule



    ''' <summary>
    ''' Letters and digits only, starting with a letter; used for bracket contents.
    ''' </summary>
    Private ReadOnly EstrapolaVariabileDaPathRegex As New Regex("^[a-zA-Z][a-zA-Z0-9]*$", RegexOptions.Compiled)
    ''' <summary>
    ''' Not anchored, so any standalone digit run in the text matches.
    ''' </summary>
    Private ReadOnly ContaNumeriRegex As New Regex("\b\d+\b", RegexOptions.Compiled)
    Private ReadOnly EstrapolaVariabileDaPathRegexDotNotation As New Regex("^[a-zA-Z_][a-zA-Z0-9_]*$", RegexOptions.Compiled)
    Private ReadOnly NumStringaRegex As New Regex("^(?<First>[0\#]*)(?<Second>0)(?<Third>|\.{1}[0\#]+)$", RegexOptions.Compiled)
    Private ReadOnly IsDecimalRegex As New Regex("^[+-]?(?:\d+\.?\d*|\d*\.?\d+)[\r\n]*$", RegexOptions.Compiled)
    ''' <summary>
    ''' Not anchored, so the token may appear anywhere in the text.
    ''' </summary>
    Private ReadOnly IsEsa0xRegex As New Regex("\b0[xX][0-9a-fA-F]+\b", RegexOptions.Compiled)

    Public Function ValidEsa0x(stringa As String) As Boolean
        If stringa Is Nothing Then Return False
        Return IsEsa0xRegex.IsMatch(stringa)
    End Function
    ''' <summary>
    ''' Only text starting with "0x" or "0X" is parsed, and anything from the first "(" on is
    ''' ignored, so "0x1F(abc)" gives 31. A missing prefix, nothing after it, invalid digits or
    ''' overflow of 64 bits all give 0.
    ''' </summary>
    Public Function ValEsa(stringa As String) As ULong
        Dim value As ULong = 0
        Dim stringaosservata As String
        Dim pos As Integer
        stringaosservata = stringa.ToUpper.Trim
        If stringaosservata.StartsWith("0X") Then
            If stringaosservata.Length > 2 Then
                Try
                    Dim temp As String = stringaosservata
                    pos = stringaosservata.IndexOf("(")
                    If pos >= 0 Then
                        temp = stringaosservata.Substring(0, pos)
                    End If
                    ' Mid is 1-based, so position 3 skips the two prefix characters.
                    value = ULong.Parse(Mid(temp, 3), NumberStyles.HexNumber)
                Catch ex As Exception
                    value = 0
                End Try
            End If
        End If
        Return value
    End Function

    ''' <summary>
    ''' The hex path is taken when a 0x token appears anywhere in the trimmed text, but ValEsa only
    ''' parses it at the start and otherwise returns 0. That path never sets Errore. A ULong above
    ''' 2^53 loses precision as a Double.
    ''' </summary>
    Public Function ValTollerante_EsaDecSeparatori(Stringa As String, Optional ByRef Errore As Boolean = False) As Double
        Errore = False
        Stringa = Trim(Stringa)
        If ValidEsa0x(Stringa) Then
            Return ValEsa(Stringa)
        Else
            Return ValVirgole(Stringa, Errore)
        End If
    End Function

    ''' <summary>
    ''' Rimpiazza tutte le eventuali volgole presenti nella stringa con dei punti
    ''' ad. es. "1,00" diventa "1.00"
    ''' </summary>
    ''' <param name="stringa"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NormalizzaVirgola(stringa As String) As String
        Dim pos As Integer
        While InStr(stringa, ",") > 0
            pos = InStr(stringa, ",")
            Mid(stringa, pos, 1) = "."
        End While
        Return stringa
    End Function

    ''' <summary>
    ''' Every comma becomes a point before parsing with the invariant culture, so "1,5" gives 1.5
    ''' but "1,234.5" fails. Empty text gives 0 without error. Nothing or unparsable text gives 0
    ''' with Errore set.
    ''' </summary>
    Public Function ValVirgole(stringa As String, Optional ByRef Errore As Boolean = False) As Double
        Dim value As Double = 0.0

        Errore = False
        If stringa Is Nothing Then
            Errore = True
            Return 0
        End If
        stringa = stringa.Replace(","c, "."c)
        Select Case stringa
            Case ""
                'NOP
                value = 0.0
            Case Else
                Try
                    value = Double.Parse(stringa, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception
                    Errore = True
                    Return 0
                End Try
        End Select
        Return value
    End Function

    Public Function SafeLen(stringa As String) As Integer
        ' A Nothing argument matches Case "" in Visual Basic string comparison.
        Select Case stringa
            Case ""
                'NOP
                SafeLen = 0
            Case Else
                SafeLen = Len(stringa)
        End Select
    End Function

    ''' <summary>
    ''' CLng raises OverflowException outside the Long range, which is reported as False. A
    ''' fractional value such as "2,5" differs from its rounded Long and also gives False.
    ''' </summary>
    Public Function IsLongTollerante_EsaDecSeparatori(Value As String) As Boolean
        Dim errore As Boolean
        Dim Risutlato As Double
        Risutlato = ValTollerante_EsaDecSeparatori(Value, errore)
        If errore Then
            Return False
        End If
        Try
            Return Risutlato = CLng(Risutlato)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pulisce la stringa dai caratteri di controllo e codifica i caratteri speciali XML
    ''' </summary>
    ''' <param name="STRINGA_IN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PULISCI_STRINGA_PER_XML(ByVal STRINGA_IN As String) As String
        ' Ampersands are escaped first so the entities added for < and > are not escaped again.
        ' Quotes are left as they are.
        Return PULISCI_STRINGA(STRINGA_IN).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
    End Function

    ''' <summary>
    ''' Elimina i caratteri minori di 32 ASCII dall'inizio del primo byte
    ''' </summary>
    ''' <param name="STRINGA_IN"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PULISCI_STRINGA(ByVal STRINGA_IN As String, Optional ByVal Riservato As Boolean = False) As String
        Dim I As Integer 'indice
        Dim STRINGA_OUT As String = ""  'stringa di lavoro
        Dim CHIAVE As String = ""

        For I = 1 To Len(STRINGA_IN)
            CHIAVE = Mid(STRINGA_IN, I, 1)
            If Asc(CHIAVE) > 31 Then    'se è un carattere visibile
                STRINGA_OUT += CHIAVE 'lo aggiungo
            ElseIf Len(STRINGA_OUT) > 0 Then   'se è un carattere di controllo
                'ritorno solo il valore corretto se non inizia per carattere di controllo
                Exit For
            End If
        Next
        Return STRINGA_OUT 'restituisco la stringa modificata
    End Function

    Public Function PULISCI_STRINGA_DA_CARATTERE(ByVal STRINGA_IN As String, ByVal CARANUM As Byte) As String
        Return STRINGA_IN.Replace(Chr(CARANUM), "")
    End Function

    ''' <summary>
    ''' Splits on CR only, then removes one leading LF and after that one leading Tab. So "A" CR LF
    ''' Tab "B" becomes "A" CR LF "B". Lines are rejoined with CR LF.
    ''' </summary>
    Public Function PULISCI_STRINGA_ROWHEADER(ByVal STRINGA_IN As String) As String
        Dim I As Integer
        Dim Splittato() As String
        Splittato = STRINGA_IN.Split(Chr(13))
        For I = 0 To UBound(Splittato)
            If Splittato(I).StartsWith(Chr(10)) Then
                Splittato(I) = Splittato(I).Remove(0, 1)
            End If
            If Splittato(I).StartsWith(Chr(9)) Then
                Splittato(I) = Splittato(I).Remove(0, 1)
            End If
        Next
        Return Join(Splittato, Chr(13) + Chr(10))
    End Function


    Public Function Likely(a As String, b As String) As Boolean
        Return ((a) Like (b))
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Boolean.TrueString and FalseString are "True" and "False" in every culture.
    ''' </summary>
    Public Function BoolString(bolla As Boolean) As String
#Enable Warning IDE1006 ' Stili di denominazione
        If bolla Then
            Return Boolean.TrueString
        Else
            Return Boolean.FalseString
        End If
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Bytes are read as UTF-8. Text that is not valid Base64 raises FormatException.
    ''' </summary>
    Public Function FromBase64(ByVal Base64 As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim dataBytes() As Byte = System.Convert.FromBase64String(Base64)
        Return (System.Text.Encoding.UTF8.GetString(dataBytes))
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function ToBase64(ByVal plainText As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim plainBytes() As Byte = System.Text.Encoding.UTF8.GetBytes(plainText)
        Return System.Convert.ToBase64String(plainBytes)
    End Function


    ' Funzione per evitare errori nei CONVERT se l'oggetto è nothing
    Public Function StringaDaVariant(ByVal Vals As Object) As String
        Dim risultato As String = ""
        Try
            risultato = CStr(Vals)
        Catch
            risultato = ""
        End Try
        Return risultato
    End Function

    ' Funzione per evitare errori nelle INTEGER se l'oggetto è nothing
    Public Function Int32NonNull(ByVal ricordo As DataRow, ByVal nomeCampo As String) As Integer
        If IsDBNull(ricordo(nomeCampo)) = True Then
            Return 0
        Else
            Return CInt(ricordo(nomeCampo))
        End If
    End Function

    ' Funzione per evitare errori nelle CONVERT se l'oggetto è nothing
    Public Function StringaNonNull(ricordo As DataRow, nomeCampo As String) As String
        If IsDBNull(ricordo(nomeCampo)) = True Then
            Return ""
        Else
            Return CStr(ricordo(nomeCampo))
        End If

    End Function

    ' Funzione per evitare errori nelle CONVERT se l'oggetto è nothing
    Public Function StringaNonNull(ByVal stringa As Object) As String
        If stringa Is Nothing OrElse IsDBNull(stringa) = True Then
            Return ""
        Else
            Return CStr(stringa)
        End If

    End Function

    ' Funzione per evitare errori nelle CONVERT se l'oggetto è nothing
    Public Sub SostituisciStringa(ByRef Complessiva As String, vecchia As String, nuova As String)
        ' The comparison ignores case, so a case-only change such as "abc" to "ABC" is skipped.
        If String.Compare(vecchia, nuova, True) = 0 Then Exit Sub
        If StringaNonNull(Complessiva) = "" Then Exit Sub
        Complessiva = Complessiva.Replace(vecchia, nuova)
    End Sub
    ' Funzione per evitare errori nelle CONVERT se l'oggetto è nothing
    Public Sub SostituisciStringaUnaVolta(ByRef Complessiva As String, vecchia As String, nuova As String)
        ' Replaces only the first occurrence. The skip when the two strings are equal ignoring
        ' case applies here too.
        If String.Compare(vecchia, nuova, True) = 0 Then Exit Sub
        Dim indice As Integer = -1
        Dim fragmentPrima As String = ""
        Dim fragmentDopo As String = ""

        indice = Complessiva.IndexOf(vecchia)
        If indice > -1 Then
            If indice > 0 Then fragmentPrima = Complessiva.Substring(0, indice)
            If indice + vecchia.Length < Complessiva.Length Then fragmentDopo = Complessiva.Substring(indice + vecchia.Length)
            Complessiva = fragmentPrima + nuova + fragmentDopo
        End If

    End Sub

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function FORMATTA_VALORE(ByVal VALORE As Double, ByVal Stringa_Formattazione As String) As String
#Enable Warning IDE1006 ' Stili di denominazione

        Dim FORMATTATO As String
        Try
            If Stringa_Formattazione = "MAX" Then
                'per il formato MAX viene usata la stringa di formattazione "R"
                FORMATTATO = (Trim(VALORE.ToString("R", system.Globalization.CultureInfo.InvariantCulture)))
                If FORMATTATO.Contains("E") Then
                    Dim doppiostringa As String() = Split(FORMATTATO, "E")
                    If doppiostringa.Length = 2 Then
                        Dim segno As String = If(doppiostringa(0).StartsWith("-"), "-", "")
                        doppiostringa(0) = doppiostringa(0).TrimStart("-"c)
                        If Not doppiostringa(0).Contains(".") Then doppiostringa(0) = doppiostringa(0) + "."
                        Dim esp As Integer = Convert.ToInt32(doppiostringa(1))
                        If Math.Sign(esp) = -1 Then
                            'esponente negativo: decimale <1
                            FORMATTATO = segno + "0." + (New String("0"c, -esp - 1)) + doppiostringa(0).Substring(0, 1) + doppiostringa(0).Substring(2, doppiostringa(0).Length - 2) ' esponente negativo
                        Else
                            'esponente positivo: decimale > 1
                            doppiostringa(0) = doppiostringa(0) + New String("0"c, esp)
                            FORMATTATO = segno + doppiostringa(0).Substring(0, 1) + doppiostringa(0).Substring(2, esp)
                        End If
                    End If
                End If
            Else
                ' Format uses the current culture. Every comma in the result, decimal or group
                ' separator, is turned into a point at the end.
                FORMATTATO = Trim(Format(VALORE, Stringa_Formattazione))
            End If
        Catch ex As Exception
            FORMATTATO = "0"
        End Try
        FORMATTATO = FORMATTATO.Replace(","c, "."c)
        Return FORMATTATO
    End Function

    ''' <summary>
    ''' Trailing zeros and a trailing point are trimmed only when there is a point, while leading
    ''' zeros are always trimmed. "0.500" gives "0.5", "007" gives "7", and an all-zero string such
    ''' as "0.000" gives "".
    ''' </summary>
    Public Function TOGLI_ZERI_INIZIALI_E_FINALI(stringaIniziale As String) As String
        Dim temp As String
        temp = stringaIniziale
        Dim trimzeri() As Char = {"0"c}

        If temp.Contains(".") Then
            temp.IndexOf(".")
            temp = temp.TrimEnd(trimzeri)
            If temp.EndsWith(".") Then
                Dim puntodecimale() As Char = {"."c}
                temp = temp.TrimEnd(puntodecimale)
            End If
        End If
        temp = temp.TrimStart(trimzeri)
        ' Restores the integer zero dropped by TrimStart, e.g. ".5" becomes "0.5".
        If temp.StartsWith(".") Then temp = "0" + temp
        Return temp
    End Function

    ''' <summary>
    ''' Searches D1Corretto from 1-based partenza (0 means 1), then D2Corretto after the end of
    ''' D1Corretto. Inizio and Fine are returned 1-based over the content only: "a[bc]d" with "["
    ''' and "]" gives "bc", Inizio 3 and Fine 4. On failure risultato is "" and both are 0.
    ''' </summary>
    Public Sub EstrapolaStringaFraDelimitatori _
        (ByVal partenza As Integer,
         ByVal baseCorretto As String,
         ByVal D1Corretto As String,
         ByVal D2Corretto As String,
         ByRef risultato As String,
         ByRef Inizio As Integer,
         ByRef Fine As Integer,
         Optional ByVal ignorecase As Boolean = False)

        Dim NumeroAcapi As Integer
        Dim NumeroAcapef As Integer
        Dim confronto As StringComparison = If(ignorecase, StringComparison.CurrentCultureIgnoreCase, StringComparison.CurrentCulture)

        'baseCorretto stringa in cui cercare
        'D1Corretto stringa 1
        'D2Corretto stringa 2
        'risultato = risultato in stringa
        'Inizio = inizio (base 1)
        'fine = fine (base 1)

        'valorizzazione default variabili
        risultato = ""
        Inizio = 0
        Fine = 0

        'controllo se la stringa iniziale non è vuota
        If StringaNonNull(baseCorretto) = "" Then Exit Sub

        'imposto inizio a partenza se non definita allora 1
        If partenza = 0 Then partenza = 1

        'consideriamo la prima stringa
        NumeroAcapi = baseCorretto.IndexOf(D1Corretto, partenza - 1, confronto)

        'se la prima stringa non viene trovata esco
        If NumeroAcapi = -1 Then Exit Sub

        'cerchiamo la seconda stringa a partire dal termine della prima
        NumeroAcapef = baseCorretto.IndexOf(D2Corretto, NumeroAcapi + D1Corretto.Length, confronto)

        If NumeroAcapef = -1 Then Exit Sub

        Inizio = NumeroAcapi + D1Corretto.Length
        ' Adjacent delimiters give Fine = Inizio - 1 and an empty risultato.
        Fine = NumeroAcapef - 1

        risultato = baseCorretto.Substring(Inizio, Fine - Inizio + 1)
        Inizio = Inizio + 1
        Fine = Fine + 1
        Exit Sub

    End Sub

    ''' <summary>
    ''' Both delimiters are searched from the start of total, so the first occurrence of last must
    ''' come after first. Otherwise, or when first equals last, the result is "". "x&lt;ab&gt;y"
    ''' with "&lt;" and "&gt;" gives "ab" with 0-based indices 2 and 3. fineBase0 keeps the caller's
    ''' value when first is missing.
    ''' </summary>
    Public Function EstrapolaStringaFraDelimitatoriSemplificato _
        (ByVal total As String,
         ByVal first As String,
         ByVal last As String,
         ByRef inizioBase0 As Integer,
         ByRef fineBase0 As Integer) As String


        EstrapolaStringaFraDelimitatoriSemplificato = ""
        inizioBase0 = total.IndexOf(first)
        If inizioBase0 < 0 Then Return EstrapolaStringaFraDelimitatoriSemplificato
        inizioBase0 = inizioBase0 + first.Length
        fineBase0 = total.IndexOf(last)
        If fineBase0 < 0 Then Return EstrapolaStringaFraDelimitatoriSemplificato
        fineBase0 = fineBase0 - 1
        If fineBase0 < inizioBase0 Then Return EstrapolaStringaFraDelimitatoriSemplificato
        EstrapolaStringaFraDelimitatoriSemplificato = total.Substring(inizioBase0, (fineBase0 - inizioBase0 + 1))

    End Function


#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' The "0.###..." format drops insignificant trailing decimals: 3.14 with 8 decimals gives
    ''' "3.14". The culture's separator is then replaced by Virgola. DECIMALI of zero or less rounds
    ''' to an integer.
    ''' </summary>
    Public Function NUM_to_STRINGA_decimali_significativi(ByVal NUMERO As Double, Optional ByVal DECIMALI As Short = 8, Optional ByVal Virgola As String = ".") As String
#Enable Warning IDE1006 ' Stili di denominazione


        If DECIMALI > 0 Then
            NUM_to_STRINGA_decimali_significativi = NUMERO.ToString("0." + (New String("#"c, CInt(DECIMALI))))
            If Virgola = "." Then
                NUM_to_STRINGA_decimali_significativi = NUM_to_STRINGA_decimali_significativi.Replace(",", Virgola)
            Else
                NUM_to_STRINGA_decimali_significativi = NUM_to_STRINGA_decimali_significativi.Replace(".", Virgola)
            End If
        Else
            NUM_to_STRINGA_decimali_significativi = NUMERO.ToString("0")
        End If

    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Uses a fixed number of decimals, e.g. 2.5 with 3 gives "2.500". The current-culture comma is
    ''' turned into a point.
    ''' </summary>
    Public Function NUM_to_STRINGA_decimali(ByVal NUMERO As Double, ByVal DECIMALI As Short) As String
#Enable Warning IDE1006 ' Stili di denominazione

        Dim FORMATTATO As String = ""
        Dim FORMATO As String = ""
        Dim posizionevirgola As Short
        FORMATO = "#############0"
        If DECIMALI > 0 Then
            FORMATO = FORMATO & "."
            FORMATO = FORMATO & New String("0"c, CInt(DECIMALI))
        End If
        FORMATTATO = Trim(Format(NUMERO, FORMATO))
        While InStr(FORMATTATO, ",") > 0
            posizionevirgola = InStr(FORMATTATO, ",")
            Mid(FORMATTATO, posizionevirgola, 1) = "."
        End While
        Return FORMATTATO
    End Function

    ' Funzione che formatta un numero come una stringa a partire da una stringa di formattazione
#Disable Warning IDE1006 ' Stili di denominazione
    Public Function NUM_to_STRINGA_formato(ByVal NUMERO As Double, ByVal formato As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim FORMATTATO As String
        Dim A1 As String
        ' Commas in the format are made points before use, so "0,00" is read as "0.00".
        formato = Replace(formato, ",", ".")
        FORMATTATO = Trim(Format(NUMERO, formato))
        A1 = Trim(NUMERO.ToString(formato, system.Globalization.CultureInfo.InvariantCulture))
        Return Replace(FORMATTATO, ",", ".")
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function ValidBinary(stringa As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Return (BIN_TO_ESA(stringa) <> "")
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Accepts the form BIN_FROM_HEX produces: groups of four bits separated by points, then a
    ''' final lowercase "b". For example, "1010.0011b" gives "A3". An undotted string is accepted
    ''' only up to four bits and is left-padded, so "101b" gives "5" while "10101b" gives "".
    ''' Anything it cannot convert returns "".
    ''' </summary>
    Public Function BIN_TO_ESA(ByVal StringaBin_in As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim StringaBin_out As String
        Dim posiz As Short
        Dim discerniato As String
        Dim discristringa As String
        Dim StringaBin As String
        StringaBin = Trim(StringaBin_in)
        StringaBin_out = ""
        If Len(StringaBin) < 2 Then Return ""
        If Right(StringaBin, 1) <> "b" Then Return ""
        StringaBin = Left(StringaBin, Len(StringaBin) - 1)  'tolgo l'indicatore binario (la b)
        If Len(StringaBin) < 4 Then
            'stringa bin minore di 4 bit parte intera
            StringaBin = New String("0"c, 4 - Len(StringaBin)) + StringaBin
        Else
            'stringa binaria lunga almeno 4
            Dim stringasplittata() As String = Split(StringaBin, ".")
            If (stringasplittata.Length > 1) Then
                'ha decimali
                If (Len(stringasplittata(0)) < 4) Then
                    'la parte intera è inferiore a 4
                    StringaBin = New String("0"c, 4 - Len(stringasplittata(0))) + StringaBin
                End If
                Dim i3 As Integer
                For i3 = 1 To UBound(stringasplittata)
                    If (Len(stringasplittata(i3)) <> 4) Then
                        ' A later group that is not exactly four bits forces a value the loop
                        ' below rejects, so the result is "".
                        StringaBin = "00000"
                        Exit For
                    End If
                Next
            End If
        End If

        For posiz = 1 To CShort(Len(StringaBin) - 1) Step 4
            If Len(StringaBin) >= 4 Then
                discerniato = Left(StringaBin, 4)
            Else
                Return ""
            End If

            Select Case discerniato

                Case "0000" : discristringa = "0"
                Case "0001" : discristringa = "1"
                Case "0010" : discristringa = "2"
                Case "0011" : discristringa = "3"
                Case "0100" : discristringa = "4"
                Case "0101" : discristringa = "5"
                Case "0110" : discristringa = "6"
                Case "0111" : discristringa = "7"
                Case "1000" : discristringa = "8"
                Case "1001" : discristringa = "9"
                Case "1010" : discristringa = "A"
                Case "1011" : discristringa = "B"
                Case "1100" : discristringa = "C"
                Case "1101" : discristringa = "D"
                Case "1110" : discristringa = "E"
                Case "1111" : discristringa = "F"
                Case Else
                    Return ""
            End Select
            StringaBin_out = StringaBin_out + discristringa
            If Len(StringaBin) < 4 Then Return ""
            If Len(StringaBin) = 4 Then Exit For
            If Len(StringaBin) > 4 Then
                If Len(StringaBin) < 9 Then
                    Return ""
                    ' Se la stringa ha caratteri finali inferiori a 5 non è una stringa binaria "completa"
                End If
                ' Drops the converted nibble and its following separator, five characters in all.
                StringaBin = Right(StringaBin, Len(StringaBin) - 5)
            End If
        Next
        Return StringaBin_out

    End Function


#Disable Warning IDE1006 ' Stili di denominazione
    Public Function StriZeri(ByVal VALORE As Double, ByVal zeri As Byte) As String
#Enable Warning IDE1006 ' Stili di denominazione

        Return Right(New String("0"c, CInt(zeri)) + NUM_to_STRINGA_decimali_significativi(VALORE, 0, "."), CInt(zeri))
    End Function


#Disable Warning IDE1006 ' Stili di denominazione
    Public Function GET_SEPARATORE() As String
#Enable Warning IDE1006 ' Stili di denominazione
        ' Formats 1.2 in the current culture and takes the second character, which is the decimal
        ' separator.
        GET_SEPARATORE = Mid(Format(1.2F, ""), 2, 1)
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function caratteri_proibiti(ByVal sospettato As String, ByVal chiaveok As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Dim count As Short
        Dim chiave As String
        chiave = ""
        For count = 1 To CShort(Len(sospettato))
            chiave = Mid(sospettato, count, 1)
            If InStr(chiaveok, chiave) = 0 Then Return True
        Next
        Return False
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function EliminaCarattereX(ByVal Complessiva As String, ByVal POSIZIONE As Integer) As String
#Enable Warning IDE1006 ' Stili di denominazione

        Dim Cx0 As Integer
        Dim FraseModificata As String = ""
        Dim FraseIniziale As String = ""
        Dim FraseFinale As String = ""

        Cx0 = POSIZIONE

        If Cx0 > 1 Then
            FraseIniziale = Left(Complessiva, Cx0 - 1)
        Else
            FraseIniziale = ""
        End If

        If Cx0 < Len(Complessiva) Then
            FraseFinale = Right(Complessiva, Len(Complessiva) - Cx0)
        Else
            FraseFinale = ""
        End If

        FraseModificata = FraseIniziale + FraseFinale
        Return FraseModificata

    End Function

    ' Elimina la Stringa da Stringa
#Disable Warning IDE1006 ' Stili di denominazione
    Public Function EliminaStringaDaStringa(ByVal Complessiva As String, ByVal StringaDaEliminare As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        ' Nothing also matches Case "", giving "".
        Select Case Complessiva
            Case ""
                EliminaStringaDaStringa = ""
            Case Else
                EliminaStringaDaStringa = Complessiva.Replace(StringaDaEliminare, "")

        End Select

    End Function

    ' Funzione che trimma e uppercasa una stringa
#Disable Warning IDE1006 ' Stili di denominazione
    Public Function TrUcase(ByVal Stringa As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        TrUcase = Trim(UCase(Stringa))
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Commas count as points. Allows an optional sign, digits with at most one point, and trailing
    ''' CR or LF, but no exponent or spaces. "1,5" and "5." pass, while "1e3" and "." fail.
    ''' </summary>
    Public Function ValidDecimal(stringa As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione

        If stringa Is Nothing Then Return False
        stringa = stringa.Replace(","c, "."c)
        Return IsDecimalRegex.IsMatch(stringa)
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Accepts formats of 0 and # whose integer part ends in 0, with an optional point and 0/#
    ''' decimals. "##0" and "#0.00" pass, while "#" and "0." fail.
    ''' </summary>
    Public Function FormatoCorretto(ByVal formato As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Select Case formato
            Case ""
                Return False
            Case Else
                Return NumStringaRegex.IsMatch(formato)
        End Select

    End Function


    ' restituisce TRUE se il nome (path separato da punti) ha un errore
    ' per [] e' errato se le parentesi non sono bilanciate o il contenuto non e' valido
    ' per iniziare o finire con . , contenere .. o iniziare con - e' errato
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Returns True when the dotted path is wrong. Each segment must pass Validator and then be a
    ''' letter or underscore followed by letters, digits or underscores.
    ''' </summary>
    Public Function NomeErrato(NomeDtb As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Dim nomeControllato As String
        Dim splittato() As String


        If NomeDtb IsNot "" Then
            nomeControllato = NomeDtb
            If nomeControllato.StartsWith(".") Or nomeControllato.EndsWith(".") Or nomeControllato.Contains("..") Or nomeControllato.StartsWith("-") Then Return True
            'e' posibile fare il controllio sui carateri di default ("." per dataref, "-" per routine)

            'ed e' possibile fare il controllo anche sintattico, disassemblando le stringhe una ad una e controllando

            splittato = Split(NomeDtb, ".")
            Dim intero As Integer
            For intero = 0 To CInt(splittato.Length - 1)
                'non dovrebbe mai capitare, ma NOTHING e" far saltare tutto
                If Validator(splittato(intero)) Then
                    If EstrapolaVariabileDaPathRegexDotNotation.IsMatch(splittato(intero)) Then Continue For
                    Return True
                Else
                    Return True
                End If
            Next
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True when the segment has no brackets, or when it ends in one or more bracket groups
    ''' whose content contains a standalone digit run or is an identifier starting with a letter.
    ''' Because nome is ByRef, the bracket groups are stripped from the caller's variable, e.g.
    ''' "Asse[2][i]" is left as "Asse".
    ''' </summary>
    Private Function Validator(ByRef nome As String) As Boolean
        Dim i1 As Integer
        Dim i2 As Integer
        Dim pos1 As Integer
        Dim pos2 As Integer
        Dim temp As String

        pos1 = InStr(nome, "[")
        pos2 = InStr(nome, "]")
        If pos1 = 0 And pos2 = 0 Then
            ' senza delimitatori
            Return True
        Else
            If pos1 = 1 Or pos2 = 1 Then Return False
        End If


        If Not (nome.EndsWith("]")) Then Return False


        While (nome.EndsWith("]"))
            Dim lunghezzaPrima As Integer = nome.Length
            i1 = 0
            i2 = 0
            temp = ""
            ' Scans right to left. Each closing bracket records the last content index. The
            ' matching opening bracket takes the text between, removes "[...]" from the end of
            ' nome and resets both indices, so a balanced name ends with both at zero.
            For CX1 As Integer = nome.Length - 1 To 0 Step -1
                If nome(CX1) = "]" Then
                    i1 = CX1 - 1
                ElseIf nome(CX1) = "[" Then
                    i2 = CX1 + 1
                    If i1 - i2 + 1 <= 0 Then Return False
                    temp = nome.Substring(i2, i1 - i2 + 1)
                    If Not (ContaNumeriRegex.IsMatch(temp)) And Not (EstrapolaVariabileDaPathRegex.IsMatch(temp)) Then Return False
                    nome = Microsoft.VisualBasic.Left(nome, nome.Length - (temp.Length + 2))
                    i1 = 0
                    i2 = 0
                End If
            Next
            If nome.Length = lunghezzaPrima Then Return False
        End While
        Return (i1 = 0 And i2 = 0)
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function HEX_From_Dec(ByVal DATO As ULong) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Try
            Return Hex(DATO)
        Catch ex As Exception
            Return ""
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Input must be uppercase hex digits only; lowercase or a "0x" prefix returns "". Reads NByte
    ''' pairs, ignores pairs past the end and drops bytes below 32, so "0A41" with NByte 2 keeps
    ''' only the character for 0x41.
    ''' </summary>
    Public Function STRING_FROM_HEX(ByVal Stringaesa As String, ByVal NByte As Integer) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim STRING_FROM_HEXVal As Short
        Dim Index As Short
        STRING_FROM_HEX = ""
        'aggiunto 19/03/2010
        If MASCHERA_INPUT_STRINGA_CUSTOM(Stringaesa, "0123456789ABCDEF") <> Stringaesa Then Return STRING_FROM_HEX
        '*************************
        Try
            For Index = 1 To CShort(NByte * 2) Step 2
                If Stringaesa.Length >= Index + 1 Then
                    STRING_FROM_HEXVal = CShort("&H" + Mid(Stringaesa, Index, 2))
                    If STRING_FROM_HEXVal >= 32 Then
                        STRING_FROM_HEX = STRING_FROM_HEX & Chr(STRING_FROM_HEXVal)
                    End If
                End If
            Next
        Catch ex As Exception
            STRING_FROM_HEX = ""
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Element 0 of the array is never read. Bytes 1..NByte each become two uppercase hex digits.
    ''' With bytes 1 and 2 equal to &amp;H12 and &amp;H34, LSBMSB True gives "3412" and False gives
    ''' "1234". Indices past the end of the array are skipped, and NByte of zero or less gives "".
    ''' </summary>
    Public Function FromOneBasedByteArrayToHexString(NByte As Integer, LSBMSB As Boolean, ByVal OneBasedByteArray As Byte()) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim Index As Integer
        Dim outputstring As String = ""
        Index = 0
        outputstring = ""

        If NByte > 0 Then

            If LSBMSB Then
                For Index = NByte To 2 Step -1
                    Try
                        If OneBasedByteArray.Length > Index Then
                            outputstring += New String("0"c, CInt(2 - Len(Hex(OneBasedByteArray(Index))))) + Hex(OneBasedByteArray(Index))
                        End If
                    Catch ex As Exception
                    End Try
                Next
                ' After the loop Index is 1, so the first byte is written last.
                Try
                    If OneBasedByteArray.Length > Index Then
                        outputstring += New String("0"c, CInt(2 - Len(Hex(OneBasedByteArray(Index))))) + Hex(OneBasedByteArray(Index))
                    End If
                Catch ex As Exception
                End Try
            Else
                For Index = 1 To CShort(NByte - 1)
                    Try
                        If OneBasedByteArray.Length > Index Then
                            outputstring += New String("0"c, CInt(2 - Len(Hex(OneBasedByteArray(Index))))) + Hex(OneBasedByteArray(Index))
                        End If

                    Catch ex As Exception
                    End Try
                Next
                ' After the loop Index equals NByte, so the last byte is appended here.
                Try
                    If OneBasedByteArray.Length > Index Then
                        outputstring += New String("0"c, CInt(2 - Len(Hex(OneBasedByteArray(Index))))) + Hex(OneBasedByteArray(Index))
                    End If
                Catch ex As Exception
                End Try
            End If

        End If
        Return outputstring
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' The "0x" prefix is optional and may be any case. Each hex digit becomes four bits, and the
    ''' groups are joined with points plus a trailing "b", e.g. "0xA3" gives "1010.0011b". A non-hex
    ''' digit yields "?" in its group, which BIN_TO_ESA then rejects. Empty input gives "".
    ''' </summary>
    Public Function BIN_FROM_HEX(ByVal StringaEsa_in As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim StringaHEXVal As String
        Dim Index As Integer
        Dim StringaBin_out As String
        Dim StringaBin As String
        Dim StringaDaDecodificare As String
        StringaBin = ""
        StringaBin_out = ""
        StringaDaDecodificare = ""
        ' viene usata una stringa da decodificare per evitare i problemi dovuti alla conversione dai
        ' minuscolo al maiuscolo
        StringaDaDecodificare = UCase(StringaEsa_in)
        If InStr(StringaDaDecodificare, "0X") = 1 Then
            'se siamo qui la stringa inizia con 0X
            'controlliamo se esiste qualcosa dopo il prefisso e se esiste continuiamo
            If Len(StringaDaDecodificare) = 2 Then
                Return ""
            Else
                StringaDaDecodificare = Right(StringaDaDecodificare, Len(StringaDaDecodificare) - 2)
            End If
        End If

        For Index = 1 To Len(StringaDaDecodificare)
            StringaHEXVal = UCase(Mid(StringaDaDecodificare, Index, 1))
            Select Case StringaHEXVal

                Case "0" : StringaBin = "0000"
                Case "1" : StringaBin = "0001"
                Case "2" : StringaBin = "0010"
                Case "3" : StringaBin = "0011"
                Case "4" : StringaBin = "0100"
                Case "5" : StringaBin = "0101"
                Case "6" : StringaBin = "0110"
                Case "7" : StringaBin = "0111"
                Case "8" : StringaBin = "1000"
                Case "9" : StringaBin = "1001"
                Case "A" : StringaBin = "1010"
                Case "B" : StringaBin = "1011"
                Case "C" : StringaBin = "1100"
                Case "D" : StringaBin = "1101"
                Case "E" : StringaBin = "1110"
                Case "F" : StringaBin = "1111"
                Case Else : StringaBin = "?"
            End Select
            StringaBin_out = StringaBin_out + StringaBin
            StringaBin_out = StringaBin_out + "."
        Next
        If Len(StringaBin_out) > 1 Then
            StringaBin_out = Left(StringaBin_out, Len(StringaBin_out) - 1)
            StringaBin_out = StringaBin_out + "b"
        End If
        Return StringaBin_out
    End Function

    ' restituisce la parte della stringa che precede il separatore decimale
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Uses the current culture's separator. A separator at position 0 is not treated as one, and
    ''' the whole string is returned.
    ''' </summary>
    Public Function ParteIntera(ByVal stringa As String) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim Separatore As String
        Dim pos As Integer
        Separatore = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        pos = stringa.IndexOf(Separatore)
        If pos > 0 Then
            Return stringa.Substring(0, pos)
        Else
            Return stringa
        End If
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function RiduciStringaALong(ByVal stringa As String) As Long
#Enable Warning IDE1006 ' Stili di denominazione
        ' Truncating the text first keeps CLng from rounding the fraction. Non-numeric or
        ' out-of-range text gives 0.
        stringa = ParteIntera(stringa)
        Try
            Return CLng(stringa)
        Catch ex As Exception
            Return CLng(0)
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function RiduciStringaAULong(ByVal stringa As String) As ULong
#Enable Warning IDE1006 ' Stili di denominazione
        stringa = ParteIntera(stringa)
        Try
            Return CULng(stringa)
        Catch ex As Exception
            Return CULng(0)
        End Try
    End Function

    ''' <summary>
    ''' An empty list gives an empty string.
    ''' </summary>
    Public Function DaListaAStringaAcapo(ByVal Lista As List(Of String)) As String


        Dim myArr1(Lista.Count - 1) As String
        Lista.CopyTo(myArr1)
        Return Join(myArr1, vbNewLine)

    End Function
#Disable Warning IDE1006 ' Stili di denominazione
    Public Function DaListaAStringaJoinWithNothing(ByVal Lista As List(Of String)) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Dim myArr1(Lista.Count - 1) As String
        Lista.CopyTo(myArr1)
        Return Join(myArr1, Nothing)
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Values outside the Integer range overflow CInt and give False.
    ''' </summary>
    Public Function IsInt(ByVal Value As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Try
            If IsNumeric(Value) = True Then
                Return (Val(Value) = CInt(Val(Value))) AndAlso (CDbl(Value) = CInt(CDbl(Value)))
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function IsLong(ByVal Value As String) As Boolean
#Enable Warning IDE1006 ' Stili di denominazione
        Try
            If IsNumeric(Value) = True Then
                Return (Val(Value) = CLng(Val(Value))) AndAlso (CDbl(Value) = CLng(CDbl(Value)))
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' A trailing space is measured with the text. If TextRenderer reports zero height, "Mg" is
    ''' measured with Graphics to get a height covering ascenders and descenders.
    ''' </summary>
    Public Function DimensionestringaGenerico(ByVal g As Graphics, ByVal MyString As String, ByVal MyFont As Font) As SizeF
#Enable Warning IDE1006 ' Stili di denominazione

        Dim Mystringasize As SizeF
        Mystringasize = Nothing
        Mystringasize = TextRenderer.MeasureText(MyString & " ", MyFont)

        If Mystringasize.Height = 0 Then Mystringasize.Height = g.MeasureString("Mg", MyFont).Height
        Return Mystringasize

    End Function

    ' Function che estrae il vero e falso da stringa
    Public Function ValBool(ByVal StringVar As String, Optional ByVal MyTrue As String = "True") As Boolean
        ' Comparisons are case-sensitive, so "true" is False unless it is passed as MyTrue.
        ValBool = (StringVar = "-1") Or (StringVar = "True") Or (StringVar = "Vero") Or (StringVar = MyTrue)
    End Function

    ' Logica che trasforma un nome incorretto in un nome funzionante.
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Characters other than ASCII letters, digits and underscore become "_". Runs of underscores
    ''' then collapse to one, and a leading digit gets an "I" prefix: "3 assi-x" gives "I3_assi_x".
    ''' Masking keeps the length, so Substring(0, 1) always has a character.
    ''' </summary>
    Public Function DesNormalizzaNomeC(ByVal Nome As String) As String
#Enable Warning IDE1006 ' Stili di denominazione

        If Nome IsNot "" Then
            Dim chiaveok As String
            chiaveok = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
            Nome = MASCHERA_INPUT_STRINGA_CUSTOM(Nome, chiaveok, "_")

            ' Se contiene più di un underscore consecutivo lo sostituisce con uno solo
            Do Until Not Nome.Contains("__")
                Nome = Nome.Replace("__", "_")
            Loop
            ' Se inizia con un valore numerico antepone una I
            If IsNumeric(Nome.Substring(0, 1)) Then
                Nome = "I" & Nome
            End If
            If Nome Is Nothing Then Nome = ""
            Return Nome
        Else
            Return Nome
        End If
    End Function

    ' Logica che trasforma un testo in un testo funzionante rispetto ai carattere proibiti ma non per i doppi spazi
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Apostrophes become "_". Runs of three or more spaces shrink, but double spaces survive, and
    ''' four spaces end as two.
    ''' </summary>
    Public Function DesNormalizzaGeneraleConSpazi(ByVal Descrizione As String) As String
#Enable Warning IDE1006 ' Stili di denominazione

        Descrizione = Descrizione.Replace("'", "_")
        Do Until Not Descrizione.Contains("   ")
            Descrizione = Descrizione.Replace("   ", " ")
        Loop
        If Descrizione Is Nothing Then Descrizione = ""
        Return Descrizione

    End Function

    ' Ritorna il simbolo della virgola
#Disable Warning IDE1006 ' Stili di denominazione
    Public Function SeparatoreDecimali() As String
#Enable Warning IDE1006 ' Stili di denominazione
        ' Same approach as GET_SEPARATORE, but through CStr.
        Return CStr(1.2).Substring(1, 1)
    End Function

    ' Dà la stringa di un indirizzo restituendo una stringa con la forma XXXXXXXX
#Disable Warning IDE1006 ' Stili di denominazione
    ''' <summary>
    ''' Gives at least eight digits, e.g. &amp;H1A gives "0000001A". Longer values are not
    ''' truncated.
    ''' </summary>
    Public Function FixedSizeHex(ByVal indirizzo As ULong) As String
#Enable Warning IDE1006 ' Stili di denominazione
        Return Hex(indirizzo).PadLeft(8, "0"c)
    End Function

    ' Emulazione della istruzione di formattazione di Visual Basic 6
    ' Rende una stringa come se fosse formattata con FORMAT di VB6
    Public Function VB6_Formatxx(ByVal expression As Object, ByVal format As String) As String
        Return Strings.Format(expression, format)
    End Function


    Public Function StringToInt32(ByVal stringa As String) As Integer
        If stringa = "" Then Return 0
        Try
            Return CInt(stringa)
        Catch ex As Exception
            Return 0
        End Try
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function DataMeseGiornoAnno() As String
#Enable Warning IDE1006 ' Stili di denominazione
        ' Month comes first, with literal hyphens, regardless of culture.
        Return (Now.ToString("MM-dd-yyyy"))
    End Function

#Disable Warning IDE1006 ' Stili di denominazione
    Public Function OreMinuti() As String
#Enable Warning IDE1006 ' Stili di denominazione
        ' In a custom format ":" is the culture's time separator. H is 24-hour without a leading
        ' zero.
        Return (Now.ToString("H:mm"))
    End Function

End Module
