' Edits the currently selected record of the "Channels" table in DeviceDataSet, which is addressed
' by IndiceRecordCanaleCorrenteBase0. Text-box focus, key and text events are passed to shared
' CommonModule1 handlers along with that index and the table name. Combo-box handlers write
' CorrectionType, Type or LoggerMaxPer, set the changed flag and ask ProgramProperties to refresh
' dependent lists. The Type column packs two selections into one integer: the conversion type in
' the high byte and the data type in the low byte. Many handlers do nothing while
' Modifica_Bloccata is set or ModificaAbilitata is false.
Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

#Region "Events"

#Region "Edit Code"

#Region "Checks"
#End Region

#Region "RIGHT methods"

#Region "Channels"

    ''' <summary>
    ''' Lacking a Handles clause, this handler receives events only through AddHandler. Unlike its
    ''' siblings, it runs even while Modifica_Bloccata is set.
    ''' </summary>
    Private Sub CanDatiLoggerNBytes_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CommonModule1.TextBoxLostFocusHandler(CType(sender, System.Windows.Forms.TextBox), IndiceRecordCanaleCorrenteBase0, "Channels")
    End Sub

    ''' <summary>
    ''' Runs the shared lost-focus handler first, so whatever it writes into the row is in place
    ''' before AddPropertyChanged inspects that row.
    ''' </summary>
    Sub PersoScala(ByVal ctrl As TextBox)
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxLostFocusHandler(ctrl, IndiceRecordCanaleCorrenteBase0, "Channels")
            ' The value -1 means no channel is selected, and Rows(-1) would throw, so change
            ' tracking is skipped.
            If (IndiceRecordCanaleCorrenteBase0 >= 0) Then
                Dim SetModified As Boolean
                ' SetModified starts False and is only tested after this call, so only
                ' AddPropertyChanged can trigger the PuntaTivu_Sample refresh for the current
                ' channel.
                PasswordManagement.AddPropertyChanged(TrackPropertyChanges, _
                                          DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0), _
                                          DeviceDataSet, _
                                          SetModified)
                If SetModified Then
                    ProgramProperties.PuntaTivu_Sample(GetChannelsControl().IndiceRecordCanaleCorrenteBase0, False)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Does the same work as PersoScala, but only when Enter is pressed. Every other key is ignored
    ''' here and never reaches TextBoxKeyDownHandler.
    ''' </summary>
    Sub TastoScala(ByVal ctrl As TextBox, ByVal e As KeyEventArgs)
        If Not Modifica_Bloccata Then
            If e.KeyCode = Keys.Enter Then
                CommonModule1.TextBoxKeyDownHandler(ctrl, e, IndiceRecordCanaleCorrenteBase0, "Channels")
                If (IndiceRecordCanaleCorrenteBase0 >= 0) Then
                    Dim SetModified As Boolean
                    PasswordManagement.AddPropertyChanged(TrackPropertyChanges, _
                                              DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0), _
                                              DeviceDataSet, _
                                              SetModified)
                    If SetModified Then
                        ProgramProperties.PuntaTivu_Sample(GetChannelsControl().IndiceRecordCanaleCorrenteBase0, False)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The CanDatiDefault handlers only delegate to the shared handlers. Unlike the scale boxes,
    ''' they record no property change.
    ''' </summary>
    Private Sub CanDatiDefault_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CanDatiDefault.KeyDown
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxKeyDownHandler(CType(sender, System.Windows.Forms.TextBox), e, IndiceRecordCanaleCorrenteBase0, "Channels")
        End If
    End Sub

    Private Sub CanDatiDefault_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanDatiDefault.LostFocus
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxLostFocusHandler(CType(sender, System.Windows.Forms.TextBox), IndiceRecordCanaleCorrenteBase0, "Channels")
        End If
    End Sub

    Private Sub CanDatiDefault_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanDatiDefault.TextChanged
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxTextChangedHandler(CType(sender, System.Windows.Forms.TextBox), IndiceRecordCanaleCorrenteBase0, "Channels")
        End If
    End Sub
#End Region


#End Region
#End Region

