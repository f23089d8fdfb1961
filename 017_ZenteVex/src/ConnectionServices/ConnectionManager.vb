Imports PriteVia

Namespace ConnectionServices
    ''' <summary>
    ''' The programmer's link to the communication server (through the first server node), the
    ''' history of folders a page visited (kept in the profile as one text, folders joined by
    ''' "|") and the device and file lists' scrolling and sorting.
    ''' </summary>
    Module ConnectionManager

        Public LastActivityTick As Integer
        Public CloseRequested As Boolean
        Public CurrentAddress As String = ""

        Private Const HistorySeparator As Char = "|"c
        Private Const HistoryLength As Integer = 10

#Region "Communication"
        ''' <summary>
        ''' Starts the communication server when it isn't running.
        ''' </summary>
        Public Sub CreateCommunicationObject()
            StartupModule.ServerNodes(0).ECTCommObj.LanciaServer()
        End Sub

        ''' <summary>
        ''' Connects at start when the main menu asked for it (/ONLINE): ResumeCommunication does it.
        ''' </summary>
        Public Sub StartCommunication()
            LastActivityTick = My.Computer.Clock.TickCount
            JalriRia.MainFormController.ResumeCommunication()
        End Sub

        ''' <summary>
        ''' Opens the communication with the server: Ok when connected (device mode), No when not.
        ''' </summary>
        Public Function InitCommunication(ByVal clientNameModifier As String, ByVal silent As Boolean) As MsgBoxResult
            If StartupModule.ServerNodes(0).ECTCommObj.SCO_InitComunicazione(clientNameModifier) Then
                JalriRia.MainFormController._isDeviceMode = True
                CurrentAddress = StartupModule.ServerNodes(0).ECTCommObj.Server_IP
                Return MsgBoxResult.Ok
            End If
            Return MsgBoxResult.No
        End Function

        Public Sub CloseCommunication()
            StartupModule.ServerNodes(0).CloseCommunicationWithTheNode()
            JalriRia.MainFormController._isDeviceMode = False
        End Sub

        ''' <summary>
        ''' Forgets the server address, so that the next connection takes the one given.
        ''' </summary>
        Public Sub Initialize_EFineNetConnectionParameters_FromSharedMacro()
            CloseCommunication()
            CurrentAddress = ""
        End Sub

        ''' <summary>
        ''' Keeps address as the server's (in the registry when save is set); the next connection
        ''' goes there.
        ''' </summary>
        Public Sub Import_EFineNetConnectionParameters_FromSharedMacro(ByVal address As String, ByVal save As Boolean)
            CurrentAddress = address
            If save Then CalneZa.RegistryUtilityModule.SalvaIPClientInRegistro(address)
        End Sub
#End Region

#Region "Folder history"
        ''' <summary>
        ''' The history with path put first (once), at most ten folders.
        ''' </summary>
        Public Function AddPathToHistory(ByVal history As String, ByVal path As String) As List(Of String)
            Dim list As List(Of String) = StringaToStringList(history, "")
            If path <> "" Then
                list.RemoveAll(Function(p) String.Equals(p, path, StringComparison.OrdinalIgnoreCase))
                list.Insert(0, path)
            End If
            If list.Count > HistoryLength Then list.RemoveRange(HistoryLength, list.Count - HistoryLength)
            Return list
        End Function

        ''' <summary>
        ''' The folders of a history text, with extra put first when given.
        ''' </summary>
        Public Function StringaToStringList(ByVal history As String, ByVal extra As String) As List(Of String)
            Dim list As New List(Of String)(If(history, "").Split({HistorySeparator}, StringSplitOptions.RemoveEmptyEntries))
            If extra <> "" Then list.Insert(0, extra)
            Return list
        End Function

        Public Function JoinPathHistory(ByVal history As IEnumerable(Of String)) As String
            If history Is Nothing Then Return ""
            Return String.Join(HistorySeparator, history)
        End Function

        ''' <summary>
        ''' Shows the history in the address box's list, the first folder as its text.
        ''' </summary>
        Public Sub FillPathHistory(ByVal box As ComboBox, ByVal history As IEnumerable(Of String))
            box.Items.Clear()
            If history Is Nothing Then Exit Sub
            For Each p As String In history
                box.Items.Add(p)
            Next
            If box.Items.Count > 0 AndAlso box.Text = "" Then box.Text = CStr(box.Items(0))
        End Sub
#End Region

#Region "Lists"
        ''' <summary>
        ''' Brings the selected row of a list into view.
        ''' </summary>
        Public Sub Scroll_Lista_Devices_All_Desired_CurrentCondition(ByVal grid As DataGridView)
            If grid.SelectedRows.Count = 0 Then Exit Sub
            Dim row As DataGridViewRow = grid.SelectedRows(0)
            If Not row.Visible Then Exit Sub
            Try
                If row.Index < grid.FirstDisplayedScrollingRowIndex OrElse row.Index >= grid.FirstDisplayedScrollingRowIndex + grid.DisplayedRowCount(False) Then
                    grid.FirstDisplayedScrollingRowIndex = row.Index
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Lets the user sort a list by any of its columns.
        ''' </summary>
        Public Sub GenericControlEnableColumnListWithSortButton(ByVal grid As DataGridView)
            For Each column As DataGridViewColumn In grid.Columns
                column.SortMode = DataGridViewColumnSortMode.Automatic
            Next
        End Sub

        Public Sub RedrawTables(ByVal list As Control)
            list.Refresh()
        End Sub
#End Region

    End Module
End Namespace
