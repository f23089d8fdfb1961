' Builds the text shown in the calibration tree grid and edits the rows behind it, all reading the
' shared AppState.CalibrationGlobals. GetObjectTypeLabel maps an object's tipo code to a localized
' kind label, with width and axis suffixes. UpdateGroupCells starts at a group's tree and hands
' off to UpdateCellsRecursive, which writes a named cell on every node whose row key matches.
' ApplyCellStyleRecursive does the same walk and also colours the cell. ComputeScaleRange derives
' display limits and a step from a row's scaling, and FitNameToLength asks for a name that fits a
' length limit.
Imports CalneZa

Namespace App.Calibration
Partial Module CalibrationGridHelper
    ''' <summary>
    ''' Reads the tipo of row index_riga in group index_Gruppo and picks the label through a single
    ''' Select Case. The base label comes from the "frmWinEditor" language section. The Int8/UInt8
    ''' or Int16/UInt16 suffix, and any extra words, are added only when MaxRetries equals 1;
    ''' otherwise only the bare label is returned. Any code not listed returns an empty string.
    ''' </summary>
    Public Function GetObjectTypeLabel(ByVal index_Gruppo As Integer, ByVal index_riga As Integer) As String
        ' An index_Gruppo or index_riga outside the Calibrations or OGGETTI_ARRAY bounds throws
        ' here, before any case is chosen.
        Select Case AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).tipo
            ' These codes get no kind label: their text comes entirely from FormatObjectValue for
            ' the same group and row.
            Case 1, 6, 9, _
                12, 13, 14, 15, 16, 17, 18, 19, 20, _
                22, 23, 24, 25, 26, 27, 28, 29, 30
                Return FormatObjectValue(index_Gruppo, index_riga)
            ' Codes 60 (8-bit) and 61 (16-bit) use the SHAREDAXIS label; the Signed flag decides
            ' between the signed and unsigned suffix.
            Case 60
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "SHAREDAXIS", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                End If
                Return temp
            Case 61
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "SHAREDAXIS", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                End If
                Return temp
            ' Codes 2 (8-bit) and 4 (16-bit) produce the plain CURVE label with a width suffix.
            Case 2
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                End If
                Return temp
            Case 4
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                End If
                Return temp
            ' Codes 62 and 64 add the USESSHAREDAXIS words after the width. Example: code 64 with
            ' Signed False and MaxRetries 1 gives the CURVE text, then " UInt16", then a space and
            ' the USESSHAREDAXIS text.
            Case 62
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            Case 64
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            ' Codes 3 and 5 are the only ones that read ThreeD_type; when it is set, " - 3D" goes
            ' after the width suffix. It is kept in res and added at the return, so it is never
            ' added when MaxRetries is not 1.
            Case 3
                Dim res As String = ""
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)

                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).ThreeD_type Then
                        res = " - 3D"
                    End If
                End If

                Return temp + res
            Case 5
                Dim res As String = ""
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)

                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).ThreeD_type Then
                        res = " - 3D"
                    End If

                End If

                Return temp + res
            ' Codes 63 and 65 mirror 62 and 64 but start from the MAP label.
            Case 63
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            Case 65
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            ' Codes 7 and 67 add STEPPEDLINE to a CURVE label, and 67 also adds USESSHAREDAXIS.
            ' Both use only the 8-bit suffixes.
            Case 7
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "STEPPEDLINE", Nothing)
                End If
                Return temp
            Case 67
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "STEPPEDLINE", Nothing) + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            ' Codes 8 and 68 mirror 7 and 67 with the MAP label. Both are also 8-bit only.
            Case 8
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "STEPPEDLINE", Nothing)
                End If
                Return temp
            Case 68
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "STEPPEDLINE", Nothing) + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "USESSHAREDAXIS", Nothing)
                End If
                Return temp
            ' Codes 72 (8-bit) and 74 (16-bit) add NOAXIS to a CURVE label. Codes 73 and 75 do the
            ' same for MAP.
            Case 72
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return temp
            Case 74
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "CURVE", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return temp
            Case 73
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int8"
                    Else
                        temp = temp + " UInt8"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return temp
            Case 75
                Dim temp As String = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "MAP", Nothing)
                If AppState.CalibrationGlobals.MaxRetries = 1 Then
                    If AppState.CalibrationGlobals.Calibrations(index_Gruppo).OGGETTI_ARRAY(index_riga).Signed Then
                        temp = temp + " Int16"
                    Else
                        temp = temp + " UInt16"
                    End If
                    temp = temp + " " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "NOAXIS", Nothing)
                End If
                Return temp
            Case Else
                Return ""
        End Select


    End Function
    ''' <summary>
    ''' Entry point for rewriting one cell of a row in a group's tree. When no tooltip is given, the
    ''' value text is passed on as the tooltip, so matching nodes always get their tooltip rewritten
    ''' to either the tooltip or the value.
    ''' </summary>
    Public Sub UpdateGroupCells(ByVal index_Gruppo As Integer, ByVal index_riga As Integer, ByVal tipo_stringa As String, ByVal stringa_valore As String, Optional ByVal stringa_toolTip As String = Nothing)

        Dim actiControlText As String = stringa_valore

        If Not (stringa_toolTip Is Nothing) Then
            actiControlText = stringa_toolTip
        End If

        ' An empty tree is skipped. Otherwise only the first root node's descendants are searched;
        ' the root node itself is never compared.
        If AppState.CalibrationGlobals.CalibrationMenus(index_Gruppo).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then

            UpdateCellsRecursive(index_Gruppo, index_riga, AppState.CalibrationGlobals.CalibrationMenus(index_Gruppo).ElencoGruppiEOggettiTreeDEV.Nodes(0), tipo_stringa, stringa_valore, actiControlText)
        End If
    End Sub
    ''' <summary>
    ''' Depth-first walk of every descendant of operatore. Each node whose key is a Row with RowId
    ''' equal to index_riga gets the text, an optional tooltip, and the normal-style text and back
    ''' colours for the column named by tipo_stringa. Only RowId is matched, and index_Gruppo is
    ''' only passed along.
    ''' </summary>
    Public Sub ApplyCellStyleRecursive(ByVal index_Gruppo As Integer, ByVal index_riga As Integer, ByVal operatore As DevComponents.AdvTree.Node, ByVal tipo_stringa As String, ByVal stringa_valore As String, _
                             ByVal Color_Value As System.Drawing.Color, ByVal Back_Color As System.Drawing.Color, Optional ByVal stringa_toolTip As String = Nothing)

        For Each nd As DevComponents.AdvTree.Node In operatore.Nodes

            ' When DataKey is Nothing, myDK keeps its default value, and that value is what the
            ' Kind test below sees.
            Dim myDK As DescriptorReader.DescriptorLookup.GridRowKey = Nothing
            With myDK
                If nd.DataKey Is Nothing Then
                Else
                    myDK = DirectCast(nd.DataKey, DescriptorReader.DescriptorLookup.GridRowKey)
                End If


                If myDK.Kind = DescriptorReader.DescriptorLookup.NodeKind.Row Then

                    If myDK.RowId = index_riga Then

                        ' The cell is found by the column key string tipo_stringa, so the same
                        ' walk can update any column.
                        nd.Cells(tipo_stringa).Text = stringa_valore

                        If Not (stringa_toolTip Is Nothing) Then
                            nd.Tooltip = stringa_toolTip
                        End If
                        ' The colours are set on StyleNormal only, so other cell styles keep their
                        ' own colours.
                        nd.Cells(tipo_stringa).StyleNormal.TextColor = Color_Value
                        nd.Cells(tipo_stringa).StyleNormal.BackColor = Back_Color

                        If tipo_stringa = "cvalue" Then
                            ScriviCampoValue(index_Gruppo, index_riga)
                        End If

                    End If
                End If

                ' The walk recurses into every node, matched or not, so all nodes with this RowId
                ' anywhere in the subtree are updated, not just the first.
                ApplyCellStyleRecursive(index_Gruppo, index_riga, nd, tipo_stringa, stringa_valore, Color_Value, Back_Color, stringa_toolTip)

            End With
        Next
    End Sub

    Public Sub ScriviCampoValue(ByVal index_Gruppo As Integer, ByVal index_riga As Integer)

    End Sub


    ''' <summary>
    ''' Same walk as ApplyCellStyleRecursive but without colours: each Row node with RowId equal to
    ''' index_riga gets the new text in column tipo_stringa. A Nothing tooltip leaves the node's
    ''' current tooltip as it was.
    ''' </summary>
    Public Sub UpdateCellsRecursive(ByVal index_Gruppo As Integer, ByVal index_riga As Integer, ByVal operatore As DevComponents.AdvTree.Node, _
                                  ByVal tipo_stringa As String, ByVal stringa_valore As String, Optional ByVal stringa_toolTip As String = Nothing)


        For Each nd As DevComponents.AdvTree.Node In operatore.Nodes

            Dim myDK As DescriptorReader.DescriptorLookup.GridRowKey = Nothing

            If nd.DataKey Is Nothing Then
            Else
                myDK = DirectCast(nd.DataKey, DescriptorReader.DescriptorLookup.GridRowKey)
            End If

            If myDK.Kind = DescriptorReader.DescriptorLookup.NodeKind.Row Then
                ' The key is cast again from DataKey, which this branch has already shown to be
                ' non-null.
                Dim myDK1 As DescriptorReader.DescriptorLookup.GridRowKey = DirectCast(nd.DataKey, DescriptorReader.DescriptorLookup.GridRowKey)
                If myDK1.RowId = index_riga Then
                    nd.Cells(tipo_stringa).Text = stringa_valore

                    If Not (stringa_toolTip Is Nothing) Then
                        nd.Tooltip = stringa_toolTip
                    End If

                    ' Writing the "cvalue" column also calls ScriviCampoValue for the same group
                    ' and row, once per matching node.
                    If tipo_stringa = "cvalue" Then
                        ScriviCampoValue(index_Gruppo, index_riga)
                    End If
                End If
            End If
            ' The recursion is outside the match test, so descendants of both matching and
            ' non-matching nodes are visited.
            UpdateCellsRecursive(index_Gruppo, index_riga, nd, tipo_stringa, stringa_valore, stringa_toolTip)
        Next

    End Sub
    ''' <summary>
    ''' Returns the displayable maximum, minimum and step for a row through the ByRef outputs.
    ''' MinMaxIngCalcolato turns rig.Scaling and the byte count into engineering limits; its raw
    ''' file limits are received but not used here.
    ''' </summary>
    Public Sub ComputeScaleRange(ByRef rig As RigaClass, ByRef maxVal As Double, ByRef minVal As Double, ByRef StepVal As Double, ByVal padded As Boolean, ByVal signed As Boolean, ByVal numero_di_bytes As Byte)
        Dim ValMax As Double
        Dim ValMin As Double
        Dim ValMin_FILE As ULong
        Dim ValMax_FILE As ULong

        MinMaxIngCalcolato(rig.Scaling, numero_di_bytes, 0, padded, signed, ValMin, ValMax, ValMin_FILE, ValMax_FILE)

        ' Each limit is formatted with the row's Format and parsed back with Val, so it carries
        ' only the precision the row displays, and the step is computed from those rounded values.
        maxVal = Val(FORMATTA_VALORE(ValMax, rig.Format))
        minVal = Val(FORMATTA_VALORE(ValMin, rig.Format))
        ' The step spreads the displayed range over MAXBYTEWORD(numero_di_bytes) units. Example: a
        ' range of 0 to 100 with a divisor of 250 gives a step of 0.4.
        StepVal = ((maxVal - minVal) / MAXBYTEWORD(numero_di_bytes))
    End Sub

    ''' <summary>
    ''' Gets a new name for an object that fits in Lung_descr characters and writes it back through
    ''' uuid_selezionato. Interactively, it repeats an input box until the text fits or
    ''' replacedunique comes back set. In copy mode, it takes uuid_copy cut to length without
    ''' asking. replacedunique is reset at entry and is also set when the final name equals the
    ''' starting one.
    ''' </summary>
    Public Sub FitNameToLength(ByRef uuid_selezionato As String, ByVal DisplayIdentifierOggetto As String, ByVal oggetto_descrittore As OggettoDescrittoreClass, ByVal row As RigaClass, ByVal Lung_descr As Integer, ByRef replacedunique As Boolean, Optional ByVal copy As Boolean = False, Optional ByVal uuid_copy As String = "")


        Dim uniqueIdentifier As String = ""
        Dim displayId As String = ""
        Dim updescrizione As String = ""
        Dim descrizione As String = ""
        Dim cvalue As String = ""
        Dim uniqueIdentifierNew As String = ""
        replacedunique = False

        uniqueIdentifierNew = uuid_selezionato
        ' The dialog caption shows the limit. Example: DisplayIdentifierOggetto "ABC" with
        ' Lung_descr 16 gives "ABC (16)".
        uniqueIdentifier = DisplayIdentifierOggetto & " (" & Trim(Str(Lung_descr)) & ")"
        ' The descriptor's names are indexed at LanguageId + 1, so language id 0 reads element 1.
        displayId = oggetto_descrittore.DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1)
        updescrizione = oggetto_descrittore.Notes
        descrizione = uniqueIdentifierNew

        If Not copy Then
            Do
                ' The prefill is cut to the limit before each prompt. Example: with Lung_descr 8,
                ' an entry of "ENGINE_SPEED" fails the loop test and reopens with "ENGINE_S".
                If Len(descrizione) > Lung_descr Then
                    descrizione = Left(descrizione, Lung_descr)
                End If
                ' replacedunique is passed ByRef to the dialog. When it comes back True, the
                ' entered text is taken as is and the loop ends without the length check.
                cvalue = InputDialogs.InputBoxHelper.ShowInputBox(uniqueIdentifier, displayId, updescrizione, descrizione, replacedunique, False, False)
                If replacedunique Then
                    uniqueIdentifierNew = cvalue
                    Exit Do
                Else
                    uniqueIdentifierNew = cvalue
                    descrizione = uniqueIdentifierNew
                End If

            Loop While Len(uniqueIdentifierNew) > Lung_descr
        Else
            uniqueIdentifierNew = uuid_copy
            If Len(uniqueIdentifierNew) > Lung_descr Then
                uniqueIdentifierNew = Left(uniqueIdentifierNew, Lung_descr)
            End If
        End If

        ' A name equal to the one passed in also reports replacedunique True, including when the
        ' loop or copy path produced the same text.
        If uuid_selezionato = uniqueIdentifierNew Then
            replacedunique = True
        End If

        uuid_selezionato = uniqueIdentifierNew

    End Sub

End Module
End Namespace
