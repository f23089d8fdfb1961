' Refreshes the calibration window's two status strips from shared application state, and resets
' switch-type control windows. UpdateStatusBars first rewrites each communication row of the
' "info" strip with CAN ids, line and bit rate, and shows red text on yellow when the line or bit
' rate state fails. It then syncs the session strip with GetCalibrationEditData and decides
' whether that strip is shown. Texts, colours and tooltips are written only when they differ, and
' each strip is refreshed only after a change. ResetSwitches acts only on control windows bound to
' this window's WindowIndex.
Namespace DeviceWindows
Friend Partial Class CalibrationLayout

    ''' <summary>
    ''' Must run on the UI thread, because it reads and writes WinForms controls directly. The
    ''' info-strip pass and the session-strip pass are independent: a failure in the first is caught
    ''' and does not stop the second.
    ''' </summary>
    Public Sub UpdateStatusBars()
        ' With this debug option set, neither strip is touched, so both keep whatever they last
        ' showed.
        If AppContext2.AppContext.DebugOptions.SkipCommunicationCheck Then
            Exit Sub
        End If

        ' The info pass runs only if a control named "info" exists, because every later lookup
        ' uses Controls("info") cast to StatusStrip. A missing control would otherwise fail on the
        ' first row.
        Dim bInfoCtrlOK As Boolean = False
        For Each c As Control In Me.Screen.Controls
            If c.Name = "info" = True Then
                bInfoCtrlOK = True
                Exit For
            End If
        Next
        ' Declared once outside the row loop and never reset. Once any row changes, the strip is
        ' refreshed after that row and after every later enabled row too.
        Dim infoChanged As Boolean = False
        If bInfoCtrlOK Then
        Try
            Dim demostr1 As String = ""
            Dim demostr2 As String = ""
            ' Both values live across loop iterations. A row that takes a branch which does not
            ' assign them reuses what an earlier row left, or the initial empty string.
            Dim c00infofw2_tooltiptext As String = ""
            Dim c01infofw3_text As String = ""
            Dim iii As Integer
            ' Starts at 1, so StatusRows(0) is never shown or hidden here. With a length of 0 or 1
            ' the loop does nothing.
            For iii = 1 To StatusRows.Length - 1
                Dim info_text As String = ""
                Dim info_tooltiptext As String = ""
                Dim ch As AppContext.AppState.CommEntry = StatusRows(iii)
                ' Starts from the item's current colours, so a branch that assigns no colour
                ' leaves them unchanged. An ItemIndex outside the strip throws, and the Catch
                ' below then ends the pass for all remaining rows.
                Dim new_backcolor As Color = CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).BackColor
                Dim new_forecolor As Color = CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).ForeColor
                If ch.Enabled = True Then
                    If ch.DeviceName <> "" Then
                        Dim demostrExt As String = ""
                        ' The " (29BIT)" tag is appended right after the answer id in every text
                        ' variant below.
                        If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).App_Extended_CAN_Id_Flag = True Then
                            demostrExt = " (29BIT)"
                        End If
                        ' In demo, offline or playback mode the row gets plain text with a blank
                        ' channel marker. No "!" flags are added, because both markers are cleared
                        ' first. No colour is chosen, and DescriptorConstants is not updated.
                        If Common.WindowManager.DemoMode = True Or AppContext.AppState.OfflineMode = True Or AppContext.AppState.PlaybackMode = True Then
                            Dim spacerch As String = "   "
                            demostr1 = ""
                            demostr2 = ""
                            Dim separator As String = ""
                            ' An ETHERNET line has no bit rate part. For any other line, separator
                            ' becomes "," plus the trimmed applied bit rate, wrapped in demostr2.
                            If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application <> "ETHERNET" Then
                                separator = "," & demostr2 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).Applied_BitRate_Application) & demostr2
                            End If
                            ' Example: ask id 2016 becomes "0x7E0" through Hex, before F_CANK_Id
                            ' formats it with the line string. The text is then "ID" and the
                            ' marker, the two formatted ids separated by a comma, the optional
                            ' 29-bit tag, the line string and the separator.
                            info_text = "ID " & spacerch & " " &
                            AppContext2.AppContext.CanUtils.F_CANK_Id(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                            "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AskBaseCANId_Application)) & "," &
                        AppContext2.AppContext.CanUtils.F_CANK_Id(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                            "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AnswerBaseCANId_Application)) & demostrExt & "," &
                            demostr1 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application) & demostr1 & separator
                            ' This branch never assigns the tooltip variable, so it carries the
                            ' value left from an earlier row.
                            info_tooltiptext = c00infofw2_tooltiptext
                        Else
                            ' A positive SourceError fills the tooltip with firmware details. Case
                            ' 1 lists the device and ECU firmware ids. Case 2 notes that the
                            ' device id is unknown. Any other positive value leaves only the "FW
                            ' error: " header.
                            If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).SourceError > 0 Then
                                c00infofw2_tooltiptext = "FW error: "
                                Select Case AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).SourceError
                                    Case 1
                                        c00infofw2_tooltiptext += vbNewLine & "DEV FW ID:" & AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).SourceIDValue & vbNewLine & "ECU FW ID:" & AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).SourceErrorText
                                    Case 2
                                        c00infofw2_tooltiptext += vbNewLine & "DEV FW ID ?"
                                End Select
                                ' The row marker becomes "?FW" on a firmware error and "?"
                                ' otherwise. Only the text variants that embed c01infofw3_text
                                ' show it.
                                c01infofw3_text = "?FW"
                            Else
                                c00infofw2_tooltiptext = ""
                                c01infofw3_text = "?"
                            End If
                            ' When MainVariable is set, a failed StaticTableStartAddress check
                            ' forces red on yellow and the firmware marker. When it is clear, the
                            ' table check is skipped entirely.
                            If AppContext.AppState.MainVariable = True Then
                                If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).StaticTableStartAddress.IsOK Then
                                    ' A failed line state wraps the line string in "!", for
                                    ' example "!CAN1!". An OK state clears the flag and copies the
                                    ' line string into DescriptorConstants.LineString, so the
                                    ' shared value follows the last OK row processed.
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineState_Application = False Then
                                        demostr1 = "!"
                                    Else
                                        demostr1 = ""
                                        DescriptorConstants.LineString =
                                        AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application
                                    End If
                                    ' Same pattern for the bit rate. With a failed state and a bit
                                    ' rate of 500, the separator becomes ",!500!". With an OK
                                    ' state it becomes ",500", and DescriptorConstants.BitRate
                                    ' takes the raw bit rate.
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRateState_Application = False Then
                                        demostr2 = "!"
                                    Else
                                        demostr2 = ""
                                        DescriptorConstants.BitRate =
                                        AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRate_Application
                                    End If
                                    ' Either failed state is enough to show red on yellow. Only
                                    ' when both are OK does the row revert to black on WhiteSmoke.
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineState_Application = False Or
                                    AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRateState_Application = False Then
                                        new_backcolor = Color.Yellow
                                        new_forecolor = Color.Red
                                    Else
                                        new_backcolor = Color.WhiteSmoke
                                        new_forecolor = Color.Black
                                    End If

                                    Dim sidech As String
                                    ' Re-checked here, although the outer demo test already
                                    ' excluded these modes. In this branch sidech is therefore
                                    ' "<->".
                                    If Common.WindowManager.DemoMode = True Or AppContext.AppState.OfflineMode = True Or AppContext.AppState.PlaybackMode = True Then
                                        sidech = "   " ' spazio x canale
                                    Else
                                        sidech = "<->"
                                    End If
                                    Dim separator As String = ""
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application <> "ETHERNET" Then
                                        separator = "," & demostr2 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).Applied_BitRate_Application) & demostr2
                                    End If
                                    ' Live text with the "<->" marker, for example "ID <-> "
                                    ' followed by the ids, line and bit rate. The firmware marker
                                    ' is not shown here.
                                    info_text = "ID " & sidech & " " &
                                AppContext2.AppContext.CanUtils.F_CANK_Id(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                    "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AskBaseCANId_Application)) & "," &
                                AppContext2.AppContext.CanUtils.F_CANK_Id(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                    "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AnswerBaseCANId_Application)) & demostrExt & "," &
                                    demostr1 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application) & demostr1 & separator
                                    info_tooltiptext = c00infofw2_tooltiptext
                                Else
                                    ' A failed table check always gives red on yellow, whatever
                                    ' the line and bit rate states. The "!" flags are still
                                    ' computed, so they appear in the text.
                                    new_backcolor = Color.Yellow
                                    new_forecolor = Color.Red
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineState_Application = False Then
                                        demostr1 = "!"
                                    Else
                                        demostr1 = ""
                                        DescriptorConstants.LineString =
                                        AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application
                                    End If
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRateState_Application = False Then
                                        demostr2 = "!"
                                    Else
                                        demostr2 = ""
                                        DescriptorConstants.BitRate =
                                        AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRate_Application
                                    End If
                                    Dim separator As String = ""
                                    If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application <> "ETHERNET" Then
                                        separator = "," & demostr2 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).Applied_BitRate_Application) & demostr2
                                    End If
                                    ' This variant puts the firmware marker between two double
                                    ' spaces, for example "ID  ?FW  ", before the ids.
                                    info_text = "ID  " & c01infofw3_text & "  " & AppContext2.AppContext.CanUtils.F_CANK_Id(
                                AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AskBaseCANId_Application)) & "," &
                                AppContext2.AppContext.CanUtils.F_CANK_Id(
                                AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AnswerBaseCANId_Application)) & demostrExt & "," &
                                demostr1 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application) & demostr1 & separator
                                    info_tooltiptext = c00infofw2_tooltiptext
                                End If
                            Else
                                ' Without MainVariable, the flags, colours and DescriptorConstants
                                ' updates follow the same rules as the table-OK branch. The text
                                ' uses the firmware marker instead of "<->".
                                If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineState_Application = False Then
                                    demostr1 = "!"
                                Else
                                    demostr1 = ""
                                    DescriptorConstants.LineString =
                                    AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application
                                End If
                                If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRateState_Application = False Then
                                    demostr2 = "!"
                                Else
                                    demostr2 = ""
                                    DescriptorConstants.BitRate =
                                    AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRate_Application
                                End If
                                If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineState_Application = False Or
                                AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).BitRateState_Application = False Then
                                    new_backcolor = Color.Yellow
                                    new_forecolor = Color.Red
                                Else
                                    new_backcolor = Color.WhiteSmoke
                                    new_forecolor = Color.Black
                                End If
                                Dim separator As String = ""
                                If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application <> "ETHERNET" Then
                                    separator = "," & demostr2 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).Applied_BitRate_Application) & demostr2
                                End If
                                info_text = "ID  " & c01infofw3_text & "  " & AppContext2.AppContext.CanUtils.F_CANK_Id(
                                AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AskBaseCANId_Application)) & "," &
                                AppContext2.AppContext.CanUtils.F_CANK_Id(
                                AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application,
                                "0x" & Hex(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).DB_AnswerBaseCANId_Application)) & demostrExt & "," &
                                demostr1 & Trim(AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(ch.DeviceName).LineString_Application) & demostr1 & separator
                                info_tooltiptext = c00infofw2_tooltiptext
                            End If
                        End If
                        ' Each property is compared before it is set, so an unchanged row causes
                        ' no write and no refresh. The visibility of a shown row is never set back
                        ' to True here.
                        If CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).BackColor <> new_backcolor Then
                            CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).BackColor = new_backcolor
                            infoChanged = True
                        End If
                        If CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).ForeColor <> new_forecolor Then
                            CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).ForeColor = new_forecolor
                            infoChanged = True
                        End If
                        If CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).Text <> info_text Then
                            CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).Text = info_text
                            infoChanged = True
                        End If
                        If CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).ToolTipText <> info_tooltiptext Then
                            CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).ToolTipText = info_tooltiptext
                            infoChanged = True
                        End If
                        ' Refresh repaints the strip at once instead of waiting for the next paint
                        ' cycle. Because infoChanged is not reset, this can repeat for later rows.
                        If infoChanged Then
                            CType(Me.Screen.Controls("info"), StatusStrip).Refresh()
                        End If
                    Else
                        ' An enabled row with an empty DeviceName is hidden, just like a disabled
                        ' row. Its text and colours stay as they were.
                        CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).Visible = False
                    End If
                Else
                    CType(Me.Screen.Controls("info"), StatusStrip).Items(ch.ItemIndex).Visible = False
                End If
            Next iii
        Catch ex As Exception
            ' Any exception in the row loop is reported and swallowed. Rows after the failing one
            ' are not updated in this pass.
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        End If

        ' Shared by every session-strip step below. When any of them changed something, the strip
        ' is refreshed once at the end.
        Dim refreshmaybe As Boolean = False
        Dim calibrazioni_attive As New List(Of CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione)
        ' The list built on the line above is replaced at once by the returned list.
        calibrazioni_attive = GetCalibrationEditData()

        ' A count mismatch triggers a full rebuild with gold backgrounds. When the counts match,
        ' the items are reused in order, so item jjj always pairs with calibration jjj.
        If Me.Screen.SessionStrip.Items.Count <> calibrazioni_attive.Count Then
            Me.Screen.SessionStrip.Items.Clear()
            Dim jjj As Integer
            For jjj = 0 To calibrazioni_attive.Count - 1
                Dim cal As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione = calibrazioni_attive(jjj)
                Dim text As String
                ' Only calibrations with a positive StartTick get a label. Example: device "ECU1",
                ' type index 3 and 1-based index 2 give "ECU1,<name of type 3>,2". Others get an
                ' empty label that still takes a slot.
                If cal.StartTick > 0 Then
                    text = (New String(cal.FullDeviceName)).Trim & "," & CalneZa.ECTCalibrationMethods.CalibrationTypeName(cal.CalibrationType) & "," & CStr(cal.CalibrationIndex1based).Trim
                Else
                    text = ""
                End If
                Me.Screen.SessionStrip.Items.Add(text)
                ' The new item is the last one added, so Count - 1 addresses it. This gold colour
                ' is set only on a rebuild.
                Me.Screen.SessionStrip.Items(Me.Screen.SessionStrip.Items.Count - 1).BackColor = Color.Gold
            Next
            refreshmaybe = True
        Else
            ' Same text rule as the rebuild, but the item is written only when its text differs.
            Dim jjj As Integer
            For jjj = 0 To calibrazioni_attive.Count - 1
                Dim cal As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione = calibrazioni_attive(jjj)
                ' Safe to index, because the counts were equal in the check above.
                Dim item As ToolStripItem = Me.Screen.SessionStrip.Items(jjj)
                If cal.StartTick > 0 Then
                    Dim testoTmp As String = (New String(cal.FullDeviceName)).Trim & "," & CalneZa.ECTCalibrationMethods.CalibrationTypeName(cal.CalibrationType) & "," & CStr(cal.CalibrationIndex1based).Trim
                    If item.Text <> testoTmp Then
                        item.Text = testoTmp
                        refreshmaybe = True
                    End If
                Else
                    ' An inactive calibration's label is blanked, but its item is kept so the
                    ' positions stay aligned.
                    If item.Text <> "" Then
                        item.Text = ""
                        refreshmaybe = True
                    End If
                End If
            Next
        End If

        'gestione visibile/non visible della barra sessioni
        Dim RefreshHidden As Boolean = False
        ' After a sync, the item count equals the number of calibrations, so zero items means none
        ' are being edited.
        If Me.Screen.SessionStrip.Items.Count = 0 Then 'nessuna etichetta 
            If Me.Screen.SessionStrip.Visible = True Then
                Me.Screen.SessionStrip.Visible = False
                refreshmaybe = True
                RefreshHidden = True
            End If
        Else 'ci sono etichette quindi la barra deve essere visibile e con gli Items().Visible corretti
            Dim OneCalIsValid As Boolean = False
            Dim jjj As Integer
            ' The strip is shown only if at least one calibration has a positive StartTick. Items
            ' that are all empty labels hide it.
            For jjj = 0 To calibrazioni_attive.Count - 1
                Dim cal As CalneZa.EvneZa.PassaggioDatiEditazioneCalibrazione = calibrazioni_attive(jjj)
                If cal.StartTick > 0 Then
                    OneCalIsValid = True
                    Exit For
                End If
            Next
            ' gestione delle label che indicano le calibrazioni attive:
            If OneCalIsValid Then
                ' Starting at 1 means item 0 is never compared with earlier items, and its
                ' visibility is left as it was.
                Dim iii As Integer
                ' Duplicate labels are hidden by comparing each item with every earlier item, hidden
                ' ones included; the others are shown. Example: texts "A", "", "A", "" hide items 2
                ' and 3, while item 1 stays visible as an empty label.
                For iii = 1 To Screen.SessionStrip.Items.Count - 1
                    Dim isDuplicate As Boolean = False
                    Dim kkk As Integer
                    For kkk = 0 To iii - 1
                        If Screen.SessionStrip.Items(iii).Text = Screen.SessionStrip.Items(kkk).Text Then
                            'stessa tipologia di calibrazione già visualizzata
                            isDuplicate = True
                            Exit For
                        End If
                    Next
                    Screen.SessionStrip.Items(iii).Visible = Not isDuplicate
                Next
                ' Visibility is switched only on a change, so the strip is not re-laid out on
                ' every call.
                If Me.Screen.SessionStrip.Visible = False Then
                    ' la barra sessioni è nascosta ma deve invece essere visibile 
                    Me.Screen.SessionStrip.Visible = True
                    refreshmaybe = True
                    RefreshHidden = True
                End If
            Else
                ' la barra sessioni è visibile e non c'è niente da visualizzare che abbia senso 
                If Me.Screen.SessionStrip.Visible = True Then
                    ' Items exist, but all their labels are empty, so the strip is hidden.
                    Me.Screen.SessionStrip.Visible = False
                    refreshmaybe = True
                    RefreshHidden = True
                End If
            End If
        End If
        ' A single Refresh covers any text, item or visibility change made to the session strip in
        ' this call.
        If refreshmaybe Then
            Me.Screen.SessionStrip.Refresh()
            If RefreshHidden = True Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets switch status 2 on every matching control window and records it as the last status
    ''' assigned.
    ''' </summary>
    Public Sub ResetSwitches()
        Dim ctrd As TalvaLor.CtrlWinClass
        ' AppState.ControlWindows is shared by all windows, so the WindowIndex test limits the
        ' reset to entries owned by this one.
        For Each ctrd In AppContext.AppState.ControlWindows
            If ctrd.windowindex = WindowIndex Then
                Select Case ctrd.tipo
                    ' Only entries of type 2 or 11 are reset. All other types are left untouched.
                    Case 2, 11
                        SetSwitchStatus(ctrd, 2)
                        ' Recorded after SetSwitchStatus returns, so LastAssignedSwitchStatus
                        ' matches the status just applied. If that call throws, the field keeps
                        ' its old value.
                        ctrd.LastAssignedSwitchStatus = 2
                End Select
            End If
        Next
    End Sub

End Class
End Namespace
