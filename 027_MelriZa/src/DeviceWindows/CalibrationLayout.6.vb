' Takes the control registered in ControlsByKey under a CtrlWinClass's MyKeyInCollection and
' applies that descriptor's settings or a new value to it: a circular gauge's scale and colored
' alert arcs, its pointer and state colors, a potentiometer's snap and tick intervals, and a
' hex/ASCII memory-dump grid built from the descriptor's hex text. ConfigureGauge stores the
' Divider that SetGaugeValue later divides each incoming value by, so the gauge must be configured
' before values are pushed to it. The alert ranges are drawn on the gauge divided by Divider, but
' SetGaugeValue checks them against the undivided value. The Get functions and TryGetControl are
' the plain lookups into the same ControlsByKey collection, and RefreshMemoryDump uses
' GetMemoryDump to reach its grid.
Option Strict On
Option Explicit On
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports TalvaLor, DorroLio
Imports DevComponents.Instrumentation
Imports MelriZa
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Rebuilds scale 0 of the gauge on each call. The limits go to the scale unchanged, but each
    ''' range endpoint is divided by Divider. For example, with Divider 10 a red range of 800–1000
    ''' is drawn from 80 to 100, so it only lands inside the scale when the limits are given in the
    ''' same divided units.
    ''' </summary>
    Public Sub ConfigureGauge(ByVal CtrlColl_CtrlToSet As CtrlWinClass, ByVal CtrlColl_LowerLimit As Double, ByVal CtrlColl_UpperLimit As Double, _
                                                              ByVal CtrlColl_Divider As Integer, _
                                                              ByVal CtrlColl_NewPointerSmoothingTime As Double, _
                                                              ByVal CtrlColl_MinorTickInterval As Double, _
                                                              ByVal CtrlColl_MajorTickInterval As Double)
        ' The cast throws when the entry stored under this key is not a Controllo_tipo_Gauge.
        With CType(ControlsByKey(CtrlColl_CtrlToSet.MyKeyInCollection), Controllo_tipo_Gauge)
            ' SetGaugeValue reads this stored Divider to scale every later pointer value.
            .Divider = CSng(CtrlColl_Divider)
            Dim CtrlColl_Gauge As GaugeControl = .MyGauge
            Dim CtrlColl_CustomFormat As String = CtrlColl_CtrlToSet.CustomFormat
            CtrlColl_Gauge.CircularScales(0).Labels.FormatString = CtrlColl_CustomFormat

            ' Only pointer 0 of scale 0 gets the smoothing time, and it is the pointer that
            ' SetGaugeValue moves by name.
            CtrlColl_Gauge.CircularScales(0).Pointers(0).DampeningSweepTime = CtrlColl_NewPointerSmoothingTime

            CtrlColl_Gauge.CircularScales(0).MinValue = CtrlColl_LowerLimit
            CtrlColl_Gauge.CircularScales(0).MaxValue = CtrlColl_UpperLimit

            ' The ranges are cleared first so that calling this again replaces the arcs instead of
            ' piling duplicates on top of the old ones.
            CtrlColl_Gauge.CircularScales(0).Ranges.Clear()

            Dim CtrlColl_StateIndicator As StateIndicator
            ' Red, yellow and green ranges are added in that order, one gradient arc per
            ' ValueRange. The three blocks differ only in their colors, so any change to width,
            ' offset or scaling has to be made in all three.
            If CtrlColl_CtrlToSet.RedAlertRangesValuesArray.Count > 0 Then
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.RedAlertRangesValuesArray
                    Dim CtrlColl_MyGaugeRange As New GaugeRange(CtrlColl_Gauge.CircularScales.Item(0))
                    With CtrlColl_MyGaugeRange
                        .FillColor.Color1 = Color.Red
                        .FillColor.Color2 = Color.OrangeRed
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        ' With Mimimum 500, Maximum 750 and Divider 5, this arc spans 100 to 150
                        ' on the scale.
                        .StartValue = CtrlColl_TempRange.Mimimum / CtrlColl_Divider
                        .EndValue = CtrlColl_TempRange.Maximum / CtrlColl_Divider
                        .StartWidth = 0.09F
                        .EndWidth = 0.09F
                        .ScaleOffset = -0.02F
                        .Visible = True
                    End With
                    CtrlColl_Gauge.CircularScales(0).Ranges.Add(CtrlColl_MyGaugeRange)
                Next
            End If
            If CtrlColl_CtrlToSet.YellowAlertRangesValuesArray.Count > 0 Then
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.YellowAlertRangesValuesArray
                    Dim CtrlColl_MyGaugeRange As New GaugeRange(CtrlColl_Gauge.CircularScales.Item(0))
                    With CtrlColl_MyGaugeRange
                        .FillColor.Color1 = Color.Yellow
                        .FillColor.Color2 = Color.LightYellow
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = CtrlColl_TempRange.Mimimum / CtrlColl_Divider
                        .EndValue = CtrlColl_TempRange.Maximum / CtrlColl_Divider
                        .StartWidth = 0.09F
                        .EndWidth = 0.09F
                        .ScaleOffset = -0.02F
                        .Visible = True
                    End With
                    CtrlColl_Gauge.CircularScales(0).Ranges.Add(CtrlColl_MyGaugeRange)
                Next
            End If
            If CtrlColl_CtrlToSet.OkRangesValuesArray.Count > 0 Then
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.OkRangesValuesArray
                    Dim CtrlColl_MyGaugeRange As New GaugeRange(CtrlColl_Gauge.CircularScales.Item(0))
                    With CtrlColl_MyGaugeRange
                        .FillColor.Color1 = Color.Green
                        .FillColor.Color2 = Color.LightGreen
                        .FillColor.GradientFillType = GradientFillType.StartToEnd
                        .StartValue = CtrlColl_TempRange.Mimimum / CtrlColl_Divider
                        .EndValue = CtrlColl_TempRange.Maximum / CtrlColl_Divider
                        .StartWidth = 0.09F
                        .EndWidth = 0.09F
                        .ScaleOffset = -0.02F
                        .Visible = True
                    End With
                    CtrlColl_Gauge.CircularScales(0).Ranges.Add(CtrlColl_MyGaugeRange)
                Next
            End If

            ' Relies on the gauge holding a GaugeText named "MyName". The text is written only
            ' when it differs, which avoids needless repaints.
            If CType(CtrlColl_Gauge.GaugeItems.Item("MyName"), GaugeText).Text <> CtrlColl_CtrlToSet.CustomTitle Then
                CType(CtrlColl_Gauge.GaugeItems.Item("MyName"), GaugeText).Text = CtrlColl_CtrlToSet.CustomTitle
            End If

            ' A UMisEn of exactly 1 shows the unit text with CustomAuxiliaryText; any other value
            ' hides it and leaves its text untouched.
            If CtrlColl_CtrlToSet.UMisEn = 1 Then
                If CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Text <> CtrlColl_CtrlToSet.CustomAuxiliaryText Then
                    CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Text = CtrlColl_CtrlToSet.CustomAuxiliaryText
                End If
                If (CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Visible = False) Then
                    CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Visible = True
                End If

            Else
                If (CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Visible = True) Then
                    CType(CtrlColl_Gauge.GaugeItems.Item("MyUnit"), GaugeText).Visible = False
                End If

            End If

            ' The tick intervals are in scale units, which are the divided units.
            CtrlColl_Gauge.CircularScales(0).MinorTickMarks.Interval = CtrlColl_MinorTickInterval
            CtrlColl_Gauge.CircularScales(0).MajorTickMarks.Interval = CtrlColl_MajorTickInterval

            CtrlColl_StateIndicator = CType(CtrlColl_Gauge.GaugeItems.Item("MyStateIndicator"), StateIndicator)
            ' The indicator is shown, reset to white, whenever any of the three range lists has
            ' entries; SetGaugeValue recolors it as values arrive. With no ranges at all it is
            ' hidden.
            If CtrlColl_CtrlToSet.RedAlertRangesValuesArray.Count > 0 Or CtrlColl_CtrlToSet.YellowAlertRangesValuesArray.Count > 0 Or CtrlColl_CtrlToSet.OkRangesValuesArray.Count > 0 Then
                CtrlColl_StateIndicator.BackColor.Color1 = Color.White
                CtrlColl_StateIndicator.BackColor.Color2 = Color.White
                If CtrlColl_StateIndicator.Visible = False Then
                    CtrlColl_StateIndicator.Visible = True
                End If
            Else
                If CtrlColl_StateIndicator.Visible = True Then
                    CtrlColl_StateIndicator.Visible = False
                End If
            End If

        End With
    End Sub
    ''' <summary>
    ''' The pointer receives NewValue divided by the stored Divider, while the range checks use the
    ''' raw NewValue against the raw range bounds. For example, with Divider 10 a value of 850 puts
    ''' the pointer at 85 and matches a red range of 800–1000.
    ''' </summary>
    Public Sub SetGaugeValue(ByVal CtrlColl_CtrlToSet As CtrlWinClass, ByVal CtrlColl_NewValue As Double)
        With CType(ControlsByKey(CtrlColl_CtrlToSet.MyKeyInCollection), Controllo_tipo_Gauge)
            Dim CtrlColl_PointerVal As Double = CtrlColl_NewValue / .Divider

            ' Writes the pointer only on a change, through the pointer named "MyPointer".
            If .MyGauge.GetPointerValue("MyPointer") <> CtrlColl_PointerVal Then .MyGauge.SetPointerValue("MyPointer", CtrlColl_PointerVal)

            ' Black with width 1 is the border the value text falls back to when no range matches
            ' or no ranges exist.
            Dim CtrlColl_TextBackColorBorderColor As Color = Color.Black

            Dim CtrlColl_TextBackColorBorderWidth As Integer = 1

            Dim CtrlColl_StateIndicator As StateIndicator = CType(.MyGauge.GaugeItems.Item("MyStateIndicator"), StateIndicator)

            ''''---- New state indicator functionality--------
            If CtrlColl_CtrlToSet.RedAlertRangesValuesArray.Count > 0 Or CtrlColl_CtrlToSet.YellowAlertRangesValuesArray.Count > 0 Or CtrlColl_CtrlToSet.OkRangesValuesArray.Count > 0 Then
                Dim CtrlColl_BackColor1, CtrlColl_BackColor2 As Color
                CtrlColl_BackColor1 = Color.White
                CtrlColl_BackColor2 = Color.White
                ' The border thickness is the gauge width divided by 100 and rounded by the Int32
                ' conversion. A width of 250 gives 2.5, which rounds to 2; a width of 40 gives 0,
                ' which is raised to 1 below.
                Dim CtrlColl_ReqWidth As Integer = CType(.MyGauge.Width / 100, Int32)
                If CtrlColl_ReqWidth = 0 Then
                    CtrlColl_ReqWidth = 1
                End If
                ' Both bounds are inclusive. Exit For leaves only the current list, so all three
                ' lists are checked and the last match wins, green over yellow over red. A value
                ' of 90 that lies in red 80–100 and in green 0–95 shows green.
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.RedAlertRangesValuesArray
                    If (CtrlColl_NewValue <= CtrlColl_TempRange.Maximum) And (CtrlColl_NewValue >= CtrlColl_TempRange.Mimimum) Then
                        CtrlColl_BackColor1 = Color.Red
                        CtrlColl_BackColor2 = Color.LightCoral
                        CtrlColl_TextBackColorBorderColor = CtrlColl_BackColor1
                        CtrlColl_TextBackColorBorderWidth = CtrlColl_ReqWidth
                        Exit For
                    End If
                Next
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.YellowAlertRangesValuesArray
                    If (CtrlColl_NewValue <= CtrlColl_TempRange.Maximum) And (CtrlColl_NewValue >= CtrlColl_TempRange.Mimimum) Then
                        CtrlColl_BackColor1 = Color.Gold
                        CtrlColl_BackColor2 = Color.LightGoldenrodYellow
                        ' Yellow uses an orange border rather than its fill color, unlike red and
                        ' green.
                        CtrlColl_TextBackColorBorderColor = Color.Orange
                        CtrlColl_TextBackColorBorderWidth = CtrlColl_ReqWidth
                        Exit For
                    End If
                Next
                For Each CtrlColl_TempRange As CtrlWinClass.ValueRange In CtrlColl_CtrlToSet.OkRangesValuesArray
                    If (CtrlColl_NewValue <= CtrlColl_TempRange.Maximum) And (CtrlColl_NewValue >= CtrlColl_TempRange.Mimimum) Then
                        CtrlColl_BackColor1 = Color.Green
                        CtrlColl_BackColor2 = Color.LightGreen
                        CtrlColl_TextBackColorBorderColor = CtrlColl_BackColor1
                        CtrlColl_TextBackColorBorderWidth = CtrlColl_ReqWidth
                        Exit For
                    End If
                Next
                ' With no matching range the indicator stays white, because both colors began as
                ' White.
                If CtrlColl_StateIndicator.BackColor.Color1 <> CtrlColl_BackColor1 Then
                    CtrlColl_StateIndicator.BackColor.Color1 = CtrlColl_BackColor1
                End If
                If CtrlColl_StateIndicator.BackColor.Color2 <> CtrlColl_BackColor2 Then
                    CtrlColl_StateIndicator.BackColor.Color2 = CtrlColl_BackColor2
                End If
            End If

            ' This runs even without ranges, so the value text's border always returns to black at
            ' width 1 in that case.
            If (CType(.MyGauge.GaugeItems.Item("MyValue"), GaugeText).BackColor.BorderColor <> CtrlColl_TextBackColorBorderColor) Then
                CType(.MyGauge.GaugeItems.Item("MyValue"), GaugeText).BackColor.BorderColor = CtrlColl_TextBackColorBorderColor
            End If
            If (CType(.MyGauge.GaugeItems.Item("MyValue"), GaugeText).BackColor.BorderWidth <> CtrlColl_TextBackColorBorderWidth) Then
                CType(.MyGauge.GaugeItems.Item("MyValue"), GaugeText).BackColor.BorderWidth = CtrlColl_TextBackColorBorderWidth
            End If
        End With
    End Sub
    ''' <summary>
    ''' CLng rounds to the nearest whole number, with halves going to even: a resolution of 2.5
    ''' gives a snap of 2 and 0.4 gives 0. The pointer is picked by
    ''' ControlTypes.DataBinder.MainPointer on linear scale 0.
    ''' </summary>
    Public Sub SetPotentiometerSnapInterval(ByVal CtrlColl_CtrlToSet As CtrlWinClass, ByVal CtrlColl_NewRes As Double)
        CType(ControlsByKey(CtrlColl_CtrlToSet.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales.Item(0).Pointers.Item(ControlTypes.DataBinder.MainPointer).SnapInterval = CLng(CtrlColl_NewRes)
    End Sub
    Public Sub SetPotentiometerTickInterval(ByVal CtrlColl_CtrlToSet As CtrlWinClass, ByVal CtrlColl_IntervSuggeriti As Double)

        ' Zero or negative suggestions leave the current minor tick interval as it is. A positive
        ' value below 0.5 still rounds to 0 through CLng.
        If CtrlColl_IntervSuggeriti > 0 Then
            CType(ControlsByKey(CtrlColl_CtrlToSet.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.LinearScales.Item(0).MinorTickMarks.Interval = CLng(CtrlColl_IntervSuggeriti)
        End If
    End Sub
    ''' <summary>
    ''' Shows the variable as rows of 16 bytes. Each row holds 32 hex digits split into groups of 1,
    ''' 2, 4, 8 or 16 bytes beside an ASCII column. The row headers carry absolute addresses and the
    ''' column header carries the low hex digit of each byte's address. The window is resized to
    ''' fit, and cells are written only when their text changes.
    ''' </summary>
    Public Sub RefreshMemoryDump(ByVal CtrlColl_CtrlToset As CtrlWinClass, ByVal CtrlColl_DoRepaint As Boolean)


        Dim CtrlColl_TempDatoIntepretato(,) As String
        Dim CtrlColl_NBackRegNum As Integer
        Dim NbackrewIndex As Integer

        Dim CtrlColl_TempVal As String
        Dim CtrlColl_TempValSup As String
        Dim CtrlColl_GroupBytecount As Short
        Dim CtrlColl_TempValLen As Short
        Dim CtrlColl_col1Width As Integer
        Dim CtrlColl_full_dump_width As Integer
        Dim CtrlColl_full_dump_height As Integer
        Dim CtrlColl_asciicol_width As Integer
        Dim CtrlColl_BytePerRow As Short

        CtrlColl_GroupBytecount = 1

        CtrlColl_BytePerRow = 16
        Dim CtrlColl_ReadOnlydumpchar As String

        ' The group size is 2 raised to EsponenteBase2NByteMemDumpRiga; for instance an exponent
        ' of 2 gives 4-byte groups. Any result other than 1, 2, 4, 8 or 16, such as 32 from an
        ' exponent of 5, falls back to 16.
        CtrlColl_GroupBytecount = CType(2 ^ CtrlColl_CtrlToset.EsponenteBase2NByteMemDumpRiga, Short)
        Select Case CtrlColl_GroupBytecount
            Case 1 To 1, 2 To 2, 4 To 4, 8 To 8, 16 To 16
                                'it's ok, do nothing
            Case Else
                CtrlColl_GroupBytecount = 16
        End Select
        ' The row count is the size divided by 16, rounded up. A 40-byte variable gives 40\16 = 2,
        ' and since 32 < 40 the count becomes 3 rows.
        CtrlColl_NBackRegNum = CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) \ CtrlColl_BytePerRow
        If (CtrlColl_NBackRegNum * CtrlColl_BytePerRow) < CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) Then
            CtrlColl_NBackRegNum += 1
        End If

        ' Only indices 0 and 1 of the first dimension and 1..NBackRegNum of the second are filled
        ' below.
        ReDim CtrlColl_TempDatoIntepretato(3, CtrlColl_NBackRegNum)

        CtrlColl_TempValSup = New String("S"c, CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2)

        ' Each row covers 16 bytes, which is 32 hex characters.
        CtrlColl_TempValLen = CShort(CtrlColl_BytePerRow * 2)

        ' A lone "#" or an empty string becomes a placeholder of two '#' per byte. Any other text
        ' has a leading "0x" or "0X" removed and is padded with '#' up to size*2 characters. For
        ' example, a size of 4 turns "0x1A2B" into "1A2B####". Text longer than size*2 is kept
        ' whole, but only the first NBackRegNum rows of it are shown.
        If CtrlColl_CtrlToset.DatoHex_Interpretato = ("#"c) Then

            CtrlColl_ReadOnlydumpchar = New String("#"c, CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2)

        Else

            CtrlColl_ReadOnlydumpchar = CtrlColl_CtrlToset.DatoHex_Interpretato
            If Len(CtrlColl_ReadOnlydumpchar) = 0 Then
                CtrlColl_ReadOnlydumpchar = New String("#"c, CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2)
            Else
                If Len(CtrlColl_ReadOnlydumpchar) > 1 Then
                    If Left$(UCase$(CtrlColl_ReadOnlydumpchar), 2) = "0X" Then
                        CtrlColl_ReadOnlydumpchar = Right$(CtrlColl_ReadOnlydumpchar, Len(CtrlColl_ReadOnlydumpchar) - 2)
                    End If
                End If
            End If

            If Len(CtrlColl_ReadOnlydumpchar) <= (CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2) Then
                CtrlColl_ReadOnlydumpchar = Left$((CtrlColl_ReadOnlydumpchar &
                                     New String("#"c, CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2)), (CtrlColl_CtrlToset.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) * 2))
            End If
        End If
        Dim CtrlColl_DumpFound As Boolean
        ' Returns before touching the grid when no memory-dump control comes back, so
        ' DumpDimensionato is not set on that path.
        Dim CtrlColl_TempMemDump As Controllo_tipo_memorydump = GetMemoryDump(CtrlColl_CtrlToset.MyKeyInCollection, CtrlColl_DumpFound)

        If CtrlColl_TempMemDump Is Nothing Then Exit Sub

        ' The 19-pixel row height is scaled by screen font size over 96. A font size of 120 gives
        ' 23.75, which becomes 24.
        Dim CtrlColl_TempTitleHeight As Integer = CInt(19 * FontModule.GetScreenFontSize(UiServices.MainForms.FormHost.MainForm) / 96)

        'resize della finestra
        Dim CtrlColl_FullAddress As UInt64 = CtrlColl_CtrlToset.VarAddressAndSize.VarSource.FullAddressProperty(AppContext.AppState.MainVariable).ReadOnlyAddressValue() 'qui prendo l'indirizzo assoluto della variabile

        Dim CtrlColl_LocalDGView As DBDataGridView = CtrlColl_TempMemDump.MyDump
        ' The widths computed below assume 8 pixels per character, which only a fixed-pitch font
        ' at size 8 keeps true.
        If (CtrlColl_TempMemDump.Font.FontFamily.Name <> "Courier New") Or CInt(CtrlColl_TempMemDump.Font.Size) <> 8 Then
            CtrlColl_TempMemDump.Font = New Font("Courier New", 8)
        End If


        ' The hex and ASCII columns are created on first use only. DoRepaint is forced on at that
        ' point so that widths and headers get set at least once.
        If CtrlColl_LocalDGView.Columns.Count = 0 Then
            CtrlColl_LocalDGView.Columns.Clear()
            CtrlColl_LocalDGView.Columns.Add("1", "")
            CtrlColl_LocalDGView.Columns.Add("ASCII", "ASCII")
            CtrlColl_LocalDGView.TopLeftHeaderCell.Value = "Address"
            CtrlColl_LocalDGView.ColumnHeadersHeight = CtrlColl_TempTitleHeight
            If CtrlColl_LocalDGView.RowHeadersWidth < 100 Then
                CtrlColl_LocalDGView.RowHeadersWidth = 100
            End If
            CtrlColl_DoRepaint = True
        End If

        'Da qui in poi rifaccio il DataGridview
        'cancello le righe in eccesso
        Dim CtrlColl_ij As Integer
        ' Surplus rows are removed from the end, then missing ones are appended, leaving exactly
        ' NBackRegNum rows.
        For CtrlColl_ij = CtrlColl_LocalDGView.Rows.Count - 1 To CtrlColl_NBackRegNum Step -1
            CtrlColl_LocalDGView.Rows.RemoveAt(CtrlColl_ij) 'cancello l'y-esima riga
        Next CtrlColl_ij
        If (CtrlColl_NBackRegNum - CtrlColl_LocalDGView.Rows.Count) > 0 Then 'aggiungo le righe mancanti
            CtrlColl_LocalDGView.Rows.Add(CtrlColl_NBackRegNum - CtrlColl_LocalDGView.Rows.Count)
        End If


        ' Every row, including the default rows the grid adds itself, is given the scaled title
        ' height.
        For CtrlColl_ij = 0 To CtrlColl_LocalDGView.Rows.Count - 1 'sistemazione delle default row caratteristiche inserite  da .net
            If Not (CtrlColl_LocalDGView.Rows.Item(CtrlColl_ij).Height = CtrlColl_TempTitleHeight) Then CtrlColl_LocalDGView.Rows.Item(CtrlColl_ij).Height = CtrlColl_TempTitleHeight
        Next CtrlColl_ij

        If CtrlColl_DoRepaint Then
            Dim CtrlColl_MoltiplicatoreCol1 As Short
            ' The hex column is 32 digits plus one space between groups. With 4-byte groups that
            ' is 32 + 4 - 1 = 35 characters, or 280 pixels.
            CtrlColl_MoltiplicatoreCol1 = CType((CtrlColl_BytePerRow * 2 + (CtrlColl_BytePerRow \ CtrlColl_GroupBytecount) - 1), Short)


            CtrlColl_col1Width = CtrlColl_MoltiplicatoreCol1 * 8  ' 8 = pixel*byte 

            If CtrlColl_LocalDGView.Columns.Item(0).Width <> CtrlColl_col1Width Then CtrlColl_LocalDGView.Columns.Item(0).Width = CtrlColl_col1Width

            ' The ASCII column is 8 * 32 \ 2 = 128 pixels, which is 16 characters of 8 pixels
            ' each.
            CtrlColl_asciicol_width = 8 * (CtrlColl_BytePerRow * 2) \ 2 ' 8= pixel*byte
            If CtrlColl_LocalDGView.Columns.Item(1).Width <> CtrlColl_asciicol_width Then CtrlColl_LocalDGView.Columns.Item(1).Width = CtrlColl_asciicol_width
            CtrlColl_full_dump_width = (CtrlColl_LocalDGView.RowHeadersWidth + CtrlColl_col1Width + CtrlColl_asciicol_width) + 33 'tolgo bordi prima colonna + bordo di uscita dx
        Else
            ' Without a repaint, the window width is rebuilt from the column widths the grid
            ' already has.
            CtrlColl_full_dump_width = (CtrlColl_LocalDGView.RowHeadersWidth + CtrlColl_LocalDGView.Columns.Item(0).Width + CtrlColl_LocalDGView.Columns.Item(1).Width) + 33
        End If


        '***INIZIO SISTEMAZIONE FINESTRA
        If CtrlColl_LocalDGView.Columns.Count = 0 Or CtrlColl_DoRepaint Then
            ' The columns exist by this point, so this block runs exactly when DoRepaint is True.
            Dim CtrlColl_temp_firstcol_value, CtrlColl_temp_lastaddressdigit, CtrlColl_shift_dump_space As String
            CtrlColl_temp_firstcol_value = ""
            ' Takes the address's low byte as a number. Each byte's header then shows "*" and the
            ' last hex digit of low byte + index. An address ending in 3E with 2-byte groups gives
            ' "*E*F *0*1 *2*3 …".
            CtrlColl_temp_lastaddressdigit = CStr(Val("&h" & Right$(Hex$(CtrlColl_FullAddress), 2)))
            For CtrlColl_ij = 0 To CtrlColl_BytePerRow - 1
                CtrlColl_shift_dump_space = CStr(Val(CtrlColl_temp_lastaddressdigit) + CtrlColl_ij)
                CtrlColl_temp_firstcol_value = String.Concat(CtrlColl_temp_firstcol_value, "*", Right$(Hex(CtrlColl_shift_dump_space), 1))
            Next CtrlColl_ij
            Dim CtrlColl_temp_col1String, CtrlColl_temp_shortstring As String
            CtrlColl_temp_col1String = ""
            Dim CtrlColl_numretti As Short
            CtrlColl_numretti = CType(CtrlColl_BytePerRow / CtrlColl_GroupBytecount, Short)
            For CtrlColl_ij = 1 To CtrlColl_numretti
                CtrlColl_temp_shortstring = Mid$(CtrlColl_temp_firstcol_value, 1 + (CtrlColl_ij - 1) * (CtrlColl_GroupBytecount * 2), (CtrlColl_GroupBytecount * 2))
                CtrlColl_temp_col1String = String.Concat(CtrlColl_temp_col1String, CtrlColl_temp_shortstring, " ")
            Next CtrlColl_ij

            ' Drops the trailing space left after the last group.
            CtrlColl_temp_col1String = Left$(CtrlColl_temp_col1String, Len(CtrlColl_temp_col1String) - 1)

            If CtrlColl_LocalDGView.Columns.Item(0).HeaderText <> CtrlColl_temp_col1String Then CtrlColl_LocalDGView.Columns.Item(0).HeaderText = CtrlColl_temp_col1String

            For CtrlColl_ij = 1 To CtrlColl_NBackRegNum
                ' The row address is the base plus 16 per row, computed in Decimal and shown as
                ' hex. A base of 0x2000 gives 0x2020 on the third row.
                If (CStr(CtrlColl_LocalDGView.Rows.Item(CtrlColl_ij - 1).HeaderCell.Value) <> String.Concat("0x", Hex$(CDec(CDec(CtrlColl_FullAddress) + ((CtrlColl_ij - 1) * CtrlColl_BytePerRow))))) Then
                    CtrlColl_LocalDGView.Rows.Item(CtrlColl_ij - 1).HeaderCell.Value = String.Concat("0x", Hex$(CDec(CDec(CtrlColl_FullAddress) + ((CtrlColl_ij - 1) * CtrlColl_BytePerRow)))) 'visualizzo l'indirizzo assoluto del byte
                End If

            Next CtrlColl_ij
            'valuto solo l'altezza della datagrid perchè la larghezza è valutate tramite la somma delle altezze delle singole colonne e della prima colonna + larghezze bordi  laterali etc...

            If CtrlColl_LocalDGView.Rows.Count > 0 Then
                ' Header, rows, 2 pixels and a DPI-scaled margin make up the height. With no rows
                ' the height stays 0.
                CtrlColl_full_dump_height = CInt(CtrlColl_LocalDGView.ColumnHeadersHeight + (CtrlColl_LocalDGView.Rows.Item(0).Height * CtrlColl_LocalDGView.Rows.Count) + 2 + 150 / AppContext2.AppContext.DpiScale)
            End If
            ' Caps the height against the primary screen's height minus a DPI-scaled amount.
            If CtrlColl_full_dump_height > (Screen.PrimaryScreen.Bounds.Height - 2490 / AppContext2.AppContext.DpiScale) Then CtrlColl_full_dump_height = CInt(Screen.PrimaryScreen.Bounds.Height - 2490 / AppContext2.AppContext.DpiScale)
        Else
            CtrlColl_full_dump_height = CtrlColl_LocalDGView.Height
        End If

        Dim CtrlColl_Resized As Boolean = False

        ' The width is applied only when GetDisplayMode returns 0. The height always is, and it
        ' includes the title bar's height.
        If GetDisplayMode() = 0 Then

            If CtrlColl_TempMemDump.Width <> CtrlColl_full_dump_width Then
                CtrlColl_TempMemDump.Width = CtrlColl_full_dump_width
                CtrlColl_Resized = True
            End If
        End If
        If CtrlColl_TempMemDump.Height <> (CtrlColl_full_dump_height + CtrlColl_TempMemDump.MyMemoryDumpTitle.Height) Then
            CtrlColl_TempMemDump.Height = CtrlColl_full_dump_height + CtrlColl_TempMemDump.MyMemoryDumpTitle.Height
            CtrlColl_Resized = True
        End If

        ' After a repainted resize of a selected control, pending updates are dropped and the
        ' selection is rebuilt around the new size.
        If CtrlColl_DoRepaint And CtrlColl_Resized Then
            If CtrlColl_CtrlToset.Selected Then
                PendingUpdates.Clear()
                RebuildSelection(3, False) ' e reinizializza il rettangolo!
            End If
        End If

        For NbackrewIndex = 1 To CtrlColl_NBackRegNum

            ' The last row may hold fewer than 32 characters; it is padded with '_' for display. A
            ' 40-byte dump has 80 characters, so row 3 gets 16 digits plus 16 underscores.
            If Len(CtrlColl_ReadOnlydumpchar) - ((NbackrewIndex - 1) * CtrlColl_TempValLen) < CtrlColl_TempValLen Then
                CtrlColl_TempVal = Right$(CtrlColl_ReadOnlydumpchar, Len(CtrlColl_ReadOnlydumpchar) - ((NbackrewIndex - 1) * CtrlColl_TempValLen))
                ' TempValSup keeps the text without padding, so the ASCII column is not fed the
                ' '_' fill.
                CtrlColl_TempValSup = CtrlColl_TempVal
                CtrlColl_TempVal = Left$(CtrlColl_TempVal & New String("_"c, CtrlColl_TempValLen), CtrlColl_TempValLen)
            Else
                CtrlColl_TempVal = Mid(CtrlColl_ReadOnlydumpchar, 1 + (NbackrewIndex - 1) * CtrlColl_TempValLen, CtrlColl_TempValLen)
                CtrlColl_TempValSup = CtrlColl_TempVal
            End If

            Dim CtrlColl_temp_col1String, CtrlColl_temp_shortstring As String
            CtrlColl_temp_col1String = ""
            Dim CtrlColl_numretti As Short
            CtrlColl_numretti = CType(CtrlColl_BytePerRow / CtrlColl_GroupBytecount, Short)
            ' Splits the row's 32 characters into 16 / group-size groups separated by spaces. Trim
            ' then removes the final space.
            For CtrlColl_ij = 1 To CtrlColl_numretti
                CtrlColl_temp_shortstring = Mid$(CtrlColl_TempVal, 1 + (CtrlColl_ij - 1) * (CtrlColl_GroupBytecount * 2), (CtrlColl_GroupBytecount * 2))
                CtrlColl_temp_col1String = String.Concat(CtrlColl_temp_col1String, CtrlColl_temp_shortstring, " ")
            Next CtrlColl_ij

            CtrlColl_TempVal = Trim(CtrlColl_temp_col1String)

            CtrlColl_TempDatoIntepretato(0, NbackrewIndex) = CtrlColl_TempVal
            ' The ASCII cell comes from StringModule.STRING_FROM_HEX, given the unpadded row text
            ' and its character count halved.
            CtrlColl_TempDatoIntepretato(1, NbackrewIndex) = StringModule.STRING_FROM_HEX(CtrlColl_TempValSup, (Len(CtrlColl_TempValSup) \ 2))


            ' Cells are rewritten only when their text differs, so refreshing an unchanged dump
            ' leaves the grid alone.
            If CStr(CtrlColl_LocalDGView.Rows.Item(NbackrewIndex - 1).Cells(0).Value) <> CtrlColl_TempDatoIntepretato(0, NbackrewIndex) Then
                CtrlColl_LocalDGView.Rows.Item(NbackrewIndex - 1).Cells(0).Value = CtrlColl_TempDatoIntepretato(0, NbackrewIndex) ' la prima colonna è l'esadecimale
            End If
            If CStr(CtrlColl_LocalDGView.Rows.Item(NbackrewIndex - 1).Cells(1).Value) <> CtrlColl_TempDatoIntepretato(1, NbackrewIndex) Then
                CtrlColl_LocalDGView.Rows.Item(NbackrewIndex - 1).Cells(1).Value = CtrlColl_TempDatoIntepretato(1, NbackrewIndex)
            End If
        Next NbackrewIndex

        CtrlColl_LocalDGView = Nothing


        ' Set to True only after a pass reaches the end.
        CtrlColl_TempMemDump.DumpDimensionato = True
    End Sub
    ''' <summary>
    ''' Any exception from the lookup or the cast is logged through SuperDebugPrint and reported as
    ''' FoundCheck False with a Nothing control, instead of reaching the caller.
    ''' </summary>
    Public Sub TryGetControl(ByVal CtrlColl_Key_NameToFind As String, ByRef CtrlColl_FoundCheck As Boolean, ByRef CtrlColl_returnedvaluectrl As Control)
        Try
            CtrlColl_returnedvaluectrl = CType(ControlsByKey.Item(CtrlColl_Key_NameToFind), Control)
            CtrlColl_FoundCheck = True
        Catch evegf As Exception
            SuperDebugPrint(evegf.Message)
            CtrlColl_returnedvaluectrl = Nothing
            CtrlColl_FoundCheck = False
        End Try
    End Sub
    ''' <summary>
    ''' FoundCheck is set to True before the lookup, so it never reports failure. Problems show only
    ''' as the returned value or as an exception from the lookup or the cast, and RefreshMemoryDump
    ''' checks the returned value for Nothing.
    ''' </summary>
    Public Function GetMemoryDump(ByVal CtrlColl_key As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_memorydump
        'particolare collection che incapsula tutti i dati necessari al controllo della classe specifica
        CtrlColl_FoundCheck = True
        Return CType(ControlsByKey.Item(CtrlColl_key), Controllo_tipo_memorydump)

    End Function
    ''' <summary>
    ''' Like GetMemoryDump: FoundCheck is always True and the cast can throw.
    ''' </summary>
    Public Function GetMeasure(ByVal CtrlColl_keyInCollection As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_misura
        'particolare collection che incapsula tutti i dati necessari al controllo della classe specifica
        CtrlColl_FoundCheck = True
        Return CType(ControlsByKey.Item(CtrlColl_keyInCollection), Controllo_tipo_misura)
    End Function
    ''' <summary>
    ''' The only Get function that checks the key first. It returns Nothing with FoundCheck False
    ''' when the key is absent.
    ''' </summary>
    Public Function GetPotentiometer(ByVal CtrlColl_Name As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_potenziometro
        CtrlColl_FoundCheck = True

        If ControlsByKey.Contains(CtrlColl_Name) Then
            Return CType(ControlsByKey.Item(CtrlColl_Name), Controllo_tipo_potenziometro)
        Else
            CtrlColl_FoundCheck = False
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' FoundCheck is always True here; a wrong entry type shows up as a cast exception.
    ''' </summary>
    Public Function GetLed(ByVal CtrlColl_Name As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_led
        'particolare collection che incapsula tutti i dati necessari al controllo della classe specifica
        CtrlColl_FoundCheck = True
        Return CType(ControlsByKey.Item(CtrlColl_Name), Controllo_tipo_led)
    End Function
    ''' <summary>
    ''' Same contract as GetLed, for gauges.
    ''' </summary>
    Public Function GetGauge(ByVal CtrlColl_Name As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_Gauge
        'particolare collection che incapsula tutti i dati necessari al controllo della classe specifica
        CtrlColl_FoundCheck = True
        Return CType(ControlsByKey.Item(CtrlColl_Name), Controllo_tipo_Gauge)
    End Function
    ''' <summary>
    ''' Same contract as GetLed, for calibration arrays.
    ''' </summary>
    Public Function GetCalibrationArray(ByVal CtrlColl_Name As String, ByRef CtrlColl_FoundCheck As Boolean) As Controllo_tipo_CalibrationArray
        'particolare collection che incapsula tutti i dati necessari al controllo della classe specifica
        CtrlColl_FoundCheck = True
        Return CType(ControlsByKey.Item(CtrlColl_Name), Controllo_tipo_CalibrationArray)
    End Function
End Class
End Namespace
