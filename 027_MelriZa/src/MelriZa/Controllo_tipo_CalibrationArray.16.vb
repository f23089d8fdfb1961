' Lets the user edit a calibration array through a grid and a Nevron 3D surface chart, and keeps
' the grid cells, the stored raw values and the chart markers in step. After a grid edit, each
' cell of a two-dimensional array is clamped to the scale's engineering range, converted to raw
' binary and stored, and the cell is rewritten with the value the raw form can hold. Separately,
' any scale that has a limit type can have its limits read online and replaced by a limit-based
' scaling. Clicks on grid headers and on the 3D surface, arrow keys and the mouse wheel all end in
' SetCurrentCell, ApplySelectedBreakpoints or toolbar commands. The 3D picking relies on two
' watermarks that ArrangeChartPanels adds, at indices 0 and 1, and on the shared fields
' extern_current_x_index and extern_current_z_index, which GetNearest3dVertext fills.
Imports System.Drawing.Imaging
Imports Nevron.System
Imports Nevron.Chart
Imports Nevron.GraphicsCore

Namespace MelriZa
Partial Public Class Controllo_tipo_CalibrationArray
    Inherits System.Windows.Forms.UserControl


#Region " variabili static interne visibilità generale nel controllo "

    Dim curArray As CalneZa.OggettoDescrittoreClass
    ''' <summary>
    ''' Holds the raw values behind the grid;
    ''' Aggiorna_vettore_visualizzato_dopo_modifica_da_interfaccia writes Vettore_visualizzato(0,
    ''' Row, Col) using the same 1-based Row and Col as the grid.
    ''' </summary>
    Dim ContenutoArrayCorrente As TalvaLor.ContenutoArray



#End Region

#Region " Aggiorna vettore "



    ''' <summary>
    ''' Writes the grid's engineering values back into Vettore_visualizzato and sets _dataModified
    ''' only when a raw value actually changes, so calling it when nothing was edited leaves the
    ''' modified flag untouched.
    ''' </summary>
    Public Sub Aggiorna_vettore_visualizzato_dopo_modifica_da_interfaccia()

        Dim Row As Integer
        Dim Col As Integer
        Dim curgridval As Double
        Dim minval_limite As Double
        Dim maxval_limite As Double
        Dim temp_b As Byte
        Dim temp_ul As ULong
        Dim tmpscala As GallaNor.ScaleConverter
        Dim appofmt As String

        ' Start at the opposite extremes so that any real value replaces them; they are set again
        ' just before the range is computed.
        Dim min_ As Double = Double.MaxValue
        Dim max_ As Double = Double.MinValue

        ' Only tipondim 3 does any work; 1, 2 and any other value leave both the stored vector and
        ' the grid unchanged.
        Select Case tipo_oggetto_descrittore.tipondim
            Case 1, 2 ' arraymonodimensionale o bandvariable 
                ' nulla
            Case 3 ' arraybidimensionale 

                ' With a shared axis nothing is recalculated here, so cells in that case are
                ' neither clamped nor converted.
                If tipo_oggetto_descrittore.AsseCondiviso Then

                    'nulla

                Else
                    ' lavoro solo in modalita INGCALC dato che qui ricalcolo le BIN a partire dai valori ING inseriti in griglia 
                    Dim tmpmin As Double
                    Dim tmpmax As Double
                    tmpscala = New GallaNor.ScaleConverter
                    ' All conversions in the loop go through this scale, taken from the form state
                    ' at _currentIndex; the instance created on the line above is replaced by it
                    ' straight away.
                    tmpscala = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementScalingVObject.Clone

                    ' The cell's own format is used later to decide whether a cell's text must be
                    ' rewritten.
                    appofmt = MelriZaCommonModule.FormStates(_currentIndex).CalibrationArrayElementValuesDataRow("Var_Format")

                    'calcolo il max e min della scala da applicare
                    min_ = Double.MaxValue
                    max_ = Double.MinValue

                    ' tmpmin and tmpmax receive the engineering values at the ends of the raw
                    ' range for the variable's byte size, sign and float setting.
                    CalneZa.EvneZa.MinMaxIngCalcolato(tmpscala, tipo_oggetto_descrittore.BytesSingolaVar, 0, tipo_oggetto_descrittore.Signed, tipo_oggetto_descrittore.FloatValue, tmpmin, tmpmax, 0, Nothing)
                    ' The two ends can come back in either order, so they are sorted: tmpmin = 100
                    ' and tmpmax = -50 give min_ = -50 and max_ = 100. Equal values take the
                    ' second branch and give the same number for both.
                    If tmpmin < tmpmax Then
                        min_ = tmpmin
                        max_ = tmpmax
                    Else
                        min_ = tmpmax
                        max_ = tmpmin
                    End If


                    ' Grid rows and columns are 1-based here, from 1 to GridTotRows and from 1 to
                    ' GridTotCols.
                    For Row = 1 To MelriZaCommonModule.FormStates(_currentIndex).GridTotRows

                        For Col = 1 To MelriZaCommonModule.FormStates(_currentIndex).GridTotCols

                            ' The cell text is parsed back into a number, so the check that
                            ' follows works on what the user typed.
                            curgridval = CDbl(ParseCellValue(GetHeaderText(Row, Col)))
                            maxval_limite = max_
                            minval_limite = min_
                            ' An out-of-range value is clamped and written back at once. With the
                            ' range -50 to 100, a typed 120 becomes 100 in the grid before it is
                            ' converted.
                            If curgridval > maxval_limite Then
                                curgridval = maxval_limite
                                UpdateCalibrationCell(Row, Col, curgridval)
                            End If
                            If curgridval < minval_limite Then
                                curgridval = minval_limite
                                UpdateCalibrationCell(Row, Col, curgridval)
                            End If

                            ' One-byte variables go through a Byte and wider ones through a ULong.
                            ' In both paths the raw value is compared with the stored one before
                            ' it is assigned, so only real changes set _dataModified.
                            If tipo_oggetto_descrittore.BytesSingolaVar = 1 Then
                                temp_b = tmpscala.Ingtobin_X(curgridval, tipo_oggetto_descrittore.BytesSingolaVar, tipo_oggetto_descrittore.Signed)
                                If ContenutoArrayCorrente.Vettore_visualizzato(0, Row, Col) <> temp_b Then
                                    ContenutoArrayCorrente.Vettore_visualizzato(0, Row, Col) = temp_b
                                    _dataModified = True
                                End If
                                ' Converting back from raw gives the engineering value that the
                                ' stored byte actually stands for, so the grid shows the value
                                ' after quantization, not the typed one.
                                curgridval = tmpscala.Bintoing_X(CULng(temp_b), tipo_oggetto_descrittore.BytesSingolaVar, tipo_oggetto_descrittore.Signed)

                            Else
                                temp_ul = tmpscala.Ingtobin_X(curgridval, tipo_oggetto_descrittore.BytesSingolaVar, tipo_oggetto_descrittore.Signed)
                                If ContenutoArrayCorrente.Vettore_visualizzato(0, Row, Col) <> temp_ul Then
                                    ContenutoArrayCorrente.Vettore_visualizzato(0, Row, Col) = temp_ul
                                    _dataModified = True
                                End If
                                curgridval = tmpscala.Bintoing_X(temp_ul, tipo_oggetto_descrittore.BytesSingolaVar, tipo_oggetto_descrittore.Signed)

                            End If

                            ' The cell is rewritten only when the formatted, quantized value
                            ' differs from the trimmed text, so a cell that already shows the
                            ' right text is not updated again.
                            If CalneZa.StringModule.FORMATTA_VALORE(curgridval, appofmt) <> Trim(GetHeaderText(Row, Col)) Then ' salvo il dato alla minima modifica nella cella
                                UpdateCalibrationCell(Row, Col, curgridval)

                            End If
                        Next
                    Next


                End If

            Case Else

        End Select


    End Sub