#Region "WRONG methods"

    ''' <summary>
    ''' Lacking a Handles clause, this handler and TextProperty_KeyDown receive events only when
    ''' attached with AddHandler.
    ''' </summary>
    Private Sub TextProperty_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxLostFocusHandler(CType(sender, System.Windows.Forms.TextBox), IndiceRecordCanaleCorrenteBase0, "Channels")
        End If
    End Sub

    Private Sub TextProperty_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If Not Modifica_Bloccata Then
            CommonModule1.TextBoxKeyDownHandler(CType(sender, TextBox), e, IndiceRecordCanaleCorrenteBase0, "Channels")
        End If
    End Sub

    Private Sub CanDatiLoggerNBytes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CanDatiLoggerNBytes.TextChanged
        ' Validates on every keystroke, even while Modifica_Bloccata is set. It is guarded only
        ' against having no channel selected.
        If (IndiceRecordCanaleCorrenteBase0 >= 0) Then frmS.ValidaCampoScalatura(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), CanDatiLoggerNBytes, False, "", False, False)
    End Sub

#End Region
#End Region

#Region "Code"
    ''' <summary>
    ''' Stores the selected list index as the CorrectionType string. For example, index 2 is stored
    ''' as "2". A negative index (no selection) changes nothing.
    ''' </summary>
    Public Sub ListaCorrezioni_SelectedIndexChanged_Code(ByVal ListaCorrezioni_SelectedIndex As Integer)
        If ModificaAbilitata Then
            If ListaCorrezioni_SelectedIndex >= 0 Then
                Dim NewVal As Short = CType(ListaCorrezioni_SelectedIndex, Short)
                Dim OldVal As String = CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("CorrectionType"))
                ' Comparing as strings means re-selecting the current entry neither sets the
                ' changed flag nor triggers the three refreshes below.
                If OldVal <> CType(NewVal, String) Then
                    DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("CorrectionType") = CType(NewVal, String)
                    SetChangedflag(True)
                    ProgramProperties.CanaliRelatedByChannelsTable(CHANNELS_ALL)
                    ProgramProperties.RiempiListaSchema()
                    ProgramProperties.AdCorrectionType(CHANNELS_ALL)
                End If
            End If
        End If
    End Sub
    Public Sub SelConvType_SelectedIndexChanged_Code(ByVal SelConTypeIndex As Integer)
        Dim NewValueShort As Integer

        ' Val reads the leading number of the Type text, and CInt turns it into the packed
        ' conversion and data type code.
        Dim OldChannelType As Int32 = CInt(Val(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Type")))
        Dim LowOrderOldChannelType As Int32 = OldChannelType And &HFF

        ' Replaces the high byte and keeps the low byte. For example, old Type 515 (&H203) has low
        ' byte 3; SelConTypeIndex 1 gives 256 Or 3 = 259, which differs from 515, so 259 is
        ' written.
        NewValueShort = (SelConTypeIndex * 256) Or LowOrderOldChannelType
        If (NewValueShort <> OldChannelType) Then
            Dim backColorRet As Color
            Dim OffLimitField As Boolean
            Dim FindRet As Boolean
            Dim codeText As String
            If (IndiceRecordCanaleCorrenteBase0 >= 0) Then
                backColorRet = System.Drawing.SystemColors.WindowText
                codeText = CStr(NewValueShort)
                ' Writes the new code back as decimal text through the common record-insertion
                ' routine.
                FindRet = InserisciValoreNelRecord(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0),
                                                      "Type",
                                                      codeText,
                                                      True,
                                                      backColorRet,
                                                      OffLimitField,
                                                      False,
                                                      False)
            End If
        End If

        Dim SetModified As Boolean
        If (IndiceRecordCanaleCorrenteBase0 >= 0) Then
            ' These refreshes run whenever a channel is selected, even when the Type value did not
            ' change.
            ProgramProperties.FillDevicesOfSelectedType(SelConTypeIndex)
            ProgramProperties.FillSelectorChannelInfoControls()
            If Not Modifica_Bloccata Then
                ' Of the two AddPropertyChanged calls, the SetModified tested below comes from the
                ' second, which receives it last.
                PasswordManagement.AddPropertyChanged(TrackPropertyChanges, _
                                                      DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), _
                                                      SetModified, _
                                                      False)

                PasswordManagement.AddPropertyChanged(TrackPropertyChanges, _
                                                      DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0), _
                                                      DeviceDataSet, _
                                                      SetModified)
                ' Once the row counts as modified, the unit of measure is reapplied before the
                ' channel is redisplayed and its defaults are refilled.
                If SetModified Then
                    SetChangedflag(True)
                    ProgramProperties.ExtractAndApplyUnitOfMeasureCode()
                    VisualizzaCanale(IndiceRecordCanaleCorrenteBase0, True)
                    RiempiDefaultCanale()
                End If
            End If
            ' Did GroupBy change ?
            Select Case (SelConTypeIndex * 256)
                ' Indices 0 and 1 (products 0 and 256) pass True to ChangeGroup for group 2, and
                ' every other index passes False. This runs even while Modifica_Bloccata is set.
                Case 0, 256
                    GetChannelsControl().ChannelsBar.ChangeGroup(2, Nothing, True, Nothing)
                Case Else
                    GetChannelsControl().ChannelsBar.ChangeGroup(2, Nothing, False, Nothing)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' The mirror of SelConvType: it keeps the high byte and ORs the data-type index into the low
    ''' byte. For example, Type 515 with index 5 becomes 512 Or 5 = 517. Indices 0 to 255 fit the
    ''' low byte.
    ''' </summary>
    Public Sub SelDataType_SelectedIndexChanged_Code(ByVal SelDataTypeIndex As Integer)
        Dim OldChannelType As Int32 = CInt(Val(DeviceDataSet.Tables("Channels").Rows(GetChannelsControl().IndiceRecordCanaleCorrenteBase0)("Type")))
        Dim LowOrderOldChannelType As Int32 = OldChannelType And &HFF00

        Dim NewValueShort As Integer = LowOrderOldChannelType Or SelDataTypeIndex
        If (NewValueShort <> OldChannelType) Then
            If (IndiceRecordCanaleCorrenteBase0 >= 0) Then
                Dim backColorRet As Color = System.Drawing.SystemColors.WindowText
                Dim OffLimitField As Boolean
                Dim codeText As String = CStr(NewValueShort)
                InserisciValoreNelRecord(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0),
                                               "Type",
                                               codeText,
                                               True,
                                               backColorRet,
                                               OffLimitField,
                                               False,
                                               False)
            End If
        End If

        ' The visibility of the default fields is recomputed whether or not Type changed.
        DeterminaVisibilityDefaultCanale()
    End Sub

    Public Sub SelPer_SelectedIndexChanged_Code(ByVal newValueIndex As Integer)
        If ModificaAbilitata Then
            If newValueIndex >= 0 Then
                ' The list index is converted to the stored LoggerMaxPer code by
                ' CodifyLoggerMaxPer, not stored directly.
                Dim NewPer As Short = PasswordManagement.CodifyLoggerMaxPer(CShort(newValueIndex))
                If CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("LoggerMaxPer")) <> CType(NewPer, String) Then
                    DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("LoggerMaxPer") = CType(NewPer, String)
                    SetChangedflag(True)
                    ' AcceptChanges marks every row of the Channels table as Unchanged. As a
                    ' result, DataTable change tracking no longer shows this edit, and the changed
                    ' flag carries it instead.
                    DeviceDataSet.Tables("Channels").AcceptChanges()
                    ProgramProperties.RiempiListaSchema()
                End If
            Else
                ' With no selection, LoggerMaxPer falls back to "0", and the refresh runs only if
                ' it was not already "0".
                If CStr(DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("LoggerMaxPer")) <> "0" Then
                    DeviceDataSet.Tables("Channels").Rows(IndiceRecordCanaleCorrenteBase0)("LoggerMaxPer") = "0"
                    SetChangedflag(True)
                    DeviceDataSet.Tables("Channels").AcceptChanges()
                    ProgramProperties.RiempiListaSchema()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recomputes the factor on every change, with no check of Modifica_Bloccata. Lacking a Handles
    ''' clause, it is reached only through AddHandler.
    ''' </summary>
    Private Sub MFactor_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PasswordManagement.ComputeMFactor()
    End Sub


#End Region

End Class
End Namespace
