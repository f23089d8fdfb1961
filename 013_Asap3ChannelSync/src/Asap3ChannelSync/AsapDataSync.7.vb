' Decodes raw device byte buffers into descriptor values and derived edit limits. ExtractBitField
' and ExtractWordBytes copy bytes from a buffer into fixed arrays ordered by the device's LSBMSB
' flag. They read through ReadByteAt, which grows the buffer rather than failing past its end, and
' both set GiaLetto after a full read. ConvertRawValue picks a formula by descriptor tipo,
' combines two words and stores the result in the calibration's limitiCalcolati slot for that
' tipo; UpdateRowLimits reads those slots through correlated objects, or evaluates a row formula,
' to set a row's MinEdit, MaxEdit and ParaDes1-4 scale and report whether any changed.
' ReadCanVersionByte separately fetches one version byte over CAN when CAN is enabled.
Namespace Asap3ChannelSync
Partial Module AsapDataSync

    ''' <summary>
    ''' Copies one descriptor's value from dataDev into retData, starting at byte_inizio.QByte. Type
    ''' 9 is a bit field decoded into retData(0). Other types copy BytesSingolaVar bytes in an order
    ''' set by the device's LSBMSB flag. Returns False only when ReadByteAt reports failure; on
    ''' success it marks the descriptor as read through GiaLetto.
    ''' </summary>
    Function ExtractBitField(ByVal dataDev() As Byte, ByRef m As CalneZa.OggettoDescrittoreClass,
                       ByRef retData() As Byte,
                       ByVal NomeDevice As String) As Boolean
        Dim i As Integer
        Dim app1 As Integer
        Dim app2 As Integer
        Dim k As Integer
        Dim p As Integer
        Dim flagFine As Integer
        Dim byteVal As Short
        Dim flagConv As Boolean
        Dim valX As Integer

        ' For type 9, QBit is the start bit and lunghezza_in_bytes.QBit the bit count. A field
        ' running past bit 7 spans two bytes: start 6 with length 4 gives 10 > 8, so the next byte
        ' is read as well; otherwise 0 is passed as the second byte.
        If m.tipo = 9 Then
            valX = ReadByteAt(m.byte_inizio.QByte, flagConv, dataDev)
            If flagConv = False Then
                Return False
            End If
            If m.byte_inizio.QBit + m.lunghezza_in_bytes.QBit > 8 Then
                i = ReadByteAt(m.byte_inizio.QByte + 1, flagConv, dataDev)
                If flagConv = False Then
                    Return False
                End If
            Else
                i = 0
            End If
            ' The bit range passed is start to start+length-1, which is 6 to 9 in the example
            ' above, together with the device's LSBMSB flag.
            retData(0) = CalneZa.MathModule.valore_dei_bit_integer(valX, i, m.byte_inizio.QBit, m.byte_inizio.QBit + (m.lunghezza_in_bytes.QBit - 1), DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(NomeDevice).LSBMSB)
        Else
            ' k only selects the single-byte path; the multi-byte loops below take their bounds
            ' from BytesSingolaVar itself.
            k = CalneZa.MathModule.LimitaIntegerA(4, m.BytesSingolaVar)
            If k = 1 Then
                flagFine = 1
                app1 = 0
                app2 = 0
            Else
                ' LSBMSB True keeps source order, so retData(0) gets the first byte; False
                ' reverses it. Example with 2 bytes and False: i runs 1 then 0, so retData(1) gets
                ' the byte at QByte and retData(0) the byte at QByte+1.
                If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(NomeDevice).LSBMSB = True Then
                    app1 = 0
                    app2 = m.BytesSingolaVar - 1
                    flagFine = 1
                Else
                    app1 = m.BytesSingolaVar - 1
                    app2 = 0
                    flagFine = -1
                End If
            End If
            ' Clearing first leaves every slot beyond BytesSingolaVar at zero, so callers can read
            ' the whole fixed-size array without stale bytes.
            Array.Clear(retData, 0, retData.Length)
            ' p counts the source offset from QByte on its own, because i may run backwards.
            p = -1
            For i = app1 To app2 Step flagFine
                p = p + 1
                byteVal = ReadByteAt(m.byte_inizio.QByte + p, flagConv, dataDev)
                If flagConv = False Then
                    Return False
                End If
                retData(i) = byteVal
            Next
        End If
        m.GiaLetto = True
        Return True
    End Function
    ''' <summary>
    ''' Reads two consecutive words for one descriptor: the first at QByte+startpos into retArray,
    ''' the second right after it into retArray1. Each is laid out by the device's LSBMSB flag so
    ''' that ConvertRawValue can combine it as slot(1)*256+slot(0). Words are 2 bytes when
    ''' BytesSingolaVar is 2 and 1 byte otherwise.
    ''' </summary>
    Function ExtractWordBytes(ByVal nCalibration As Integer,
                       ByRef descArray As CalneZa.OggettoDescrittoreClass,
                       ByRef retArray() As Byte,
                       ByRef retArray1() As Byte,
                       ByVal devName As String,
                       ByVal CANAdd As ULong,
                       ByVal startpos As Long,
                       ByVal Intel As Boolean,
                       ByRef ddata() As Byte) As Boolean

        Dim idx As Integer
        Dim pos As Integer
        Dim firstStart As Integer
        Dim firstEnd As Integer
        Dim secondStart As Integer
        Dim secondEnd As Integer
        Dim ret As Boolean = False
        Dim flagConv As Boolean
        Dim stepDir As Integer
        Dim wordSize As Integer
        Dim byteVal As Short

        ' Example with 2-byte words, QByte 4, startpos 0 and LSBMSB False: retArray(1)=d(4),
        ' retArray(0)=d(5), retArray1(1)=d(6), retArray1(0)=d(7), so each pair decodes big-endian.
        ' With True the same bytes decode little-endian.
        If descArray.BytesSingolaVar = 2 Then
            wordSize = 2
            If DeviceSession.AppContext.CommChannels(0).ECTCommObj.DevIDVAR(devName).LSBMSB = True Then
                firstStart = 0
                firstEnd = 1
                secondStart = 0
                secondEnd = 1
                stepDir = 1
            Else
                firstStart = 1
                firstEnd = 0
                secondStart = 1
                secondEnd = 0
                stepDir = -1
            End If
        Else
            wordSize = 1
            stepDir = 1
            firstStart = 0
            firstEnd = 0
            ' With 1-byte variables each byte goes into slot 0, the low slot, of its array.
            secondStart = 0
            secondEnd = 0
        End If

        ' Both arrays are cleared before filling, so with 1-byte words slot 1 stays zero and the
        ' combined value equals the single byte.
        System.Array.Clear(retArray, 0, retArray.Length)
        idx = -1
        For pos = firstStart To firstEnd Step stepDir
            idx = idx + 1
            byteVal = ReadByteAt(descArray.byte_inizio.QByte + idx + startpos, flagConv, ddata)
            If flagConv = False Then
                Return ret
            End If
            retArray(pos) = byteVal
        Next
        System.Array.Clear(retArray1, 0, retArray1.Length)
        idx = -1
        For pos = secondStart To secondEnd Step stepDir
            idx = idx + 1
            ' The second word starts wordSize bytes after the first: 2 bytes on for 16-bit words,
            ' 1 byte on otherwise.
            byteVal = ReadByteAt(descArray.byte_inizio.QByte + idx + wordSize + startpos, flagConv, ddata)
            If flagConv = False Then
                Return ret
            End If
            retArray1(pos) = byteVal
        Next


        ' Set only after both words were read in full, as in ExtractBitField.
        descArray.GiaLetto = True
        ret = True
        Return ret
    End Function

    ''' <summary>
    ''' Returns the byte at position in ddata. Past the upper bound, ddata is passed ByRef and grown
    ''' with ReDim Preserve to an upper bound of position, so the caller's buffer gets longer and
    ''' the new byte reads as 0. success is set True on both paths.
    ''' </summary>
    Function ReadByteAt(ByVal position As Long, ByRef success As Boolean, ByRef ddata() As Byte) As Byte
        success = False
        If position <= UBound(ddata) Then
            ReadByteAt = ddata(position)
            success = True
        Else
            ReDim Preserve ddata(position)
            ReadByteAt = ddata(position)
            success = True
        End If
    End Function

    ''' <summary>
    ''' Reads a device's version byte over CAN. When CAN is disabled, it makes no request and
    ''' returns False with DevProgr 0. Otherwise a result of 1 from SCO_ReadCAN_versioni counts as
    ''' success, and DevProgr takes ddata(1), the second byte.
    ''' </summary>
    Function ReadCanVersionByte(ByVal DevName As String, ByVal CANAddress As ULong, ByRef DevProgr As Byte) As Boolean
        Dim ddata() As Byte
        Dim t As Boolean
        If Not DeviceSession.AppContext.CanEnabled Then
            DevProgr = 0
            Return False
        End If
        ' ddata starts empty (upper bound -1), so reading ddata(1) afterwards needs the call to
        ' have left at least two bytes in it.
        ReDim ddata(-1)
        If DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_ReadCAN_versioni(DeviceSession.AppContext.CanEnabled,
                                                                DevName, CANAddress,
                                                                1, ddata, t) = 1 Then
            DevProgr = ddata(1)
            Return True
        Else
            DevProgr = 0
            Return False
        End If

    End Function

    Private Structure AsapValueEntry
        Dim Definition As Asap3ClassLibrary.Asap3Channel
        Dim IsValid As Boolean
        Dim Value As Single
        Dim Timestamp As Date
        Dim Flags As Short
        Dim Metadata As AsapDataSync.AccessMode
    End Structure

    Private Structure CalibrationSnapshot
        Dim CalibrationItem As Asap3ClassLibrary.Asap3CalibrationItem
        Dim IsDirty As Boolean
        Dim Labels(,) As String
        Dim UpdatedAt As Date
        Dim Code As Short
        Dim Mode As AsapDataSync.AccessMode
    End Structure

    ''' <summary>
    ''' Recomputes the edit range (MinEdit, MaxEdit) and the scale parameters ParaDes1-4 of row nRow
    ''' of object nObject. indice_correlato picks the source: 0 means nothing to do, -1 means the
    ''' row's dtbFormula, and any other value indexes a pair of objects whose tipo slots in
    ''' limitiCalcolati give an upper and a lower bound. Returns False when nothing was computed and
    ''' True otherwise.
    ''' </summary>
    Function UpdateRowLimits(ByVal nCalibration As Integer,
                        ByVal nObject As Integer,
                        ByVal nRow As Integer,
                        ByVal coll As Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent),
                        Optional ByRef changeParameters As Boolean = False) As Boolean
        Dim app As Short
        Dim MAXVAL As ULong
        Dim strFormula As String
        Dim strL As String
        Dim strR As String
        Dim doNew As Double
        Dim doOld As Double
        Dim flagFine As Boolean

        changeParameters = False
        flagFine = False
        Dim localObj As CalneZa.OggettoDescrittoreClass = Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject)
        ' A clone taken before any change, compared field by field at the end to set
        ' changeParameters.
        Dim localRow As CalneZa.RigaClass = CType(localObj.riga(nRow).Clone, CalneZa.RigaClass)
        app = localObj.riga(nRow).indice_correlato
        ' With no correlation the row is left alone and changeParameters stays False.
        If app = 0 Then
            Return flagFine
        End If
        If app = -1 Then
            strFormula = localObj.riga(nRow).dtbFormula
            Dim posDaAgg As Integer = 0
            Dim lenDaAgg As Integer = 0

            ' Each {name} is replaced with its value from coll. A name not in coll leaves the row
            ' unchanged and False is returned.
            Do While (InStr(strFormula, "{") > 0) And (InStr(strFormula, "}") > InStr(strFormula, "{"))
                Dim varname As String = ""
                ' The first braced name is extracted into varname. Replace then swaps every
                ' occurrence of that placeholder, so a name repeated in the formula needs only one
                ' lookup.
                CalneZa.StringModule.EstrapolaStringaFraDelimitatori(1, strFormula, "{", "}", varname, posDaAgg, lenDaAgg)
                ' coll is only checked once a placeholder is found, so a formula without braces
                ' still works when coll is Nothing.
                If coll Is Nothing Then
                    Return flagFine
                End If
                If coll.ContainsKey(varname) Then
                    strFormula = Replace(strFormula, "{" & varname & "}", coll(varname).Value)
                Else
                    Return flagFine
                End If
            Loop

            doNew = 0
            doOld = 0
            MAXVAL = CalneZa.MathModule.MAXINTERO(Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).BytesSingolaVar)
            ' #B is replaced by 0 and by MAXVAL, which gives the formula's values at both ends of
            ' the raw range.
            strL = Replace(strFormula, "#B", CStr(0).Trim)
            strR = Replace(strFormula, "#B", CStr(CDbl(MAXVAL)).Trim)
            Dim lista As New List(Of String)()
            Dim Eval As Object = EvaluatorTest.Eval(strL, lista)
            ' If Val throws, the message is printed and that end stays 0, so the method carries on
            ' instead of aborting.
            Try

                doNew = Val(Eval)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            lista = New List(Of String)()
            Eval = EvaluatorTest.Eval(strR, lista)
            Try

                doOld = Val(Eval)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            ' The swap makes the larger end the maximum, which covers decreasing formulas. With
            ' MAXVAL 255, 100-#B gives 100 at 0 and -155 at MAXVAL, so MaxEdit becomes 100 and
            ' MinEdit -155.
            If doOld < doNew Then
                CalneZa.MathModule.swap(doOld, doNew)
            End If
            localObj.riga(nRow).MaxEdit = doOld
            localObj.riga(nRow).MinEdit = doNew
            ' Scale over MAXVAL steps: for 1 byte, min 0 and max 510 give 2 per count, with the
            ' offset in ParaDes2.
            localObj.riga(nRow).ParaDes1 = (doOld - doNew) / MAXVAL
            localObj.riga(nRow).ParaDes2 = doNew
            localObj.riga(nRow).ParaDes3 = 0
            localObj.riga(nRow).ParaDes4 = 1

        Else
            ' Correlated path: hi is limitiCalcolati at the tipo of object app, and lo is the slot
            ' for object app+1, each holding what ConvertRawValue last stored there.
            ' Tipo_di_aggancio_al_limite 1 gives 0 to hi-lo, 2 gives a range centred on zero with
            ' half that span on each side, and any other value gives lo to hi.
            If localObj.riga(nRow).Tipo_di_aggancio_al_limite = 1 Then
                'PER CALCOLO DEI MIN E MAX DI FATTORE DI CALIBRAZIONE
                localObj.riga(nRow).MaxEdit = Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app).tipo) -
                    Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app + 1).tipo)
                localObj.riga(nRow).MinEdit = 0
            ElseIf localObj.riga(nRow).Tipo_di_aggancio_al_limite = 2 Then
                localObj.riga(nRow).MaxEdit = (Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app).tipo) -
                    Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app + 1).tipo)) / 2
                localObj.riga(nRow).MinEdit = -localObj.riga(nRow).MaxEdit
            Else
                localObj.riga(nRow).MaxEdit = Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app).tipo)
                localObj.riga(nRow).MinEdit = Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app + 1).tipo)
            End If

            ' ParaDes1 spreads hi-lo over 256 steps. Example with hi 1000 and lo 200: ParaDes1 is
            ' 3.125. With mode 2, MaxEdit is 400, MinEdit -400 and ParaDes2 is -3.125*128 = -400,
            ' so the offset equals MinEdit.
            localObj.riga(nRow).ParaDes1 = (Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app).tipo) -
                    Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app + 1).tipo)) / 256
            If localObj.riga(nRow).Tipo_di_aggancio_al_limite = 1 Then
                localObj.riga(nRow).ParaDes2 = 0
            ElseIf localObj.riga(nRow).Tipo_di_aggancio_al_limite = 2 Then
                localObj.riga(nRow).ParaDes2 = -(localObj.riga(nRow).ParaDes1 * 128)
            Else
                localObj.riga(nRow).ParaDes2 = Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(app + 1).tipo)
            End If
            localObj.riga(nRow).ParaDes3 = 0
            localObj.riga(nRow).ParaDes4 = 1
        End If
        ' Any of the six fields differing from the pre-change clone sets changeParameters; Or
        ' evaluates all six comparisons.
        changeParameters = localRow.ParaDes1 <> localObj.riga(nRow).ParaDes1 Or
                                   localRow.ParaDes2 <> localObj.riga(nRow).ParaDes2 Or
                                   localRow.ParaDes3 <> localObj.riga(nRow).ParaDes3 Or
                                   localRow.ParaDes4 <> localObj.riga(nRow).ParaDes4 Or
                                   localRow.MinEdit <> localObj.riga(nRow).MinEdit Or
                                   localRow.MaxEdit <> localObj.riga(nRow).MaxEdit
        localObj = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Decodes object nObject's two words from ddata with a formula chosen by its tipo, then stores
    ''' the result in limitiCalcolati at that tipo's index, where UpdateRowLimits reads it. Each
    ''' word is built as slot(1)*256+slot(0). Unlisted tipos and failed reads return False without
    ''' storing anything.
    ''' </summary>
    Function ConvertRawValue(ByVal nCalibration As Integer,
                        ByVal nObject As Integer,
                        ByVal devName As String,
                        ByVal CANAdd As ULong,
                        ByVal Intel As Boolean,
                        ByRef ddata() As Byte) As Boolean
        ' Four-byte buffers, of which ExtractWordBytes fills only slots 0 and 1.
        Dim retArray(3) As Byte
        Dim retArray1(3) As Byte
        Dim tempIntegerVal As Double
        Dim tempIntegerVal1 As Double
        Dim retValue As Double
        Dim flagConv As Boolean
        Dim t As ULong
        Dim x As Double
        Dim x1 As Double
        Dim y As Double

        flagConv = False
        Select Case Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).tipo
            Case 22
                If ExtractWordBytes(nCalibration,
                             Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
                             devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If

                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                x = tempIntegerVal
                x1 = tempIntegerVal1

                ' Both words zero short-circuits to a stored value of 0.
                If x = 0 And x1 = 0 Then retValue = 0 : Exit Select

                y = Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(4).ParaDes2
                ' A ParaDes2 of zero in row 4 is treated as 1.
                If y = 0 Then y = 1
                ' retValue = 15,000,000*x1/(x*2^ParaDes1)/y. Example with x 1000, x1 2, ParaDes1 0
                ' and y 1: 30000.
                retValue = (100 * 60 * 2500) * x1 / (x * 2 ^ Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(4).ParaDes1) / y

            Case 12
                If ExtractWordBytes(nCalibration,
                 Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
                 devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If

                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                x = tempIntegerVal
                x1 = tempIntegerVal1

                If x = 0 And x1 = 0 Then retValue = 0 : Exit Select

                y = Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(4).ParaDes2
                If y = 0 Then y = 1
                retValue = (100 * 60 * 2500) * x1 / (x * 2 ^ Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(4).ParaDes1) / y
                ' Case 12 adds 3,840,000,000/(x*2^ParaDes1)/y to the case 22 result. The literal
                ' 640000.0 makes the product a Double, since 100*60*640000 does not fit Integer.
                ' With the same example: 30000 + 3,840,000 = 3,870,000.
                retValue = (100 * 60 * 640000.0) / (x * 2 ^ Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(4).ParaDes1) / y + retValue

            Case 13
                If ExtractWordBytes(nCalibration,
                             Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
                             devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If
                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                x = tempIntegerVal
                x1 = tempIntegerVal1
                ' Example: x 1 and x1 2 give 258.
                retValue = x * 256 + x1

            Case 23
                If ExtractWordBytes(nCalibration,
                 Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
                 devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If
                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                x1 = tempIntegerVal1
                ' Only the second word sets the value here.
                retValue = x1

            Case 14 To 20
                If ExtractWordBytes(nCalibration,
                 Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
                 devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If
                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                ' riga(3).ParaDes3 sets the sign of the second word: 0 forces it negative, 1
                ' forces it positive, and 2 passes it with limit 65535 to
                ' CONV_COMP2_Limite_con_segno. Other values leave it as read.
                Select Case Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(3).ParaDes3
                    Case 0 ' SEgno Mantiene il segno neo negativ
                        tempIntegerVal1 = -Math.Abs(tempIntegerVal1)
                    Case 1 ' senza segno Toglie il segno
                        tempIntegerVal1 = Math.Abs(tempIntegerVal1)
                    Case 2 ' Normale converte COMP2 con segno)
                        t = 65535
                        CalneZa.MathModule.CONV_COMP2_Limite_con_segno(tempIntegerVal1, t)
                End Select

                ' Example: first word 100, second 5, ParaDes3 0 and ParaDes4 1 give (100-5)/10 =
                ' 9.5.
                retValue = (tempIntegerVal + tempIntegerVal1) / (10 ^ Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(3).ParaDes4)
            Case 24 To 30
                If ExtractWordBytes(nCalibration,
 Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject),
                             retArray, retArray1,
 devName, CANAdd, 0, Intel, ddata) = False Then
                    Return flagConv
                End If
                tempIntegerVal = retArray(1) * 256 + retArray(0)
                tempIntegerVal1 = retArray1(1) * 256 + retArray1(0)
                Select Case Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(3).ParaDes3
                    Case 0 ' SEgno Mantiene il segno neo negativ
                        tempIntegerVal1 = -Math.Abs(tempIntegerVal1)
                    Case 1 ' senza segno Toglie il segno
                        tempIntegerVal1 = Math.Abs(tempIntegerVal1)
                    Case 2 ' Normale converte COMP2 con segno)
                        t = 65535
                        CalneZa.MathModule.CONV_COMP2_Limite_con_segno(tempIntegerVal1, t)
                End Select
                ' Only the signed second word is scaled; for example 1234 with ParaDes4 2 gives
                ' 12.34.
                retValue = tempIntegerVal1 / (10 ^ Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).riga(3).ParaDes4)
            Case Else
                Return flagConv
        End Select
        ' The slot is keyed by tipo, not by object, so objects sharing a tipo overwrite the same
        ' slot.
        Device.Calibration(nCalibration).limitiCalcolati(Device.Calibration(nCalibration).OGGETTI_ARRAY(nObject).tipo) = retValue
        flagConv = True
        Return flagConv
    End Function


End Module

End Namespace
