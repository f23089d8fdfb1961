' Helpers that read device settings from an opened DataSet and turn text entries into numbers,
' addresses or symbol names. The extended CAN id routines work on row 0 of the CAN_Id table and on
' a CalneZa.DeviceMapClass. AssegnaFlagIDEsteso needs both flag columns to exist, and
' EstrapolaDatiDaIdEsteso relies on the flags it sets on the device map. The FromOpenedDatabase
' functions return a fixed default when their column is missing, so a database without that column
' still yields a value. ValoreAssoluto supplies the parsed number for PageSizeFromOpenedDatabase.
' The two GetOffline functions share one scheme for "*symbol" entries, plain names, hex and
' decimal text.
Imports CalneZa.StringModule
Namespace Global.DorroLio

Public Module ZenbeDor

    ''' <summary>
    ''' Modificato is only ever set to True here and never cleared, so one flag can be carried
    ''' through several checks; it becomes True when the helper returns False for either column.
    ''' </summary>
    Public Sub AggiungiCampiIdEsteso(ByVal LocalDataSet As DataSet, ByRef Modificato As Boolean)
        If Not Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "App_Extended_CAN_Id_Flag", 1, 0, False) Then Modificato = True
        If Not Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "Kernel_Extended_CAN_Id_Flag", 1, 0, False) Then Modificato = True
    End Sub
    ''' <summary>
    ''' Both flags come from row 0 of CAN_Id, so that table needs at least one row and both columns;
    ''' CBool throws on a DBNull value.
    ''' </summary>
    Public Sub AssegnaFlagIDEsteso(ByVal LocalDataSet As DataSet, ByVal devidvar_TMP As CalneZa.DeviceMapClass, ByVal LineString_Application As String, ByVal LineString_Kernel As String, ByRef modificato As Boolean)
        devidvar_TMP.App_Extended_CAN_Id_Flag = CBool(LocalDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag"))
        devidvar_TMP.Kernel_Extended_CAN_Id_Flag = CBool(LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag"))
        'logica  se kline azzera flag (nel db il flag verrà ignorato)
        If LineString_Application = "K-LINE" Then
            ' The match with "K-LINE" is exact and case sensitive. A set flag is cleared in both
            ' the DataSet row and the device map so the two stay equal, and modificato reports the
            ' row change.
            If devidvar_TMP.App_Extended_CAN_Id_Flag Then
                LocalDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag") = False
                devidvar_TMP.App_Extended_CAN_Id_Flag = False
                modificato = True
            End If
        End If
        If LineString_Kernel = "K-LINE" Then
            If devidvar_TMP.Kernel_Extended_CAN_Id_Flag Then
                LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = False
                devidvar_TMP.Kernel_Extended_CAN_Id_Flag = False
                modificato = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' The DB_ fields are copied before the extended branches overwrite the base ids, so they keep
    ''' the ids exactly as they came in.
    ''' </summary>
    Public Sub EstrapolaDatiDaIdEsteso(ByVal devidvar_TMP As CalneZa.DeviceMapClass)
        'in creazione id non è esteso, e vengono usati id (flag)
        devidvar_TMP.DB_AskBaseCANId_Application = devidvar_TMP.AskBaseCANId_Application
        devidvar_TMP.DB_AnswerBaseCANId_Application = devidvar_TMP.AnswerBaseCANId_Application
        devidvar_TMP.DB_AskBaseCANId_Kernel = devidvar_TMP.AskBaseCANId_Kernel
        devidvar_TMP.DB_AnswerBaseCANId_Kernel = devidvar_TMP.AnswerBaseCANId_Kernel

        Dim idApplication As Integer
        Dim ms18Application As Integer
        ' When a flag is off, that side's base ids and MS18BITS fields are left untouched.
        If devidvar_TMP.App_Extended_CAN_Id_Flag Then
            'QUI SOTTRAGO 512 al MS18BITS che arrivano dal DB, per ottenere l'ID CAN dinamico con cui poi si+è adattato l'id di comunicazione
            CalneZa.EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AskBaseCANId_Application, idApplication, ms18Application)
            devidvar_TMP.AskBaseCANId_Application = idApplication
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Application = ms18Application
            ' On the application side only the ask id's ms18 part is stored, and the answer's ms18
            ' output is not kept. The kernel side below stores the ask part as ToECU and the
            ' answer part as ToPC.
            CalneZa.EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AnswerBaseCANId_Application, idApplication, ms18Application)
            devidvar_TMP.AnswerBaseCANId_Application = idApplication
        End If
        Dim idKernel As Integer
        Dim ms18Kernel As Integer
        If devidvar_TMP.Kernel_Extended_CAN_Id_Flag Then
            CalneZa.EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AskBaseCANId_Kernel, idKernel, ms18Kernel)
            devidvar_TMP.AskBaseCANId_Kernel = idKernel
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Kernel_ToECU = ms18Kernel
            CalneZa.EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AnswerBaseCANId_Kernel, idKernel, ms18Kernel)
            devidvar_TMP.AnswerBaseCANId_Kernel = idKernel
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Kernel_ToPC = ms18Kernel
        End If
    End Sub
    ''' <summary>
    ''' Returns linea when the list holds it exactly, otherwise the first entry; for example,
    ''' ("CAN", "K-LINE") with "can" gives "CAN".
    ''' </summary>
    Public Function RiduciLineaAUnCasoPossibile(ByVal PLines As List(Of String), ByVal linea As String) As String
        If PLines.Contains(linea) Then
            Return linea
        Else
            ' An empty list makes this index throw.
            Return PLines(0)
        End If
    End Function

    ''' <summary>
    ''' The column name carries the suffix, so "_K" looks up "ByteUpdateDelay_K". Val reads only the
    ''' leading number, so "20ms" gives 20 and text with no leading number gives 0.
    ''' </summary>
    Public Function ByteUpdateDelayFromOpenedDatabase(ByVal Riga As DataRow, ByVal suffisso As String) As Double
        If Riga.Table.Columns.Contains("ByteUpdateDelay" & suffisso) Then
            'esiste da sempre, ma in passato era asskSendAllCmdDelay, questo codice regge per tutti
            Return Val(Riga("ByteUpdateDelay" & suffisso))
        End If

        ' Default delay used when the column is missing.
        Return 15
    End Function

    ''' <summary>
    ''' A table without the ReadOnly column gives False.
    ''' </summary>
    Public Function ReadOnlyFromOpenedDatabase(ByVal Riga As DataRow) As Boolean
        If Riga.Table.Columns.Contains("ReadOnly") Then
            Return CBool(Riga("ReadOnly"))
        End If
        Return False
    End Function

    ''' <summary>
    ''' Starts from 4 with PausaFlag True, and only a value ValoreAssoluto can parse changes either
    ''' one. A parsed zero gives 4 with PausaFlag still True, while a parsed negative gives 4 with
    ''' PausaFlag False.
    ''' </summary>
    Public Function PageSizeFromOpenedDatabase(ByVal Riga As DataRow, ByVal suffisso As String, ByRef PausaFlag As Boolean) As Integer
        Dim PageSize As Double = 4

        PausaFlag = True
        If ValoreAssoluto(Riga, "XAV_PageSizeValue" & suffisso, PageSize) Then
            If PageSize <= 0 Then
                If PageSize < 0 Then
                    PausaFlag = False
                End If
                PageSize = 4
            End If
        End If

        ' Upper cap on the page size, so a parsed 300 is returned as 255.
        If PageSize > 255 Then PageSize = 255

        ' CInt rounds halves to even, so 4.5 gives 4 and 5.5 gives 6.
        Return CInt(PageSize)
    End Function

    ''' <summary>
    ''' valoreTrovato is written only on success. On a False result the caller's value, such as
    ''' PageSize's starting 4, stays in place.
    ''' </summary>
    Public Function ValoreAssoluto(ByVal Riga As DataRow, ByVal eValueField As String, ByRef valoreTrovato As Double) As Boolean
        Dim trovato As Boolean = False

        If Riga.Table.Columns.Contains(eValueField) Then
            Dim Valore As String = CStr(Riga(eValueField))


            Dim LeftChar As String
            Dim result1 As String = ""
            LeftChar = ""
            result1 = ""
            Dim startInd As Integer
            Dim lenStr As Integer
            ' Only the text between "e(" and ")" is parsed, and an empty extraction means nothing
            ' was found.
            CalneZa.StringModule.EstrapolaStringaFraDelimitatori(1, Valore, "e(", ")", result1, startInd, lenStr, True)
            If result1 <> "" Then
                LeftChar = Left(result1, 1)

                ' The extracted text must start with a numeric character, so "e(x1)" gives False.
                If IsNumeric(LeftChar) Then
                    If InStr(UCase(result1), "0X") = 1 Then
                        ' For hex, ValidEsa0x alone decides success, because the converter is
                        ' given a literal False and no error flag is read back.
                        If CalneZa.StringModule.ValidEsa0x(result1) Then
                            valoreTrovato = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(result1, False)
                            trovato = True
                        End If
                    Else
                        Dim flagErrore As Boolean
                        ' For decimal text, the converter's error flag decides the result.
                        valoreTrovato = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(result1, flagErrore)
                        trovato = Not flagErrore
                    End If
                End If
            End If
        End If

        Return trovato
    End Function

