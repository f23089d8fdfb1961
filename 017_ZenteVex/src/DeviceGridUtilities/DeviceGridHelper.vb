' Helpers shared by the device grid screens: they pick the active entry in a checked list or tree
' grid, map type codes to file extensions, read offset and length fields from a CalibrationValues
' table, save and restore a grid's sort through SharedData settings, offer a per-device context
' menu, show authorization failure messages, edit notes stored in device files, and compare files
' by write time. Two module fields carry state between calls. isRestoringSort stops
' SaveSortSettings from writing while RestoreSortSettings is applying a sort. selectedTreeGrid
' must be set by ShowGridContextMenu or AttachGridAndApply before ApplyDeviceMenuActions can act.
Imports TalvaLor.SyneBex
Imports DorroLio
Imports CalneZa.EvneZa
Imports RemoteDeviceManagementInterface
Imports DorroLio.EvmeLor
Imports CalneZa.CommonModuleAC
Imports CalneZa
Imports PriteVia
Imports ApplicationContext
Imports ControlHelper
Imports MessageTexts

Namespace DeviceGridUtilities
Module DeviceGridHelper


#Region "FUNZIONI GENERICO"

    Public DefaultScale As Single = 1
    Public PendingShortValue As Short
    Public PendingStringValue As String
    Public PendingByteValue As Byte
    Public LastShortValue As Short
    Public LastStringValue As String
    Public LastByteValue As Byte
    ''' <summary>
    ''' True only while RestoreSortSettings runs, so a SaveSortSettings call made during the
    ''' restore's own Sort writes nothing back.
    ''' </summary>
    Private isRestoringSort As Boolean


    ''' <summary>
    ''' Picks the selected index if it is checked, else the first checked index, else -1; for
    ''' example, with 2 and 5 checked, selecting 5 gives 5 and selecting 3 gives 2.
    ''' </summary>
    Public Function FindSelectedCheckedIndex(ByRef list As CheckedListBox) As Integer
        Dim result As Integer = -1
        ' A list with exactly one item returns 0 whether or not that item is checked.
        If list.Items.Count = 1 Then
            result = 0

        Else
            For Each index As Integer In list.CheckedIndices
                If result = -1 Then
                    result = index
                End If
                If index = list.SelectedIndex Then
                    result = index
                    Exit For
                End If
            Next
        End If
        Return result
    End Function


    ''' <summary>
    ''' Same rule for grid rows: among visible selected rows the current row wins, otherwise the
    ''' first visible row the collection yields; hidden rows never count, and -1 means none.
    ''' </summary>
    Public Function FindCurrentRowIndex(ByRef grid As AdvancedDataGridView.TreeGridView) As Integer
        Dim result As Integer = -1

        For Each row As DataGridViewRow In grid.SelectedRows
            If row.Visible = True Then
                Dim rowIndex As Integer = row.Index
                If result = -1 Then
                    result = rowIndex
                End If


                ' CurrentRow can be Nothing, so the check guards the Index access and the first
                ' visible selection is kept.
                If Not grid.CurrentRow Is Nothing Then
                    If rowIndex = grid.CurrentRow.Index Then
                        result = rowIndex
                        Exit For
                    End If
                End If
            End If
        Next
        Return result
    End Function

    Public Function GetFileExtensionByType(ByRef data As DataSet, ByVal fileType As Integer) As String
        Dim Ret_NomeDb As String = ""
        ' Codes 1, 2 and 3 map to an extension; any other code returns the empty string.
        Select Case fileType
            Case 1
                Ret_NomeDb = Trim(".TAB")
            Case 2
                Ret_NomeDb = Trim(".LRN")
            Case 3
                Ret_NomeDb = Trim(".ECF")
        End Select
        Return Ret_NomeDb
    End Function

    Public Function GetDataFileExtension(ByVal settingsType As Byte) As String
        Dim extension As String
        ' 2 gives .LDS and 3 gives .CDS; every other value, including 0 and 1, falls back to .DES.
        If settingsType = 2 Then
            extension = ".LDS"

        ElseIf settingsType = 3 Then
            extension = ".CDS"

        Else
            extension = ".DES"
        End If

        Return extension
    End Function

    ''' <summary>
    ''' Looks for exactly one CalibrationValues row with Type 50 and the given id. When it finds
    ''' one, it copies that row's OffsetByte and NByte into the descriptor's start and length. Zero
    ''' or several matches leave the descriptor unchanged and return False.
    ''' </summary>
    Public Function TryLoadOffsetAndLength(ByVal data As DataSet, ByVal calibrationTypeId As String, ByRef descriptor As OggettoDescrittoreClass) As Boolean
        Dim found As Boolean = False

        ' Doubling single quotes keeps the id inside the filter literal, so O'K is searched as
        ' 'O''K'.
        Dim rows() As DataRow = data.Tables("CalibrationValues").Select("Type=50 AND CalibrationTypeID='" & Replace(calibrationTypeId, "'", "''") & "'")
        If rows.Length = 1 Then
            descriptor.byte_inizio.QByte = rows(0)("OffsetByte")
            descriptor.lunghezza_in_bytes.QByte = rows(0)("NByte")

            found = True
        End If

        Return found
    End Function

    ''' <summary>
    ''' Type 10 variant of TryLoadOffsetAndLength that also copies SubType; when there is no unique
    ''' match it sets the caller's descriptor to Nothing through ByRef, so a False result must not
    ''' be followed by use of the descriptor.
    ''' </summary>
    Public Function TryLoadCalibrationWithSubType(ByVal data As DataSet, ByVal calibrationTypeId As String, ByRef descriptor As OggettoDescrittoreClass) As Boolean
        Dim found As Boolean = False
        Dim rows() As DataRow = data.Tables("CalibrationValues").Select("Type=10 AND CalibrationTypeID='" & Replace(calibrationTypeId, "'", "''") & "'")
        If rows.Length = 1 Then
            descriptor.byte_inizio.QByte = rows(0)("OffsetByte")
            descriptor.lunghezza_in_bytes.QByte = rows(0)("NByte")
            descriptor.SubType = rows(0)("SubType")
            found = True
        Else
            descriptor = Nothing
        End If
        Return found
    End Function

    Public Function GetLocalizedMenuText(ByVal formName As String, ByVal itemName As String, Optional ByVal parameters() As String = Nothing) As String
        ' Looks the item up in the application menu file for the current language code, passing
        ' the optional parameters through.
        Return GetMenuItem(DialogTexts.AppMenuFile, formName, StartupModule.LanguageCode, itemName, "", parameters)
    End Function
