' Helpers for comparing one device's calibration against another loaded calibration, held in
' CalibrationGlobals.Calibrations and linked by finestra_confronto (the compare window index) or
' by ReferenceCalibrationIndex. CopyObjectBytes fills two byte buffers for one calibration object,
' either by raw copy or by decoding each source value with the source scaling and re-encoding it
' with the destination scaling. CompareWithReference temporarily points the compare settings at
' the reference calibration and brackets CompareCalibrations with two calls to
' SyncCalibrationArrays, so the table, group and object arrays of both sides have equal lengths
' while they are compared. FindNodeByPath and FindNodeRecursive locate a tree node by its
' ';'-separated path. UnloadReferenceCalibration removes the reference link.
Imports AppState
Imports App.Calibration
Imports Calibration.Utilities
Imports CalibrationEditor2
Imports MainMenuUi

Namespace Calibration.Comparison
Partial Friend Module ComparisonHelpers

  ''' <summary>
  ''' Writes lunghezza_in_bytes.QByte bytes into both buffers starting at base_address_write_dest.
  ''' It returns True only on the raw-copy path; on the conversion path the result is never
  ''' assigned, so the VB default False is returned.
  ''' </summary>
  Public Function CopyObjectBytes(ByVal device_index_from As Integer, ByVal device_index_to As Integer, ByVal objdesc_from As CalneZa.OggettoDescrittoreClass, ByVal objdesc_to As CalneZa.OggettoDescrittoreClass, ByVal grupppo_index_from As Integer, ByVal grupppo_index_to As Integer, ByRef SourceArrayFonte As Byte(), ByRef SourceArrayDestinazione As Byte(), ByVal base_address_write_dest As Integer) As Boolean
    Dim i As Integer
    Dim minadressFonte_X, maxadressFonte_X, minadressFonte_Z, maxadressFonte_Z, minadressFonte_Y, maxadressFonte_Y, minadressFonteinversa As Integer, maxadressFonteinversa As Integer
    Dim ii, lung_byte_obj As Integer
    Dim riga_index As Integer

    Dim SiCopia As Boolean
    SiCopia = True
    ' Member compare modes 1, 3 and 5 always take the raw-copy path, whatever the object type.
    ' CompareWithReference sets mode 1 while it compares.
    If CalibrationGlobals.Calibrations(device_index_from).memberCompareMode = 1 Or CalibrationGlobals.Calibrations(device_index_from).memberCompareMode = 3 Or CalibrationGlobals.Calibrations(device_index_from).memberCompareMode = 5 Then
      SiCopia = True
    Else
      Select Case objdesc_from.tipo
        ' These object types are copied raw. Every other type is copied raw only when the Scaling
        ' of all four rows matches between the source and destination descriptors.
        Case 6, 10, 12 To 20, 22 To 30, 50 To 52
          SiCopia = True

        Case Else
          For ii = 1 To 4
            If objdesc_from.riga(ii).Scaling.IsEqual(objdesc_to.riga(ii).Scaling) = False Then
              SiCopia = False
              Exit For
            End If
          Next
      End Select

    End If


    ' On the raw path the bytes come from the same offset (objdesc_from.byte_inizio) in both
    ' tables. SourceArrayFonte receives the destination device's bytes and SourceArrayDestinazione
    ' receives the source device's bytes.
    If SiCopia Then
      lung_byte_obj = objdesc_from.lunghezza_in_bytes.QByte
      For i = 0 To lung_byte_obj - 1
        SourceArrayFonte((base_address_write_dest) + i) = CalibrationGlobals.Calibrations(device_index_to).Tabella_array_0based(objdesc_from.byte_inizio.QByte + i)
        SourceArrayDestinazione((base_address_write_dest) + i) = CalibrationGlobals.Calibrations(device_index_from).Tabella_array_0based(objdesc_from.byte_inizio.QByte + i)
      Next
      CopyObjectBytes = True
    Else
      ' Both buffers are first seeded with the destination device's own bytes at
      ' objdesc_to.byte_inizio. SourceArrayDestinazione is then overwritten value by value, and
      ' for bit objects only the object's own bits are changed.
      lung_byte_obj = objdesc_from.lunghezza_in_bytes.QByte
      For i = 0 To lung_byte_obj - 1
        SourceArrayFonte((base_address_write_dest) + i) = CalibrationGlobals.Calibrations(device_index_to).Tabella_array_0based(objdesc_to.byte_inizio.QByte + i)
        SourceArrayDestinazione((base_address_write_dest) + i) = CalibrationGlobals.Calibrations(device_index_to).Tabella_array_0based(objdesc_to.byte_inizio.QByte + i)
      Next


      Dim my_value As Double
      Dim MYVALUE2 As Double

      Dim source_value_X As UInt32

      Dim ARRAYstring() As Byte
      Dim my_last_byte As Integer

      ' Gets the X, Y, Z and inverse byte ranges of the source object. These ranges select which
      ' row (1 to 4) supplies the Scaling and Format for each value.
      Call CalibrationGlobals.Calibrations(device_index_from).AreeDiMemoriaPerXYZ(CalibrationGlobals.Calibrations(device_index_from).OGGETTI_ARRAY(grupppo_index_from), minadressFonte_X, maxadressFonte_X, minadressFonte_Z, maxadressFonte_Z, minadressFonte_Y, maxadressFonte_Y, minadressFonteinversa, maxadressFonteinversa)
      ReDim ARRAYstring(3)
      my_last_byte = lung_byte_obj - 1
      ' A bit object (tipo 9) is processed as a single value at offset 0. Other objects are walked
      ' in steps of BytesSingolaVar; for example, 6 bytes with 2-byte variables visits offsets 0,
      ' 2 and 4.
      If CalibrationGlobals.Calibrations(device_index_from).OGGETTI_ARRAY(grupppo_index_from).tipo = 9 Then ' bit
        ii = 1
        my_last_byte = 0
      Else
        ii = CalibrationGlobals.Calibrations(device_index_from).OGGETTI_ARRAY(grupppo_index_from).BytesSingolaVar
      End If
      For iindex As Integer = 0 To my_last_byte Step ii

        ' A range counts only when max minus min is greater than 0, and X, Y, Z and inverse are
        ' tested in that order. If no range contains iindex, riga_index keeps its value from the
        ' previous element, which is 0 on the first.
        If ((maxadressFonte_X - minadressFonte_X) > 0 And (iindex >= minadressFonte_X And iindex <= maxadressFonte_X)) Then
          riga_index = 1
        ElseIf ((maxadressFonte_Y - minadressFonte_Y) > 0 And (iindex >= minadressFonte_Y And iindex <= maxadressFonte_Y)) Then
          riga_index = 2
        ElseIf ((maxadressFonte_Z - minadressFonte_Z) > 0 And (iindex >= minadressFonte_Z And iindex <= maxadressFonte_Z)) Then
          riga_index = 3
        ElseIf ((maxadressFonteinversa - minadressFonteinversa) > 0 And (iindex >= minadressFonteinversa And iindex <= maxadressFonteinversa)) Then
          riga_index = 4


        End If


        Dim value_formato_stringa_from As String = ""
        Dim value_formato_stringa_to As String = ""


        Dim O_temp As CalneZa.OggettoDescrittoreClass = CalibrationGlobals.Calibrations(device_index_from).OGGETTI_ARRAY(grupppo_index_from)
        value_formato_stringa_from = O_temp.riga(riga_index).Format
        ' LeggiArray reads up to 4 bytes into ARRAYstring. If it returns False, my_value keeps the
        ' value decoded for the previous element.
        If CalibrationGridHelper.LeggiArray(device_index_from, CalibrationGlobals.Calibrations(device_index_from).OGGETTI_ARRAY(grupppo_index_from), ARRAYstring, (O_temp.byte_inizio.QByte + iindex)) Then
          If O_temp.tipo = 9 Then
            source_value_X = ARRAYstring(0)
            my_value = O_temp.riga(riga_index).Scaling.bintoing_edit_bit(source_value_X, O_temp.lunghezza_in_bytes.QBit, O_temp.Signed)
          Else
            source_value_X = CalneZa.MathModule.CalcolavaloreDaArray(ARRAYstring)
            my_value = O_temp.riga(riga_index).Scaling.Bintoing_X(source_value_X, O_temp.BytesSingolaVar, O_temp.Signed)
          End If
        End If

        O_temp = Nothing

        Dim O As CalneZa.OggettoDescrittoreClass = CalibrationGlobals.Calibrations(device_index_to).OGGETTI_ARRAY(grupppo_index_to)

        value_formato_stringa_to = O.riga(riga_index).Format

        ' For a bit object the engineering value is re-encoded and merged into the existing low
        ' byte, and into a high byte when the field crosses a byte boundary. Bits outside the
        ' field are preserved.
        If O.tipo = 9 Then
          MYVALUE2 = my_value
          Dim valore_destination As Byte
          valore_destination = O.riga(riga_index).Scaling.ingtobin_edit_bit(MYVALUE2, O.lunghezza_in_bytes.QBit, O.Signed)
          Dim lowbyte As Byte = SourceArrayDestinazione((base_address_write_dest) + iindex + 0)
          Dim highbyte As Byte
          ' The field spans two bytes when its start bit plus its bit length exceeds 8. For
          ' example, start 6 with length 3 covers bits 6 and 7 of the low byte and one bit of the
          ' high byte.
          If (O.byte_inizio.QBit + O.lunghezza_in_bytes.QBit) > 8 Then
            highbyte = SourceArrayDestinazione((base_address_write_dest) + iindex + 1)
          End If
          Dim LeastTemp, MostTemp As Byte

          ' When LSBMSB is True, bit n of the field goes to position n (or n-8 in the high byte).
          ' In the example above, bit 8 lands at high-byte position 0. Each bit is fetched from
          ' valore_destination by calling valore_dei_bit with start and end both equal to n minus
          ' the start bit.
          If CalibrationGlobals.Calibrations(device_index_to).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(device_index_to).BasicCalibrationInfo.Devicename).LSBMSB = True Then
            Dim initial_byte As Byte = O.byte_inizio.QBit
            Dim final_byte As Byte = O.byte_inizio.QBit + O.lunghezza_in_bytes.QBit - 1
            For ii_of_bit As Byte = initial_byte To final_byte
              If ii_of_bit < 8 Then
                LeastTemp = CalneZa.MathModule.valore_dei_bit(valore_destination, ii_of_bit - O.byte_inizio.QBit, ii_of_bit - O.byte_inizio.QBit, False)
                Call CalibrationUtilities.SetBitByFlag(lowbyte, LeastTemp, ii_of_bit)
              Else
                LeastTemp = CalneZa.MathModule.valore_dei_bit(valore_destination, ii_of_bit - O.byte_inizio.QBit, ii_of_bit - O.byte_inizio.QBit, False)
                MostTemp = ii_of_bit - 8
                Call CalibrationUtilities.SetBitByFlag(highbyte, LeastTemp, MostTemp)
              End If
            Next

          Else

            Dim initial_byte As Byte = O.byte_inizio.QBit
            Dim final_byte As Byte = O.byte_inizio.QBit + O.lunghezza_in_bytes.QBit - 1
            ' When LSBMSB is False, positions are mirrored inside each byte as 7-n (or 7-(n-8)),
            ' so the same bit 8 lands at high-byte position 7.
            For ii_of_bit As Byte = initial_byte To final_byte
              If ii_of_bit < 8 Then
                MostTemp = CalneZa.MathModule.valore_dei_bit(valore_destination, ii_of_bit - O.byte_inizio.QBit, ii_of_bit - O.byte_inizio.QBit, False)

                LeastTemp = (7 - ii_of_bit)
                Call CalibrationUtilities.SetBitByFlag(lowbyte, MostTemp, LeastTemp)
              Else
                LeastTemp = CalneZa.MathModule.valore_dei_bit(valore_destination, ii_of_bit - O.byte_inizio.QBit, ii_of_bit - O.byte_inizio.QBit, False)
                MostTemp = (7 - (ii_of_bit - 8))
                Call CalibrationUtilities.SetBitByFlag(highbyte, LeastTemp, MostTemp)
              End If
            Next

          End If

          If (O.byte_inizio.QBit + O.lunghezza_in_bytes.QBit) > 8 Then
            SourceArrayDestinazione((base_address_write_dest) + iindex + 0) = lowbyte
            SourceArrayDestinazione((base_address_write_dest) + iindex + 1) = highbyte
          Else
            SourceArrayDestinazione((base_address_write_dest) + iindex + 0) = lowbyte
          End If

        Else
          MYVALUE2 = my_value

          Dim SourceArray(10) As Byte
          Dim ulifinal As UInt32
          Dim ZeroFound As Boolean = False
          ' Converts the engineering value back to a raw integer using the destination row's
          ' scaling and the destination variable width.
          ulifinal = CUInt(O.riga(riga_index).Scaling.Ingtobin_X(MYVALUE2, O.BytesSingolaVar, O.Signed, ZeroFound))
          ' BitConverter returns 4 bytes in machine order, which is least significant first on
          ' little-endian platforms.
          SourceArray = BitConverter.GetBytes(ulifinal)
          ' Truncating to BytesSingolaVar keeps the low-order bytes. For example, 0x1234 with
          ' width 2 becomes {34,12}, which is reversed to {12,34} below when the destination
          ' device is not LSBMSB.
          ReDim Preserve SourceArray(O.BytesSingolaVar - 1)
          If Not (CalibrationGlobals.Calibrations(device_index_to).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(device_index_to).BasicCalibrationInfo.Devicename).LSBMSB) Then

            Array.Reverse(SourceArray)

          End If
          For ii_of_byte As Integer = 0 To O.BytesSingolaVar - 1
            SourceArrayDestinazione((base_address_write_dest) + iindex + ii_of_byte) = SourceArray(ii_of_byte)
          Next

        End If


        O = Nothing

      Next

    End If

  End Function



  ''' <summary>
  ''' The first element of the split path is skipped. The search starts at level 1 beneath Nodes(0)
  ''' of the device's tree, so the root text itself is never compared.
  ''' </summary>
  Public Function FindNodeByPath(ByVal newnode As DevComponents.AdvTree.Node, ByVal m_device_index As Integer) As DevComponents.AdvTree.Node
    Dim child As DevComponents.AdvTree.Node

    Dim ris As String
    ris = newnode.FullPath
    Dim parts() As [String]
    parts = ris.Split(New Char() {";"c})
    child = FindNodeRecursive(CalibrationGlobals.Displays(m_device_index).ElencoGruppiEOggettiTreeDEV.Nodes(0), parts, 1)

    Return child
  End Function

  ''' <summary>
  ''' Matches parts(level) against the children of nodereferenza and descends one level per call.
  ''' Only the first child with matching text is followed. If that branch fails, Nothing is returned
  ''' and later siblings with the same text are not tried.
  ''' </summary>
  Public Function FindNodeRecursive(ByVal nodereferenza As DevComponents.AdvTree.Node, ByVal parts() As String, ByVal level As Integer) As DevComponents.AdvTree.Node
    Dim newnode As DevComponents.AdvTree.Node
    For Each childNode As DevComponents.AdvTree.Node In nodereferenza.Nodes

      If childNode.Text = parts(level) Then
        ' Reaching the last path element with a matching text ends the search with that node.
        If level = UBound(parts) Then
          Return childNode
        Else
          newnode = FindNodeRecursive(childNode, parts, level + 1)
          Return newnode
        End If
      End If

    Next

    Return Nothing
  End Function


  ''' <summary>
  ''' Does nothing unless a reference calibration is loaded.
  ''' </summary>
  Public Sub UnloadReferenceCalibration(ByVal Device_instance_index As Integer)
    If CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationLoaded Then
      Dim find_form_hidden As Boolean
      ' The form is hidden before ReferenceCalibrationIndex is cleared, because the index
      ' identifies which form to hide.
      Call CalibrationFormHelper.HideCalibrationForm(CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationIndex, find_form_hidden, False)

      CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationIndex = -1
      CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationLoaded = False
      ' Once the link is cleared, the selected node is reloaded and the menus and reference label
      ' are refreshed, so they no longer show the reference.
      Call ReloadSelectedNode(Device_instance_index)

      RefreshMenus(False)
      MainMenuManager.UpdateReferenceLabel(Device_instance_index)
    End If
  End Sub

#Region " 🧕 HELPERS for RTP sector"
  ''' <summary>
  ''' Negative object indexes are ignored. The _isRecalculating flag makes any nested call during
  ''' the comparison return at once.
  ''' </summary>
  Public Sub CompareWithReference(ByVal Device_instance_index As Integer, ByVal m_object_index As Integer, ByVal force_mask As Boolean)
    Dim find_avoid_compare_test As Integer
    Dim find_CompareMode_Class As Integer
    Dim find_CompareMode_ING_Possibile As Boolean
    Dim find_CompareMode_NAME_Possibile As Boolean
    Dim find_memberCompareMode As Integer

    If m_object_index < 0 Then Exit Sub
    If _isRecalculating Then Exit Sub

    _isRecalculating = True
    ' Without a reference, the comparison runs against whatever finestra_confronto already holds.
    If CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationLoaded = False Then
      ' nessuna finestra caricata trovata, lo faccio ora:
      CompareCalibrations(Device_instance_index, m_object_index, force_mask)
    Else
      ' Saves the five compare settings so they can be restored after the reference comparison.
      find_avoid_compare_test = CalibrationGlobals.Calibrations(Device_instance_index).finestra_confronto
      find_CompareMode_Class = CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_Class
      find_CompareMode_ING_Possibile = CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_ING_Possibile
      find_CompareMode_NAME_Possibile = CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_NAME_Possibile
      find_memberCompareMode = CalibrationGlobals.Calibrations(Device_instance_index).memberCompareMode

      ' Points the comparison at the reference calibration. Member mode 1 makes CopyObjectBytes
      ' copy raw bytes.
      CalibrationGlobals.Calibrations(Device_instance_index).finestra_confronto = CalibrationGlobals.Calibrations(Device_instance_index).ReferenceCalibrationIndex
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_Class = 1
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_ING_Possibile = False
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_NAME_Possibile = False
      CalibrationGlobals.Calibrations(Device_instance_index).memberCompareMode = 1

      ' Both sides are resized to common lengths before comparing. The second sync, after the
      ' restore, does the same for the original compare window.
      Call SyncCalibrationArrays(Device_instance_index)
      CompareCalibrations(Device_instance_index, m_object_index, force_mask)
      CalibrationGlobals.Calibrations(Device_instance_index).finestra_confronto = find_avoid_compare_test
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_Class = find_CompareMode_Class
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_ING_Possibile = find_CompareMode_ING_Possibile
      CalibrationGlobals.Calibrations(Device_instance_index).CompareMode_NAME_Possibile = find_CompareMode_NAME_Possibile
      CalibrationGlobals.Calibrations(Device_instance_index).memberCompareMode = find_memberCompareMode
      Call SyncCalibrationArrays(Device_instance_index)

    End If
    _isRecalculating = False
  End Sub

  ''' <summary>
  ''' Acts only when a compare window is set (finestra_confronto above -1).
  ''' </summary>
  Public Sub CompareCalibrations(ByVal Device_instance_index As Integer, ByVal m_object_index As Integer, ByVal force_mask As Boolean)
    Dim temp_finestra As Integer
    Dim temp_index As Integer
    Dim temp_oggetto_già_in_uso As Boolean
    Dim temp_index2 As Integer

    temp_finestra = CalibrationGlobals.Calibrations(Device_instance_index).finestra_confronto
    If temp_finestra > -1 Then
      ' TROVA_finestra_in_uso returns the matching object index in temp_index. A value of -1 means
      ' the object has no counterpart, and then the compare window's selection is not changed.
      temp_oggetto_già_in_uso = TROVA_finestra_in_uso(Device_instance_index, True, m_object_index, temp_index)
      If temp_index > -1 Then ' finestra_in_uso
        Call TROVA_finestra_in_uso(temp_finestra, True, temp_index, temp_index2)
        Call CalibrationGridHelper.SelectPlacedNodes(temp_finestra, temp_index, force_mask)
      End If

      ' e vice-versa
      If HasComparison(Device_instance_index) Then

        ' The current device's own placed nodes are selected only when HasComparison holds.
        Call CalibrationGridHelper.SelectPlacedNodes(Device_instance_index, m_object_index, force_mask)


      End If
      ' Both views are refreshed, including when no counterpart was found.
      Call RefreshCompareView(temp_finestra, False, True)
      Call RefreshCompareView(Device_instance_index, False, True)
    End If

  End Sub

