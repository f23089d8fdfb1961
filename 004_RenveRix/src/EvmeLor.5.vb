' Fills a two-level device tree grid from the Devices table of DevicesDataSet, clears selection
' from hidden grid rows, maps a grid row back to its device ID, and rebuilds a device XML file
' from a DDB, MDB or EBK file in the same folder. The loader rebuilds every column and calls
' LoadDeviceList to refresh the table. It then makes one top node for each row whose ChildrenCount
' is zero or more, hangs the following negative-count rows under it, and prunes nodes with
' equality filters and then zero-sum filters. Each filled node keeps its table row index in the
' hidden DeviceIndexColumn, which GetIdUnicoDaRiga and the filters read back, so the table must
' keep its row order between loading and those lookups.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Forms

Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports DevComponents.Tree


Imports System.IO
Imports System.Drawing.Printing

Imports RemotableInterfaceLib

Imports CalneZa.CommonModuleAC
Imports CalneZa.EFILoggersManagementModule


Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.FileModule
Imports CalneZa.StringModule


Imports CalneZa.ListControlAndDataGridViewModule


Imports CalneZa.EvneZa

Imports System.Data
Imports System.Net.Sockets
Imports System.Xml
Imports System.IO.StringReader

Imports System.Drawing.Drawing2D
Imports System.Drawing.Image
Imports CalneZa.ComponentInterfacesModule

