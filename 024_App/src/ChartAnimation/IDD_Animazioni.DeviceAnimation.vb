' Animates calibration tables from channel readings. For each loaded calibration form it reads one
' or two channels, converts each reading to a physical value, finds the matching breakpoint cell
' in the filtered grid and passes the result to the 2D or 3D chart fields. UpdateAnimatedChannels
' is the entry point. It calls LoadChannelValue once per channel, then SelectNearestBreakpoints or
' SelectBreakpointsByInterval depending on the table object's tipo, then copies the search results
' into the chart fields. All shared state lives in CalibrationGlobals.Calibrations(i):
' LastDatoX_Grid holds the last readings formatted as text or the failure marker "no",
' LastBp1_trovato and LastBp2_trovato hold the last found indexes, and the ChartVar_animated_pre_*
' fields carry results from the search to the charts. Each search must run after the channel reads
' of the same pass, because it relies on the markers those reads leave.
Option Strict Off
Option Explicit On

Imports App.Calibration
Imports AppForms
Imports AppState
Imports AppState2
Imports AppWindowState
Imports CalibrationEditor
Imports CalibrationEditor2
Imports ChartLayoutHelpers
Imports ChartVisibilityHelpers
Imports GallaNor
Imports CalneZa
Imports FeatureAccess

Namespace ChartAnimation

