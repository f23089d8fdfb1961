' Builds the calibration descriptors for one device from the dataset's limit, value, shared-axis,
' curve, map and cuboid tables, and returns them laid out end to end in byte order with spare
' entries filling the gaps. Each pass selects rows with SelectionFilter and writes one descriptor
' into the next slot of a preallocated array, advancing the shared cursor ncont. A row that fails
' a check is cloned into OggettiErrati and its slot is reused by the next row. After loading, the
' array is trimmed and ordered. Shared-axis references are then resolved by FactoryName,
' overlapping entries are dropped, and byte and bit spare entries are inserted. References are
' matched again against the final gapless array.
#Region " Imports "

Imports System
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports System.Windows.Forms.PictureBox

#End Region

Partial Public Module ECTCalibrationMethods

  ''' <summary>
  ''' Both arrays are returned through ByRef. OggettiSenzaBuchi is 1-based, and slot 0 is never
  ''' filled. OggettiErrati is 0-based and holds clones of every descriptor rejected during loading
  ''' or dropped for overlapping. The same four filter arguments go to SelectionFilter for every
  ''' table, both when counting and when loading, so the two passes select the same rows. progresso
  ''' may be Nothing; every progress update is guarded.
  ''' </summary>
  Public Sub RicavaOggettiSenzaBuchi(ByVal DeviceDataSet As DataSet, _
                                     ByRef OggettiSenzaBuchi() As OggettoDescrittoreClass, _
                                     ByRef OggettiErrati() As OggettoDescrittoreClass, _
                                     ByVal CalibrationTypeID As String, _
                                     ByVal progresso As ToolStripProgressBar, _
                                     ByVal OnlyOpen As Boolean, _
                                     ByVal OnlyWithAsapName As Boolean, _
                                     ByVal commonExtraFilter As String, _
                                     Optional ByVal SenzaChecksum As Boolean = False)
    Dim i, j, k As Integer
    ' Shared write cursor across all loading passes: it is incremented before a row is filled and
    ' decremented when that row is rejected. At any moment it is the index of the last accepted
    ' descriptor.
    Dim ncont As Integer = 0
    ' Starts at -1 so that the first rejection, after its increment, lands at index 0 of the
    ' 0-based OggettiErrati.
    Dim contErrati As Integer = -1
    Dim NumeroOggetti As Integer
    Dim Oggetti() As OggettoDescrittoreClass
    Dim Irows() As System.Data.DataRow
    Dim jrows() As System.Data.DataRow
    Dim krows() As System.Data.DataRow
    Dim jrow As System.Data.DataRow
    Dim irow As System.Data.DataRow
    Dim LSBMSB As Boolean
    ' Running end position of the layout built so far, kept as whole bytes plus a 0–7 bit
    ' remainder, starting at byte 0 bit 0.
    Dim byte_attuale As ByteBitClass
    ' Gap between the next descriptor's start and byte_attuale, in bytes, with bits expressed as
    ' eighths of a byte.
    Dim start_offset As Double

    LSBMSB = DeviceDataSet.Tables("Microchip").Rows(0).Item("MC_LSBMSB")

    ' An empty array (upper bound -1), so a caller sees zero rejected descriptors when nothing
    ' fails; every rejection grows it by one with ReDim Preserve.
    ReDim OggettiErrati(-1)

    ' definisco il numero massimo di oggetti
    NumeroOggetti = DeviceDataSet.Tables("CalibrationLimits").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationLimits"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length + _
                    DeviceDataSet.Tables("CalibrationValues").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationValues"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length + _
                    DeviceDataSet.Tables("CalibrationCurves").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationCurves"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length + _
                    DeviceDataSet.Tables("CalibrationMaps").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationMaps"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length + _
                    DeviceDataSet.Tables("CalibrationCuboids").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationCuboids"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length

    ' The shared-axis table is optional in the dataset, so it is counted, and later loaded, only
    ' when present. NumeroOggetti is therefore the total number of selected rows over all tables:
    ' an upper bound on accepted descriptors.
    If (DeviceDataSet.Tables.Contains("CalibrationSharedAxes")) Then
      NumeroOggetti = NumeroOggetti + _
                      DeviceDataSet.Tables("CalibrationSharedAxes").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationSharedAxes"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length
    End If

    ' Loading uses the first NumeroOggetti steps and the gap-filling loop uses the second
    ' NumeroOggetti, hence twice the count.
    If Not (progresso Is Nothing) Then
      progresso.Minimum = 0
      progresso.Maximum = NumeroOggetti * 2
      progresso.Visible = True
    End If

    ' Slots 1 to NumeroOggetti are used; slot 0 is never created. Rows skipped or rejected leave
    ' unused slots at the top, which are trimmed once all passes finish.
    ReDim Oggetti(0 To NumeroOggetti)

    ' Every slot is created here. The loaders then write into these existing objects; only a
    ' rejected curve's slot is made new again, before the next curve reuses it.
    For i = 1 To UBound(Oggetti)
      ' Every descriptor is made before any pass runs, so each pass can write fields straight into
      ' Oggetti(ncont) without creating it first.
      Oggetti(i) = New OggettoDescrittoreClass
    Next i

    '=========================================================================================================================
    'PASSO 1 - caricamento rawdata (lettura diretta da tabella offset a byte)
    '=========================================================================================================================
    Irows = DeviceDataSet.Tables("CalibrationLimits").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationLimits"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

    ' Limit rows are never rejected here, so each selected row always yields one descriptor.
    For Each irow In Irows

      ncont = ncont + 1

      If Not (progresso Is Nothing) Then
        progresso.Value = ncont
      End If

      ' GroupID may hold several group names separated by semicolons. They are upper-cased before
      ' splitting, so "a;B" gives {"A","B"}, and a null column is read through StringaNonNull.
      Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(irow, "GroupID").ToUpper, ";")

      Oggetti(ncont).FactoryName = irow.Item("FactoryName")
      Oggetti(ncont).Unita = irow.Item("Unit")

      If (irow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = irow.Item("Exportable")
      End If

      If (irow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = irow.Item("Notes")
      End If

      Oggetti(ncont).tipo = irow.Item("Type")

      ' One description per language slot, from columns DescL0, DescL1 and so on. Slot j reads
      ' column index j-1. If that column is missing or blank for j > 1, slot j copies slot 1, so
      ' languages without text fall back to the first language. Example: DescL0 = "Pressure" and
      ' DescL1 = "" gives slot 2 = "Pressure".
      For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
        ' Str returns positive numbers with a leading space (Str(1) is " 1"), so Trim is needed to
        ' build "DescL1" rather than "DescL 1".
        Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(j - 1))

        If (irow.Table.Columns.Contains(NomeDesc)) Then

          Oggetti(ncont).DescrizioneOggetto(j) = irow.Item(NomeDesc)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If

        Else
          If (j > 1) Then
            Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
          End If
        End If


      Next j

      ' The same fallback as for descriptions, applied to the display identifiers read from the
      ' VarNameL columns.
      For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
        Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(j - 1))

        If (irow.Table.Columns.Contains(NomeVar)) Then

          Oggetti(ncont).DisplayIdentifierOggetto(j) = irow.Item(NomeVar)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If


        Else
          If (j > 1) Then
            Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
          End If
        End If

      Next j

      ' Address is stored as text and converted with ValEsa. It is optional, like the
      ' ASAP3UsesELFAddress flag below, so older tables without these columns still load.
      If (irow.Table.Columns.Contains("Address")) Then
        Oggetti(ncont).Address = StringModule.ValEsa(irow.Item("Address"))
      End If

      If (irow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
        Oggetti(ncont).ASAP3UsesELFAddress = irow.Item("ASAP3UsesELFAddress")
      End If

      ' Limit rows have no bit columns. The start is always byte-aligned and the length is whole
      ' bytes, so bit parts are forced to 0.
      Oggetti(ncont).byte_inizio.QByte = irow.Item("OffsetByte")
      Oggetti(ncont).byte_inizio.QBit = 0

      Oggetti(ncont).lunghezza_in_bytes.QByte = irow.Item("NByte")
      Oggetti(ncont).lunghezza_in_bytes.QBit = 0

      Oggetti(ncont).BytesSingolaVar = irow.Item("NByte")

      ' All four rows of the descriptor are marked Assoluto, and every unused row gets "-" as its
      ' name. This setup is repeated for each table type.
      Oggetti(ncont).riga(1).Assoluto = True
      Oggetti(ncont).riga(2).Assoluto = True
      Oggetti(ncont).riga(3).Assoluto = True
      Oggetti(ncont).riga(4).Assoluto = True

      Oggetti(ncont).riga(1).VarName = "-"
      ' Only row 2 carries the limit's name here. Rows 1, 3 and 4 hold parameters set in the
      ' Select below.
      Oggetti(ncont).riga(2).VarName = irow.Item("FactoryName")
      Oggetti(ncont).riga(3).VarName = "-"
      Oggetti(ncont).riga(4).VarName = "-"

      Oggetti(ncont).riga(2).Format = irow.Item("Format")

      ' The type decides which extra columns are read. Types 12 and 22 need MinEdit/MaxEdit plus
      ' ZN1/ZN2. Types 13 and 23 need only MinEdit/MaxEdit. Any other type needs MinEdit/MaxEdit
      ' plus XD1/XD2, so those columns must exist for such rows.
      Select Case CInt(irow.Item("Type"))

        Case 12, 22

          Oggetti(ncont).riga(3).ParaDes1 = irow.Item("MinEdit")
          Oggetti(ncont).riga(3).ParaDes2 = irow.Item("MaxEdit")

          Oggetti(ncont).riga(4).ParaDes1 = irow.Item("ZN1")
          Oggetti(ncont).riga(4).ParaDes2 = irow.Item("ZN2")

        Case 13, 23

          'array monodimensionali su asse unico
          If CInt(irow.Item("NByte")) = 1 Then
            ' For a one-byte entry of type 13 or 23, row 1's ParaDes2 is set to 1; wider entries
            ' leave it as the descriptor already had it.
            Oggetti(ncont).riga(1).ParaDes2 = 1
          End If

          Oggetti(ncont).riga(3).ParaDes1 = irow.Item("MinEdit")
          Oggetti(ncont).riga(3).ParaDes2 = irow.Item("MaxEdit")

        Case Else

          Oggetti(ncont).riga(3).ParaDes1 = irow.Item("MinEdit")
          Oggetti(ncont).riga(3).ParaDes2 = irow.Item("MaxEdit")

          ' Row 3 receives both the edit range and the XD pair, so a limit of any unlisted type
          ' carries four parameters.
          Oggetti(ncont).riga(3).ParaDes3 = irow.Item("XD1")
          Oggetti(ncont).riga(3).ParaDes4 = irow.Item("XD2")

      End Select

    Next irow

    '=========================================================================================================================
    'PASSO 2 - caricamento Values (lettura diretta da tabella offset a byte)
    '=========================================================================================================================
    jrows = DeviceDataSet.Tables("CalibrationValues").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationValues"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

    ' Value rows are the only pass that can skip a selected row without rejecting it.
    For Each jrow In jrows

      ' With SenzaChecksum, type 10 rows are skipped before ncont moves, so they take no slot and
      ' do not reach OggettiErrati. They were still counted in NumeroOggetti, and the unused slots
      ' are trimmed later.
      If (SenzaChecksum) Then
        If CShort(jrow.Item("Type")) = 10 Then
          Continue For
        End If
      End If

      ncont = ncont + 1

      If Not (progresso Is Nothing) Then
        progresso.Value = ncont
      End If

      Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(jrow, "GroupID").ToUpper, ";")

      Oggetti(ncont).FactoryName = jrow.Item("FactoryName")

      If (jrow.Table.Columns.Contains("ASAPName")) Then
        Oggetti(ncont).ASAPName = jrow.Item("ASAPName")
      End If

      Oggetti(ncont).Unita = jrow.Item("Var_Unit")

      If (jrow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = jrow.Item("Exportable")
      End If

      If (jrow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = jrow.Item("Notes")
      End If

      Oggetti(ncont).tipo = jrow.Item("Type")

      ' SubType is tested on the table's columns, not the row's, which gives the same answer,
      ' since every row of a table shares its columns.
      If DeviceDataSet.Tables("CalibrationValues").Columns.Contains("SubType") Then
        Oggetti(ncont).SubType = jrow.Item("SubType")
      End If

      For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
        Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeDesc)) Then

          Oggetti(ncont).DescrizioneOggetto(j) = jrow.Item(NomeDesc)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If


        Else
          If (j > 1) Then
            Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
          End If
        End If
      Next j

      For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
        Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeVar)) Then

          Oggetti(ncont).DisplayIdentifierOggetto(j) = jrow.Item(NomeVar)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If

        Else
          If (j > 1) Then
            Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
          End If
        End If

      Next j

      If (jrow.Table.Columns.Contains("Address")) Then
        Oggetti(ncont).Address = StringModule.ValEsa(jrow.Item("Address"))
      End If

      If (jrow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
        Oggetti(ncont).ASAP3UsesELFAddress = jrow.Item("ASAP3UsesELFAddress")
      End If

      Oggetti(ncont).byte_inizio.QByte = jrow.Item("OffsetByte")
      ' Unlike limits, values keep the bit offset and bit length from OffsetBit and NBit, so a
      ' value may start and end inside a byte.
      Oggetti(ncont).byte_inizio.QBit = jrow.Item("OffsetBit")

      Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte")
      Oggetti(ncont).lunghezza_in_bytes.QBit = jrow.Item("NBit")

      ' Size of one element, taken from NByteSingleValue; NByte above is the total length of the
      ' entry.
      Oggetti(ncont).BytesSingolaVar = jrow.Item("NByteSingleValue")

      Oggetti(ncont).Signed = jrow.Item("Signed")

      Oggetti(ncont).riga(1).Assoluto = True
      Oggetti(ncont).riga(2).Assoluto = True
      Oggetti(ncont).riga(3).Assoluto = True
      Oggetti(ncont).riga(4).Assoluto = True

      Oggetti(ncont).riga(1).VarName = "-"
      Oggetti(ncont).riga(2).VarName = "-"
      Oggetti(ncont).riga(3).VarName = "-"
      Oggetti(ncont).riga(4).VarName = "-"

      Oggetti(ncont).riga(2).Format = jrow.Item("Var_Format")
      Oggetti(ncont).riga(2).Unita = jrow.Item("Var_Unit")

      If (jrow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = jrow.Item("Exportable")
      End If

      If (jrow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = jrow.Item("Notes")
      End If

      ' Only types 1, 9, 6, 51, 50 and 52 get extra handling. A value row of any other type is
      ' kept with just the common fields set above.
      Select Case Oggetti(ncont).tipo

        Case 1

          Oggetti(ncont).riga(2).VarName = jrow.Item("FactoryName")

          ' Types 1 and 9 need a scale for row 2, read with the "Var_" column prefix. If
          ' RicavaOggettiDescrittore_GetScala returns False, the descriptor is rejected instead of
          ' being kept without a scale.
          If RicavaOggettiDescrittore_GetScala(DeviceDataSet, CalibrationTypeID, jrow, "Var_", Oggetti(ncont), 2) Then
            If CInt(jrow.Item("NByte")) = 1 Then
              Oggetti(ncont).lunghezza_in_bytes.QByte = 1
            ElseIf CInt(jrow.Item("NByte")) = 2 Then
              Oggetti(ncont).lunghezza_in_bytes.QByte = 2
            ElseIf CInt(jrow.Item("NByte")) = 4 And CInt(jrow.Item("ELFVarType")) = 3 Then
              Oggetti(ncont).lunghezza_in_bytes.QByte = 4
              Oggetti(ncont).FloatValue = True
            End If

            Oggetti(ncont).riga(2).MinEdit = jrow.Item("Var_MinEdit")
            Oggetti(ncont).riga(2).MaxEdit = jrow.Item("Var_MaxEdit")

          Else
            ' Rejection pattern used throughout: grow OggettiErrati by one, store a clone of the
            ' half-filled descriptor so its state at failure is kept, then step ncont back so the
            ' next row writes into the same slot.
            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ' After this decrement, the descriptor at ncont is the previous accepted one. The
            ' progress bar is moved back to match it.
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Type 9 is a bit-level value: on a successful scale read, both the byte and bit lengths
        ' are taken from the row.
        Case 9

          Oggetti(ncont).riga(2).VarName = jrow.Item("FactoryName")

          If RicavaOggettiDescrittore_GetScala(DeviceDataSet, CalibrationTypeID, jrow, "Var_", Oggetti(ncont), 2) Then
            Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte")
            Oggetti(ncont).lunghezza_in_bytes.QBit = jrow.Item("NBit")

            Oggetti(ncont).riga(2).MinEdit = jrow.Item("Var_MinEdit")
            Oggetti(ncont).riga(2).MaxEdit = jrow.Item("Var_MaxEdit")

          Else
            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Types 6, 51 and 50 need no scale. They take their byte length from NByte and their name
        ' in row 2.
        Case 6, 51
          Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte") ''con ECU al testo della scala
          Oggetti(ncont).riga(2).VarName = jrow.Item("FactoryName")

        Case 50
          Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte") 'con ECU al testo della scala
          Oggetti(ncont).riga(2).VarName = jrow.Item("FactoryName")

        ' Type 52 sets only the bit length, and its row 2 keeps the "-" name.
        Case 52
          Oggetti(ncont).lunghezza_in_bytes.QBit = jrow.Item("NBit") 'bits di spare

      End Select
    Next jrow

    '=========================================================================================================================
    'PASSO 3 - caricamento CalibrationSharedAxes (lettura diretta da tabella offset a byte)
    '=========================================================================================================================

    If (DeviceDataSet.Tables.Contains("CalibrationSharedAxes")) Then

      ' Shared axes share the Irows/irow variables with pass 1, whose loop has already finished.
      Irows = DeviceDataSet.Tables("CalibrationSharedAxes").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationSharedAxes"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

      For Each irow In Irows

        ncont = ncont + 1

        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If

        ' Shared axes are flagged AsseCondiviso and counted as one-dimensional. Curves and maps
        ' that reference them are matched by FactoryName after loading.
        Oggetti(ncont).AsseCondiviso = True
        Oggetti(ncont).tipondim = 1 ' n dim
        Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(irow, "GroupID").ToUpper, ";")

        Oggetti(ncont).FactoryName = irow.Item("FactoryName")

        If (irow.Table.Columns.Contains("ASAPName")) Then
          Oggetti(ncont).ASAPName = irow.Item("ASAPName")
        End If

        If (irow.Table.Columns.Contains("Exportable")) Then
          Oggetti(ncont).Exportable = irow.Item("Exportable")
        End If

        If (irow.Table.Columns.Contains("Notes")) Then
          Oggetti(ncont).Notes = irow.Item("Notes")
        End If

        Oggetti(ncont).tipo = irow.Item("Type")

        For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
          Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

          If (irow.Table.Columns.Contains(NomeDesc)) Then

            Oggetti(ncont).DescrizioneOggetto(j) = irow.Item(NomeDesc)

            If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
              If (j > 1) Then
                Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
              End If
            End If


          Else
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If

        Next j

        For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
          Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

          If (irow.Table.Columns.Contains(NomeVar)) Then

            Oggetti(ncont).DisplayIdentifierOggetto(j) = irow.Item(NomeVar)

            If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
              If (j > 1) Then
                Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
              End If
            End If
          Else
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If

        Next j

        If (irow.Table.Columns.Contains("Address")) Then
          Oggetti(ncont).Address = StringModule.ValEsa(irow.Item("Address"))
        End If

        If (irow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
          Oggetti(ncont).ASAP3UsesELFAddress = irow.Item("ASAP3UsesELFAddress")
        End If

        Oggetti(ncont).byte_inizio.QByte = irow.Item("OffsetByte")
        Oggetti(ncont).byte_inizio.QBit = irow.Item("OffsetBit")

        Oggetti(ncont).lunghezza_in_bytes.QByte = irow.Item("NByte")

        Oggetti(ncont).BytesSingolaVar = irow.Item("NByteSingleValue")

        Oggetti(ncont).Signed = irow.Item("Signed")

        Oggetti(ncont).riga(1).Assoluto = True
        Oggetti(ncont).riga(2).Assoluto = True
        Oggetti(ncont).riga(3).Assoluto = True
        Oggetti(ncont).riga(4).Assoluto = True

        Oggetti(ncont).riga(1).VarName = "-"
        Oggetti(ncont).riga(2).VarName = "-"
        Oggetti(ncont).riga(3).VarName = "-"
        Oggetti(ncont).riga(4).VarName = "-"

        Dim Bp1Col As String = "BreakPoint1_"
        Dim Bp1ColName As String = ""
        Dim Bp1IsSharedAxes As Boolean = False

        ' GetBpRow receives the table name, the row and the "BreakPoint1_" prefix. Bp1ColName and
        ' Bp1IsSharedAxes start empty and False, and after the call they are read as the column
        ' prefix and the shared-axis flag. A Nothing result means no breakpoint row was found.
        Dim jBpRow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationSharedAxes", irow, Bp1Col, Bp1ColName, Bp1IsSharedAxes)

        If jBpRow Is Nothing Then

          contErrati = contErrati + 1
          ReDim Preserve OggettiErrati(0 To contErrati)
          OggettiErrati(contErrati) = New OggettoDescrittoreClass
          OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

          ncont = ncont - 1
          If Not (progresso Is Nothing) Then
            progresso.Value = ncont
          End If
          ' The jump to NextSharedAxes skips the rest of this row's handling, since the rejected
          ' slot will be overwritten by the next row.
          GoTo NextSharedAxes
        End If

        Oggetti(ncont).riga(3).Format = jBpRow.Item(Bp1ColName & "Format")
        Oggetti(ncont).riga(3).Unita = jBpRow.Item(Bp1ColName & "Unit")

        ' A breakpoint count of 0 leaves the axis without points, so the descriptor is rejected.
        ' Format and Unit have already been copied into the clone.
        If CInt(jBpRow.Item(Bp1ColName & "Count")) = 0 Then
          contErrati = contErrati + 1
          ReDim Preserve OggettiErrati(0 To contErrati)
          OggettiErrati(contErrati) = New OggettoDescrittoreClass
          OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

          ncont = ncont - 1
          If Not (progresso Is Nothing) Then
            progresso.Value = ncont
          End If
          GoTo NextSharedAxes
        End If

        ' Types 60 and 61 get the breakpoint count and row 3 converted from the breakpoint row. A
        ' shared axis of any other type is kept with the common fields only.
        Select Case Oggetti(ncont).tipo

          Case 60 ' array

            Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
            Oggetti(ncont).riga(1).VarName = irow.Item("FactoryName")

            ' ConvertiRigaArray fills the row given by its fifth argument (3 here) of descriptor
            ' ncont from the columns with the given prefix. False marks the descriptor as
            ' rejected.
            If Not ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont) Then
              contErrati = contErrati + 1
              ReDim Preserve OggettiErrati(0 To contErrati)
              OggettiErrati(contErrati) = New OggettoDescrittoreClass
              OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

              ncont = ncont - 1
              If Not (progresso Is Nothing) Then
                progresso.Value = ncont
              End If
            End If

          Case 61 ' array

            Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
            Oggetti(ncont).riga(1).VarName = irow.Item("FactoryName")

            If Not ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont) Then
              contErrati = contErrati + 1
              ReDim Preserve OggettiErrati(0 To contErrati)
              OggettiErrati(contErrati) = New OggettoDescrittoreClass
              OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
              ncont = ncont - 1
              If Not (progresso Is Nothing) Then
                progresso.Value = ncont
              End If
            End If
        End Select

' Target for rejected shared axes: continues with the next row, leaving ncont as already
' decremented.
NextSharedAxes:
      Next irow

    End If

    '=========================================================================================================================
    'PASSO 4 - caricamento curve (lettura mediante relation)
    '=========================================================================================================================
    jrows = DeviceDataSet.Tables("CalibrationCurves").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationCurves"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

    ' Curve rows: value data goes into row 2, the breakpoint axis into row 3 and the name into row
    ' 1.
    For Each jrow In jrows
      ncont = ncont + 1

      If Not (progresso Is Nothing) Then
        progresso.Value = ncont
      End If

      ' Curves are one-dimensional (tipondim 1); maps and cuboids below use 2.
      Oggetti(ncont).tipondim = 1 ' n dim

      Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(jrow, "GroupID").ToUpper, ";")

      Oggetti(ncont).FactoryName = jrow.Item("FactoryName")

      If (jrow.Table.Columns.Contains("ASAPName")) Then
        Oggetti(ncont).ASAPName = jrow.Item("ASAPName")
      End If

      Oggetti(ncont).Unita = jrow.Item("Var_Unit")

      If (jrow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = jrow.Item("Exportable")
      End If

      If (jrow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = jrow.Item("Notes")
      End If

      Oggetti(ncont).tipo = jrow.Item("Type")

      For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
        Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeDesc)) Then

          Oggetti(ncont).DescrizioneOggetto(j) = jrow.Item(NomeDesc)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If

        Else
          If (j > 1) Then
            Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
          End If
        End If
      Next j

      For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
        Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeVar)) Then

          Oggetti(ncont).DisplayIdentifierOggetto(j) = jrow.Item(NomeVar)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If

        Else
          If (j > 1) Then
            Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
          End If
        End If

      Next j

      If (jrow.Table.Columns.Contains("Address")) Then
        Oggetti(ncont).Address = StringModule.ValEsa(jrow.Item("Address"))
      End If

      If (jrow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
        Oggetti(ncont).ASAP3UsesELFAddress = jrow.Item("ASAP3UsesELFAddress")
      End If

      Oggetti(ncont).byte_inizio.QByte = jrow.Item("OffsetByte")
      Oggetti(ncont).byte_inizio.QBit = jrow.Item("OffsetBit")

      Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte")

      Oggetti(ncont).BytesSingolaVar = jrow.Item("NByteSingleValue")

      Oggetti(ncont).Signed = jrow.Item("Signed")

      Oggetti(ncont).riga(1).Assoluto = True
      Oggetti(ncont).riga(2).Assoluto = True
      Oggetti(ncont).riga(3).Assoluto = True
      Oggetti(ncont).riga(4).Assoluto = True

      Oggetti(ncont).riga(1).VarName = "-"
      Oggetti(ncont).riga(2).VarName = "-"
      Oggetti(ncont).riga(3).VarName = "-"
      Oggetti(ncont).riga(4).VarName = "-"

      Oggetti(ncont).riga(2).Format = jrow.Item("Var_Format")
      Oggetti(ncont).riga(2).Unita = jrow.Item("Var_Unit")

      Dim Bp1Col As String = "BreakPoint1_"
      Dim Bp1ColName As String = ""
      Dim Bp1IsSharedAxes As Boolean = False

      ' The breakpoint row may come from the curve table itself or from a shared axis.
      ' Bp1IsSharedAxes tells which, and Bp1ColName gives the prefix for the Format, Unit and
      ' Count columns.
      Dim jBpRow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationCurves", jrow, Bp1Col, Bp1ColName, Bp1IsSharedAxes)

      If jBpRow Is Nothing Then

        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

        ' Only this pass replaces the rejected slot with a fresh descriptor, so fields set by the
        ' rejected curve cannot carry over to the next curve written there.
        Oggetti(ncont) = New OggettoDescrittoreClass
        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If
        GoTo NextCurve
      End If

      ' For a shared axis, the axis's FactoryName is stored. The axis's index is found by name
      ' once all descriptors are loaded and ordered.
      If Bp1IsSharedAxes Then
        Oggetti(ncont).ArrayConAssiCondivisi = True
        Oggetti(ncont).Bp1SharedAxes_FactoryName = jBpRow.Item("FactoryName")
      End If

      Oggetti(ncont).riga(3).Format = jBpRow.Item(Bp1ColName & "Format")
      Oggetti(ncont).riga(3).Unita = jBpRow.Item(Bp1ColName & "Unit")


      ' A count of 0 rejects the curve even if the breakpoint row exists.
      If CInt(jBpRow.Item(Bp1ColName & "Count")) = 0 Then
        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

        Oggetti(ncont) = New OggettoDescrittoreClass
        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If
        GoTo NextCurve
      End If

      Select Case Oggetti(ncont).tipo

        ' Types 72 and 74 are marked BpVirtuali. Only the value row is converted; the breakpoint
        ' row supplies just the count, so condition2 is fixed at True.
        Case 72, 74

          Oggetti(ncont).BpVirtuali = True

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = True


          If Not (condition1 And condition2) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            Oggetti(ncont) = New OggettoDescrittoreClass
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Types 2 and 62 convert both the values (row 2) and the breakpoints (row 3). Both calls
        ' always run, so a rejected clone shows the outcome of both.
        Case 2, 62

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)

          If Not (condition1 And condition2) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            Oggetti(ncont) = New OggettoDescrittoreClass
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          Else
            ' For equispaced curves, a zero RangeCorrectionModeForEquiSpacedBPInRow left in row 1
            ' after conversion is replaced by 3, then copied to the descriptor-level
            ' RangeCorrectionModeForEquiSpacedBP.
            If CBool(jrow.Item("EquiSpaced")) Then
              Oggetti(ncont).Equispaziato = True

              If Oggetti(ncont).riga(1).RangeCorrectionModeForEquiSpacedBPInRow = 0 Then
                Oggetti(ncont).riga(1).RangeCorrectionModeForEquiSpacedBPInRow = 3 'impostazione di default 
              End If

              Oggetti(ncont).RangeCorrectionModeForEquiSpacedBP = CType(Oggetti(ncont).riga(1).RangeCorrectionModeForEquiSpacedBPInRow, Integer)

            End If
          End If

        Case 4, 64 ' curva con 2 dipendenze tabellari

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)

          If Not (condition1 And condition2) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            Oggetti(ncont) = New OggettoDescrittoreClass
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Same conversions as types 2 and 62. Row 1's ParaDes2 is also set to 1 before converting,
        ' which marks the secondary axis as an animator instead of a table.
        Case 7, 67

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).riga(1).ParaDes2 = 1   ' asse secondario non ha array tabellare ma animatore

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)

          If Not (condition1 And condition2) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            Oggetti(ncont) = New OggettoDescrittoreClass
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If
      End Select
NextCurve:
    Next jrow

    '=========================================================================================================================
    'PASSO 5 - caricamento mappe
    '=========================================================================================================================
    jrows = DeviceDataSet.Tables("CalibrationMaps").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationMaps"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

    ' Map rows: values in row 2, the first axis in row 3, the second axis in row 4, and the name
    ' in row 1.
    For Each jrow In jrows
      ncont = ncont + 1

      If Not (progresso Is Nothing) Then
        progresso.Value = ncont
      End If

      Oggetti(ncont).tipondim = 2 ' n dim
      Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(jrow, "GroupID").ToUpper, ";")

      Oggetti(ncont).FactoryName = jrow.Item("FactoryName")

      If (jrow.Table.Columns.Contains("ASAPName")) Then
        Oggetti(ncont).ASAPName = jrow.Item("ASAPName")
      End If

      Oggetti(ncont).Unita = jrow.Item("Var_Unit")

      If (jrow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = jrow.Item("Exportable")
      End If

      If (jrow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = jrow.Item("Notes")
      End If

      Oggetti(ncont).tipo = jrow.Item("Type")

      For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
        Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeDesc)) Then

          Oggetti(ncont).DescrizioneOggetto(j) = jrow.Item(NomeDesc)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If


        Else
          If (j > 1) Then
            Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
          End If
        End If

      Next j

      For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
        Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeVar)) Then

          Oggetti(ncont).DisplayIdentifierOggetto(j) = jrow.Item(NomeVar)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If

        Else
          If (j > 1) Then
            Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
          End If
        End If
      Next j

      If (jrow.Table.Columns.Contains("Address")) Then
        Oggetti(ncont).Address = StringModule.ValEsa(jrow.Item("Address"))
      End If

      If (jrow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
        Oggetti(ncont).ASAP3UsesELFAddress = jrow.Item("ASAP3UsesELFAddress")
      End If

      Oggetti(ncont).byte_inizio.QByte = jrow.Item("OffsetByte")
      Oggetti(ncont).byte_inizio.QBit = jrow.Item("OffsetBit")

      Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte")

      Oggetti(ncont).BytesSingolaVar = jrow.Item("NByteSingleValue")

      Oggetti(ncont).Signed = jrow.Item("Signed")

      Oggetti(ncont).riga(1).Assoluto = True
      Oggetti(ncont).riga(2).Assoluto = True
      Oggetti(ncont).riga(3).Assoluto = True
      Oggetti(ncont).riga(4).Assoluto = True

      Oggetti(ncont).riga(1).VarName = "-"
      Oggetti(ncont).riga(2).VarName = "-"
      Oggetti(ncont).riga(3).VarName = "-"
      Oggetti(ncont).riga(4).VarName = "-"

      '----------- lettura riga 2 e 3 -----------

      Oggetti(ncont).riga(2).Format = jrow.Item("Var_Format")
      Oggetti(ncont).riga(2).Unita = jrow.Item("Var_Unit")

      Dim Bp1Col As String = "BreakPoint1_"
      Dim Bp1ColName As String = ""
      Dim Bp1IsSharedAxes As Boolean = False

      Dim jBpRow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationMaps", jrow, Bp1Col, Bp1ColName, Bp1IsSharedAxes)

      Dim Bp2Col As String = "BreakPoint2_"
      Dim Bp2ColName As String = ""
      Dim Bp2IsSharedAxes As Boolean = False

      ' The second axis is looked up with the "BreakPoint2_" prefix. Either axis may come from a
      ' shared axis independently of the other.
      Dim krow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationMaps", jrow, Bp2Col, Bp2ColName, Bp2IsSharedAxes)

      ' VB's Or evaluates both tests. The map is rejected if either axis row is missing, and
      ' unlike curves, its slot is not renewed before reuse.
      If (jBpRow Is Nothing) Or (krow Is Nothing) Then

        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If
        GoTo NextMappa
      End If

      If Bp1IsSharedAxes Then
        Oggetti(ncont).ArrayConAssiCondivisi = True
        Oggetti(ncont).Bp1SharedAxes_FactoryName = jBpRow.Item("FactoryName")
      End If

      ' Either axis being shared sets ArrayConAssiCondivisi. Each stores its own FactoryName for
      ' later matching.
      If Bp2IsSharedAxes Then
        Oggetti(ncont).ArrayConAssiCondivisi = True
        Oggetti(ncont).Bp2SharedAxes_FactoryName = krow.Item("FactoryName")
      End If

      Oggetti(ncont).riga(3).Format = jBpRow.Item(Bp1ColName & "Format")
      Oggetti(ncont).riga(3).Unita = jBpRow.Item(Bp1ColName & "Unit")

      Oggetti(ncont).riga(4).Format = krow.Item(Bp2ColName & "Format")
      Oggetti(ncont).riga(4).Unita = krow.Item(Bp2ColName & "Unit")

      ' Both counts are converted before the test, so both count columns must hold numbers. A zero
      ' on either axis rejects the map.
      If CInt(jBpRow.Item(Bp1ColName & "Count")) = 0 Or CInt(krow.Item(Bp2ColName & "Count")) = 0 Then
        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If
        GoTo NextMappa
      End If

      Select Case Oggetti(ncont).tipo

        ' Virtual maps (73, 75) take both counts from the axis rows but convert only the value
        ' row. condition2 and condition3 are fixed at True.
        Case 73, 75 ' mappe virtuali

          Oggetti(ncont).BpVirtuali = True

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).Bp2Count = krow.Item(Bp2ColName & "Count")

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = True
          Dim condition3 As Boolean = True

          If Not (condition1 And condition2 And condition3) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Types 3 and 63 convert all three rows. EquiSpaced only sets Equispaziato here, with no
        ' range-correction default as for curves.
        Case 3, 63 ' mappe

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).Bp2Count = krow.Item(Bp2ColName & "Count")

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          If CBool(jrow.Item("EquiSpaced")) Then
            Oggetti(ncont).Equispaziato = True
          End If

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)
          Dim condition3 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, krow, Bp2ColName, 4, Oggetti, ncont)

          If Not (condition1 And condition2 And condition3) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Maps with two table dependencies convert the same three rows as types 3 and 63, without
        ' the equispaced flag.
        Case 5, 65 ' mappa con 2 dipendenze tabellari

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).Bp2Count = krow.Item(Bp2ColName & "Count")

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)
          Dim condition3 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, krow, Bp2ColName, 4, Oggetti, ncont)

          If Not (condition1 And condition2 And condition3) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If

        ' Maps with an animator axis are handled the same way as 5 and 65 here, with all three
        ' conversions required to succeed.
        Case 8, 68  ' mappa con asse animatore

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).Bp2Count = krow.Item(Bp2ColName & "Count")

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)
          Dim condition3 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, krow, Bp2ColName, 4, Oggetti, ncont)

          If Not (condition1 And condition2 And condition3) Then

            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If
      End Select
NextMappa:
    Next jrow

    '=========================================================================================================================
    'PASSO 53 - caricamento cuboidi
    '=========================================================================================================================

    jrows = DeviceDataSet.Tables("CalibrationCuboids").Select(ECTCalibrationMethods.SelectionFilter(DeviceDataSet.Tables("CalibrationCuboids"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

    ' Cuboid rows: like maps, plus a third axis read from the cuboid row's own BreakPoint3_
    ' columns into row 1.
    For Each jrow In jrows
      ncont = ncont + 1

      If Not (progresso Is Nothing) Then
        progresso.Value = ncont
      End If
      Oggetti(ncont).tipondim = 2 ' n dim
      Oggetti(ncont).groupList = Split(StringModule.StringaNonNull(jrow, "GroupID").ToUpper, ";")

      Oggetti(ncont).FactoryName = jrow.Item("FactoryName")

      If (jrow.Table.Columns.Contains("ASAPName")) Then
        Oggetti(ncont).ASAPName = jrow.Item("ASAPName")
      End If

      Oggetti(ncont).Unita = jrow.Item("Var_Unit")

      If (jrow.Table.Columns.Contains("Exportable")) Then
        Oggetti(ncont).Exportable = jrow.Item("Exportable")
      End If

      If (jrow.Table.Columns.Contains("Notes")) Then
        Oggetti(ncont).Notes = jrow.Item("Notes")
      End If

      Oggetti(ncont).tipo = jrow.Item("Type")
      ' ThreeD_type marks the descriptor as a cuboid, while tipondim stays 2 as for maps.
      Oggetti(ncont).ThreeD_type = True

      For j = 1 To UBound(Oggetti(ncont).DescrizioneOggetto)
        Dim NomeDesc As String = "DescL" + Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeDesc)) Then

          Oggetti(ncont).DescrizioneOggetto(j) = jrow.Item(NomeDesc)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DescrizioneOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
            End If
          End If


        Else
          If (j > 1) Then
            Oggetti(ncont).DescrizioneOggetto(j) = Oggetti(ncont).DescrizioneOggetto(1)
          End If
        End If

      Next j

      For j = 1 To UBound(Oggetti(ncont).DisplayIdentifierOggetto)
        Dim NomeVar As String = "VarNameL" + Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(j - 1))

        If (jrow.Table.Columns.Contains(NomeVar)) Then

          Oggetti(ncont).DisplayIdentifierOggetto(j) = jrow.Item(NomeVar)

          If Microsoft.VisualBasic.Trim(Oggetti(ncont).DisplayIdentifierOggetto(j)) = "" Then
            If (j > 1) Then
              Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
            End If
          End If
        Else
          If (j > 1) Then
            Oggetti(ncont).DisplayIdentifierOggetto(j) = Oggetti(ncont).DisplayIdentifierOggetto(1)
          End If
        End If

      Next j

      If (jrow.Table.Columns.Contains("Address")) Then
        Oggetti(ncont).Address = StringModule.ValEsa(jrow.Item("Address"))
      End If

      If (jrow.Table.Columns.Contains("ASAP3UsesELFAddress")) Then
        Oggetti(ncont).ASAP3UsesELFAddress = jrow.Item("ASAP3UsesELFAddress")
      End If

      Oggetti(ncont).byte_inizio.QByte = jrow.Item("OffsetByte")
      Oggetti(ncont).byte_inizio.QBit = jrow.Item("OffsetBit")

      Oggetti(ncont).lunghezza_in_bytes.QByte = jrow.Item("NByte")

      Oggetti(ncont).BytesSingolaVar = jrow.Item("NByteSingleValue")

      Oggetti(ncont).Signed = jrow.Item("Signed")

      Oggetti(ncont).riga(1).Assoluto = True
      Oggetti(ncont).riga(2).Assoluto = True
      Oggetti(ncont).riga(3).Assoluto = True
      Oggetti(ncont).riga(4).Assoluto = True

      Oggetti(ncont).riga(1).VarName = "-"
      Oggetti(ncont).riga(2).VarName = "-"
      Oggetti(ncont).riga(3).VarName = "-"
      Oggetti(ncont).riga(4).VarName = "-"


      '----------- lettura riga 2 e 3 e 4-----------

      Oggetti(ncont).riga(2).Format = jrow.Item("Var_Format")
      Oggetti(ncont).riga(2).Unita = jrow.Item("Var_Unit")

      Dim Bp1Col As String = "BreakPoint1_"
      Dim Bp1ColName As String = ""
      Dim Bp1IsSharedAxes As Boolean = False

      Dim jBpRow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationCuboids", jrow, Bp1Col, Bp1ColName, Bp1IsSharedAxes)

      Dim Bp2Col As String = "BreakPoint2_"
      Dim Bp2ColName As String = ""
      Dim Bp2IsSharedAxes As Boolean = False

      Dim krow As System.Data.DataRow = ECTCalibrationMethods.GetBpRow("CalibrationCuboids", jrow, Bp2Col, Bp2ColName, Bp2IsSharedAxes)

      If (jBpRow Is Nothing) Or (krow Is Nothing) Then

        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If

        GoTo NextCuboid

      End If

      Oggetti(ncont).riga(3).Format = jBpRow.Item(Bp1ColName & "Format")
      Oggetti(ncont).riga(3).Unita = jBpRow.Item(Bp1ColName & "Unit")

      Oggetti(ncont).riga(4).Format = krow.Item(Bp2ColName & "Format")
      Oggetti(ncont).riga(4).Unita = krow.Item(Bp2ColName & "Unit")

      ' The third axis has no separate breakpoint row. Its Format and Unit come straight from the
      ' cuboid row, and its count is not checked against 0.
      Oggetti(ncont).riga(1).Format = jrow.Item("BreakPoint3_Format")
      Oggetti(ncont).riga(1).Unita = jrow.Item("BreakPoint3_Unit")

      If CInt(jBpRow.Item(Bp1ColName & "Count")) = 0 Or CInt(krow.Item(Bp2ColName & "Count")) = 0 Then

        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
        ncont = ncont - 1
        If Not (progresso Is Nothing) Then
          progresso.Value = ncont
        End If
        GoTo NextCuboid

      End If

      Select Case Oggetti(ncont).tipo

        Case 3, 5  ' Cuboidi 

          Oggetti(ncont).Bp1Count = jBpRow.Item(Bp1ColName & "Count")
          Oggetti(ncont).Bp2Count = krow.Item(Bp2ColName & "Count")

          Oggetti(ncont).riga(1).VarName = jrow.Item("FactoryName")

          ' Cuboid types 3 and 5 run four conversions: axis 1 into row 3, axis 2 into row 4, axis
          ' 3 into row 1, then values into row 2. All four must succeed. Cuboids of other types
          ' are kept with the common fields only.
          Dim condition2 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jBpRow, Bp1ColName, 3, Oggetti, ncont)
          Dim condition3 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, krow, Bp2ColName, 4, Oggetti, ncont)
          Dim condition4 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "BreakPoint3_", 1, Oggetti, ncont)
          Dim condition1 As Boolean = ConvertiRigaArray(DeviceDataSet, CalibrationTypeID, jrow, "Var_", 2, Oggetti, ncont)

          If Not (condition1 And condition2 And condition3 And condition4) Then
            contErrati = contErrati + 1
            ReDim Preserve OggettiErrati(0 To contErrati)
            OggettiErrati(contErrati) = New OggettoDescrittoreClass
            OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)
            ncont = ncont - 1
            If Not (progresso Is Nothing) Then
              progresso.Value = ncont
            End If
          End If
      End Select

' Target for rejected cuboids; the loop continues with the next row.
NextCuboid:

    Next jrow

    '==========================================================================================================
    ' riordino degli oggetti rispetto ai byte di partenza e creazione dell'array SENZA BUCHI , e 
    ' mathcamento dei puntatori degli array condivisi nell'array senza buchi
    '=========================================================================================================
    ReDim Preserve Oggetti(0 To ncont)
    ' The array is first cut to the ncont accepted descriptors. The overlap scan below compares
    ' each entry only with the one before it, and the gap filler advances one cursor, so both
    ' depend on this call leaving entries in ascending start order.
    RiordinaOggettiInBaseAOffset(Oggetti)

    ' First match of shared-axis references: each name is looked up among the loaded descriptors
    ' and the first match's index is stored. These indices can shift later when overlapping
    ' entries are removed and spare entries are inserted, so they are resolved again at the end.
    For ncont = 1 To UBound(Oggetti) Step 1
      'Inizio del match degli array BP1 di oggetti in condivisione assi 
      If Oggetti(ncont).Bp1SharedAxes_FactoryName <> "" Then
        For j = 1 To UBound(Oggetti) Step 1
          If Oggetti(j).FactoryName = Oggetti(ncont).Bp1SharedAxes_FactoryName Then
            Oggetti(ncont).Bp1SharedAxes_Index = j
            Exit For
          End If
        Next j
        ' If the index is still -1 after the search, the descriptor is retyped to 51, the type
        ' also given below to whole-byte spare entries. The same applies for the second axis.
        If Oggetti(ncont).Bp1SharedAxes_Index = -1 Then
          Oggetti(ncont).tipo = 51
        End If
      End If

      'Inizio del match degli array BP2 di oggetti in condivisione assi 
      If Oggetti(ncont).Bp2SharedAxes_FactoryName <> "" Then
        For j = 1 To UBound(Oggetti) Step 1
          If Oggetti(j).FactoryName = Oggetti(ncont).Bp2SharedAxes_FactoryName Then
            Oggetti(ncont).Bp2SharedAxes_Index = j
            Exit For
          End If
        Next j
        If Oggetti(ncont).Bp2SharedAxes_Index = -1 Then
          Oggetti(ncont).tipo = 51
        End If
      End If
    Next

    ' Each descriptor yields at most three entries: a byte spare, a bit spare and itself. The
    ' bound is taken from ncont, which after the For loop is one past the last index. The array is
    ' cut to k at the end.
    ReDim OggettiSenzaBuchi(0 To ncont * 3)
    k = 0

    byte_attuale = New ByteBitClass
    byte_attuale.QByte = 0
    byte_attuale.QBit = 0

    ' ncont starts at 1 and is incremented first, so the first comparison is entry 2 against entry
    ' 1. With fewer than two entries the loop exits at once.
    ncont = 1
    Do
      ncont = ncont + 1
      If ncont > UBound(Oggetti) Then Exit Do

      ' An entry overlaps when its start, in bytes, is before the previous entry's start plus
      ' length. Example: the previous entry is at byte 4.0 with length 2 bytes and ends at 6.0; an
      ' entry at byte 5.0 gives 5 < 6, so it is dropped. Bits count as eighths, so bit 4 adds 0.5.
      If Oggetti(ncont).byte_inizio.QByte + Oggetti(ncont).byte_inizio.QBit / 8 < Oggetti(ncont - 1).byte_inizio.QByte + Oggetti(ncont - 1).byte_inizio.QBit / 8 + (Oggetti(ncont - 1).lunghezza_in_bytes.QByte + Oggetti(ncont - 1).lunghezza_in_bytes.QBit / 8) Then

        contErrati = contErrati + 1
        ReDim Preserve OggettiErrati(0 To contErrati)
        OggettiErrati(contErrati) = New OggettoDescrittoreClass
        ' The later of the two overlapping entries is the one recorded as faulty and removed; the
        ' earlier one stays.
        OggettiErrati(contErrati) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

        ' Entries after the dropped one move down one place. The array then shrinks by one, and
        ' ncont steps back so the entry now at this position is compared with the same
        ' predecessor.
        For j = ncont + 1 To UBound(Oggetti) Step 1
          Oggetti(j - 1) = Oggetti(j)
        Next j

        ReDim Preserve Oggetti(0 To UBound(Oggetti) - 1)
        ncont = ncont - 1
      End If

    Loop

    ' Walks the ordered, overlap-free descriptors and appends each to OggettiSenzaBuchi, first
    ' inserting spare entries for any gap between byte_attuale and the descriptor's start.
    For ncont = 1 To UBound(Oggetti) Step 1

      If Not (progresso Is Nothing) Then
        ' Second half of the progress range: loading filled up to NumeroOggetti, and this loop
        ' continues from there.
        progresso.Value = NumeroOggetti + ncont
      End If

      ' Example: byte_attuale is 10.0 and the next entry starts at byte 13 bit 0, so start_offset
      ' = 3. A start equal to byte_attuale gives 0, and no spare is added.
      start_offset = Oggetti(ncont).byte_inizio.QByte + Oggetti(ncont).byte_inizio.QBit / 8 - (byte_attuale.QByte + byte_attuale.QBit / 8)
      If start_offset > 0 Then
        ' devo inserire ARRAY SPARE
        Dim da As New OggettoDescrittoreClass

        ' A spare entry takes the groups of the entry before it, or of the first entry when the
        ' gap is at the start of the layout.
        If ncont = 1 Then
          da.groupList = Oggetti(ncont).groupList
        Else
          da.groupList = Oggetti(ncont - 1).groupList
        End If

        da.riga(1).Assoluto = True
        da.riga(2).Assoluto = True
        da.riga(3).Assoluto = True
        da.riga(4).Assoluto = True

        da.riga(1).VarName = "-"
        da.riga(2).VarName = "-"
        da.riga(3).VarName = "-"
        da.riga(4).VarName = "-"

        ' A gap of at least one byte gets a type 51 spare of spare_byte whole bytes at
        ' byte_attuale.QByte, named for display as "Spare_<bytes>.0". In the example above, this
        ' is "Spare_3.0": 3 bytes starting at byte 10.
        If start_offset >= 1 Then
          Dim spare_byte As Integer = Oggetti(ncont).byte_inizio.QByte - byte_attuale.QByte
          da.DescrizioneOggetto(1) = "Spare_" & Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(spare_byte)) & ".0"
          da.riga(2).VarName = da.DescrizioneOggetto(1)   ' solo ai fini di visualizzazione
          da.tipo = 51

          da.lunghezza_in_bytes.QByte = spare_byte
          ' carica l'oggetto da nell'array senza buchi
          k = k + 1
          OggettiSenzaBuchi(k) = New OggettoDescrittoreClass
          OggettiSenzaBuchi(k) = CType(da.Clone, OggettoDescrittoreClass)
          OggettiSenzaBuchi(k).byte_inizio.QByte = byte_attuale.QByte ' elimina qualsiasi danno precedentemente fatto

          OggettiSenzaBuchi(k).lunghezza_in_bytes.QByte = spare_byte

          ' A non-integer start_offset means the gap has a bit part. A type 52 spare of 8 -
          ' byte_attuale.QBit bits is added after the whole-byte spare, starting at byte_attuale's
          ' bit position.
          If CLng(start_offset) <> start_offset Then
            Dim spare_bit As Integer = 8 - byte_attuale.QBit
            da.DescrizioneOggetto(1) = "Spare_0." & Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(spare_bit))
            da.riga(2).VarName = da.DescrizioneOggetto(1)   ' solo ai fini di visualizzazione
            da.tipo = 52
            da.lunghezza_in_bytes.QBit = spare_bit

            ' carica l'oggetto da nell'array senza buchi
            k = k + 1
            OggettiSenzaBuchi(k) = New OggettoDescrittoreClass
            OggettiSenzaBuchi(k) = CType(da.Clone, OggettoDescrittoreClass)

            OggettiSenzaBuchi(k).byte_inizio.QByte = byte_attuale.QByte + spare_byte
            OggettiSenzaBuchi(k).byte_inizio.QBit = byte_attuale.QBit

            OggettiSenzaBuchi(k).lunghezza_in_bytes.QBit = spare_bit
          End If
        Else
          ' A gap shorter than one byte gets only a bit spare. Example: byte_attuale is byte 10
          ' bit 3 and the next entry starts at byte 11 bit 0, so start_offset = 0.625. The spare
          ' is 8 - 3 = 5 bits at byte 10 bit 3, named "Spare_0.5".
          Dim spare_bit As Integer = 8 - byte_attuale.QBit
          da.DescrizioneOggetto(1) = "Spare_0." & Microsoft.VisualBasic.Trim$(Microsoft.VisualBasic.Str(spare_bit))
          da.riga(2).VarName = da.DescrizioneOggetto(1)   ' solo ai fini di visualizzazione
          da.tipo = 52
          da.lunghezza_in_bytes.QBit = spare_bit
          ' carica l'oggetto da nell'array senza buchi
          k = k + 1
          OggettiSenzaBuchi(k) = New OggettoDescrittoreClass
          OggettiSenzaBuchi(k) = CType(da.Clone, OggettoDescrittoreClass)
          OggettiSenzaBuchi(k).byte_inizio.QByte = byte_attuale.QByte
          OggettiSenzaBuchi(k).byte_inizio.QBit = byte_attuale.QBit

          OggettiSenzaBuchi(k).lunghezza_in_bytes.QBit = spare_bit
        End If
      End If

      ' carica l'oggetto 1 nell'array senza buchi
      k = k + 1
      OggettiSenzaBuchi(k) = New OggettoDescrittoreClass
      ' The descriptor itself is appended as a clone, so OggettiSenzaBuchi never shares objects
      ' with Oggetti.
      OggettiSenzaBuchi(k) = CType(Oggetti(ncont).Clone, OggettoDescrittoreClass)

      'riaggiorna il byte attuale di bit 
      byte_attuale.QByte = Oggetti(ncont).byte_inizio.QByte + Oggetti(ncont).lunghezza_in_bytes.QByte
      ' The cursor moves to the descriptor's end, and bit overflow carries into bytes. Example:
      ' start at byte 20 bit 6 with length 0 bytes 3 bits gives 20 bytes 9 bits, which becomes
      ' byte 21 bit 1.
      byte_attuale.QBit = Oggetti(ncont).byte_inizio.QBit + Oggetti(ncont).lunghezza_in_bytes.QBit
      byte_attuale.QByte = byte_attuale.QByte + byte_attuale.QBit \ 8
      byte_attuale.QBit = byte_attuale.QBit Mod 8

    Next ncont

    ' Slots past k were never filled and are cut off. With no accepted descriptors, k is 0 and
    ' only the empty slot 0 remains.
    ReDim Preserve OggettiSenzaBuchi(0 To k)

    ' Re mactching dei pointers degli ARRAY CON ASSI CONDIVISI  dopo  l'array di CUT 
    For ncont = 1 To UBound(OggettiSenzaBuchi) Step 1
      'Inizio del match degli array BP1 di oggetti in condivisione assi 
      If OggettiSenzaBuchi(ncont).Bp1SharedAxes_FactoryName <> "" Then
        ' The insertion of spares and removal of overlaps have changed positions, so each
        ' shared-axis name is matched again against the final array. Unlike the first pass, an
        ' unmatched name here leaves the type unchanged.
        For j = 1 To UBound(OggettiSenzaBuchi) Step 1
          If OggettiSenzaBuchi(j).FactoryName = OggettiSenzaBuchi(ncont).Bp1SharedAxes_FactoryName Then
            OggettiSenzaBuchi(ncont).Bp1SharedAxes_Index = j
            Exit For
          End If
        Next j
      End If

      'Inizio del match degli array BP2 di oggetti in condivisione assi 
      If OggettiSenzaBuchi(ncont).Bp2SharedAxes_FactoryName <> "" Then
        For j = 1 To UBound(OggettiSenzaBuchi) Step 1
          If OggettiSenzaBuchi(j).FactoryName = OggettiSenzaBuchi(ncont).Bp2SharedAxes_FactoryName Then
            OggettiSenzaBuchi(ncont).Bp2SharedAxes_Index = j
            Exit For
          End If
        Next j
      End If
    Next


    ' The bar was made visible at the start, and it is hidden again only when the method finishes
    ' normally.
    If Not (progresso Is Nothing) Then
      progresso.Visible = False
    End If

  End Sub

End Module
