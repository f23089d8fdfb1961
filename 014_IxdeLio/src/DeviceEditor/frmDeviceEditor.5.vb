' Handles edits to the kernel header fields and to the application ECU id in the device editor
' form. Each header box follows one pattern: TextChanged colours the box, with blue text when the
' value differs from the PrgProgrammerHeader row and a red background when it does not parse or
' fit. Losing focus or pressing Enter runs a worker that writes a valid changed value to the
' DataSet, reloads settings with CaricaDeviceSettings and redisplays the value from
' DeviceSettingsList(DeviceKey). The onk button creates or removes the header table, and
' RefreshKernelForm shows or hides the header controls to match NewKernel. ValidateCanIDApp
' colours the ECU id box by the rules of the application's line type.
Imports CalneZa
Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The extended prefix of the application's ECU id, which ValidateCanIDApp now keeps in App_CAN_Id_Base_Old
    ''' (Formattazione compares it with the PC id's).
    ''' </summary>
    Private AppEcuIdExtension As Integer

#Region "Protocol Type handlers"
    Private Sub ProtocolTypeBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProtocolTypeBox.TextChanged
        ' Handlers act only once the window has loaded (ApplicationReady). Otherwise they return at once.
        If Not StartupModule.ApplicationReady Then Exit Sub

        ' Both sides are parsed with ValTollerante_EsaDecSeparatori before comparing, so the test
        ' is on values rather than on raw text.
        If ValTollerante_EsaDecSeparatori(CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer"))) <> ValTollerante_EsaDecSeparatori((Me.ProtocolTypeBox.Text)) Then
            Me.ProtocolTypeBox.ForeColor = Color.Blue
        Else
            Me.ProtocolTypeBox.ForeColor = Color.Black
        End If
        Try
            ' Assigning to a Byte throws when the value falls outside 0 to 255, for example 300,
            ' as the parse itself may on unreadable text; either way the background turns red, and
            ' ProtocolTypeBox_LostFocus() then refuses to commit.
            Dim Test As Byte = ValTollerante_EsaDecSeparatori(Me.ProtocolTypeBox.Text)
            Me.ProtocolTypeBox.BackColor = Color.White
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Me.ProtocolTypeBox.BackColor = Color.Red
        End Try
    End Sub
    ''' <summary>
    ''' Losing focus and pressing Enter both route to the parameterless worker of the same name.
    ''' </summary>
    Private Sub ProtocolTypeBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProtocolTypeBox.LostFocus
        If Not StartupModule.ApplicationReady Then Exit Sub

        ProtocolTypeBox_LostFocus()
    End Sub
    Private Sub ProtocolTypeBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ProtocolTypeBox.KeyDown
        If Not StartupModule.ApplicationReady Then Exit Sub

        If e.KeyCode = Keys.Enter Then ProtocolTypeBox_LostFocus()
    End Sub
    ''' <summary>
    ''' Commits a changed value only if TextChanged left the background white, then always
    ''' redisplays the loaded setting.
    ''' </summary>
    Sub ProtocolTypeBox_LostFocus()
        Dim LockEventsLocal As Boolean
        If ValTollerante_EsaDecSeparatori(CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer"))) <> ValTollerante_EsaDecSeparatori((Me.ProtocolTypeBox.Text)) Then
            ' A red background means the last TextChanged check failed, so the DataSet is left
            ' untouched.
            If ProtocolTypeBox.BackColor = Color.White Then
                DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("PhysicalLayer") = ValTollerante_EsaDecSeparatori((Me.ProtocolTypeBox.Text))
                CaricaDeviceSettings(LockEventsLocal)
                CaricaDeviceSettings(False)
            End If
        End If
        ' These three steps run whether or not a commit happened, so a rejected or unchanged entry
        ' reverts to the setting as CaricaDeviceSettings last loaded it.
        ProtocolTypeBox.BackColor = Color.White
        ProtocolTypeBox.ForeColor = Color.Black
        ProtocolTypeBox.Text = CStr(DeviceSettingsList(DeviceKey).ProtocolType)
    End Sub
    Private Sub FrameDelayBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrameDelayBox.TextChanged
        If Not StartupModule.ApplicationReady Then Exit Sub

        If ValTollerante_EsaDecSeparatori(CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay"))) <> ValTollerante_EsaDecSeparatori((Me.FrameDelayBox.Text)) Then
            Me.FrameDelayBox.ForeColor = Color.Blue
        Else
            Me.FrameDelayBox.ForeColor = Color.Black
        End If
        Try
            ' UShort takes 0 to 65535; a value such as 70000 fails the assignment and marks the
            ' box red.
            Dim Test As UShort = ValTollerante_EsaDecSeparatori(Me.FrameDelayBox.Text)
            Me.FrameDelayBox.BackColor = Color.White
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Me.FrameDelayBox.BackColor = Color.Red
        End Try
    End Sub
    Private Sub FrameDelayBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrameDelayBox.LostFocus
        If Not StartupModule.ApplicationReady Then Exit Sub

        FrameDelayBox_LostFocus()
    End Sub
    Private Sub FrameDelayBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FrameDelayBox.KeyDown
        If Not StartupModule.ApplicationReady Then Exit Sub

        If e.KeyCode = Keys.Enter Then FrameDelayBox_LostFocus()
    End Sub
    ''' <summary>
    ''' Same commit-then-revert steps as ProtocolTypeBox_LostFocus(), applied to the FrameDelay
    ''' column and setting.
    ''' </summary>
    Sub FrameDelayBox_LostFocus()
        Dim LockEventsLocal As Boolean
        If ValTollerante_EsaDecSeparatori(CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay"))) <> ValTollerante_EsaDecSeparatori((Me.FrameDelayBox.Text)) Then
            If FrameDelayBox.BackColor = Color.White Then
                DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("FrameDelay") = ValTollerante_EsaDecSeparatori((Me.FrameDelayBox.Text))
                CaricaDeviceSettings(LockEventsLocal)
                CaricaDeviceSettings(False)
            End If
        End If
        FrameDelayBox.BackColor = Color.White
        FrameDelayBox.ForeColor = Color.Black
        FrameDelayBox.Text = CStr(DeviceSettingsList(DeviceKey).FrameDelay)
    End Sub
    Private Sub EcuInfoBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EcuInfoBox.TextChanged
        If Not StartupModule.ApplicationReady Then Exit Sub

        ' Compared as plain text with no numeric parse, because EcuInfo is held as a string.
        If CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")) <> EcuInfoBox.Text Then
            EcuInfoBox.ForeColor = Color.Blue
        Else
            EcuInfoBox.ForeColor = Color.Black
        End If
        ValidaEcuInfo()
    End Sub
    ''' <summary>
    ''' The only rule is length: up to 32 characters is white, 33 or more is red, and an empty text
    ''' passes.
    ''' </summary>
    Sub ValidaEcuInfo()
        If Len(EcuInfoBox.Text) > 32 Then
            EcuInfoBox.BackColor = Color.Red
        Else
            EcuInfoBox.BackColor = Color.White
        End If
    End Sub
    Private Sub EcuInfoBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EcuInfoBox.LostFocus
        If Not StartupModule.ApplicationReady Then Exit Sub

        EcuInfoBox_LostFocus()
    End Sub
    Private Sub EcuInfoBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EcuInfoBox.KeyDown
        If Not StartupModule.ApplicationReady Then Exit Sub

        If e.KeyCode = Keys.Enter Then EcuInfoBox_LostFocus()
    End Sub
    Sub EcuInfoBox_LostFocus()
        If CStr(DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo")) <> Me.EcuInfoBox.Text Then
            If EcuInfoBox.BackColor = Color.White Then
                DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0).Item("EcuInfo") = Me.EcuInfoBox.Text
                ' Unlike the numeric fields, the in-memory setting is updated here as well as the
                ' table, and the reload runs once.
                DeviceSettingsList(DeviceKey).EcuInfo = Me.EcuInfoBox.Text
                CaricaDeviceSettings(False)
            End If
        End If
        EcuInfoBox.BackColor = Color.White
        EcuInfoBox.ForeColor = Color.Black
        Me.EcuInfoBox.Text = DeviceSettingsList(DeviceKey).EcuInfo
        ' Rerun because the background was forced white above and assigning an identical Text
        ' raises no TextChanged, so a stored value over 32 characters would otherwise look valid.
        ValidaEcuInfo()

    End Sub
#End Region

    ''' <summary>
    ''' Adds or removes the PrgProgrammerHeader table depending on the current NewKernel setting,
    ''' each time only after the user answers Yes; No is the default button.
    ''' </summary>
    Private Sub AddHeaderToDataset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles onk.Click
        If Not StartupModule.ApplicationReady Then Exit Sub

        Dim LockEventsLocal As Boolean

        If DeviceSettingsList(DeviceKey).NewKernel = True Then
            ' Removal is offered only when the table exists, so with NewKernel set and no table a
            ' click does nothing.
            If DeviceDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbYesNo Or vbDefaultButton2, 7, Nothing) = vbYes Then
                    DeviceDataSet.Tables.Remove("PrgProgrammerHeader")
                    CaricaDeviceSettings(LockEventsLocal)
                    RefreshKernelForm()

                    MainKernelForm.EnableAll(True)
                    CaricaDeviceSettings(False)

                End If
            End If
        Else
            If Not DeviceDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, vbYesNo Or vbDefaultButton2, 6, Nothing) = vbYes Then
                    ' The new table gets four typed columns whose defaults (0, 0, 0 and an empty
                    ' string) fill any value not set below.
                    Dim Table As New DataTable("PrgProgrammerHeader")
                    Dim ColumnName As DataColumn
                    ColumnName = New DataColumn("PhysicalLayer", Type.GetType("System.Byte"))
                    ColumnName.DefaultValue = 0
                    Table.Columns.Add(ColumnName)
                    ColumnName = New DataColumn("FrameDelay", Type.GetType("System.UInt16"))
                    ColumnName.DefaultValue = 0
                    Table.Columns.Add(ColumnName)
                    ColumnName = New DataColumn("KernelID", Type.GetType("System.Int32"))
                    ColumnName.DefaultValue = 0
                    Table.Columns.Add(ColumnName)
                    ColumnName = New DataColumn("EcuInfo", Type.GetType("System.String"))
                    ColumnName.DefaultValue = ""
                    Table.Columns.Add(ColumnName)
                    ' Rows.Add with no arguments creates the single default row; every handler in
                    ' this file reads and writes Rows(0).
                    Table.Rows.Add()

                    ' EcuInfo is copied from the first MemoryMap row with a non-empty EcuInfo, and
                    ' stays empty if MemoryMap or that column is missing.
                    Dim EcuInfoString As String = ""
                    If DeviceDataSet.Tables.Contains("MemoryMap") Then
                        If DeviceDataSet.Tables("MemoryMap").Columns.Contains("EcuInfo") = True Then
                            For Each CurrentRow As DataRow In DeviceDataSet.Tables("MemoryMap").Rows
                                Dim CurrentEcuInfo As String = StringaNonNull(CurrentRow, "EcuInfo")
                                If CurrentEcuInfo <> "" Then
                                    EcuInfoString = CurrentEcuInfo
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    Table.Rows(0).Item("EcuInfo") = EcuInfoString

                    ' The KernelID is derived from the VIRT2 base id minus 80: if ValEsa yields
                    ' 144, KernelID becomes 64, while a result of 80 or less, or 336 or more,
                    ' leaves the default 0.
                    Dim KernelIdLocal As Integer = CInt(ValEsa(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT2)) - 80)
                    If KernelIdLocal > 0 And KernelIdLocal < 256 Then Table.Rows(0).Item("KernelID") = KernelIdLocal
                    DeviceDataSet.Tables.Add(Table)
                    ' Settings are reloaded before RefreshKernelForm because that method reads
                    ' DeviceSettingsList, not the table.
                    CaricaDeviceSettings(LockEventsLocal)
                    RefreshKernelForm()

                    MainKernelForm.EnableAll(True)
                    CaricaDeviceSettings(False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows and fills the kernel header controls when NewKernel is set, otherwise hides them, and
    ''' keeps KernelCombo at index 1 or 0 to match.
    ''' </summary>
    Sub RefreshKernelForm()
        If DeviceSettingsList(DeviceKey).NewKernel = True Then
            KernelIdLabel.Visible = True
            KernelIdBox.Visible = True
            ProtocolTypeLabel.Visible = True
            ProtocolTypeBox.Visible = True
            FrameDelayLabel.Visible = True
            FrameDelayBox.Visible = True
            EcuInfoBox.Visible = True
            EcuInfoLabel.Visible = True
            KernelIdBox.Text = CStr(DeviceSettingsList(DeviceKey).KernelID)
            ' Only the visible branch refreshes the application id box and fills the header boxes
            ' from DeviceSettingsList.
            RefreshApplicationIdBox()
            ProtocolTypeBox.Text = CStr(DeviceSettingsList(DeviceKey).ProtocolType)
            FrameDelayBox.Text = CStr(DeviceSettingsList(DeviceKey).FrameDelay)
            EcuInfoBox.Text = DeviceSettingsList(DeviceKey).EcuInfo
            ValidaEcuInfo()
            KernelCombo.SelectedIndex = 1
        Else
            KernelIdLabel.Visible = False
            KernelIdBox.Visible = False
            ProtocolTypeLabel.Visible = False
            ProtocolTypeBox.Visible = False
            FrameDelayLabel.Visible = False
            FrameDelayBox.Visible = False
            EcuInfoBox.Visible = False
            EcuInfoLabel.Visible = False
            KernelCombo.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Validation runs first so the box colours are set before TextChanged_App and Formattazione
    ''' run.
    ''' </summary>
    Private Sub CanIDBaseToEcu_App_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not StartupModule.ApplicationReady Then Exit Sub

        ValidateCanIDApp(True)
        TextChanged_App(True)
        Formattazione()
    End Sub
    ''' <summary>
    ''' Colours CanIDBaseToEcu_App: blue text when it differs from the stored VIRT1 base id, red
    ''' background when the id breaks the rules of the current line type; any other line type leaves
    ''' the colours unchanged.
    ''' </summary>
    Sub ValidateCanIDApp(Optional ByVal finale As Boolean = True)
        Dim CanID_int As Integer, ExtendedID As Integer
        Dim CanID8_byte As Integer
        Dim Arrotondato As Integer
        Dim Completo As Boolean


        Select Case SharedVars.ECTDevicesXMLClassObj.GetLine_App(DeviceDataSet)

            Case "CAN", "ETHERNET"

                If ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1)) <> ValTollerante_EsaDecSeparatori((Me.CanIDBaseToEcu_App.Text)) Then
                    Me.CanIDBaseToEcu_App.ForeColor = Color.Blue
                Else
                    Me.CanIDBaseToEcu_App.ForeColor = Color.Black
                End If

                Dim Txt As String = Me.CanIDBaseToEcu_App.Text
                Completo = True
                ' Completo starts True, so text that fails ValidEsa0x is turned red only by the
                ' final ValidEsa0x test.
                If ValidEsa0x(Txt) Then

                    ' Ten characters allow "0x" plus eight hex digits, and the Integer.MaxValue
                    ' test keeps the following CInt from overflowing.
                    If Txt.Length > 10 OrElse ValTollerante_EsaDecSeparatori(Txt) > Integer.MaxValue Then
                        Completo = False
                    Else
                        CanID_int = CInt(ValTollerante_EsaDecSeparatori((Txt)))
                        If DeviceSettingsList(DeviceKey).App_Extended_CAN_Id_Flag = True Then
                            ' With the extended flag set, ExtendedID and App_CAN_Id_Base_Old are
                            ' filled by this call; otherwise the whole value serves as ExtendedID.
                            EstrapolaDatiDaIdEstesoSingolo(CanID_int, ExtendedID, App_CAN_Id_Base_Old)
                            ' Extended ids are checked on the value EstrapolaDatiDaIdEstesoSingolo
                            ' puts in App_CAN_Id_Base_Old, which must not exceed 262143. The standard id
                            ' is taken as given.
                            Completo = (App_CAN_Id_Base_Old <= 262143)
                        Else
                            ExtendedID = CanID_int
                        End If
                        If Completo Then
                            ' CInt rounds the quotient, so multiplying back by 8 tests for a
                            ' multiple of 8: 0x7E0 (2016) gives 252 and 2016, valid; 0x7E1 (2017)
                            ' gives 252 and 2016, mismatched; 0x800 (2048) gives 256, above 255,
                            ' so the highest accepted id is 2040.
                            CanID8_byte = CInt(ExtendedID / 8)
                            Arrotondato = CanID8_byte * 8
                            Completo = (Arrotondato = ExtendedID) And (CanID8_byte >= 0) And (CanID8_byte <= 255)
                        End If
                    End If
                End If

                ' An ECU id textually equal to the PC id, ignoring case and outer spaces, is
                ' always marked invalid.
                If CanIDBaseToEcu_App.Text.Trim.ToUpper = CanIDBaseToPC_App.Text.Trim.ToUpper Then Completo = False

                If (ValidEsa0x(CanIDBaseToEcu_App.Text) And Completo) Then
                    Me.CanIDBaseToEcu_App.BackColor = Color.White
                Else
                    Me.CanIDBaseToEcu_App.BackColor = Color.Red
                End If

            Case "K-LINE"

                If ValTollerante_EsaDecSeparatori(CanbaseECTIDEFI(DeviceDataSet, CanBaseIdKind.VIRT1)) <> ValTollerante_EsaDecSeparatori((Me.CanIDBaseToEcu_App.Text)) Then
                    Me.CanIDBaseToEcu_App.ForeColor = Color.Blue
                Else
                    Me.CanIDBaseToEcu_App.ForeColor = Color.Black
                End If

                Dim KLineID As Integer
                Dim Txt As String = Me.CanIDBaseToEcu_App.Text
                Completo = True
                If ValidEsa0x(Txt) Then

                    ' Four characters allow "0x" plus two hex digits: "0x10" gives 16 and passes,
                    ' "0x100" fails on length, and 0 fails the range check.
                    If Len(Txt) > 4 Then
                        Completo = False
                    Else
                        KLineID = CInt(ValEsa((Txt)))
                        Completo = (KLineID > 0) And (KLineID <= 255)
                    End If
                End If

                If CanIDBaseToEcu_App.Text.Trim.ToUpper = CanIDBaseToPC_App.Text.Trim.ToUpper Then Completo = False

                If (ValidEsa0x(CanIDBaseToEcu_App.Text) And Completo) Then
                    Me.CanIDBaseToEcu_App.BackColor = Color.White
                Else
                    Me.CanIDBaseToEcu_App.BackColor = Color.Red
                End If

        End Select

        ' Callers pass False to skip Formattazione; CanIDBaseToEcu_App_TextChanged passes True and
        ' so reaches Formattazione both here and after TextChanged_App.
        If finale Then Formattazione()

    End Sub
    ''' <summary>
    ''' Losing focus and pressing Enter both lead to Showing.
    ''' </summary>
    Private Sub CanIDBaseToEcu_App_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not StartupModule.ApplicationReady Then Exit Sub

        Showing()
    End Sub
    Private Sub CanIDBaseToEcu_App_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not StartupModule.ApplicationReady Then Exit Sub

        If e.KeyCode = Keys.Enter Then Showing()
    End Sub


End Class
End Namespace