''' <summary>
''' The module keeps no state of its own; every routine takes a form index i and works on
''' CalibrationGlobals.Calibrations(i) and the matching CalibrationGlobals.CalibrationMenus(i), so
''' that index must be valid in both arrays.
''' </summary>
Module ChannelAnimator


    'subroutine richiama sola lettura delle variabili relative all'animazione
    Public Sub UpdateAnimatedChannels()
        ' Runs one animation pass over every calibration entry: read the channels, search the
        ' breakpoints, then update the chart fields. When CalibrationGlobals.IsDirty is set, forms
        ' of any TabelType take part; otherwise only forms whose TabelType is 1. A form needs
        ' IsVectorFlagSet, and the read also needs all three extern_animation flags; if any flag
        ' is off, the else branch resets the form's markers and the 3D point instead of reading.
        Dim i As Integer
        Dim ind As Integer
        Dim ind2 As Integer
        ' Index into OGGETTI_ARRAY taken from indice_oggetto; the tipo of that object chooses how
        ' many channels are read and which search runs.
        Dim tab_obj_ind As Integer
        Dim canale_animazione As Integer
        ' Grid row that StripRC points at, or -1 when it points at none; it is compared with the
        ' channel rows 3 and 4 to set the find flags.
        Dim indice_stripRC As Integer
        ' The find flags are true only when a channel's grid row equals indice_stripRC, and they
        ' gate RedrawOnlineGridValues so that the strip redraw follows only the channel on that
        ' row.
        Dim find_bp As Boolean
        Dim find_bp1 As Boolean
        Dim find_bp2 As Boolean
        ' The readings arrive here through LoadChannelValue's ByRef argument and are then passed
        ' by value to the search routines.
        Dim valore_bp1 As Double
        Dim valore_bp2 As Double


        Dim loop_all_forms As Boolean

        ' Read once before the loop, so a change of IsDirty during the pass does not change which
        ' forms are visited.
        loop_all_forms = CalibrationGlobals.IsDirty

        Dim stat_tab_obj_count As Short

        ' UBound gives the last valid index, so the loop covers every entry; for a zero-length
        ' array UBound is -1 and the loop body never runs.
        stat_tab_obj_count = UBound(CalibrationGlobals.Calibrations)


        For i = 0 To stat_tab_obj_count

            ' Forms that are not loaded are skipped entirely, so their LastDatoX_Grid and found
            ' indexes keep whatever an earlier pass left.
            If CalibrationGlobals.Calibrations(i).FormLoaded Then
                If CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 1 Or loop_all_forms Then

                    ' ResyncPending works as a one-shot flag. It is cleared before
                    ' SyncCalibrationFromDevice, so the sync runs at most once per request, on the
                    ' first form of the pass that qualifies, however many forms follow.
                    If CalibrationProgressMonitor.ResyncPending Then
                        CalibrationProgressMonitor.ResyncPending = False
                        CalibrationEditorModule.SyncCalibrationFromDevice()
                    End If

                    If CalibrationGridHelper.IsVectorFlagSet(i) Then
                        ' A channel is read only when the reference is valid, the variable is
                        ' active and a request is pending; otherwise the else branch clears this
                        ' form's markers and indexes.
                        If CalibrationGlobals.Calibrations(i).extern_animation_referenceOK And CalibrationGlobals.Calibrations(i).extern_animation_activeVar And CalibrationGlobals.Calibrations(i).extern_animation_requested Then
                            tab_obj_ind = CalibrationGlobals.Calibrations(i).indice_oggetto

                            ' StripRC 1 or 2 points at grid row 3, the row of the first channel,
                            ' and StripRC 3 points at row 4, the row of the second channel; 0,
                            ' negative or other values leave -1, which matches no channel row.
                            indice_stripRC = -1
                            If CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).StripRC > 0 Then
                                Select Case CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).StripRC
                                    Case 1
                                        indice_stripRC = 3
                                    Case 2
                                        indice_stripRC = 3
                                    Case 3
                                        indice_stripRC = 4
                                End Select
                            End If

                            ' tipo decides the work. 2, 4, 62, 64 read one channel and use the
                            ' nearest search. 7, 67 read one channel and use the interval search
                            ' on rows. 3, 5, 63, 65 read two channels and use the nearest search.
                            ' 8, 68 read two channels and use the interval search on both axes.
                            Select Case CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).tipo
                                Case 2, 4, 62, 64
                                    ' The first channel always goes with grid row 3 and animation
                                    ' channel 1; ind also selects the MinEdit and MaxEdit limits
                                    ' passed to the strip redraw.
                                    ind = 3
                                    canale_animazione = 1
                                    find_bp1 = (ind = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 1, canale_animazione, ind, find_bp1, valore_bp1)


                                    ' LoadChannelValue leaves "no" in LastDatoX_Grid(1) after a
                                    ' failed read, so the search runs only on a value that was
                                    ' actually obtained.
                                    If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> "no" Then
                                        If CalibrationGlobals.Calibrations(i).FormLoaded Then
                                            ' The search writes its results into the
                                            ' ChartVar_animated_pre_* fields that the block below
                                            ' copies into the 2D chart fields.
                                            SelectNearestBreakpoints(i, valore_bp1, valore_bp2)
                                        End If
                                    End If

                                    If CalibrationGlobals.Calibrations(i).FormLoaded Then

                                        If CalibrationGridHelper.Is2DChartVisible(i) Then

                                            ' If either marker is "no", there is no valid point
                                            ' this pass, so the grid values are reloaded through
                                            ' Animate_New_Or_Reload_GridValues instead of showing
                                            ' a marker.
                                            If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no" Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no" Then
                                                ChartModeManager.Animate_New_Or_Reload_GridValues(i)
                                            Else
                                                ' Each copy is made only when the value changed, and
                                                ' the BP value is copied together with the BP index
                                                ' so that the two stay consistent.
                                                CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = True
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val
                                                End If
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val
                                                End If
                                                ' The strip redraw needs axis slot 1, which
                                                ' ResolveAxisSlot gives for StripRC 1 and 2, and
                                                ' also needs the channel to be on the strip row.
                                                ' With StripRC 1 or 2 both conditions hold; with
                                                ' StripRC 3 neither does, so no redraw happens.
                                                If ResolveAxisSlot(i, tab_obj_ind) = 1 And find_bp1 Then
                                                    ChartModeManager.RedrawOnlineGridValues(i, tab_obj_ind, valore_bp1, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MinEdit, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MaxEdit, ind)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case 7, 67
                                    ' The channel read is the same as for the nearest-search types
                                    ' above; only the search routine and the breakpoint axis
                                    ' copied to the chart differ.
                                    ind = 3
                                    canale_animazione = 1
                                    find_bp1 = (ind = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 1, canale_animazione, ind, find_bp1, valore_bp1)


                                    If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> "no" Then
                                        If CalibrationGlobals.Calibrations(i).FormLoaded Then
                                            ' For these types the interval search scans the row
                                            ' axis, so its hit lands in LastBp2_trovato while
                                            ' LastBp1_trovato is fixed at 1.
                                            SelectBreakpointsByInterval(i, valore_bp1, valore_bp2)
                                        End If
                                    End If

                                    If CalibrationGlobals.Calibrations(i).FormLoaded Then

                                        If CalibrationGridHelper.Is2DChartVisible(i) Then

                                            If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no" Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no" Then
                                                ChartModeManager.Animate_New_Or_Reload_GridValues(i)
                                            Else
                                                CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = True
                                                ' For 7 and 67 the interval search stores its hit on
                                                ' the Bp2 (row) axis, so the 2D chart takes the Bp2
                                                ' breakpoint, while the reading itself is in Bp1.
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val
                                                End If
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP_Val
                                                End If
                                                If ResolveAxisSlot(i, tab_obj_ind) = 1 And find_bp1 Then
                                                    ChartModeManager.RedrawOnlineGridValues(i, tab_obj_ind, valore_bp1, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MinEdit, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MaxEdit, ind)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case 3, 5, 63, 65
                                    ' The first channel reads grid row 3 into valore_bp1 and the
                                    ' second reads row 4 into valore_bp2. Each call rewrites both
                                    ' markers, so the second read decides them: a failure on the
                                    ' first channel followed by a success on the second leaves no
                                    ' "no" marker.
                                    ind = 3
                                    canale_animazione = 1
                                    find_bp1 = (ind = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 1, canale_animazione, ind, find_bp1, valore_bp1)

                                    ind2 = 4
                                    canale_animazione = 2
                                    find_bp2 = (ind2 = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 2, canale_animazione, ind2, find_bp2, valore_bp2)


                                    ' Both markers must be clear before the nearest search runs on
                                    ' the pair of readings.
                                    If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> "no" And CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) <> "no" Then
                                        If CalibrationGlobals.Calibrations(i).FormLoaded Then
                                            SelectNearestBreakpoints(i, valore_bp1, valore_bp2)
                                        End If
                                    End If

                                    If CalibrationGlobals.Calibrations(i).FormLoaded Then

                                        If CalibrationGridHelper.Is2DChartVisible(i) Then

                                            If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no" Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no" Then
                                                ChartModeManager.Animate_New_Or_Reload_GridValues(i)
                                            Else
                                                CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = True
                                                ' With two channels, slot 1 puts the first channel's
                                                ' reading and breakpoint on the 2D chart, and slot 2
                                                ' puts the second channel's. StripRC 1 or 2 enables
                                                ' the first block and StripRC 3 the second, so at
                                                ' most one of them runs in a pass.
                                                If ResolveAxisSlot(i, tab_obj_ind) = 1 And find_bp1 Then
                                                    If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val Then
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val
                                                    End If
                                                    If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP Then
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val
                                                    End If
                                                    ChartModeManager.RedrawOnlineGridValues(i, tab_obj_ind, valore_bp1, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MinEdit, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).MaxEdit, ind)
                                                End If
                                                If ResolveAxisSlot(i, tab_obj_ind) = 2 And find_bp2 Then
                                                    If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val Then
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val
                                                    End If
                                                    If CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP Then
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP
                                                        CalibrationGlobals.Calibrations(i).ChartVar_animated_2D_BP_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP_Val
                                                    End If
                                                    ChartModeManager.RedrawOnlineGridValues(i, tab_obj_ind, valore_bp2, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind2).MinEdit, CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind2).MaxEdit, ind2)
                                                End If
                                            End If
                                        ElseIf CalibrationGridHelper.Is3DView(i) Then
                                            If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no" Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no" Then
                                                If CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = False
                                                    ChartVisibilityService.RefreshChartVarPoint(i)
                                                End If
                                            Else
                                                CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = True

                                                ' The x and y values change together: a change on
                                                ' either axis rewrites both and redraws the preview
                                                ' point. The BP indexes follow the same rule but
                                                ' call RefreshChartVarPoint.
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_x_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val Or CalibrationGlobals.Calibrations(i).ChartVar_animated_y_Val <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_x_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_y_Val = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val

                                                    ChartVisibilityService.RedrawChartVarPreviewPoint(i)
                                                End If
                                                If CalibrationGlobals.Calibrations(i).ChartVar_animated_x_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP Or CalibrationGlobals.Calibrations(i).ChartVar_animated_y_BP <> CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP Then
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_x_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP
                                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_y_BP = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP

                                                    ChartVisibilityService.RefreshChartVarPoint(i)
                                                End If
                                            End If
                                        End If
                                    End If

                                Case 8, 68
                                    ' These types read both channels and run the interval search
                                    ' on both axes, but this branch updates no chart field after
                                    ' the search.
                                    ind = 3
                                    canale_animazione = 1
                                    find_bp = (ind = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 1, canale_animazione, ind, find_bp, valore_bp1)

                                    ind = 4
                                    canale_animazione = 2
                                    find_bp = (ind = indice_stripRC)
                                    Call LoadChannelValue(i, tab_obj_ind, 2, canale_animazione, ind, find_bp, valore_bp2)


                                    If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> "no" And CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) <> "no" Then
                                        If CalibrationGlobals.Calibrations(i).FormLoaded Then
                                            SelectBreakpointsByInterval(i, valore_bp1, valore_bp2)
                                        End If
                                    End If

                                ' Tables with tipo 6 or 66 read no channel here, so their markers
                                ' and found indexes stay as they were.
                                Case 6
                                Case 66

                            End Select

                        Else
                            ' The flags failed. A loaded form gets both markers set to "no" and
                            ' both found indexes set to 0, so the next enabled pass treats any
                            ' reading as new and searches and highlights again.
                            If CalibrationGlobals.Calibrations(i).FormLoaded Then

                                If CalibrationGlobals.Calibrations(i).extern_animation_activeVar Then
                                    ' HighlightLastFoundCell is called for the current object only
                                    ' while the active-variable flag is still set.
                                    CalibrationGridHelper.HighlightLastFoundCell(i, CalibrationGlobals.Calibrations(i).indice_oggetto)
                                End If

                                CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no"
                                CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no"
                                CalibrationGlobals.Calibrations(i).LastBp2_trovato = 0
                                CalibrationGlobals.Calibrations(i).LastBp1_trovato = 0
                            End If

                            ' The 3D reset runs only while ChartVar_ValidAnimationPoint is set, so
                            ' it happens once per loss of the point. The BP fields go to -1, which
                            ' differs from every index the searches store, so the next valid point
                            ' triggers a refresh.
                            If CalibrationGridHelper.Is3DView(i) Then
                                If CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint Then
                                    CalibrationGlobals.Calibrations(i).ChartVar_ValidAnimationPoint = False

                                    ' aggiorna resto del chart
                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_x_BP = -1
                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_y_BP = -1
                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_x_Val = -1
                                    CalibrationGlobals.Calibrations(i).ChartVar_animated_y_Val = -1

                                    ChartVisibilityService.RefreshChartVarPoint(i)
                                End If
                            End If
                        End If
                    End If

                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' Reads one animation channel for form i and returns its value in valore_bp in physical units,
    ''' while keeping the LastDatoX_Grid markers up to date: "no" after a failure, cleared after a
    ''' success. TabelType 0 takes the value by name from shared chart data. Any other TabelType
    ''' reads raw bytes from the device and applies the sign and scaling rules stored on grid row
    ''' ind. In the device path a failed read leaves valore_bp unwritten, so the caller keeps its
    ''' previous value.
    ''' </summary>
    Public Sub LoadChannelValue(ByVal i As Integer, ByVal tab_obj_ind As Integer, ByVal numero_canale As Integer, ByVal canale_animazione As Integer, ByVal ind As Integer, ByVal find_bp As Boolean, ByRef valore_bp As Double)
        Dim k As Integer
        Dim fondo_scala As Double
        Dim denominatore As Double
        Dim factory_name As String = ""
        ' The factory name of grid row ind is the key for both the channel lookup in the device
        ' description and the address computation.
        factory_name = CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).StatTabOFactoryName
        Dim retbyte As Boolean
        ' Receives the raw device reading as an unsigned 64-bit number before any sign handling or
        ' scaling.
        Dim puntamento As UInt64
        Dim xml_loaded As Boolean
        Dim returnedByteArr() As Byte

        ' TabelType 0 reaches this routine from UpdateAnimatedChannels only when
        ' CalibrationGlobals.IsDirty is set, because that loop otherwise takes only TabelType 1.
        If CalibrationGlobals.Calibrations(i).BasicCalibrationInfo.TabelType = 0 Then
            ' Nothing here sets CustomTitle, so the description lookup below repeats on every call
            ' while CustomTitle is empty.
            If CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).CustomTitle = "" Then
                Dim elf_oriented As Boolean = CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey).ElfOriented
                Dim device_path As String = CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName
                Dim ds As New DataSet
                ' Only when the device description loads into ds are the address computed and the
                ' Channels table searched; a false return skips both and goes straight to the
                ' value lookup.
                If CalibrationGlobals.Calibrations(i).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppRoot.MainForms.MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, ds, device_path, xml_loaded, 0, False, False, 0, 0, Not ApplicationModule.IsDirty, False, False, False) Then
                    CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.CalcolaIndirizzoASize(CalibrationGlobals.Calibrations(i).ECTCommObj, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, CalibrationEditorModule.IsOnline, factory_name, 0)
                    Dim dt As DataTable = ds.Tables("Channels")
                    Dim rows() As DataRow = New DataRow() {}
                    If elf_oriented Then
                        ' ELF-oriented devices match on FactoryName, with single quotes doubled as
                        ' the DataTable filter syntax requires; for example, a name A'B becomes
                        ' 'A''B'. Only rows with an address are kept, and the Validated condition
                        ' is added only when the table has that column.
                        Dim filtro As String = "(FactoryName = '" & factory_name.Replace("'", "''") & "') AND (Address <> '')"
                        If dt.Columns.Contains("Validated") Then filtro &= " AND (Validated=True)"
                        rows = dt.Select(filtro)
                        ' The selected rows pass through CommonModuleAC.RiduciRigheInBaseACase2
                        ' with the same factory name before the count test below.
                        CommonModuleAC.RiduciRigheInBaseACase2(rows, "FactoryName", factory_name, True)
                    Else
                        ' Other devices match the factory name against TabAdr as an unquoted
                        ' expression; an empty name leaves rows empty.
                        If factory_name <> "" Then rows = dt.Select("TabAdr = " & factory_name)
                    End If
                    ' Exactly one matching row is required; no match or several matches leave
                    ' DtbTitle and FactoryName as they were.
                    If rows.Length = 1 Then
                        ' Str(0) yields " 0" and Trim removes the space, so the columns read are
                        ' VarNameL0 and VarNameL1; the value lookups below index DtbTitle with
                        ' LanguageId and LanguageMode.
                        CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DtbTitle(0) = CStr(rows(0)("VarNameL" & Trim(Str(0))))
                        CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DtbTitle(1) = CStr(rows(0)("VarNameL" & Trim(Str(1))))
                        CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.VarSource.FactoryName = CStr(rows(0)("FactoryName"))
                    End If
                End If
                ds.Dispose()
            End If
            ' The markers are cleared before the lookups, so any success leaves them empty; they
            ' become "no" only when all three lookups fail.
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = ""
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = ""
            ' Three keys are tried in order, stopping at the first success: FactoryName, then the
            ' title in LanguageId, then the title in LanguageMode.
            If Not ApplicationModule.LocalSharedData.GetChartingTooolChannelValue(ApplicationModule.RemoteChartValues, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, CalibrationGlobals.Calibrations(i).device_selezionato_descrizione_IDSymbol, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.VarSource.FactoryName, valore_bp) Then
                If Not ApplicationModule.LocalSharedData.GetChartingTooolChannelValue(ApplicationModule.RemoteChartValues, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, CalibrationGlobals.Calibrations(i).device_selezionato_descrizione_IDSymbol, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DtbTitle(CalibrationGlobals.LanguageId), valore_bp) Then
                    If Not ApplicationModule.LocalSharedData.GetChartingTooolChannelValue(ApplicationModule.RemoteChartValues, CalibrationGlobals.Calibrations(i).Device_selezionato_DeviceKey, CalibrationGlobals.Calibrations(i).device_selezionato_descrizione_IDSymbol, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DtbTitle(CalibrationGlobals.LanguageMode), valore_bp) Then
                        ' The highlight needs a loaded form and a visible "BUTTON20" item in
                        ' ToolStripVettore, but the markers and indexes below are reset in every
                        ' case.
                        If CalibrationGlobals.Calibrations(i).FormLoaded Then
                            'controlla visibilita
                            If CalibrationGlobals.CalibrationMenus(i).GetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON20")) Then
                                CalibrationGridHelper.HighlightLastFoundCell(i, tab_obj_ind)
                            End If
                        End If
                        CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no"
                        CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no"
                        CalibrationGlobals.Calibrations(i).LastBp2_trovato = 0
                        CalibrationGlobals.Calibrations(i).LastBp1_trovato = 0
                    End If
                End If
            End If
        Else
            ' The address and scaling are set up again only while AddressIsOk reports false for
            ' the current online state; otherwise the routine goes straight to the read.
            If Not CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.AddressIsOk(CalibrationEditorModule.IsOnline) Then
                ' This path keys the device by the channel's DbMisBasePuro_get, whereas the
                ' TabelType 0 path uses Device_selezionato_DeviceKey.
                Dim elf_oriented As Boolean = CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DbMisBasePuro_get).ElfOriented
                Dim device_path As String = CalibrationGlobals.Calibrations(i).Device_selezionato_fullPathDeviceName
                Dim ds As New DataSet
                If CalibrationGlobals.Calibrations(i).CalibECTDevicesXMLClassObj.MyReadXML_device_MACRO(AppRoot.MainForms.MainWindow, ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, ds, device_path, xml_loaded, 0, False, False, 0, 0, Not ApplicationModule.IsDirty, False, False, False) Then
                    CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.CalcolaIndirizzoASize(CalibrationGlobals.Calibrations(i).ECTCommObj, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DbMisBasePuro_get, CalibrationEditorModule.IsOnline, factory_name, 0)
                    Dim dt As DataTable = ds.Tables("Channels")
                    Dim rows() As DataRow = New DataRow() {}
                    If elf_oriented Then
                        Dim filtro As String = "(FactoryName = '" & factory_name.Replace("'", "''") & "') AND (Address <> '')"
                        If dt.Columns.Contains("Validated") Then filtro &= " AND (Validated=True)"
                        rows = dt.Select(filtro)
                        CommonModuleAC.RiduciRigheInBaseACase2(rows, "FactoryName", factory_name, True)
                    Else
                        If factory_name <> "" Then rows = dt.Select("TabAdr = " & factory_name)
                    End If
                    If rows.Length = 1 Then
                        ' A new ScaleConverter is filled from the CalibrationScalings table
                        ' through the row's Channel_ScalingID, and its Clone is stored on grid row
                        ' ind, where the conversion after the read uses it.
                        Dim scaling As New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
                        EvneZa.GetScalingParameters(rows(0), ds.Tables("CalibrationScalings"), "Channel_ScalingID", scaling)
                        CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).DtbScaling = CType(scaling.Clone(), ScaleConverter)
                        ' dtbcomp2 comes from IsSigned on the Type column; Val gives 0 for text
                        ' that does not start with a number.
                        CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).dtbcomp2 = EvneZa.IsSigned(CInt(Val(rows(0)("Type"))))
                        ' dtbFloat is set from ELFVarType only when that column exists; otherwise
                        ' it is set to False.
                        If rows(0).Table.Columns.Contains("ELFVarType") Then
                            CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).dtbFloat = EvneZa.IsFloat(CByte(Val(rows(0)("ELFVarType"))))
                        Else
                            CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind).dtbFloat = False
                        End If
                    Else
                        ' Without exactly one matching row, the form's animation request is
                        ' dropped, the dataset is disposed and the routine returns before any
                        ' read, so valore_bp and the markers are not touched.
                        CalibrationGridHelper.SetAnimationRequested(i, False)
                        ds.Dispose()
                        Exit Sub
                    End If
                End If
                ' Reached after a successful setup or after a failed description load; in the
                ' second case the device read below still runs.
                ds.Dispose()
            End If

            ' The byte array starts empty; the read returns its result through puntamento and
            ' returnedByteArr, and only puntamento is used here.
            returnedByteArr = New Byte() {}
            ' Reads CustomSize bytes at ReadOnlyAddressValue, both taken for the current online
            ' state; a True result means the read succeeded.
            retbyte = CalibrationGlobals.Calibrations(i).ECTCommObj.SCO_ReadDataCAN(CalibrationEditorModule.IsOnline, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DbMisBasePuro_get, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.VarSource.FullAddressProperty(CalibrationEditorModule.IsOnline).ReadOnlyAddressValue, CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.VarSource.CustomSize(CalibrationEditorModule.IsOnline), 0, puntamento, returnedByteArr)


            If retbyte Then
                ' With Option Strict Off the UInt64 converts implicitly to Double.
                valore_bp = puntamento
                With CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).riga(ind)
                    ' When dtbcomp2 is set, the raw value is read as two's complement over
                    ' VariableDesignedSize bytes. fondo_scala is 256 raised to that size, and any
                    ' value in the upper half is shifted down by it. For example, size 2 gives
                    ' 65536, so raw 65535 (at least 32768) becomes -1, while 1000 stays 1000.
                    If .dtbcomp2 Then
                        fondo_scala = 1
                        For k = 1 To CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).VarAddressAndSize.VarSource.VariableDesignedSize(CalibrationEditorModule.IsOnline)
                            fondo_scala *= 256
                        Next
                        If valore_bp >= fondo_scala / 2 Then valore_bp = valore_bp - fondo_scala
                    End If
                    ' The conversion has two stages: first (x*G1 + O1) / (x*G2 + O2), then that
                    ' result times G3 plus O3. With G1=2, O1=10, G2=0, O2=1, G3=1, O3=0 and x=5,
                    ' the denominator is 1 and the result is 20. A zero denominator gives 0 from
                    ' the first stage, so the final value is O3.
                    denominatore = valore_bp * .DtbScaling.G2 + .DtbScaling.O2
                    If denominatore <> 0 Then
                        valore_bp = (valore_bp * .DtbScaling.G1 + .DtbScaling.O1) / denominatore
                    Else
                        valore_bp = 0
                    End If
                    valore_bp = valore_bp * .DtbScaling.G3 + .DtbScaling.O3
                End With
                ' A good read clears any "no" marker left by an earlier failure, on both indexes;
                ' marker text other than "no" is left alone.
                If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no" Then
                    CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = ""
                End If
                If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no" Then
                    CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = ""
                End If
            Else
                ' Failure handling applies only to loaded forms; for an unloaded form the markers
                ' stay unchanged.
                If CalibrationGlobals.Calibrations(i).FormLoaded Then

                    ' When online, a failed read also stops the animation through CursorManager
                    ' and calls Initialize on the device's StaticTableStartAddress.
                    If CalibrationEditorModule.IsOnline Then
                        CursorManager.SetAnimationActive(False)
                        CalibrationGlobals.Calibrations(i).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(i).CanaliAnimazioni(canale_animazione).DbMisBasePuro_get).StaticTableStartAddress.Initialize()
                    End If

                    If CalibrationGlobals.Calibrations(i).FormLoaded Then
                        'controlla visibilita
                        If CalibrationGlobals.CalibrationMenus(i).GetToolbarItemVisibility(CalibrationGlobals.CalibrationMenus(i).ToolStripVettore.Items("BUTTON20")) Then
                            CalibrationGridHelper.HighlightLastFoundCell(i, tab_obj_ind)
                        End If
                    End If


                    ' Marking both axes "no" and zeroing the indexes makes the next successful
                    ' read go through a full search and highlight.
                    CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = "no"
                    CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = "no"

                    CalibrationGlobals.Calibrations(i).LastBp2_trovato = 0
                    CalibrationGlobals.Calibrations(i).LastBp1_trovato = 0

                End If
            End If
        End If


    End Sub


    'cerca i Bp piu piccoli vicino al valore trovato e riempie la griglia con lo stesso punto
    'inoltre mette come punto corrente sulla griglia lo stesso punto
    Public Sub SelectNearestBreakpoints(ByVal i As Integer, ByVal valore_bp1 As Double, ByVal valore_bp2 As Double)

        ' Finds, for each axis, the grid breakpoint nearest to the reading, stores it in
        ' LastBp1_trovato and LastBp2_trovato, and highlights it when the grid is shown. The
        ' search is skipped when both readings, formatted to one decimal, equal the stored
        ' LastDatoX_Grid texts and no MandatoryGridRefresh is pending; the pre BP fields are
        ' rebuilt from the stored indexes in either case. Breakpoint values come from the filtered
        ' grid's header cells: row 0 holds the X values by column, and column 0 holds the Y values
        ' by row.
        If Not CalibrationGlobals.Calibrations(i).FormLoaded Then Exit Sub


        Dim differenza As Double
        Dim bp1_val As Double
        Dim bp2_val As Double
        Dim ind As Integer
        Dim i_tab As Integer
        Dim bp2_trovato As Integer
        Dim bp1_trovato As Integer
        Dim param_string As String
        Dim mandatory_sw As Boolean
        ' mandatory_sw decides only whether the grid is touched (highlight and scroll); the found
        ' indexes are stored even when it is False.
        If CalibrationGridHelper.IsVectorFlagSet(i) Then
            mandatory_sw = CalibrationGridHelper.IsGridVisible(i)
        End If

        ' The format becomes "########0.0", so 12.34 and 12.31 both give "12.3" and start no new
        ' search, while 12.36 gives "12.4" and does.
        param_string = ".0"

        ' The raw readings are stored before the change test, so the chart gets the newest reading
        ' even when the search is skipped.
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val = valore_bp1
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val = valore_bp2

        Dim refresh_sw As Boolean

        If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> Format(valore_bp1, "########0" & param_string) _
            Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) <> Format(valore_bp2, "########0" & param_string) _
            Or CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then

            i_tab = CalibrationGlobals.Calibrations(i).indice_oggetto

            With CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab)

                ' For readings of ordinary size, this starting guess is farther away than any
                ' breakpoint, so the first visible breakpoint becomes the first candidate.
                bp1_val = -999999999999.0
                bp2_val = -999999999999.0
                Select Case .tipo
                    Case 2, 4, 62, 64
                        Dim ddim As Integer
                        Dim j As Integer
                        ddim = .Bp1Count
                        j = 0
                        ' For types that search one axis, every visible column of row 0 is scanned
                        ' with no early exit, and <= lets a later breakpoint win a tie. With
                        ' breakpoints 0, 10, 20, a reading of 15 has distances 15, 5, 5 and picks
                        ' the column holding 20; a reading of 14 picks 10.
                        For ind = CalibrationGridHelper.GetFirstBp1Visible(i, i_tab) To ddim
                            differenza = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(j, ind))
                            If Math.Abs(differenza - valore_bp1) <= Math.Abs(bp1_val - valore_bp1) Then
                                bp1_val = differenza
                                bp1_trovato = ind
                            End If
                        Next

                        ' The row index is fixed at 1, so the highlight and the stored
                        ' LastBp2_trovato always use row 1 for these types.
                        bp2_trovato = 1
                        ' If the column is the same as last time and no refresh is forced, nothing
                        ' is highlighted and the stored indexes stay; the markers are still
                        ' updated after the select.
                        If bp1_trovato = CalibrationGlobals.Calibrations(i).LastBp1_trovato Then
                            If Not CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then
                                Exit Select
                            End If
                        End If

                        ' If the visible range is empty, the loop never runs and bp1_trovato stays
                        ' 0, which the > 0 test rejects; an index above UBound_vettore_colori(2)
                        ' is not stored either.
                        If bp1_trovato > 0 And ApplicationModule.ContentArray.UBound_vettore_colori(2) >= bp1_trovato Then
                            If mandatory_sw Then
                                CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                ' refresh_sw is passed only to HighlightFilteredCell and later
                                ' becomes MandatoryGridRefresh; nothing else in this routine sets
                                ' it, so it stays False whenever the highlight is skipped.
                                CalibrationGridHelper.HighlightFilteredCell(i, bp2_trovato, bp1_trovato, refresh_sw)
                                CalibrationFormHelper.EnsureBp1Displayed(i, bp1_trovato)
                            End If
                            CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                            CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                        End If

                    Case 3, 5, 63, 65

                        ' asse X
                        Dim ddim As Integer
                        Dim ddim2 As Integer
                        ddim2 = .Bp2Count
                        ddim = .Bp1Count
                        ' For types that search two axes, the scan stops at the first breakpoint
                        ' farther away than the current best, so the breakpoints are expected to
                        ' ascend along the axis. With 0, 10, 20, 30 and a reading of 14, the
                        ' distances are 14, 4, 6; the loop exits at 20 and keeps 10.
                        For ind = CalibrationGridHelper.GetFirstBp1Visible(i, i_tab) To ddim
                            differenza = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, ind))
                            If Math.Abs(differenza - valore_bp1) <= Math.Abs(bp1_val - valore_bp1) Then
                                bp1_val = differenza
                                bp1_trovato = ind
                            Else
                                Exit For
                            End If
                        Next

                        ' asse Y
                        For ind = CalibrationGridHelper.GetFirstBp2Visible(i, i_tab) To ddim2

                            differenza = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind, 0))
                            If Math.Abs(differenza - valore_bp2) <= Math.Abs(bp2_val - valore_bp2) Then
                                bp2_val = differenza
                                bp2_trovato = ind
                            Else
                                Exit For
                            End If
                        Next


                        ' Both indexes unchanged and no forced refresh: the highlight and the
                        ' stored indexes are left as they are.
                        If bp2_trovato = CalibrationGlobals.Calibrations(i).LastBp2_trovato And bp1_trovato = CalibrationGlobals.Calibrations(i).LastBp1_trovato Then
                            If Not CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then
                                Exit Select
                            End If
                        End If

                        ' UBound_vettore_colori(2) bounds the row and (3) bounds the column, and
                        ' both indexes must lie within Bp2Count and Bp1Count; if any test fails,
                        ' the previous LastBp values stay in place.
                        If bp2_trovato > 0 And bp1_trovato > 0 And ApplicationModule.ContentArray.UBound_vettore_colori(2) >= bp2_trovato And ApplicationModule.ContentArray.UBound_vettore_colori(3) >= bp1_trovato And bp2_trovato <= ddim2 And bp1_trovato <= ddim Then
                            If mandatory_sw Then
                                CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                CalibrationGridHelper.HighlightFilteredCell(i, bp2_trovato, bp1_trovato, refresh_sw)
                                CalibrationFormHelper.EnsureBp2Displayed(i, bp2_trovato)
                                CalibrationFormHelper.EnsureBp1Displayed(i, bp1_trovato)
                            End If
                            CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                            CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                        End If
                End Select

            End With

            ' The formatted readings are saved for the next change test, and MandatoryGridRefresh
            ' takes refresh_sw, so a pending forced refresh is cleared unless the highlight set it
            ' again.
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = Format(valore_bp1, "########0" & param_string)
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = Format(valore_bp2, "########0" & param_string)
            CalibrationGlobals.Calibrations(i).MandatoryGridRefresh = refresh_sw
        End If

        ' These copies are made outside the change test and without any clamp, so the pre BP
        ' fields always match the stored found indexes.
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP = CalibrationGlobals.Calibrations(i).LastBp2_trovato
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP = CalibrationGlobals.Calibrations(i).LastBp1_trovato

        ' When DynamicEditPointEnabled is set, the grid's current cell follows the found point.
        ' The comparison treats the grid's cell indexes as one below the found ones: found row 3
        ' and column 2 match a current cell of 2, 1. An exception from the move is only printed.
        If CalibrationGridHelper.DynamicEditPointEnabled Then
            Dim BP1_iRow As Integer
            Dim BP1_iCol As Integer
            BP1_iRow = -1
            BP1_iCol = -1
            CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCurrentCellBPsIndexes(BP1_iRow, BP1_iCol)
            If (CalibrationGlobals.Calibrations(i).LastBp2_trovato - 1 <> BP1_iRow) Or (CalibrationGlobals.Calibrations(i).LastBp1_trovato - 1 <> BP1_iCol) Then
                Try
                    CalibrationGlobals.CalibrationMenus(i).Grid_Filter.SetCurrentCellByBPs(CalibrationGlobals.Calibrations(i).LastBp2_trovato, CalibrationGlobals.Calibrations(i).LastBp1_trovato)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        End If

        ' The breakpoint values of the chosen cell are read back from the headers: the row's value
        ' from column 0 and the column's value from row 0. An index of 0 makes the read fall on
        ' cell 0, 0.
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP_Val = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP, 0))
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP))
    End Sub

    ''' <summary>
    ''' Finds the open interval between neighbouring breakpoints that contains each reading, instead
    ''' of the nearest breakpoint. The first interval reaches down to -1E18 and the last reaches up
    ''' to 1E18, and the found index is the upper end of the interval. The change test and
    ''' MandatoryGridRefresh work as in SelectNearestBreakpoints, but here the pre BP fields are
    ''' clamped to the breakpoint count minus one and keep their previous values when the search is
    ''' skipped.
    ''' </summary>
    Public Sub SelectBreakpointsByInterval(ByVal i As Integer, ByVal valore_bp1 As Double, ByVal valore_bp2 As Double)

        If Not CalibrationGlobals.Calibrations(i).FormLoaded Then Exit Sub


        Dim media As Double
        Dim bp1_val As Double
        Dim bp2_val As Double
        Dim i_tab As Integer
        Dim ind_row As Integer
        Dim ind_col As Integer
        Dim bp2_trovato As Integer
        Dim bp1_trovato As Integer
        Dim last_bp2 As Integer
        Dim last_bp1 As Integer
        Dim param_string As String
        Dim mandatory_sw As Boolean

        If CalibrationGridHelper.IsVectorFlagSet(i) Then
            mandatory_sw = CalibrationGridHelper.IsGridVisible(i)
        End If

        param_string = ".0"

        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_Val = valore_bp1
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_Val = valore_bp2

        Dim bp_prec As Double
        Dim bp_curr As Double
        Dim bp_trovato_sw As Boolean
        Dim start_bp2 As Integer
        Dim start_bp1 As Integer
        Dim refresh_sw As Boolean

        ' Starting from the previous chart indexes means these values are written back unchanged
        ' when the change test below fails.
        last_bp2 = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP
        last_bp1 = CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP

        If CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) <> Format(valore_bp1, "########0" & param_string) _
           Or CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) <> Format(valore_bp2, "########0" & param_string) _
           Or CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then

            i_tab = CalibrationGlobals.Calibrations(i).indice_oggetto

            With CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab)

                bp1_val = -999999999999.0
                bp2_val = -999999999999.0
                Select Case .tipo

                    Case 7, 67
                        start_bp2 = CalibrationGridHelper.GetFirstBp2Visible(i, i_tab)
                        Dim ddim2 As Integer
                        ddim2 = .Bp2Count
                        ind_col = 0
                        bp_trovato_sw = False
                        ' With visible rows 1 to 4 holding 0, 10, 20, 30, the intervals are: below
                        ' 0 gives row 1, 0 to 10 gives row 2, 10 to 20 gives row 3, and above 20
                        ' gives row 4. A reading of 14 gives row 3 and 25 gives row 4, and the
                        ' cell in the last row is never read. A reading exactly on a breakpoint
                        ' falls in no interval, so bp2_trovato stays 0.
                        For ind_row = start_bp2 To ddim2
                            If ind_row = start_bp2 Then
                                bp_prec = -1.0E+18
                                bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row, ind_col))
                            Else
                                bp_prec = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row - 1, ind_col))
                                If ind_row = ddim2 Then
                                    bp_curr = 1.0E+18
                                Else
                                    bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row, ind_col))
                                End If
                            End If
                            media = (bp_prec + bp_curr) / 2
                            If valore_bp1 > bp_prec And valore_bp1 < bp_curr Then
                                bp_trovato_sw = True
                                If CalibrationGlobals.Calibrations(i).LastBp2_trovato > ind_row Then
                                    If valore_bp1 > bp_curr Then bp_trovato_sw = False
                                End If
                                If bp_trovato_sw Then
                                    bp1_val = media
                                    bp2_trovato = ind_row
                                End If
                            End If
                        Next

                        ' These types search only rows, so the column index is fixed at 1 for both
                        ' the highlight and the stored LastBp1_trovato.
                        bp1_trovato = 1
                        If bp2_trovato = CalibrationGlobals.Calibrations(i).LastBp2_trovato Then
                            If Not CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then
                                Exit Select
                            End If
                        End If

                        ' A found row above UBound_vettore_colori(2) skips HighlightFilteredCell
                        ' and scrolling, but when the grid is visible it still calls
                        ' HighlightLastFoundCell and stores the indexes.
                        If bp2_trovato > 0 And ApplicationModule.ContentArray.UBound_vettore_colori(2) >= bp2_trovato Then
                            If mandatory_sw Then
                                CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                CalibrationGridHelper.HighlightFilteredCell(i, bp2_trovato, bp1_trovato, refresh_sw)
                                ' The grid scrolls to the row only when the 2D chart is not shown.
                                If Not CalibrationGridHelper.Is2DChartVisible(i) Then CalibrationFormHelper.EnsureBp2Displayed(i, bp2_trovato)
                            End If
                            CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                            CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                        Else
                            If bp2_trovato > 0 Then
                                If mandatory_sw Then
                                    CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                    CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                                    CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                                End If
                            End If
                        End If

                    Case 8, 68
                        ' Both axes use the interval rule, each starting from its own first
                        ' visible index and ending at its own count.
                        start_bp2 = CalibrationGridHelper.GetFirstBp2Visible(i, i_tab)
                        start_bp1 = CalibrationGridHelper.GetFirstBp1Visible(i, i_tab)
                        Dim ddim2 As Integer
                        Dim ddim As Integer
                        ddim2 = .Bp2Count
                        ddim = .Bp1Count

                        ' asse X
                        bp_trovato_sw = False
                        ' X intervals run along row 0 over the columns and test the first reading;
                        ' the last visible column reaches up to 1E18.
                        For ind_col = start_bp1 To ddim
                            If ind_col = start_bp1 Then
                                bp_prec = -1.0E+18
                                bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, ind_col))
                            Else
                                bp_prec = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, ind_col - 1))
                                If ind_col = ddim Then
                                    bp_curr = 1.0E+18
                                Else
                                    bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, ind_col))
                                End If
                            End If
                            media = (bp_prec + bp_curr) / 2
                            If valore_bp1 > bp_prec And valore_bp1 < bp_curr Then
                                bp_trovato_sw = True
                                If CalibrationGlobals.Calibrations(i).LastBp1_trovato > ind_col Then
                                    If valore_bp1 > bp_curr Then bp_trovato_sw = False
                                End If
                                If bp_trovato_sw Then
                                    bp1_val = media
                                    bp1_trovato = ind_col
                                End If
                            End If
                        Next

                        ' asse Y
                        bp_trovato_sw = False
                        ' Y intervals run down column 0 over the rows and test the second reading,
                        ' in the same way as the row search for 7 and 67.
                        For ind_row = start_bp2 To ddim2
                            If ind_row = start_bp2 Then
                                bp_prec = -1.0E+18
                                bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row, 0))
                            Else
                                bp_prec = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row - 1, 0))
                                If ind_row = ddim2 Then
                                    bp_curr = 1.0E+18
                                Else
                                    bp_curr = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(ind_row, 0))
                                End If
                            End If
                            media = (bp_prec + bp_curr) / 2
                            If valore_bp2 > bp_prec And valore_bp2 < bp_curr Then
                                bp_trovato_sw = True
                                If CalibrationGlobals.Calibrations(i).LastBp2_trovato > ind_row Then
                                    If valore_bp2 > bp_curr Then bp_trovato_sw = False
                                End If
                                If bp_trovato_sw Then
                                    bp1_val = media
                                    bp2_trovato = ind_row
                                End If
                            End If
                        Next

                        ' Both indexes unchanged and no forced refresh: no highlight happens and
                        ' the stored indexes are kept.
                        If bp2_trovato = CalibrationGlobals.Calibrations(i).LastBp2_trovato And bp1_trovato = CalibrationGlobals.Calibrations(i).LastBp1_trovato Then
                            If Not CalibrationGlobals.Calibrations(i).MandatoryGridRefresh Then
                                Exit Select
                            End If
                        End If

                        ' The bounds are checked against both UBound_vettore_colori entries and
                        ' against Bp2Count and Bp1Count; when they fail but both indexes are
                        ' positive, a visible grid still stores them after HighlightLastFoundCell.
                        If bp2_trovato > 0 And bp1_trovato > 0 And ApplicationModule.ContentArray.UBound_vettore_colori(2) >= bp2_trovato And ApplicationModule.ContentArray.UBound_vettore_colori(3) >= bp1_trovato And bp2_trovato <= .Bp2Count And bp1_trovato <= .Bp1Count Then
                            If mandatory_sw Then
                                CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                CalibrationGridHelper.HighlightFilteredCell(i, bp2_trovato, bp1_trovato, refresh_sw)
                                If Not CalibrationGridHelper.Is2DChartVisible(i) Then
                                    CalibrationFormHelper.EnsureBp2Displayed(i, bp2_trovato)
                                    CalibrationFormHelper.EnsureBp1Displayed(i, bp1_trovato)
                                End If
                            End If
                            CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                            CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                        Else
                            If bp2_trovato > 0 And bp1_trovato > 0 Then
                                If mandatory_sw Then
                                    CalibrationGridHelper.HighlightLastFoundCell(i, i_tab)
                                    CalibrationGlobals.Calibrations(i).LastBp2_trovato = bp2_trovato
                                    CalibrationGlobals.Calibrations(i).LastBp1_trovato = bp1_trovato
                                End If
                            End If
                        End If
                End Select

            End With

            ' The clamp changes only the chart copies, not LastBp2_trovato or LastBp1_trovato.
            ' With Bp2Count 4, a stored 4 becomes 3 and a stored 2 stays 2.
            last_bp2 = CalibrationGlobals.Calibrations(i).LastBp2_trovato
            last_bp1 = CalibrationGlobals.Calibrations(i).LastBp1_trovato
            If last_bp2 > CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab).Bp2Count - 1 Then
                last_bp2 = CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab).Bp2Count - 1
            End If
            If last_bp1 > CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab).Bp1Count - 1 Then
                last_bp1 = CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(i_tab).Bp1Count - 1
            End If

            ' The readings are saved in the same one-decimal format that the change test at the
            ' top compares against.
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(1) = Format(valore_bp1, "########0" & param_string)
            CalibrationGlobals.Calibrations(i).LastDatoX_Grid(2) = Format(valore_bp2, "########0" & param_string)
            CalibrationGlobals.Calibrations(i).MandatoryGridRefresh = refresh_sw
        End If

        ' Written on every call: with the clamped indexes after a search, or with the unchanged
        ' previous values after a skip.
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP = last_bp2
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP = last_bp1

        ' The header lookups work as in SelectNearestBreakpoints, but they use the clamped
        ' indexes.
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP_Val = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp2_BP, 0))
        CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP_Val = CalibrationGridHelper.ParseNumericValue(CalibrationGlobals.CalibrationMenus(i).Grid_Filter.GetCelltext(0, CalibrationGlobals.Calibrations(i).ChartVar_animated_pre_Bp1_BP))
    End Sub

    'This function returns the stripRC index from the OGGETTI_ARRAY(tab_obj_ind).StripRC value by using the Resolve...Slot functions
    Public Function ResolveAxisSlot(ByVal i As Integer, ByVal tab_obj_ind As Integer) As Integer
        Select Case CalibrationGlobals.Calibrations(i).OGGETTI_ARRAY(tab_obj_ind).StripRC
            Case 1
                ResolveAxisSlot = ResolveSingleSlot()
            Case 2
                ResolveAxisSlot = ResolveDualSlot()
            Case 3
                ResolveAxisSlot = ResolveTripleSlot()
        End Select
    End Function

    ''' <summary>
    ''' Fixed slot for StripRC 1; the same slot as StripRC 2, so both send the first channel to the
    ''' strip.
    ''' </summary>
    Public Function ResolveSingleSlot() As Integer
        ResolveSingleSlot = 1
    End Function

    Public Function ResolveDualSlot() As Integer
        ResolveDualSlot = 1
    End Function

    ''' <summary>
    ''' StripRC 3 is the only value mapped to slot 2, so only it sends the second channel's reading
    ''' to the 2D chart and the strip.
    ''' </summary>
    Public Function ResolveTripleSlot() As Integer
        ResolveTripleSlot = 2
    End Function
End Module
End Namespace
