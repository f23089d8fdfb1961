' Provides the event handlers of a receive user control that persist the chosen descriptor and
' start a table receive from the device. The descriptor handler writes the first checked list
' index to the user settings file. The click handler connects to the server, imports the device
' selected in the device list, sets the receive lock and refreshes the status bar. It then checks
' a permission flag chosen by the device's last byte value. When that check passes and the
' application is in device mode, it runs the receive with the UI and timer disabled.
Imports PriteVia
Imports JalriRia
Imports DeviceAccess
Imports DeviceGridUtilities
Imports StatusBarUpdates

Namespace ZenteVex
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub CloseMeEventHandler()

#Region " Gestione frmReceive "

    ''' <summary>
    ''' Runs on selection change, not on check change. It saves only when at least one item is
    ''' checked, and only the first checked index, under the key "Descriptor".
    ''' </summary>
    Private Sub SaveCheckedDescriptorSettings(ByVal sender As Object, ByVal e As System.EventArgs) Handles DescriptorsList.SelectedIndexChanged
        If Me.DescriptorsList.CheckedIndices.Count > 0 Then

            With StartupModule.SharedData
                ' The index is stored as text, so a first checked index of 2 is saved as "2".
                .Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, _addressText, "Descriptor", _
                    CStr(Me.DescriptorsList.CheckedIndices(0)), False, False)
            End With

        End If
    End Sub


    Private Sub OnPlaceholderEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaSourcetab.SelectedIndexChanged

    End Sub

    'aggiunta dello stato 3
    Private Sub OnReceiveCommandClick2(sender As Object, e As EventArgs) Handles CheckMD5Command.Click
        Dim values() As String

        ' A cancelled connection prompt or a failed device import ends the click before the
        ' receive lock is set.
        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then Exit Sub
        If Not DeviceHelpers.ImportSelectedDevice(ListaDevice, False) Then Exit Sub

        DongleStartup.CommandFlags.SetLock_For_Receive(True)
        StatusBarUpdater.UpdateConnectionStatus()

        ' A value of 1, 2 or 3 selects which permission flag gates the receive, and any other
        ' value skips these checks. The And means ReceiveCommand can be switched off here but
        ' never switched on.
        Select Case DeviceGridHelper.LastByteValue
            Case 1
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And DongleStartup.CommandFlags.ReceiveDS_active

                If Not DongleStartup.CommandFlags.ReceiveDS_active Then
                    ' The authorization message appears only when the interface reports a
                    ' connection or the current device is Ethernet. Otherwise the handler exits
                    ' without a message.
                    If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then
                        values = New String() {"Read Main Calibration"}
                        DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, values)
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                End If
            Case 2
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And DongleStartup.CommandFlags.ReceiveLD_active

                If Not DongleStartup.CommandFlags.ReceiveLD_active Then
                    If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then
                        values = New String() {"Read Learn Calibration"}
                        DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, values)
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                End If
            Case 3
                ReceiveCommand.Enabled = ReceiveCommand.Enabled And DongleStartup.CommandFlags.ReceiveMD_active

                If Not DongleStartup.CommandFlags.ReceiveMD_active Then
                    If StartupModule.ServerNodes(0).ECTCommObj.SCO_InterfacciaCollegata() Or MainFormController.IsEthernetDevice(StartupModule.CurrentDeviceId) Then
                        values = New String() {"Read Setup Calibration"}
                        DeviceGridHelper.ShowAuthorizationFailureMessage(MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, values)
                        Exit Sub
                    Else
                        Exit Sub
                    End If
                End If
        End Select

        ' The control, main bar and timer are disabled so no user input or timer tick runs during
        ' the receive. They are re-enabled in reverse order afterwards.
        If MainFormController._isDeviceMode Then

            Me.Enabled = False

            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = False

            MyTimer.Enabled = False

            Gestione_frmReceive_ricevi_tabella(True)

            MyTimer.Enabled = True
            AppForms.AppContext.MainFormContainer.frmMDI.MainBarLayout.Enabled = True
            Me.Enabled = True

        End If
    End Sub

#End Region

End Class
End Namespace
