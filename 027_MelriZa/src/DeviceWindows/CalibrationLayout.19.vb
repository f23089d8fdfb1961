' Works on the controls that belong to one window, picked from the shared
' AppContext.AppState.ControlList by matching windowindex to WindowIndex, and uses each entry's
' Selected flag as the current selection. The on-screen control for an entry is looked up by its
' MyKeyInCollection key through TryGetControl, which reports success in a Boolean flag.
' ApplyLayoutToSelected brackets each change with RecordUndo and RecordRedo, then refreshes the
' window, validation and groups, marks the data modified and rebuilds the selection.
' GetSelectionBounds measures the selection, HasKeyInWindow checks for a key and ClearSelection
' drops the selection.
Imports System.Windows.Forms
Imports System.Drawing
Imports TalvaLor, DorroLio
Imports CalneZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout


    ''' <summary>
    ''' Makes the selected controls match a reference control, and the reference's tipo picks the
    ''' mode. Types 5 and 4 copy the reference's LedOrGaugeSize to every selected control of that
    ''' same type. Any other type takes the largest of each text width and widens controls to it.
    ''' For example, reference widths of 40 with a selected type 2 at 60 and a type 11 at 50 give 60
    ''' to both. Widths only grow, never shrink.
    ''' </summary>
    Public Sub ApplyLayoutToSelected(ByVal ctrl As CtrlWinClass)
        Dim sz1, sz2, szv As Integer
        Dim s1 As Integer
        Dim b As Boolean
        Dim tmpctrl As New Control
        Dim buf As Integer
        Dim FF As Font = Control.DefaultFont.Clone()


        sz1 = 0
        sz2 = 0
        szv = 0
        b = False
        s1 = 0

        FF = ctrl.Fonte

        ' The whole layout pass runs only when the reference control exists on screen. The refresh
        ' steps after End If run in either case.
        TryGetControl(ctrl.MyKeyInCollection, b, tmpctrl)

        If b Then

            buf = tmpctrl.Width * AppContext2.AppContext.ScaleFactor

            Select Case ctrl.tipo
                Case 5
                    s1 = ctrl.LedOrGaugeSize

                    For Each ctrl2 As CtrlWinClass In AppContext.AppState.ControlList
                        If ctrl2.windowindex = WindowIndex Then
                            If ctrl2.Selected Then
                                Select Case ctrl2.tipo
                                    Case 5
                                        ' The undo snapshot is taken before any change and the
                                        ' redo snapshot after ArrangeControl. A redo is recorded
                                        ' only when the entry's on-screen control is found.
                                        RecordUndo(ctrl2)

                                        ' The size is written only when it differs. The control is
                                        ' still re-arranged either way.
                                        If ctrl2.LedOrGaugeSize <> s1 Then
                                            ctrl2.LedOrGaugeSize = s1
                                        End If
                                        Dim tmpctrl2 As New Control
                                        TryGetControl(ctrl2.MyKeyInCollection, b, tmpctrl2)
                                        If b Then
                                            tmpctrl2.Visible = True
                                            ArrangeControl(False, ctrl2, -1, False, True, True)
                                            RecordRedo(ctrl2)
                                        End If
                                End Select
                            End If
                        End If
                    Next

                Case 4
                    s1 = ctrl.LedOrGaugeSize

                    For Each ctrl2 As CtrlWinClass In AppContext.AppState.ControlList
                        If ctrl2.windowindex = WindowIndex Then
                            If ctrl2.Selected Then
                                Select Case ctrl2.tipo
                                    Case 4
                                        RecordUndo(ctrl2)

                                        If ctrl2.LedOrGaugeSize <> s1 Then
                                            ctrl2.LedOrGaugeSize = s1
                                        End If
                                        Dim tmpctrl2 As New Control
                                        TryGetControl(ctrl2.MyKeyInCollection, b, tmpctrl2)
                                        If b Then
                                            tmpctrl2.Visible = True
                                            ArrangeControl(False, ctrl2, -1, False, True, True)
                                            RecordRedo(ctrl2)
                                        End If
                                End Select
                            End If
                        End If
                    Next

                Case Else
                    ' The reference's own widths seed the maxima, so the result is never narrower
                    ' than the reference.
                    sz1 = ctrl.LarghezzaTesto1
                    sz2 = ctrl.LarghezzaTesto2
                    szv = ctrl.LarghezzaTestoV

                    ' First pass: finds the widest value of each of the three text widths across
                    ' selected controls of types 2, 11 and 13.
                    For Each ctrl2 As CtrlWinClass In AppContext.AppState.ControlList
                        If ctrl2.windowindex = WindowIndex Then
                            If ctrl2.Selected Then

                                Select Case ctrl2.tipo
                                    Case 2, 11, 13
                                        If ctrl2.LarghezzaTesto1 > sz1 Then sz1 = ctrl2.LarghezzaTesto1
                                        If ctrl2.LarghezzaTesto2 > sz2 Then sz2 = ctrl2.LarghezzaTesto2
                                        If ctrl2.LarghezzaTestoV > szv Then szv = ctrl2.LarghezzaTestoV
                                End Select

                            End If
                        End If
                    Next

                    ' Second pass: only types 2 and 11 get the reference font and the widened
                    ' sizes. Type 13 adds to the maxima but is left unchanged.
                    For Each ctrl2 As CtrlWinClass In AppContext.AppState.ControlList
                        If ctrl2.windowindex = WindowIndex Then
                            If ctrl2.Selected Then

                                Select Case ctrl2.tipo
                                    Case 2, 11
                                        RecordUndo(ctrl2)

                                        ' Every updated control takes the reference control's
                                        ' font, read from ctrl.Fonte above.
                                        ctrl2.Fonte = FF

                                        If ctrl2.LarghezzaTesto1 < sz1 Then ctrl2.LarghezzaTesto1 = sz1
                                        If ctrl2.LarghezzaTesto2 < sz2 Then ctrl2.LarghezzaTesto2 = sz2
                                        If ctrl2.LarghezzaTestoV < szv Then ctrl2.LarghezzaTestoV = szv

                                        Dim tmpctrl2 As New Control
                                        TryGetControl(ctrl2.MyKeyInCollection, b, tmpctrl2)
                                        If b Then
                                            tmpctrl2.Visible = True
                                            ArrangeControl(False, ctrl2, -1, False, True, True)
                                            RecordRedo(ctrl2)
                                        End If

                                End Select

                            End If
                        End If
                    Next
            End Select


        End If

        ' These refresh steps run after every call, even when the reference was not found and
        ' nothing changed.
        AppContext.AppState.Windows(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        Common.WindowManager.RefreshWindow(WindowIndex)
        ControlValidation.BitMaskHelper.RefreshAll()
        UpdateGroupStatus()
        ' Flags the window's data as modified, including when nothing was actually altered.
        AppContext.AppState.Windows(WindowIndex).StatoDatiModificati = True

        'reset variabile interna
        PendingUpdates.Clear()

        ' Runs after the pending-updates list is cleared, so the selection is rebuilt from the
        ' updated entries.
        RebuildSelection(3, False)


        ' The Boolean results are ignored; both calls are made only for what they do.
        If SelectOutsideControls(True, False) Then
        End If

        If SelectStackedControls(True) Then
        End If


    End Sub

    ''' <summary>
    ''' Returns the smallest rectangle that holds every selected control found on screen. For
    ''' example, controls at Left 10, Top 20, size 30x10 and at Left 50, Top 5, size 20x40 give xMin
    ''' 10, yMin 5, width 70-10=60 and height 45-5=40. Selected entries with no on-screen control
    ''' are skipped.
    ''' </summary>
    Public Sub GetSelectionBounds(ByRef xMin As Integer, ByRef yMin As Integer, ByRef LarghezzaTot As Integer, ByRef AltezzaTot As Integer)
        Dim b As Boolean
        ' Start at the opposite extremes so the first control found replaces them.
        Dim X1 As Integer = Integer.MaxValue
        Dim Y1 As Integer = Integer.MaxValue
        Dim x2 As Integer = Integer.MinValue
        Dim y2 As Integer = Integer.MinValue

        Dim ctrlTmpX As Integer
        Dim ctrlTmpY As Integer

        For Each ctrl As CtrlWinClass In AppContext.AppState.ControlList
            If ctrl.windowindex = WindowIndex Then
                If ctrl.Selected Then

                    Dim tmpctrl As New Control
                    TryGetControl(ctrl.MyKeyInCollection, b, tmpctrl)
                    If b Then

                        ctrlTmpX = tmpctrl.Left
                        ctrlTmpY = tmpctrl.Top

                        X1 = MathModule.MinOfInt(X1, ctrlTmpX)
                        Y1 = MathModule.MinOfInt(Y1, ctrlTmpY)

                        ctrlTmpX = tmpctrl.Left + tmpctrl.Width
                        ctrlTmpY = tmpctrl.Top + tmpctrl.Height

                        x2 = MathModule.MaxOfInt(x2, ctrlTmpX)
                        y2 = MathModule.MaxOfInt(y2, ctrlTmpY)

                    End If
                End If
            End If
        Next

        ' If no selected control is found, x2 stays Integer.MinValue and X1 stays
        ' Integer.MaxValue, so the bounds are all returned as 0.
        If X1 > x2 Then
            X1 = 0
            Y1 = 0
            x2 = 0
            y2 = 0
        End If
        xMin = X1
        yMin = Y1
        LarghezzaTot = x2 - X1
        AltezzaTot = y2 - Y1

    End Sub

    ''' <summary>
    ''' Returns True as soon as any entry of this window has the given key. Entries with the same
    ''' key in other windows are ignored.
    ''' </summary>
    Public Function HasKeyInWindow(ByVal wName As String) As Boolean
        For Each tCtrl As CtrlWinClass In AppContext.AppState.ControlList
            If tCtrl.windowindex = WindowIndex Then
                If tCtrl.MyKeyInCollection = wName Then Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Clears the Selected flag only for this window's entries. No redraw or group update is done
    ''' here.
    ''' </summary>
    Public Sub ClearSelection()

        For Each ctrl As CtrlWinClass In AppContext.AppState.ControlList
            If ctrl.windowindex = WindowIndex Then
                ctrl.Selected = False
            End If
        Next
    End Sub


End Class
End Namespace
