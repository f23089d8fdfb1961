' Builds a two-level device tree in a TreeGridView from the devices data set, and converts device
' databases in older formats into XML. The grid routine loads the device list and expands it into
' parent and child rows. It then creates one node per expanded row, fills icon and text cells, and
' prunes nodes through two optional filters. Both filters read the shared Devices table through
' the hidden index column. The conversion side starts from a wanted XML path, looks beside it for
' a DDB, Mdb or EBK of the same base name, and hands any resulting DDB to the converter, which
' loads it into a data set, patches some tables and writes XML.
Imports CalneZa.DataSetUtilitiesModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.FileModule
Imports CalneZa.StringModule
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.EvneZa
Namespace Global.DorroLio

Partial Public Class EvmeLor : Implements IDisposable

#Region "LISTA DEVICE NELLA ECTExpandableDataGridView DEL FORM PRINCIPALE DEL FOCUS"

    ''' <summary>
    ''' Rebuilds the grid from scratch on every call: it clears nodes, rows and columns, recreates
    ''' five columns, then fills and filters nodes. RefusalConditionFields and
    ''' RefusalConditionFieldValues are read pairwise by the same index, so the values array must be
    ''' at least as long as the fields array. ShowUsedByDisplayColumn shows the usage column only
    ''' when it is exactly 1; any other number, such as 2, hides it.
    ''' </summary>
    Sub CaricaListDeviceInExpandableDataGridView(ownerform As System.Windows.Forms.Form,
                                        MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                                        ByVal AlterParameter As AlterDeviceEnum,
                                        ByVal MyTitle As String,
                                        listadevice As AdvancedDataGridView.TreeGridView,
                                        ByVal ShowUsedByDisplayColumn As Integer,
                                        ByVal Stringa_Nome As String,
                                        ByVal Stringa_UsatoDaDisplay As String,
                                        ByVal Stringa_Descrizione As String,
                                        ByVal RefusalConditionFields() As String,
                                        ByVal RefusalConditionFieldValues() As Object,
                                        ByVal OscilloscopeEnabled As Boolean,
                                        Optional ByVal RefusalIfSumIsZeroFields() As String = Nothing)
        'PRENDERE TUTTI I DEVICE E FARE NODI PER TUTTI.

        Dim descrizione As String = ""

        listadevice.BackgroundColor = Color.White
        listadevice.DefaultCellStyle.BackColor = Color.White
        listadevice.AlternatingRowsDefaultCellStyle.BackColor = Color.White
        listadevice.ColumnHeadersVisible = True
        listadevice.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

        ' Nodes, rows and columns are all cleared so leftovers from an earlier call cannot mix
        ' with the new columns, which every later step looks up by name.
        listadevice.Nodes.Clear()
        listadevice.Rows.Clear()
        listadevice.Columns.Clear()

        ''aggiungo le colonne "Name"
        Dim ValueColumn = New AdvancedDataGridView.TreeGridColumn()
        ValueColumn.Name = "ValueColumn"
        ValueColumn.HeaderText = Stringa_Nome
        listadevice.Columns.Add(ValueColumn)
        ' Sizing stays at None while nodes are filled; it switches to AllCells only at the end,
        ' after filtering, so the width fits the rows that survive.
        listadevice.Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

        ''colonna_verde
        Dim colonnaverdeColum As DataGridViewImageColumn = New DataGridViewImageColumn()
        colonnaverdeColum.Name = "ActiveColumn"
        colonnaverdeColum.HeaderText = Stringa_UsatoDaDisplay
        listadevice.Columns.Add(colonnaverdeColum)
        ' The column is always created, even when hidden, because the fill pass writes its cells
        ' by name for every node.
        listadevice.Columns("ActiveColumn").Visible = ShowUsedByDisplayColumn = 1
        If ShowUsedByDisplayColumn = 1 Then
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        Else
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        End If

        ''colonna chiave
        Dim lucchettoColum As DataGridViewImageColumn = New DataGridViewImageColumn()
        lucchettoColum.Name = "EncryptionColumn"
        lucchettoColum.HeaderText = "K"
        listadevice.Columns.Add(lucchettoColum)
        listadevice.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        listadevice.Columns("EncryptionColumn").Width = 25    'DEVO ESSERE + LARGO DI UN'ICONA 16X16. 25 è OK
        ' The key column is shown only when ThereAreEncryptedDevices returns True; that visibility
        ' later decides whether encryption icons are written at all.
        listadevice.Columns("EncryptionColumn").Visible = ThereAreEncryptedDevices()

        'aggiungo le colonne "Descrizione"
        listadevice.Columns.Add("DescriptionColumn", Stringa_Descrizione)

        ''aggiungo la colonna INDICE(in DEVICES DATASET) per agganciare il DB se serve ancora con le informazioni di dettaglio.
        listadevice.Columns.Add("DeviceIndexColumn", "")
        ' Holds OriginalDeviceIndex, which both filters use directly as a row position in the
        ' Devices table of DevicesDataSet, so it must stay in step with that table.
        listadevice.Columns("DeviceIndexColumn").Visible = False 'la rendo invisibile.

        ' LoadDeviceList fills DevicesDataSet, which the expansion and both filters read, so it
        ' must run before them.
        Call LoadDeviceList(ownerform, MyRemotableInterface, AlterParameter, MyTitle, False, True, OscilloscopeEnabled)

        Dim Lista_ExpandedDeviceDaCompila As DataTable = New DataTable
        ' This method treats a ChildrenCount of zero or more as a top-level row and a negative one
        ' as a child of the nearest top-level row above it.
        Lista_ExpandedDeviceDaCompila = ExpandWithMultiDevice(DevicesDataSet.Tables("Devices"))

        Dim tnodearray(Lista_ExpandedDeviceDaCompila.Rows.Count - 1) As AdvancedDataGridView.TreeGridNode
        Dim i As Integer = 0


        Dim ChildIndex As Integer = 0
        ' One node is created per expanded row and kept by row position, so the next pass can
        ' attach child nodes by the same index.
        For i = 0 To Lista_ExpandedDeviceDaCompila.Rows.Count - 1
            ChildIndex = CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("ChildrenCount"))

            tnodearray(i) = New AdvancedDataGridView.TreeGridNode
        Next
        Dim Lista_HighDeviceNode() As AdvancedDataGridView.TreeGridNode : ReDim Lista_HighDeviceNode(-1)
        Dim IndiceListaHighDeviceNode As Integer = -1
        ' Sized for the worst case of every row being top-level, then trimmed by ReDim Preserve to
        ' the number found. Example: ChildrenCount values 2, -1, -1, 0 give two top-level nodes,
        ' so the upper bound ends at 1.
        ReDim Lista_HighDeviceNode(Lista_ExpandedDeviceDaCompila.Rows.Count - 1)
        For i = 0 To Lista_ExpandedDeviceDaCompila.Rows.Count - 1
            If CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("ChildrenCount")) >= 0 Then
                IndiceListaHighDeviceNode = IndiceListaHighDeviceNode + 1
                Lista_HighDeviceNode(IndiceListaHighDeviceNode) = New AdvancedDataGridView.TreeGridNode()
            End If
        Next
        ReDim Preserve Lista_HighDeviceNode(IndiceListaHighDeviceNode)

        IndiceListaHighDeviceNode = -1
        ' Children attach to the most recent top-level node, so the expanded table must begin with
        ' a top-level row; a child before any would use index -1. Unsupported children are never
        ' attached and therefore never shown.
        For i = 0 To Lista_ExpandedDeviceDaCompila.Rows.Count - 1
            ChildIndex = CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("ChildrenCount"))
            If ChildIndex >= 0 Then
                IndiceListaHighDeviceNode = IndiceListaHighDeviceNode + 1
            Else
                If Not (CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("Unsupported"))) Then
                    Lista_HighDeviceNode(IndiceListaHighDeviceNode).Nodes.Add(tnodearray(i))
                End If
            End If
        Next

        ' Top-level nodes are added only after their children are attached, in row order, so a
        ' node's grid position matches the counter used in the fill pass.
        listadevice.Nodes.Clear()
        For i = 0 To UBound(Lista_HighDeviceNode)
            listadevice.Nodes.Add(Lista_HighDeviceNode(i))
        Next

        ' The fill pass walks rows in the same order as the attach pass and skips unsupported rows
        ' the same way, so the n-th supported child of a top-level node is that node's Nodes(n).
        IndiceListaHighDeviceNode = -1
        Dim LowDeviceNodeListIndex As Integer = -1
        Dim currentnode As AdvancedDataGridView.TreeGridNode = Nothing
        For i = 0 To Lista_ExpandedDeviceDaCompila.Rows.Count - 1
            ChildIndex = CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("ChildrenCount"))
            If ChildIndex >= 0 Then
                LowDeviceNodeListIndex = -1
                IndiceListaHighDeviceNode = IndiceListaHighDeviceNode + 1
                If IndiceListaHighDeviceNode < listadevice.Nodes.Count Then
                    currentnode = listadevice.Nodes(IndiceListaHighDeviceNode)
                End If
            Else
                If Not (CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("Unsupported"))) Then
                    LowDeviceNodeListIndex = LowDeviceNodeListIndex + 1
                    currentnode = listadevice.Nodes(IndiceListaHighDeviceNode).Nodes(LowDeviceNodeListIndex)
                End If


            End If

            ' Full content goes to standalone devices (ChildrenCount 0) and to supported children.
            ' Parents with variants (ChildrenCount above 0) get only placeholders in the ElseIf
            ' branch, and unsupported children get nothing because they have no node.
            If (ChildIndex = 0) Or ((ChildIndex < 0) And Not (CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("Unsupported")))) Then
                If ChildIndex = 0 Then
                    currentnode.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), "DeviceName")
                Else
                    currentnode.Cells(listadevice.Columns("ValueColumn").Index).Style.BackColor = Color.White
                    ' For multi-device children, the device name and the ElfEstNameIndevices value
                    ' are joined by a dot: DeviceName A and value B give A.B. Other children show
                    ' only the second value.
                    If CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("MultiDevice")) Then
                        currentnode.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), "DeviceName") & "." & StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), ElfEstNameIndevices)
                    Else
                        currentnode.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), ElfEstNameIndevices)


                    End If

                End If

                descrizione = ""
                'LEGGO LA DESCRIZIONE
                descrizione = StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), "Description")
                currentnode.Cells(listadevice.Columns("DescriptionColumn").Index).Value = descrizione

                ' Main selects the usage icon: one image for the main device, another for every
                ' other device.
                If CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("Main")) Then
                    currentnode.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.DataContainer_MoveNextHS
                Else
                    currentnode.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.Sleep16t
                End If

                ' The CP flag chooses between the two images for encrypted devices; unencrypted
                ' ones get the empty image so the cell is not left blank.
                If listadevice.Columns("EncryptionColumn").Visible Then
                    If CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("Encrypted")) Then
                        If CBool(Lista_ExpandedDeviceDaCompila.Rows(i)("CP")) Then
                            currentnode.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.chiave
                        Else
                            currentnode.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.lock
                        End If
                    Else
                        currentnode.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.emptyimage
                    End If
                End If


                currentnode.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value = CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("OriginalDeviceIndex"))

            ElseIf ChildIndex > 0 Then
                ''OVVERO SE IL CHILDRENCOUNT>0 DEVO METTERE IL PLACEHOLDER
                currentnode.Cells(listadevice.Columns("ActiveColumn").Index).Value = My.Resources.emptyimage
                currentnode.Cells(listadevice.Columns("ValueColumn").Index).Value = StringaNonNull(Lista_ExpandedDeviceDaCompila.Rows(i), "DeviceName")
                ' Parent rows also store their OriginalDeviceIndex, because the cleanup passes
                ' read ChildrenCount for every top-level node through it.
                currentnode.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value = CInt(Lista_ExpandedDeviceDaCompila.Rows(i)("OriginalDeviceIndex"))
                currentnode.Cells(listadevice.Columns("EncryptionColumn").Index).Value = My.Resources.emptyimage
            End If
        Next

        '''''''''TOLGO A MANO TUTTI I DEVICE CHE NON DEVONO ESSERE INCLUSI PER VIA DI UNA CONDIZIONE DI UNA DELLE COLONNE FIELD.
        For i = 0 To RefusalConditionFields.Length - 1
            ' Conditions are applied one after another, so a device is dropped when any one of
            ' them matches. An empty name, or a name absent from the expanded table, skips that
            ' condition. The value itself is read from the Devices table, not from the expanded
            ' one.
            If RefusalConditionFields(i) <> "" Then
                'HO TROVATO UNA CONDIZIONE DELLA QUALE SAPPIAMO AVERE COME RIFERIMENTO UNA COLONNA DEL DB DEVICES DATATABLE
                If Lista_ExpandedDeviceDaCompila.Columns.Contains(RefusalConditionFields(i)) Then

                    'LA COLONNA ESISTE
                    Dim ripeti As Boolean
                    ' Removing a node invalidates the For Each enumerator. Each removal therefore
                    ' jumps to the label, and the Do loop rescans the same parent until a full
                    ' pass removes nothing.
                    For Each childHigh In listadevice.Nodes
                        Do
                            ripeti = False

                            For Each child In childHigh.Nodes
                                Dim indice As Integer = CInt(child.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value)


                                ' The comparison uses Object.Equals on the boxed values, so the
                                ' supplied value must have the same type as the stored one: an
                                ' Integer 1 does not equal a Byte 1 and would keep the child.
                                If Not ((DevicesDataSet.Tables("Devices").Rows(indice))(RefusalConditionFields(i)).Equals(RefusalConditionFieldValues(i))) Then
                                    'LA CONDIZIONE RISULTA VERIFICATA
                                Else
                                    childHigh.Nodes.Remove(child)
                                    ripeti = True 'non posso continuare a usare l'enumeratore, lo renderei invalido, devo uscire e rifare il giro.
                                    GoTo fine1
                                End If

                            Next
