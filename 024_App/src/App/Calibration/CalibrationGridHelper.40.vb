' Rebuilds the relations tree shown for one object of a calibration, and marks where its scaling
' lines differ from the matching object in the comparison calibration. RebuildRelationsTree clears
' the calibration menu's root node and labels it with the object's identifier and tooltip. It then
' adds up to three sections: a content section with the variable and breakpoint scalings, an
' arrays section for object types 60 and 61, and a groups section that is always added. All data
' comes from the shared AppState.CalibrationGlobals state. The counterpart object is located first
' through ComparisonHelpers.FindComparedObject so that each scaling line can be styled as matching
' or differing, and the tree control is refreshed once at the end.
Namespace App.Calibration
Partial Friend Module CalibrationGridHelper
    ''' <summary>
    ''' e selects the calibration in Calibrations and CalibrationMenus, and m selects the object
    ''' inside that calibration's OGGETTI_ARRAY. Both must be valid indexes, because every branch
    ''' below reads Calibrations(e).OGGETTI_ARRAY(m) without any check. The method fills the
    ''' existing RootNode in place rather than building a new tree.
    ''' </summary>
    Public Sub RebuildRelationsTree(ByVal e As Integer, ByVal m As Integer)

        ' w is the calibration that the comparison runs against. The compared object is looked up
        ' in Calibrations(w), so w is only read below when oggetto_idx is not -1.
        Dim w As Integer = AppState.CalibrationGlobals.Calibrations(e).finestra_confronto
        Dim oggetto_idx As Integer

        ' oggetto_idx comes back from this call as the index of the counterpart object in
        ' calibration w. Every later check treats -1 as "no counterpart", which makes every
        ' scaling line take the neutral f_s_ style.
        Dim ret As Boolean = Global.Calibration.Comparison.ComparisonHelpers.FindComparedObject(e, False, m, oggetto_idx)

        ' Clearing first lets the method be called again for another object, or for the same one
        ' after an edit, without stacking duplicate sections under the root.
        AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Nodes.Clear()

        ' The display name and description arrays are indexed with LanguageId + 1, so a LanguageId
        ' of 0 reads element 1. The same offset is used for every localized text in this method.
        AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Cells(0).Text = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
        ' The root tooltip is built the same way as the per-array tooltips further down: same
        ' color value and the object's description as body text.
        Dim sr As New DevComponents.DotNetBar.SuperTooltipInfo
        sr.Color = CType(12, DevComponents.DotNetBar.eTooltipColor)
        sr.BodyText = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).DescrizioneOggetto(AppState.CalibrationGlobals.LanguageId + 1)
        AppState.CalibrationGlobals.CalibrationMenus(e).SuperTooltipProvider().SetSuperTooltip(AppState.CalibrationGlobals.CalibrationMenus(e).RootNode, sr)
        Dim xNewCell As DevComponents.Tree.Cell
        ' st_ is the base style for the root node. Its font is also the source that every other
        ' style copies its family and size from.
        Dim st_ As New DevComponents.Tree.ElementStyle


        st_.BackColor = System.Drawing.Color.White
        st_.BackColor2 = System.Drawing.Color.White
        st_.BackColorGradientAngle = 90
        st_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        st_.BorderBottomWidth = 1
        st_.BorderColor = System.Drawing.Color.DarkGray
        st_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        st_.BorderLeftWidth = 1
        st_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        st_.BorderRightWidth = 1
        st_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        st_.BorderTopWidth = 1
        st_.CornerDiameter = 4
        st_.CornerType = DevComponents.Tree.eCornerType.Rounded
        st_.Description = "BAse"
        st_.Name = "StilettoBase"
        st_.PaddingBottom = 3
        st_.PaddingLeft = 3
        st_.PaddingRight = 3
        st_.PaddingTop = 3
        st_.TextColor = System.Drawing.Color.Black
        ' The font family is checked with Presente_font before use. If it is not found, st_ keeps
        ' its default font, and the copies made below follow that default instead.
        Dim testostandard As String = "Arial"
        Dim f_st_, f_sh_, f_g_, f_s_, f_c_ As DevComponents.Tree.ElementStyle
        Dim test_ As String, test_i As String, test_g As String, test_f_ As String
        Dim nc_p, new_node_inout, nc_inp, nc_inpvar, nc_inpCL1 As DevComponents.Tree.Node
        Dim new_cell As DevComponents.Tree.Cell
        If CalneZa.FontModule.Presente_font(testostandard) Then
            Dim testFont As New System.Drawing.Font(testostandard, 10)
            ' The size comes from GetCustomFontSize for the current DisplayScale, so the tree text
            ' follows display scaling. The fixed-size font on the line above is not assigned to
            ' any style.
            Dim testFont1 As New System.Drawing.Font(testostandard, CalneZa.FontModule.GetCustomFontSize(AppState.CalibrationGlobals.DisplayScale))

            st_.Font = testFont1
        End If

        ' f_st_ (goldenrod gradient) is the header style for the content section and for each
        ' scaling label node such as variable, BP, BP1 and BP2.
        f_st_ = New DevComponents.Tree.ElementStyle
        f_st_.BackColor = System.Drawing.Color.LightGoldenrodYellow
        f_st_.BackColor2 = System.Drawing.Color.Goldenrod
        f_st_.BackColorGradientAngle = 90
        f_st_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        f_st_.BorderBottomWidth = 1
        f_st_.BorderColor = System.Drawing.Color.DarkGray
        f_st_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        f_st_.BorderLeftWidth = 1
        f_st_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        f_st_.BorderRightWidth = 1
        f_st_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        f_st_.BorderTopWidth = 1
        f_st_.CornerDiameter = 4
        f_st_.CornerType = DevComponents.Tree.eCornerType.Rounded
        f_st_.Description = "Orange"
        f_st_.Name = "StilettoVar"
        f_st_.PaddingBottom = 3
        f_st_.PaddingLeft = 3
        f_st_.PaddingRight = 3
        f_st_.PaddingTop = 3
        f_st_.TextColor = System.Drawing.Color.Black
        ' Each style gets its own new Font built from st_'s family and size, so the styles do not
        ' share one Font instance with the root style.
        f_st_.Font = New System.Drawing.Font(st_.Font.FontFamily, st_.Font.Size)
        ' f_sh_ (green gradient) is used for the arrays section header and for every array entry
        ' listed under it.
        f_sh_ = New DevComponents.Tree.ElementStyle
        f_sh_.BackColor = System.Drawing.Color.LightGreen
        f_sh_.BackColor2 = System.Drawing.Color.Green
        f_sh_.BackColorGradientAngle = 90
        f_sh_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        f_sh_.BorderBottomWidth = 1
        f_sh_.BorderColor = System.Drawing.Color.DarkGray
        f_sh_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        f_sh_.BorderLeftWidth = 1
        f_sh_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        f_sh_.BorderRightWidth = 1
        f_sh_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        f_sh_.BorderTopWidth = 1
        f_sh_.CornerDiameter = 4
        f_sh_.CornerType = DevComponents.Tree.eCornerType.Rounded
        f_sh_.Description = "Green"
        f_sh_.Name = "StilettoSH"
        f_sh_.PaddingBottom = 3
        f_sh_.PaddingLeft = 3
        f_sh_.PaddingRight = 3
        f_sh_.PaddingTop = 3
        f_sh_.TextColor = System.Drawing.Color.Black
        f_sh_.Font = New System.Drawing.Font(st_.Font.FontFamily, st_.Font.Size)
        ' f_g_ (yellow gradient) is used for the groups section header and for each group entry.
        f_g_ = New DevComponents.Tree.ElementStyle
        f_g_.BackColor = System.Drawing.Color.LightYellow
        f_g_.BackColor2 = System.Drawing.Color.Yellow
        f_g_.BackColorGradientAngle = 90
        f_g_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        f_g_.BorderBottomWidth = 1
        f_g_.BorderColor = System.Drawing.Color.DarkGray
        f_g_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        f_g_.BorderLeftWidth = 1
        f_g_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        f_g_.BorderRightWidth = 1
        f_g_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        f_g_.BorderTopWidth = 1
        f_g_.CornerDiameter = 4
        f_g_.CornerType = DevComponents.Tree.eCornerType.Rounded
        f_g_.Description = "Green"
        f_g_.Name = "StilettoG"
        f_g_.PaddingBottom = 3
        f_g_.PaddingLeft = 3
        f_g_.PaddingRight = 3
        f_g_.PaddingTop = 3
        f_g_.TextColor = System.Drawing.Color.Black
        f_g_.Font = New System.Drawing.Font(st_.Font.FontFamily, st_.Font.Size)
        ' f_s_ (cyan gradient) marks a scaling value that either has nothing to compare against or
        ' compares equal to the counterpart's text.
        f_s_ = New DevComponents.Tree.ElementStyle
        f_s_.BackColor = System.Drawing.Color.LightCyan
        f_s_.BackColor2 = System.Drawing.Color.Cyan
        f_s_.BackColorGradientAngle = 90
        f_s_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        f_s_.BorderBottomWidth = 1
        f_s_.BorderColor = System.Drawing.Color.DarkGray
        f_s_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        f_s_.BorderLeftWidth = 1
        f_s_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        f_s_.BorderRightWidth = 1
        f_s_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        f_s_.BorderTopWidth = 1
        f_s_.CornerDiameter = 4
        f_s_.CornerType = DevComponents.Tree.eCornerType.Rounded
        f_s_.Description = "Green"
        f_s_.Name = "StilettoS"
        f_s_.PaddingBottom = 3
        f_s_.PaddingLeft = 3
        f_s_.PaddingRight = 3
        f_s_.PaddingTop = 3
        f_s_.TextColor = System.Drawing.Color.Black
        f_s_.Font = New System.Drawing.Font(st_.Font.FontFamily, st_.Font.Size)
        ' f_c_ (coral gradient) marks a scaling value whose formatted text differs from the
        ' counterpart's.
        f_c_ = New DevComponents.Tree.ElementStyle
        f_c_.BackColor = System.Drawing.Color.LightCoral
        f_c_.BackColor2 = System.Drawing.Color.Coral
        f_c_.BackColorGradientAngle = 90
        f_c_.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        f_c_.BorderBottomWidth = 1
        f_c_.BorderColor = System.Drawing.Color.DarkGray
        f_c_.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        f_c_.BorderLeftWidth = 1
        f_c_.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        f_c_.BorderRightWidth = 1
        f_c_.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        f_c_.BorderTopWidth = 1
        f_c_.CornerDiameter = 4
        f_c_.CornerType = DevComponents.Tree.eCornerType.Rounded
        f_c_.Description = "Green"
        f_c_.Name = "StilettoS"
        f_c_.PaddingBottom = 3
        f_c_.PaddingLeft = 3
        f_c_.PaddingRight = 3
        f_c_.PaddingTop = 3
        f_c_.TextColor = System.Drawing.Color.Black
        f_c_.Font = New System.Drawing.Font(st_.Font.FontFamily, st_.Font.Size)
        ' ApplyRedBorderStyle runs after all of f_c_'s own settings, so anything it sets overrides
        ' the values assigned just above.
        ApplyRedBorderStyle(f_c_)

        AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Style = st_

        ' test_ and test_i are produced by the Signed flag of each object, and each is passed to
        ' Scaling.Show for its own side. The edited object's text and the counterpart's text are
        ' therefore each rendered with their own signedness before they are compared.
        If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).Signed Then
            test_ = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_SIGNED", Nothing)
        Else
            test_ = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
        End If
        ' test_i stays empty when there is no counterpart. It is only passed to Show inside
        ' branches that already require oggetto_idx to be greater than -1.
        test_i = ""
        If oggetto_idx > -1 Then
            If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).Signed Then
                test_i = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_SIGNED", Nothing)
            Else
                test_i = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_UNSIGNED", Nothing)
            End If
        End If


        ' new_node_inout is the content section. It is attached to the root only in the tipondim 1
        ' or 2 branch or in the tipo = 1 branch. Any other object gets no content section, even
        ' though the node is built here.
        new_node_inout = New DevComponents.Tree.Node
        new_node_inout.DragDropEnabled = False


        new_node_inout.Style = f_st_
        xNewCell = New DevComponents.Tree.Cell
        xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_CONTENT", Nothing)


        new_node_inout.Expanded = True

        new_node_inout.Cells.Add(xNewCell)

        ' tipondim 1 and 2 select objects with one or two breakpoint axes. For these objects the
        ' tree shows breakpoint lines, with a second axis only when tipondim is 2.
        If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 1 Or AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 2 Then
            AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Nodes.Add(new_node_inout)
            ' With AsseCondiviso set, only a single BP line built from the object's own riga(3) is
            ' shown, and no variable line is added.
            If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).AsseCondiviso Then

                Dim rigadb As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(3)

                test_g = rigadb.Scaling.Show(test_, ",")
                rigadb = Nothing
                nc_p = New DevComponents.Tree.Node
                nc_p.DragDropEnabled = False


                nc_p.Style = f_st_

                xNewCell = New DevComponents.Tree.Cell
                xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP", Nothing)
                nc_p.Expanded = True
                nc_p.Cells.Add(xNewCell)

                new_node_inout.Nodes.Add(nc_p)
                nc_inp = New DevComponents.Tree.Node
                nc_inp.DragDropEnabled = False

                ' Styling rule, repeated for every scaling line below: there is no counterpart, or
                ' the two objects differ in tipondim, gives f_s_. Otherwise the counterpart's
                ' matching riga is formatted and compared as text. For example, if the two strings
                ' differ by a single character, StrComp returns a nonzero value and the line gets
                ' f_c_; identical strings give 0 and f_s_.
                If oggetto_idx = -1 Then
                    nc_inp.Style = f_s_
                Else
                    If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                        nc_inp.Style = f_s_
                    Else
                        ' The counterpart row is read from Calibrations(w), not from
                        ' Calibrations(e). The riga index used here must stay the same as the one
                        ' used for test_g, or the comparison would set unrelated rows against each
                        ' other.
                        Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).riga(3)

                        test_f_ = rigadb_f_.Scaling.Show(test_i, ",")
                        If StrComp(test_g, test_f_) = 0 Then
                            nc_inp.Style = f_s_
                        Else
                            nc_inp.Style = f_c_
                        End If
                        rigadb_f_ = Nothing
                    End If

                End If
                new_cell = New DevComponents.Tree.Cell()
                new_cell.Text = test_g
                nc_inp.Expanded = True
                nc_inp.Cells.Add(new_cell)
                nc_p.Nodes.Add(nc_inp)
            Else


                ' For objects without AsseCondiviso, the first line is the variable scaling taken
                ' from riga(2). It is followed by one or two breakpoint lines, depending on
                ' tipondim.
                Dim rigadb As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(2)

                test_g = rigadb.Scaling.Show(test_, ",")
                rigadb = Nothing


                nc_p = New DevComponents.Tree.Node
                nc_p.DragDropEnabled = False


                nc_p.Style = f_st_
                xNewCell = New DevComponents.Tree.Cell
                xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_VARIABLE", Nothing)
                nc_p.Expanded = True
                nc_p.Cells.Add(xNewCell)
                ' The variable line is checked against the counterpart's riga(2), using the same
                ' three-way rule as the BP line above.
                nc_inpvar = New DevComponents.Tree.Node
                nc_inpvar.DragDropEnabled = False
                If oggetto_idx = -1 Then
                    nc_inpvar.Style = f_s_
                Else
                    If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                        nc_inpvar.Style = f_s_
                    Else
                        Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).riga(2)

                        test_f_ = rigadb_f_.Scaling.Show(test_i, ",")

                        If StrComp(test_g, test_f_) = 0 Then
                            nc_inpvar.Style = f_s_
                        Else
                            nc_inpvar.Style = f_c_
                        End If
                        rigadb_f_ = Nothing
                    End If

                End If
                new_cell = New DevComponents.Tree.Cell()
                new_cell.Text = test_g
                nc_inpvar.Expanded = True
                nc_inpvar.Cells.Add(new_cell)
                nc_p.Nodes.Add(nc_inpvar)

                new_node_inout.Nodes.Add(nc_p)


                ' With ArrayConAssiCondivisi set, the breakpoint scalings do not come from this
                ' object's own rows. They are read from riga(3) of the axis objects that
                ' Bp1SharedAxes_Index, and Bp2SharedAxes_Index when tipondim is 2, point to within
                ' the same calibration.
                If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).ArrayConAssiCondivisi Then

                    Dim bpdb As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).Bp1SharedAxes_Index).riga(3)

                    test_g = bpdb.Scaling.Show(test_, ",")
                    bpdb = Nothing

                    nc_inp = New DevComponents.Tree.Node
                    nc_inp.DragDropEnabled = False

                    nc_inp.Style = f_st_
                    new_cell = New DevComponents.Tree.Cell()
                    ' A one-axis object labels its only axis BP. A two-axis object labels the
                    ' first axis BP1, so that BP2 can follow below.
                    If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 1 Then
                        new_cell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        new_cell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If

                    nc_inp.Expanded = True
                    nc_inp.Cells.Add(new_cell)


                    nc_inpCL1 = New DevComponents.Tree.Node
                    nc_inpCL1.DragDropEnabled = False

                    If oggetto_idx = -1 Then
                        nc_inpCL1.Style = f_s_
                    Else
                        If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                            nc_inpCL1.Style = f_s_
                        Else
                            ' The counterpart side follows its own Bp1SharedAxes_Index inside
                            ' calibration w. The two sides can therefore point at different axis
                            ' objects while still being compared by formatted text.
                            Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).Bp1SharedAxes_Index).riga(3)

                            test_f_ = rigadb_f_.Scaling.Show(test_i, ",")
                            If StrComp(test_g, test_f_) = 0 Then

                                nc_inpCL1.Style = f_s_
                            Else
                                nc_inpCL1.Style = f_c_
                            End If
                            rigadb_f_ = Nothing
                        End If

                    End If

                    new_cell = New DevComponents.Tree.Cell()
                    new_cell.Text = test_g
                    nc_inpCL1.Expanded = True
                    nc_inpCL1.Cells.Add(new_cell)
                    nc_inp.Nodes.Add(nc_inpCL1)

                    new_node_inout.Nodes.Add(nc_inp)

                    ' The second shared axis is added only for two-axis objects, and it is always
                    ' compared through the counterpart's Bp2SharedAxes_Index.
                    If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 2 Then


                        Dim bp1db As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).Bp2SharedAxes_Index).riga(3)

                        test_g = bp1db.Scaling.Show(test_, ",")
                        bp1db = Nothing

                        nc_p = New DevComponents.Tree.Node
                        nc_p.DragDropEnabled = False

                        nc_p.Style = f_st_
                        xNewCell = New DevComponents.Tree.Cell
                        xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP2", Nothing)
                        nc_p.Expanded = True
                        nc_p.Cells.Add(xNewCell)
                        nc_inp = New DevComponents.Tree.Node
                        nc_inp.DragDropEnabled = False

                        If oggetto_idx = -1 Then
                            nc_inp.Style = f_s_
                        Else
                            If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                                nc_inp.Style = f_s_
                            Else
                                ' As with BP1, the counterpart's axis object is resolved through
                                ' its own shared-axis index within calibration w.
                                Dim riga_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).Bp2SharedAxes_Index).riga(3)

                                test_f_ = riga_.Scaling.Show(test_i, ",")

                                If StrComp(test_g, test_f_) = 0 Then
                                    nc_inp.Style = f_s_
                                Else
                                    nc_inp.Style = f_c_
                                End If
                                riga_ = Nothing
                            End If

                        End If
                        new_cell = New DevComponents.Tree.Cell()
                        new_cell.Text = test_g
                        nc_inp.Expanded = True
                        nc_inp.Cells.Add(new_cell)
                        nc_p.Nodes.Add(nc_inp)

                        new_node_inout.Nodes.Add(nc_p)

                    End If
                Else

                    ' Without shared axes, the breakpoints come from the object's own rows:
                    ' riga(3) for the first axis and riga(4) for the second.
                    rigadb = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(3)

                    test_g = rigadb.Scaling.Show(test_, ",")
                    rigadb = Nothing
                    nc_p = New DevComponents.Tree.Node
                    nc_p.DragDropEnabled = False
                    nc_p.Style = f_st_
                    new_cell = New DevComponents.Tree.Cell()
                    If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 1 Then
                        new_cell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP", Nothing)
                    Else
                        new_cell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP1", Nothing)
                    End If
                    nc_p.Expanded = True
                    nc_p.Cells.Add(new_cell)
                    nc_inpCL1 = New DevComponents.Tree.Node
                    nc_inpCL1.DragDropEnabled = False


                    If oggetto_idx = -1 Then
                        nc_inpCL1.Style = f_s_
                    Else
                        If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                            nc_inpCL1.Style = f_s_
                        Else
                            Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).riga(3)

                            test_f_ = rigadb_f_.Scaling.Show(test_i, ",")
                            If StrComp(test_g, test_f_) = 0 Then

                                nc_inpCL1.Style = f_s_
                            Else
                                nc_inpCL1.Style = f_c_
                            End If
                            rigadb_f_ = Nothing
                        End If

                    End If

                    new_cell = New DevComponents.Tree.Cell()
                    new_cell.Text = test_g
                    nc_inpCL1.Expanded = True
                    nc_inpCL1.Cells.Add(new_cell)
                    nc_p.Nodes.Add(nc_inpCL1)
                    new_node_inout.Nodes.Add(nc_p)

                    ' Only two-axis objects get the BP2 line taken from riga(4). A one-axis object
                    ' stops after the single BP line.
                    If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim = 2 Then

                        Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(4)

                        test_g = rigadb_f_.Scaling.Show(test_, ",")
                        rigadb_f_ = Nothing
                        nc_p = New DevComponents.Tree.Node
                        nc_p.DragDropEnabled = False

                        nc_p.Style = f_st_
                        xNewCell = New DevComponents.Tree.Cell
                        xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_BP2", Nothing)
                        nc_p.Expanded = True
                        nc_p.Cells.Add(xNewCell)

                        nc_inp = New DevComponents.Tree.Node
                        nc_inp.DragDropEnabled = False

                        If oggetto_idx = -1 Then
                            nc_inp.Style = f_s_
                        Else
                            If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                                nc_inp.Style = f_s_
                            Else
                                ' The counterpart's second axis is read from its riga(4), so it
                                ' lines up with the riga(4) used for test_g.
                                Dim bp2db As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).riga(4)


                                test_f_ = bp2db.Scaling.Show(test_i, ",")

                                If StrComp(test_g, test_f_) = 0 Then
                                    nc_inp.Style = f_s_
                                Else
                                    nc_inp.Style = f_c_
                                End If
                                bp2db = Nothing
                            End If

                        End If
                        new_cell = New DevComponents.Tree.Cell()
                        new_cell.Text = test_g
                        nc_inp.Expanded = True
                        nc_inp.Cells.Add(new_cell)
                        nc_p.Nodes.Add(nc_inp)
                        new_node_inout.Nodes.Add(nc_p)

                    End If

                End If


            End If
        Else
            ' Objects that are neither one- nor two-axis get a content section only when tipo is
            ' 1. In that case it holds just the variable line from riga(2), compared by the same
            ' rule as above.
            If AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipo = 1 Then
                AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Nodes.Add(new_node_inout)

                Dim rigadb As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).riga(2)

                test_g = rigadb.Scaling.Show(test_, ",")
                rigadb = Nothing
                nc_p = New DevComponents.Tree.Node
                nc_p.DragDropEnabled = False


                nc_p.Style = f_st_
                xNewCell = New DevComponents.Tree.Cell
                xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_VARIABLE", Nothing)
                nc_p.Expanded = True
                nc_p.Cells.Add(xNewCell)
                nc_inp = New DevComponents.Tree.Node
                nc_inp.DragDropEnabled = False

                If oggetto_idx = -1 Then
                    nc_inp.Style = f_s_
                Else
                    If AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).tipondim <> AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipondim Then
                        nc_inp.Style = f_s_
                    Else
                        Dim rigadb_f_ As CalneZa.RigaClass = AppState.CalibrationGlobals.Calibrations(w).OGGETTI_ARRAY(oggetto_idx).riga(2)


                        test_f_ = rigadb_f_.Scaling.Show(test_i, ",")

                        If StrComp(test_g, test_f_) = 0 Then
                            nc_inp.Style = f_s_
                        Else
                            nc_inp.Style = f_c_
                        End If
                        rigadb_f_ = Nothing
                    End If
                End If
                new_cell = New DevComponents.Tree.Cell()
                new_cell.Text = test_g
                nc_inp.Expanded = True
                nc_inp.Cells.Add(new_cell)
                nc_p.Nodes.Add(nc_inp)

                new_node_inout.Nodes.Add(nc_p)

            End If
        End If

        ' Object types 60 and 61 get an extra arrays section. It lists every array object whose
        ' axis object has the same FactoryName as this object.
        Select Case AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).tipo
            Case 60, 61

                Dim new_node_arr, new_test_arr As DevComponents.Tree.Node
                new_node_arr = New DevComponents.Tree.Node
                new_node_arr.DragDropEnabled = False


                new_node_arr.Style = f_sh_
                xNewCell = New DevComponents.Tree.Cell()
                xNewCell.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_ARRAYS", Nothing)


                new_node_arr.Expanded = True

                new_node_arr.Cells.Add(xNewCell)

                AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Nodes.Add(new_node_arr)
                'add array

                Dim i As Integer
                ' The scan covers indexes 1 through num_oggetti inclusive, so index 0 of
                ' OGGETTI_ARRAY is never visited.
                For i = 1 To AppState.CalibrationGlobals.Calibrations(e).num_oggetti


                    Select Case AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).tipo
                        ' Types 62, 64 and 67 are matched through their first shared axis only,
                        ' via Bp1SharedAxes_Index.
                        Case 62, 64, 67

                            Dim z_ As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).Bp1SharedAxes_Index)
                            ' Matching is done by FactoryName, not by index. An array is listed
                            ' when the object its Bp1SharedAxes_Index points to has the same
                            ' FactoryName as object m.
                            If z_.FactoryName = CType(CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), CalneZa.OggettoDescrittoreClass), CalneZa.OggettoDescrittoreClass).FactoryName Then
                                new_test_arr = New DevComponents.Tree.Node
                                new_test_arr.DragDropEnabled = False

                                ' Array entries reuse f_sh_ and get a tooltip with the array's
                                ' description, just like the root node.
                                new_test_arr.Style = f_sh_
                                new_cell = New DevComponents.Tree.Cell()
                                new_cell.Text = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                Dim sr_ As New DevComponents.DotNetBar.SuperTooltipInfo
                                sr_.Color = CType(12, DevComponents.DotNetBar.eTooltipColor)
                                sr_.BodyText = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DescrizioneOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                AppState.CalibrationGlobals.CalibrationMenus(e).SuperTooltipProvider().SetSuperTooltip(new_test_arr, sr_)
                                new_test_arr.Cells.Add(new_cell)

                                new_node_arr.Nodes.Add(new_test_arr)
                            End If
                        ' Types 63, 65 and 68 are checked on both shared axes, independently of
                        ' each other.
                        Case 63, 65, 68

                            Dim z_ As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).Bp1SharedAxes_Index)
                            If z_.FactoryName = CType(CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), CalneZa.OggettoDescrittoreClass), CalneZa.OggettoDescrittoreClass).FactoryName Then
                                new_test_arr = New DevComponents.Tree.Node
                                new_test_arr.DragDropEnabled = False


                                new_test_arr.Style = f_sh_
                                new_cell = New DevComponents.Tree.Cell()
                                new_cell.Text = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                Dim sr_ As New DevComponents.DotNetBar.SuperTooltipInfo
                                sr_.Color = CType(12, DevComponents.DotNetBar.eTooltipColor)
                                sr_.BodyText = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DescrizioneOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                AppState.CalibrationGlobals.CalibrationMenus(e).SuperTooltipProvider().SetSuperTooltip(new_test_arr, sr_)
                                new_test_arr.Cells.Add(new_cell)

                                new_node_arr.Nodes.Add(new_test_arr)
                            End If

                            ' The second check is not exclusive with the first. If both
                            ' Bp1SharedAxes_Index and Bp2SharedAxes_Index point to objects with
                            ' this FactoryName, the same array is added twice with identical text.
                            Dim z1_ As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).Bp2SharedAxes_Index)
                            If z1_.FactoryName = CType(CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), CalneZa.OggettoDescrittoreClass), CalneZa.OggettoDescrittoreClass).FactoryName Then
                                new_test_arr = New DevComponents.Tree.Node
                                new_test_arr.DragDropEnabled = False


                                new_test_arr.Style = f_sh_
                                new_cell = New DevComponents.Tree.Cell()
                                new_cell.Text = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                Dim sr_ As New DevComponents.DotNetBar.SuperTooltipInfo
                                sr_.Color = CType(12, DevComponents.DotNetBar.eTooltipColor)
                                sr_.BodyText = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(i).DescrizioneOggetto(AppState.CalibrationGlobals.LanguageId + 1)
                                AppState.CalibrationGlobals.CalibrationMenus(e).SuperTooltipProvider().SetSuperTooltip(new_test_arr, sr_)
                                new_test_arr.Cells.Add(new_cell)

                                new_node_arr.Nodes.Add(new_test_arr)
                            End If


                    End Select

                Next i
            Case Else
        End Select
        ' The groups section is added for every object, whatever its type. The header appears even
        ' when no group entry follows.
        Dim new_node_g, new_test_g As DevComponents.Tree.Node
        Dim xNewCell_1 As DevComponents.Tree.Cell
        Dim group_idx As Integer
        new_node_g = New DevComponents.Tree.Node
        new_node_g.DragDropEnabled = False


        new_node_g.Style = f_g_
        xNewCell_1 = New DevComponents.Tree.Cell
        xNewCell_1.Text = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "RELATIONS_GROUPS", Nothing)


        new_node_g.Expanded = True

        new_node_g.Cells.Add(xNewCell_1)

        AppState.CalibrationGlobals.CalibrationMenus(e).RootNode.Nodes.Add(new_node_g)
        ' groupNList holds indexes into GRUPPI_ARRAY, and only entries greater than 0 produce a
        ' node. For example, a list of {0, 3, 5} yields two entries, named from GRUPPI_ARRAY(3)
        ' and GRUPPI_ARRAY(5).
        For Each group_idx In AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m).groupNList
            If group_idx > 0 Then
                new_test_g = New DevComponents.Tree.Node
                new_test_g.DragDropEnabled = False


                new_test_g.Style = f_g_

                new_cell = New DevComponents.Tree.Cell()
                new_cell.Text = AppState.CalibrationGlobals.Calibrations(e).GRUPPI_ARRAY(group_idx).nome(AppState.CalibrationGlobals.LanguageId + 1)
                xNewCell_1 = new_cell
                new_test_g.Cells.Add(xNewCell_1)

                new_node_g.Nodes.Add(new_test_g)

            End If

        Next
        ' The tree control is refreshed once, after every section is in place, so the rebuilt
        ' nodes and styles are redrawn together.
        AppState.CalibrationGlobals.CalibrationMenus(e).AlberoMappa.Refresh()
    End Sub

End Module
End Namespace
