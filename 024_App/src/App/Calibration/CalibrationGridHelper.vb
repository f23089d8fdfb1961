' Reads calibration bytes through ReadByteValue and shows calibration objects as rows of a
' DotNetBar AdvTree. ReadSampleArray, ReadPackedValue and ReadRangeAsText each walk consecutive
' addresses and return False at the first failed read. ReadPackedValue places the bytes by the
' device's LSBMSB flag before combining them, and PackedValueText turns that number into display
' text. LoadEditorSettings fills the column titles and sort settings that BuildColumnHeaders uses
' to lay out seven columns on a node. PopulateNodeChildren then adds one child per shown object,
' with cells that BuildNodeCells creates in the same order as those columns.
Imports DorroLio
Imports ECTCheckSumProvider

Imports DevComponents.DotNetBar
Imports DevComponents
Imports System.IO
Imports CalneZa
Imports DevComponents.AdvTree
Imports ECTSCLibrary2
Imports Calibration.Comparison
Imports DescriptorReader

Namespace App.Calibration
Partial Module CalibrationGridHelper
    Public ColumnEnabledFlags(1) As Boolean
    Public DynamicEditPointEnabled As Boolean = False

    ''' <summary>
    ''' When False, the complete-list node added by BuildColumnHeaders is hidden and
    ''' PopulateNodeChildren leaves such a node empty.
    ''' </summary>
    Public ShowHiddenNodes As Boolean = True


    ''' <summary>
    ''' Fills values(0) to values(count - 1) with the bytes at byte_inizio.QByte onward, one
    ''' ReadByteValue call per address against the given table. The first failed read returns False
    ''' at once, leaving earlier slots filled and GiaLetto unchanged. Only a full run sets GiaLetto
    ''' to True, so every read in the loop sees the flag as it was on entry. values must already
    ''' hold count elements. With count 0 nothing is read, GiaLetto is still set and the method
    ''' returns True.
    ''' </summary>
    Public Function ReadSampleArray(ByVal calIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, ByRef values As Short(), _
                                ByVal deviceKey As String,
                                ByVal deviceSerial As ULong, _
                                ByVal count As Integer, _
                                ByVal reload As Boolean,
                                ByRef table As Byte()) As Boolean

        Dim i As Integer
        Dim value As Integer
        ' count - 1 goes through CShort, so it must fit the Short range; count 40000, for example,
        ' overflows.
        Dim lastIndex As Integer = CShort( _
            count - 1)
        Dim ok As Boolean

        For i = 0 To lastIndex
            value = ReadByteValue(AppState2.CalibrationEditorModule.IsOnline, calIndex, deviceKey, deviceSerial, _
                descriptor.byte_inizio.QByte + i, descriptor.GiaLetto, reload, ok, _
                               table)

            If ok = False Then
                Return False
            Else
                values(i) = CShort(value)
            End If
        Next
        descriptor.GiaLetto = True
        Return True

    End Function
    ''' <summary>
    ''' Reads one value of up to four bytes starting at address and combines them with
    ''' CalcolavaloreDaArray. Bytes always come from consecutive addresses, but the slot each one
    ''' lands in depends on the device's LSBMSB flag. Reads use the calibration's own
    ''' Tabella_array_0based, and the first failure returns False with result untouched.
    ''' </summary>
    Public Function ReadPackedValue( _
                      ByVal calIndex As Integer, _
                      ByRef descriptor As CalneZa.OggettoDescrittoreClass, _
                      ByVal address As Integer, _
                      ByVal deviceKey As String,
                      ByVal deviceSerial As ULong, _
                      ByRef result As ULong, _
                      ByVal reload As Boolean) As Boolean

        ' Four slots, so the byte count taken from LimitaIntegerA must stay within 1 to 4 for the
        ' indexing below.
        Dim bytes(3) As Byte
        Dim offset As Integer
        Dim i As Integer
        Dim first As Integer
        Dim last As Integer
        Dim direction As Integer
        Dim byteValue As Short
        Dim ok As Boolean
        Dim byteCount As Integer

        byteCount = LimitaIntegerA(4, descriptor.BytesSingolaVar)

        Select Case byteCount
            Case 1
                direction = 1
                first = 0
                last = 0
            ' Example with byteCount 2 and LSBMSB False: i runs 1 then 0, so bytes(1) gets the
            ' byte at address and bytes(0) the byte at address + 1. With LSBMSB True, the byte at
            ' address goes to bytes(0). A count of 0 gives a loop that never runs in either
            ' branch.
            Case Else
                If AppState.CalibrationGlobals.Calibrations(calIndex).ECTCommObj.DevIDVAR(deviceKey).LSBMSB Then
                    first = 0
                    last = byteCount - 1
                    direction = 1
                Else
                    first = byteCount - 1
                    last = 0
                    direction = -1
                End If


        End Select
        ' Slots beyond byteCount stay zero, so a 1- or 2-byte value is combined with zeroed upper
        ' slots.
        Array.Clear(bytes, 0, bytes.Length)

        ' offset counts reads from 0 upward while i may run backwards, which keeps address order
        ' independent of slot order.
        offset = -1
        For i = first To last Step direction
            offset += 1
            byteValue = ReadByteValue(AppState2.CalibrationEditorModule.IsOnline, calIndex, deviceKey, deviceSerial, address + offset, descriptor.GiaLetto, reload, ok, AppState.CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based)

            If ok = False Then

                Return False
            Else
                bytes(i) = CByte(byteValue)
            End If

        Next
        result = CalcolavaloreDaArray(bytes)
        Return True


    End Function
    ''' <summary>A value ReadPackedValue read, as text: scaled by the object's row row, in that row's format; a checksum
    ''' (type 10), which has no scaling, as its stored number (as TalvaLor writes it).</summary>
    Public Function PackedValueText(ByVal descriptor As CalneZa.OggettoDescrittoreClass, ByVal row As Integer, ByVal raw As ULong) As String
        If descriptor.tipo = 10 Then Return CStr(raw)
        Return StringModule.FORMATTA_VALORE(descriptor.riga(row).Scaling.Bintoing_X(raw, descriptor.BytesSingolaVar, descriptor.Signed), descriptor.riga(row).Format)
    End Function
    ''' <summary>
    ''' Reads length bytes from startAddress and returns them two ways: text gets each byte as a
    ''' character through Chr, and rawValues gets the decimal values joined by "; ". For example,
    ''' bytes 72 and 105 give text "Hi" and rawValues "72; 105". alreadyRead is passed unchanged to
    ''' every read, and no flag is updated here. A length of 0 or less reads nothing and returns
    ''' True with both strings empty.
    ''' </summary>
    Public Function ReadRangeAsText(ByVal calIndex As Integer, _
                               ByVal startAddress As Long, _
                               ByVal length As Long, _
                               ByVal deviceKey As String,
                               ByVal deviceSerial As ULong, _
                               ByRef text As String, _
                               ByRef rawValues As String, _
                               ByVal alreadyRead As Boolean, _
                               ByVal reload As Boolean) As Boolean

        Dim address As Long
        Dim value As Integer
        Dim first As Long
        Dim last As Long


        rawValues = ""
        text = ""
        first = startAddress
        last = startAddress + length - 1
        Dim ok As Boolean

        For address = first To last


            value = ReadByteValue(AppState2.CalibrationEditorModule.IsOnline, calIndex, deviceKey, deviceSerial, address, alreadyRead, reload, ok, AppState.CalibrationGlobals.Calibrations(calIndex).Tabella_array_0based)
            If rawValues <> "" Then
                rawValues &= "; "
            End If
            rawValues &= value.ToString
            ' On failure only text is reset; rawValues keeps the values gathered so far, the
            ' failed read's value included.
            If ok = False Then
                text = ""
                Return False
            Else
                text &= Chr(value)
            End If
        Next

        Return True


    End Function


    ''' <summary>
    ''' Gives node the seven cells its columns expect. Cell 0 is restyled and named, then six cells
    ''' are appended in the order cnotes, cvalue, cdata, cunit, cname, ccomparison. This is the
    ''' order in which BuildColumnHeaders adds its columns, so Cells(n) falls under column n. All
    ''' cells share foreColor. node should arrive with only its first cell, otherwise the Cells
    ''' indexes below address older cells.
    ''' </summary>
    Public Sub BuildNodeCells(ByVal objectIndex As Integer, ByRef descriptor As CalneZa.OggettoDescrittoreClass, _
                              ByRef node As Node, _
                              ByVal suffix As String, _
                              ByVal typeLabel As String, _
                              ByVal foreColor As Color)


        node.Cells(0).StyleNormal = New ElementStyle()
        node.Cells(0).StyleNormal.TextColor = foreColor
        node.Cells(0).Name = "cdesc"
        Dim cell As Cell

        cell = New Cell()
        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "cnotes"
        node.Cells.Add(cell)

        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "cvalue"
        node.Cells.Add(cell)

        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "cdata"
        node.Cells.Add(cell)

        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "cunit"
        node.Cells.Add(cell)

        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "cname"
        node.Cells.Add(cell)

        cell = New Cell()
        cell.StyleNormal = New ElementStyle()
        cell.StyleNormal.TextColor = foreColor
        cell.Name = "ccomparison"
        node.Cells.Add(cell)

        'A luglio 2011 modifico la visualizzazione del nome della variabile
        'e.g. DID160-Temp.Min
        'il carattere ; disturbava nella visualizzazione dell'albero:
        'sostituisco il carattere ; con la virgola

        node.Cells(0).Text = Replace(descriptor.DescrizioneOggetto(AppState.CalibrationGlobals.LanguageId + 1) + suffix, ";", ",")

        node.Cells(1).Text = EllipsisIfNotEmpty(descriptor.Notes)

        ' The cvalue cell starts out holding the type label passed in.
        node.Cells(2).Text = typeLabel
        ' cdata, a hidden column, keeps the object's index as text, e.g. "12" for
        ' OGGETTI_ARRAY(12).
        node.Cells(3).Text = CStr(objectIndex).Trim
        node.Cells(4).Text = Replace(descriptor.Unita, ";", ",")
        node.Cells(5).Text = Replace(descriptor.DisplayIdentifierOggetto(AppState.CalibrationGlobals.LanguageId + 1) + suffix, ";", ",")


        node.Cells(6).Text = ""


    End Sub


    ''' <summary>
    ''' Column titles filled by LoadEditorSettings. BuildColumnHeaders reads them, so headers get
    ''' Nothing as text if it runs first.
    ''' </summary>
    Public DescColumnTitle As String
    Public NotesColumnTitle As String
    Public ValueColumnTitle As String
    Public UnitColumnTitle As String
    Public DisplayIdColumnTitle As String

    ''' <summary>
    ''' Layout settings read by LoadEditorSettings; a missing or non-numeric stored value becomes 0
    ''' through Val.
    ''' </summary>
    Public ColumnsResizeMode As Integer

    Public ColumnsVisibility As Integer
    Public GrowAndShrinkTree As Integer
    Public SortMode As SortOrder
    Public SortedColumn As Integer

    ''' <summary>
    ''' Loads the localized column titles and the layout settings from the "Editor" section of the
    ''' settings file. Only SortMode and SortedColumn are kept per calibration: their keys carry
    ''' calIndex, e.g. "SortMode2" for calIndex 2. The other three keys are shared by all
    ''' calibrations.
    ''' </summary>
    Public Sub LoadEditorSettings(ByVal calIndex As Integer)

        DescColumnTitle = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COLUMN_O_DESC", Nothing)

        NotesColumnTitle = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COLUMN_O_NOTES", Nothing)
        ValueColumnTitle = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COLUMN_O_VALUE", Nothing)
        UnitColumnTitle = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COLUMN_O_UNIT", Nothing)
        DisplayIdColumnTitle = Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COLUMN_O_DISPLAYID", Nothing)

        ColumnsResizeMode = CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsFile, "Editor", "ColumnsResizeMode", False)))
        ColumnsVisibility = CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsFile, "Editor", "ColumnsVisibility", False)))
        GrowAndShrinkTree = CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsFile, "Editor", "GrowAndShrinkTree", False)))
        ' The number is cast to SortOrder without checking that it is a defined member.
        SortMode = CType(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsFile, "Editor", "SortMode" + CStr(calIndex).Trim, False)), SortOrder)
        SortedColumn = CInt(Val(CalibrationEditor.ApplicationModule.SharedData.Carica_Settaggi(CalibrationEditor.ApplicationModule.RemoteDeviceManagement, CalibrationEditor.ApplicationModule.CurrentAlterDevice, FileChangeNotifier.AppSettingsKeys.SettingsFile, "Editor", "SortedColumn" + CStr(calIndex).Trim, False)))


    End Sub

    Public ColumnWidthSetting As Integer
    Public RowHeightSetting As Integer
    Public DefaultMode As Integer = 1
    Public CanExportRows As Boolean
    Public CanExportColumns As Boolean
    Public CanExportBlock As Boolean
    Public AllowReorder As Boolean
    Public AllowResize As Boolean

    ''' <summary>
    ''' Sets up the column layout for the child rows of targetNode. With addCompleteList, the
    ''' columns go on a new "complete list" child of parentNode; otherwise they go on parentNode
    ''' itself. targetNode and path return the node used and its path, with ";" joining the new
    ''' child's text to parentNode.FullPath.
    ''' </summary>
    Public Sub BuildColumnHeaders(ByVal calIndex As Integer, ByVal groupIndex As Integer, _
                           ByVal parentNode As Node, ByVal addCompleteList As Boolean, ByRef path As String, ByRef targetNode As Node)

        Dim header As ColumnHeader

        If addCompleteList = True Then
            targetNode = New Node(" " + Localization.LanguageStrings.GetLocalizedString("frmWinEditor", "COMPLETELIST", Nothing))

            ' GridRowKey is a value type, since PopulateNodeChildren fills one without New, so the
            ' cast below yields a copy. Changing Kind and storing it back gives the new node its
            ' own key, while parentNode's key keeps its Kind.
            targetNode.DataKey = parentNode.DataKey
            Dim key As DescriptorLookup.GridRowKey

            key = CType(targetNode.DataKey, DescriptorLookup.GridRowKey)
            key.Kind = DescriptorLookup.NodeKind.Lista_incompleta_di_variabili
            targetNode.DataKey = key

            targetNode.Style = New ElementStyle()
            ' Font family comes from parentNode, so parentNode.Style and its Font must be set; the
            ' size follows DisplayScale.
            targetNode.Style.Font = New Font(parentNode.Style.Font.FontFamily, GetCustomFontSize(AppState.CalibrationGlobals.DisplayScale))
            targetNode.Visible = ShowHiddenNodes
            parentNode.Nodes.Add(targetNode)

            path = parentNode.FullPath & ";" & targetNode.Text
        Else
            targetNode = parentNode
            path = parentNode.FullPath
        End If

        ' Clearing first lets the method run again on the same node without stacking duplicate
        ' columns.
        targetNode.NodesColumns.Clear()

        ' Columns are added in the same order as the cells in BuildNodeCells, so column n shows
        ' Cells(n).
        header = New ColumnHeader()
        header.Name = "cdesc"
        header.Text = DescColumnTitle

        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cdesc").Visible = True
        ComparisonHelpers.ComparisonLimit = 0

        header = New ColumnHeader()
        header.Name = "cnotes"
        header.Text = NotesColumnTitle
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cnotes").Visible = False
        ComparisonHelpers.ClonedCount = 1

        header = New ColumnHeader()
        header.Name = "cvalue"
        header.Text = ValueColumnTitle
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cvalue").Visible = True
        ComparisonHelpers.MaxObjectCount = 2


        header = New ColumnHeader()
        header.Name = "cdata"
        ' The header text is just the name because the column is hidden; it holds the object index
        ' that BuildNodeCells writes.
        header.Text = "cdata"
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cdata").Visible = False
        ComparisonHelpers.MinWindowIndex = 3


        header = New ColumnHeader()
        header.Name = "cunit"
        header.Text = UnitColumnTitle
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cunit").Visible = True
        ComparisonHelpers.MaxGroupCount = 4

        header = New ColumnHeader()
        header.Name = "cname"
        header.Text = DisplayIdColumnTitle
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("cname").Visible = True
        ComparisonHelpers.DefaultCompareMode = 5

        header = New ColumnHeader()
        header.Name = "ccomparison"
        header.Text = "!"
        targetNode.NodesColumns.Add(header)
        targetNode.NodesColumns("ccomparison").Visible = False
        Dim ascending As AscendingCellComparer
        Dim descending As DescendingCellComparer
        ascending = New AscendingCellComparer()
        descending = New DescendingCellComparer()


        ' Sorting on the comparison column uses these two cell comparers, one for each direction.
        targetNode.NodesColumns("ccomparison").SortComparer = ascending
        targetNode.NodesColumns("ccomparison").SortComparerReverse = descending
        ' 6 is the position at which ccomparison was added, the same index BuildNodeCells gives
        ' the comparison cell.
        ComparisonHelpers.ComparisonColumnIndex = 6


        ' DisplayIndex changes only the on-screen order, putting cname first and cdesc second.
        ' Column positions, and so cell indexes, stay as added.
        targetNode.NodesColumns("cname").DisplayIndex = 0
        targetNode.NodesColumns("cdesc").DisplayIndex = 1
        targetNode.NodesColumns("cnotes").DisplayIndex = 2
        targetNode.NodesColumns("cvalue").DisplayIndex = 3
        targetNode.NodesColumns("cunit").DisplayIndex = 4
        targetNode.NodesColumns("cdata").DisplayIndex = 5
        targetNode.NodesColumns("ccomparison").DisplayIndex = 6
        targetNode.NodesColumns("ccomparison").Width.AutoSize = False
        targetNode.NodesColumns("ccomparison").Width.Absolute = 20
        ' Removing before adding keeps exactly one subscription to this calibration's
        ' Treenodecellsorted when the node is set up again. RemoveHandler does nothing for a
        ' handler not yet attached.
        RemoveHandler targetNode.NodesColumns.SortCells, AddressOf AppState.CalibrationGlobals.CalibrationMenus(calIndex).Treenodecellsorted
        AddHandler targetNode.NodesColumns.SortCells, AddressOf AppState.CalibrationGlobals.CalibrationMenus(calIndex).Treenodecellsorted


    End Sub
    Public MaxDepth As Integer

    ''' <summary>
    ''' Rebuilds parentNode's children, one per object of calibration calIndex shown in group
    ''' groupIndex, and returns how many were added. Objects are indexed 1 to num_oggetti. A
    ''' groupIndex of 0 or less takes every object ShouldShowObject accepts; a higher groupIndex
    ''' also requires ContainsGroupName to find the group. parentPath is the prefix written into
    ''' each object's Places.
    ''' </summary>
    Public Function PopulateNodeChildren(ByVal calIndex As Integer, ByVal groupIndex As Integer, _
                                ByVal parentPath As String, _
                                ByVal parentNode As Node) As Integer


        Dim parentKey As DescriptorLookup.GridRowKey
        Dim suffix As String
        Dim addedCount As Integer
        Dim groupDbId As String

        Dim matchCount As Integer
        Dim nodeCount As Integer

        Dim childNode As DevComponents.AdvTree.Node

        Dim matches As Boolean

        Dim include As Boolean

        Dim foreColor As Drawing.Color
        Dim backColor As Drawing.Color

        Dim childKey As DescriptorLookup.GridRowKey

        ' Existing children are removed first, so a call replaces rather than appends, even when
        ' it returns early below.
        parentNode.Nodes.Clear()

        parentKey = CType(parentNode.DataKey, DescriptorLookup.GridRowKey)
        If parentKey.Kind = DescriptorLookup.NodeKind.Lista_incompleta_di_variabili Then
            If ShowHiddenNodes = False Then
                Return 0
            End If
        End If

        suffix = ""
        addedCount = 0
        groupDbId = AppState.CalibrationGlobals.Calibrations(calIndex).GRUPPI_ARRAY(groupIndex).ID_Db
        ' A group without a database id is matched as an empty string.
        If groupDbId Is Nothing Then
            groupDbId = ""
        End If
        matchCount = 0
        Dim i As Integer

        ' The first pass only counts matches to size the array. The second pass must apply the
        ' identical test, or it could build more nodes than there are slots.
        For i = 1 To AppState.CalibrationGlobals.Calibrations(calIndex).num_oggetti
            matches = False
            If groupIndex > 0 Then
                matches = ComparisonHelpers.ContainsGroupName(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(i).groupList, _
                                calIndex, groupDbId, groupIndex)

                If matches Then
                    matches = ShouldShowObject(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(i))
                End If
            Else
                matches = ShouldShowObject(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(i))
            End If

            If matches = True Then
                matchCount = matchCount + 1
            End If
        Next

        nodeCount = 0
        If matchCount > 0 Then
            Dim children As Node()
            ' ReDim with matchCount gives matchCount + 1 slots. Objects with an empty type label
            ' are skipped below, so fewer nodes than matches may be built.
            ReDim children(matchCount)

            Dim j As Integer
            For j = 1 To AppState.CalibrationGlobals.Calibrations(calIndex).num_oggetti

                include = False
                If groupIndex > 0 Then
                    include = ComparisonHelpers.ContainsGroupName(AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j).groupList, _
                                    calIndex, groupDbId, groupIndex)

                    If include Then
                        include = ShouldShowObject(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j))
                    End If
                Else
                    include = ShouldShowObject(calIndex, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j))
                End If

                If include Then
                    foreColor = Color.Black
                    backColor = Color.White

                    If AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j).DaRiordinare = True Or AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j).DaRiassegnareInBpNascosti = True Then
                        foreColor = Color.Red
                    End If


                    Dim typeLabel As String

                    typeLabel = GetObjectTypeLabel(calIndex, j)

                    ' An empty label from GetObjectTypeLabel means the object gets no row, even
                    ' though it was counted.
                    If typeLabel = "" Then
                    Else

                        addedCount = CShort(addedCount + 1)
                        nodeCount = nodeCount + 1

                        childNode = New Node()


                        childNode.Style = New ElementStyle()
                        childNode.Style.Font = New Font(parentNode.Style.Font.FontFamily, GetCustomFontSize(AppState.CalibrationGlobals.DisplayScale))


                        ' childKey is a structure reused across iterations. Assigning it to
                        ' DataKey stores a separate copy, so each node keeps its own ObjectIndex.
                        childKey.Kind = DescriptorLookup.NodeKind.Variabile_in_gruppi
                        childKey.ObjectIndex = j
                        childKey.GroupIndex = groupIndex
                        childNode.DataKey = childKey


                        ' suffix is always empty here, so the cells show the plain description and
                        ' identifier.
                        BuildNodeCells(j, AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j), _
                                   childNode, suffix, typeLabel, foreColor)

                        children(nodeCount - 1) = childNode


                        ' Each built row adds parentPath;text to the object's Places, so an object
                        ' shown under several groups collects one entry per row.
                        AppState.CalibrationGlobals.Calibrations(calIndex).OGGETTI_ARRAY(j).Places.Add(parentPath & ";" & childNode.Text)
                    End If

                End If
            Next


            ' A running total across calls; this method only adds to it.
            AppState.CalibrationGlobals.Calibrations(calIndex).numero_variabili_in_albero = AppState.CalibrationGlobals.Calibrations(calIndex).numero_variabili_in_albero + nodeCount

            ' Trims the array to the nodes actually built. For example, 5 matches with one empty
            ' label give 6 slots, trimmed to 4 elements (indexes 0 to 3). With nodeCount 0 the
            ' array becomes empty and AddRange adds nothing.
            ReDim Preserve children(nodeCount - 1)
            parentNode.Nodes.AddRange(children)

        End If

        Return nodeCount

    End Function


    Public AllowSort As Boolean
    Public LastFilterText As String
    Public LastSearchText As String

    Public HasChanges As Boolean
    Public HasLayoutChanges As Boolean

    Public IsReady As Boolean
    Public IsPrinting As Boolean
    Public ExportFormat As Integer
    ''' <summary>
    ''' Four flags, indexes 0 to 3.
    ''' </summary>
    Public DeviceCalibrationFlags(3) As Boolean
    Public CalibrationModeFlags As Integer
    ''' <summary>
    ''' These lists are created with the module, so they start empty rather than Nothing.
    ''' </summary>
    Public ColumnIndexes As New List(Of Integer)
    Public ColumnNames As New List(Of String)
    Public IsInitialized As Boolean
    Public FirstVisibleRow As Integer
    Public LastVisibleRow As Integer
    Public ScrollOffset As Integer
    Public IsCollapsed As Boolean
    Public IsSavingCalibration As Boolean
    Public IsMultiSelect As Boolean


End Module
End Namespace
