' Holds editor-wide state in public module fields, reads calibration values byte by byte through
' ReadCachedByte into caller buffers, and builds the seven-column layout of the calibration tree.
' LoadColumnSettings must run before BuildColumnNodes, because the header texts come from the
' title fields it fills. Each read function stops at the first byte that cannot be read and
' returns False. ReadWordArray, ReadByteArrays and ReadPackedValue set objdesc.GiaLetto only after
' every byte of the call has been read. InitializeNodeCells and BuildColumnNodes share the cell
' names and their order (cdesc, cnotes, cvalue, cdata, cunit, cname, ccomparison), and
' BuildColumnNodes publishes the matching indexes 0 to 6 to CompareLogic.
Imports CalneZa

Namespace Calibration
Partial Module CalibrationLoader
    ''' <summary>
    ''' Two flags, indexes 0 and 1.
    ''' </summary>
    Public ConfigFlags(1) As Boolean
    Public EditPointEnabled As Boolean = False
#Region "Shared Vars "
    ''' <summary>
    ''' BuildColumnNodes reads this to set the visibility of each new "complete list" node it
    ''' creates.
    ''' </summary>
    Public NewNodesVisible As Boolean = True
#End Region

#Region "Column Names Definitions"
    ''' <summary>
    ''' LoadColumnSettings fills these from the localized "frmWinEditor" texts, and BuildColumnNodes
    ''' uses them as column header texts. They stay Nothing until LoadColumnSettings has run.
    ''' </summary>
    Public DescriptionColumnTitle As String
    Public NotesColumnTitle As String
    Public ValueColumnTitle As String
    Public UnitColumnTitle As String
    Public DisplayIdColumnTitle As String
#End Region


#Region "Node Columns Definition"
    ''' <summary>
    ''' LoadColumnSettings loads these from the stored "Editor" settings through Val, so a missing
    ''' or non-numeric stored value becomes 0.
    ''' </summary>
    Public ColumnsResizeMode As Integer
    Public ColumnsVisibilitySetting As Integer
    Public GrowAndShrinkTreeSetting As Integer
    ''' <summary>
    ''' Assigned from a Val result, so 0, 1 and 2 map to None, Ascending and Descending.
    ''' </summary>
    Public SortOrderSetting As System.Windows.Forms.SortOrder
    Public SortedColumnSetting As Integer