#End Region

#Region "ORDINAMENTO DGW"

    ''' <summary>
    ''' Reads back the column index and direction that SaveSortSettings stored under the grid name
    ''' in the given section, then sorts the grid with them.
    ''' </summary>
    Public Sub RestoreSortSettings(ByVal section As String, ByVal grid As DataGridView, ByVal defaultColumnIndex As Integer)
        isRestoringSort = True

        Dim columnIndex As Integer = defaultColumnIndex
        Dim direction As Integer = 0

        Try
            ' An empty stored value means nothing was saved, so the default column and direction 0
            ' stay; the value is read once to test and again to convert.
            If Not StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortColumnIndex", False) = "" Then
                columnIndex = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortColumnIndex", False)

            End If

        Catch ex As Exception
            columnIndex = defaultColumnIndex
            SuperDebugPrint(ex.Message)
        End Try

        Try
            If Not StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortDirection", False) = "" Then
                direction = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortDirection", False)

            End If

        Catch ex As Exception
            direction = 0
            SuperDebugPrint(ex.Message)
        End Try


        ' An empty grid is not sorted; an out-of-range column or any other Sort failure is only
        ' logged, so the grid keeps its current order.
        If grid.Rows.Count > 0 Then
            Try
                ' The Integer direction becomes a ListSortDirection, where 0 is Ascending and 1 is
                ' Descending.
                grid.Sort(grid.Columns(columnIndex), direction)
            Catch ex As Exception

                SuperDebugPrint(ex.Message)
            End Try
        End If
        isRestoringSort = False

    End Sub

    ''' <summary>
    ''' Persists the sorted column and direction only when the header glyph shows a real sort.
    ''' </summary>
    Public Sub SaveSortSettings(ByVal section As String, ByVal grid As DataGridView)
        If Not isRestoringSort Then
            Select Case grid.SortedColumn.HeaderCell.SortGlyphDirection
                Case SortOrder.Ascending, SortOrder.Descending
                    StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortColumnIndex", grid.SortedColumn.Index, False, False)
                    ' SortOrder Ascending is 1 and Descending is 2, so subtracting 1 stores the 0
                    ' or 1 that RestoreSortSettings passes to Sort; for example, Descending is
                    ' stored as 1.
                    StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, section, grid.Name & "_SortDirection", grid.SortedColumn.HeaderCell.SortGlyphDirection - 1, False, False)
            End Select
        End If

    End Sub

    Private selectedTreeGrid As AdvancedDataGridView.TreeGridView
    Private gridContextMenu As ContextMenuStrip
    ''' <summary>
    ''' On a right click while ResetOptionFlag is 0, builds a new one-item menu whose click runs
    ''' ApplyDeviceMenuActions against the grid that raised the event.
    ''' </summary>
    Public Sub ShowGridContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)
        If StartupModule.ResetOptionFlag = 0 Then
            If e.Button = MouseButtons.Right Then
                ' Disposing the previous menu each time means only one menu and its handler are
                ' kept alive at any moment.
                If gridContextMenu IsNot Nothing Then gridContextMenu.Dispose()
                Dim menu As New ContextMenuStrip
                gridContextMenu = menu
                With menu
                    .Items.Clear()

                    .Items.Add(GetLocalizedMenuText("frmMainMenu", "applyselecteddevicetoallpagesmenu"))
                    AddHandler .Items(.Items.Count - 1).Click, AddressOf ApplyDeviceMenuItem_Click

                End With

                ' The sender must be a TreeGridView for this assignment; it is what
                ' ApplyDeviceMenuActions later reads.
                selectedTreeGrid = sender

                menu.Show(sender, e.X, e.Y)

            End If
        End If

    End Sub

    ''' <summary>
    ''' When ResetOptionFlag is 1, applies the actions straight to the given grid with no menu; a
    ''' Nothing grid does nothing.
    ''' </summary>
    Public Sub AttachGridAndApply(ByVal grid As AdvancedDataGridView.TreeGridView)
        If (Not grid Is Nothing) AndAlso (StartupModule.ResetOptionFlag = 1) Then
            selectedTreeGrid = grid
            ApplyDeviceMenuActions()

        End If

    End Sub

    Private Sub ApplyDeviceMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        ApplyDeviceMenuActions()
    End Sub

    ''' <summary>
    ''' Takes the first selected row of selectedTreeGrid and resolves its device index, device file
    ''' path and unique id. Each menu key below is then passed through Trasforma_CallerName and
    ''' handed to ResetCallbackMenuBack with that device. With no grid or no selected row it does
    ''' nothing.
    ''' </summary>
    Public Sub ApplyDeviceMenuActions()

        If Not selectedTreeGrid Is Nothing Then

            If selectedTreeGrid.SelectedRows.Count > 0 Then

                ' SelectedRows(0) is used as is, without the visibility and current-row preference
                ' of FindCurrentRowIndex.
                Dim rowIndex As Integer = selectedTreeGrid.SelectedRows(0).Index
                Dim deviceIndex As Integer = CInt(selectedTreeGrid.Rows(rowIndex).Cells("DeviceIndexColumn").Value)
                Dim deviceFilePath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(selectedTreeGrid, rowIndex)
                Dim uniqueId As Integer = StartupModule.SharedData.GetIdUnicoDaRiga(deviceIndex)

                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("resetdiagnosticdatamenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("outputdiagnosemenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("resetcountersmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("HDRCRPmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("programmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("transmitmainmapmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("transmitsetupmapmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("transmitlearnmapmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("receivemainmapmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("receivesetupmapmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("receivelearnmapmenu"), "Device", deviceFilePath, uniqueId)

                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("memoryuploadmenu"), "Device", deviceFilePath, uniqueId)

                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("learnfunctionsmenu"), "Device", deviceFilePath, uniqueId)
                ConfigLocations.ResetCallbackMenuBack(Trasforma_CallerName("customtoolsmenu"), "Device", deviceFilePath, uniqueId)
            End If
        End If
    End Sub

#End Region

    Public Sub ShowAuthorizationFailureMessage(ByVal menuData As DataSet, ByVal messageData As DataSet, ByVal language As String, Optional ByVal parameters() As String = Nothing)
        ' The failure reason comes from the first server node, and each of the five listed reasons
        ' shows its own message number. Any other reason shows no message.
        Select Case StartupModule.ServerNodes(0).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento
            Case RAGIONE_FALLIMENTO.SCONOSCIUTO
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, menuData, messageData, language, MsgBoxStyle.OkOnly, 1400, parameters)
            Case RAGIONE_FALLIMENTO.RETE
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, menuData, messageData, language, MsgBoxStyle.OkOnly, 1401, parameters)
            Case RAGIONE_FALLIMENTO.PORTA_SERIALE
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, menuData, messageData, language, MsgBoxStyle.OkOnly, 1402, parameters)
            Case RAGIONE_FALLIMENTO.PC_BLOCCATO
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, menuData, messageData, language, MsgBoxStyle.OkOnly, 1403, parameters)
            Case RAGIONE_FALLIMENTO.SOFTDOG
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, menuData, messageData, language, MsgBoxStyle.OkOnly, 1404, parameters)
        End Select


    End Sub


    ''' <summary>
    ''' Lets the user edit the Notes field of a .TABX, .ECFX or .LRNX file in an external RTF
    ''' editor. It asks only when the editor executable exists under the installation Bin folder,
    ''' and No is the default answer.
    ''' </summary>
    Public Sub EditNotesInRtfEditor(ByVal filePath As String)
        Dim extension As String = IO.Path.GetExtension(filePath)

        If (extension = ".TABX") OrElse _
            (extension = ".ECFX") OrElse _
            (extension = ".LRNX") Then
            If IO.File.Exists(GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe") Then
                If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 230, Nothing) = MsgBoxResult.Yes Then
                    Dim data As New DataSet
                    data.ReadXml(filePath)

                    Dim table As DataTable = data.Tables("CDFA")

                    Dim originalText As String = ""
                    Dim tempFile As String = ""
                    Dim editedText As String = ""

                    Try
                        ' GetTempFileName creates an empty .tmp file, which is renamed to .RTF in
                        ' the same folder so the editor gets an RTF name. If the move fails,
                        ' tempFile still holds the .tmp path and editing goes on with it. If
                        ' GetTempFileName fails, tempFile stays empty and the edit is skipped.
                        tempFile = IO.Path.GetTempFileName
                        IO.File.Move(tempFile, IO.Path.GetDirectoryName(tempFile) & "\" & IO.Path.GetFileNameWithoutExtension(tempFile) & ".RTF")
                        tempFile = IO.Path.GetDirectoryName(tempFile) & "\" & IO.Path.GetFileNameWithoutExtension(tempFile) & ".RTF"
                    Catch ex As Exception

                    End Try

                    If tempFile <> "" Then
                        Try
                            ' Notes are stored as Base64 of UTF-8 text; with no rows, no Notes
                            ' column or a null value, the editor starts from an empty file.
                            If table.Rows.Count > 0 AndAlso table.Columns.Contains("Notes") AndAlso Not IsDBNull(table.Rows(0)("Notes")) Then
                                originalText = Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(table.Rows(0)("Notes"))))
                            End If
                            IO.File.WriteAllText(tempFile, originalText)
                            ExecProcess(GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & tempFile & """", True)
                            ' The file is read back after ExecProcess returns, then deleted before
                            ' any save.
                            editedText = IO.File.ReadAllText(tempFile)
                            IO.File.Delete(tempFile)
                            ' The XML file is rewritten, with its schema, only when the text
                            ' changed, re-encoded the same way it was decoded.
                            If editedText <> originalText Then
                                table.Rows(0)("Notes") = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(editedText))
                                data.WriteXml(filePath, XmlWriteMode.WriteSchema)
                            End If
                        Catch ax As Exception
                            SuperDebugPrint(ax.Message)
                            Try
                                If IO.File.Exists(tempFile) Then IO.File.Delete(tempFile)
                            Catch
                            End Try
                            MsgBox(ax.Message, MsgBoxStyle.Exclamation)
                        End Try

                    End If

                    data.Dispose()
                End If

            End If

        End If


    End Sub

    ''' <summary>
    ''' Orders file paths by last write time, for example for Array.Sort; an older file compares as
    ''' -1, so an ascending sort puts the oldest first.
    ''' </summary>
    Public Class FileDateComparer
        Implements IComparer

        Public Function Compare(ByVal percorso1 As Object, ByVal percorso2 As Object) As Integer Implements IComparer.Compare
            Dim result As Integer
            Dim firstDate As DateTime
            ' A Nothing argument keeps DateTime's default value, so it compares before any real
            ' file time.
            If percorso1 IsNot Nothing Then
                firstDate = IO.File.GetLastWriteTime(CStr(percorso1))
            End If
            Dim secondDate As DateTime
            If percorso2 IsNot Nothing Then
                secondDate = IO.File.GetLastWriteTime(CStr(percorso2))
            End If
            If DateTime.Compare(firstDate, secondDate) > 0 Then
                result = 1
            ElseIf DateTime.Compare(firstDate, secondDate) < 0 Then
                result = -1
            Else
                result = 0
            End If
            Return result
        End Function
    End Class

End Module
End Namespace