fine1:
                        Loop While ripeti
                    Next
                    'toglie anche i device senza varianti e i device con tutte le varianti eliminate dal punto sopra
                    Do
                        ripeti = False

                        ' Second pass over top-level nodes. A parent with variants is removed once
                        ' all its children are gone; a standalone device is removed when its own
                        ' field equals the refusal value. Parents are never tested against the
                        ' value themselves. Each removal restarts the scan for the same enumerator
                        ' reason.
                        For Each childHigh In listadevice.Nodes
                            Dim indice As Integer = CInt(childHigh.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value)
                            If CInt(DevicesDataSet.Tables("Devices").Rows(indice)("ChildrenCount")) > 0 Then
                                'ho già eliminato gli unsupported, quindi se ha variant ne ha almeno uno.
                                If childHigh.Nodes.Count Then
                                Else
                                    ' Reached only when Nodes.Count is 0, because any nonzero
                                    ' count converts to True in the If above.
                                    listadevice.Nodes.Remove(childHigh)
                                    ripeti = True
                                    GoTo fine4
                                End If
                            ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(indice)("ChildrenCount")) = 0 Then
                                'i device senza varianti sopravvivono se non hanno condizione&valore della RefusalConditionFields, altrimenti vengono rimossi
                                If DevicesDataSet.Tables("Devices").Rows(indice)(RefusalConditionFields(i)).Equals(RefusalConditionFieldValues(i)) Then
                                    listadevice.Nodes.Remove(childHigh)
                                    ripeti = True
                                    GoTo fine4

                                End If
                            End If
                        Next

