Imports DevComponents.DotNetBar.SuperGrid

Partial Public Module MessageModule

    ''' <summary>
    ''' The programmer's (ZenteVex) message boxes, and the folder tree, file lists and check lists
    ''' of its pages.
    ''' </summary>
    Partial Public NotInheritable Class MessageBoxHelper

#Region "Messages"
        ''' <summary>
        ''' Shows message ID of a menu database (its MsgBox table) with the type icons of the other
        ''' (its MsgBox_Types table); the application's name is the title. The two databases may
        ''' come in either order.
        ''' </summary>
        Public Shared Function ShowMessage(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, Style As MsgBoxStyle, ID As Short, ParamArray Arg() As String) As MsgBoxResult
            If ApplicationMenu Is Nothing OrElse Not ApplicationMenu.Tables.Contains("MsgBox") Then
                Dim swap As DataSet = ApplicationMenu
                ApplicationMenu = CommonMenu
                CommonMenu = swap
            End If
            If ApplicationMenu Is Nothing OrElse Not ApplicationMenu.Tables.Contains("MsgBox") Then ApplicationMenu = EmptyMenu()
            If CommonMenu Is Nothing OrElse Not CommonMenu.Tables.Contains("MsgBox_Types") Then CommonMenu = EmptyMenu()
            Return Gestione_MsgBox(owner, Application.ProductName, ApplicationMenu, CommonMenu, Lingua, Style, ID, Arg)
        End Function

        Private Shared Function EmptyMenu() As DataSet
            Dim ds As New DataSet
            For Each name As String In {"MsgBox", "MsgBox_Types"}
                Dim t As DataTable = ds.Tables.Add(name)
                t.Columns.Add("ID")
            Next
            Return ds
        End Function

        ''' <summary>
        ''' A message given as text.
        ''' </summary>
        Public Shared Function MsgBoxFrm(owner As Form, Message As String, Style As MsgBoxStyle, Title As String) As MsgBoxResult
            Return Gestione_MsgBox(owner, Title, Message, Style, MessageBoxIcon.None)
        End Function

        ''' <summary>
        ''' Asks for a value with input box ID of the menu databases; "" when cancelled.
        ''' </summary>
        Public Shared Function ReadInputValue(owner As Form, ApplicationMenu As DataSet, CommonMenu As DataSet, Lingua As String, ID As Short, Arg() As String, DefaultValue As String, GoodKey As String, Optional ByRef Cancelled As Boolean = False, Optional WordMode As Boolean = False) As String
            Return Gestione_InputBox(owner, Application.ProductName, ApplicationMenu, CommonMenu, Lingua, ID, Arg, DefaultValue, GoodKey, Cancelled, WordMode)
        End Function
#End Region

#Region "Folder tree (a SuperGrid whose rows are folders, each row's Tag its full path)"
        ''' <summary>
        ''' Fills the tree with the drives (the file system root on Linux), each with a placeholder
        ''' child so that it can be expanded.
        ''' </summary>
        Public Shared Sub InitializeDirectoryTree(grid As SuperGridControl)
            Dim panel As GridPanel = grid.PrimaryGrid
            panel.Rows.Clear()
            If panel.Columns.Count = 0 Then panel.Columns.Add(New GridColumn("Folder"))
            For Each drive As String In System.IO.Directory.GetLogicalDrives()
                panel.Rows.Add(FolderRow(drive, drive))
            Next
        End Sub

        Private Shared Function FolderRow(name As String, path As String) As GridRow
            Dim row As New GridRow(name)
            row.Tag = path
            row.Rows.Add(New GridRow(""))
            Return row
        End Function

        ''' <summary>
        ''' Loads the sub folders of a row the first time it is expanded.
        ''' </summary>
        Public Shared Sub HandleBeforeExpand(sender As Object, e As GridBeforeExpandEventArgs)
            LoadSubFolders(TryCast(e.GridContainer, GridRow))
        End Sub

        Private Shared Sub LoadSubFolders(row As GridRow)
            If row Is Nothing OrElse row.Tag Is Nothing Then Exit Sub
            If row.Rows.Count = 1 AndAlso CType(row.Rows(0), GridRow).Tag Is Nothing Then
                row.Rows.Clear()
                Try
                    For Each folder As String In System.IO.Directory.GetDirectories(CStr(row.Tag))
                        row.Rows.Add(FolderRow(System.IO.Path.GetFileName(folder), folder))
                    Next
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Enter or the right arrow open the selected folder.
        ''' </summary>
        Public Shared Sub HandleTreeKeyDown(sender As Object, e As KeyEventArgs)
            Dim grid As SuperGridControl = TryCast(sender, SuperGridControl)
            If grid Is Nothing Then Exit Sub
            Dim row As GridRow = grid.PrimaryGrid.ActiveRow
            If row IsNot Nothing AndAlso (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Right) Then
                LoadSubFolders(row)
                row.Expanded = True
            End If
        End Sub

        ''' <summary>
        ''' The full path of the selected folder ("\" for the file system's root); "" when none is selected.
        ''' </summary>
        Public Shared Function GetTreePath(grid As SuperGridControl) As String
            Dim row As GridRow = grid.PrimaryGrid.ActiveRow
            If row Is Nothing OrElse row.Tag Is Nothing Then Return ""
            Dim path As String = NormalizeSlash(CStr(row.Tag)).TrimEnd("\"c, "/"c)
            Return If(path = "", "\", path)
        End Function

        ''' <summary>
        ''' Opens the tree down to path and selects it; False when the path is not a folder.
        ''' </summary>
        Public Shared Function SelectPath(grid As SuperGridControl, path As String) As Boolean
            If path Is Nothing OrElse Not System.IO.Directory.Exists(path) Then Return False
            If grid.PrimaryGrid.Rows.Count = 0 Then InitializeDirectoryTree(grid)
            Dim target As String = System.IO.Path.GetFullPath(path).TrimEnd("\"c, "/"c)
            Dim rows As GridItemsCollection = grid.PrimaryGrid.Rows
            Dim found As GridRow = Nothing
            Do
                Dim nextRow As GridRow = Nothing
                For Each element As GridElement In rows
                    Dim row As GridRow = TryCast(element, GridRow)
                    If row Is Nothing OrElse row.Tag Is Nothing Then Continue For
                    Dim rowPath As String = CStr(row.Tag).TrimEnd("\"c, "/"c)
                    If String.Equals(rowPath, target, StringComparison.OrdinalIgnoreCase) OrElse
                       target.StartsWith(rowPath & System.IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) OrElse
                       (rowPath = "" AndAlso target.StartsWith("/")) Then
                        nextRow = row
                        Exit For
                    End If
                Next
                If nextRow Is Nothing Then Exit Do
                found = nextRow
                If String.Equals(CStr(found.Tag).TrimEnd("\"c, "/"c), target, StringComparison.OrdinalIgnoreCase) Then Exit Do
                LoadSubFolders(found)
                found.Expanded = True
                rows = found.Rows
            Loop
            If found Is Nothing Then Return False
            grid.PrimaryGrid.ActiveRow = found
            found.IsSelected = True
            found.EnsureVisible()
            Return True
        End Function

        ''' <summary>
        ''' Creates the folder when it is missing, then selects it; False when it can't be had.
        ''' </summary>
        Public Shared Function There_is_crea_cartella(grid As SuperGridControl, path As String) As Boolean
            Try
                If Not System.IO.Directory.Exists(path) Then System.IO.Directory.CreateDirectory(path)
            Catch ex As Exception
                Return False
            End Try
            Return SelectPath(grid, path)
        End Function

        ''' <summary>
        ''' After the selected folder changed: its sub folders are loaded and shown.
        ''' </summary>
        Public Shared Sub RefreshDirectoryTree(grid As SuperGridControl)
            Dim row As GridRow = grid.PrimaryGrid.ActiveRow
            If row Is Nothing Then Exit Sub
            LoadSubFolders(row)
            row.Expanded = True
        End Sub

        Public Shared Sub CollapseAll(grid As SuperGridControl)
            grid.PrimaryGrid.CollapseAll()
        End Sub

        ''' <summary>
        ''' One separator for a path written with either kind, and no doubled ones.
        ''' </summary>
        Public Shared Function NormalizeSlash(path As String) As String
            If path Is Nothing Then Return ""
            Dim result As String = path.Replace("/", "\")
            Dim start As String = If(result.StartsWith("\\"), "\\", "")
            result = result.Substring(start.Length)
            While result.Contains("\\")
                result = result.Replace("\\", "\")
            End While
            Return start & result
        End Function
#End Region

#Region "File lists and check lists"
        ''' <summary>
        ''' Selects the row whose cell in column holds value (case-insensitive) and makes it
        ''' current; its index in row. False when no row holds it.
        ''' </summary>
        Public Shared Function SelectRowByValue(grid As DataGridView, value As Object, column As Integer, ByRef row As Integer) As Boolean
            row = -1
            Dim text As String = If(value Is Nothing, "", CStr(value))
            For i As Integer = 0 To grid.Rows.Count - 1
                If column < grid.Rows(i).Cells.Count AndAlso String.Equals(CStr(If(grid.Rows(i).Cells(column).Value, "")), text, StringComparison.OrdinalIgnoreCase) Then
                    row = i
                    grid.ClearSelection()
                    grid.Rows(i).Selected = True
                    If grid.Rows(i).Visible Then grid.CurrentCell = grid.Rows(i).Cells(column)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Leaves only the first checked item checked.
        ''' </summary>
        Public Shared Sub CheckOnlyOne(list As CheckedListBox)
            Dim first As Integer = If(list.CheckedIndices.Count > 0, list.CheckedIndices(0), -1)
            For i As Integer = 0 To list.Items.Count - 1
                If i <> first Then list.SetItemChecked(i, False)
            Next
        End Sub

        ''' <summary>
        ''' Leaves only the selected item checked.
        ''' </summary>
        Public Shared Sub MutuallyExclusiveCheck(list As CheckedListBox)
            For i As Integer = 0 To list.Items.Count - 1
                If i <> list.SelectedIndex Then list.SetItemChecked(i, False)
            Next
        End Sub

        ''' <summary>
        ''' Selects the first checked item, so that it is in view.
        ''' </summary>
        Public Shared Sub ShowCheckedItem(list As CheckedListBox)
            If list.CheckedIndices.Count > 0 Then list.SelectedIndex = list.CheckedIndices(0)
        End Sub

        ''' <summary>
        ''' Index of the first checked item, else of the selected one (-1 for none).
        ''' </summary>
        Public Shared Function TabSelectedIndex(list As CheckedListBox) As Integer
            If list.CheckedIndices.Count > 0 Then Return list.CheckedIndices(0)
            Return list.SelectedIndex
        End Function

        ''' <summary>
        ''' The MD5 of a file as 32 upper-case hex digits; "" when it can't be read.
        ''' </summary>
        Public Shared Function Get_MD5_Checksum_for_file(fileName As String) As String
            Try
                Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create(),
                      stream As System.IO.FileStream = System.IO.File.OpenRead(fileName)
                    Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "")
                End Using
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Return ""
            End Try
        End Function
#End Region

    End Class

End Module
