' Turns calibration parameter type codes into localized labels, writes text, tooltips and colours
' into the object rows of a block's editor tree, and converts values between engineering units and
' raw integer codes. The labels read AppState.CalibrationParams and AppState.TypeDetailMode. The
' tree updates start from AppState.CalibEditors(Blocco) and walk every descendant, matching rows
' by the object index kept in each node's NodeTag. ComputeQuantizedIndex and ConvertRawToValue
' solve the same rational formula VALUE = (DEC*m + q)/(DEC*PValue + Qvalue) in opposite
' directions, and both fold signed codes as two's complement. ComputeRowRangeAndStep derives a
' row's limits and step, and the two prompt routines show InputDialog.MinValueBox, then cut a
' label to a column width or clamp and re-quantize a number against the given limits.
Imports AppContext
Imports DataReaders
Imports Dialogs
Imports CalneZa
Imports CalneZa.EvneZa
Imports Localization
Imports MessageHelpers

Namespace Calibration
    Partial Module CalibrationLoader

        ''' <summary>
        ''' restituisce la descrizione del tipo di un oggetto
        ''' </summary>
        Public Function GetCellTypeLabel(ByVal IndiceBlocco As Integer, ByVal Obj As Integer) As String
            ' The label depends only on the tipo code of the parameter at (IndiceBlocco, Obj) and
            ' on AppState.TypeDetailMode. In mode 1 the curve, map and shared-axis codes get a
            ' width suffix and their qualifiers; in any other mode they get just the bare
            ' localized word.
            Select Case AppState.CalibrationParams(IndiceBlocco, Obj).tipo
                ' For these codes the cell shows GetValore's result for the same block and object,
                ' not a type word.
                Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, _
                  22, 23, 24, 25, 26, 27, 28, 29, 30
                    Return GetValore(IndiceBlocco, Obj)

                ' Codes 60 and 61 differ only in width: 60 appends Int8 or UInt8 and 61 appends
                ' Int16 or UInt16, chosen by the parameter's Signed flag. No axis qualifier is
                ' added.
                Case 60

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "SHAREDAXIS") '"SHARED-AXIS"
                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                    End If
                    Return out

                ' Same localized word as code 60; only the suffix width is 16 bits.
                Case 61

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "SHAREDAXIS") '"SHARED-AXIS"
                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                    End If
                    Return out

                ' Curve codes come in pairs: a base code (2 for 8-bit, 4 for 16-bit) and that code
                ' plus 60 (62, 64), which also appends the shared-axis phrase in detail mode. For
                ' example, code 62, signed, mode 1 gives the CURVE text, then " Int8", a space and
                ' the USESSHAREDAXIS text.
                Case 2

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                    End If
                    Return out

                ' Identical to code 2 except for the shared-axis phrase, which is appended only in
                ' detail mode, after the width suffix.
                Case 62

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"with shared axis"
                    End If
                    Return out

                ' Only codes 3 and 5 can carry the " - 3D" tail, and only in detail mode with
                ' ThreeD_type set. post_out keeps it apart so it is appended last, giving for
                ' instance the MAP text, " UInt8", " - 3D".
                Case 3

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") ' "MAP"
                    Dim post_out As String = ""

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        If AppState.CalibrationParams(IndiceBlocco, Obj).ThreeD_type Then
                            post_out = " - 3D"
                        End If
                    End If
                    Return out & post_out

                ' Map codes pair like the curves: 3 and 63 are 8-bit, 5 and 65 are 16-bit. The +60
                ' forms add the shared-axis phrase and never the 3D tail.
                Case 63

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") ' "MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"with shared axis"
                    End If
                    Return out

                ' 16-bit counterpart of code 2; the returned text is the same word, and the width
                ' shows only in detail mode.
                Case 4

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                    End If
                    Return out

                Case 64

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"with shared axis"
                    End If
                    Return out

                ' 16-bit counterpart of code 3, including the optional " - 3D" tail.
                Case 5

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") ' "MAP"
                    Dim post_out As String = ""

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                        If AppState.CalibrationParams(IndiceBlocco, Obj).ThreeD_type Then
                            post_out = " - 3D"
                        End If
                    End If
                    Return out & post_out

                Case 65

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") ' "MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"with shared axis"
                    End If
                    Return out

                ' Codes 7 and 8, and their +60 forms 67 and 68, always label as 8-bit and add the
                ' STEPPEDLINE phrase. 67 and 68 put the shared-axis phrase after it, separated by
                ' a space.
                Case 7

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "STEPPEDLINE") '"stepped line"
                    End If
                    Return out

                ' Two localized phrases are joined here, so the shared-axis text follows the
                ' stepped-line text and never precedes it.
                Case 67

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "STEPPEDLINE") & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"stepped line" "with shared axis"
                    End If
                    Return out

                Case 8

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") '"MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "STEPPEDLINE") '"stepped line"
                    End If
                    Return out

                Case 68

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") '"MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "STEPPEDLINE") & " " & LocalizationService.GetLocalizedText("frmWinEditor", "USESSHAREDAXIS") '"stepped line" "with shared axis"
                    End If
                    Return out

                ' Codes 72 to 75 add the NOAXIS phrase: 72 and 74 are curves, 73 and 75 are maps,
                ' and 72 and 73 are 8-bit while 74 and 75 are 16-bit.
                Case 72

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "NOAXIS") '"no axis"
                    End If
                    Return out

                Case 74

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "CURVE") '"CURVE"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "NOAXIS") '"no axis"
                    End If
                    Return out

                Case 73

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") '"MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int8"
                        Else
                            out = out & " UInt8"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "NOAXIS") '"no axis"
                    End If
                    Return out

                Case 75

                    Dim out As String = LocalizationService.GetLocalizedText("frmWinEditor", "MAP") '"MAP"

                    If AppState.TypeDetailMode = 1 Then
                        If AppState.CalibrationParams(IndiceBlocco, Obj).Signed Then
                            out = out & " Int16"
                        Else
                            out = out & " UInt16"
                        End If
                        out = out & " " & LocalizationService.GetLocalizedText("frmWinEditor", "NOAXIS") '"no axis"
                    End If
                    Return out

                ' Any code not listed, such as 10, 11, 21, 66 or 69 to 71, yields an empty label
                ' rather than an error.
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' aggiorna la griglia di editing con testo e colore dello sfondo
        ''' </summary>
        ''' <param name="Blocco">indice del gruppo al quale appartiene l'oggetto (in numerico assoluto)</param>
        ''' <param name="Obj">indice dell'oggetto rappresentato nella griglia</param>
        ''' <param name="NomeColonna">Nome della colonna da aggiornare</param>
        ''' <param name="ColoreTestoCella">colore da assegnare al testo della cella da aggiornare</param>
        ''' <param name="ColoreFondoCella">colore da assegnare allo sfondo della cella da aggiornare</param>
        ''' <param name="ValoreColonna">valore da inserire nella colonna da aggiornare</param>
        ''' <param name="ToolTip">eventuale tooltip da assegnare alla cella</param>
        Public Sub SetNodeColors(ByVal Blocco As Integer, ByVal Obj As Integer, ByVal NomeColonna As String, _
                                      ByVal ColoreTestoCella As System.Drawing.Color, _
                                      ByVal ColoreFondoCella As System.Drawing.Color, ByVal ValoreColonna As String, _
                                      Optional ToolTip As String = Nothing)

            ' The search begins with the children of Nodes(0) in the block's editor tree, so
            ' Nodes(0) itself is never matched and nodes under other root nodes are not reached.
            ' ToolTip is passed as given, so Nothing leaves each matched row's tooltip unchanged.
            ApplyCellColorsRecursive(Blocco, Obj, AppState.CalibEditors(Blocco).ElencoGruppiEOggettiTreeDEV.Nodes(0), NomeColonna, ValoreColonna, ColoreTestoCella, ColoreFondoCella, ToolTip)

        End Sub

        ''' <summary>
        ''' aggiorna la griglia di editing con testo e colore dello sfondo
        ''' </summary>
        ''' <param name="Blocco">indice del gruppo al quale appartiene l'oggetto (in numerico assoluto)</param>
        ''' <param name="Obj">indice dell'oggetto rappresentato nella griglia</param>
        ''' <param name="NomeColonna">Nome della colonna da aggiornare</param>
        ''' <param name="ValoreColonna">valore da inserire nella colonna da aggiornare</param>
        ''' <param name="ToolTip">eventuale tooltip da assegnare alla cella</param>
        Public Sub SetNodeText(ByVal Blocco As Integer, ByVal Obj As Integer, ByVal NomeColonna As String, _
                              ByVal ValoreColonna As String, _
                              Optional ToolTip As String = Nothing)

            ' Unlike SetNodeColors, a missing ToolTip is replaced by the cell text, so a matched
            ' row always gets a tooltip. For example, ValoreColonna "12.5" with no ToolTip sets
            ' both the cell text and the tooltip to "12.5".
            Dim Tooltip_ As String = ValoreColonna
            If Not ToolTip Is Nothing Then Tooltip_ = ToolTip

            ' Same traversal and starting point as SetNodeColors, but through
            ' SetCellTextRecursive, which leaves the cell colours as they were.
            SetCellTextRecursive(Blocco, Obj, AppState.CalibEditors(Blocco).ElencoGruppiEOggettiTreeDEV.Nodes(0), NomeColonna, ValoreColonna, Tooltip_)

        End Sub

        ''' <summary>
        ''' aggiorna la griglia
        ''' </summary>
        ''' <param name="Nodo">nodo i cui sottonodi vengono aggiornati</param>
        Public Sub ApplyCellColorsRecursive(ByVal Blocco As Integer, ByVal Obj As Integer, ByVal Nodo As DevComponents.AdvTree.Node, _
                                           ByVal NomeColonna As String, _
                                          ByVal ValoreColonna As String, _
                                          ByVal ColoreTestoCella As System.Drawing.Color, _
                                          ByVal ColoreFondoCella As System.Drawing.Color, Optional ToolTip As String = Nothing)

            ' Depth-first walk over every descendant of Nodo, not Nodo itself. The walk continues
            ' after a match, so every row carrying the same object index is updated, not just the
            ' first.
            For Each SubNode As DevComponents.AdvTree.Node In Nodo.Nodes

                ' Matching uses only the tag's Tipo and Indice. Nodes of other kinds are not
                ' changed but are still descended into, so objects nested under group nodes are
                ' found.
                Dim Ref As MemoryBlockReader.NodeTag = SubNode.DataKey

                'caso analisi subnode OGGETTO
                If Ref.Tipo = MemoryBlockReader.NodeKind.OGGETTO Then

                    If Ref.Indice = Obj Then

                        'caso nodo is OGGETTO
                        'aggiorna la riga dell'oggetto
                        SubNode.Cells.Item(NomeColonna).Text = ValoreColonna

                        ' The tooltip belongs to the whole node row, not to the named cell; with
                        ' ToolTip Nothing the existing tooltip stays.
                        If Not ToolTip Is Nothing Then _
                        SubNode.Tooltip = ToolTip

                        ' Colours go on the named cell's StyleNormal only, so the other cells in
                        ' the same row keep their style.
                        SubNode.Cells.Item(NomeColonna).StyleNormal.TextColor = ColoreTestoCella
                        SubNode.Cells.Item(NomeColonna).StyleNormal.BackColor = ColoreFondoCella

                    End If

                End If

                ' Every child is recursed into whether it matched or not, so the cost grows with
                ' the size of the subtree, not with the number of matches.
                ApplyCellColorsRecursive(Blocco, Obj, SubNode, NomeColonna, _
                                       ValoreColonna, ColoreTestoCella, _
                                       ColoreFondoCella, ToolTip)

            Next SubNode

        End Sub


        ''' <summary>
        ''' aggiorna la griglia
        ''' </summary>
        ''' <param name="Obj">indice su tutto il file. Indice dell'oggetto rappresentato da NodoDati</param>
        ''' <param name="Nodo">riferimento al nodo dati dell'oggetto b da modificare</param>
        Public Sub SetCellTextRecursive(ByVal Blocco As Integer, ByVal Obj As Integer, ByVal Nodo As DevComponents.AdvTree.Node, _
                                           ByVal NomeColonna As String, _
                                          ByVal ValoreColonna As String, _
                                          Optional ByVal ToolTip As String = Nothing)

            ' Same depth-first walk and match rule as ApplyCellColorsRecursive, but only the text
            ' and tooltip change, so colours set earlier by SetNodeColors stay on the cell.
            For Each SubNode As DevComponents.AdvTree.Node In Nodo.Nodes

                Dim Ref As MemoryBlockReader.NodeTag = SubNode.DataKey

                'caso analisi subnode OGGETTO
                If Ref.Tipo = MemoryBlockReader.NodeKind.OGGETTO Then

                    If Ref.Indice = Obj Then

                        'caso nodo is OGGETTO
                        'aggiorna la riga dell'oggetto
                        SubNode.Cells.Item(NomeColonna).Text = ValoreColonna

                        If Not ToolTip Is Nothing Then _
                        SubNode.Tooltip = ToolTip

                    End If

                End If

                ' Recursion covers matched rows too, so object nodes nested beneath a matched
                ' object are also visited and updated when their index matches.
                SetCellTextRecursive(Blocco, Obj, SubNode, NomeColonna, _
                                       ValoreColonna, ToolTip)

            Next SubNode

        End Sub

        ''' <summary>
        ''' converte il valore ingegneristico nel corrispondente valore binario
        ''' </summary>
        ''' <param name="Valore">valore su cui effettuare l'allineamento alle precisioni e ai bytes</param>
        ''' <param name="NBytes">bytes di conversione</param>
        Public Function ComputeQuantizedIndex(ByVal Valore As Double, ByVal NBytes As Byte, _
                                  ByVal Lin_m As Double, ByVal Lin_q As Double, _
                                  ByVal Lin_PValue As Double, ByVal Lin_Qvalue As Double, _
                                  ByVal Signed As Boolean) As Byte

            ' An Integer holds the intermediate result, so it can go negative before the
            ' two's-complement fold below.
            Dim u8dValoreTemp As Integer
            Dim RangeBit As Byte

            ' RangeBit is 2 raised to NBytes, minus one: NBytes 8 gives 255 and NBytes 2 gives 3.
            ' Above 8 the result exceeds the Byte range and the implicit conversion throws
            ' OverflowException. NBytes 0 gives 0, which the next line raises to 1.
            RangeBit = Math.Pow(2, NBytes) - 1
            If RangeBit = 0 Then RangeBit = 1

            ' Solving V = (D*m + q)/(D*P + Q) for D gives (V*Q - q)/(m - V*P). When that
            ' denominator is zero the equation has no unique D, and 0 is used. For example, m 0.5,
            ' q 0, P 0, Q 1 and Valore 10 give D = 20.
            If Lin_m - Valore * Lin_PValue = 0 Then
                u8dValoreTemp = 0
            Else
                Dim dValoreTemp As Double
                'calcolo formula inversa
                dValoreTemp = (Valore * Lin_Qvalue - Lin_q) _
                                / (Lin_m - Valore * Lin_PValue)
                ' CInt rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4. Values outside
                ' dMinimo..RangeBit are clamped, never wrapped; dMinimo is negative only when
                ' signed with NBytes above 1.
                Dim dMinimo As Double = 0
                ' With NBytes 8 and Signed, dMinimo is -128, while the upper clamp stays at
                ' RangeBit, 255.
                If NBytes > 1 And Signed Then dMinimo = -((RangeBit + 1) \ 2)
                If dValoreTemp >= dMinimo And dValoreTemp <= RangeBit Then
                    u8dValoreTemp = CInt(dValoreTemp)
                Else
                    If dValoreTemp < dMinimo Then
                        u8dValoreTemp = dMinimo
                    Else
                        u8dValoreTemp = RangeBit
                    End If
                End If
            End If

            ' Negative codes are folded into two's complement by adding RangeBit+1. With NBytes 8
            ' and the coefficients above, Valore -2 gives D -4, which is stored as 252;
            ' ConvertRawToValue turns 252 back into -4 and then -2.
            If NBytes > 1 Then
                If Signed Then
                    If u8dValoreTemp < 0 Then
                        u8dValoreTemp = u8dValoreTemp + (RangeBit + 1)
                    End If
                End If
            End If

            ' Keeps the result within 0..RangeBit, so the implicit Integer-to-Byte conversion on
            ' return cannot overflow.
            If u8dValoreTemp > RangeBit Then u8dValoreTemp = RangeBit
            If u8dValoreTemp < 0 Then u8dValoreTemp = 0

            Return u8dValoreTemp

        End Function

        ''' <summary>
        ''' Converts a raw code to engineering units with VALUE = (DEC*m + q)/(DEC*PValue + Qvalue).
        ''' Every ByRef argument is only read here, so the callers' variables come back unchanged.
        ''' </summary>
        Public Function ConvertRawToValue(ByRef VB As UInt32, _
                           ByRef Bytes As Byte, _
                           ByRef m As Double, ByRef q As Double, ByRef PValue As Double, ByRef Qvalue As Double, ByRef Signed As Boolean) As Double

            ' A Long is used so that subtracting 2^Bytes below can go negative without overflowing
            ' an unsigned type.
            Dim Dec As Long = VB

            If Bytes > 1 Then
                If Signed Then
                    Dim temp As UInt32
                    Dim t8 As UInt32
                    'trasformazione byteArray al valore signed corrispondente
                    t8 = Math.Pow(2, Bytes)
                    temp = (t8 / 2) - 1
                    If Dec > temp Then
                        Dec -= t8
                    End If
                End If
            End If

            'conversione del valore binario in valore ingegneristico
            'VALUE = (DEC * m + q) / (DEC * PValue + Qvalue)
            If Dec * PValue + Qvalue = 0 Then
                ' A zero denominator returns 255, -255 or 0 according to the sign of the
                ' numerator, instead of dividing.
                Return 255 * Math.Sign(Dec * m + q)
            Else
                ' Example: Dec -4, m 0.5, q 0, PValue 0, Qvalue 1 give -2, matching
                ' ComputeQuantizedIndex's example.
                Return (Dec * m + q) / (Dec * PValue + Qvalue)
            End If

        End Function

        ''' <summary>
        ''' LmtInf, LmtSup and ValorePasso are outputs only; their incoming values are overwritten
        ''' and never read.
        ''' </summary>
        Public Sub ComputeRowRangeAndStep(ByRef RO As CalneZa.RigaClass, _
                       ByRef LmtInf As Double, _
                       ByRef LmtSup As Double, _
                       ByRef ValorePasso As Double, _
                       ByVal Signed As Boolean, _
                       ByVal DisabilitaIlTroncamentoDiDatiSignedAssenti As Boolean, _
                       ByVal NewByte As Byte)

            Dim ValoreLMT_Itf As Double
            Dim ValoreLMT_Sup As Double
            Dim a As Double
            Dim b As Double
            Dim ValoreX_MinCalcolato As Double
            Dim ValoreX_MaxCalcolato As Double

            Dim NewTipoArrotondamento As Integer
            Dim NewMinSignedAbs As Byte
            Dim NewDisabilitaIlTroncamentoDiDatiSignedAssenti As Boolean
            Dim NewConsiderSegnoNegativo As Boolean

            With RO
                ' ParaDes1 and ParaDes2 become a and b, and ParaDes3 and ParaDes4 become the
                ' starting lower and upper limits passed to MinMaxIngCalcolato.
                a = .ParaDes1
                b = .ParaDes2
                ValoreLMT_Itf = .ParaDes3
                ValoreLMT_Sup = .ParaDes4

                ' NewByte is used twice: as the rounding-type argument of MinMaxIngCalcolato and
                ' as the argument of MAXBYTEWORD for the step divisor. The signed minimum passed
                ' is always 0.
                NewTipoArrotondamento = NewByte
                NewMinSignedAbs = 0
                NewDisabilitaIlTroncamentoDiDatiSignedAssenti = DisabilitaIlTroncamentoDiDatiSignedAssenti
                NewConsiderSegnoNegativo = Signed

                ' These receive MinMaxIngCalcolato's last two outputs; nothing later in this
                ' method reads them.
                Dim tmpL As ULong = 0
                Dim tmpL_2 As ULong = 0

                MinMaxIngCalcolato(a, b, ValoreLMT_Itf, ValoreLMT_Sup, NewTipoArrotondamento, NewMinSignedAbs, _
                            NewConsiderSegnoNegativo, _
                            NewDisabilitaIlTroncamentoDiDatiSignedAssenti, _
                            ValoreX_MinCalcolato, ValoreX_MaxCalcolato, tmpL, tmpL_2)

                ' Formatting with the row's Format and re-parsing with Val snaps each limit to the
                ' precision shown in the editor, so the step below is computed from the displayed
                ' limits rather than the raw computed ones.
                ValoreLMT_Itf = Val(StringModule.FORMATTA_VALORE(ValoreX_MinCalcolato, .Format))
                ValoreLMT_Sup = Val(StringModule.FORMATTA_VALORE(ValoreX_MaxCalcolato, .Format))
                ' The step is the span divided by MAXBYTEWORD(NewByte). For example, limits 0 and
                ' 25.5 with a divisor of 255 give 0.1.
                ValorePasso = (ValoreLMT_Sup - ValoreLMT_Itf) / MAXBYTEWORD(NewByte)

            End With

            LmtInf = ValoreLMT_Itf
            LmtSup = ValoreLMT_Sup
        End Sub

        ''' <summary>
        ''' Imposta le proprietà per il controllo input
        ''' </summary>
        Public Sub BuildTruncatedLabel(ByRef sDisplayLabel As String, ByVal sDisplayIdentifier As String, _
                              ByVal OD As CalneZa.OggettoDescrittoreClass, _
                              ByVal RO As CalneZa.RigaClass, _
                              ByVal ColumnSize As Integer, ByRef ControlReturn As Boolean, _
                              Optional DisableCheck As Boolean = False, _
                              Optional DefaultReturn As String = "")

            Dim StrToCheck As String
            Dim Reference As String
            Dim HelpText As String

            Dim StrRichiesta As String
            Dim StrReturn As String
            Dim StrAnswer As String
            ' ControlReturn is reset first. It ends True either when the dialog set it or when the
            ' final text equals the incoming label, so for the caller True also covers "label
            ' unchanged".
            ControlReturn = False
            StrRichiesta = sDisplayLabel
            ' Reference shows the identifier with the width, e.g. "Name (8)" for ColumnSize 8;
            ' Trim drops the leading space that Str puts before non-negative numbers.
            Reference = sDisplayIdentifier & " (" & Trim(Str(ColumnSize)) & ")"
            ' The localized identifier is read at LanguageIndex + 1, one position past the
            ' language index. The same offset is used in PromptCalibrationValue.
            StrToCheck = OD.DisplayIdentifierOggetto(AppState.LanguageIndex + 1)
            HelpText = OD.Notes
            StrAnswer = StrRichiesta
            If Not DisableCheck Then
                Do ' Inizio del ciclo Do...Loop.
                    ' The prefill is cut to ColumnSize before each display, so a 10-character
                    ' label with ColumnSize 8 is offered as its first 8 characters.
                    If Len(StrAnswer) > ColumnSize Then StrAnswer = Left(StrAnswer, ColumnSize)
                    StrReturn = InputDialog.MinValueBox(Reference, StrToCheck, HelpText, StrAnswer, ControlReturn, False, False)
                    ' When the dialog leaves ControlReturn False, its text is kept and the loop
                    ' repeats while that text is longer than ColumnSize, prefilled with its
                    ' truncation. ControlReturn True takes the returned text as it is and leaves
                    ' at once, skipping the length check.
                    If Not ControlReturn Then
                        StrRichiesta = StrReturn
                    Else
                        StrRichiesta = StrReturn
                        Exit Do ' Impone la conclusione di ciclo Do...Loop.   
                    End If
                    StrAnswer = StrRichiesta
                Loop While Len(StrRichiesta) > ColumnSize ' Specifica condizione.   
            Else
                ' With DisableCheck no dialog is shown: DefaultReturn, cut to ColumnSize, becomes
                ' the label, and the incoming label matters only for the unchanged test below.
                StrRichiesta = DefaultReturn
                If Len(StrRichiesta) > ColumnSize Then
                    StrRichiesta = Left(StrRichiesta, ColumnSize)
                End If
            End If
            ' Even after a dialog that returned False, ControlReturn becomes True here when the
            ' resulting text equals the original label.
            If sDisplayLabel = StrRichiesta Then ControlReturn = True
            sDisplayLabel = StrRichiesta
        End Sub

        ''' <summary>
        ''' Invoca l'input box
        ''' </summary>
        ''' <param name="ValoreLMT_Itf">limite inferiore ammesso</param>
        ''' <param name="ValoreLMT_Sup">limite superiore ammesso</param>
        Public Sub PromptCalibrationValue(ByVal Ctrl As Control, ByRef NewVal As Double, _
                              ByVal old_bin As String, ByVal sDisplayIdentifier As String, _
                              ByVal OD As CalneZa.OggettoDescrittoreClass, _
                              ByVal cdt As String, ByVal ValueFormat As String, _
                              ByVal Units As String, ByVal lvalMin As Double, _
                              ByVal lvalMax As Double, ByVal Lin_m As Double, _
                              ByVal Lin_q As Double, ByVal ValoreLMT_Itf As Double, _
                              ByVal ValoreLMT_Sup As Double, ByVal ConsiderSegno As Boolean, _
                              ByRef ControlReturn As Boolean, _
                              Optional DisableCheck As Boolean = False, _
                              Optional sDefaultReturn As String = "")

            Dim StrToCheck As String
            Dim HelpText As String
            Dim HelpLimits As String
            Dim Rich As String
            Dim Ans As String
            Dim CurVal As Double
            Dim FstCurVal As Double
            Dim Valore_BIN As UInt32

            ControlReturn = False
            ' FstCurVal keeps the incoming value so that a cancelled dialog or an empty answer
            ' restores it exactly.
            FstCurVal = NewVal
            HelpLimits = ""

            'question text
            HelpLimits = HelpLimits & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_DESCRIPTION") & " " & sDisplayIdentifier & vbCrLf & vbCrLf  '"Menu element"

            ' The label line appears only when OD.tipondim is positive; cdt is trimmed before use.
            If OD.tipondim > 0 Then HelpLimits = HelpLimits & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_LABEL") & " " & Trim(cdt) & vbCrLf & vbCrLf

            ' The range line shows both limits formatted with ValueFormat, e.g. "(0.0 ; 25.5)",
            ' followed by a blank line and the units line.
            HelpLimits = HelpLimits & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_RANGE") & " (" & Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Itf, ValueFormat)) & " ; " & Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Sup, ValueFormat)) & ")" & vbCrLf & vbCrLf _
                & LocalizationService.GetLocalizedText("CalibrationModifier", "INPUT_BOX_UNIT") & " " & Units

            ' A non-empty old_bin is placed above everything else, on its own line.
            If old_bin <> "" Then HelpLimits = old_bin & vbCrLf & HelpLimits


            StrToCheck = OD.DisplayIdentifierOggetto(AppState.LanguageIndex + 1)
            HelpText = OD.Notes
            ' The dialog is prefilled with the current value formatted in ValueFormat, so what the
            ' user sees already has the display precision.
            Rich = Trim(StringModule.FORMATTA_VALORE(NewVal, ValueFormat))
            If Not DisableCheck Then
                Ans = InputDialog.MinValueBox(HelpLimits, StrToCheck, HelpText, Rich, ControlReturn, False, False)

                ' ControlReturn True from the dialog restores the original value and skips parsing
                ' and clamping; ControlReturn stays True for the caller.
                If ControlReturn Then
                    NewVal = FstCurVal
                Else
                    If Ans <> "" Then
                        NewVal = StringModule.ValTollerante_EsaDecSeparatori(Ans, False)

                        ' A value beyond a limit is clamped in every case, but message MSG157,
                        ' with the value and both limits, appears only when IsOutOfRange also
                        ' reports it for ValueFormat. Comparisons pass 0.00000001 to
                        ' confrontoTollerante.
                        If MathModule.confrontoTollerante(NewVal, MathModule.DirezioniCOnfronto.MINORE_RISPETTOA, ValoreLMT_Itf, 0.00000001) Then
                            If IsOutOfRange(ValueFormat, NewVal, ValoreLMT_Itf, ValoreLMT_Sup) Then
                                MessageBoxer.ShowMessage(Ctrl, LocalizationService.GetLocalizedText("MsgBox", "MSG157", {Trim(StringModule.FORMATTA_VALORE(NewVal, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Itf, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Sup, ValueFormat))}))
                            End If
                            NewVal = ValoreLMT_Itf
                        End If
                        If MathModule.confrontoTollerante(NewVal, MathModule.DirezioniCOnfronto.MAGGIORE_RISPETTOA, ValoreLMT_Sup, 0.00000001) Then
                            If IsOutOfRange(ValueFormat, NewVal, ValoreLMT_Itf, ValoreLMT_Sup) Then
                                MessageBoxer.ShowMessage(Ctrl, LocalizationService.GetLocalizedText("MsgBox", "MSG157", {Trim(StringModule.FORMATTA_VALORE(NewVal, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Itf, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Sup, ValueFormat))}))
                            End If
                            NewVal = ValoreLMT_Sup
                        End If

                        ' The value is converted to a raw code with OD.BytesSingolaVar bytes and
                        ' back, so NewVal ends as the value its code converts back to rather than
                        ' the number typed.
                        Valore_BIN = Ingtobin_X(NewVal, lvalMin, lvalMax, Lin_m, Lin_q, OD.BytesSingolaVar, ConsiderSegno, False)


                        CurVal = Bintoing_X(Valore_BIN, lvalMin, lvalMax, Lin_m, Lin_q, OD.BytesSingolaVar, ConsiderSegno)

                        NewVal = CurVal

                        ' The value from the round trip can fall outside the limits, so the same
                        ' clamp and optional message run a second time on it.
                        If MathModule.confrontoTollerante(NewVal, MathModule.DirezioniCOnfronto.MINORE_RISPETTOA, ValoreLMT_Itf, 0.00000001) Then
                            If IsOutOfRange(ValueFormat, NewVal, ValoreLMT_Itf, ValoreLMT_Sup) Then
                                MessageBoxer.ShowMessage(Ctrl, LocalizationService.GetLocalizedText("MsgBox", "MSG157", {Trim(StringModule.FORMATTA_VALORE(NewVal, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Itf, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Sup, ValueFormat))}))
                            End If
                            NewVal = ValoreLMT_Itf
                        End If
                        If MathModule.confrontoTollerante(NewVal, MathModule.DirezioniCOnfronto.MAGGIORE_RISPETTOA, ValoreLMT_Sup, 0.00000001) Then
                            If IsOutOfRange(ValueFormat, NewVal, ValoreLMT_Itf, ValoreLMT_Sup) Then
                                MessageBoxer.ShowMessage(Ctrl, LocalizationService.GetLocalizedText("MsgBox", "MSG157", {Trim(StringModule.FORMATTA_VALORE(NewVal, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Itf, ValueFormat)), _
                                                                                                              Trim(StringModule.FORMATTA_VALORE(ValoreLMT_Sup, ValueFormat))}))
                            End If
                            NewVal = ValoreLMT_Sup
                        End If
                    Else
                        'se annullato, riassegna il valore precedente annullando le modifiche
                        NewVal = FstCurVal
                    End If
                End If
            Else
                ' With DisableCheck no dialog or message appears: sDefaultReturn is read with Val,
                ' clamped with plain comparisons without tolerance, converted to a raw code and
                ' back, then clamped again. ControlReturn stays False.
                NewVal = Val(sDefaultReturn)
                If NewVal < ValoreLMT_Itf Then
                    NewVal = ValoreLMT_Itf
                ElseIf NewVal > ValoreLMT_Sup Then
                    NewVal = ValoreLMT_Sup
                End If
                Valore_BIN = Ingtobin_X(NewVal, lvalMin, lvalMax, Lin_m, Lin_q, OD.BytesSingolaVar, ConsiderSegno, False)


                CurVal = Bintoing_X(Valore_BIN, lvalMin, lvalMax, Lin_m, Lin_q, OD.BytesSingolaVar, ConsiderSegno)

                ' Clamping after the round trip keeps a value whose code converts back outside the
                ' limits from reaching the caller.
                NewVal = CurVal
                If NewVal < ValoreLMT_Itf Then
                    NewVal = ValoreLMT_Itf
                ElseIf NewVal > ValoreLMT_Sup Then
                    NewVal = ValoreLMT_Sup
                End If
            End If
        End Sub

    End Module

End Namespace
