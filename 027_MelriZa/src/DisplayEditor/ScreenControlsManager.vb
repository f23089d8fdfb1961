' Keeps the display controls stored in ControlsByKey up to date, keyed by each CtrlWinClass's
' MyKeyInCollection. The potentiometer methods set its snap and tick spacing, orientation and
' size, and side-grid width; the memory-dump method turns a variable's hex text into rows of a
' two-column grid. Most methods fetch the control from the shared ControlsByKey collection and
' convert it to the expected control type. They also branch on ResolveKind(), because CSU and LDA
' modes size controls differently. UpdateSideGridLayout reads back the column-0 width that
' SetOrientation writes, so it relies on SetOrientation having set that width first.
Imports TalvaLor
Imports NetComm
Imports ECTSCLibrary
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.Instrumentation

Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports DorroLio.ECTSubLevelDbClass
Imports MelriZa
Imports CalneZa
Imports PotentiometerCalibration
Imports App.KnobControl
Imports App.DeviceStatus
Imports AppAccessors

Namespace DisplayEditor
Partial Friend Class DisplayController


    Public Sub SetPointerSnapInterval(ByVal ctrl As CtrlWinClass, ByVal interval As Double)
        Dim pot As MelriZa.Controllo_tipo_potenziometro

        ' The lookup is not checked first, unlike FindPotentiometer, and the item is converted to
        ' the potentiometer type without a test. CLng rounds the interval to the nearest whole
        ' number, with halves going to the even one, so 2.5 becomes 2.
        pot = ControlsByKey.Item(ctrl.MyKeyInCollection)
        pot.MyCursor.LinearScales(0).Pointers(CalibrationTableTools.InitialMode).SnapInterval = CLng(interval)
    End Sub
    Public Sub SetMinorTickInterval(ByVal ctrl As CtrlWinClass, ByVal interval As Double)
        Dim pot As MelriZa.Controllo_tipo_potenziometro

        ' Only positive intervals are applied; zero or negative leaves the current tick spacing. A
        ' value such as 0.4 passes this test but CLng turns it into 0.
        If interval > 0 Then
            pot = ControlsByKey.Item(ctrl.MyKeyInCollection)
            pot.MyCursor.LinearScales(0).MinorTickMarks.Interval = CLng(interval)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the memory dump grid for a variable. Column 0 holds 16 bytes per row as hex text
    ''' split into groups, column 1 holds the matching ASCII, and each row header shows its start
    ''' address. Grid cells and sizes are assigned only when they differ from what is already there.
    ''' </summary>
    Public Sub RefreshMemoryDump(ByVal ctrl As CtrlWinClass, ByVal resize As Boolean)
        Dim dumpCells(,) As String
        Dim rowCount As Integer
        Dim indice_R As Integer
        Dim hexData As String
        Dim rowText As String
        Dim charsPerRow As Short
        Dim groupedText As String
        Dim hexColWidth As Integer
        Dim asciiColWidth As Integer
        Dim bytesPerRow As Short
        Dim bytesPerGroup As Short
        Dim gridHeight As Integer
        Dim gridWidth As Integer
        Dim rawText As String
        Dim headerGroups As Short
        Dim hexColChars As Short
        Dim rowGroups As Short
        Dim startByteText As String
        Dim nibble As Short
        Dim indice_C As Short
        Dim layoutChanged As Boolean
        ' This starts True and is never cleared, so the width, header-label and row-address
        ' branches below run on every call.
        layoutChanged = True

        dumpCells = Nothing

        bytesPerRow = 16  'bytes

        'ricavo il numero di byte in ogni 'riga' del dump
        bytesPerGroup = 2 ^ ctrl.EsponenteBase2NByteMemDumpRiga
        ' Only 1, 2, 4, 8 and 16 divide a 16-byte row evenly; any other result, such as 32 from
        ' exponent 5, falls back to 16, which makes one group per row.
        Select Case bytesPerGroup
            Case 1, 2, 4, 8, 16
            Case Else
                bytesPerGroup = 16
        End Select

        ' This is a ceiling division: 37 bytes gives 37\16 = 2, and since 2*16 = 32 < 37 the row
        ' count becomes 3. A size of 0 gives no rows.
        rowCount = ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) \ bytesPerRow
        If rowCount * bytesPerRow < ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) Then
            rowCount += 1
        End If

        'L'array deve permettere di memorizzare *per ogni byte* la stringa ASCII + la stringa valore-hex, anche se in realta' e' un po' sovradimensionato
        ReDim dumpCells(3, rowCount)

        charsPerRow = bytesPerRow * 2 ' = x 2 perche gestisce ogni byte come una stringa doppia, tipo '5A'

        ' VB's Or does not short-circuit, so all four tests are evaluated, including
        ' CanCommunicate. If any test fails, the dump shows a '#' pair for every byte instead of
        ' data.
        If Not ctrl.CanCommunicate(AppContext.AppContext.Devices(0)) Or Not ctrl.Autorizzato Or ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) <= 0 Or ctrl.VarAddressAndSize.VarSource.Illeggibile Then
            hexData = New String("#"c, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
            ReportErrorReason(ctrl)
            ' The '#' string is already exactly 2*size characters, so this pad-or-truncate leaves
            ' it unchanged.
            If Not Len(hexData) > ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 Then
                hexData = Left(hexData & New String(" "c, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2), ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
            ElseIf Len(hexData) > ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 Then
                hexData = hexData.Substring(0, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
            End If
        Else
            ReportErrorReason(ctrl)
            ' ReportErrorReason is called on both paths, before the data is read here.
            hexData = ctrl.DatoHex_Interpretato
            If Len(hexData) = 0 Then
                hexData = New String("#"c, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
                If Not Len(hexData) > ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 Then
                    hexData = Left(hexData & New String(" "c, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2), ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
                ElseIf Len(hexData) > ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 Then
                    hexData = hexData.Substring(0, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
                End If
            Else
                'rimuovo il prefisso 0x che il DatoHex_Interpretato aggiunge:
                If Len(hexData) > 1 Then
                    ' The prefix is matched case-insensitively, and only when at least two
                    ' characters exist.
                    If UCase(Left(hexData, 2)) = "0X" Then
                        hexData = Right(hexData, Len(hexData) - 2)
                    End If
                End If
            End If
            ' Short data is padded with '?' up to 2*size characters, but longer data is not cut.
            ' For example, size 4 and "0x1A2B" become "1A2B" and then "1A2B????".
            If Len(hexData) < ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2 Then
                hexData = Left(hexData & New String("?"c, ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2), ctrl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) * 2)
            End If
        End If

        Dim dumpControl As Controllo_tipo_memorydump
        Dim found As Boolean
        dumpControl = GetMemoryDump(ctrl.MyKeyInCollection, found)
        ' The base value of 19 pixels is scaled by GetScreenFontSize over 96. A result of 120
        ' gives 19*1.25 = 23.75, which rounds to 24 on assignment. This value is used both for the
        ' column header height and for every row height.
        Dim headerSize As Integer = 19 * (FontModule.GetScreenFontSize(My.Forms.frmMDI) / 96)

        Dim indirizzo As ULong = ctrl.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue
        Dim dumpGrid As CalneZa.DBDataGridView = dumpControl.MyDump

        ' The width calculations below allow 8 pixels per character and assume all characters are
        ' the same width, so the font is forced back to Courier New 8 whenever it differs.
        If dumpControl.Font.FontFamily.Name <> "Courier New" Or Not CInt(dumpControl.Font.Size) = 8 Then
            dumpControl.Font = New System.Drawing.Font("Courier New", 8)
        End If

        ' Columns are created only when the grid has none; from then on, index 0 is the hex column
        ' and index 1 is the ASCII column.
        If dumpGrid.Columns.Count = 0 Then
            dumpGrid.Columns.Clear()

            dumpGrid.Columns.Add("1", "")

            dumpGrid.Columns.Add("ASCII", "ASCII")

            dumpGrid.TopLeftHeaderCell.Value = "Address"

            dumpGrid.ColumnHeadersHeight = headerSize

            If dumpGrid.RowHeadersWidth < 100 Then dumpGrid.RowHeadersWidth = 100

            layoutChanged = True
        End If

        ' Extra rows are removed from the end backwards so the remaining indices stay valid, and
        ' missing rows are then added in one call. For example, with 5 rows and a row count of 3,
        ' rows 4 and 3 are removed.
        For IndiceRX = dumpGrid.Rows.Count - 1 To rowCount Step -1
            dumpGrid.Rows.RemoveAt(IndiceRX)
        Next
        If rowCount - dumpGrid.Rows.Count > 0 Then
            dumpGrid.Rows.Add(rowCount - dumpGrid.Rows.Count)
        End If

        For indiceRighe = 0 To dumpGrid.Rows.Count - 1
            If dumpGrid.Rows(indiceRighe).Height <> headerSize Then
                dumpGrid.Rows(indiceRighe).Height = headerSize
            End If
        Next

        If layoutChanged Then
            ' The hex column holds 32 hex characters plus one space between groups. With 4-byte
            ' groups there are 4 groups and 3 spaces, so 35 characters at 8 pixels gives 280; the
            ' ASCII column is 8*16 = 128.
            hexColChars = CShort(charsPerRow + (16 / bytesPerGroup) - 1)
            hexColWidth = 8 * hexColChars
            If dumpGrid.Columns(0).Width <> hexColWidth Then dumpGrid.Columns(0).Width = hexColWidth
            asciiColWidth = (8 * (bytesPerRow * 2) / 2)
            If dumpGrid.Columns(1).Width <> asciiColWidth Then dumpGrid.Columns(1).Width = asciiColWidth
            gridWidth = dumpGrid.RowHeadersWidth + hexColWidth + asciiColWidth + 33 'è 17 se attiva lo scroll verticale; ho messo 33, un po' di abbondanza.
        Else
            gridWidth = dumpGrid.RowHeadersWidth + dumpGrid.Columns(0).Width + dumpGrid.Columns(1).Width + 33 'è 17 se attiva lo scroll verticale; ho messo 33, un po' di abbondanza.
        End If

        If dumpGrid.Columns.Count = 0 Or layoutChanged Then

            rowText = ""
            ' The low byte of the start address is parsed back to a number, then each of the 16
            ' column labels is "*" plus the last hex digit of that byte plus the column index. For
            ' address 0x1003 the labels run *3 … *F, then *0 *1 *2, because 0x03+13 = 0x10.
            startByteText = Val("&h" & Right(Hex(indirizzo), 2))
            For indice_C = 0 To 15
                nibble = Val(startByteText) + indice_C
                rowText = rowText & "*" & Right(Hex(nibble), 1)
            Next

            groupedText = ""
            headerGroups = 16 / bytesPerGroup
            For indice_C = 1 To headerGroups
                ' The labels are cut into chunks of bytesPerGroup*2 characters so they line up
                ' with the grouped data rows; the trailing space is removed afterwards.
                groupedText = groupedText & Mid(rowText, 1 + ((indice_C - 1) * (bytesPerGroup * 2)), bytesPerGroup * 2) & " "
            Next
            groupedText = Left(groupedText, Len(groupedText) - 1)
            If dumpGrid.Columns(0).HeaderText <> groupedText Then
                dumpGrid.Columns(0).HeaderText = groupedText
            End If

            For indice_R = 1 To rowCount
                ' Each row header is the start address plus 16 per earlier row: with 0x1003 the
                ' second row shows 0x1013.
                If CStr(CType(dumpGrid.Rows(indice_R - 1).HeaderCell, DataGridViewRowHeaderCell).Value) <> "0x" & Hex(indirizzo + ((indice_R - 1) * bytesPerRow)) Then
                    CType(dumpGrid.Rows(indice_R - 1).HeaderCell, DataGridViewRowHeaderCell).Value = "0x" & Hex(indirizzo + ((indice_R - 1) * bytesPerRow))
                End If
            Next

            If dumpGrid.Rows.Count > 0 Then
                ' The height is the header, plus every row, plus 2, plus 150 twips converted to
                ' pixels, capped at the screen height minus 2490 twips. With no rows it stays 0
                ' and only the title height is added later.
                gridHeight = dumpGrid.ColumnHeadersHeight + (dumpGrid.Rows(0).Height * dumpGrid.Rows.Count) + 2 + (150 / AppContext.TwipsPerPixel)
            End If

            If gridHeight > System.Windows.Forms.Screen.FromControl(dumpControl).Bounds.Height - (2490 / AppContext.TwipsPerPixel) Then
                gridHeight = System.Windows.Forms.Screen.FromControl(dumpControl).Bounds.Height - (2490 / AppContext.TwipsPerPixel)
            End If
        Else

            gridHeight = dumpGrid.Height

        End If

        Dim sizeChanged As Boolean

        sizeChanged = False

        ' The control's width is changed only in LDA mode, while its height is always matched to
        ' the grid plus the title.
        Select Case ResolveKind()
            Case CalibrationTools.LoadStatus.LDA
                If dumpControl.Width <> gridWidth Then dumpControl.Width = gridWidth : sizeChanged = True
        End Select

        If dumpControl.Height <> gridHeight + dumpControl.MyMemoryDumpTitle.Height Then dumpControl.Height = gridHeight + dumpControl.MyMemoryDumpTitle.Height : sizeChanged = True

        ' The selection is refreshed only when the caller asked for resizing, the size actually
        ' changed and this control is selected.
        If resize And sizeChanged Then
            If ctrl.Selected Then
                PendingItems.Clear()
                RefreshSelection(3, False)
            End If
        End If

        For indice_R = 1 To rowCount
            ' Each row uses 32 hex characters. For 37 bytes, which is 74 characters, row 3 has
            ' only 10 left; they are padded with 22 '_' for display, while rawText keeps the
            ' unpadded 10 for the ASCII column.
            If (Len(hexData) - (indice_R - 1) * charsPerRow) < charsPerRow Then
                rowText = Right(hexData, Len(hexData) - ((indice_R - 1) * charsPerRow))
                rawText = rowText
                rowText = Left(rowText & New String("_"c, charsPerRow), charsPerRow)
            Else
                rowText = Mid(hexData, 1 + ((indice_R - 1) * charsPerRow), charsPerRow)
                rawText = rowText
            End If

            groupedText = ""
            rowGroups = 16 / bytesPerGroup
            For indice_C = 1 To rowGroups
                groupedText = groupedText & Mid(rowText, 1 + ((indice_C - 1) * (bytesPerGroup * 2)), bytesPerGroup * 2) & " "
            Next
            ' Trim drops the space that follows the last group.
            rowText = Trim(groupedText)

            dumpCells(0, indice_R) = rowText
            ' The ASCII text comes from the unpadded hex, with a byte count of half its length, so
            ' the '_' padding never reaches this column.
            dumpCells(1, indice_R) = STRING_FROM_HEX(rawText, Len(rawText) / 2)

            If CStr(dumpGrid.Rows(indice_R - 1).Cells(0).Value) <> dumpCells(0, indice_R) Then
                dumpGrid.Rows(indice_R - 1).Cells(0).Value = dumpCells(0, indice_R)
            End If
            If CStr(dumpGrid.Rows(indice_R - 1).Cells(1).Value) <> dumpCells(1, indice_R) Then
                dumpGrid.Rows(indice_R - 1).Cells(1).Value = dumpCells(1, indice_R)
            End If
        Next

        dumpGrid = Nothing

        dumpControl.DumpDimensionato = True

    End Sub

    ''' <summary>
    ''' This is the only lookup here that catches failures: any exception is logged, and the control
    ''' becomes Nothing with found set to False.
    ''' </summary>
    Public Sub TryGetControl(ByVal key As String, ByRef found As Boolean, ByRef control As Control)
        Try
            control = ControlsByKey.Item(key)
            found = True
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            control = Nothing
            found = False
        End Try
    End Sub

    ''' <summary>
    ''' found is set to True whatever the lookup does, as in the other Get… functions below; a
    ''' failure in Item or in the type conversion is left to the caller.
    ''' </summary>
    Public Function GetMemoryDump(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_memorydump
        found = True
        Return ControlsByKey.Item(key)
    End Function

    Public Function GetMeasureControl(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_misura
        found = True
        Return ControlsByKey.Item(key)
    End Function
    ''' <summary>
    ''' Contains is checked first, so a missing key returns Nothing with found set to False instead
    ''' of failing. SetOrientation, GetOrientation, ApplyLayout and CheckPotentiometer do not read
    ''' found.
    ''' </summary>
    Public Function FindPotentiometer(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_potenziometro
        found = True
        If ControlsByKey.Contains(key) Then
            Return ControlsByKey.Item(key)
        Else
            found = False
            Return Nothing
        End If
    End Function
    Public Function GetLedControl(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_led
        found = True
        Return ControlsByKey.Item(key)
    End Function
    Public Function GetGaugeControl(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_Gauge
        found = True
        Return ControlsByKey.Item(key)
    End Function
    Public Function GetCalibrationArray(ByVal key As String, ByRef found As Boolean) As Controllo_tipo_CalibrationArray
        found = True
        Return ControlsByKey.Item(key)
    End Function

    ''' <summary>
    ''' In CSU mode, without a calibration password or with the store map hidden, orientation 1 is
    ''' forced to 0. VB's And and Or here evaluate HasCalibrationPassword in every case.
    ''' </summary>
    Public Sub SetOrientation(ByVal ctrl As CtrlWinClass, ByVal orientationValue As Integer)
        Dim found As Boolean
        If ResolveKind() = CalibrationTools.LoadStatus.CSU And (Not KnobController.HasCalibrationPassword(ctrl) Or Not ctrl.StoreMapVisibility) Then
            If orientationValue = 1 Then
                orientationValue = 0
            End If
        End If

        Dim maxWidth As Int32 = 0
        Dim maxHeight As Int32 = 0
        Dim textWidth As Int32
        Dim textHeight As Int32
        Dim pot As Controllo_tipo_potenziometro
        pot = FindPotentiometer(ctrl.MyKeyInCollection, found)
        pot.MyCursor.LinearScales(0).Orientation = orientationValue

        ' The control's width and height come from the larger of the title and value-text sizes.
        ' For example, a 60x14 title and a 50x16 value give 60 and 16, and the height becomes 20
        ' after the +4.
        MeasureCleanedText(ctrl, pot.MyPotTitle.Text, textWidth, textHeight)

        If maxWidth < textWidth Then maxWidth = textWidth
        If maxHeight < textHeight Then maxHeight = textHeight

        MeasureCleanedText(ctrl, pot.MyValueText & " ", textWidth, textHeight)

        If maxWidth < textWidth Then maxWidth = textWidth
        If maxHeight < textHeight Then maxHeight = textHeight

        ' The minimum width is 80 in CSU mode with orientation 1, and 39 otherwise.
        If ResolveKind() = CalibrationTools.LoadStatus.CSU And orientationValue = 1 Then
            If maxWidth < 80 Then maxWidth = 80
        Else
            If maxWidth < 39 Then maxWidth = 39
        End If

        maxHeight += 4

        Select Case orientationValue
            Case 0
                If maxWidth < 122 Then maxWidth = 122

                pot.MyLayout.ColumnStyles(0).Width = maxWidth

                ' For orientation 0 the width is at least 122 and the height is 39 plus twice the
                ' text height, so 79 for the example above. A visible store map raises the height
                ' to at least 24 plus three times the padding from AddHeaderPadding.
                Dim miaAltezzaStoreMap As Int32 = 39 + (maxHeight * 2) 'il controllo memory map, in altezza, tiene conto di tre righe di scrittura + incastro grafico +
                Dim unMulDir As Single = CalibrationTableTools.AddHeaderPadding(ctrl.Fonte.Size)
                If ctrl.StoreMapVisibility Then
                    If miaAltezzaStoreMap < 24 + unMulDir * 3 Then miaAltezzaStoreMap = 24 + unMulDir * 3
                End If

                pot.Height = miaAltezzaStoreMap 'il controllo memory map, in altezza, tiene conto di tre righe di scrittura + incastro grafico + 

                ' Rows 0 and 2 of the cursor layout take the text height, and row 1 is left as it
                ' is.
                pot.MyCursorLayout.RowStyles(0).Height = maxHeight
                pot.MyCursorLayout.RowStyles(2).Height = maxHeight
                ApplyLayout(ctrl, False)
            Case Else
                pot.MyLayout.ColumnStyles(0).Width = maxWidth

                Dim unMulDir As Single = CalibrationTableTools.AddHeaderPadding(ctrl.Fonte.Size)

                ' For other orientations the height is 122 plus twice the text height, so 162 for
                ' the example above; a visible store map raises it to at least 4 plus three
                ' paddings.
                pot.Height = 122 + (maxHeight * 2) 'il controllo memory map, in altezza, tiene conto di tre righe di scrittura + incastro grafico +
                If ctrl.StoreMapVisibility Then
                    If pot.Height < 4 + (unMulDir * 3) Then pot.Height = 4 + (unMulDir * 3)
                End If

                pot.MyCursorLayout.RowStyles(0).Height = maxHeight
                pot.MyCursorLayout.RowStyles(2).Height = maxHeight
                ApplyLayout(ctrl, True)
        End Select
    End Sub
    Public Function GetOrientation(ByVal ctrl As CtrlWinClass) As Integer
        Dim found As Boolean

        Return CType(FindPotentiometer(ctrl.MyKeyInCollection, found).MyCursor.LinearScales(0).Orientation, Integer)
    End Function
    Public Sub ApplyLayout(ByVal ctrl As CtrlWinClass, ByVal vertical As Boolean)
        Dim found As Boolean
        Dim pot As Controllo_tipo_potenziometro

        pot = FindPotentiometer(ctrl.MyKeyInCollection, found)
    End Sub

    ''' <summary>
    ''' Returns True whatever FindPotentiometer finds.
    ''' </summary>
    Public Function CheckPotentiometer(ByVal ctrl As CtrlWinClass) As Boolean
        Dim found As Boolean
        Dim pot As Controllo_tipo_potenziometro

        pot = FindPotentiometer(ctrl.MyKeyInCollection, found)
        Return True
    End Function

    ''' <summary>
    ''' In CSU mode the target width is the content panel's client width minus the width of the
    ''' "VScrollBarO" control and 10: 500 and 17 give 473. That width is used only in CSU branches,
    ''' so its 0 default is never applied.
    ''' </summary>
    Public Sub UpdateSideGridLayout(ByVal ctrl As CtrlWinClass, ByVal pot As Controllo_tipo_potenziometro)

        If pot Is Nothing Then Exit Sub

        Dim nuovaWidth As Int32 = 0
        If ResolveKind() = CalibrationTools.LoadStatus.CSU Then
            nuovaWidth = ContentPanel.ClientSize.Width - ContentPanel.Controls("VScrollBarO").Width - 10
        End If

        ' The side grid is shown only when the control has a calibration password, its linked
        ' table loaded correctly and the store map is visible; it gets a single column the first
        ' time.
        If KnobController.HasCalibrationPassword(ctrl) And pot.tabellaCollegatacaricataCorrettamente Then
            If ctrl.StoreMapVisibility Then
                If pot.MySideGrid.Columns.Count = 0 Then
                    pot.MySideGrid.Columns.Add("0", "")
                End If

                If Not pot.MySideGrid.Visible Then pot.MySideGrid.Visible = True
                If ResolveKind() = CalibrationTools.LoadStatus.CSU Then
                    If pot.Width <> nuovaWidth Then pot.Width = nuovaWidth
                Else
                    ' Outside CSU mode the width becomes column 0's width, as set by
                    ' SetOrientation, plus the value from GetPotSideGridHeight.
                    If pot.Width <> (pot.MyLayout.ColumnStyles(0).Width + GetPotSideGridHeight(ctrl)) Then pot.Width = pot.MyLayout.ColumnStyles(0).Width + GetPotSideGridHeight(ctrl)
                End If
            Else
                If pot.MySideGrid.Visible Then
                    pot.MySideGrid.Visible = False
                End If

                ' With the grid hidden, column 1 collapses to zero width. CSU mode then stretches
                ' the control, its layout and column 0 to the panel width, while other modes
                ' shrink the control to column 0's width.
                pot.MyLayout.ColumnStyles(1).Width = 0

                If ResolveKind() = CalibrationTools.LoadStatus.CSU Then
                    If pot.Width <> nuovaWidth Then pot.Width = nuovaWidth
                    If pot.MyLayout.Width <> nuovaWidth Then pot.MyLayout.Width = nuovaWidth
                    If pot.MyLayout.ColumnStyles(0).Width <> nuovaWidth Then pot.MyLayout.ColumnStyles(0).Width = nuovaWidth
                Else
                    If pot.Width <> CInt(pot.MyLayout.ColumnStyles(0).Width) Then pot.Width = pot.MyLayout.ColumnStyles(0).Width
                End If
            End If
        Else
            If pot.MySideGrid.Visible Then
                pot.MySideGrid.Visible = False
            End If

            pot.MyLayout.ColumnStyles(1).Width = 0

            If ResolveKind() = CalibrationTools.LoadStatus.CSU Then
                If pot.Width <> nuovaWidth Then pot.Width = nuovaWidth
                If pot.MyLayout.Width <> nuovaWidth Then pot.MyLayout.Width = nuovaWidth
                If pot.MyLayout.ColumnStyles(0).Width <> nuovaWidth Then pot.MyLayout.ColumnStyles(0).Width = nuovaWidth
            Else
                If pot.Width <> CInt(pot.MyLayout.ColumnStyles(0).Width) Then pot.Width = pot.MyLayout.ColumnStyles(0).Width
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scans the top-level rows of the primary grid in order and returns the first whose Tag,
    ''' converted with CStr, equals tag; row stays Nothing when none match.
    ''' </summary>
    Public Sub FindRowByTag(ByVal tag As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByRef row As DevComponents.DotNetBar.SuperGrid.GridRow)

        row = Nothing
        For Each GR As GridRow In grid.PrimaryGrid.Rows
            If CStr(GR.Tag) = tag Then
                row = GR : Exit For
            End If
        Next

    End Sub

End Class
End Namespace
