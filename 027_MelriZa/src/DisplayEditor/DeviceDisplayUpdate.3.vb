' Keeps one screen's device display in step with the first device's communication state. It resets
' and marks the screen's cached controls, writes grid cells, and rebuilds the status-strip and
' session-strip texts. ResetDevices and MarkSwitchedDevices both walk the
' MelriZaCommonModule.ControlCache entry selected by ScreenIndex, so ScreenIndex must name a valid
' entry before either is called. UpdateDeviceStatusStrip formats one status item per LineConfigs
' entry from AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR and writes only the properties
' that differ. Along the way it copies good line and bit-rate values into
' Calibration.CalibrationLoader, then lays out SessionStrip from GetActiveSessions.
Imports TalvaLor
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.ECTCalibrationMethods

Namespace DisplayEditor
    Partial Friend Class DisplayController

        ''' <summary>
        ''' Selects which ControlCache entry ResetDevices and MarkSwitchedDevices iterate; it must
        ''' be set before they run.
        ''' </summary>
        Public ScreenIndex As Short

        ''' <summary>
        ''' Resets the cached controls of the current screen, either all of them or only those whose
        ''' DbMisBasePuro_get value equals b; e is passed unchanged to every ResetDevice call.
        ''' </summary>
        Public Sub ResetDevices(b As String, Optional e As Boolean = False)
            ' Starts False and is read only after the loop, so only ResetDevice can turn it True;
            ' it is shared by every ResetDevice call in the loop.
            Dim i As Boolean = False
            For Each obj As CtrlWinClass In MelriZaCommonModule.ControlCache(ScreenIndex).Values
                ' Or evaluates both sides, so DbMisBasePuro_get runs for every control even when b
                ' is empty. For example, b = "" resets every control, while b = "X" resets only
                ' the controls returning "X".
                If (b = "" Or b = obj.DbMisBasePuro_get()) Then ResetDevice(obj, e, i)
            Next

            ' PendingItems is cleared and RefreshSelection(3, False) is called at most once per
            ' call, after every matching control has been reset, however many resets raised the
            ' flag.
            If (i) Then
                PendingItems.Clear()
                RefreshSelection(3, False)
            End If

        End Sub


        ''' <summary>
        ''' Writes j into the cell at row e, column i with no bounds check, so an index outside the
        ''' grid raises from the DataGridView collections.
        ''' </summary>
        Public Sub SetCellValue(b As DataGridView, e As Integer, i As Integer, j As String)
            b.Rows(e).Cells(i).Value = j
        End Sub


        ''' <summary>
        ''' Redraws the "info" status strip from each configured line's communication data, then
        ''' syncs SessionStrip with the active sessions; both parts write to a control only when its
        ''' value differs.
        ''' </summary>
        Public Sub UpdateDeviceStatusStrip()

            ' While a write is in progress the method returns at once, and neither strip is
            ' touched.
            If (AppContext.AppContext.GridFilterService.SkipCommunicationCheckBecauseAWritingOperationIsBeingDone) Then Exit Sub

            Dim test As Boolean = False
            ' The rest of the method casts ContentPanel.Controls("info") to StatusStrip, so it
            ' stops early when no control has that name; in that case the session strip is skipped
            ' too.
            For Each obj As Control In ContentPanel.Controls
                If (obj.Name = "info") Then
                    test = True
                    Exit For
                End If
            Next
            If (Not test) Then Exit Sub

            Try

                Dim str1 As String = ""
                Dim str2 As String = ""
                Dim str5 As String = ""
                Dim str6 As String = ""

                Dim colorIn, colorout As Color

                ' CustMod is set once, before the loop, and is never reset per line. After any
                ' item changes, the strip is also refreshed after every later visible line.
                Dim CustMod As Boolean = False

                ' An exception here or in the loop, such as LineConfigs being Nothing, is caught
                ' below, and the session-strip part still runs.
                Dim firstMisInd As Integer = LineConfigs.Length - 1

                Dim iElf As Integer

                ' The loop starts at 1, so LineConfigs(0) is never shown; with one element, the
                ' body does not run.
                For iElf = 1 To firstMisInd
                    Dim str3 As String = ""
                    Dim str4 As String = ""

                    Dim obj As MelriZaCommonModule.ColumnSetting
                    obj = LineConfigs(iElf)

                    ' The item's current colours serve as defaults, so the locked branch below,
                    ' which sets no colour, leaves them as they are.
                    colorIn = CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).BackColor
                    colorout = CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).ForeColor

                    If (obj.IsVisible) Then
                        'MISIND is included in this tabs
                        If (obj.label <> "") Then

                            Dim CAN29val As String = ""
                            ' The line's label keys DevIDVAR; an extended-CAN flag adds the "
                            ' (29BIT)" suffix after the answer ID.
                            If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).App_Extended_CAN_Id_Flag) Then
                                CAN29val = " (29BIT)"
                            End If

                            ' When calibration tools are locked, a form is pending or loaded, the
                            ' text uses fixed spacing with no "!" markers, and the colours are
                            ' kept.
                            If (App.DeviceStatus.CalibrationTools.IsLocked Or MelriZaCommonModule.IsFormPending Or MelriZaCommonModule.IsLoaded) Then

                                ' "ID " & "   " & " " yields "ID" followed by five spaces before
                                ' the first ID.
                                Dim SeparatoreFittizioInModRunning As String = "   "
                                str1 = ""
                                str2 = ""
                                Dim strTmp As String = ""
                                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application <> "ETHERNET") Then
                                    ' str2 was just cleared, so the bit rate appears without "!"
                                    ' marks in this branch.
                                    strTmp = "," & str2 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).Applied_BitRate_Application) & str2
                                End If
                                str3 = "ID " & SeparatoreFittizioInModRunning & " " & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AskBaseCANId_Application)) & "," & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AnswerBaseCANId_Application)) & CAN29val & "," & str1 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application) & str1 & strTmp
                                ' str6 is not recomputed in this branch, so the tooltip takes
                                ' whatever an earlier line set during this call, or "" if none
                                ' did.
                                str4 = str6
                            Else
                                ' SourceError picks both the tooltip (str6) and the marker (str5).
                                ' For example, 2 gives tooltip "FW error: " plus a newline and
                                ' "DEV FW ID ?", with marker "?FW"; 3 or more gives just "FW
                                ' error: "; 0 or less gives an empty tooltip and marker "?".
                                If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).SourceError > 0) Then
                                    str6 = "FW error: "
                                    Select Case (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).SourceError)
                                        Case 1
                                            str6 &= vbNewLine & "DEV FW ID:" & AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).SourceIDValue & vbNewLine & "ECU FW ID:" & AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).SourceErrorText
                                        Case 2
                                            str6 &= vbNewLine & "DEV FW ID ?"
                                    End Select
                                    str5 = "?FW"
                                Else
                                    str6 = ""
                                    str5 = "?"
                                End If
                                ' All three sub-branches below build the same field layout. They
                                ' differ only in the text after "ID" and in how the colours are
                                ' chosen.
                                If (MelriZaCommonModule.IsGridVisible) Then

                                    ' With a valid static table address, the colours follow the
                                    ' line and bit-rate states; without one, they are always
                                    ' yellow on red.
                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).StaticTableStartAddress.IsOK) Then
                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineState_Application = False) Then
                                            str1 = "!"
                                        Else
                                            str1 = ""
                                            ' StoredText is written only when the line state is
                                            ' good. After the loop, it holds the line string of
                                            ' the last good line processed.
                                            Calibration.CalibrationLoader.StoredText = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application
                                        End If

                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRateState_Application = False) Then
                                            str2 = "!"
                                        Else
                                            str2 = ""
                                            ' StoredCount takes BitRate_Application, while the
                                            ' displayed text uses Applied_BitRate_Application.
                                            Calibration.CalibrationLoader.StoredCount = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRate_Application
                                        End If
                                        ' Or evaluates both states; either one False gives a
                                        ' yellow background and red text.
                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineState_Application = False Or AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRateState_Application = False) Then
                                            colorIn = Color.Yellow
                                            colorout = Color.Red
                                        Else
                                            colorIn = Color.WhiteSmoke
                                            colorout = Color.Black
                                        End If


                                        Dim SeparatoreFittizio As String
                                        ' This picks what stands between "ID" and the IDs: three
                                        ' spaces when locked, pending or loaded, otherwise "<->".
                                        If (App.DeviceStatus.CalibrationTools.IsLocked Or MelriZaCommonModule.IsFormPending Or MelriZaCommonModule.IsLoaded) Then
                                            SeparatoreFittizio = "   "
                                        Else
                                            SeparatoreFittizio = "<->"
                                        End If
                                        Dim strTmp As String = ""
                                        ' ETHERNET lines get no bit-rate field. Other lines get
                                        ' ",rate", wrapped in "!" when the bit-rate state is
                                        ' False; for example, rate "500" with a bad state gives
                                        ' ",!500!".
                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application <> "ETHERNET") Then
                                            strTmp = "," & str2 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).Applied_BitRate_Application) & str2
                                        End If
                                        ' Each base CAN ID goes through Hex with a "0x" prefix
                                        ' before F_CANK_Id; for example, 2016 becomes "0x7E0". A
                                        ' bad line state wraps the line string, so "CAN1" shows as
                                        ' "!CAN1!".
                                        str3 = "ID " & SeparatoreFittizio & " " & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AskBaseCANId_Application)) & "," & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AnswerBaseCANId_Application)) & CAN29val & "," & str1 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application) & str1 & strTmp
                                        str4 = str6

                                    Else
                                        ' Colours are forced to yellow on red here, whatever the
                                        ' line and bit-rate states are.
                                        colorIn = Color.Yellow
                                        colorout = Color.Red

                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineState_Application = False) Then
                                            str1 = "!"
                                        Else
                                            str1 = ""
                                            Calibration.CalibrationLoader.StoredText = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application
                                        End If

                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRateState_Application = False) Then
                                            str2 = "!"
                                        Else
                                            str2 = ""
                                            Calibration.CalibrationLoader.StoredCount = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRate_Application
                                        End If
                                        Dim strTmp As String = ""
                                        If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application <> "ETHERNET") Then
                                            strTmp = "," & str2 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).Applied_BitRate_Application) & str2
                                        End If
                                        ' The marker from SourceError replaces the separator; for
                                        ' example, SourceError 0 gives the prefix "ID  ?  ".
                                        str3 = "ID  " & str5 & "  " & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AskBaseCANId_Application)) & "," & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AnswerBaseCANId_Application)) & CAN29val & "," & str1 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application) & str1 & strTmp
                                        str4 = str6
                                    End If
                                Else
                                    ' With the grid hidden, the colour logic matches the
                                    ' valid-address branch, but the text uses the SourceError
                                    ' marker like the invalid-address branch.
                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineState_Application = False) Then
                                        str1 = "!"
                                    Else
                                        str1 = ""
                                        Calibration.CalibrationLoader.StoredText = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application
                                    End If

                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRateState_Application = False) Then
                                        str2 = "!"
                                    Else
                                        str2 = ""
                                        Calibration.CalibrationLoader.StoredCount = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRate_Application
                                    End If
                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineState_Application = False Or AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).BitRateState_Application = False) Then
                                        colorIn = Color.Yellow
                                        colorout = Color.Red
                                    Else
                                        colorIn = Color.WhiteSmoke
                                        colorout = Color.Black
                                    End If
                                    Dim strTmp As String = ""
                                    If (AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application <> "ETHERNET") Then
                                        strTmp = "," & str2 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).Applied_BitRate_Application) & str2
                                    End If
                                    str3 = "ID  " & str5 & "  " & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AskBaseCANId_Application)) & "," & AppContext.AppContext.DeviceCatalog.F_CANK_Id("0x" & Hex(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).DB_AnswerBaseCANId_Application)) & CAN29val & "," & str1 & Trim(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(obj.label).LineString_Application) & str1 & strTmp
                                    str4 = str6

                                End If

                            End If

                            ' Each property is compared before it is assigned, so unchanged values
                            ' are not rewritten, and only a real difference marks the strip for
                            ' refresh.
                            If (CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).BackColor <> colorIn) Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).BackColor = colorIn
                                CustMod = True
                            End If

                            If (CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).ForeColor <> colorout) Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).ForeColor = colorout
                                CustMod = True
                            End If

                            If (CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).Text <> str3) Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).Text = str3
                                CustMod = True
                            End If

                            If (CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).ToolTipText <> str4) Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).ToolTipText = str4
                                CustMod = True
                            End If

                            If (CustMod) Then
                                CType(ContentPanel.Controls("info"), StatusStrip).Refresh()
                            End If

                        Else
                            ' A visible line with an empty label has its item hidden; no text,
                            ' colour or tooltip is updated for it.
                            CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).Visible = False

                        End If
                    Else
                        ' Lines configured as not visible only have their item hidden.
                        CType(ContentPanel.Controls("info"), StatusStrip).Items(obj.StatusItemIndex).Visible = False
                    End If
                Next
            Catch ex As Exception
                ' Only the message is reported. Any remaining lines keep their previous display,
                ' and execution continues with the session strip.
                SuperDebugPrint(ex.Message)
            End Try


            Dim HaveToUpdateSessionArea As Boolean = False
            Dim LenPass As Integer
            Dim mmDatiEstesiSessionStrip As New List(Of PassaggioDatiEditazioneCalibrazione)


            ' Each session yields one strip item; its text is empty when StartTick is 0 or less.
            mmDatiEstesiSessionStrip = GetActiveSessions()


            ' A count mismatch rebuilds the strip with Gold backgrounds; for example, 2 items and
            ' 3 sessions gives a clear and 3 adds. Equal counts keep the existing items and update
            ' only their text.
            If (ContentPanel.SessionStrip.Items.Count <> mmDatiEstesiSessionStrip.Count) Then
                ContentPanel.SessionStrip.Items.Clear()
                For LenPass = 0 To mmDatiEstesiSessionStrip.Count - 1
                    With mmDatiEstesiSessionStrip(LenPass)
                        Dim textToShow As String
                        ' The text is "device,type name,index", with the device name and the
                        ' one-based index trimmed; for example, index 3 ends the text with ",3".
                        If (.StartTick > 0) Then
                            textToShow = CStr(.FullDeviceNameWithMultiIDAndElf).Trim & "," & CalibrationTypeName(.CalibrationType) & "," & CStr(.CalibrationIndex1based).Trim
                        Else
                            textToShow = ""
                        End If
                        ContentPanel.SessionStrip.Items.Add(textToShow)
                        ContentPanel.SessionStrip.Items(ContentPanel.SessionStrip.Items.Count - 1).BackColor = Color.Gold
                    End With
                Next

                HaveToUpdateSessionArea = True
            Else
                For LenPass = 0 To mmDatiEstesiSessionStrip.Count - 1
                    With mmDatiEstesiSessionStrip(LenPass)
                        With ContentPanel.SessionStrip.Items(LenPass)
                            If (mmDatiEstesiSessionStrip(LenPass).StartTick > 0) Then
                                Dim textToShow As String = CStr(mmDatiEstesiSessionStrip(LenPass).FullDeviceNameWithMultiIDAndElf).Trim & "," & CalibrationTypeName(mmDatiEstesiSessionStrip(LenPass).CalibrationType) & "," & CStr(mmDatiEstesiSessionStrip(LenPass).CalibrationIndex1based).Trim
                                ' The text is assigned, and the refresh requested, only when the
                                ' text actually differs.
                                If (.Text <> textToShow) Then
                                    .Text = textToShow
                                    HaveToUpdateSessionArea = True
                                End If
                            Else
                                If (.Text <> "") Then
                                    .Text = ""
                                    HaveToUpdateSessionArea = True
                                End If
                            End If
                        End With
                    End With
                Next
            End If



            Dim cambiatoVisibleSessionsInfo As Boolean = False
            ' With no items there are no sessions, so the strip is hidden if it was showing.
            If (ContentPanel.SessionStrip.Items.Count = 0) Then
                If (ContentPanel.SessionStrip.Visible = True) Then
                    ContentPanel.SessionStrip.Visible = False
                    HaveToUpdateSessionArea = True
                    cambiatoVisibleSessionsInfo = True
                End If
            Else
                Dim devicesExistsInSTripSession As Boolean = False
                ' The strip is shown only if at least one session has StartTick above zero; if
                ' every slot is empty, it is hidden even though it holds items.
                For LenPass = 0 To mmDatiEstesiSessionStrip.Count - 1
                    If (mmDatiEstesiSessionStrip(LenPass).StartTick > 0) Then
                        devicesExistsInSTripSession = True
                        Exit For
                    End If
                Next

                If (devicesExistsInSTripSession) Then

                    ' Item 0 has nothing before it, so the check starts at 1. An item is
                    ' hidden when its text equals any earlier item's text, whether or not that
                    ' item is hidden, and shown otherwise. Two empty texts also count as equal.
                    For LenPass = 1 To ContentPanel.SessionStrip.Items.Count - 1
                        ' Hidden items are shown again here once their text becomes distinct.
                        Dim isDuplicate As Boolean = False
                        ' For example, with texts "A,x,1", "", "A,x,1" and "": item 1 differs from
                        ' item 0 and stays shown; item 2 matches item 0 and item 3 matches item 1,
                        ' so both are hidden. Item 0's visibility is never set by this loop.
                        For LenPass1 As Integer = 0 To LenPass - 1
                            If (ContentPanel.SessionStrip.Items(LenPass).Text = ContentPanel.SessionStrip.Items(LenPass1).Text) Then
                                isDuplicate = True
                                Exit For
                            End If
                        Next
                        ContentPanel.SessionStrip.Items(LenPass).Visible = Not isDuplicate
                    Next

                    If (ContentPanel.SessionStrip.Visible = False) Then
                        ContentPanel.SessionStrip.Visible = True
                        HaveToUpdateSessionArea = True
                        cambiatoVisibleSessionsInfo = True
                    End If

                Else
                    If (ContentPanel.SessionStrip.Visible = True) Then
                        ContentPanel.SessionStrip.Visible = False
                        HaveToUpdateSessionArea = True
                        cambiatoVisibleSessionsInfo = True
                    End If

                End If
            End If


            ' A refresh happens only when a session text or the strip's visibility changed. Item
            ' visibility changes in the loop above do not set this flag.
            If (HaveToUpdateSessionArea) Then
                ContentPanel.SessionStrip.Refresh()
                If (cambiatoVisibleSessionsInfo) Then
                End If
            End If

        End Sub


        ''' <summary>
        ''' Each cached control of the current screen with tipo 11 or 2 gets UpdateCommandImage with
        ''' BitOperation.Toggle, and its LastAssignedSwitchStatus is set to 2.
        ''' </summary>
        Public Sub MarkSwitchedDevices()


            For Each obj As CtrlWinClass In MelriZaCommonModule.ControlCache(ScreenIndex).Values
                ' Only tipo values 11 and 2 are handled; controls of any other tipo are left
                ' unchanged.
                Select Case obj.tipo
                    Case 11, 2
                        UpdateCommandImage(obj, BitOperation.Toggle)
                        obj.LastAssignedSwitchStatus = 2
                    Case Else

                End Select
            Next

        End Sub

    End Class

End Namespace
