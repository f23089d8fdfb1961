' Keeps one calibration window's grid, 2D-chart and 3D-chart views and their toolbar buttons
' consistent with stored state, and moves table bytes between the device memory and the
' calibration's local table. Every routine is keyed by Me_index, which selects the same slot in
' both Calibrations (data and view flags) and CalibrationMenus (the form and its controls).
' UpdateChartVisibility is the central routine: it reads the selected object's view flags, lays
' out the split containers, syncs the buttons, regenerates the visible charts and calls
' SetGridFilterVisible. The block read and verify routines share a 1-based byte buffer convention,
' and LoadObjectDescriptor reads an object's memory range only once per successful read.
Imports TplCalibrationClass
Imports CalneZa
Imports AppState.CalibrationGlobals
Imports ChartLayoutHelpers
Imports ChartVisibilityHelpers
Imports ToolbarHelpers

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Variabile indexes OGGETTI_ARRAY; the object's three view flags drive every control change
    ''' below, and the result is also copied to the calibration-level flags at the end.
    ''' </summary>
    Public Sub UpdateChartVisibility(ByVal Me_index As Integer, ByVal Variabile As Integer)
        Dim VisualizzazioneDatagrid As Boolean = Calibrations(Me_index).OGGETTI_ARRAY(Variabile).GridIsVisible
        Dim Visualizzazione2d As Boolean = Calibrations(Me_index).OGGETTI_ARRAY(Variabile).TwoDChartIsVisible
        Dim Visualizzazione3d As Boolean = Calibrations(Me_index).OGGETTI_ARRAY(Variabile).ThreeDChartIsVisible

        Dim DaRigenerare As Boolean = False

        ' At least one view must stay shown. With all three off, the grid is forced on, but only
        ' in the local copy; GridIsVisible on the object is left unchanged.
        If Visualizzazione2d = False And Visualizzazione3d = False Then
            If VisualizzazioneDatagrid = False Then
                VisualizzazioneDatagrid = True
                DaRigenerare = True
            End If
        End If

        CalibrationMenus(Me_index).SplitGridE2D.Visible = True

        ' Panel1 of both split containers holds the grid, so both collapse together when the grid
        ' is hidden.
        CalibrationMenus(Me_index).SplitGridE2D.Panel1Collapsed = Not (VisualizzazioneDatagrid)
        CalibrationMenus(Me_index).SplitGridE3d.Panel1Collapsed = Not (VisualizzazioneDatagrid)
        ' Equality here means the panel's current state contradicts the request, because
        ' collapsed=True must pair with visible=False. For example, if the panel is collapsed
        ' (True) and 2D is requested (True), it is expanded. Only real changes set DaRigenerare.
        If CalibrationMenus(Me_index).SplitGridE2D.Panel2Collapsed = Visualizzazione2d Then
            If Visualizzazione2d = True Then
                Try
                    ' Opening the 2D panel centres the splitter at half the container height.
                    ' SplitterDistance throws when the value falls outside the allowed range, such
                    ' as on a very small container, so the error is only logged and the panel
                    ' still opens.
                    CalibrationMenus(Me_index).SplitGridE2D.SplitterDistance = CalibrationMenus(Me_index).SplitGridE2D.Height / 2
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
            CalibrationMenus(Me_index).SplitGridE2D.Panel2Collapsed = Not (Visualizzazione2d)
            DaRigenerare = True
        End If
        If CalibrationMenus(Me_index).SplitGridE3d.Panel2Collapsed = Visualizzazione3d Then
            CalibrationMenus(Me_index).SplitGridE3d.Panel2Collapsed = Not (Visualizzazione3d)
            DaRigenerare = True
        End If

        ' BUTTON10 mirrors the grid state; its visibility is decided further down.
        If VisualizzazioneDatagrid Then
            ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON10"))
        Else
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON10"))
        End If

        If Visualizzazione2d Then
            ' StripRC picks which of BUTTON11–13 is checked. A value of 1, 2 or 3 checks exactly
            ' one of them, and any other value leaves all three unchecked.
            If Calibrations(Me_index).OGGETTI_ARRAY(Variabile).StripRC = 1 Then
                ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON11"))
            Else
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON11"))
            End If

            If Calibrations(Me_index).OGGETTI_ARRAY(Variabile).StripRC = 2 Then
                ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON12"))
            Else
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON12"))
            End If


            If Calibrations(Me_index).OGGETTI_ARRAY(Variabile).StripRC = 3 Then
                ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON13"))
            Else
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON13"))
            End If

            ' BUTTON15–17 only apply when tipondim is 2. Otherwise they are hidden and BUTTON15 is
            ' also unchecked, so a stale OneCurve check does not linger.
            If Calibrations(Me_index).OGGETTI_ARRAY(Variabile).tipondim = 2 Then
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON15"), True)
                If Calibrations(Me_index).OGGETTI_ARRAY(Variabile).OneCurve Then
                    ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON15"))
                Else
                    ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON15"))
                End If
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON16"), True)
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON17"), True)
            Else
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON15"), False)
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON15"))
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON16"), False)
                CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON17"), False)
            End If
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON18"), True)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON19"), True)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BUTTON32"), True)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BALH"), True)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).MenuStrip2d.Items("BALV"), True)
            ' BALH and BALV act as a pair. The global vertical flag checks one and unchecks the
            ' other, and sets the 2D split orientation to match before the chart is generated.
            If (CalibrationEditor.ApplicationModule.Vertical2DAlignment) Then
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BALH"))
                ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BALV"))
                CalibrationMenus(Me_index).SplitGridE2D.Orientation = Orientation.Vertical
            Else
                ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BALH"))
                ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).MenuStrip2d.Items("BALV"))
                CalibrationMenus(Me_index).SplitGridE2D.Orientation = Orientation.Horizontal
            End If
            ' The 2D chart is rebuilt on every call while 2D is shown, not only when the layout
            ' changed.
            Call ChartModeManager.GeneraGrafico2d(Me_index)
        Else
            ' When 2D is hidden, only the strip buttons are cleared. The MenuStrip2d items keep
            ' their last visibility.
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON11"))
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON12"))
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON13"))
        End If

        If Visualizzazione3d Then
            ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON14"))
            ' The orientation has to be set before RegolaSplitteDistance3d, which adjusts the
            ' splitter for the 3D layout.
            If (CalibrationEditor.ApplicationModule.Vertical3DAlignment) Then
                CalibrationMenus(Me_index).SplitGridE3d.Orientation = Orientation.Vertical
            Else
                CalibrationMenus(Me_index).SplitGridE3d.Orientation = Orientation.Horizontal
            End If

            CalibrationMenus(Me_index).RegolaSplitteDistance3d()

            Calibrations(Me_index).OGGETTI_ARRAY(Variabile).ThreeDChartIsVisible = True

            ' The 3D chart is regenerated on every call while 3D is shown.
            Call ChartVisibilityService.GeneraGrafico3d(Me_index, True)
        Else
            Calibrations(Me_index).OGGETTI_ARRAY(Variabile).ThreeDChartIsVisible = False
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON14"))
        End If

        Call SetGridFilterVisible(Me_index, VisualizzazioneDatagrid)

        ' When the grid is the only view left, its toggle button is hidden so the user cannot turn
        ' off the last view.
        If VisualizzazioneDatagrid = True And Visualizzazione2d = False And Visualizzazione3d = False Then
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON10"), False)
        Else
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON10"), True)
        End If


        Calibrations(Me_index).VisualizzazioneGrid = VisualizzazioneDatagrid
        Calibrations(Me_index).Visualizzazione2d = Visualizzazione2d
        Calibrations(Me_index).Visualizzazione3d = Visualizzazione3d

        ' The form is refreshed only when a panel actually opened or collapsed, or when the grid
        ' was forced on.
        If DaRigenerare Then
            CalibrationMenus(Me_index).Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Returns the flag last stored by UpdateChartVisibility, not the live panel state.
    ''' </summary>
    Function Is2DChartVisible(ByVal Me_index As Integer) As Boolean
        Return Calibrations(Me_index).Visualizzazione2d
    End Function

    ''' <summary>
    ''' Shows or hides the filter grid, sets whether the edit menu is offered, and records the grid
    ''' state on the calibration.
    ''' </summary>
    Sub SetGridFilterVisible(ByVal Me_index As Integer, ByVal abil As Boolean)
        If abil Then
            ' The auto-size mode is set before showing the grid, and the columns are then resized
            ' once to fit their content.
            CalibrationMenus(Me_index).Grid_Filter.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            CalibrationMenus(Me_index).Grid_Filter.Visible = abil
            CalibrationMenus(Me_index).Grid_Filter.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

            ' The edit menu and its separator appear only when the form is loaded, a calibration
            ' is loaded, and BP editing is not in progress. With the grid hidden they are always
            ' hidden.
            CalibrationMenus(Me_index).modificamenu_separator.Visible = Calibrations(Me_index).FormLoaded And Calibrations(Me_index).CalibrazioneCaricata And Not Calibrations(Me_index).BPsInFaseEditazione
            CalibrationMenus(Me_index).modificamenu.Visible = Calibrations(Me_index).FormLoaded And Calibrations(Me_index).CalibrazioneCaricata And Not Calibrations(Me_index).BPsInFaseEditazione
        Else
            CalibrationMenus(Me_index).Grid_Filter.Visible = abil
            ' Auto-sizing is switched off while the grid is hidden.
            CalibrationMenus(Me_index).Grid_Filter.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            CalibrationMenus(Me_index).modificamenu_separator.Visible = False
            CalibrationMenus(Me_index).modificamenu.Visible = False
        End If

        Calibrations(Me_index).VisualizzazioneGrid = abil
    End Sub

    Function IsGridVisible(ByVal Me_index As Integer) As Boolean
        Return Calibrations(Me_index).VisualizzazioneGrid
    End Function

    ''' <summary>
    ''' BUTTON01 and BUTTON02 are hidden when the calibration is read-only or the object's axis is
    ''' shared. BUTTON23 is shown only when TabelType equals 1.
    ''' </summary>
    Public Sub UpdateToolbarAvailability(ByVal Me_index As Integer, ByVal item As Integer)

        If Calibrations(Me_index).BasicCalibrationInfo.ReadOnlyFlag _
            Or (Calibrations(Me_index).OGGETTI_ARRAY(item).AsseCondiviso) Then
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON01"), False)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON02"), False)
        Else
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON01"), True)
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON02"), True)
        End If

        If Calibrations(Me_index).BasicCalibrationInfo.TabelType = 1 Then
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON23"), True)
        Else
            CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON23"), False)
        End If

    End Sub

    ''' <summary>
    ''' Stores the animation-active flag and sets the visibility of BUTTON20 and BUTTON201 from it.
    ''' </summary>
    Public Sub SetAnimationActive(ByVal Me_index As Integer, ByVal abil As Boolean)

        Calibrations(Me_index).extern_animation_activeVar = abil


        Dim enab As Boolean = abil
        ' For tables of type ReadOnlyFromDevice with no pending changes (IsDirty False), both
        ' animation buttons stay hidden even when abil is True.
        If Calibrations(Me_index).BasicCalibrationInfo.TabelType = DMNode_RWType.ReadOnlyFromDevice And IsDirty = False Then
            enab = False
        End If

        CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON20"), enab)
        CalibrationMenus(Me_index).SetToolbarItemVisibility(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON201"), enab)

    End Sub

    ''' <summary>
    ''' Stores the request flag and mirrors it in the check state of BUTTON20.
    ''' </summary>
    Public Sub SetAnimationRequested(ByVal Me_index As Integer, ByVal abil As Boolean)

        Calibrations(Me_index).extern_animation_requested = abil

        If abil Then
            ToolbarItemHelper.CheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON20"))
        Else
            ToolbarItemHelper.UncheckItem(CalibrationMenus(Me_index).ToolStripVettore.Items("BUTTON20"))
        End If
    End Sub

    ''' <summary>
    ''' Implicit narrowing from Integer to Byte. Values from 0 to 255 pass through unchanged.
    ''' </summary>
    Public Function ToByte(ByVal idx As Integer) As Byte
        Return idx
    End Function

    ''' <summary>
    ''' Reads nbytes bytes at adr into data and compares them with letti. Returns True only when
    ''' every byte matches, and stops at the first mismatch.
    ''' </summary>
    Public Function VerifyTableBlock(ByVal Me_index As Integer, ByVal adr As ULong, ByVal idx As Integer, ByVal nbytes As Integer, ByVal letti() As Byte, ByRef data() As Byte) As Boolean

        ' ReDim with upper bound nbytes yields nbytes+1 elements. The bytes sit at indices
        ' 1..nbytes and index 0 is unused, so letti must follow the same 1-based layout.
        ReDim data(nbytes)


        Dim NBBA As Integer
        ' Transfer chunk size: tables larger than 4096 bytes read the whole block in one chunk,
        ' and smaller tables read in chunks of 128 bytes.
        If Calibrations(Me_index).BasicCalibrationInfo.num_bytes_tabella > 4096 Then
            NBBA = nbytes
        Else
            NBBA = 128
        End If

        Dim fres As Boolean = ECTReadVARFromMemoryDM(Me_index, Calibrations(Me_index).BasicCalibrationInfo.Devicename, adr, nbytes, NBBA, True, data)

        Dim flag As Boolean = True

        ' Compares from index 1 to nbytes, matching the 1-based buffer filled by the read.
        For ii As Integer = 1 To nbytes
            If data(ii) <> letti(ii) Then
                flag = False
                Exit For
            End If
        Next
        Return flag
    End Function

    ''' <summary>
    ''' Reads a block from the device and merges it into the local 0-based table starting at idx.
    ''' The buffer layout and chunk size rule are the same as in VerifyTableBlock.
    ''' </summary>
    Public Sub ReadTableBlock(ByVal Me_index As Integer, ByVal adr As ULong, ByVal idx As Integer, ByVal nbytes As Integer, ByRef data() As Byte)
        ReDim data(nbytes)

        Dim NBBA As Integer
        If Calibrations(Me_index).BasicCalibrationInfo.num_bytes_tabella > 4096 Then
            NBBA = nbytes
        Else
            NBBA = 128
        End If


        Dim fres As Boolean = ECTReadVARFromMemoryDM(Me_index, Calibrations(Me_index).BasicCalibrationInfo.Devicename, adr, nbytes, NBBA, True, data)
        ' On a failed read the local table is left untouched, and data holds only the freshly
        ' allocated zeros.
        If Not fres Then Return

        Dim flag As Boolean = True

        ' Buffer index ii maps to table index idx+ii-1. For example, with idx=10 and nbytes=4,
        ' data(1..4) goes to table entries 10..13.
        For ii As Integer = 1 To nbytes
            If Calibrations(Me_index).Tabella_array_0based(idx + ii - 1) <> data(ii) Then
                ' Only bytes that differ are written, and each write marks the table modified. An
                ' identical block leaves the modified state as it was.
                Calibrations(Me_index).Tabella_array_0based(idx + ii - 1) = data(ii)
                SetTableModified(Me_index, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the object's data is available locally. For table type 1 that means its
    ''' device range has been read successfully. All other types return True with no device access.
    ''' </summary>
    Public Function LoadObjectDescriptor(ByVal Me_index As Integer, ByVal item As Integer) As Boolean

        Dim outerflag As Boolean

        Dim MYOGG As OggettoDescrittoreClass = Calibrations(Me_index).OGGETTI_ARRAY(item)

        If Calibrations(Me_index).BasicCalibrationInfo.TabelType = 1 And Not MYOGG.GiaLetto Then
            ' The range is inclusive. For example, byte_inizio 100 with length 8 reads addresses
            ' 100..107, with MaxDownloadBuffer limiting the transfer size.
            If ReadMemBlock(Me_index, MYOGG.byte_inizio.QByte, MYOGG.byte_inizio.QByte + MYOGG.lunghezza_in_bytes.QByte - 1, Calibrations(Me_index).BasicCalibrationInfo.MaxDownloadBuffer) Then
                ' Marking the descriptor read makes later calls skip the device read.
                MYOGG.GiaLetto = True
                outerflag = True
            Else
                ' On failure a localized communication-error message is shown and GiaLetto stays
                ' False, so the next call tries the read again.
                Calibrations(Me_index).ECTCommObj.MessaggioProblemaComunicazione(Calibrations(Me_index).BasicCalibrationInfo.Devicename, CalibrationEditor.ApplicationModule.CalibrationDataSet, LanguageId, VoceDiDatabaseMenu(CalibrationEditor.ApplicationModule.CalibrationDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationVariable", LanguageCode, Nothing), False)
                outerflag = False
            End If
        Else
            outerflag = True
        End If

        ' This only clears the local reference. The descriptor in OGGETTI_ARRAY is unaffected.
        MYOGG = Nothing

        Return outerflag
    End Function

    ''' <summary>
    ''' Drops the saved pre-confirmation snapshot: the buffer is replaced by a 1×1 array and marked
    ''' invalid.
    ''' </summary>
    Public Sub ResetPreConfirmMemo(ByVal Me_index As Integer)

        CalibrationMenus(Me_index).MemoDatiPrimaDellaConferma = New Integer(0, 0) {}
        CalibrationMenus(Me_index).MemoDatiPrimaDellaConfermaValidi = False

    End Sub


    ''' <summary>
    ''' Snapshots the default data array for this calibration before a confirmation, so it can be
    ''' compared or restored later, and marks the snapshot valid.
    ''' </summary>
    Public Sub SavePreConfirmMemo(ByVal Me_index As Integer)

        ' The bounds from UBound_vettore_default are inclusive. For example, bounds 3 and 5 give a
        ' 4×6 array.
        CalibrationMenus(Me_index).MemoDatiPrimaDellaConferma = New Integer(CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(2), CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(3)) {}

        For i As Integer = 0 To CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(2)
            For j As Integer = 0 To CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(3)
                ' Every cell except (0,0) is copied. That corner keeps its default 0, so with
                ' bounds 3 and 5 the copy covers 23 of the 24 cells.
                If i > 0 Or j > 0 Then
                    CalibrationMenus(Me_index).MemoDatiPrimaDellaConferma(i, j) = CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(Me_index, i, j)
                End If
            Next
        Next

        CalibrationMenus(Me_index).MemoDatiPrimaDellaConfermaValidi = True

    End Sub

End Module
End Namespace
