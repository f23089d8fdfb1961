' Lets a user jump from a scaling's list of related objects to that object's editor tab, remove
' unused scalings, size the scaling scenario panel, fill the limit-related lists from the current
' scaling row, and edit a scaling's G1, O1, G2 and O2 values in a dialog. Data comes from the
' tables of DeviceDataSet and from the current row of the scalings BindingSource, and results are
' written back into that row or into the editor's tabs and navigators. VerificaLimiti calls
' RegolaLayoutScalature before anything else, so the panel is resized even when limit handling is
' off. frmS.DatiScalatura carries the row into the edit dialog and back.
Imports CalneZa.CommonModuleAC
Imports IxdeLio.CommonModule
Imports IxdeLio.CommonModuleDEV

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits UserControl

    ''' <summary>
    ''' Reads DimensionIndex and Offset from the current related-object row and picks the editor tab
    ''' from TableName. It then scans the matching navigator's BindingSource and moves Position to
    ''' the first row whose address column equals Offset. For example, with Offset 12 and rows
    ''' holding 4, 12, 12, Position becomes 1. If no row matches, the tab still changes and Position
    ''' stays where it was.
    ''' </summary>
    Public Sub AttivaOggetto()
        If ScalingRelatedObjectsList.Rows.Count = 0 Then
            Exit Sub
        End If
        If ScalingRelatedObjectsList.CurrentRow Is Nothing Then
            Exit Sub
        End If
        ' A gray cell or a gray row marks an entry that cannot be opened. Either check on its own
        ' stops the method before any tab changes.
        If ScalingRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then
            Exit Sub
        End If
        If ScalingRelatedObjectsList.CurrentRow.DefaultCellStyle.BackColor = Color.Gray Then
            Exit Sub
        End If
        ' Both values are converted before the TableName switch, so every row must hold numeric
        ' DimensionIndex and Offset values, even for VirtualChannels, which uses neither.
        Dim IndiceDimensione As Integer = CInt(ScalingRelatedObjectsList.CurrentRow.Cells("DimensionIndex").Value)
        Dim OffsetOggetto As Integer = CInt(ScalingRelatedObjectsList.CurrentRow.Cells("Offset").Value)
        If ScalingRelatedObjectsList.Rows.Count > 0 Then
            If Not (ScalingRelatedObjectsList.CurrentCell.RowIndex < 0) Then
                Select Case CStr(ScalingRelatedObjectsList.CurrentRow.Cells("TableName").Value)
                    Case "Channels"
                        ' Channels are matched on TabAdr, not OffsetByte, and no array tab is
                        ' chosen, so IndiceDimensione plays no part here.
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageChannels")
                        For I As Integer = 0 To GetChannelsControl().ChannelsNavigator.BindingSource.Count - 1
                            Dim RowLetta As DataRow = DirectCast(GetChannelsControl().ChannelsNavigator.BindingSource.List(I), DataRowView).Row
                            If CInt(RowLetta("TabAdr")) = OffsetOggetto Then
                                GetChannelsControl().ChannelsNavigator.BindingSource.Position = I
                                Exit For
                            End If
                        Next
                    Case "VirtualChannels"
                        ' For virtual channels only the tab is switched and no row is selected.
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageVirtualChannels")
                    Case "CalibrationValues"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        ' Calibration values are located by OffsetByte in Values_Navigator; like
                        ' channels, they have no array tab to select.
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues")
                        For I As Integer = 0 To GetCalibrationValuesControl().Values_Navigator.BindingSource.Count - 1
                            Dim RowLetta As DataRow = DirectCast(GetCalibrationValuesControl().Values_Navigator.BindingSource.List(I), DataRowView).Row
                            If CInt(RowLetta("OffsetByte")) = OffsetOggetto Then
                                GetCalibrationValuesControl().Values_Navigator.BindingSource.Position = I
                                Exit For
                            End If
                        Next
                    Case "CalibrationCurves"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")
                        For I As Integer = 0 To GetCalibrationCurvesControl().MyNavigator.BindingSource.Count - 1
                            Dim RowLetta As DataRow = DirectCast(GetCalibrationCurvesControl().MyNavigator.BindingSource.List(I), DataRowView).Row
                            If CInt(RowLetta("OffsetByte")) = OffsetOggetto Then
                                GetCalibrationCurvesControl().MyNavigator.BindingSource.Position = I
                                ' The array tab is set only after a matching row is found, so it
                                ' refers to the newly selected curve. DimensionIndexToTabIndex
                                ' turns the stored dimension index into an index into
                                ' ArrayTabControl.Tabs.
                                GetCalibrationCurvesControl().ArrayTabControl.SelectedTab = GetCalibrationCurvesControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(IndiceDimensione))
                                Exit For
                            End If
                        Next
                    Case "CalibrationMaps"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                        For I As Integer = 0 To GetCalibrationMapsControl().MyNavigator.BindingSource.Count - 1
                            Dim RowLetta As DataRow = DirectCast(GetCalibrationMapsControl().MyNavigator.BindingSource.List(I), DataRowView).Row
                            If CInt(RowLetta("OffsetByte")) = OffsetOggetto Then
                                GetCalibrationMapsControl().MyNavigator.BindingSource.Position = I
                                GetCalibrationMapsControl().ArrayTabControl.SelectedTab = GetCalibrationMapsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(IndiceDimensione))
                                Exit For
                            End If
                        Next
                    Case "CalibrationCuboids"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                        For I As Integer = 0 To GetCalibrationCuboidsControl().MyNavigator.BindingSource.Count - 1
                            Dim RowLetta As DataRow = DirectCast(GetCalibrationCuboidsControl().MyNavigator.BindingSource.List(I), DataRowView).Row
                            If CInt(RowLetta("OffsetByte")) = OffsetOggetto Then
                                GetCalibrationCuboidsControl().MyNavigator.BindingSource.Position = I
                                GetCalibrationCuboidsControl().ArrayTabControl.SelectedTab = GetCalibrationCuboidsControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(IndiceDimensione))
                                Exit For
                            End If
                        Next
                    Case "CalibrationSharedAxes"
                        frmDeviceEditor.MainTabs.SelectedTab = frmDeviceEditor.MainTabs.TabPages("TabPageCalibrations")
                        ' This tab page may be absent. TabPages returns Nothing for an unknown
                        ' key, and then only the Calibrations main tab is shown and no row is
                        ' searched.
                        If frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") IsNot Nothing Then
                            frmDeviceEditor.TabCalibrationsObjects.SelectedTab = frmDeviceEditor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes")
                            For I As Integer = 0 To GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Count - 1
                                Dim RowLetta As DataRow = DirectCast(GetCalibrationSharedAxesControl().MyNavigator.BindingSource.List(I), DataRowView).Row
                                If CInt(RowLetta("OffsetByte")) = OffsetOggetto Then
                                    GetCalibrationSharedAxesControl().MyNavigator.BindingSource.Position = I
                                    GetCalibrationSharedAxesControl().ArrayTabControl.SelectedTab = GetCalibrationSharedAxesControl().ArrayTabControl.Tabs(DimensionIndexToTabIndex(IndiceDimensione))
                                    Exit For
                                End If
                            Next
                        End If
                End Select
            End If
        End If
    End Sub

    Private Sub ScalingRelatedObjectsList_KeyDown(
sender As Object, e As KeyEventArgs
) Handles ScalingRelatedObjectsList.KeyDown

        ' Pressing Enter in the related-objects list runs the same navigation as AttivaOggetto.
        If e.KeyCode = Keys.Enter Then

            AttivaOggetto()

        End If

    End Sub
    Private Sub Scalings_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Scalings_Navigator_EliminaInutilizzati.Click
        ' The editor stays disabled and shows a wait cursor for the whole sequence, which runs in
        ' this order: close the dataset, refresh the editor, remove unused scalings, reload the
        ' scaling data and rebuild the related-objects list.
        frmDeviceEditor.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        FunLavoro.ChiudiDataset(DeviceDataSet)
        AggiornaEditor()
        RemoveUnusedScalings()
        CaricaDatiScala()
        AggiornaListaScalingCollegati()
        Me.Cursor = Cursors.Default
        frmDeviceEditor.Enabled = True

    End Sub
    Public Sub RegolaLayoutScalature()
        ' The panel has three optional sections. The first is always shown, the second appears
        ' only when CalibrationScalings has a row with Type = 2, and the third only when
        ' CheckDev() is true and an Enumerators table exists.
        Dim involucrateCalScal As Boolean = False
        Dim involucrateEnumerators As Boolean = False
        If DeviceDataSet IsNot Nothing Then
            If DeviceDataSet.Tables.Contains("CalibrationScalings") Then
                If DeviceDataSet.Tables("CalibrationScalings").Select("Type = 2").Length > 0 Then
                    involucrateCalScal = True
                End If
            End If
            If DeviceDataSet.Tables.Contains("Enumerators") Then
                involucrateEnumerators = True
            End If
        End If
        ' Heights are scaled by ScaleFactor. With ScaleFactor 1.5 and both optional sections
        ' shown, the rows are 195, 216 and 195, and both panels get 195 + 216 + 195 + 4 = 610.
        Dim hh1 As Integer = CInt(CommonModule.ScaleFactor * 130)
        Dim hh2 As Integer = 0
        Dim hh3 As Integer = 0
        ' The border starts out as None and switches to Single only if an optional section is
        ' shown.
        ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.None
        If involucrateCalScal Then
            hh2 = CInt(CommonModule.ScaleFactor * 144)
            ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
            ' This method only ever enables the group. A later call that finds no Type = 2 row
            ' shrinks its row to zero height but does not disable it.
            GetScalingsControl().Scaling_limits_data_group.Enabled = True

        End If
        If CheckDev() Then
            If involucrateEnumerators Then
                hh3 = CInt(CommonModule.ScaleFactor * 130)
                ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
                GetScalingsControl().Scaling_enumerators_data_group.Enabled = True
            End If
        End If
        ScalingScenariosLayout.ColumnStyles(0).Width = 20
        ScalingScenariosLayout.RowStyles(0).Height = hh1
        ScalingScenariosLayout.RowStyles(1).Height = hh2
        ScalingScenariosLayout.RowStyles(2).Height = hh3
        ScalingScenariosLayout.Height = hh1 + hh2 + hh3 + 4
        ' Row 2 of the outer ScalingsLayout gets the same total, so the outer layout keeps room
        ' for the whole inner panel.
        ScalingsLayout.RowStyles(2).Height = hh1 + hh2 + hh3 + 4
    End Sub

    Public Sub VerificaLimiti()
        RegolaLayoutScalature()
        If Not CommonModule.GestioneLimiti Then
            Exit Sub
        End If
        ' With no current scaling there is no row to read limits from, so the lists are left
        ' unchanged.
        If GetScalingsControl().ScalingsNavigator.BindingSource.Current Is Nothing Then
            Exit Sub
        End If
        Dim RowLetta As DataRow
        ' Reading the list at Position gives the same row as BindingSource.Current.
        RowLetta = DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.List(GetScalingsControl().ScalingsNavigator.BindingSource.Position), DataRowView).Row
        GetScalingsControl().LimitTypeList.Items.Clear()
        ' Item 0 is the "-" placeholder, used when no limit type applies.
        GetScalingsControl().LimitTypeList.Items.Add("-")
        Dim I As Integer
        If DeviceDataSet.Tables.Contains("CalibrationLimits") Then
            Dim rowsLIMITS() As DataRow
            ' Only limits with Type below 20 are used, sorted by Type, and kept only when
            ' CalibrationTypeID matches the current calibration type as a string. The description
            ' column is picked by language number, so language 2 reads DescL2. Trim removes the
            ' leading space that Str puts before positive numbers.
            rowsLIMITS = DeviceDataSet.Tables("CalibrationLimits").Select("Type < 20", "Type")
            Dim IL As Integer
            For IL = 0 To rowsLIMITS.Length - 1
                If CStr(rowsLIMITS(IL)("CalibrationTypeID")) = CommonModule.CurrentCalibrationTypeID Then
                    GetScalingsControl().LimitTypeList.Items.Add(Trim(CStr(rowsLIMITS(IL)("Type"))) & " -> " & CStr(rowsLIMITS(IL)("DescL" & Trim(Str(SharedVars.extern_Selected_Language)))))
                End If
            Next
        End If

        ' SCALINGTYPE_2 is enabled only when at least one real limit type was added after the
        ' placeholder.
        GetScalingsControl().SCALINGTYPE_2.Enabled = (GetScalingsControl().LimitTypeList.Items.Count > 1)

        Dim LimitType As Integer
        ' A LimitType of zero or less leaves the list without a selection, which the next step
        ' turns into the placeholder.
        If CInt(Val(RowLetta("LimitType"))) > 0 Then
            LimitType = CInt(Val(RowLetta("LimitType")))
            FunLavoro.SelezionaValoreLista(GetScalingsControl().LimitTypeList, LimitType)
        End If
        If GetScalingsControl().LimitTypeList.SelectedIndex = -1 Then
            GetScalingsControl().LimitTypeList.SelectedIndex = 0
        End If
        GetScalingsControl().LimitModeList.Items.Clear()
        ' Three link modes, 0 to 2, each shown as "n -> text" with text from the LISTLIMITLINK0 to
        ' LISTLIMITLINK2 language entries.
        For I = 0 To 2
            GetScalingsControl().LimitModeList.Items.Add(Trim(CStr(I)) & " -> " & GetLangItem(frmDeviceEditor.Name, "LISTLIMITLINK" & Trim(Str(I)), Nothing))
        Next
        Dim LimitMode As Integer
        LimitMode = CInt(Val(RowLetta("LimitMode")))
        FunLavoro.SelezionaValoreLista(GetScalingsControl().LimitModeList, LimitMode)

        'BPRANGEList
        GetScalingsControl().BPRANGEList.Items.Clear()
        ' Same layout for the equi-spaced breakpoint range modes, using the LISTEQSRM0 to
        ' LISTEQSRM2 entries and the RangeCorrectionModeForEquiSpacedBP column.
        For I = 0 To 2
            GetScalingsControl().BPRANGEList.Items.Add(Trim(CStr(I)) & " -> " & GetLangItem(frmDeviceEditor.Name, "LISTEQSRM" & Trim(Str(I)), Nothing))
        Next
        Dim BPRANGE As Integer
        BPRANGE = CInt(Val(RowLetta("RangeCorrectionModeForEquiSpacedBP")))
        FunLavoro.SelezionaValoreLista(GetScalingsControl().BPRANGEList, BPRANGE)

    End Sub


    ''' <summary>
    ''' The dialog works on a copy. NewRow creates a row with the table's schema that is not added
    ''' to the table. It holds ID, Type, G1, O1, G2 and O2 and is handed over through
    ''' frmS.DatiScalatura with Modalita 0.
    ''' </summary>
    Private Sub Button_Edit_Scaling_Click(sender As Object, e As EventArgs) Handles Button_Edit_Scaling.Click
        Dim X As New FrmScalingEdit
        If GetScalingsControl().ScalingsNavigator.BindingSource.List.Count = 0 Then
            Exit Sub
        End If

        Dim rigaTipo As DataRow = DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.Current, DataRowView).Row

        Dim R1 As DataRow = DeviceDataSet.Tables("CalibrationScalings").NewRow
        R1("ID") = rigaTipo("ID")
        R1("Type") = rigaTipo("Type")
        R1("G1") = rigaTipo("G1")
        R1("O1") = rigaTipo("O1")
        R1("G2") = rigaTipo("G2")
        R1("O2") = rigaTipo("O2")
        frmS.DatiScalatura.RigaSelezionata = R1
        frmS.DatiScalatura.Modalita = 0
        X.Inizializza()
        ' The previous flag value is saved and restored around the modal dialog, so it returns to
        ' its earlier state instead of being forced to False.
        Dim tempVar As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        X.ShowDialog(frmDeviceEditor)
        SharedVars.extern_DialogIsActive = tempVar
        ' Only after confirmation are G1, O1, G2 and O2 copied into the bound row. ID and Type are
        ' never written back. The data is then reloaded, the change flag is set and the editor is
        ' refreshed.
        If frmS.DatiScalatura.ConfermaModifiche Then
            DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.Current, DataRowView).Row("G1") = frmS.DatiScalatura.RigaSelezionata("G1")
            DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.Current, DataRowView).Row("O1") = frmS.DatiScalatura.RigaSelezionata("O1")
            DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.Current, DataRowView).Row("G2") = frmS.DatiScalatura.RigaSelezionata("G2")
            DirectCast(GetScalingsControl().ScalingsNavigator.BindingSource.Current, DataRowView).Row("O2") = frmS.DatiScalatura.RigaSelezionata("O2")
            CaricaDatiScala()
            SetChangedflag(True)
            AggiornaEditor()

        End If


    End Sub

End Class
End Namespace