#End Region

    Public PendingColumnIndex As Integer
    Public ByteOffsetLow As Integer
    ''' <summary>
    ''' Starts at 1, while ByteOffsetLow starts at 0.
    ''' </summary>
    Public ByteOffsetHigh As Integer = 1
    Public RowCopyAllowed As Boolean
    Public ColumnCopyAllowed As Boolean
    Public ReadOnlyMode As Boolean
    Public IsLittleEndian As Boolean
    Public IsExpandedView As Boolean
    Public IsFilterActive As Boolean
    Public LastDeviceName As String
    Public LastObjectName As String
    Public IsEditingCell As Boolean
    Public HasPendingChanges As Boolean
    Public IsRefreshing As Boolean
    Public IsInitialized As Boolean
    Public ExportMode As Integer
    ''' <summary>
    ''' Four flags, indexes 0 to 3.
    ''' </summary>
    Public ByteReadFlags(3) As Boolean
    Public ByteOffsetSetup As Integer
    Public ObjectNames() As String
    Public SelectedIndexes As New List(Of Integer)
    Public SelectedNames As New List(Of String)
    Public AnimationEnabled() As Boolean
    Public IsTreeLoaded As Boolean
    Public TreeDepth As Integer
    Public NodeCount As Integer
    Public CellCount As Integer
    Public RowHeight As Integer
    Public IsAscending As Boolean
    Public IsSaving As Boolean
    Public AllowColumnReorder As Boolean

    ''' <summary>
    ''' The three column settings are shared by every view, but the sort keys carry ind as a suffix:
    ''' ind = 2 reads "SortMode2" and "SortedColumn2".
    ''' </summary>
    Sub LoadColumnSettings(ByVal ind As Integer)

        DescriptionColumnTitle = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COLUMN_O_DESC", Nothing)
        NotesColumnTitle = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COLUMN_O_NOTES", Nothing)
        ValueColumnTitle = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COLUMN_O_VALUE", Nothing)
        UnitColumnTitle = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COLUMN_O_UNIT", Nothing)
        DisplayIdColumnTitle = Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COLUMN_O_DISPLAYID", Nothing)

        ' Val parses only the leading number of the stored text, and an empty value yields 0.
        ColumnsResizeMode = Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "ColumnsResizeMode"))
        ColumnsVisibilitySetting = Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "ColumnsVisibility"))
        GrowAndShrinkTreeSetting = Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "GrowAndShrinkTree"))

        SortOrderSetting = Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "SortMode" & CStr(ind).Trim))
        SortedColumnSetting = Val(AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "SortedColumn" & CStr(ind).Trim))

    End Sub

    ''' <summary>
    ''' Copies numero_di_bytes bytes, starting at objdesc.byte_inizio.QByte, into out in read order,
    ''' one byte per Short element, with no byte-order reversal. out needs at least numero_di_bytes
    ''' elements. A count of 0 or less reads nothing and still returns True with GiaLetto set.
    ''' </summary>
    Public Function ReadWordArray(ByVal indice_master_ecu As Integer, ByRef objdesc As OggettoDescrittoreClass, ByRef out() As Short, ByVal NomeDispositivo As String, ByVal indirizzo As ULong, ByVal numero_di_bytes As Integer, ByVal LSBMSB_master_ecu As Boolean, ByRef ArrayAreeMemoria(,) As Byte) As Boolean

        Dim letto As Boolean
        ' The loop variable is a Short, so the count must fit the Short range.
        For i As Short = 0 To numero_di_bytes - 1
            ' Every byte of this call receives the same GiaLetto value, because the flag only
            ' changes after the loop has finished.
            Dim b As Integer = ReadCachedByte(indice_master_ecu, NomeDispositivo, indirizzo, objdesc.byte_inizio.QByte + i, objdesc.GiaLetto, LSBMSB_master_ecu, letto, ArrayAreeMemoria)
            ' An early return leaves out partly filled and GiaLetto unchanged.
            If Not letto Then
                Return False
            End If
            out(i) = b
        Next

        objdesc.GiaLetto = True
        Return True

    End Function


    ''' <summary>
    ''' Reads a value into out and the bytes that follow it into outunit, both shifted by
    ''' qbitoffset. For two-byte variables, the device LSBMSB flag decides placement. Example with
    ''' QByte = 10, qbitoffset = 0 and LSBMSB False: out(1) = byte 10, out(0) = byte 11, outunit(1)
    ''' = byte 12, outunit(0) = byte 13. For any other size: out(0) = byte 10 and outunit(1) = byte
    ''' 11.
    ''' </summary>
    Public Function ReadByteArrays(ByVal indice_master_ecu As Integer, ByRef objdesc As OggettoDescrittoreClass, ByRef out() As Byte, ByRef outunit() As Byte, ByVal nome_dispositivo As String, ByVal indirizzo As ULong, ByVal qbitoffset As Long, ByVal LSBMSB_master_ecu As Boolean, ByRef ArrayAreeMemoria(,) As Byte) As Boolean

        Dim out_func = False
        Dim tmp As Short

        Dim indice_out As Integer

        Dim i_finale As Integer
        Dim i_iniziale As Integer
        Dim iout_finale As Integer
        Dim iout_iniziale As Integer
        Dim passo_i As Integer
        Dim bytes_unit_inc As Integer

        Dim letto As Boolean
        Dim letto_unit As Boolean

        ' Only a size of exactly 2 gets the two-byte layout. Every other size reads one value byte
        ' and one unit byte.
        If objdesc.BytesSingolaVar = 2 Then


            bytes_unit_inc = 2

            ' Placement follows the device's DevIDVAR LSBMSB flag. LSBMSB_master_ecu is only
            ' passed on to ReadCachedByte.
            If AppContext.AppState.CalibEditors(indice_master_ecu).servernodeslist(0).ECTCommObj.DevIDVAR(nome_dispositivo).LSBMSB = True Then
                i_iniziale = 0
                i_finale = 1
                iout_iniziale = 0
                iout_finale = 1
                passo_i = 1
            Else
                i_iniziale = 1
                i_finale = 0
                iout_iniziale = 1
                iout_finale = 0
                passo_i = -1
            End If

        Else

            bytes_unit_inc = 1

            passo_i = 1
            i_iniziale = 0
            i_finale = 0
            ' Both bounds are 1, so the single unit byte lands in outunit(1) and outunit(0) stays
            ' cleared.
            iout_iniziale = 1
            iout_finale = 1

        End If

        ' Clearing first leaves zeros in every slot the loop does not write. Both out and outunit
        ' need at least two elements.
        Array.Clear(out, 0, out.Length)
        indice_out = -1
        For i = i_iniziale To i_finale Step passo_i
            ' indice_out counts bytes read in address order, while i picks the destination slot. A
            ' step of -1 therefore reverses the bytes.
            indice_out = indice_out + 1
            tmp = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo, objdesc.byte_inizio.QByte + indice_out + qbitoffset, objdesc.GiaLetto, LSBMSB_master_ecu, letto, ArrayAreeMemoria)
            If Not letto Then
                Return False
            End If
            out(i) = tmp
        Next

        Array.Clear(outunit, 0, outunit.Length)
        indice_out = -1
        For i = iout_iniziale To iout_finale Step passo_i
            indice_out = indice_out + 1
            ' bytes_unit_inc skips past the value bytes, so the unit starts 2 bytes after the
            ' value for two-byte variables and 1 byte after it otherwise.
            tmp = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo, objdesc.byte_inizio.QByte + indice_out + bytes_unit_inc + qbitoffset, objdesc.GiaLetto, LSBMSB_master_ecu, letto_unit, ArrayAreeMemoria)
            If Not letto_unit Then
                Return False
            End If
            outunit(i) = tmp
        Next


        objdesc.GiaLetto = True


        out_func = True

        Return out_func
    End Function


    ''' <summary>
    ''' Fills out either with a bit field extracted into out(0) when tipo is 9, or with the raw
    ''' bytes of the variable arranged by device byte order.
    ''' </summary>
    Public Function ReadPackedValue(ByVal indice_master_ecu As Integer, ByRef objdesc As OggettoDescrittoreClass, ByRef out() As Byte, ByVal nome_dispositivo As String, ByVal indirizzo As ULong, ByVal L_MSB_master_ecu As Boolean) As Boolean
        Dim letto As Boolean


        If objdesc.tipo = 9 Then

            Dim v2 As Integer = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo, objdesc.byte_inizio.QByte, objdesc.GiaLetto, L_MSB_master_ecu, letto, AppContext.AppState.ArrayAreeMemoria)
            If Not letto Then
                Return False
            End If


            Dim v1 As Integer
            ' The field spans two bytes when its start bit plus its bit length exceeds 8. Example:
            ' QBit 6 with length 4 gives 10, so the following byte is read too. The bits passed on
            ' are 6 to 9.
            If (objdesc.byte_inizio.QBit + objdesc.lunghezza_in_bytes.QBit) > 8 Then
                v1 = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo, objdesc.byte_inizio.QByte + 1, objdesc.GiaLetto, L_MSB_master_ecu, letto, AppContext.AppState.ArrayAreeMemoria)
                If Not letto Then
                    Return False
                End If
            Else
                ' A field that fits in one byte gets 0 as its second byte.
                v1 = 0
            End If

            ' The result goes only into out(0). The end bit is start + length - 1, and the device
            ' LSBMSB flag is passed along.
            out(0) = valore_dei_bit_integer(CByte(v2), CByte(v1), objdesc.byte_inizio.QBit, CByte(objdesc.byte_inizio.QBit + (objdesc.lunghezza_in_bytes.QBit - 1)), AppContext.AppState.CalibEditors(indice_master_ecu).servernodeslist(0).ECTCommObj.DevIDVAR(nome_dispositivo).LSBMSB)

        Else

            Dim tmp As Short
            ' bytes only decides the single-byte case. The multi-byte bounds below use
            ' BytesSingolaVar directly, so out needs BytesSingolaVar elements.
            Dim bytes As Integer = LimitaIntegerA(4, objdesc.BytesSingolaVar)

            Dim indicei_inizio, indicei_fine, indicei_passo As Integer
            If bytes = 1 Then
                indicei_passo = +1
                indicei_inizio = 0
                indicei_fine = 0
            Else
                If AppContext.AppState.CalibEditors(indice_master_ecu).servernodeslist(0).ECTCommObj.DevIDVAR(nome_dispositivo).LSBMSB = True Then
                    indicei_inizio = 0
                    indicei_fine = (objdesc.BytesSingolaVar - 1)
                    indicei_passo = +1
                Else
                    ' Example with 4 bytes and LSBMSB False: the byte at QByte goes to out(3) and
                    ' the byte at QByte + 3 goes to out(0).
                    indicei_inizio = (objdesc.BytesSingolaVar - 1)
                    indicei_fine = 0
                    indicei_passo = -1
                End If
            End If

            Array.Clear(out, 0, out.Length)
            Dim indice_out As Integer = -1
            For i = indicei_inizio To indicei_fine Step indicei_passo
                indice_out = indice_out + 1
                tmp = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo, objdesc.byte_inizio.QByte + indice_out, objdesc.GiaLetto, L_MSB_master_ecu, letto, AppContext.AppState.ArrayAreeMemoria)
                If Not letto Then
                    Return False
                End If
                out(i) = tmp
            Next

        End If

        objdesc.GiaLetto = True
        Return True
    End Function

    ''' <summary>
    ''' Reads from the indirizzo parameter, not from objdesc.byte_inizio, into a local 4-byte
    ''' buffer. It then converts the buffer with CalcolavaloreDaArray into valore. Unlike the other
    ''' readers, it never sets GiaLetto, and a failed read leaves valore unchanged.
    ''' </summary>
    Public Function ReadUnsignedValue(ByVal indice_master_ecu As Integer, ByRef objdesc As OggettoDescrittoreClass, ByVal indirizzo As Integer, ByVal nome_dispositivo As String, ByVal indirizzo_dispositivo As ULong, ByRef valore As ULong, ByVal ordine_bytes As Boolean) As Boolean
        Dim letto As Boolean
        ' The buffer holds only indexes 0 to 3, so bytes must not exceed 4.
        Dim out(3) As Byte
        Dim bytes As Integer = LimitaIntegerA(4, objdesc.BytesSingolaVar)

        Dim indicei_inizio, indicei_fine, indicei_passo As Integer
        If bytes = 1 Then
            indicei_passo = +1
            indicei_inizio = 0
            indicei_fine = 0
        Else
            ' Slot order follows the device LSBMSB flag, while ordine_bytes is only handed to
            ' ReadCachedByte.
            If AppContext.AppState.CalibEditors(indice_master_ecu).servernodeslist(0).ECTCommObj.DevIDVAR(nome_dispositivo).LSBMSB = True Then
                indicei_inizio = 0
                indicei_fine = (bytes - 1)
                indicei_passo = +1
            Else
                indicei_inizio = (bytes - 1)
                indicei_fine = 0
                indicei_passo = -1
            End If
        End If

        Array.Clear(out, 0, out.Length)
        Dim indice_out As Integer = -1
        For i = indicei_inizio To indicei_fine Step indicei_passo
            indice_out = indice_out + 1
            Dim tmp As Short = ReadCachedByte(indice_master_ecu, nome_dispositivo, indirizzo_dispositivo, indirizzo + indice_out, objdesc.GiaLetto, ordine_bytes, letto, AppContext.AppState.ArrayAreeMemoria)
            If Not letto Then
                Return False
            End If
            out(i) = tmp
        Next

        valore = CalcolavaloreDaArray(out)

        Return True

    End Function

    ''' <summary>
    ''' Reads numero_di_bytes consecutive bytes and returns them two ways: StringaRisultato holds
    ''' them as characters via Chr, and String_bytes holds their decimal values joined by "; ".
    ''' Example: bytes 72 and 105 give "72; 105". A count of 0 returns True with both strings empty.
    ''' gia_letto is passed by value and is not changed here.
    ''' </summary>
    Public Function ReadCharString(ByVal indice_master_ecu As Integer, ByVal indirizzo_inizio As Long, ByVal numero_di_bytes As Long, ByVal nome_dispositivo As String, ByVal NomeDispositivo_indirizzo As ULong, ByRef StringaRisultato As String, ByRef String_bytes As String, ByVal gia_letto As Boolean, ByVal L_MSB_master_ecu As Boolean) As Boolean
        Dim letto As Boolean
        Dim ncarattere As Integer

        Dim indirizzo_corrente As Long

        String_bytes = ""
        StringaRisultato = ""

        Dim indirizzo_fine As Long
        indirizzo_fine = indirizzo_inizio + numero_di_bytes - 1

        For indirizzo_corrente = indirizzo_inizio To indirizzo_fine

            ncarattere = ReadCachedByte(indice_master_ecu, nome_dispositivo, NomeDispositivo_indirizzo, indirizzo_corrente, gia_letto, L_MSB_master_ecu, letto, AppContext.AppState.ArrayAreeMemoria)

            ' The separator is added only between entries, so there is no leading "; ".
            If String_bytes <> "" Then String_bytes = String_bytes + "; "
            ' The value is appended before the read check. A failed read therefore still leaves
            ' its value in String_bytes, while StringaRisultato is cleared.
            String_bytes = String_bytes + ncarattere.ToString

            If Not letto Then
                StringaRisultato = ""
                Return False
            End If

            StringaRisultato = StringaRisultato + Chr(ncarattere)

        Next

        Return True

    End Function

    ''' <summary>
    ''' Adds six cells after the existing cell 0, so the node ends with seven cells whose names
    ''' match the headers built by BuildColumnNodes. Calling it twice on the same node would append
    ''' six more cells.
    ''' </summary>
    Public Sub InitializeNodeCells(ByVal i_ECU As Integer, ByRef m As OggettoDescrittoreClass, ByRef nodo As DevComponents.AdvTree.Node, ByVal tmptesto As String, ByVal Name As String, ByVal colore As Color)

        nodo.Cells(0).StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        nodo.Cells(0).StyleNormal.TextColor = colore

        nodo.Cells(0).Name = "cdesc" 'nome campo descrizione

        Dim cella As New DevComponents.AdvTree.Cell()
        cella = New DevComponents.AdvTree.Cell
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "cnotes"
        nodo.Cells.Add(cella)  'campo notes

        cella = New DevComponents.AdvTree.Cell()
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "cvalue"
        nodo.Cells.Add(cella)  'campo value

        cella = New DevComponents.AdvTree.Cell()
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "cdata"
        nodo.Cells.Add(cella)

        cella = New DevComponents.AdvTree.Cell()
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "cunit"
        nodo.Cells.Add(cella)  'campo unit

        cella = New DevComponents.AdvTree.Cell()
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "cname"
        nodo.Cells.Add(cella)  'campo name

        cella = New DevComponents.AdvTree.Cell()
        cella.StyleNormal = New DevComponents.DotNetBar.ElementStyle()
        cella.StyleNormal.TextColor = colore
        cella.Name = "ccomparison"
        nodo.Cells.Add(cella)  'campo comparison

        ' Uses the description at level CaratteristicaVisibleMaxLevel + 1 and appends tmptesto.
        ' Semicolons in the text become commas.
        nodo.Cells(0).Text = Replace(m.DescrizioneOggetto(AppContext.AppState.CaratteristicaVisibleMaxLevel + 1) + tmptesto, ";", ",")

        nodo.Cells(1).Text = EllipsisIfNotEmpty(m.Notes)

        ' The cvalue cell receives the Name argument, and the cdata cell receives the ECU index as
        ' text, so i_ECU = 2 gives "2".
        nodo.Cells(2).Text = Name
        nodo.Cells(3).Text = CStr(i_ECU).Trim
        nodo.Cells(4).Text = Replace(m.Unita, ";", ",")
        ' The display identifier uses the same level and suffix as the description.
        Dim cia As String = m.DisplayIdentifierOggetto(AppContext.AppState.CaratteristicaVisibleMaxLevel + 1)
        nodo.Cells(5).Text = Replace(cia + tmptesto, ";", ",")
        ' The comparison cell starts empty.
        nodo.Cells(6).Text = ""

    End Sub


    ''' <summary>
    ''' Puts the column headers either on a new "complete list" child of nodo_padre or on nodo_padre
    ''' itself. It returns that node through nodo_colonne and its path through FullPath.
    ''' </summary>
    Public Sub BuildColumnNodes(ByVal indice_ecu As Integer, ByVal livello As Integer, ByVal nodo_padre As DevComponents.AdvTree.Node, ByVal crea_lista_completa As Boolean, ByRef FullPath As String, ByRef nodo_colonne As DevComponents.AdvTree.Node)

        If crea_lista_completa Then
            ' The localized title is prefixed with a space.
            nodo_colonne = New DevComponents.AdvTree.Node(" " + Localization.LocalizationService.GetLocalizedText("frmWinEditor", "COMPLETELIST", Nothing))
            ' The new node starts from the parent's tag, and only its Kind is changed to
            ' CompleteList before the tag is stored.
            nodo_colonne.DataKey = nodo_padre.DataKey
            Dim tag As DataReaders.MemoryBlockReader.NodeTag = CType(nodo_colonne.DataKey, DataReaders.MemoryBlockReader.NodeTag)
            tag.Kind = DataReaders.MemoryBlockReader.NodeKind.CompleteList
            nodo_colonne.DataKey = tag
            nodo_colonne.Style = New DevComponents.DotNetBar.ElementStyle()
            nodo_colonne.Style.Font = New Font(nodo_padre.Style.Font.FontFamily, FontModule.GetCustomFontSize())
            nodo_colonne.Visible = NewNodesVisible
            nodo_padre.Nodes.Add(nodo_colonne)
            ' The path joins the parent path and the node text with ";".
            FullPath = nodo_padre.FullPath + ";" + nodo_colonne.Text
        Else
            nodo_colonne = nodo_padre
            FullPath = nodo_padre.FullPath
        End If

        ' Clearing first means repeated calls rebuild the headers instead of appending a second
        ' set.
        nodo_colonne.NodesColumns.Clear()

        Dim cda As New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cdesc"
        cda.Text = DescriptionColumnTitle
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cdesc").Visible = True
        ' The indexes published to CompareLogic follow the order in which the columns are added:
        ' cdesc 0, cnotes 1, cvalue 2, cdata 3, cunit 4, cname 5, ccomparison 6.
        CalibrationCompare.CompareLogic._colDescription = 0

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cnotes"
        cda.Text = NotesColumnTitle
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cnotes").Visible = False
        CalibrationCompare.CompareLogic._colNotes = 1

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cvalue"
        cda.Text = ValueColumnTitle
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cvalue").Visible = True
        CalibrationCompare.CompareLogic._colName = 2

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cdata"
        cda.Text = "cdata"
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cdata").Visible = False
        CalibrationCompare.CompareLogic._colValue = 3

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cunit"
        cda.Text = UnitColumnTitle
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cunit").Visible = True
        CalibrationCompare.CompareLogic._colUnit = 4

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "cname"
        cda.Text = DisplayIdColumnTitle
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("cname").Visible = True
        CalibrationCompare.CompareLogic._colIdentifier = 5

        cda = New DevComponents.AdvTree.ColumnHeader()
        cda.Name = "ccomparison"
        cda.Text = "!"
        nodo_colonne.NodesColumns.Add(cda)
        nodo_colonne.NodesColumns.Item("ccomparison").Visible = False

        ' Sorting on the comparison column uses these comparers in place of the default text
        ' comparison.
        Dim sorter = New AscendingComparer()
        Dim sorter_reverse = New DescendingComparer()
        nodo_colonne.NodesColumns.Item("ccomparison").SortComparer = sorter
        nodo_colonne.NodesColumns.Item("ccomparison").SortComparerReverse = sorter_reverse

        CalibrationCompare.CompareLogic._colStatus = 6

        ' Display order differs from data order. The display identifier column shows first, while
        ' its cells stay at index 5.
        nodo_colonne.NodesColumns.Item("cname").DisplayIndex = 0
        nodo_colonne.NodesColumns.Item("cdesc").DisplayIndex = 1
        nodo_colonne.NodesColumns.Item("cnotes").DisplayIndex = 2
        nodo_colonne.NodesColumns.Item("cvalue").DisplayIndex = 3
        nodo_colonne.NodesColumns.Item("cunit").DisplayIndex = 4
        nodo_colonne.NodesColumns.Item("cdata").DisplayIndex = 5
        nodo_colonne.NodesColumns.Item("ccomparison").DisplayIndex = 6

        ' Sorting events on these columns go to the editor selected by indice_ecu.
        AddHandler nodo_colonne.NodesColumns.SortCells, AddressOf AppContext.AppState.CalibEditors(indice_ecu).treenodecellsorted

    End Sub


End Module
End Namespace
