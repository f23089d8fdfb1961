' Builds the relations tree shown in a calibration editor for one object, and colours parts of it
' by comparing that object with its paired object in a comparison window. BuildRelationTree reads
' the object's descriptor from AppState.CalibrationParams and asks CompareLogic.CompareObjectAt
' for the paired index. It then rebuilds the children of the editor's RootNode from scratch.
' Content nodes show the object's variable and breakpoint rows as text, and each value node gets a
' cyan "same" or coral "diff" style depending on whether the matching text of the paired object is
' identical. Array objects that share axes with this object and the groups it belongs to are
' listed after the content, and the tree control is refreshed last.
Imports CalneZa
Imports Nevron.Chart
Imports Nevron.Chart.WinForm.Controls
Imports Nevron.Chart.Windows
Imports Nevron.GraphicsCore
Imports Hook
Imports Nevron.Chart.WinForm
Imports AppContext
Imports Localization
Imports CalibrationCompare

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' e selects the editor window and its row of CalibrationParams, and m selects the object
    ''' within that row. Each call replaces every child of the root node, so the method can be
    ''' called again whenever the shown object or the comparison changes.
    ''' </summary>
    Public Sub BuildRelationTree(ByVal e As Integer, ByVal m As Integer)
        ' Index of the window the object is compared against. Every lookup of the paired object
        ' below uses this as the first index, not e.
        Dim finestra_confronto As Integer = AppState.GridStates(e).finestra_confronto
        Dim IndiceAccoppiato As Integer
        ' CompareObjectAt leaves the paired object's index in IndiceAccoppiato. The code below
        ' treats -1 as "no pair" and any larger value as a second index into
        ' CalibrationParams(finestra_confronto, ...).
        Dim ritorno As Boolean = CompareLogic.CompareObjectAt(e, False, m, IndiceAccoppiato)
        ' Clearing first keeps repeated calls from stacking old content, array and group nodes
        ' under the root.
        AppState.CalibEditors(e).RootNode.Nodes.Clear()
        ' Labels and descriptions are indexed by nlanguage + 1, so the language arrays are read
        ' one position past nlanguage; for example, nlanguage 0 reads element 1.
        AppState.CalibEditors(e).RootNode.Cells.Item(0).Text = AppState.CalibrationParams(e, m).DisplayIdentifierOggetto(AppState.nlanguage + 1)

        ' The tooltip on the root node shows the object's description in the same language as its
        ' label.
        Dim ST As New DevComponents.DotNetBar.SuperTooltipInfo
        ST.Color = DevComponents.DotNetBar.eTooltipColor.Gray
        ST.BodyText = AppState.CalibrationParams(e, m).DescrizioneOggetto(AppState.nlanguage + 1)
        AppState.CalibEditors(e).GetSuperTooltip().SetSuperTooltip(AppState.CalibEditors(e).RootNode, ST)

        ' Six styles are built on every call and shared by the nodes below: base for the root, var
        ' (gold) for heading nodes, sh (green) for the arrays section, gray (yellow) for groups,
        ' and same (cyan) and diff (coral) for compared value nodes.
        Dim stile_base As New DevComponents.Tree.ElementStyle()
        stile_base.BackColor = System.Drawing.Color.White
        stile_base.BackColor2 = System.Drawing.Color.White
        stile_base.BackColorGradientAngle = 90
        stile_base.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_base.BorderBottomWidth = 1
        stile_base.BorderColor = System.Drawing.Color.DarkGray
        stile_base.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_base.BorderLeftWidth = 1
        stile_base.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_base.BorderRightWidth = 1
        stile_base.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_base.BorderTopWidth = 1
        stile_base.CornerDiameter = 4
        stile_base.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_base.Description = "BAse"
        stile_base.Name = "StilettoBase"
        stile_base.PaddingBottom = 3
        stile_base.PaddingLeft = 3
        stile_base.PaddingRight = 3
        stile_base.PaddingTop = 3
        stile_base.TextColor = System.Drawing.Color.Black
        ' The base font is replaced only when Presente_font reports that this family is available.
        ' Its size comes from GetCustomFontSize, and otherwise stile_base keeps the Font the
        ' ElementStyle starts with.
        Dim LF As String = "Arial"
        If Presente_font(LF) Then
            Dim approx As System.Drawing.Font = New System.Drawing.Font(LF, 10)
            Dim ff As System.Drawing.Font = New System.Drawing.Font(LF, GetCustomFontSize())
            stile_base.Font = ff
        End If

        Dim stile_var As New DevComponents.Tree.ElementStyle()
        stile_var.BackColor = System.Drawing.Color.LightGoldenrodYellow
        stile_var.BackColor2 = System.Drawing.Color.Goldenrod
        stile_var.BackColorGradientAngle = 90
        stile_var.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_var.BorderBottomWidth = 1
        stile_var.BorderColor = System.Drawing.Color.DarkGray
        stile_var.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_var.BorderLeftWidth = 1
        stile_var.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_var.BorderRightWidth = 1
        stile_var.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_var.BorderTopWidth = 1
        stile_var.CornerDiameter = 4
        stile_var.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_var.Description = "Orange"
        stile_var.Name = "StilettoVar"
        stile_var.PaddingBottom = 3
        stile_var.PaddingLeft = 3
        stile_var.PaddingRight = 3
        stile_var.PaddingTop = 3
        stile_var.TextColor = System.Drawing.Color.Black
        ' Copying family and size from stile_base gives every style the same font as the root,
        ' including the custom size. The same copy is repeated for each style below, so stile_base
        ' must be fully built before them.
        stile_var.Font = New System.Drawing.Font(stile_base.Font.FontFamily, stile_base.Font.Size)

        Dim stile_sh As New DevComponents.Tree.ElementStyle()
        stile_sh.BackColor = System.Drawing.Color.LightGreen
        stile_sh.BackColor2 = System.Drawing.Color.Green
        stile_sh.BackColorGradientAngle = 90
        stile_sh.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_sh.BorderBottomWidth = 1
        stile_sh.BorderColor = System.Drawing.Color.DarkGray
        stile_sh.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_sh.BorderLeftWidth = 1
        stile_sh.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_sh.BorderRightWidth = 1
        stile_sh.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_sh.BorderTopWidth = 1
        stile_sh.CornerDiameter = 4
        stile_sh.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_sh.Description = "Green"
        stile_sh.Name = "StilettoSH"
        stile_sh.PaddingBottom = 3
        stile_sh.PaddingLeft = 3
        stile_sh.PaddingRight = 3
        stile_sh.PaddingTop = 3
        stile_sh.TextColor = System.Drawing.Color.Black
        stile_sh.Font = New System.Drawing.Font(stile_base.Font.FontFamily, stile_base.Font.Size)


        Dim stile_gray As New DevComponents.Tree.ElementStyle()
        stile_gray.BackColor = System.Drawing.Color.LightYellow
        stile_gray.BackColor2 = System.Drawing.Color.Yellow
        stile_gray.BackColorGradientAngle = 90
        stile_gray.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_gray.BorderBottomWidth = 1
        stile_gray.BorderColor = System.Drawing.Color.DarkGray
        stile_gray.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_gray.BorderLeftWidth = 1
        stile_gray.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_gray.BorderRightWidth = 1
        stile_gray.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_gray.BorderTopWidth = 1
        stile_gray.CornerDiameter = 4
        stile_gray.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_gray.Description = "Green"
        stile_gray.Name = "StilettoG"
        stile_gray.PaddingBottom = 3
        stile_gray.PaddingLeft = 3
        stile_gray.PaddingRight = 3
        stile_gray.PaddingTop = 3
        stile_gray.TextColor = System.Drawing.Color.Black
        stile_gray.Font = New System.Drawing.Font(stile_base.Font.FontFamily, stile_base.Font.Size)

        Dim stile_same As New DevComponents.Tree.ElementStyle()
        stile_same.BackColor = System.Drawing.Color.LightCyan
        stile_same.BackColor2 = System.Drawing.Color.Cyan
        stile_same.BackColorGradientAngle = 90
        stile_same.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_same.BorderBottomWidth = 1
        stile_same.BorderColor = System.Drawing.Color.DarkGray
        stile_same.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_same.BorderLeftWidth = 1
        stile_same.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_same.BorderRightWidth = 1
        stile_same.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_same.BorderTopWidth = 1
        stile_same.CornerDiameter = 4
        stile_same.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_same.Description = "Green"
        stile_same.Name = "StilettoS"
        stile_same.PaddingBottom = 3
        stile_same.PaddingLeft = 3
        stile_same.PaddingRight = 3
        stile_same.PaddingTop = 3
        stile_same.TextColor = System.Drawing.Color.Black
        stile_same.Font = New System.Drawing.Font(stile_base.Font.FontFamily, stile_base.Font.Size)


        ' stile_diff matches stile_same in layout and differs in its coral fill and in the border
        ' applied below, so a changed value stands out from an equal one.
        Dim stile_diff As New DevComponents.Tree.ElementStyle()
        stile_diff.BackColor = System.Drawing.Color.LightCoral
        stile_diff.BackColor2 = System.Drawing.Color.Coral
        stile_diff.BackColorGradientAngle = 90
        stile_diff.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        stile_diff.BorderBottomWidth = 1
        stile_diff.BorderColor = System.Drawing.Color.DarkGray
        stile_diff.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        stile_diff.BorderLeftWidth = 1
        stile_diff.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        stile_diff.BorderRightWidth = 1
        stile_diff.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        stile_diff.BorderTopWidth = 1
        stile_diff.CornerDiameter = 4
        stile_diff.CornerType = DevComponents.Tree.eCornerType.Rounded
        stile_diff.Description = "Green"
        stile_diff.Name = "StilettoS"
        stile_diff.PaddingBottom = 3
        stile_diff.PaddingLeft = 3
        stile_diff.PaddingRight = 3
        stile_diff.PaddingTop = 3
        stile_diff.TextColor = System.Drawing.Color.Black
        stile_diff.Font = New System.Drawing.Font(stile_base.Font.FontFamily, stile_base.Font.Size)
        ' ApplyRedBorderStyle is applied on top of the coral fill, so differing values get a
        ' border change as well as a colour.
        ApplyRedBorderStyle(stile_diff)

        AppState.CalibEditors(e).RootNode.Style = stile_base

        ' SignedLabel_D describes the shown object and SignedLabel_S the paired one. Each is
        ' appended to its row text, so a signed/unsigned mismatch alone makes two otherwise equal
        ' rows compare as different.
        Dim SignedLabel_D As String
        Dim SignedLabel_S As String
        If AppState.CalibrationParams(e, m).Signed Then
            SignedLabel_D = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_SIGNED", Nothing)
        Else
            SignedLabel_D = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
        End If

        SignedLabel_S = ""

        ' SignedLabel_S stays empty when there is no pair. It is only read in branches where
        ' IndiceAccoppiato is not -1, so the empty value never enters a comparison.
        If IndiceAccoppiato > -1 Then
            ' Read only when a pair exists, by indexing the comparison window with the paired
            ' index.
            If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).Signed Then
                SignedLabel_S = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_SIGNED", Nothing)
            Else
                SignedLabel_S = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
            End If
        End If

        ' name_node is the content heading. It is created in every case but attached to the root
        ' only in the tipondim 1/2 branch or the tipo 1 branch below, so other objects show no
        ' content section.
        Dim name_node As New DevComponents.Tree.Node()
        Dim cell As DevComponents.Tree.Cell
        ' Every node built in this method has DragDropEnabled set to False, so the tree is display
        ' only and its nodes cannot be dragged.
        name_node.DragDropEnabled = False
        name_node.Style = stile_var
        cell = New DevComponents.Tree.Cell()
        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_CONTENT", Nothing)
        ' Heading and value nodes are all created expanded, so the whole tree is open as soon as
        ' it is drawn.
        name_node.Expanded = True

        name_node.Cells.Add(cell)

        ' tipondim 1 and 2 both get breakpoint nodes, and 2 also gets a second one (BP2). The
        ' layout depends on whether the object itself uses shared axes (AsseCondiviso), refers to
        ' shared-axis objects (ArrayConAssiCondivisi), or carries its own breakpoint rows.
        If (AppState.CalibrationParams(e, m).tipondim = 1 Or AppState.CalibrationParams(e, m).tipondim = 2) Then
            AppState.CalibEditors(e).RootNode.Nodes.Add(name_node)

            'se ho assi condivisi prendo gli assi dal nodo 3
            If AppState.CalibrationParams(e, m).AsseCondiviso Then
                ' With AsseCondiviso only row 3 is shown, as a single BP node. No variable node is
                ' added in this branch.
                Dim r1 As RigaClass = AppState.CalibrationParams(e, m).riga(3)
                ' Row text is the four ParaDes values, each formatted by
                ' NUM_to_STRINGA_decimali_significativi with 3 and ".", joined by commas, then a
                ' space and the signed label. For example, formatted values "0", "10", "1.5" and
                ' "4" with the label "Signed" give "0,10,1.5,4 Signed". The comparisons below
                ' depend on both sides being built in exactly this shape.
                Dim str As String = NUM_to_STRINGA_decimali_significativi(r1.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes4, 3, ".") + " " + SignedLabel_D
                r1 = Nothing

                Dim BPnode As New DevComponents.Tree.Node()
                BPnode.DragDropEnabled = False
                BPnode.Style = stile_var
                cell = New DevComponents.Tree.Cell()
                cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP", Nothing)
                BPnode.Expanded = True
                BPnode.Cells.Add(cell)

                name_node.Nodes.Add(BPnode)

                Dim new_node_bp As New DevComponents.Tree.Node()
                new_node_bp.DragDropEnabled = False

                ' Style choice repeated for every value node: no pair gives "same", and a pair
                ' whose tipondim differs from this object's also gives "same", so a difference in
                ' shape is not flagged. Only when both shapes match is the paired text built and
                ' compared.
                If IndiceAccoppiato = -1 Then
                    new_node_bp.Style = stile_same
                Else
                    If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                        new_node_bp.Style = stile_same
                    Else
                        Dim r2 As RigaClass = AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).riga(3)
                        Dim str2 As String = NUM_to_STRINGA_decimali_significativi(r2.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes4, 3, ".") + " " + SignedLabel_S
                        ' StrComp returns 0 only for equal strings, so a difference in any
                        ' formatted value or in the signed label selects stile_diff.
                        If (StrComp(str, str2) = 0) Then
                            new_node_bp.Style = stile_same
                        Else
                            new_node_bp.Style = stile_diff
                        End If
                        r2 = Nothing
                    End If

                End If

                ' The shown text is always this object's string. The paired text only decides the
                ' style.
                cell = New DevComponents.Tree.Cell()
                cell.Text = str
                new_node_bp.Expanded = True
                new_node_bp.Cells.Add(cell)
                BPnode.Nodes.Add(new_node_bp)
            Else
                ' Without AsseCondiviso the variable row is row 2 of this object.
                Dim rv As RigaClass = AppState.CalibrationParams(e, m).riga(2)
                Dim str As String = NUM_to_STRINGA_decimali_significativi(rv.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(rv.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(rv.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(rv.ParaDes4, 3, ".") + " " + SignedLabel_D
                rv = Nothing

                Dim varnode As New DevComponents.Tree.Node()
                varnode.DragDropEnabled = False
                varnode.Style = stile_var
                cell = New DevComponents.Tree.Cell()
                cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_VARIABLE", Nothing)
                varnode.Expanded = True
                varnode.Cells.Add(cell)


                Dim new_node_var As New DevComponents.Tree.Node()
                new_node_var.DragDropEnabled = False


                If IndiceAccoppiato = -1 Then
                    new_node_var.Style = stile_same
                Else
                    If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                        new_node_var.Style = stile_same
                    Else
                        ' The paired side also reads row 2, so variable rows are compared row for
                        ' row.
                        Dim r3 As RigaClass = AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).riga(2)
                        Dim str3 As String = NUM_to_STRINGA_decimali_significativi(r3.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes4, 3, ".") + " " + SignedLabel_S
                        If (StrComp(str, str3) = 0) Then
                            new_node_var.Style = stile_same
                        Else
                            new_node_var.Style = stile_diff
                        End If
                        r3 = Nothing
                    End If
                End If

                cell = New DevComponents.Tree.Cell()
                cell.Text = str
                new_node_var.Expanded = True

                new_node_var.Cells.Add(cell)
                varnode.Nodes.Add(new_node_var)
                ' The variable node is added to name_node before any breakpoint node, so the
                ' content section reads variable first, then BP or BP1, then BP2.
                name_node.Nodes.Add(varnode)


                ' With ArrayConAssiCondivisi the breakpoints do not come from this object. They
                ' come from row 3 of the object at Bp1SharedAxes_Index, and for a second axis from
                ' the object at Bp2SharedAxes_Index, both in the same window e.
                If AppState.CalibrationParams(e, m).ArrayConAssiCondivisi Then
                    Dim r1 As RigaClass = AppState.CalibrationParams(e, AppState.CalibrationParams(e, m).Bp1SharedAxes_Index).riga(3)
                    ' str is reused here. The variable node already holds its own cell, so
                    ' overwriting str does not change the text it shows.
                    str = NUM_to_STRINGA_decimali_significativi(r1.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes4, 3, ".") + " " + SignedLabel_D
                    r1 = Nothing

                    Dim BPnode As New DevComponents.Tree.Node()
                    BPnode.DragDropEnabled = False
                    BPnode.Style = stile_var
                    cell = New DevComponents.Tree.Cell()
                    ' A single axis is labelled BP, and two axes are labelled BP1 and BP2.
                    If (AppState.CalibrationParams(e, m).tipondim = 1) Then
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If

                    BPnode.Expanded = True
                    BPnode.Cells.Add(cell)

                    Dim new_node_bp1 As New DevComponents.Tree.Node()
                    new_node_bp1.DragDropEnabled = False

                    If IndiceAccoppiato = -1 Then
                        new_node_bp1.Style = stile_same
                    Else
                        If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                            new_node_bp1.Style = stile_same
                        Else
                            ' The paired side is resolved the same way, through the paired
                            ' object's own Bp1SharedAxes_Index inside finestra_confronto, so axis
                            ' objects are compared by reference chain and not by equal index. For
                            ' example, if the pair at index 7 in window 2 has Bp1SharedAxes_Index
                            ' 3, row 3 of CalibrationParams(2, 3) is compared.
                            Dim r2 As RigaClass = AppState.CalibrationParams(finestra_confronto, AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).Bp1SharedAxes_Index).riga(3)
                            Dim str2 As String = NUM_to_STRINGA_decimali_significativi(r2.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes4, 3, ".") + " " + SignedLabel_S
                            If (StrComp(str, str2) = 0) Then
                                new_node_bp1.Style = stile_same
                            Else
                                new_node_bp1.Style = stile_diff
                            End If
                            r2 = Nothing
                        End If
                    End If

                    cell = New DevComponents.Tree.Cell()
                    cell.Text = str
                    new_node_bp1.Expanded = True
                    new_node_bp1.Cells.Add(cell)
                    BPnode.Nodes.Add(new_node_bp1)
                    name_node.Nodes.Add(BPnode)

                    ' The second axis exists only for tipondim 2.
                    If AppState.CalibrationParams(e, m).tipondim = 2 Then
                        Dim r3 As RigaClass = AppState.CalibrationParams(e, AppState.CalibrationParams(e, m).Bp2SharedAxes_Index).riga(3)
                        str = NUM_to_STRINGA_decimali_significativi(r3.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r3.ParaDes4, 3, ".") + " " + SignedLabel_D
                        r3 = Nothing
                        Dim bp2node As New DevComponents.Tree.Node()
                        bp2node.DragDropEnabled = False
                        bp2node.Style = stile_var
                        cell = New DevComponents.Tree.Cell()
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP2", Nothing)
                        bp2node.Expanded = True
                        bp2node.Cells.Add(cell)

                        Dim new_node_bp2 As New DevComponents.Tree.Node()
                        new_node_bp2.DragDropEnabled = False

                        If IndiceAccoppiato = -1 Then
                            new_node_bp2.Style = stile_same
                        Else
                            If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                                new_node_bp2.Style = stile_same
                            Else
                                ' The paired object's second axis is followed through its own
                                ' Bp2SharedAxes_Index in the comparison window, in the same way as
                                ' the first axis above.
                                Dim r4 As RigaClass = AppState.CalibrationParams(finestra_confronto, AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).Bp2SharedAxes_Index).riga(3)

                                Dim str4 As String = NUM_to_STRINGA_decimali_significativi(r4.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes4, 3, ".") + " " + SignedLabel_S
                                If (StrComp(str, str4) = 0) Then
                                    new_node_bp2.Style = stile_same
                                Else
                                    new_node_bp2.Style = stile_diff
                                End If
                                r4 = Nothing

                            End If
                        End If

                        cell = New DevComponents.Tree.Cell()
                        cell.Text = str
                        new_node_bp2.Expanded = True
                        new_node_bp2.Cells.Add(cell)
                        bp2node.Nodes.Add(new_node_bp2)
                        name_node.Nodes.Add(bp2node)
                    End If
                Else
                    ' Objects with their own axes keep breakpoints in row 3 for the first axis and
                    ' in row 4 for the second.
                    Dim r1 As RigaClass = AppState.CalibrationParams(e, m).riga(3)
                    str = NUM_to_STRINGA_decimali_significativi(r1.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r1.ParaDes4, 3, ".") + " " + SignedLabel_D
                    r1 = Nothing
                    Dim BPnode As New DevComponents.Tree.Node()
                    BPnode.DragDropEnabled = False
                    BPnode.Style = stile_var
                    cell = New DevComponents.Tree.Cell()
                    ' The label follows the same rule as in the shared-axis branch: BP for one
                    ' axis and BP1 when a BP2 node follows.
                    If (AppState.CalibrationParams(e, m).tipondim = 1) Then
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If

                    BPnode.Expanded = True
                    BPnode.Cells.Add(cell)

                    Dim new_node_bp1 As New DevComponents.Tree.Node()
                    new_node_bp1.DragDropEnabled = False

                    If IndiceAccoppiato = -1 Then
                        new_node_bp1.Style = stile_same
                    Else
                        If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                            new_node_bp1.Style = stile_same
                        Else
                            Dim r2 As RigaClass = AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).riga(3)
                            Dim str2 As String = NUM_to_STRINGA_decimali_significativi(r2.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes4, 3, ".") + " " + SignedLabel_S
                            If (StrComp(str, str2) = 0) Then
                                new_node_bp1.Style = stile_same
                            Else
                                new_node_bp1.Style = stile_diff
                            End If
                            r2 = Nothing
                        End If

                    End If

                    cell = New DevComponents.Tree.Cell()
                    cell.Text = str
                    new_node_bp1.Expanded = True
                    new_node_bp1.Cells.Add(cell)
                    BPnode.Nodes.Add(new_node_bp1)
                    name_node.Nodes.Add(BPnode)

                    If AppState.CalibrationParams(e, m).tipondim = 2 Then
                        ' Row 4 holds the second axis, and the paired side reads row 4 of the
                        ' paired object as well.
                        Dim r4 As RigaClass = AppState.CalibrationParams(e, m).riga(4)

                        str = NUM_to_STRINGA_decimali_significativi(r4.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes4, 3, ".") + " " + SignedLabel_D
                        r4 = Nothing
                        Dim bp2node As New DevComponents.Tree.Node()
                        bp2node.DragDropEnabled = False
                        bp2node.Style = stile_var
                        cell = New DevComponents.Tree.Cell()
                        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_BP2", Nothing)
                        bp2node.Expanded = True
                        bp2node.Cells.Add(cell)

                        Dim new_node_bp2 As New DevComponents.Tree.Node()
                        new_node_bp2.DragDropEnabled = False

                        If IndiceAccoppiato = -1 Then
                            new_node_bp2.Style = stile_same
                        Else
                            If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                                new_node_bp2.Style = stile_same
                            Else
                                Dim r5 As RigaClass = AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).riga(4)

                                Dim str5 As String = NUM_to_STRINGA_decimali_significativi(r5.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r5.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r5.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r5.ParaDes4, 3, ".") + " " + SignedLabel_S
                                If (StrComp(str, str5) = 0) Then
                                    new_node_bp2.Style = stile_same
                                Else
                                    new_node_bp2.Style = stile_diff
                                End If
                                r5 = Nothing
                            End If
                        End If

                        cell = New DevComponents.Tree.Cell()
                        cell.Text = str
                        new_node_bp2.Expanded = True
                        new_node_bp2.Cells.Add(cell)
                        bp2node.Nodes.Add(new_node_bp2)
                        name_node.Nodes.Add(bp2node)
                    End If

                End If
            End If

        Else
            ' Objects whose tipondim is neither 1 nor 2 get a content section only when tipo is 1.
            ' They then show only the variable row 2, with no breakpoint nodes.
            If AppState.CalibrationParams(e, m).tipo = 1 Then
                AppState.CalibEditors(e).RootNode.Nodes.Add(name_node)

                Dim r2 As RigaClass = AppState.CalibrationParams(e, m).riga(2)
                Dim str As String = NUM_to_STRINGA_decimali_significativi(r2.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r2.ParaDes4, 3, ".") + " " + SignedLabel_D
                r2 = Nothing
                Dim varnode As New DevComponents.Tree.Node()
                varnode.DragDropEnabled = False
                varnode.Style = stile_var
                cell = New DevComponents.Tree.Cell()
                cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_VARIABLE", Nothing)
                varnode.Expanded = True
                varnode.Cells.Add(cell)

                Dim new_node_var As New DevComponents.Tree.Node()
                new_node_var.DragDropEnabled = False

                If IndiceAccoppiato = -1 Then
                    new_node_var.Style = stile_same
                Else
                    If AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).tipondim <> AppState.CalibrationParams(e, m).tipondim Then
                        new_node_var.Style = stile_same
                    Else
                        Dim r4 As RigaClass = AppState.CalibrationParams(finestra_confronto, IndiceAccoppiato).riga(2)

                        Dim str4 As String = NUM_to_STRINGA_decimali_significativi(r4.ParaDes1, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes2, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes3, 3, ".") + "," + NUM_to_STRINGA_decimali_significativi(r4.ParaDes4, 3, ".") + " " + SignedLabel_S
                        If (StrComp(str, str4) = 0) Then
                            new_node_var.Style = stile_same
                        Else
                            new_node_var.Style = stile_diff
                        End If
                        r4 = Nothing
                    End If

                End If

                cell = New DevComponents.Tree.Cell()
                cell.Text = str
                new_node_var.Expanded = True
                new_node_var.Cells.Add(cell)
                varnode.Nodes.Add(new_node_var)
                name_node.Nodes.Add(varnode)
            End If

        End If

        ' Objects of tipo 60 or 61 also list, in a green Arrays section, each array object in the
        ' same window whose shared axis descriptor has this object's FactoryName.
        Select Case AppState.CalibrationParams(e, m).tipo
            Case 60, 61
                Dim arrays_node As New DevComponents.Tree.Node()
                arrays_node.DragDropEnabled = False
                arrays_node.Style = stile_sh
                cell = New DevComponents.Tree.Cell()
                cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_ARRAYS", Nothing)
                arrays_node.Expanded = True
                arrays_node.Cells.Add(cell)
                AppState.CalibEditors(e).RootNode.Nodes.Add(arrays_node)
                ' Objects are scanned from 1 to num_oggetti inclusive, so index 0 is never listed.
                ' With num_oggetti 0 the loop body never runs and the Arrays node stays empty.
                Dim num_oggetti As Integer = AppState.GridStates(e).num_oggetti
                For i As Integer = 1 To num_oggetti
                    Dim ret As OggettoDescrittoreClass
                    ret = AppState.CalibrationParams(e, i)
                    ' Tipo 62, 64 and 67 are checked on one axis (Bp1SharedAxes_Index), and 63, 65
                    ' and 68 on two.
                    Select Case AppState.CalibrationParams(e, i).tipo
                        Case 62, 64, 67
                            Dim ret2 As OggettoDescrittoreClass
                            ' Bp1SharedAxes_Index points to another object in window e, and that
                            ' object's descriptor is the one compared.
                            ret2 = AppState.CalibrationParams(e, AppState.CalibrationParams(e, i).Bp1SharedAxes_Index)
                            ' The match uses FactoryName equality, not index, so the referenced
                            ' axis object is identified by its name.
                            If ret2.FactoryName = AppState.CalibrationParams(e, m).FactoryName Then
                                Dim newNode As New DevComponents.Tree.Node()
                                newNode.DragDropEnabled = False
                                newNode.Style = stile_sh
                                cell = New DevComponents.Tree.Cell()
                                cell.Text = AppState.CalibrationParams(e, i).DisplayIdentifierOggetto(AppState.nlanguage + 1)
                                Dim ST_O As New DevComponents.DotNetBar.SuperTooltipInfo
                                ST_O.Color = DevComponents.DotNetBar.eTooltipColor.Gray
                                ST_O.BodyText = AppState.CalibrationParams(e, i).DescrizioneOggetto(AppState.nlanguage + 1)
                                AppState.CalibEditors(e).GetSuperTooltip().SetSuperTooltip(newNode, ST_O)
                                newNode.Cells.Add(cell)
                                arrays_node.Nodes.Add(newNode)
                            End If

                        Case 63, 65, 68
                            Dim ret2 As OggettoDescrittoreClass
                            ret2 = AppState.CalibrationParams(e, AppState.CalibrationParams(e, i).Bp1SharedAxes_Index)
                            If ret2.FactoryName = AppState.CalibrationParams(e, m).FactoryName Then

                                Dim newNode As New DevComponents.Tree.Node()
                                newNode.DragDropEnabled = False
                                newNode.Style = stile_sh
                                cell = New DevComponents.Tree.Cell()
                                cell.Text = AppState.CalibrationParams(e, i).DisplayIdentifierOggetto(AppState.nlanguage + 1)
                                Dim ST_O As New DevComponents.DotNetBar.SuperTooltipInfo
                                ST_O.Color = DevComponents.DotNetBar.eTooltipColor.Gray
                                ST_O.BodyText = AppState.CalibrationParams(e, i).DescrizioneOggetto(AppState.nlanguage + 1)
                                AppState.CalibEditors(e).GetSuperTooltip().SetSuperTooltip(newNode, ST_O)
                                newNode.Cells.Add(cell)
                                arrays_node.Nodes.Add(newNode)
                            End If

                            Dim ret3 As OggettoDescrittoreClass
                            ' The second axis is checked on its own. If both Bp1 and Bp2 resolve
                            ' to objects with this FactoryName, the same array object is listed
                            ' twice with the same label.
                            ret3 = AppState.CalibrationParams(e, AppState.CalibrationParams(e, i).Bp2SharedAxes_Index)
                            If ret3.FactoryName = AppState.CalibrationParams(e, m).FactoryName Then

                                Dim newNode As New DevComponents.Tree.Node()
                                newNode.DragDropEnabled = False
                                newNode.Style = stile_sh
                                cell = New DevComponents.Tree.Cell()
                                cell.Text = AppState.CalibrationParams(e, i).DisplayIdentifierOggetto(AppState.nlanguage + 1)
                                Dim ST_O As New DevComponents.DotNetBar.SuperTooltipInfo
                                ST_O.Color = DevComponents.DotNetBar.eTooltipColor.Gray
                                ST_O.BodyText = AppState.CalibrationParams(e, i).DescrizioneOggetto(AppState.nlanguage + 1)
                                AppState.CalibEditors(e).GetSuperTooltip().SetSuperTooltip(newNode, ST_O)
                                newNode.Cells.Add(cell)
                                arrays_node.Nodes.Add(newNode)
                            End If


                    End Select
                    ret = Nothing
                Next
        End Select


        ' The Groups section is added for every object, after the content and arrays sections,
        ' even when it ends up with no children.
        Dim group_node As New DevComponents.Tree.Node()
        group_node.DragDropEnabled = False
        group_node.Style = stile_gray
        cell = New DevComponents.Tree.Cell()
        cell.Text = LocalizationService.GetLocalizedText("frmWinEditor", "RELATIONS_GROUPS", Nothing)
        group_node.Expanded = True
        group_node.Cells.Add(cell)
        AppState.CalibEditors(e).RootNode.Nodes.Add(group_node)
        ' Entries of groupNList that are 0 or negative are skipped. Each positive entry is used as
        ' a second index into AppState.v for window e.
        For Each ng As Integer In AppState.CalibrationParams(e, m).groupNList
            If ng > 0 Then
                Dim varnode As New DevComponents.Tree.Node()
                varnode.DragDropEnabled = False
                varnode.Style = stile_gray
                cell = New DevComponents.Tree.Cell()
                ' The group name is read in the current language with the same nlanguage + 1
                ' offset as the labels above.
                cell.Text = AppState.v(e, ng).nome(AppState.nlanguage + 1)
                varnode.Cells.Add(cell)
                group_node.Nodes.Add(varnode)
            End If
        Next
        ' Refresh redraws the tree control once, after all nodes have been added.
        AppState.CalibEditors(e).AlberoMappa.Refresh()

    End Sub
End Module
End Namespace