fine4:

                    Loop While ripeti

                End If
            End If
        Next

        'TOLGO A MANO I DEVICE SE E SOLO SE RefusalIfSumIsZeroFields<>Nothing per via dei campi specificati da eliminare SE tutti sono presenti e la loro somma è zero
        If Not (RefusalIfSumIsZeroFields Is Nothing) Then
            ' This filter runs only when every listed field exists in the expanded table; one
            ' missing name cancels the whole filter rather than skipping that field.
            Dim VerificheAndate As Integer
            'se almeno una colonna manca, non eseguo i tagli
            Dim EsguireIlTaglio As Boolean = True
            For VerificheAndate = 0 To RefusalIfSumIsZeroFields.Length - 1
                If Not (Lista_ExpandedDeviceDaCompila.Columns.Contains(RefusalIfSumIsZeroFields(VerificheAndate))) Then
                    EsguireIlTaglio = False
                    Exit For
                End If
            Next

            If EsguireIlTaglio Then
                Dim ripeti As Boolean
                'NB questo blocco gestisce prima i device figlio poi i device senza figli
                For Each childHigh In listadevice.Nodes
                    Do
                        ripeti = False

                        For Each child In childHigh.Nodes
                            Dim indice As Integer = CInt(child.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value)
                            Dim SommaDeiCampicalcolati As Integer = 0
                            For VerificheAndate = 0 To RefusalIfSumIsZeroFields.Length - 1
                                ' Each field is converted with CInt and summed. Values 0 and 0, or
                                ' 3 and -3, both give 0 and remove the child, while 0 and 1 keep
                                ' it. A DBNull field makes CInt throw.
                                SommaDeiCampicalcolati = SommaDeiCampicalcolati + CInt((DevicesDataSet.Tables("Devices").Rows(indice))(RefusalIfSumIsZeroFields(VerificheAndate)))
                            Next
                            If SommaDeiCampicalcolati = 0 Then 'non devi includere quelli che hanno tutti i campi specificati a zero
                                childHigh.Nodes.Remove(child)
                                ripeti = True 'non posso continuare a usare l'enumeratore, lo renderei invalido, devo uscire e rifare il giro.
                                GoTo fineFI1

                            End If

                        Next