#Region "rec resp"
    ''' <summary>
    ''' Abs_Address is not reset and is only written for numeric entries, so for empty, "*" and
    ''' "+" entries it keeps the caller's value. Only an empty entry, a lone "*" or "+", a
    ''' bare "0x", or hex or decimal text that can't be converted returns False.
    ''' </summary>
    Public Function GetOfflineAddressFromContent(ByVal elfOriented As Boolean, ByVal Contenutoxa As String, ByRef StOElfName As String, ByRef Abs_Address As ULong, Optional ByRef File_Address As Long = -1) As Boolean
        ' Both outputs are reset on entry. File_Address stays -1 unless the entry starts with "+".
        StOElfName = ""
        File_Address = -1

        If Contenutoxa = "" Then
            Return True
        End If

        Dim PrimoCarattere As String = Left(Contenutoxa, 1)

        Select Case PrimoCarattere
            Case "*"
                'Caso simbolico
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If

                StOElfName = Right(Contenutoxa, Len(Contenutoxa) - 1)
            Case "+"
                'Caso a ottenimento File Address
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If
                ' Val takes only the leading number of the rest, so "+12abc" gives 12 and "+abc"
                ' gives 0, and both still return True.
                File_Address = CLng(Val(Right(Contenutoxa, Len(Contenutoxa) - 1)))
            Case Else
                Dim LeftChar As String
                LeftChar = Left(Contenutoxa, 1)
                ' Any other non-numeric first character makes the whole text a symbol name; for
                ' example, "main" gives StOElfName "main".
                If IsNumeric(LeftChar) Then
                    'Caso indirizzo assoluto
                    If InStr(UCase(Contenutoxa), "0X") = 1 Then
                        'hex
                        If Len(Contenutoxa) < 3 Then
                            Return False
                        End If
                        Try
                            ' Hex text that can't be converted, such as "0xZZ", gives 0 and
                            ' returns False.
                            Abs_Address = CULng("&h" & Right(Contenutoxa, Len(Contenutoxa) - 2))
                        Catch
                            Abs_Address = 0
                            Return False
                        End Try
                    Else
                        'decimale
                        Try
                            ' Str puts a leading space before a positive number and Trim removes
                            ' it, so "12" matches and is stored. "012" or "12abc" both give "12",
                            ' which does not match, so Abs_Address is unchanged and the result is
                            ' True. A value beyond the Long range makes CLng throw, giving 0 and
                            ' False.
                            If Trim(Str(CLng(Val(Contenutoxa)))) = Contenutoxa Then
                                Abs_Address = CULng(Val(Contenutoxa))
                            End If
                        Catch
                            Abs_Address = 0
                            Return False
                        End Try
                    End If
                Else
                    StOElfName = Contenutoxa
                End If

        End Select

        Return True
    End Function

#End Region

#Region "Scrivi"

    ''' <summary>
    ''' Works like GetOfflineAddressFromContent but has no "+" case: "+5" becomes a symbol name.
    ''' Here bad hex or a decimal out of the Long range returns False, while a decimal that fails
    ''' the round trip leaves Value at 0 and returns True.
    ''' </summary>
    Public Function GetOfflineValueFromContent(ByVal Contenutoxa As String, ByRef StOElfName As String, ByRef Value As Long) As Boolean
        ' Value is reset to 0 here, so symbol entries and unmatched decimals always leave 0,
        ' unlike the address version.
        StOElfName = ""
        Value = 0

        If Contenutoxa = "" Then
            Return True
        End If

        Dim PrimoCarattere As String = Left(Contenutoxa, 1)

        Select Case PrimoCarattere
            Case "*"
                'Caso simbolico
                If Len(Contenutoxa) = 1 Then
                    Return False
                End If

                StOElfName = Right(Contenutoxa, Len(Contenutoxa) - 1)
            Case Else
                Dim LeftChar As String
                LeftChar = Left(Contenutoxa, 1)
                If IsNumeric(LeftChar) Then
                    'Caso indirizzo assoluto
                    If InStr(UCase(Contenutoxa), "0X") = 1 Then
                        'hex
                        If Len(Contenutoxa) < 3 Then
                            Return False
                        End If
                        Try
                            Value = CLng("&h" & Right(Contenutoxa, Len(Contenutoxa) - 2))
                        Catch
                            Value = 0
                            Return False
                        End Try
                    Else
                        'decimale
                        Try
                            ' Same round trip as the address version: "42" gives 42, while "042"
                            ' leaves Value at 0.
                            If Trim(Str(CLng(Val(Contenutoxa)))) = Contenutoxa Then
                                Value = CLng(Val(Contenutoxa))
                            End If
                        Catch
                            Value = 0
                            Return False
                        End Try
                    End If
                Else
                    StOElfName = Contenutoxa
                End If

        End Select

        Return True

    End Function
#End Region

End Module
End Namespace