#End Region

#Region "Verifica scale"
    ''' <summary>
    ''' The scales are passed ByRef and can be replaced by limit-based clones. min_edit, max_edit
    ''' and minmax_edit_defined are set only for scalav, and only when the online read succeeds;
    ''' otherwise the caller's values stay as they were.
    ''' </summary>
    Public Sub VerificaScalatureArray(ByVal ownerform As Form, ByVal contro As TalvaLor.CtrlWinClass, ByRef scalav As GallaNor.ScaleConverter, ByRef scalabp1 As GallaNor.ScaleConverter, _
                                            ByRef scalabp2 As GallaNor.ScaleConverter, ByRef min_edit As Double, ByRef max_edit As Double, ByRef minmax_edit_defined As Boolean)

        Dim tempil_v As Integer = 0
        Dim tempil_bp1 As Integer = 0
        Dim tempil_bp2 As Integer = 0
        Dim appscala As DorroLio.DtbScalingOrFormula

        ' An exception while reading LimitType leaves the value at 0, which the later test treats
        ' as a scale without limits.
        Try
            tempil_v = scalav.LimitType
        Catch ex As Exception
            'nulla semplicemente perche non ci sono limiti alla scala
        End Try
        Try
            tempil_bp1 = 0
            ' The breakpoint scales may be Nothing, in which case they count as having no limits.
            If Not (scalabp1 Is Nothing) Then
                tempil_bp1 = scalabp1.LimitType
            End If

        Catch ex As Exception
            'nulla semplicemente perche non ci sono limiti alla scala
        End Try
        Try
            tempil_bp2 = 0
            If Not (scalabp2 Is Nothing) Then
                tempil_bp2 = scalabp2.LimitType
            End If

        Catch ex As Exception
            'nulla semplicemente perche non ci sono limiti alla scala
        End Try
        'verifica limiti scala vettore ascissa 
        'scala v
        If tempil_v > 0 Or tempil_bp1 > 0 Or tempil_bp2 > 0 Then

            Dim tmp_limitsverifica As TalvaLor.ECTLimitsClass
            ' The limits reader is built only when at least one scale has a limit type, using the
            ' first device's communication object and the shared application services.
            tmp_limitsverifica = New TalvaLor.ECTLimitsClass(AppContext.AppContext.Devices(0).ECTCommObj, AppContext.AppContext.DeviceCatalog, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.GridFilterService, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName)

            ' The read fills _calibrationValues; when it returns False, no scale and no output
            ' parameter is changed.
            If tmp_limitsverifica.Leggi_limiti_on_line(CType(AppContext.AppContext.MainForm, Form).Text, CalibrationMessaging.CalibrationNotifier.GetDisplayManagerWindowName(), ownerform, AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, contro.DbMisCompleto_get(), MelriZaCommonModule.FormStates(_currentIndex).Base.Descriptor.Trim(), MelriZaCommonModule.FormStates(_currentIndex).Base.DescriptorCategory, _calibrationValues) Then

                'attenzione possono essere presenti limiti dovuti a scambio di dra fater, per cui coi limiti che si leggono qui potrebbero esserci delle differenze con 
                'quelli letti in precedenza al momento del caricamento iniziale
                If tempil_v > 0 Then
                    appscala = New DorroLio.DtbScalingOrFormula
                    appscala.LimitType = scalav.LimitType
                    ' _calibrationValues keeps each maximum at the limit-type index and the
                    ' matching minimum 10 places further on: LimitType 3 reads the maximum from 3
                    ' and the minimum from 13.
                    max_edit = _calibrationValues(appscala.LimitType)
                    min_edit = _calibrationValues(appscala.LimitType + 10)
                    minmax_edit_defined = True

                    ' When ApplyLimitScaling succeeds, the scale built from the limits replaces
                    ' the caller's scale.
                    If PotentiometerCalibration.CalibrationTableTools.ApplyLimitScaling(appscala, _calibrationValues) Then
                        scalav = appscala.scaling.Clone
                        ' Setting LimitType to 0 makes a later call treat this replaced scale as
                        ' having no limits, so it is not read again.
                        scalav.LimitType = 0 'aggiornamento dei limiti applicabili a questa scala
                    End If

                End If
                ' The breakpoint scales are only replaced; unlike scalav, they never set the edit
                ' range.
                If tempil_bp1 > 0 Then
                    appscala = New DorroLio.DtbScalingOrFormula
                    appscala.LimitType = scalabp1.LimitType

                    If PotentiometerCalibration.CalibrationTableTools.ApplyLimitScaling(appscala, _calibrationValues) Then
                        scalabp1 = appscala.scaling.Clone
                        scalabp1.LimitType = 0 ' in questo caso solo per aggiornamento della scala
                    End If

                End If

                If tempil_bp2 > 0 Then
                    appscala = New DorroLio.DtbScalingOrFormula
                    appscala.LimitType = scalabp2.LimitType

                    If PotentiometerCalibration.CalibrationTableTools.ApplyLimitScaling(appscala, _calibrationValues) Then
                        scalabp2 = appscala.scaling.Clone
                        scalabp2.LimitType = 0 ' in questo caso solo per aggiornamento della scala
                    End If

                End If

            End If

            ' Disposed inside the same branch that created it, whether or not the read succeeded.
            tmp_limitsverifica.Dispose()

        End If
    End Sub
#End Region



#Region "Gestione controlli sulla griglia"

    ''' <summary>
    ''' Clicking a column header selects that breakpoint column over the rows from GetRowCount2() up
    ''' to GetRowCount(), and passes the list to ApplySelectedBreakpoints.
    ''' </summary>
    Private Sub SelectColumnBreakpoints(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Grid_New.ColumnHeaderMouseClick
        ' DataGridView column indexes are 0-based, and breakpoint indexes are 1-based.
        Dim itemcol As Integer = e.ColumnIndex + 1
        Dim gl As New List(Of CalneZa.EvneZa.GridBPsIndexes)


        '3D 
        Dim tmprowcount As Integer = GetRowCount() - GetRowCount2()
        ' The loop bound is inclusive: GetRowCount() = 10 and GetRowCount2() = 2 give nine
        ' entries, with Bp2 from 2 to 10.
        For internalrowcount As Integer = 0 To tmprowcount

            Dim New_GridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes = New CalneZa.EvneZa.GridBPsIndexes
            New_GridBPsIndexes.Bp2Index_Base1 = GetRowCount2() + internalrowcount
            New_GridBPsIndexes.Bp1Index_Base1 = itemcol
            gl.Add(New_GridBPsIndexes)

        Next

        ApplySelectedBreakpoints(gl)

    End Sub

    ''' <summary>
    ''' Works like the column-header handler with the roles swapped: the clicked row is fixed, and
    ''' Bp1 runs from GetColumnCount2() to GetColumnCount().
    ''' </summary>
    Private Sub SelectRowBreakpoints(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles Grid_New.RowHeaderMouseClick
        Dim itemrow As Integer = e.RowIndex + 1
        Dim gl As New List(Of CalneZa.EvneZa.GridBPsIndexes)

        Dim tmpcolcount As Integer = GetColumnCount() - GetColumnCount2()
        ' Inclusive bound, so there are GetColumnCount() - GetColumnCount2() + 1 entries.
        For internalcolcount As Integer = 0 To tmpcolcount

            Dim New_GridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes = New CalneZa.EvneZa.GridBPsIndexes
            New_GridBPsIndexes.Bp2Index_Base1 = itemrow 'sempre questo in quanto caso selezione riga 
            New_GridBPsIndexes.Bp1Index_Base1 = GetColumnCount2() + internalcolcount
            gl.Add(New_GridBPsIndexes)

        Next

        ApplySelectedBreakpoints(gl)

    End Sub

#End Region

#Region " visualizzatore 3d e watermarks "


    ''' <summary>
    ''' Rebuilds all Chart3d panels in a fixed order: top label, bottom label, legend, chart, then
    ''' the two marker watermarks. The watermarks are added last so that they draw above the
    ''' surface.
    ''' </summary>
    Friend Sub ArrangeChartPanels(ByVal mychart As NChart, ByVal TopLabel As NLabel, ByVal UnderLabel As NLabel, _
                        ByVal LegendaClassica As NLegend)

        ' Nothing is changed unless all four panels are given; the Nothing checks inside the block
        ' always pass.
        If Not (mychart Is Nothing) And Not (LegendaClassica Is Nothing) And Not (TopLabel Is Nothing) And Not (UnderLabel Is Nothing) Then


            ' Clearing first means the watermark indices set below always start from 0, even when
            ' this is called again.
            Chart3d.Panels.Clear()

            'inserisco le legende sopra e sotto ai grafici

            'legenda superiore
            If Not (TopLabel Is Nothing) Then
                Chart3d.Panels.Add(TopLabel)
                TopLabel.DockMode = PanelDockMode.Fill
                TopLabel.Padding = New NMarginsL(5, 0, 5, 0)
            End If

            'legenda inferiore
            If Not (UnderLabel Is Nothing) Then
                Chart3d.Panels.Add(UnderLabel)
                UnderLabel.DockMode = PanelDockMode.Fill
                UnderLabel.Padding = New NMarginsL(5, 0, 5, 0)
            End If

            If Not (LegendaClassica Is Nothing) Then
                Chart3d.Panels.Add(LegendaClassica) ' in tal modo la legenda viene definita e passata side by side al grafico facendo poi un legendizza dopo il dimensionamento e la posizione sul grafico
                ' A wide control, for example 800 by 600, puts the legend to the right; a tall or
                ' square one leaves it undocked.
                If Chart3d.Width > Chart3d.Height Then
                    LegendaClassica.DockMode = PanelDockMode.Right
                Else
                    LegendaClassica.DockMode = PanelDockMode.None
                End If
                LegendaClassica.Padding = New NMarginsL(1, 1, 5, 5)
            End If


            If Not (mychart Is Nothing) Then

                Chart3d.Panels.Add(mychart)

                ' Every branch below leaves all four margins at zero, so the chart gets 0 percent
                ' padding on each side of its parent.
                Dim NLeft As Single = 0.0F
                Dim NTop As Single = 0.0F
                Dim NRight As Single = 0.0F
                Dim NBottom As Single = 0.0F

                If LegendaClassica.DockMode = PanelDockMode.Right Then
                    If Not (LegendaClassica Is Nothing) Then
                        NRight = 0
                    Else
                        NRight = 0
                    End If
                Else
                    If Not (LegendaClassica Is Nothing) Then
                        NBottom = 0
                    Else
                        NBottom = 0
                    End If
                End If


                ' A bounds mode already chosen by the caller is kept. Otherwise 3D or
                ' non-Cartesian charts fit their area, and 2D Cartesian ones stretch to fill it.
                If mychart.BoundsMode = BoundsMode.None Then
                    If mychart.Enable3D = True OrElse Not TypeOf mychart Is NCartesianChart Then
                        mychart.BoundsMode = BoundsMode.Fit
                    Else
                        mychart.BoundsMode = BoundsMode.Stretch
                    End If
                End If

                ' Docked at the top, after the labels and the legend have been placed.
                mychart.DockMode = PanelDockMode.Top
                mychart.Padding = New NMarginsL(New NLength(NLeft, NRelativeUnit.ParentPercentage), New NLength(NTop, NRelativeUnit.ParentPercentage), New NLength(NRight, NRelativeUnit.ParentPercentage), New NLength(NBottom, NRelativeUnit.ParentPercentage))

            End If

            ' The index values assume that these two are the first watermarks in the collection
            ' after the clear: the working-point marker is 0 and the edit marker is 1.
            Chart3d.Panels.Add(Me.InizializzaWatermarkWorkingPointPerChart3d)
            Index_Of_3d_WorkingPoint_watermark = 0

            Chart3d.Panels.Add(Me.InizializzaWatermarkEditPerChart3d)
            Index_Of_3d_Edit_watermark = 1

            ' Brought to front so that the markers are not hidden by the chart panel added before
            ' them.
            Chart3d.Watermarks(Index_Of_3d_WorkingPoint_watermark).BringToFront()
            Chart3d.Watermarks(Index_Of_3d_Edit_watermark).BringToFront()

        End If
    End Sub

    ''' <summary>
    ''' Edit-cell marker: a blue cross with a narrow arm, hidden until a mouse-down on the chart
    ''' makes it visible.
    ''' </summary>
    Public Function InizializzaWatermarkEditPerChart3d() As NWatermark
        Dim retw As NWatermark = New NWatermark
        retw.Visible = False


        retw.FillStyle = New NImageFillStyle(CreateMarkerBitmap(System.Drawing.Color.Blue, 1))
        retw.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        retw.ContentAlignment = ContentAlignment.MiddleCenter
        Return retw
    End Function

    ''' <summary>
    ''' Working-point marker: a red cross with a wider arm, shown only while
    ''' ChartVar_ValidAnimationPoint is true.
    ''' </summary>
    Public Function InizializzaWatermarkWorkingPointPerChart3d() As NWatermark
        Dim retw As NWatermark = New NWatermark
        retw.Visible = False

        retw.FillStyle = New NImageFillStyle(CreateMarkerBitmap(System.Drawing.Color.Red, 3))
        retw.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        retw.ContentAlignment = ContentAlignment.MiddleCenter
        Return retw
    End Function

    ''' <summary>
    ''' Draws a 30 by 30 cross. A white cross one pixel wider is drawn first, then the coloured one
    ''' on top, which leaves a white outline: with myref 3, the white arm half-width is 4 and the
    ''' coloured one is 3.
    ''' </summary>
    Private Function CreateMarkerBitmap(ByVal mycolor As Color, ByVal myref As Integer) As Bitmap

        Dim GridErrorBmp As Bitmap
        Dim GridErrorBmpW As Integer
        Dim GridErrorGraphics As Graphics
        Dim GridErrorBrush As Brush

        GridErrorBmpW = 30
        ' 32-bit ARGB, so the pixels outside the cross stay transparent.
        GridErrorBmp = New Bitmap(GridErrorBmpW, GridErrorBmpW, PixelFormat.Format32bppArgb)
        GridErrorGraphics = System.Drawing.Graphics.FromImage(GridErrorBmp)

        ' Opaque white, used for the outline.
        GridErrorBrush = New SolidBrush(Color.FromArgb(&HFF, &HFF, &HFF, &HFF))
        ' The rectangle is 29 by 29 so that the cross edges fall inside the 30-pixel bitmap.
        GridErrorGraphics.FillPolygon(GridErrorBrush, CreateCrossPolygon(New RectangleF(0, 0, GridErrorBmpW - 1, GridErrorBmpW - 1), myref + 1))
        GridErrorBrush.Dispose()

        GridErrorBrush = New SolidBrush(mycolor)
        GridErrorGraphics.FillPolygon(GridErrorBrush, CreateCrossPolygon(New RectangleF(0, 0, GridErrorBmpW - 1, GridErrorBmpW - 1), myref)) 'The Bitmap used as FillStyle returns a Black FillStyle instead of the bitmap one (the wrong) when the image is too small

        GridErrorBrush.Dispose()
        GridErrorGraphics.Dispose()

        Return GridErrorBmp
    End Function

    ''' <summary>
    ''' Returns a 12-point plus sign whose arms reach the rectangle's edges and whose half-width
    ''' from the centre is amount.
    ''' </summary>
    Private Function CreateCrossPolygon(ByVal ptRect As RectangleF, ByVal amount As Integer) As PointF()
        Dim poly(11) As PointF

        ' For the 0 to 29 rectangle the centre is 14.5, so amount 3 gives the arm edges at 11.5
        ' and 17.5.
        Dim middlex As Single = ptRect.X + ((ptRect.Width) / 2)
        Dim middley As Single = ptRect.Y + ((ptRect.Height) / 2)
        Dim lx As Single = middlex - amount
        Dim rx As Single = middlex + amount
        Dim ty As Single = middley - amount
        Dim by As Single = middley + amount

        ' The points go clockwise, starting from the top of the vertical arm.
        poly(0).X = lx : poly(0).Y = ptRect.Top
        poly(1).X = rx : poly(1).Y = ptRect.Top
        poly(2).X = rx : poly(2).Y = ty
        poly(3).X = ptRect.Right : poly(3).Y = ty
        poly(4).X = ptRect.Right : poly(4).Y = by
        poly(5).X = rx : poly(5).Y = by
        poly(6).X = rx : poly(6).Y = ptRect.Bottom
        poly(7).X = lx : poly(7).Y = ptRect.Bottom
        poly(8).X = lx : poly(8).Y = by
        poly(9).X = ptRect.X : poly(9).Y = by
        poly(10).X = ptRect.X : poly(10).Y = ty
        poly(11).X = lx : poly(11).Y = ty

        Return poly

    End Function


    Public Sub On3dChartPreviewkeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        ProcessChartPreviewkeyDownEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Left and Right move the current cell one breakpoint column (bp1); Up and Down move it one
    ''' row (bp2). Other keys are ignored.
    ''' </summary>
    Public Sub ProcessChartPreviewkeyDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
        Select Case e.KeyCode
            Case Keys.Left
                Dim bp2, bp1 As Integer
                GetCurrentCell(bp2, bp1)

                SetCurrentCell(bp2, bp1 - 1)
            Case Keys.Right
                Dim bp2, bp1 As Integer
                GetCurrentCell(bp2, bp1)

                SetCurrentCell(bp2, bp1 + 1)
            Case Keys.Up
                Dim bp2, bp1 As Integer
                GetCurrentCell(bp2, bp1)

                SetCurrentCell(bp2 - 1, bp1)
            Case Keys.Down
                Dim bp2, bp1 As Integer
                GetCurrentCell(bp2, bp1)

                SetCurrentCell(bp2 + 1, bp1)
        End Select
    End Sub

    ''' <summary>
    ''' The HandledMouseEventArgs cast relies on WinForms passing that type for MouseWheel. Setting
    ''' Handled stops the default wheel scrolling.
    ''' </summary>
    Public Sub On3dChartMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ProcessMouseWheelEvent(sender, e)
        CType(e, System.Windows.Forms.HandledMouseEventArgs).Handled = True
    End Sub

    ''' <summary>
    ''' One wheel notch up raises the value through BUTTON01 and one notch down lowers it through
    ''' BUTTON02; a zero delta does nothing.
    ''' </summary>
    Public Sub ProcessMouseWheelEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Delta > 0 Then ' incremento
            HandleToolbarButton("BUTTON01")
        ElseIf e.Delta < 0 Then ' decremento
            HandleToolbarButton("BUTTON02")

        End If
    End Sub

    Public Sub On3dChartMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ProcessMouseDownEventIn3dChart(sender, e)

    End Sub



    ''' <summary>
    ''' Moves the edit cell to the surface vertex nearest the click, toggling it in the
    ''' multi-selection when Ctrl is held, and then shows the marker watermarks again.
    ''' </summary>
    Public Sub ProcessMouseDownEventIn3dChart(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim appstr As New System.Text.StringBuilder

        'prima ancora di iniziare con la gestione dei punti rimuovo tutte le selezioni precedenti evidenziate dai watermarks
        For i = 0 To Chart3d.Watermarks.Count - 1
            ' All markers are hidden before the new position is worked out, so none is left
            ' showing the old cell.
            Chart3d.Watermarks(i).Visible = False
        Next


        ' Get the element at the screen position
        Dim hitTestResult As NHitTestResult = Chart3d.HitTest(e.X, e.Y)

        ' Besides building a text, this call fills extern_current_x_index and
        ' extern_current_z_index when a surface point is hit. If anything else is hit, those
        ' fields keep their previous values.
        Dim actkey As String = GetHitTestDescription(e.X, e.Y, hitTestResult)

        ' The grid offsets are added to the surface vertex indices. With both offsets at 1 and the
        ' vertex x = 3, z = 2, the target is row 3, column 4.
        Dim old_iSel_Bp2Index As Integer = GetRowCount2() 'griglia tenuta conto degli offset. 
        Dim old_iSel_Bp1Index As Integer = GetColumnCount2() 'griglia tenuta conto degli offset. 

        Dim curgridvalues As MelriZa.Controllo_tipo_CalibrationArray.PointXZ

        ' GetCurrentCell returns the row as z and the column as x, matching the sums below.
        GetCurrentCell(curgridvalues.z, curgridvalues.x)
        'Aggiorna il punto selezionato ( punto con sfondo rosso)
        If old_iSel_Bp2Index + extern_current_z_index <> curgridvalues.z Or old_iSel_Bp1Index + extern_current_x_index <> curgridvalues.x Then


            ' With Ctrl held, the clicked cell is toggled in the current selection: removed if it
            ' is already there, added if it is not.
            If My.Computer.Keyboard.CtrlKeyDown Then
                Dim Selected_GridBPsIndexes As List(Of CalneZa.EvneZa.GridBPsIndexes) = New List(Of CalneZa.EvneZa.GridBPsIndexes)
                CollectSelectedBreakpoints(Selected_GridBPsIndexes)
                Dim existsindex As Boolean = False

                ' Exit For right after Remove keeps the enumeration from going on over a changed
                ' list.
                For Each s As CalneZa.EvneZa.GridBPsIndexes In Selected_GridBPsIndexes
                    If ((s.Bp2Index_Base1 = (old_iSel_Bp2Index + extern_current_z_index)) And (s.Bp1Index_Base1 = (old_iSel_Bp1Index + extern_current_x_index))) Then
                        existsindex = True
                        Selected_GridBPsIndexes.Remove(s)
                        Exit For
                    End If
                Next
                ' The new entry uses the same 1-based, offset-adjusted indices as the comparison
                ' above.
                If Not existsindex Then
                    Dim new_GridBPsIndexes As CalneZa.EvneZa.GridBPsIndexes = New CalneZa.EvneZa.GridBPsIndexes
                    new_GridBPsIndexes.Bp2Index_Base1 = old_iSel_Bp2Index + extern_current_z_index
                    new_GridBPsIndexes.Bp1Index_Base1 = old_iSel_Bp1Index + extern_current_x_index
                    Selected_GridBPsIndexes.Add(new_GridBPsIndexes)
                End If
                ' The current cell moves before the selection is applied, in both branches.
                SetCurrentCell(old_iSel_Bp2Index + extern_current_z_index, old_iSel_Bp1Index + extern_current_x_index)
                ApplySelectedBreakpoints(Selected_GridBPsIndexes)
            Else
                SetCurrentCell(old_iSel_Bp2Index + extern_current_z_index, old_iSel_Bp1Index + extern_current_x_index)
            End If
        End If

        ' abilita i punti colorati nella griglia azulro e rosso
        Chart3d.Watermarks(Index_Of_3d_Edit_watermark).Visible = True
        ' The edit marker is always shown again; the working-point marker is shown only when a
        ' valid animation point exists.
        If ChartVar_ValidAnimationPoint Then
            Chart3d.Watermarks(Index_Of_3d_WorkingPoint_watermark).Visible = True
        End If

        ' Any watermarks after the first two are made visible again as well.
        For i = 2 To Chart3d.Watermarks.Count - 1
            Chart3d.Watermarks(i).Visible = True
        Next

    End Sub


    ''' <summary>
    ''' Returns "" unless a surface data point was hit. For a hit it also runs the nearest-vertex
    ''' search and refreshes the chart.
    ''' </summary>
    Private Function GetHitTestDescription(ByVal iX As Integer, ByVal iY As Integer, ByVal hitTestResult As NHitTestResult) As String
        Dim retstr As String

        Dim iHitTestElement As Integer = Fix(hitTestResult.ChartElement)
        retstr = ""
        Select Case hitTestResult.ChartElement
            Case ChartElement.SurfaceDataPoint

                '3D Chart
                retstr = "Surface data point [" + _
                 hitTestResult.SurfaceDataPointX.ToString() + _
                 ", " + _
                 hitTestResult.SurfaceDataPointZ.ToString()

                Dim bpx, bpz As Integer

                ' The bpx and bpz outputs are not read afterwards; the result used by the caller
                ' is in the extern index fields.
                GetNearest3dVertext(iX, iY, hitTestResult.SurfaceDataPointX, hitTestResult.SurfaceDataPointZ, bpx, bpz)

                Chart3d.Refresh()

        End Select
        Return retstr
    End Function

    ''' <summary>
    ''' Of the four corners of the surface cell that was hit, picks the one nearest the mouse on
    ''' screen and stores its x and z indices in extern_current_x_index and extern_current_z_index.
    ''' </summary>
    Public Sub GetNearest3dVertext(ByVal mouse_x As Integer, ByVal mouse_y As Integer, ByVal SurfaceDataPointX As Integer, ByVal SurfaceDataPointZ As Integer, ByRef vxX As Integer, ByRef vxZ As Integer)

        ' Leaves early when there are no watermarks, because the edit watermark's transform is
        ' needed to convert view points to parent coordinates.
        If Chart3d.Watermarks.Count = 0 Then Exit Sub

        Dim wr As NWatermark = Chart3d.Watermarks(Index_Of_3d_Edit_watermark)

        ' Assumes that the first chart's first series is the grid surface.
        Dim chartArea As NChart = Chart3d.Charts(0)
        Dim series As NGridSurfaceSeries = chartArea.Series(0)

        Dim gridSizeX As Integer = series.Data.GridSizeX
        Dim gridSizeZ As Integer = series.Data.GridSizeZ

        Dim screenPosition As NPointF = New NPointF()                                                           'Posizione sullo schermo valori punti
        Dim value As NVector3DF = New NVector3DF()                                                              'Valore punto
        Dim modelPosition As NVector3DF = New NVector3DF()                                                      'Posizione mondo punto

        Dim modelToView As NModel3DToViewTransformation = New NModel3DToViewTransformation(Chart3d.View.Context, chartArea.Projection)    'Modello riferimento a 3D per punti grafico

        ' The corners go around the cell from (x, z) to (x+1, z), (x+1, z+1) and (x, z+1).
        Dim vert(3) As PointXZ
        vert(0).z = SurfaceDataPointZ
        vert(0).x = SurfaceDataPointX
        vert(1).z = SurfaceDataPointZ
        vert(1).x = SurfaceDataPointX + 1
        vert(2).z = SurfaceDataPointZ + 1
        vert(2).x = SurfaceDataPointX + 1
        vert(3).z = SurfaceDataPointZ + 1
        vert(3).x = SurfaceDataPointX

        Dim min_def As Double = Double.MaxValue
        Dim j As Integer = 0
        Do
            ' Each corner goes from data values to model space through the three axes, then to
            ' view space through the chart projection, then to parent coordinates through the
            ' watermark, so that it can be compared with the mouse position.
            value.X = series.XValues(vert(j).x)
            value.Z = series.ZValues(vert(j).z)
            value.Y = series.Data.GetDoubleValue(vert(j).x, vert(j).z)

            modelPosition.X = chartArea.Axis(Nevron.Chart.StandardAxis.PrimaryX).TransformScaleToModel(False, value.X)
            modelPosition.Y = chartArea.Axis(Nevron.Chart.StandardAxis.PrimaryY).TransformScaleToModel(False, value.Y)
            modelPosition.Z = chartArea.Axis(Nevron.Chart.StandardAxis.Depth).TransformScaleToModel(False, value.Z)
            modelToView.Transform(modelPosition, screenPosition)
            wr.TransformViewPointToParent(screenPosition)

            ' Euclidean distance in pixels from the projected corner to the mouse.
            Dim new_def As Double = Math.Sqrt((screenPosition.X - mouse_x) ^ 2 + (screenPosition.Y - mouse_y) ^ 2)
            ' The strict comparison keeps the earlier corner on a tie: distances 12, 5, 9 and 5
            ' pick corner 1.
            If new_def < min_def Then
                min_def = new_def
                extern_current_x_index = vert(j).x
                extern_current_z_index = vert(j).z

            End If

            j += 1
        Loop Until j > 3

    End Sub

    ''' <summary>
    ''' Detaches and then reattaches each StripGrafico handler, so every handler stays attached
    ''' exactly once however many times this is called.
    ''' </summary>
    Public Sub ResetEventiStripGrafico()
        Try
            ' RemoveHandler on a delegate that is not attached does nothing, so the first call
            ' does not fail.
            RemoveHandler StripGrafico.MouseDoubleClick, AddressOf OnBlankEvent
            RemoveHandler StripGrafico.Enter, AddressOf UpdateMenuButtonStates
            RemoveHandler StripGrafico.Leave, AddressOf OnSpareEvent
            RemoveHandler StripGrafico.MouseMove, AddressOf OnGraphMouseUp
            RemoveHandler StripGrafico.MouseDown, AddressOf OnGraphMouseDown
            RemoveHandler StripGrafico.MouseUp, AddressOf OnGraphMouseClick
            RemoveHandler StripGrafico.Resize, AddressOf OnProportionsUpdated
            RemoveHandler StripGrafico.KeyDown, AddressOf HandleEditorKeyDown
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ' These are reattached even if the removal block threw, so after this method every event
        ' is wired.
        AddHandler StripGrafico.MouseDoubleClick, AddressOf OnBlankEvent
        AddHandler StripGrafico.Enter, AddressOf UpdateMenuButtonStates
        AddHandler StripGrafico.Leave, AddressOf OnSpareEvent
        AddHandler StripGrafico.MouseMove, AddressOf OnGraphMouseUp
        AddHandler StripGrafico.MouseDown, AddressOf OnGraphMouseDown
        AddHandler StripGrafico.MouseUp, AddressOf OnGraphMouseClick
        AddHandler StripGrafico.Resize, AddressOf OnProportionsUpdated
        AddHandler StripGrafico.KeyDown, AddressOf HandleEditorKeyDown
    End Sub




#End Region

End Class
End Namespace