fineFI1:
                    Loop While ripeti
                Next
                'toglie anche i device senza varianti e i device con tutte le varianti eliminate dal punto sopra
                Do
                    ripeti = False

                    ' Same cleanup shape as after the refusal conditions: parents left without
                    ' children go, and standalone devices go when their own listed fields sum to
                    ' 0.
                    For Each childHigh In listadevice.Nodes
                        Dim indice As Integer = CInt(childHigh.Cells(listadevice.Columns("DeviceIndexColumn").Index).Value)
                        If CInt(DevicesDataSet.Tables("Devices").Rows(indice)("ChildrenCount")) > 0 Then
                            'ho già eliminato gli unsupported, quindi se ha variant ne ha almeno uno.
                            If childHigh.Nodes.Count Then
                            Else
                                listadevice.Nodes.Remove(childHigh)
                                ripeti = True
                                GoTo fine5
                            End If
                        ElseIf CInt(DevicesDataSet.Tables("Devices").Rows(indice)("ChildrenCount")) = 0 Then

                            Dim SommaDeiCampicalcolati As Integer = 0
                            For VerificheAndate = 0 To RefusalIfSumIsZeroFields.Length - 1
                                SommaDeiCampicalcolati = SommaDeiCampicalcolati + CInt((DevicesDataSet.Tables("Devices").Rows(indice))(RefusalIfSumIsZeroFields(VerificheAndate)))
                            Next
                            If SommaDeiCampicalcolati = 0 Then 'non devi includere quelli che hanno tutti i campi specificati a zero
                                listadevice.Nodes.Remove(childHigh)
                                ripeti = True
                                GoTo fine5
                            End If
                        End If
                    Next