Partial Public Class EvmeLor

    'NASCONDE I DEVICES INVISIBILI
    Public Sub EliminaNodiRigheInvisibili(ByVal ListaDevice As AdvancedDataGridView.TreeGridView)
        ' Deselects rows that are hidden but still selected: nodes without children in this first
        ' pass, nodes with children in the second. Each pass repeats until a full scan finds no
        ' such row. Visibility itself is never changed here.
        Dim ripeti As Boolean
        Do
            ripeti = False

            For Each riga As DataGridViewRow In ListaDevice.Rows
                If Not riga.Visible And riga.Selected Then
                    If Not ListaDevice.GetNodeForRow(riga.Index).HasChildren Then
                        ripeti = True
                        riga.Selected = False
                    End If
                End If
            Next
        Loop While ripeti

        'GESTISCE DEVICES ESPANSI ANCHE SE NASCOSTI
        Do
            ' Second pass, reached only once no hidden childless row is still selected: the same
            ' scan, this time for hidden selected rows whose node has children.
            ripeti = False

            For Each riga As DataGridViewRow In ListaDevice.Rows
                If Not riga.Visible And riga.Selected Then
                    If ListaDevice.GetNodeForRow(riga.Index).HasChildren Then
                        ripeti = True
                        riga.Selected = False
                    End If
                End If
            Next
        Loop While ripeti
    End Sub

    ''' <summary>
    ''' ShowUsedByDisplayColumn equal to 1 shows the icon column fed by the Main field.
    ''' RefusalConditionFields and RefusalConditionFieldValues are parallel arrays, so the values
    ''' array needs at least as many items as the fields array. RefusalIfSumIsZeroFields is applied
    ''' after them, and OnlyFathers builds top-level nodes only.
    ''' </summary>
    Public Sub CaricaListDeviceInExpandableDataGridView(ByVal ownerform As Form, ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal MyTitle As String, ByVal listadevice As AdvancedDataGridView.TreeGridView, ByVal ShowUsedByDisplayColumn As Integer, ByVal Stringa_Nome As String, ByVal Stringa_UsatoDaDisplay As String, ByVal Stringa_Descrizione As String, ByVal RefusalConditionFields() As String, ByVal RefusalConditionFieldValues() As Object, ByVal OscilloscopeEnabled As Boolean, Optional ByVal RefusalIfSumIsZeroFields() As String = Nothing, Optional ByVal OnlyFathers As Boolean = False)
        Dim Memo As String = ""
        Dim ChildrenCount As Integer
        Dim CurrentFather As AdvancedDataGridView.TreeGridNode
        Dim numeroelencodevice As Integer
        Dim Count As Integer


        ' Normal and alternating rows both get white, so alternate rows look the same.
        listadevice.BackgroundColor = Color.White
        listadevice.DefaultCellStyle.BackColor = Color.White
        listadevice.AlternatingRowsDefaultCellStyle.BackColor = Color.White

        listadevice.ColumnHeadersVisible = True
        listadevice.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill


        ' Nodes, rows and columns are all cleared so that every call rebuilds from scratch; the
        ' lookups by column name further down rely on exactly the five columns created next.
        listadevice.Nodes.Clear()
        listadevice.Rows.Clear()

        listadevice.Columns.Clear()

        'SERVE CREARE TUTTE LE COLONNE PRIMA DI OGNI VISUALIZZAZIONE
        Dim MyTreeColumn As New AdvancedDataGridView.TreeGridColumn
        ' The tree column holds the expand glyph and the device name; its auto-size stays off
        ' while cells are filled and switches to AllCells at the end.
        MyTreeColumn.Name = "ValueColumn"
        MyTreeColumn.HeaderText = Stringa_Nome
        listadevice.Columns.Add(MyTreeColumn)
        listadevice.Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

        Dim ColonnaActive As New DataGridViewImageColumn
        ColonnaActive.Name = "ActiveColumn"                         'nuova colonna dataGrid
        ColonnaActive.HeaderText = Stringa_UsatoDaDisplay
        listadevice.Columns.Add(ColonnaActive)
        ' Only the value 1 shows this column; any other value hides it, but its cells are still
        ' filled.
        listadevice.Columns("ActiveColumn").Visible = ShowUsedByDisplayColumn = 1


        If ShowUsedByDisplayColumn = 1 Then
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Else
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            'termina else
        End If

        Dim ColonnaEncryption As New DataGridViewImageColumn
        ColonnaEncryption.Name = "EncryptionColumn"                         'nuova colonna dataGrid
        ColonnaEncryption.HeaderText = "K"
        listadevice.Columns.Add(ColonnaEncryption)
        listadevice.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        ' Fixed 25-pixel icon column; its visibility, set from ThereAreEncryptedDevices, also
        ' decides below whether any encryption icon is written at all.
        listadevice.Columns("EncryptionColumn").Width = 25
        'MOSTRATA COLONNA ENCRITION SOLO SE CI SONO DEVICES ENCRITTATI
        listadevice.Columns("EncryptionColumn").Visible = ThereAreEncryptedDevices()

        listadevice.Columns.Add("DescriptionColumn", Stringa_Descrizione)

        ' Hidden column holding the Devices row index of each filled node; GetIdUnicoDaRiga and
        ' both filter stages read it to get back to the data row.
        listadevice.Columns.Add("DeviceIndexColumn", "")
        listadevice.Columns("DeviceIndexColumn").Visible = False

        ' Refreshes DevicesDataSet before the table is read; every loop below indexes Devices by
        ' the same row positions.
        Call LoadDeviceList(ownerform, MyRemotableInterface, MyTitle, False, True, OscilloscopeEnabled)


        ' One blank node per table row, so MyNodes(i) belongs to row i; only child rows use it.
        ' With an empty table the upper bound is -1 and the array is empty.
        Dim MyNodes(DevicesDataSet.Tables("Devices").Rows.Count - 1) As AdvancedDataGridView.TreeGridNode

        For Count = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            MyNodes(Count) = New AdvancedDataGridView.TreeGridNode
        Next

        Dim TopNodes() As AdvancedDataGridView.TreeGridNode = {}
        Dim indice As Integer = -1


        ' Sized for the worst case and trimmed below: rows with ChildrenCount of zero or more
        ' become top-level nodes, while a negative count marks a child row.
        ReDim TopNodes(DevicesDataSet.Tables("Devices").Rows.Count - 1)

        For Count = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            If CInt(DevicesDataSet.Tables("Devices").Rows(Count)("ChildrenCount")) >= 0 Then
                indice = indice + 1
                TopNodes(indice) = New AdvancedDataGridView.TreeGridNode
            End If
        Next

        ' Example: counts 2, -1, -1, 0 leave indice at 1 and a two-item array. With no top-level
        ' row indice stays -1, the array becomes empty and no node is added.
        ReDim Preserve TopNodes(indice)

        'inserisco gerarchia devices dentro listDevice
        If Not OnlyFathers Then
            ' A child row is attached to the nearest top-level row above it, so the table must
            ' list each parent before its children; a child row before any parent would index
            ' TopNodes(-1) and throw. Rows flagged Unsupported get no node.
            indice = -1

            For Count = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1

                If CInt(DevicesDataSet.Tables("Devices").Rows(Count)("ChildrenCount")) >= 0 Then
                    indice = indice + 1
                Else
                    'NASCONDE I DEVICES INVISIBILI SE CI SONO
                    If Not CBool(DevicesDataSet.Tables("Devices").Rows(Count)("Unsupported")) Then
                        TopNodes(indice).Nodes.Add(MyNodes(Count))
                    End If

                End If

            Next
        End If


        listadevice.Nodes.Clear()


        For numeroelencodevice = 0 To UBound(TopNodes)
            ' Top-level nodes follow table order, which the second walk below depends on.
            listadevice.Nodes.Add(TopNodes(numeroelencodevice))
        Next

        ' Second walk over the same rows in the same order, pairing each row with its node.
        ' indicemagiconodo counts top-level rows and ChildIndex counts the supported children of
        ' the current one, restarting at -1 for each new parent. Unsupported rows are skipped in
        ' both walks, so the counters stay aligned with the nodes actually added.
        Dim indicemagiconodo = -1, ChildIndex = -1
        CurrentFather = Nothing


        For Count = 0 To DevicesDataSet.Tables("Devices").Rows.Count - 1
            ChildrenCount = DevicesDataSet.Tables("Devices").Rows(Count)("ChildrenCount")

            If ChildrenCount >= 0 Then
                indicemagiconodo = indicemagiconodo + 1
                ChildIndex = -1

                ' Guard so a top-level row without a matching node keeps the previous
                ' CurrentFather instead of indexing past the node list.
                If indicemagiconodo < listadevice.Nodes.Count Then
                    CurrentFather = listadevice.Nodes(indicemagiconodo)
                End If
            Else
                If Not OnlyFathers Then
                    'NASCONDE I DEVICES INVISIBILI SE CI SONO
                    If Not CBool(DevicesDataSet.Tables("Devices").Rows(Count)("Unsupported")) Then
                        ChildIndex = ChildIndex + 1
                        CurrentFather = listadevice.Nodes(indicemagiconodo).Nodes(ChildIndex)
                    End If
                End If
            End If


            ' Full detail is written for standalone devices (count 0) and, when children are
            ' shown, for supported child rows; group parents (count > 0) take the else branch.
            ' Unsupported child rows, or child rows under OnlyFathers, match neither branch and
            ' write nothing.
            If ChildrenCount = 0 Or (ChildrenCount < 0 And Not OnlyFathers And Not CBool(DevicesDataSet.Tables("Devices").Rows(Count)("Unsupported"))) Then
                If ChildrenCount = 0 Then
                    ' Standalone devices show DeviceName, while children show the column named by
                    ' ElfEstNameIndevices.
                    CurrentFather.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(Count), "DeviceName")
                Else
                    CurrentFather.Cells(listadevice.Columns("ValueColumn").Index).Style.BackColor = Color.White
                    CurrentFather.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(Count), ElfEstNameIndevices)
                End If

                Memo = ""

                Memo = StringaNonNull(DevicesDataSet.Tables("Devices").Rows(Count), "Description")
                CurrentFather.Cells(listadevice.Columns("DescriptionColumn").Index).Value = Memo

                ' Main picks one of two icons, and the cell is filled even when the column is
                ' hidden.
                If DevicesDataSet.Tables("Devices").Rows(Count)("Main") Then
                    CurrentFather.Cells(listadevice.Columns("ActiveColumn").Index).Value =
                    My.Resources.DataContainer_MoveNextHS
                Else
                    CurrentFather.Cells(listadevice.Columns("ActiveColumn").Index).Value =
                    My.Resources.Sleep16t
                End If

                ' Encryption icons are set only when the column is visible: encrypted rows with CP
                ' get the key image, other encrypted rows the lock, and unencrypted rows an empty
                ' image.
                If Not listadevice.Columns("EncryptionColumn").Visible Then
                    'niente
                Else
                    If DevicesDataSet.Tables("Devices").Rows(Count)("Encrypted") Then
                        If DevicesDataSet.Tables("Devices").Rows(Count)("CP") Then
                            CurrentFather.Cells(listadevice.Columns("EncryptionColumn").Index).Value =
                            My.Resources.chiave
                        Else
                            CurrentFather.Cells(listadevice.Columns("EncryptionColumn").Index).Value =
                            My.Resources.lock
                        End If
                    Else
                        CurrentFather.Cells(listadevice.Columns("EncryptionColumn").Index).Value =
                        My.Resources.emptyimage
                    End If
                End If


                ' Count is the Devices row index, the link used later for filtering and ID lookup.
                CurrentFather.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value = Count

            Else


                ' Group parents get their name, row index and blank icons; no description is
                ' written for them.
                If ChildrenCount > 0 Then
                    CurrentFather.Cells(listadevice.Columns("ActiveColumn").Index).Value =
                        My.Resources.emptyimage

                    CurrentFather.Cells(listadevice.Columns("ValueColumn").Index).Value =
                        StringaNonNull(DevicesDataSet.Tables("Devices").Rows(Count), "DeviceName")
                    CurrentFather.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value = Count
                    CurrentFather.Cells(listadevice.Columns("EncryptionColumn").Index).Value =
                        My.Resources.emptyimage

                End If

            End If

        Next

        'è anche possibile che si voglia non visualizzare determinati devices
        For Count = 0 To RefusalConditionFields.Length - 1

            ' Each non-empty name that exists as a Devices column acts as a filter, and blank or
            ' unknown names are skipped. Matching uses Object.Equals on the cell value, so the
            ' given value must have the same type as the data: a boxed Integer 1 does not equal a
            ' Boolean True.
            If RefusalConditionFields(Count) <> "" Then
                If DevicesDataSet.Tables("Devices").Columns.Contains(RefusalConditionFields(Count)) Then
                    For Each RigaPadre As AdvancedDataGridView.TreeGridNode In listadevice.Nodes
                        Dim IndicePadre As Integer = RigaPadre.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                        Dim ripeti As Boolean


                        'SE PADRE NON RIFIUTATO ESAMINO FIGLI
                        Do
                            ripeti = False
                            ' Removing a node while enumerating Nodes breaks the enumeration, so
                            ' each removal exits the For Each and the Do restarts the scan until a
                            ' full pass removes nothing.
                            For Each RigaFiglio As AdvancedDataGridView.TreeGridNode In RigaPadre.Nodes
                                Dim IndiceFiglio As Integer = RigaFiglio.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                                If DevicesDataSet.Tables("Devices").Rows(IndiceFiglio).Item(RefusalConditionFields(Count)).Equals(RefusalConditionFieldValues(Count)) Then
                                    RigaPadre.Nodes.Remove(RigaFiglio)
                                    ripeti = True
                                    Exit For
                                End If
                            Next
                        Loop While ripeti
                    Next

                    Dim ripeti0 As Boolean

                    'FIGLI ANNULLATI VERIFICO SE PADRE E' DA ANNULLARE
                    Do
                        ' After children are pruned, a group parent left with no children is
                        ' dropped, and a standalone device is dropped if its own field matches.
                        ' Under OnlyFathers group parents never have children, so any active
                        ' filter here removes all of them.
                        ripeti0 = False
                        For Each RigaPadre As AdvancedDataGridView.TreeGridNode In listadevice.Nodes
                            Dim IndicePadre As Integer = RigaPadre.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value

                            If CInt(DevicesDataSet.Tables("Devices").Rows(IndicePadre)("ChildrenCount")) > 0 Then
                                'se è padre ma senza figli lo annullo
                                If RigaPadre.Nodes.Count = 0 Then

                                    listadevice.Nodes.Remove(RigaPadre)
                                    ripeti0 = True : Exit For
                                End If
                            Else
                                If CInt(DevicesDataSet.Tables("Devices").Rows(IndicePadre)("ChildrenCount")) = 0 AndAlso DevicesDataSet.Tables("Devices").Rows(IndicePadre).Item(RefusalConditionFields(Count)).Equals(RefusalConditionFieldValues(Count)) Then
                                    listadevice.Nodes.Remove(RigaPadre)
                                    ripeti0 = True : Exit For
                                End If
                            End If
                        Next
                    Loop While ripeti0
                End If
            End If
        Next


        'ELIMINA PADRI SE SOMMA COMPOSTA DI CAMPI E' ZERO
        If Not RefusalIfSumIsZeroFields Is Nothing Then
            Dim cont As Integer
            Dim allcolumnsexists As Boolean = True


            ' The zero-sum filter runs only if every listed column exists; one missing name
            ' disables it entirely, whereas the equality filters skip single unknown fields.
            For cont = 0 To RefusalIfSumIsZeroFields.Length - 1
                If Not DevicesDataSet.Tables("Devices").Columns.Contains(RefusalIfSumIsZeroFields(cont)) Then
                    allcolumnsexists = False
                    Exit For
                End If
            Next

            If allcolumnsexists Then
                For Each RigaPadre As AdvancedDataGridView.TreeGridNode In listadevice.Nodes
                    Dim IndicePadre As Integer = RigaPadre.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                    Dim ripeti As Boolean

                    'SE PADRE NON RIFIUTATO ESAMINO FIGLI
                    Do
                        ripeti = False
                        For Each RigaFiglio As AdvancedDataGridView.TreeGridNode In RigaPadre.Nodes
                            Dim IndiceFiglio As Integer = RigaFiglio.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value
                            Dim sumvalue As Integer = 0

                            ' Each field is converted with CInt and added, and a DBNull cell
                            ' throws. Example: values 3 and -3 sum to 0 and remove the node just
                            ' as 0 and 0 do; 0.4 and 0.4 also round to 0 each.
                            For cont = 0 To RefusalIfSumIsZeroFields.Length - 1
                                sumvalue = sumvalue + CInt(DevicesDataSet.Tables("Devices").Rows(IndiceFiglio).Item(RefusalIfSumIsZeroFields(cont)))
                            Next
                            If sumvalue = 0 Then
                                RigaPadre.Nodes.Remove(RigaFiglio)
                                ripeti = True
                                Exit For
                            End If


                        Next
                    Loop While ripeti
                Next


                Dim ripeti0 As Boolean

                'FIGLI ANNULLATI VERIFICO SE PADRE E' DA ANNULLARE
                Do
                    ' The same parent pruning as the equality filter, except that a standalone
                    ' device is dropped when its own fields sum to zero.
                    ripeti0 = False
                    For Each RigaPadre As AdvancedDataGridView.TreeGridNode In listadevice.Nodes
                        Dim IndicePadre As Integer = RigaPadre.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value

                        If CInt(DevicesDataSet.Tables("Devices").Rows(IndicePadre)("ChildrenCount")) > 0 Then
                            'se è padre ma senza figli lo annullo
                            If RigaPadre.Nodes.Count = 0 Then

                                listadevice.Nodes.Remove(RigaPadre)
                                ripeti0 = True : Exit For
                            End If
                        Else
                            If CInt(DevicesDataSet.Tables("Devices").Rows(IndicePadre)("ChildrenCount")) = 0 Then
                                Dim sumvalue As Integer = 0

                                For cont = 0 To RefusalIfSumIsZeroFields.Length - 1
                                    sumvalue = sumvalue + CInt(DevicesDataSet.Tables("Devices").Rows(IndicePadre).Item(RefusalIfSumIsZeroFields(cont)))
                                Next
                                If sumvalue = 0 Then

                                    listadevice.Nodes.Remove(RigaPadre)
                                    ripeti0 = True : Exit For
                                End If
                            End If
                        End If
                    Next
                Loop While ripeti0

            End If
        End If

        ' Auto-sizing is switched on only after all cells are filled: the tree column fits its
        ' contents and, when shown, the Main column fits its header.
        listadevice.Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells


        If ShowUsedByDisplayColumn = 1 Then
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        Else
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        End If
        listadevice.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

    End Sub 'CaricaListDeviceInExpandableDataGridView

    ''' <summary>
    ''' Reads the Devices row index stored in the hidden column and returns that row's ID. The row
    ''' must come from a grid filled by the loader above, with DevicesDataSet unchanged since then;
    ''' otherwise the index points at another device or past the end.
    ''' </summary>
    Public Function GetIdUnicoDaRiga(ByVal riga As DataGridViewRow) As Integer
        Dim DeviceIndex As Integer = riga.Cells("DeviceIndexColumn").Value

        Return DevicesDataSet.Tables("Devices").Rows(DeviceIndex)("ID")
    End Function

    ''' <summary>
    ''' Tries, in order, a DDB with the XML's base name, then an MDB through the external efidtbconv
    ''' tool, then an EBK renamed to the DDB name, and converts the DDB into filoneXML with
    ''' ConvertDDBToXML. For base name Plant the candidates are Plant.DDB, Plant.Mdb and Plant.EBK
    ''' in the same folder.
    ''' </summary>
    Public Sub TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(ByVal ownerform As Form, MyRemotableInterface As RemoteDeviceManagementInterface, ByVal filoneXML As String)

        Dim percorsodirellativo As String = ""
        Dim nome As String = "", estensione As String = ""


        ' A blank or whitespace-only name is logged and nothing else is attempted.
        If Trim(filoneXML) = "" Then
            SuperDebugPrint("Recupero IMPOSSIBILE nome file nullo")
            Exit Sub
        Else
            dividi_nome_file(filoneXML, percorsodirellativo, nome, estensione)
        End If

        ' An empty folder, or one GetFiles cannot read such as a missing path, ends the method
        ' without logging.
        Try
            If System.IO.Directory.GetFiles(percorsodirellativo).Length = 0 Then
                SuperDebugPrint("Recupero IMPOSSIBILE non ci sono file in formati precedenti")
                Exit Sub
            End If
        Catch ex As Exception
            Exit Sub
        End Try


        Dim DDBName As String


        DDBName = percorsodirellativo & "\" & nome & ".DDB"

        ' An existing DDB takes precedence: it is converted if it is non-empty, a zero-length one
        ' is logged as an error, and in both cases no other source is tried.
        If File.Exists(DDBName) Then
            If FileLen(DDBName) > 0 Then
                Call ConvertDDBToXML(ownerform, MyRemotableInterface, DDBName, filoneXML)
            Else
                Call InstantErrorLog("DDB is 0 bytes length. Can't be converted to XML:" & DDBName, True)
            End If

            Exit Sub
        End If

        If File.Exists(percorsodirellativo & "\" & nome & ".Mdb") Then
            ' The MDB route needs the converter under ProjectPath\Tools\efidtbconv; without it the
            ' case is only logged.
            If File.Exists(ProjectPath & "\Tools\efidtbconv\efidtbconv.exe") Then
                Call ExecProcess(ProjectPath & "\Tools\efidtbconv\efidtbconv.exe", percorsodirellativo & "\" & nome & ".Mdb", True)
                SuperDebugPrint("Recupero da MDB: " & nome)
            Else
                SuperDebugPrint("Recupero da MDB IMPOSSIBILE a causa mancanza efidtbconv.exe: " & nome)
            End If
        Else
            Dim item As String
            Const var_dot = "."

            item = "EBK"
            'importa file EBK sostituendolo al DDB circostante
            If File.Exists(percorsodirellativo & "\" & nome & var_dot & item) Then
                ' The EBK is renamed in place to the DDB file name, so no EBK copy remains. No DDB
                ' can already exist here because that case returned above, so the rename cannot
                ' collide with it.
                My.Computer.FileSystem.RenameFile(percorsodirellativo & "\" & nome & var_dot & item, Path.GetFileName(DDBName))
                SuperDebugPrint("Recupero da " & item & ": " & nome)
            Else
                SuperDebugPrint("Recupero IMPOSSIBILE: " & nome)
            End If

        End If

        ' Converts whatever DDB exists after the MDB or EBK step; if neither step produced one,
        ' nothing happens.
        If File.Exists(DDBName) Then Call ConvertDDBToXML(ownerform, MyRemotableInterface, DDBName, filoneXML)

    End Sub 'TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste

End Class 'EvmeLor
