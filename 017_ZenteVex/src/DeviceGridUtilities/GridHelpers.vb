' Grid and list helpers for a Windows Forms UI. They pick the active selected item in a list or
' tree grid, map numeric type codes to file extensions, and copy byte offsets from a
' CalibrationValues table into descriptor objects. They also save and restore a grid's sort column
' and direction through the shared settings store, and let an external editor change the base64
' Notes field of an XML data file. Shared state ties the calls together. ShowGridContextMenu or
' SetCurrentTreeGrid must store a grid in tabellaSelezionata before AddDeviceMenuItems can act on
' it. SORT_IN_PROGRESS, raised by RestoreSortSettings, makes SaveSortSettings skip writing while a
' stored sort is being applied.
Imports TalvaLor
Imports System.IO.Compression
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports System.Text
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO

Namespace DeviceGridUtilities
Module GridHelpers
    Public SortFlagShort As Short
    Public DefaultFileExtension As String
    Public DefaultFileType As Byte
    Public SortFlagCount As Short
    Public DefaultSettingKey As String
    Public DefaultSortType As Byte
    ''' <summary>
    ''' True only while RestoreSortSettings runs, so a sort it causes is not written back by
    ''' SaveSortSettings.
    ''' </summary>
    Private SORT_IN_PROGRESS As Boolean
    ''' <summary>
    ''' Grid whose first selected row AddDeviceMenuItems uses; it is set by ShowGridContextMenu or
    ''' SetCurrentTreeGrid and kept until one of them replaces it.
    ''' </summary>
    Private tabellaSelezionata As AdvancedDataGridView.TreeGridView
    ''' <summary>
    ''' Most recent context menu; it is disposed before the next one is built, so earlier menus do
    ''' not pile up.
    ''' </summary>
    Private menuCorrente As ContextMenuStrip

    ''' <summary>
    ''' A list with exactly one item gives 0, checked or not. Otherwise the result is the selected
    ''' index if that item is checked, else the first checked index, else -1. For example, checked
    ''' {2,5} with SelectedIndex 5 gives 5, and with SelectedIndex 3 gives 2. An empty list gives
    ''' -1.
    ''' </summary>
    Public Function GetCheckedOrSelectedIndex(ByRef e As CheckedListBox) As Integer
        Dim ris As Integer = -1

        If e.Items.Count = 1 Then
            ris = 0
        Else
            For Each singololist As Integer In e.CheckedIndices
                If ris = -1 Then
                    ris = singololist
                End If

                If singololist = e.SelectedIndex Then
                    ris = singololist
                    Exit For
                End If
            Next
        End If

        Return ris
    End Function

    ''' <summary>
    ''' Same rule over selected rows, ignoring hidden ones. The result is the current row's index if
    ''' that row is among the visible selected rows, else the first visible selected row in the
    ''' collection's enumeration order, else -1.
    ''' </summary>
    Public Function GetSelectedRowIndex(ByRef e As AdvancedDataGridView.TreeGridView) As Integer
        Dim ris As Integer = -1

        For Each rigaselezionata As DataGridViewRow In DirectCast(e, DataGridView).SelectedRows
            If rigaselezionata.Visible Then
                Dim indice As Integer = rigaselezionata.Index
                If ris = -1 Then
                    ris = indice
                End If

                ' CurrentRow can be Nothing when the grid has no current cell, so it is tested
                ' before Index is read.
                If Not (e.CurrentRow Is Nothing) AndAlso indice = e.CurrentRow.Index Then
                    ris = indice
                    Exit For
                End If
            End If
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Operation codes 1, 2 and 3 give .TAB, .LRN and .ECF; any other code gives an empty string.
    ''' </summary>
    Public Function GetFileExtension(ByRef ds As DataSet, tipo_operation As Integer) As String
        Dim res As String = ""
        Select Case tipo_operation
            Case 1 'TAB
                res = Trim(".TAB")
            Case 2
                res = Trim(".LRN")
            Case 3
                res = Trim(".ECF")
            Case Else
        End Select

        Return res
    End Function

    ''' <summary>
    ''' Table id 2 gives .LDS and 3 gives .CDS; every other value, including 0 and 1, gives .DES.
    ''' </summary>
    Public Function GetExtensionForType(table_id As Byte) As String
        Dim ris As String

        If table_id = 2 Then
            ris = ".LDS"
        ElseIf table_id = 3 Then
            ris = ".CDS"
        Else
            ris = ".DES"
        End If


        Return ris
    End Function

    ''' <summary>
    ''' Copies OffsetByte and NByte from the one CalibrationValues row with Type 50 and the given
    ''' CalibrationTypeID. The result is True only when exactly one row matches. With zero or
    ''' several matches, od is left unchanged and False is returned.
    ''' </summary>
    Public Function LoadCalibrationOffsets(ByVal ds As DataSet, ByVal codice As String, ByRef od As CalneZa.OggettoDescrittoreClass) As Boolean
        'restituisce 0 se cè un errore sul file di descrizione
        Dim res As Boolean = False

        ' Single quotes are doubled so the code stays one string literal in the Select filter; for
        ' example A'B becomes 'A''B'.
        Dim rigaSezio() As DataRow = ds.Tables("CalibrationValues").Select("Type=50 AND CalibrationTypeID='" & Replace(codice, "'", "''") & "'")

        If rigaSezio.Length = 1 Then
            od.byte_inizio.QByte = rigaSezio(0)("OffsetByte")
            od.lunghezza_in_bytes.QByte = rigaSezio(0)("NByte")
            res = True
        End If

        Return res
    End Function

    ''' <summary>
    ''' Same lookup with Type 10, also copying SubType. Unlike LoadCalibrationOffsets, a failed
    ''' match sets the caller's variable to Nothing through ByRef, so callers must check the result
    ''' before touching od.
    ''' </summary>
    Public Function LoadCalibrationOffsetsWithSubType(ByVal ds As DataSet, ByVal codice As String, ByRef od As CalneZa.OggettoDescrittoreClass) As Boolean
        'restituisce 0 se cè un errore sul file di descrizione
        Dim res As Boolean = False

        Dim rigaSezio() As DataRow = ds.Tables("CalibrationValues").Select("Type=10 AND CalibrationTypeID='" & Replace(codice, "'", "''") & "'")

        If rigaSezio.Length = 1 Then
            od.byte_inizio.QByte = rigaSezio(0)("OffsetByte")
            od.lunghezza_in_bytes.QByte = rigaSezio(0)("NByte")
            od.SubType = rigaSezio(0)("SubType")
            res = True
        Else
            od = Nothing   '//Feature 10271
        End If

        Return res
    End Function

    ''' <summary>
    ''' Builds a menu caption from the resource word table using the application module name, p1 and
    ''' p2; info is passed through unchanged.
    ''' </summary>
    Public Function GetMainMenuItem(ByVal p1 As String, ByVal p2 As String, Optional ByVal info As String() = Nothing) As String
        Return CalneZa.EvneZa.GetMenuItem(DataStore.MessageKeys.ResourceWordTable, p1, ApplicationState.ApplicationState.ModuleNameConst, p2, "", info, False)
    End Function

    ''' <summary>
    ''' Reads the grid's saved sort column and direction, keyed by module name and the grid's Name
    ''' plus _SortColumnIndex or _SortDirection, then applies them. An empty or non-numeric column
    ''' falls back to default_column. An empty or non-numeric direction falls back to 0, which is
    ''' Ascending. A failing sort, such as one on a stored column index beyond the grid's columns,
    ''' is logged and the grid keeps its order.
    ''' </summary>
    Public Sub RestoreSortSettings(ByVal moduleName As String, ByVal newSG As DataGridView, ByVal default_column As Integer)
        Dim newSortCol As Integer
        Dim newSortDir As Integer
        ' Raised before any sorting and lowered at the end; every step in between catches its own
        ' exceptions, so the flag is always cleared.
        SORT_IN_PROGRESS = True
        newSortCol = default_column
        Try
            ' An empty string means nothing was saved. CInt throws on non-numeric text, and the
            ' Catch then restores the default.
            If ApplicationState.ApplicationState.SharedData.Carica_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, newSG.Name + "_SortColumnIndex", False) <> "" Then
                newSortCol = CInt(ApplicationState.ApplicationState.SharedData.Carica_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, newSG.Name + "_SortColumnIndex", False))
            End If

        Catch ex As Exception
            newSortCol = default_column
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        newSortDir = 0
        Try
            If ApplicationState.ApplicationState.SharedData.Carica_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, newSG.Name + "_SortDirection", False) <> "" Then
                newSortDir = CInt(ApplicationState.ApplicationState.SharedData.Carica_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, newSG.Name + "_SortDirection", False))
            End If

        Catch ex As Exception
            newSortDir = 0
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        ' An empty grid is not sorted, so the stored settings take effect only when the method
        ' runs with rows present.
        If newSG.Rows.Count > 0 Then
            Try
                ' The stored number converts directly to ListSortDirection: 0 is Ascending and 1
                ' is Descending.
                newSG.Sort(newSG.Columns(newSortCol), CType(newSortDir, ListSortDirection))
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If

        SORT_IN_PROGRESS = False
    End Sub

    ''' <summary>
    ''' Unless a restore is running, stores the sorted column's index and its glyph direction minus
    ''' 1. SortOrder.Ascending (1) is saved as 0 and Descending (2) as 1, which are the
    ''' ListSortDirection values RestoreSortSettings reads back.
    ''' </summary>
    Public Sub SaveSortSettings(ByVal moduleName As String, ByVal idSG As DataGridView)
        If Not SORT_IN_PROGRESS Then
            ' Requires a sorted grid; SortedColumn is Nothing when no column is sorted.
            Select Case idSG.SortedColumn.HeaderCell.SortGlyphDirection
                Case Windows.Forms.SortOrder.Descending, Windows.Forms.SortOrder.Ascending
                    ApplicationState.ApplicationState.SharedData.Salva_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, idSG.Name + "_SortColumnIndex", CStr(idSG.SortedColumn.Index), False, False)

                    ApplicationState.ApplicationState.SharedData.Salva_Settaggi(ApplicationState.ApplicationState.ECT_Device, ApplicationState.ApplicationState.ALTERang, PreferenceStore.ProgrammingHelpers.KeyZeroNodeDelta, moduleName, idSG.Name + "_SortDirection", CStr(idSG.SortedColumn.HeaderCell.SortGlyphDirection - 1), False, False)
                ' A glyph of None saves nothing, so earlier settings stay in the store.
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a right click while SystemOfMeasurement is 0. It builds a fresh one-item menu,
    ''' remembers the clicked grid and shows the menu at the mouse position. sender must be a
    ''' TreeGridView, or the DirectCast throws.
    ''' </summary>
    Public Sub ShowGridContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If ApplicationState.ApplicationState.SystemOfMeasurement = 0 Then
            If e.Button = MouseButtons.Right Then
                If Not (menuCorrente Is Nothing) Then menuCorrente.Dispose()
                Dim cmenu As New ContextMenuStrip
                menuCorrente = cmenu
                cmenu.Items.Clear()

                cmenu.Items.Add(GetMainMenuItem("frmMainMenu", "applyselecteddevicetoallpagesmenu", Nothing))
                ' The item just added is the last one, so Count - 1 addresses it when wiring the
                ' click handler.
                AddHandler cmenu.Items(cmenu.Items.Count - 1).Click, AddressOf applyselecteddevicetoallpagesmenu_Click

                ' Stored before the menu is shown because the click handler runs later and reads
                ' the grid from this field.
                tabellaSelezionata = DirectCast(sender, AdvancedDataGridView.TreeGridView)
                cmenu.Show(DirectCast(sender, Control), e.X, e.Y)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Path used when SystemOfMeasurement is 1: it records the grid and applies the device actions
    ''' at once, with no menu. It does nothing for a Nothing grid or any other mode.
    ''' </summary>
    Public Sub SetCurrentTreeGrid(ByVal riga As AdvancedDataGridView.TreeGridView)
        If Not (riga Is Nothing) AndAlso ApplicationState.ApplicationState.SystemOfMeasurement = 1 Then
            tabellaSelezionata = riga
            AddDeviceMenuItems()
        End If
    End Sub
    ''' <summary>
    ''' Handler for the single context-menu item; it acts on the grid stored when the menu opened.
    ''' </summary>
    Private Sub applyselecteddevicetoallpagesmenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call AddDeviceMenuItems()
    End Sub

    ''' <summary>
    ''' Gets the unique object id of the stored grid's first selected row. It then calls CBE once
    ''' for each fixed key, each passed through Trasforma_CallerName, with the entity "Device".
    ''' Nothing happens when no grid is stored or no row is selected.
    ''' </summary>
    Public Sub AddDeviceMenuItems()
        If Not (tabellaSelezionata Is Nothing) AndAlso DirectCast(tabellaSelezionata, System.Windows.Forms.DataGridView).SelectedRows.Count > 0 Then
            ' Only SelectedRows(0) is used; with several rows selected, the collection's order
            ' decides which one that is.
            Dim idObj As Integer = ApplicationState.ApplicationState.SharedData.GetIdUnicoDaRiga(DirectCast(tabellaSelezionata, System.Windows.Forms.DataGridView).SelectedRows(0))

            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("resetdiagnosticdatamenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("outputdiagnosemenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("resetcountersmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("HDRCRPmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("programmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("transmitmainmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("transmitsetupmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("transmitlearnmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("receivemainmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("receivesetupmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("receivelearnmapmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("memoryuploadmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("learnfunctionsmenu"), "Device", idObj)
            PreferenceStore.ProgrammingHelpers.CBE(TalvaLor.EFIDbModule.Trasforma_CallerName("customtoolsmenu"), "Device", idObj)
        End If
    End Sub

    ''' <summary>
    ''' Shows a message chosen by the failure reason on the first starting procedure's communication
    ''' object. Communication failures and timeout show 1400, a cancelled device read 1401, a
    ''' cancelled file write 1402 and a busy device 1403. Any other reason shows nothing.
    ''' </summary>
    Public Sub ShowAuthorizationFailure(ds As DataSet, bufferapp As DataSet, pathname As String, Optional info() As String = Nothing)
        Select Case ApplicationState.ApplicationState.StartingProcedureCommu(0).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento
            Case SyneBex.RAGIONE_FALLIMENTO.RAGIONE_COMMU_FALLITA_INDUX, SyneBex.RAGIONE_FALLIMENTO.RAGIONE_COMMU_FALLITA_GENERICA, SyneBex.RAGIONE_FALLIMENTO.TEMPO_COMMUNICAZIONE_SCADUTO
                MessageDisplay.MessageDisplay.DialogGeneric(AppResources.WindowRegistry.MainForms.frmMDI, ds, bufferapp, pathname, MsgBoxStyle.OkOnly, 1400, info)

            Case SyneBex.RAGIONE_FALLIMENTO.ERROR_USER_CANCEL_DEVICEREAD
                MessageDisplay.MessageDisplay.DialogGeneric(AppResources.WindowRegistry.MainForms.frmMDI, ds, bufferapp, pathname, MsgBoxStyle.OkOnly, 1401, info)

            Case SyneBex.RAGIONE_FALLIMENTO.ERROR_USER_CANCEL_FILEWRITE
                MessageDisplay.MessageDisplay.DialogGeneric(AppResources.WindowRegistry.MainForms.frmMDI, ds, bufferapp, pathname, MsgBoxStyle.OkOnly, 1402, info)

            Case SyneBex.RAGIONE_FALLIMENTO.ERROR_DEVICE_BUSY
                MessageDisplay.MessageDisplay.DialogGeneric(AppResources.WindowRegistry.MainForms.frmMDI, ds, bufferapp, pathname, MsgBoxStyle.OkOnly, 1403, info)
        End Select
    End Sub

    ''' <summary>
    ''' Runs only for .TABX, .ECFX and .LRNX paths, compared case-sensitively, and only when the
    ''' editor executable exists in the installation's Bin folder. After a Yes/No prompt that
    ''' defaults to No, Yes hands the decoded Notes of the first CDFA row to the editor. The file is
    ''' rewritten only if the text comes back changed.
    ''' </summary>
    Public Sub ConvertRtfNotesFile(ByVal pathname As String)
        Dim extactive As String = System.IO.Path.GetExtension(pathname)
        If extactive = ".TABX" OrElse extactive = ".ECFX" OrElse extactive = ".LRNX" Then
            If System.IO.File.Exists(CalneZa.EvneZa.GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe") Then
                Select Case MessageDisplay.MessageDisplay.DialogGeneric(AppResources.WindowRegistry.MainForms.frmMDI, DataStore.MessageKeys.ResourceWordTable, DataStore.MessageKeys.ErrorMessageTable, ApplicationState.ApplicationState.ModuleNameConst, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 230, Nothing)
                    Case MsgBoxResult.Yes
                        Dim dset1 As New DataSet
                        dset1.ReadXml(pathname)
                        Dim dTab As DataTable = dset1.Tables("CDFA")
                        Dim Newtext As String = ""
                        Dim oldtext As String = ""

                        Dim fn As String = ""
                        Try
                            ' GetTempFileName creates an empty file, which is deleted; its base
                            ' name is reused with .RTF in the temp folder to give a unique path.
                            ' If GetTempFileName itself throws, fn stays empty and editing is
                            ' skipped.
                            fn = System.IO.Path.GetTempFileName()
                            File.Delete(fn)
                            fn = IO.Path.GetDirectoryName(fn) & "\" & IO.Path.GetFileNameWithoutExtension(fn) & ".RTF"
                        Catch ex As Exception

                        End Try
                        If fn <> "" Then
                            Try
                                ' Notes holds UTF-8 text encoded as base64; a DBNull value starts
                                ' the editor on an empty file. A missing CDFA table or row throws
                                ' here and is reported by the Catch.
                                If Not IsDBNull(dTab.Rows(0)("Notes")) Then oldtext = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(CStr(dTab.Rows(0)("Notes"))))
                                File.WriteAllText(fn, oldtext)
                                ' The file is read back as soon as this call returns, so only text
                                ' the editor has saved by then is picked up.
                                CalneZa.ProcessAndWindowModule.ExecProcess(CalneZa.EvneZa.GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & fn & """", True)

                                'lanciare processo
                                Newtext = File.ReadAllText(fn)
                                File.Delete(fn)
                                ' Unchanged text leaves the data file untouched; changed text is
                                ' re-encoded and the whole DataSet is written back with its schema
                                ' embedded.
                                If Newtext <> oldtext Then

                                    'aggiorno il valore di note
                                    dTab.Rows(0)("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Newtext))

                                    dset1.WriteXml(pathname, XmlWriteMode.WriteSchema)
                                End If

                            Catch ex As Exception
                                ' Errors are both logged and shown to the user.
                                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                MessageBox.Show(ex.Message)
                            End Try
                        End If
                        ' Reached on every Yes path, whether editing succeeded or not.
                        dset1.Dispose()


                    Case Else
                        Exit Sub
                End Select
            End If

        End If
    End Sub
    ''' <summary>
    ''' Non-generic comparer ordering file paths by last write time, oldest first. A Nothing path
    ''' keeps the default DateTime, the minimum, so it sorts before every file. A path to a missing
    ''' file gets a fixed early time from GetLastWriteTime.
    ''' </summary>
    Public Class FileTimeComparer
        Implements IComparer

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Returns 1, -1 or 0 from comparing the two times. Equal times give 0, so an unstable sort
        ''' such as Array.Sort may reorder files with the same time.
        ''' </summary>
        Public Function Compare(ByVal percorso1 As Object, ByVal percorso2 As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim LastWrite1 As DateTime
            If Not (percorso1 Is Nothing) Then
                LastWrite1 = System.IO.File.GetLastWriteTime(CStr(percorso1))
            End If

            Dim LastWrite2 As DateTime
            If Not (percorso2 Is Nothing) Then
                LastWrite2 = System.IO.File.GetLastWriteTime(CStr(percorso2))
            End If

            Dim ris As Integer
            If LastWrite1 > LastWrite2 Then
                ris = 1
            ElseIf LastWrite1 < LastWrite2 Then
                ris = -1
            Else
                ris = 0
            End If

            Return ris
        End Function

    End Class
End Module
End Namespace