fine5:

                Loop While ripeti

            End If
        End If

        'Auto size solo delle colonne che devono esserlo.
        listadevice.Columns("ValueColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells

        ' Only the usage column's sizing depends on the flag; the encryption column keeps its
        ' fixed width.
        If ShowUsedByDisplayColumn = 1 Then
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
        Else
            listadevice.Columns("ActiveColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        End If
        listadevice.Columns("EncryptionColumn").AutoSizeMode = DataGridViewAutoSizeColumnMode.None

    End Sub
#End Region
#Region "DATABASE AND XML MANAGEMENT"

    ''' <summary>
    ''' Maps an OriginalDeviceIndex, meaning a row position in the Devices table, to that row's ID
    ''' value; an index outside the table's rows throws.
    ''' </summary>
    Function GetIdUnicoDaRiga(ByVal IndiceOriginaleDevice As Integer) As Integer
        Return CInt(DevicesDataSet.Tables("Devices").Rows(IndiceOriginaleDevice)("ID"))
    End Function

    ''' <summary>
    ''' Looks beside the wanted XML file for a source with the same base name, trying DDB first,
    ''' then Mdb, then EBK, and converts whatever DDB exists at the end. Returns early when the name
    ''' is blank or only spaces, when the folder has no files, or when listing it fails.
    ''' </summary>
    Sub TentaConversioneDeviceDaDDBAXML_SeXMLNonEsiste(ByVal ownerform As System.Windows.Forms.Form, ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal filoneXML As String)
        'Se l'XML non esiste, tenta di recuperarlo da un DDB, da un MDB o da un EBK con lo stesso nome.
        Dim percorsoDirectoryMdb As String = ""
        Dim NomeSenzaExtDdb As String = ""
        Dim estensione_lunga As String = ""
        If Trim(filoneXML) = "" Then
            SuperDebugPrint("Recupero IMPOSSIBILE nome file nullo")
            Exit Sub

        End If
        ' Only the folder and the bare name filled in here are used below; the extension is
        ' ignored, so any XML extension leads to the same sources.
        dividi_nome_file(filoneXML, percorsoDirectoryMdb, NomeSenzaExtDdb, estensione_lunga)
        Try
            ' Any exception while listing the folder, such as a missing directory, ends the
            ' attempt without a message.
            If IO.Directory.GetFiles(percorsoDirectoryMdb).Length = 0 Then
                SuperDebugPrint("Recupero IMPOSSIBILE non ci sono file in formati precedenti")
                Exit Sub
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        ' Every branch aims at this one DDB path (folder, base name, .DDB), which the final check
        ' converts if it exists by then.
        Dim NomeCompletoFilTemp As String = percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & ".DDB"
        If System.IO.File.Exists(NomeCompletoFilTemp) Then
            ' A zero-byte DDB is logged and left unconverted; this check applies only when the DDB
            ' already existed at the start.
            If Not (FileLen(NomeCompletoFilTemp) > 0) Then
                InstantErrorLog("DDB is 0 bytes length. Can't be converted to XML:" & NomeCompletoFilTemp, True)
                Exit Sub
            End If

            ' An existing DDB is converted and the method returns, so Mdb and EBK files are
            ' ignored whenever a DDB is present.
            ConvertDDBToXML(ownerform, MyRemotableInterface, NomeCompletoFilTemp, filoneXML)
            Exit Sub
        Else
            If System.IO.File.Exists(percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & ".Mdb") Then

                ' The Mdb path is passed to efidtbconv under the application's Tools folder; if
                ' that run leaves a DDB with the same base name, the final check converts it.
                ' Without the tool only a debug line is written.
                If IO.File.Exists(_applicationFolder & "\Tools\efidtbconv\efidtbconv.exe") Then
                    ExecProcess(_applicationFolder & "\Tools\efidtbconv\efidtbconv.exe", percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & ".Mdb", True)
                    SuperDebugPrint("Recupero da MDB: " & NomeSenzaExtDdb)
                Else
                    SuperDebugPrint("Recupero da MDB IMPOSSIBILE a causa mancanza efidtbconv.exe: " & NomeSenzaExtDdb)
                End If

            Else
                'CONVERTIRE DAL FILE VECCHIO ESISTENTE EBK IL FILE DDB CORRENTE.
                Dim FormatoDaConvertire() As String = {"EBK"}
                ' Extensions are tried in order, and the first one found is renamed in place to
                ' the DDB name, so that source file no longer exists afterwards. Setting the index
                ' to the length ends the loop after the increment.
                Dim itemToTest As Integer = 0
                While itemToTest <= FormatoDaConvertire.Length - 1
                    If IO.File.Exists(percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & "." & FormatoDaConvertire(itemToTest)) Then
                        My.Computer.FileSystem.RenameFile(percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & "." & FormatoDaConvertire(itemToTest), System.IO.Path.GetFileName(NomeCompletoFilTemp))
                        SuperDebugPrint("Recupero da " & FormatoDaConvertire(itemToTest) & ": " & NomeSenzaExtDdb)

                        itemToTest = FormatoDaConvertire.Length
                    End If
                    itemToTest = itemToTest + 1
                End While

            End If
        End If
        ' Runs after the Mdb or EBK branch; if neither produced a DDB, nothing is converted and
        ' nothing is reported.
        If System.IO.File.Exists(NomeCompletoFilTemp) Then
            ConvertDDBToXML(ownerform, MyRemotableInterface, NomeCompletoFilTemp, filoneXML)
        End If
    End Sub


    ''' <summary>
    ''' Opens the DDB, loads every table into a new data set, adds or adjusts some tables and
    ''' columns, and writes the set as XML. Without CAN_Id, TabCan and Channels it only shows a
    ''' message, yet returns True on both paths. Exceptions pass through the Finally to the caller.
    ''' An empty NomeCompletoXML puts the XML beside the DDB with the same base name.
    ''' </summary>
    Function ConvertDDBToXML(ownerform As System.Windows.Forms.Form, ByVal MyRemotableInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
 ByVal NomeCompletoDDB As String, Optional ByVal NomeCompletoXML As String = "") As Boolean

        'APERTURA DDB
        'SE ALCUNE DELLE PRINCIPALI TABELLE NON ESISTONO NEL DATASET: FALLIMENTO
        'RISCRIVO IL DATASET IN XML
        Dim FlashEepromOk As Boolean
        Dim EFIDbOpenFlag As Boolean
        Dim MyEFi2 As New EFITBaseNET
        Dim percorsoDirectoryMdb As String = ""
        Dim NomeSenzaExtDdb As String = ""
        Dim estensione_lunga As String = ""
        dividi_nome_file(NomeCompletoDDB, percorsoDirectoryMdb, NomeSenzaExtDdb, estensione_lunga)
        ' EFIDbOpen opens the file into MyEFi2, which the loader reads from next.
        EFIDbOpen(MyEFi2, NomeCompletoDDB, EFIDbOpenFlag, "", False, False)


        Dim MyDataSet As DataSet = New DataSet
        Try
        MyDataSet.DataSetName = NomeSenzaExtDdb
        ' An empty ignore list makes the loader copy every table into MyDataSet.
        Dim ElencoTabelleDaIgnorare() As String = {}
        EFIDbModule.CaricaDatabaseTestoInDataSet(MyEFi2, ElencoTabelleDaIgnorare, MyDataSet)

        ' AcceptChanges marks the loaded rows as unchanged, so only the edits below are pending
        ' changes.
        MyDataSet.AcceptChanges()

        Dim MemoryMapCorretta As Boolean
        Dim ToEcu_CAN_Id As Byte
        Dim FromEcu_Fault_Id As Byte

        If MyDataSet.Tables.Contains("CAN_Id") And MyDataSet.Tables.Contains("TabCan") And MyDataSet.Tables.Contains("Channels") Then


            'Aggiunge TestIdDevice nelle tabelle di map device specific se assente ed esiste in TabCan
            If MyDataSet.Tables("TabCan").Columns.Contains("TestIdDevice") Then
                ' The flag comes from TabCan row 0 only, so TabCan needs at least one row. That
                ' single value is copied into the other tables below.
                Dim cb0_TestIdDevice As Boolean = CBool(MyDataSet.Tables("TabCan").Rows(0)("TestIdDevice"))
                If MyDataSet.Tables.Contains("TabCanFW") Then
                    If Not MyDataSet.Tables("TabCanFW").Columns.Contains("TestIdDevice") Then
                        'TABELLA NON HA CAMPO TestIdDevice lo aggiungo
                        MyDataSet.Tables("TabCanFW").Columns.Add(EFIDbModule.AggiungiCampoXML("TestIdDevice", 1, Nothing))
                        ' Every TabCanFW row receives the flag, but only when the column had to be
                        ' added; an existing column keeps its values.
                        Dim TabCanFWRow As DataRow
                        For Each TabCanFWRow In MyDataSet.Tables("TabCanFW").Rows
                            TabCanFWRow.Item("TestIdDevice") = cb0_TestIdDevice
                        Next
                    End If
                End If
                Dim righe() As DataRow
                If MyDataSet.Tables.Contains("TabCanMap") Then
                    If Not MyDataSet.Tables("TabCanMap").Columns.Contains("TestIdDevice") Then
                        'TABELLA NON HA CAMPO TestIdDevice lo aggiungo
                        MyDataSet.Tables("TabCanMap").Columns.Add(EFIDbModule.AggiungiCampoXML("TestIdDevice", 1, Nothing))
                        'IL TEST ID DEL DEVICE SI IMPOSTA SOLO PER I MAP CON MapInsideFW=2
                        If MyDataSet.Tables("TabCanMap").Columns.Contains("MapInsideFW") Then

                            ' In TabCanMap only rows with MapInsideFW equal to 2 get the flag, and
                            ' other rows keep the new column's default. If MapInsideFW is missing,
                            ' no row is set.
                            righe = MyDataSet.Tables("TabCanMap").Select("MapInsideFW=2")
                            For i As Integer = 0 To righe.Length - 1
                                righe(i).Item("TestIdDevice") = cb0_TestIdDevice
                            Next
                        End If

                    End If
                End If
                If MyDataSet.Tables.Contains("MemoryMap") Then
                    ' Unlike the two tables above, MemoryMap must already have TestIdDevice, and
                    ' matching rows are overwritten. Str puts a leading space before positive
                    ' numbers, so the filter reads ToDeviceVia= 1, which the Select syntax
                    ' accepts.
                    If MyDataSet.Tables("MemoryMap").Columns.Contains("TestIdDevice") And MyDataSet.Tables("MemoryMap").Columns.Contains("ToDeviceVia") Then
                        righe = MyDataSet.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(1)))
                        For i As Integer = 0 To righe.Length - 1
                            righe(i).Item("TestIdDevice") = cb0_TestIdDevice
                        Next
                    End If
                End If

            End If
            If NomeCompletoXML = "" Then
                NomeCompletoXML = percorsoDirectoryMdb & "\" & NomeSenzaExtDdb & ".XML"
            End If

            'Se EURO1 allora aggiunge la tabella Microchip
            If CInt(MyDataSet.Tables("TabCan").Rows(0)("CanAdr")) = 127 Then
                ' The Microchip question is asked only when TabCan row 0 has CanAdr 127. Matching
                ' is case-insensitive through ToUpper, and the E1 test matches any description
                ' containing those two characters, so the user confirms with a Yes/No box.
                Dim ElencoNomiDevice As String = CStr(MyDataSet.Tables("TabCan").Rows(0)("Descrizione"))

                If (GetFileWithoutExt(NomeCompletoDDB).ToUpper.Contains("EURO1") Or ElencoNomiDevice.ToUpper.Contains("EURO1") Or ElencoNomiDevice.ToUpper.Contains("EURO-1") Or ElencoNomiDevice.ToUpper.Contains("E1")) Then
                    Dim risposta As MsgBoxResult
                    risposta = MsgBox("Does the device" & vbNewLine & GetFileWithoutExt(NomeCompletoDDB) & vbNewLine & "belong to the EURO1 family?", MsgBoxStyle.YesNo, "?")
                    If risposta = MsgBoxResult.Yes Then

                        MyDataSet.Tables.Add("Microchip")
                        Dim myMicrochip_row As DataTable = MyDataSet.Tables("Microchip")
                        myMicrochip_row.Columns.Add("MC_LSBMSB", Type.GetType("System.Boolean"))
                        myMicrochip_row.Columns.Add("MC_ForceTSAddressToMSBLSB", Type.GetType("System.Boolean"))
                        ' The table gets exactly one row with both flags True; the 1 passed to
                        ' Rows.Add fills only the first column and is then overwritten.
                        myMicrochip_row.Rows.Add(New Object() {1})
                        myMicrochip_row.Rows(0).Item("MC_LSBMSB") = True
                        myMicrochip_row.Rows(0).Item("MC_ForceTSAddressToMSBLSB") = True
                    End If
                End If
            End If
            Dim KernelId As UInt64
            ' KernelID is dropped from PrgProgrammerHeader when the header has no rows, or under
            ' the CAN_Id test below; otherwise it stays. Removal errors are only printed to the
            ' debug output.
            If MyDataSet.Tables.Contains("PrgProgrammerHeader") Then
                If MyDataSet.Tables("PrgProgrammerHeader").Columns.Contains("KernelID") Then
                    If MyDataSet.Tables("PrgProgrammerHeader").Rows.Count > 0 Then

                        If MyDataSet.Tables.Contains("CAN_Id") Then
                            If MyDataSet.Tables("CAN_Id").Rows.Count > 0 Then
                                If MyDataSet.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                                    KernelId = ValEsa(CStr(MyDataSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id")))
                                    ' The bounds are exclusive: a ValEsa result of 81 to 89
                                    ' removes the column, while 80 or 90 keeps it. CAN_Id must
                                    ' have a row and the ToEcu_Kernel_CAN_Id column for the test
                                    ' to run at all.
                                    If KernelId > 80 And KernelId < 90 Then
                                        'SERVE ELIMINARE IL CAMPO KERNEL PER I MODELLI STM32F4XX e SUCCESSIVI
                                        Try
                                            MyDataSet.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                                        Catch ex As Exception
                                            SuperDebugPrint("catch: " & ex.Message)
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Else
                        'SE HO SOLO CAMPI SENZA RIGHE IL CAMPO è SUPERFLUO.
                        Try
                            MyDataSet.Tables("PrgProgrammerHeader").Columns.Remove("KernelID")
                        Catch ex As Exception
                            SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If
                End If
            End If
            ' Both checks run on the fully patched set just before writing, so they see the added
            ' TestIdDevice columns and any Microchip table.
            EFIDbModule.VerificaMemoryMap(MyDataSet, MemoryMapCorretta)

            VerificaFormaleCampiDelleTabelleDelDataset(MyDataSet)

            ' The XML is written only on this path, where all three required tables exist.
            Call WriteDatasetToXml(ownerform, MyRemotableInterface, MyDataSet, NomeCompletoXML, 0, False, FlashEepromOk, ToEcu_CAN_Id, FromEcu_Fault_Id, False, "", False, False)
        Else
            MsgBox("DDB is corrupted or incomplete." & vbNewLine & "Can't be converted to XML:" & NomeCompletoXML, MsgBoxStyle.Exclamation, "")
        End If
        Finally
            ' The data set and the database object are disposed on every path, including when
            ' loading, patching or writing throws.
            MyDataSet.Dispose()
            MyEFi2.Dispose()
        End Try
        Return True

    End Function


#End Region
End Class
End Namespace
