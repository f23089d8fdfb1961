' Sets up the array editor control for one of four array kinds and handles its edits. SetTipoArray
' stores the kind code, picks the table name and removes the breakpoint tabs that kind does not
' use. The type-change and validation handlers branch on that same stored code, so SetTipoArray
' has to run first. A type change on the navigator's current row is written into the bound
' DataRow, carried into each breakpoint recordset of the kind, and followed by a navigator
' refresh, a resize and a reload of the current record. The two link buttons add or drop the
' current record's link to a group through ModifyVarGroupLink, with the grid under a wait cursor
' meanwhile.
Imports IxdeLio.Comune
Imports IxdeLio.Utilita
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports TorriRix
Imports IxdeLio.IRemoteDeviceManagement

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Array kind code read by every handler here: 0 axes, 1 curves, 2 maps, 3 cuboids. It stays 0
    ''' until SetTipoArray runs, and any other value makes each Select Case block do nothing.
    ''' </summary>
    Private _codTipo As Byte

    Public Sub SetTipoArray(ByVal tipo As Byte)
        _codTipo = tipo

        ' The more dimensions the kind has, the more tabs remain. Axes keep none of ValueBand,
        ' Bp2Band and Bp3Band. Curves keep ValueBand only, maps keep ValueBand and Bp2Band, and
        ' cuboids keep all three.
        Select Case _codTipo
            Case 0 'Assi
                Me.NomeTabella = "CalibrationSharedAxes"

                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("ValueBand"))
                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("Bp2Band"))
                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("Bp3Band"))

            Case 1 'Curve
                Me.NomeTabella = "CalibrationCurves"

                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("Bp2Band"))
                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("Bp3Band"))

            Case 2 'Mappe
                Me.NomeTabella = "CalibrationMaps"

                Me.ArrayTabControl.Tabs.Remove(Me.ArrayTabControl.Tabs("Bp3Band"))

            Case 3 'Cuboidi
                Me.NomeTabella = "CalibrationCuboids"
        End Select
    End Sub

    ''' <summary>The wait cursor on the grid while a change is carried through the array (InAttesaFalse: the plain one again).</summary>
    Private Sub InAttesaTrue(ByVal griglia As Control)
        griglia.Cursor = Cursors.WaitCursor
    End Sub

    Private Sub InAttesaFalse(ByVal griglia As Control)
        griglia.Cursor = Cursors.Default
    End Sub

    Public Sub TYPES_LIST_SelectedIndexChanged_Code(ByRef TYPES_Code As Integer)

        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If Me.Navigator_inizializzato Then
            ' Zero or negative codes are ignored. The row is rewritten only when the code differs:
            ' with current Type 2 and code 2, nothing changes and the whole refresh is skipped.
            If TYPES_Code > 0 Then

                ' The row edited is the one at the binding source's current position, which is the
                ' record shown by the navigator.
                Dim oRowV As DataRowView = Me.MyNavigator.BindingSource.List(Me.MyNavigator.BindingSource.Position)
                Dim oRow As DataRow = oRowV.Row

                If CType(oRow("Type"), Integer) <> TYPES_Code Then

                    InAttesaTrue(ARRAY_ALL)

                    ' BeginEdit and EndEdit wrap the write so the new Type is committed on the row
                    ' before the steps below run.
                    oRow.BeginEdit()

                    oRow("Type") = TYPES_Code

                    oRow.EndEdit()

                    ' Each breakpoint recordset of the kind goes through the same three calls in
                    ' the same order: update, show, usage grid. Axes have no case here, so kind 0
                    ' only gets the common steps that follow.
                    Select Case _codTipo
                        Case 1 'Curve
                            'riflettere le modifiche anche su bp3
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.CalibrationArrayRecordset, "BreakPoint1_")
                            MostraVariabiliModificabili(ArrayGlobals.CalibrationArrayRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.CalibrationArrayRecordset)
                        Case 2 'Mappe
                            'riflettere le modifiche anche su bp4
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint1_MapRecordset, "BreakPoint1_")
                            MostraVariabiliModificabili(ArrayGlobals.BreakPoint1_MapRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.BreakPoint1_MapRecordset)
                            'riflettere le modifiche anche su bp5
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint2_MapRecordset, "BreakPoint2_")
                            MostraVariabiliModificabili(ArrayGlobals.BreakPoint2_MapRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.BreakPoint2_MapRecordset)

                        Case 3 'Cuboidi
                            'riflettere le modifiche anche su bp1
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint1_CuboidRecordset, "BreakPoint1_")
                            MostraVariabiliModificabili(ArrayGlobals.BreakPoint1_CuboidRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.BreakPoint1_CuboidRecordset)
                            'riflettere le modifiche anche su bp2
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint2_CuboidRecordset, "BreakPoint2_")
                            MostraVariabiliModificabili(ArrayGlobals.BreakPoint2_CuboidRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.BreakPoint2_CuboidRecordset)
                            'riflettere le modifiche anche su bp3
                            AggiornaVariabiliModificabiliBpArray(ArrayGlobals.BreakPoint3_CuboidRecordset, "BreakPoint3_")
                            MostraVariabiliModificabili(ArrayGlobals.BreakPoint3_CuboidRecordset)
                            DataGridVariabili_Utilizzo(ArrayGlobals.BreakPoint3_CuboidRecordset)
                    End Select

                    ' Common tail for every kind: navigator refresh, size recalculation, the
                    ' deletion check on the edited row, then a reload of the current record.
                    RefreshNavigator()

                    RicalcolaSize()

                    CheckEliminaRecord(oRow)

                    CambiaRecordSecco()

                    InAttesaFalse(ARRAY_ALL)
                End If
            End If
        End If

    End Sub

    Private Sub eliminaLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles eliminaLinkAGruppo.Click
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If Groups.Rows.Count > 0 Then
            If Groups.SelectedCells.Count > 0 Then

                InAttesaTrue(ARRAY_ALL)
                ' The group ID is read from the row of the first selected cell and passed as the
                ' last argument with an empty third one, the opposite layout of the add handler.
                ModifyVarGroupLink(Me.MyNavigator, Me.Groups, "", CStr(Groups.Rows(Groups.SelectedCells.Item(0).RowIndex).Cells("ID").Value))
                ' After the change, the button stays enabled only if whole rows are still
                ' selected.
                eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0
                InAttesaFalse(ARRAY_ALL)

            End If
        End If

    End Sub

    Private Sub AggiungiLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AggiungiLinkAGruppo.Click
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        ' Adding needs a current record and exactly one selected available group. With several
        ' groups selected, nothing happens.
        If MyNavigator.BindingSource.List.Count > 0 Then

            If AvailableGroups.Rows.Count > 0 Then

                If AvailableGroups.SelectedRows.Count = 1 Then
                    Dim GroupIDToAssociate As String = CStr(AvailableGroups.SelectedRows(0).Cells("ID").Value)

                    ' A linear scan by ID text keeps an already linked group from being linked
                    ' twice. With no linked groups, the flag stays False.
                    Dim l As Integer
                    Dim GroupIDToAssociateIsPresent As Boolean
                    For l = 0 To Groups.Rows.Count - 1
                        If CStr(Groups.Rows(l).Cells("ID").Value) = GroupIDToAssociate Then
                            GroupIDToAssociateIsPresent = True
                            Exit For
                        End If
                    Next

                    If Not GroupIDToAssociateIsPresent Then
                        'AGGIUNGO IL LINK AL gruppo selezionato
                        InAttesaTrue(ARRAY_ALL)
                        ModifyVarGroupLink(Me.MyNavigator, Me.Groups, GroupIDToAssociate, "")
                        eliminaLinkAGruppo.Enabled = Groups.SelectedRows.Count > 0
                        InAttesaFalse(ARRAY_ALL)
                    End If

                End If

            End If

        End If

    End Sub

    Private Sub Validazione_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Validazione.Click
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        ' Running a validation by hand also turns on automatic validation on the editor form and
        ' leaves it on.
        If Not frmDeviceEditor.AutomaticValidationIsEnabled.Checked Then
            frmDeviceEditor.AutomaticValidationIsEnabled.Checked = True
        End If

        ' Each kind has its own validator over the whole grid, followed by a reload of the current
        ' record. For a code outside 0 to 3, only the checkbox is changed.
        Select Case _codTipo
            Case 0 'Assi
                ValidaRecordArray(ARRAY_ALL)
                CambiaRecordSecco()
            Case 1 'Curve
                ValidaMultipleLookupNoOCU(ARRAY_ALL)
                CambiaRecordSecco()
            Case 2 'Mappe
                ValidazioneMappe(ARRAY_ALL)
                CambiaRecordSecco()
            Case 3 'Cuboidi
                CheckValidoCuboid(ARRAY_ALL)
                CambiaRecordSecco()
        End Select

    End Sub

End Class
End Namespace
