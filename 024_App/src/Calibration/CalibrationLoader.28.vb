' Helpers for the calibration editor that search and collect nodes in the parameter tree, check
' whether a descriptor belongs to a visible group, label the calibration tab pages and style tree
' elements. Every lookup goes through the shared AppContext.AppState, indexed by the parameter
' number v_numParam. The tree helpers read each node's DataKey as a NodeTag and branch on its
' tipoTreeNode kind. BuildTabStripName feeds UpdateCalibrationTabs, and the tab-page updates read
' state without changing it.
Imports System.IO
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader

    ''' <summary>
    ''' Depth-first search that returns the first Gruppo node whose chiaveGerarchica equals key, or
    ''' Nothing. Group nodes are never descended into. Only non-group nodes with children are
    ''' searched recursively. Nodes without a DataKey are skipped together with their subtrees.
    ''' v_numParam is only passed down.
    ''' </summary>
    Function FindCalibrationNode(ByVal v_numParam As Integer, ByVal padre As DevComponents.AdvTree.Node, ByVal key As Integer) As DevComponents.AdvTree.Node
        Dim Node As DevComponents.AdvTree.Node

        For Each Node In padre.Nodes
            If Not Node.DataKey Is Nothing Then

                If CType(Node.DataKey, DataReaders.MemoryBlockReader.NodeTag).tipoTreeNode = DataReaders.MemoryBlockReader.NodeKind.Gruppo Then
                    If CType(Node.DataKey, DataReaders.MemoryBlockReader.NodeTag).chiaveGerarchica = key Then
                        Return Node
                    End If
                Else
                    If Node.Nodes.Count > 0 Then
                        Dim v_nodo As DevComponents.AdvTree.Node = FindCalibrationNode(v_numParam, Node, key)
                        If Not v_nodo Is Nothing Then
                            Return v_nodo
                        End If
                    End If

                End If
            End If
        Next
        Return Nothing

    End Function

    ' ritorna i nodi normali delle tabelle non readonly
    Public Sub CollectCalibrationNodes(ByVal nodo_parametro As DevComponents.AdvTree.Node, ByRef list As List(Of DevComponents.AdvTree.Node))
        Dim node As DevComponents.AdvTree.Node

        ' Only tabella nodes are added and only their children are visited, so nodes of any other
        ' kind hide their whole subtree. Results are appended to the caller's list, which is never
        ' cleared.
        For Each node In nodo_parametro.Nodes
            'cerco le tabelle
            If CType(node.DataKey, DataReaders.MemoryBlockReader.NodeTag).tipoTreeNode = DataReaders.MemoryBlockReader.NodeKind.tabella Then
                list.Add(node)
                'cerco all'interno della cartella
                If node.Nodes.Count > 0 Then
                    CollectCalibrationNodes(node, list)
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' True as soon as one non-empty group ID in the descriptor matches a group of this parameter
    ''' that is visible. groupList is scanned from 0, while ParamGroups is indexed 1 to num_gruppi.
    ''' </summary>
    Function HasVisibleGroup(ByVal v_numParam As Integer, ByVal Descriptor As OggettoDescrittoreClass) As Boolean
        Dim i As Integer

        For i = 0 To UBound(Descriptor.groupList)
            Dim v_current_group As String = Descriptor.groupList(i)
            If Not v_current_group Is Nothing Then
                ' Nothing and "" entries are skipped, so a descriptor with only blank groups
                ' returns False.
                If v_current_group <> "" Then
                    ' ciclo sui gruppi del parametro
                    Dim n_gruppi As Integer = AppContext.AppState.GridStates(v_numParam).num_gruppi
                    Dim j As Integer
                    For j = 1 To n_gruppi
                        If AppContext.AppState.ParamGroups(v_numParam, j).ID_Db = v_current_group Then
                            If AppContext.AppState.ParamGroups(v_numParam, j).GroupISVisible Then
                                Return True
                            End If
                        End If
                    Next

                End If
            End If
        Next
        Return False

    End Function

    ''' <summary>
    ''' For example, file_tabella "dir\cal.dat" with NomeInCalibrazione "Base" gives "cal.dat
    ''' (Base)". With only the name set, the result starts with a space: " (Base)". With neither
    ''' set, it is "".
    ''' </summary>
    Function BuildTabStripName(ByVal v_numparam As Integer) As String
        Dim NomeDocumentoScaricato As String = ""

        If PULISCI_STRINGA(AppContext.AppState.GridStates(v_numparam).file_tabella).Trim <> "" Then
            NomeDocumentoScaricato = Path.GetFileName(AppContext.AppState.GridStates(v_numparam).file_tabella)
        End If
        If PULISCI_STRINGA(AppContext.AppState.GridStates(v_numparam).NomeInCalibrazione).Trim <> "" Then
            NomeDocumentoScaricato = NomeDocumentoScaricato & " (" & AppContext.AppState.GridStates(v_numparam).NomeInCalibrazione & ")"
        End If

        Return NomeDocumentoScaricato

    End Function

    Sub UpdateCalibrationTabs(ByVal v_numParam As Integer)
        ' Only acts when NumeroTabPage is 1. The tab to relabel is page 0 if the parameter's
        ' editor is parented there, and page 1 otherwise.
        If CalibrationEvents.AppState.NumeroTabPage = 1 Then
            Try
                If AppContext.AppState.CalibEditors(v_numParam).Parent.Equals(MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0)) Then
                    ' A flagged parameter shows image 0 and an empty caption. Otherwise the image
                    ' is cleared (-1) and the caption comes from BuildTabStripName.
                    If AppContext.AppState.GridStates(v_numParam).IllegalNameAndDateField Then
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0).ImageIndex = 0
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0).Text = ""

                    Else
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0).ImageIndex = -1
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(0).Text = BuildTabStripName(v_numParam)
                    End If
                Else
                    If AppContext.AppState.GridStates(v_numParam).IllegalNameAndDateField Then
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(1).ImageIndex = 0
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(1).Text = ""
                    Else
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(1).ImageIndex = -1
                        MainApp.AppShell.MainWindowHolder.frmMDI.CalibTab.TabPages(1).Text = BuildTabStripName(v_numParam)
                    End If

                End If
            Catch ex As Exception
                ' Any failure, such as a missing editor parent or tab page, is only logged by
                ' message, and the tabs keep their previous state.
                SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    Function EscapeBrackets(ByVal stringa As String) As String

        ' Each "[" becomes "[[]", so "a[1]" returns "a[[]1]". Closing brackets are left unchanged.
        Return stringa.Replace("[", "[[]")

    End Function
    Function EllipsisIfNotEmpty(ByVal v_noteTecniche As String) As String
        ' Under VB string comparison, Nothing equals "", so a null note also returns "".
        If v_noteTecniche = "" Then
            Return ""
        Else
            Return "..."
        End If
    End Function


    Sub SetGroupBoxText(ByVal v_numparam As Integer, ByVal v_Indice As Integer)
        ' The description arrays are read at LanguageIndex + 1, and the unit text from FormatUnit
        ' is appended directly after the description.
        AppContext.AppState.CalibEditors(v_numparam).GroupBoxPrincipaleArrayCalibrazione.Text = AppContext.AppState.CalibrationParams(v_numparam, v_Indice).DescrizioneOggetto(AppContext.AppState.LanguageIndex + 1) & FormatUnit(AppContext.AppState.CalibrationParams(v_numparam, v_Indice))
        AppContext.AppState.CalibEditors(v_numparam).ToolTipProvider().SetToolTip(AppContext.AppState.CalibEditors(v_numparam).GroupBoxPrincipaleArrayCalibrazione, AppContext.AppState.CalibrationParams(v_numparam, v_Indice).DisplayIdentifierOggetto(AppContext.AppState.LanguageIndex + 1))

    End Sub

    ''' <summary>
    ''' Mutates the passed style in place: a solid red square border, 5 wide on the left and 3 on
    ''' the other sides.
    ''' </summary>
    Sub ApplyRedBorderStyle(ByVal eStyle As DevComponents.Tree.ElementStyle)
        eStyle.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
        eStyle.BorderBottomWidth = 3
        eStyle.BorderColor = Color.Red
        eStyle.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
        eStyle.BorderLeftWidth = 5
        eStyle.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
        eStyle.BorderRightWidth = 3
        eStyle.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
        eStyle.BorderTopWidth = 3
        eStyle.CornerDiameter = 0
        eStyle.CornerType = DevComponents.Tree.eCornerType.Square

    End Sub


End Module
End Namespace
