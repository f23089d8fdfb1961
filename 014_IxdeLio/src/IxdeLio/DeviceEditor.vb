' Handles closing, bit-rate updates and ELF loading for the device editor form. Closing runs in
' two stages. FormClosing lets ChiusuraProgetto veto the close, and only a close that goes through
' reaches FormClosed, which writes AppSettings.SettingsData and then disposes it. Both bit-rate
' methods derive an integer rate from a combo box according to the line type. They write it into
' row 0 of DeviceDataSet's settings tables only when the stored string differs.
Imports CalneZa.MessageModule

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
 Inherits Form

	''' <summary>
	''' Re-shows the sender's existing tooltip text for 30000 ms (30 seconds); the sender must be a
	''' TextBox, since the assignment casts it.
	''' </summary>
	Private Sub ShowTooltipFormat(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim tb As TextBox = sender
		Dim t As String = ToolTip1.GetToolTip(tb)
		ToolTip1.Show(t, tb, 30000)
	End Sub
	Private Sub HideTooltipFormat(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim tb As TextBox = sender
		ToolTip1.Hide(tb)
	End Sub
	
	Private Sub DeviceEditor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
		' Dividing the tick count by 1000 gives seconds, e.g. 12345 ms becomes 12.345.
		SendDebugMessage(3, "STARTCLOSING" & Str(My.Computer.Clock.TickCount / 1000))
		
		' The incoming Cancel value is kept, so a close that ChiusuraProgetto allows leaves it
		' unchanged rather than forcing it to False.
		Dim IsChangedOrig As Boolean = e.Cancel
		If Not ChiusuraProgetto() Then
			e.Cancel = True
			' A refused close also clears ExitRequested, so a pending application exit is dropped
			' with it.
			AppSettings.ExitRequested = False
			Exit Sub
		End If
		e.Cancel = IsChangedOrig
		SendDebugMessage(3, "ENDCLOSING" & Str(My.Computer.Clock.TickCount / 1000))
	End Sub

	Private Sub DeviceEditor_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
		SendDebugMessage(3, "STARTCLOSED" & Str(My.Computer.Clock.TickCount / 1000))
		EditorControl.SetDeviceEditorOpen(False)

		' Settings are written here, before SettingsData is disposed below.
		SharedVars.ECTDevicesXMLClassObj.MyWriteXML_general(AppSettings.SettingsFolder, AppSettings.SettingsData, AppSettings.GetSettingsFileName(), XmlWriteMode.WriteSchema, False, 1252)
		SendDebugMessage(3, "WRITESETTINGS1" & Str(My.Computer.Clock.TickCount / 1000))
		
		AppSettings.SettingsData.Dispose()
		MyBase.Dispose()
		SendDebugMessage(3, "ENDCLOSED" & Str(My.Computer.Clock.TickCount / 1000))
	End Sub

	Public Sub UpdateKernelBitRate()
		
		Dim bitRate As Integer
		
		Dim treeActLine As String

		Dim writeResult As Boolean

		' Nothing runs before startup finishes, nor while BitRateKer has no selection.
		If Not StartupModule.ApplicationReady Then Exit Sub
		
		' Line type defaults to "CAN" without a Line_Kernel column; everything below uses Rows(0),
		' so the table needs a row.
		treeActLine = "CAN"
		If BitRateKer.SelectedIndex >= 0 Then
			If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
				treeActLine = DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel")
			End If
			
			Select Case treeActLine
				Case "CAN"
					If BitRateKer.SelectedIndex >= 0 Then
						' CAN and ETHERNET take the number from the item text through Val, e.g.
						' "500" or "500 kbit" both give 500.
						bitRate = Val(BitRateKer.Items.Item(BitRateKer.SelectedIndex).ToString)
					Else
						bitRate = Val(BitRateKer.Items.Item(BitRateKer.Items.Count - 1).ToString)
					End If
				Case "K-LINE"
					' K-LINE maps the index, not the text: index 2 gives 38400, and any index past
					' 3 gives 57600. A line value matching none of the three cases leaves bitRate
					' at 0.
					Select Case BitRateKer.SelectedIndex
						Case 0
							bitRate = 9600
						Case 1
							bitRate = 19200
						Case 2
							bitRate = 38400
						Case 3
							bitRate = 57600
						
						Case Else
							bitRate = 57600
						
					End Select
				Case "ETHERNET"
					If BitRateKer.SelectedIndex >= 0 Then
						bitRate = Val(BitRateKer.Items.Item(BitRateKer.SelectedIndex).ToString)
					Else
						bitRate = Val(BitRateKer.Items.Item(BitRateKer.Items.Count - 1).ToString)
					End If
			End Select

			If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
				' Only a real change writes, recomputes Applied_BitRate_Kernel from the already
				' updated dataset, refreshes generation start/stop and sets the changed flag.
				If CStr(DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate_Kernel")) <> CStr(bitRate) Then
					
					DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate_Kernel") = CStr(bitRate)
					DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate_Kernel") = CStr(SharedVars.ECTDevicesXMLClassObj.Applied_BitRate_Kernel_Calculation(DeviceDataSet))
					EditorControl.UpdateGenerationStartStop()
					
					SetChangedflag(True)
				End If
			End If

			' CAN and ETHERNET mirror the rate into CANLineSettings when that table and column
			' exist; this copy does not set the changed flag.
			If treeActLine = "CAN" OrElse treeActLine = "ETHERNET" Then
				If DeviceDataSet.Tables.Contains("CANLineSettings") Then
					If DeviceDataSet.Tables("CANLineSettings").Columns.Contains("BitRate_Kernel") Then
						If CStr(DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate_Kernel")) <> CStr(bitRate) Then
							
							DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate_Kernel") = CStr(bitRate)
							EditorControl.UpdateGenerationStartStop()
							
						End If
					End If
				End If
			End If
		End If

	End Sub
	
	''' <summary>
	''' Follows UpdateKernelBitRate, but with BitRateApp and the Line, BitRate and Applied_BitRate
	''' columns; the changed flag is set before generation start/stop is refreshed.
	''' </summary>
	Public Sub UpdateApplicationBitRate()
		
		Dim bitRate As Integer
		
		Dim treeActLine As String

		Dim writeResult As Boolean

		If Not StartupModule.ApplicationReady Then Exit Sub
		
		treeActLine = "CAN"
		If BitRateApp.SelectedIndex >= 0 Then
			If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
				treeActLine = DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")
			End If
			
			Select Case treeActLine
				Case "CAN"
					If BitRateApp.SelectedIndex >= 0 Then
						bitRate = Val(BitRateApp.Items.Item(BitRateApp.SelectedIndex).ToString)
					Else
						bitRate = Val(BitRateApp.Items.Item(BitRateApp.Items.Count - 1).ToString)
					End If
				Case "K-LINE"
					Select Case BitRateApp.SelectedIndex
						Case 0
							bitRate = 9600
						Case 1
							bitRate = 19200
						Case 2
							bitRate = 38400
						Case 3
							bitRate = 57600
						
						Case Else
							bitRate = 57600
						
					End Select
				Case "ETHERNET"
					If BitRateApp.SelectedIndex >= 0 Then
						bitRate = Val(BitRateApp.Items.Item(BitRateApp.SelectedIndex).ToString)
					Else
						bitRate = Val(BitRateApp.Items.Item(BitRateApp.Items.Count - 1).ToString)
					End If
			End Select
			
			If DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
				If CStr(DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate")) <> CStr(bitRate) Then
					
					DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate") = CStr(bitRate)
					DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate") = CStr(SharedVars.ECTDevicesXMLClassObj.Applied_BitRate_Application_Calculation(DeviceDataSet))
					
					SetChangedflag(True)
					
					EditorControl.UpdateGenerationStartStop()
					
				End If
			End If

			'Update Line_App
			If treeActLine = "CAN" OrElse treeActLine = "ETHERNET" Then
				If DeviceDataSet.Tables.Contains("CANLineSettings") Then
					If DeviceDataSet.Tables("CANLineSettings").Columns.Contains("BitRate") Then
						If CStr(DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate")) <> CStr(bitRate) Then
							
							DeviceDataSet.Tables("CANLineSettings").Rows(0).Item("BitRate") = CStr(bitRate)
							EditorControl.UpdateGenerationStartStop()
							
						End If
					End If
				End If
			End If
		End If

	End Sub

	Private Sub ButtonLoadElf_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoadElf.Click

		' The connected state and ReadElfActive are already set when CaricaStrutturaAC runs.
		setConnected(True)
		
		EditorControl.ReadElfActive = True
		CaricaStrutturaAC(False)
	End Sub
	
End Class
End Namespace