#Region " 🏖️ HELPERS Read One currentcalibration"

  ''' <summary>
  ''' Grows the table, group and object arrays of the device and of its compare window to the larger
  ''' of each pair, so indexes valid on one side are valid on the other.
  ''' </summary>
  Public Sub SyncCalibrationArrays(ByVal device_index As Integer)

    Dim finestra_in_uso As Integer = CalibrationGlobals.Calibrations(device_index).finestra_confronto

    ' Stops when there is no compare window or either calibration entry is Nothing.
    If device_index = -1 Or (finestra_in_uso = -1) Then
      Exit Sub
    End If
    If (CalibrationGlobals.Calibrations(device_index) Is Nothing) Or (CalibrationGlobals.Calibrations(finestra_in_uso) Is Nothing) Then
      Exit Sub
    End If

    ' ridimensiono con nuovo Lenght:

    Array.Resize(CalibrationGlobals.Calibrations(device_index).Tabella_array_0based, Math.Max(CalibrationGlobals.Calibrations(device_index).Tabella_array_0based.Length, CalibrationGlobals.Calibrations(finestra_in_uso).Tabella_array_0based.Length))
    ' After the first resize the maximum is unchanged, so both arrays end with equal length. For
    ' example, lengths 100 and 120 both become 120, and the added table bytes are zero.
    Array.Resize(CalibrationGlobals.Calibrations(finestra_in_uso).Tabella_array_0based, Math.Max(CalibrationGlobals.Calibrations(device_index).Tabella_array_0based.Length, CalibrationGlobals.Calibrations(finestra_in_uso).Tabella_array_0based.Length))

    Array.Resize(CalibrationGlobals.Calibrations(device_index).GRUPPI_ARRAY, Math.Max(CalibrationGlobals.Calibrations(device_index).GRUPPI_ARRAY.Length, CalibrationGlobals.Calibrations(finestra_in_uso).GRUPPI_ARRAY.Length))
    Array.Resize(CalibrationGlobals.Calibrations(finestra_in_uso).GRUPPI_ARRAY, Math.Max(CalibrationGlobals.Calibrations(device_index).GRUPPI_ARRAY.Length, CalibrationGlobals.Calibrations(finestra_in_uso).GRUPPI_ARRAY.Length))
    ' Array.Resize leaves the new group and object slots empty. These initialisers run after each
    ' resize so that the new slots get filled.
    CalibrationGlobals.Calibrations(device_index).InizializzaNomiGruppiSeNonInizializzati()
    CalibrationGlobals.Calibrations(finestra_in_uso).InizializzaNomiGruppiSeNonInizializzati()


    Array.Resize(CalibrationGlobals.Calibrations(device_index).OGGETTI_ARRAY, Math.Max(CalibrationGlobals.Calibrations(device_index).OGGETTI_ARRAY.Length, CalibrationGlobals.Calibrations(finestra_in_uso).OGGETTI_ARRAY.Length))
    Array.Resize(CalibrationGlobals.Calibrations(finestra_in_uso).OGGETTI_ARRAY, Math.Max(CalibrationGlobals.Calibrations(device_index).OGGETTI_ARRAY.Length, CalibrationGlobals.Calibrations(finestra_in_uso).OGGETTI_ARRAY.Length))
    CalibrationGlobals.Calibrations(device_index).InizializzaOggettiSeNonInizializzati()
    CalibrationGlobals.Calibrations(finestra_in_uso).InizializzaOggettiSeNonInizializzati()

  End Sub

#End Region
#End Region
End Module
End Namespace
