' Helpers for a calibration editor tab, where every IdTabMdi indexes the per-tab state in
' CalibrationGlobals.Calibrations and CalibrationGlobals.CalibrationMenus. One group of methods
' puts back a calibration object's displayed values and loads device and MemoryMap data from a
' DataSet into BasicCalibrationInfo. Another group walks the AdvTree node hierarchy, reading each
' node's GridRowKey from DataKey, to prune branches without ram3 nodes, find nodes and collect
' group nodes. The rest build tab titles, group box text and tooltips, and border styles from the
' same per-tab state.
Imports System.IO

Imports AppState
Imports CalibrationEditor2
Imports CalibrationFileWriter
Imports DescriptorReader.DescriptorLookup
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DorroLio
Imports DorroLio.ECTDevXMLClass
Imports CalneZa
Imports GallaNor.AppFlags
Imports Nevron.Chart

Namespace App.Calibration
    Partial Module CalibrationGridHelper

        ''' <summary>
        ''' Copies the stored MemoDatiPrimaDellaConferma grid back into Vettore_visualizzato for the
        ''' current object, then calls ApplyObjectChange so the restored values take effect. It does
        ''' nothing unless an object index is set and the stored copy is flagged valid.
        ''' </summary>
        Public Sub RestoreConfirmedValues(ByVal IdTabMdi As Integer)

            Dim mIndiceOggetto As Integer = CalibrationGlobals.Calibrations(IdTabMdi).indice_oggetto

            ' An object index of 0 skips the whole restore.
            If Not mIndiceOggetto = 0 Then

                If CalibrationGlobals.CalibrationMenus(IdTabMdi).MemoDatiPrimaDellaConfermaValidi Then

                    ' The grid selection is saved before any cell is overwritten, and
                    ' selchange_proibito is set before the cells change.
                    CalibrationFormHelper.SaveGridSelection(IdTabMdi)

                    Dim currentEdt As OggettoDescrittoreClass = CalibrationGlobals.Calibrations(IdTabMdi).OGGETTI_ARRAY(mIndiceOggetto)

                    CalibrationGlobals.Calibrations(IdTabMdi).MEMO_indice_oggetto_modificato = mIndiceOggetto

                    CalibrationGlobals.Calibrations(IdTabMdi).selchange_proibito = True

                    ' One-dimensional objects: X1 always starts at 1, so the X1 > 0 test below
                    ' always passes. For tipo 60, 61, 72 or 74, jj1 starts at 1. With Bp2Count 1
                    ' and Bp1Count 3, that copies (1,1) to (1,3); any other tipo also copies
                    ' (1,0).
                    If currentEdt.tipondim = 1 Then

                        Dim indy As Integer = 0

                        Select Case currentEdt.tipo

                            Case 60, 61, 72, 74
                                indy = 1

                            Case Else

                                indy = 0

                        End Select

                        For X1 As Integer = 1 To currentEdt.Bp2Count

                            Dim jj2 As Integer = indy

                            For jj1 As Integer = jj2 To currentEdt.Bp1Count

                                ' Only cell (0,0) is ever excluded, and only the default case of
                                ' the other branch can reach it.
                                If X1 > 0 Or jj1 > 0 Then
                                    CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(IdTabMdi,
                                                                                                        X1,
                                                                                                        jj1) = CalibrationGlobals.CalibrationMenus(IdTabMdi).MemoDatiPrimaDellaConferma(X1, jj1)
                                End If

                            Next jj1

                        Next X1

                    Else

                        ' Tipo 73 and 75 start both indices at 1; other types start at 0. With
                        ' Bp2Count 2 and Bp1Count 2, the default case copies 8 of the 9 cells from
                        ' (0,1) to (2,2), skipping (0,0). Tipo 73 copies only the 4 cells (1,1) to
                        ' (2,2).
                        Dim indx As Integer = 0
                        Dim indy As Integer = 0

                        Select Case currentEdt.tipo

                            Case 73, 75

                                indx = 1
                                indy = 1

                            Case Else

                                indx = 0
                                indy = 0

                        End Select

                        For X1 As Integer = indx To currentEdt.Bp2Count

                            Dim jj2 As Integer = indy

                            For jj1 As Integer = jj2 To currentEdt.Bp1Count

                                If X1 > 0 Or jj1 > 0 Then
                                    CalibrationEditor.ApplicationModule.VectorView.Vettore_visualizzato(IdTabMdi,
                                                                                                        X1,
                                                                                                        jj1) = CalibrationGlobals.CalibrationMenus(IdTabMdi).MemoDatiPrimaDellaConferma(X1, jj1)
                                End If

                            Next jj1

                        Next X1

                    End If

                    ' The changed object index is passed with True after all cells are written, so
                    ' the display and state are refreshed from the restored vector.
                    CalibrationFormHelper.ApplyObjectChange(IdTabMdi,
                                                            mIndiceOggetto,
                                                            True)

                End If

            End If

        End Sub


        ''' <summary>
        ''' Fills BasicCalibrationInfo for the tab's selected device: encryption and PP flags,
        ''' device name, the field from ContenutoCampoGetPassSt, ElfOriented, page size, byte delay,
        ''' download buffer, read-only flag, and per-row descriptions. All of these come from
        ''' MemoryMap rows of the requested calibration type.
        ''' </summary>
        Public Sub LoadDeviceCalibrationData(ByVal IdTabMdi As Integer,
                                             ByRef dbDataSet As DataSet)

            Dim CurrentDeviceIsEncrypted = False
            Dim CurrentDeviceIsPP = False

            ' Both flags start False and are handed to GetDeviceIsEncrypted together with the
            ' device path; the encryption flag then goes to the dataset preparation below.
            CalibrationGlobals.Calibrations(IdTabMdi).CalibECTDevicesXMLClassObj.GetDeviceIsEncrypted(CalibrationGlobals.Calibrations(IdTabMdi).Device_selezionato_fullPathDeviceName,
                                                                                                      CurrentDeviceIsEncrypted,
                                                                                                      CurrentDeviceIsPP)

            Dim Str_device As String = ""

            ' Str_device is passed in empty and read back afterwards as the device name used for
            ' DevIDVAR lookups.
            AddressRangeResolver.pri_prepara_dataset_dispositivo_selezionato(IdTabMdi,
                                                                             dbDataSet,
                                                                             CurrentDeviceIsEncrypted,
                                                                             Str_device,
                                                                             CalibrationGlobals.Calibrations(IdTabMdi).Device_selezionato_fullPathDeviceName)

            With CalibrationGlobals.Calibrations(IdTabMdi)

                .BasicCalibrationInfo.Devicename = Str_device

                .BasicCalibrationInfo.CurrentDeviceIsEncrypted = CurrentDeviceIsEncrypted
                .BasicCalibrationInfo.CurrentDeviceIsPP = CurrentDeviceIsPP

                Dim ContenutoCampoPerAperturaMappa As String = .ECTCommObj.ContenutoCampoGetPassSt(dbDataSet)

                .BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ContenutoCampoPerAperturaMappa

                .BasicCalibrationInfo.ElfOriented = .ECTCommObj.DevIDVAR(Str_device).ElfOriented

                Dim DeviceTable As DataTable = dbDataSet.Tables("MemoryMap")

                ' Rows are filtered by numeric CalibrationType and sorted by Counter. Str puts a
                ' leading space before non-negative numbers, such as " 3", which the filter
                ' expression accepts.
                Dim DeviceRows() As DataRow = dbDataSet.Tables("MemoryMap").Select("CalibrationType=" +
                                                                                   Str(.Requested_Calibration_Type),
                                                                                   "Counter ASC")

                ' Start as zero-length arrays rather than Nothing, so the Length checks below can
                ' run on them.
                Dim rowsDownload() As DataRow = New DataRow(-1) {}
                Dim rowsUpload() As DataRow = New DataRow(-1) {}
                Dim rowsEditable() As DataRow = New DataRow(-1) {}
                Dim rowsExportable() As DataRow = New DataRow(-1) {}
                .CalibECTDevicesXMLClassObj.RicavaInsiemi_download_upload_editable_exportable(DeviceRows,
                                                                                              .Requested_Calibration_Type,
                                                                                              rowsDownload,
                                                                                              rowsUpload,
                                                                                              rowsEditable,
                                                                                              rowsExportable)

                Dim Pausa As Boolean

                If rowsEditable.Length > 0 Then

                    ' Page size comes from the first editable row, and the Pausa value used in
                    ' that call is stored as PausaFlag.
                    .BasicCalibrationInfo.DD_PageSize = ZenbeDor.PageSizeFromOpenedDatabase(rowsEditable(0), "", Pausa)
                    .BasicCalibrationInfo.PausaFlag = Pausa

                End If

                ' Calibration1BasedIndex must fall within 1..Length. With 3 editable rows, index 2
                ' reads rowsEditable(1); index 0 or 4 skips this block and leaves the earlier
                ' values. Both sides of And are always evaluated, but neither can fail.
                If (rowsEditable.Length >= .BasicCalibrationInfo.Calibration1BasedIndex) And
               (.BasicCalibrationInfo.Calibration1BasedIndex > 0) Then
                    .BasicCalibrationInfo.DD_ByteUpdateDelay = CLng(ZenbeDor.ByteUpdateDelayFromOpenedDatabase(rowsEditable(.BasicCalibrationInfo.Calibration1BasedIndex - 1), ""))

                    .BasicCalibrationInfo.MaxDownloadBuffer = rowsEditable(.BasicCalibrationInfo.Calibration1BasedIndex - 1)("MaxDownloadBuffer")
                    ' The ReadOnly column is optional; when a table lacks it, the flag is False.
                    If rowsEditable(.BasicCalibrationInfo.Calibration1BasedIndex - 1).Table.Columns.Contains("ReadOnly") Then
                        .BasicCalibrationInfo.ReadOnlyFlag = rowsEditable(.BasicCalibrationInfo.Calibration1BasedIndex - 1)("ReadOnly")
                    Else
                        .BasicCalibrationInfo.ReadOnlyFlag = False
                    End If
                End If

                For index1Based As Integer = 1 To rowsEditable.Length

                    ' Grows the array when it is too short for index1Based. For example, Length 1
                    ' at index 1 becomes upper bound 2 (Length 3). Slot 0 is never written by this
                    ' loop.
                    If Not .CalibrationDescription1Based.Length > index1Based Then
                        ReDim Preserve .CalibrationDescription1Based(index1Based + 1)
                    End If

                    ' The column name joins "DescL" with the trimmed LanguageId, so language 2
                    ' reads "DescL2". If the table has no such column, every description is empty.
                    If dbDataSet.Tables("MemoryMap").Columns.Contains("DescL" + Trim(Str(CalibrationGlobals.LanguageId))) Then
                        .CalibrationDescription1Based(index1Based) = StringaNonNull(rowsEditable(index1Based - 1),
                                                                                    "DescL" + Trim(Str(CalibrationGlobals.LanguageId)))
                    Else
                        .CalibrationDescription1Based(index1Based) = ""
                    End If

                Next index1Based

                .BasicCalibrationInfo.Devicename = Str_device
                .BasicCalibrationInfo.CurrentDeviceIsEncrypted = CurrentDeviceIsEncrypted
                .BasicCalibrationInfo.ContenutoCampoPerAperturaMappa = ContenutoCampoPerAperturaMappa
                .BasicCalibrationInfo.ElfOriented = .ECTCommObj.DevIDVAR(Str_device).ElfOriented

            End With

        End Sub

        ''' <summary>
        ''' Returns the unit in brackets with a leading space, such as " [V]", or an empty string
        ''' when Unita is empty.
        ''' </summary>
        Public Function FormatUnitSuffix(ByVal AppoggioEdt As OggettoDescrittoreClass) As String

            If AppoggioEdt.Unita = "" Then

                FormatUnitSuffix = ""

            Else

                FormatUnitSuffix = " [" & AppoggioEdt.Unita & "]"

            End If

        End Function


        ''' <summary>
        ''' Sets ramoDaTenere True when a direct child is a ram3 node. Otherwise it recursively
        ''' removes each child whose subtree holds no ram3 node. A node stays only if children
        ''' remain after pruning. Every child's DataKey is cast to GridRowKey.
        ''' </summary>
        Public Sub RemoveEmptyNodes(ByVal IdTabMdi As Integer,
                                    ByVal NodoGruppo As Node,
                                    ByRef ramoDaTenere As Boolean)

            ramoDaTenere = False

            ' A single direct ram3 child keeps the whole branch, and its siblings are not pruned.
            For Each mNodoGruppo As Node In NodoGruppo.Nodes
                If CType(mNodoGruppo.DataKey, GridRowKey).Tipo_di_nodo = NodeKind.ram3 Then
                    ramoDaTenere = True
                End If
            Next

            If Not ramoDaTenere Then

                Dim NotVerificatoFound As Boolean = True

                ' Remove changes Nodes while it is being enumerated, so after each removal the For
                ' Each is abandoned and restarted. The loop ends after one full pass with no
                ' removal. Example: if child A has no children and child B has a ram3 child, A is
                ' removed, B is kept, and the parent stays.
                While (NotVerificatoFound)

                    NotVerificatoFound = False

                    For Each mnodoGruppo As Node In NodoGruppo.Nodes

                        RemoveEmptyNodes(IdTabMdi,
                                         mnodoGruppo,
                                         ramoDaTenere)

                        If Not ramoDaTenere Then
                            mnodoGruppo.Remove()
                            NotVerificatoFound = True
                            Exit For
                        End If

                    Next
                End While
                ' The recursive calls overwrite ramoDaTenere, so the final result is set here from
                ' the remaining child count.
                ramoDaTenere = NodoGruppo.Nodes.Count > 0
            End If

        End Sub

        ''' <summary>
        ''' Depth-first, pre-order search over the descendants of Nodo, not Nodo itself, for the
        ''' first node whose IND_GRUPPO equals DstreamidDB. It returns Nothing if no node matches.
        ''' Every DataKey is read as GridRowKey without a Nothing check.
        ''' </summary>
        Public Function FindNodeById(ByVal Nodo As Node,
                                     ByVal DstreamidDB As Integer) As Node

            For Each NodoSub As Node In Nodo.Nodes

                Dim NodoElemento As GridRowKey = NodoSub.DataKey

                If NodoElemento.IND_GRUPPO = DstreamidDB Then
                    Return NodoSub
                End If

                If NodoSub.Nodes.Count > 0 Then

                    Dim NodoStreamFound As Node = FindNodeById(NodoSub, DstreamidDB)

                    If Not NodoStreamFound Is Nothing Then
                        Return NodoStreamFound
                    End If

                End If

            Next

            Return Nothing

        End Function


        ''' <summary>
        ''' Finds the first descendant whose group entry GRUPPI_ARRAY(IND_GRUPPO).ID_Db matches
        ''' SectionString, ignoring case through ToUpper. Nodes with no DataKey, or with IND_GRUPPO
        ''' outside 1..99999, are neither compared nor searched below. A node with IND_GRUPPO 100005
        ''' therefore hides its whole subtree.
        ''' </summary>
        Public Function FindNodeByGroupId(ByVal IdTabMdi As Integer,
                                          ByVal Nodo As Node,
                                          ByVal SectionString As String) As Node

            For Each NodoSub As Node In Nodo.Nodes

                If Not NodoSub.DataKey Is Nothing Then

                    Dim NodoElemento As GridRowKey = NodoSub.DataKey

                    If NodoElemento.IND_GRUPPO > 0 Then

                        If NodoElemento.IND_GRUPPO < 100000 Then

                            If CalibrationGlobals.Calibrations(IdTabMdi).GRUPPI_ARRAY(NodoElemento.IND_GRUPPO).ID_Db.ToUpper = SectionString.ToUpper Then
                                Return NodoSub
                            End If

                            If NodoSub.Nodes.Count > 0 Then

                                Dim NodoSectionFound As Node = FindNodeByGroupId(IdTabMdi,
                                                                                 NodoSub,
                                                                                 SectionString)

                                If Not NodoSectionFound Is Nothing Then
                                    Return NodoSectionFound
                                End If

                            End If

                        End If

                    End If

                End If

            Next

            Return Nothing

        End Function


        ''' <summary>
        ''' ram3 nodes are matched on IND_GRUPPO and never searched below. All other node kinds are
        ''' only passed through to their children. Nodes without a DataKey are skipped with their
        ''' subtrees, and Nothing means no match.
        ''' </summary>
        Public Function RicercaNodoGruppo(ByVal IdTabMdi As Integer,
                                          ByVal Nodo As Node,
                                          ByVal IndiceGruppo As Integer) As Node

            For Each NodoSub As Node In Nodo.Nodes

                If Not NodoSub.DataKey Is Nothing Then

                    Dim NodoElemento As GridRowKey = NodoSub.DataKey

                    If NodoElemento.Tipo_di_nodo = NodeKind.ram3 Then

                        If NodoElemento.IND_GRUPPO = IndiceGruppo Then

                            Return NodoSub

                        End If

                    Else

                        If NodoSub.Nodes.Count > 0 Then

                            Dim NodoSectionFound As Node = RicercaNodoGruppo(IdTabMdi,
                                                                             NodoSub,
                                                                             IndiceGruppo)

                            If Not NodoSectionFound Is Nothing Then

                                Return NodoSectionFound

                            End If

                        End If

                    End If

                End If

            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Appends gruppo nodes to the caller's list in pre-order, keeping its existing entries.
        ''' Only gruppo nodes are descended into, so a group under a node of another kind is not
        ''' collected. The list must already exist.
        ''' </summary>
        Public Sub CollectTypedNodes(ByVal NodoGruppo As Node,
                                     ByRef ListNodiGruppo As List(Of Node))

            For Each NodoSubGruppo As Node In NodoGruppo.Nodes
                If CType(NodoSubGruppo.DataKey, GridRowKey).Tipo_di_nodo = NodeKind.gruppo Then
                    ListNodiGruppo.Add(NodoSubGruppo)
                    If NodoSubGruppo.Nodes.Count > 0 Then
                        CollectTypedNodes(NodoSubGruppo,
                                          ListNodiGruppo)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns True when any non-empty name in groupList equals, case-sensitively, the ID_Db of
        ''' a visible group among GRUPPI_ARRAY 1..num_gruppi. An empty groupList, where UBound is
        ''' -1, or no visible match gives False.
        ''' </summary>
        Public Function VerificaVisibilitaStream(ByVal IdTabMdi As Integer,
                                                 ByVal oggetto_descrittore As OggettoDescrittoreClass) As Boolean

            Dim indice As Integer = UBound(oggetto_descrittore.groupList, 1)
            For i As Integer = 0 To indice
                Dim app_gruppo As String = oggetto_descrittore.groupList(i)
                If Not app_gruppo Is Nothing Then
                    If app_gruppo <> "" Then
                        Dim num_gruppi As Integer = CalibrationGlobals.Calibrations(IdTabMdi).num_gruppi
                        For indgru As Integer = 1 To num_gruppi
                            If CalibrationGlobals.Calibrations(IdTabMdi).GRUPPI_ARRAY(indgru).ID_Db = app_gruppo Then
                                If CalibrationGlobals.Calibrations(IdTabMdi).GRUPPI_ARRAY(indgru).GroupISVisible Then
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
        ''' Joins the table file's name, without its directory, and the calibration name in
        ''' parentheses, so dir\map.bin with name Test gives "map.bin (Test)". A part is added only
        ''' if its PULISCI_STRINGA result is non-blank, but the raw field values go into the text. A
        ''' name with no file gives " (Test)".
        ''' </summary>
        Public Function BuildTabTitle(ByVal IdTabMdi As Integer) As String

            Dim testo As String = ""

            If PULISCI_STRINGA(CalibrationGlobals.Calibrations(IdTabMdi).file_tabella, False).Trim <> "" Then
                testo = Path.GetFileName(CalibrationGlobals.Calibrations(IdTabMdi).file_tabella)
            End If

            If PULISCI_STRINGA(CalibrationGlobals.Calibrations(IdTabMdi).NomeInCalibrazione, False).Trim <> "" Then
                testo = testo & " (" & CalibrationGlobals.Calibrations(IdTabMdi).NomeInCalibrazione & ")"
            End If

            Return testo

        End Function

        ''' <summary>
        ''' Runs only in CalibrationLayoutMode 1. The title goes on tab page 0 when the tab's menu
        ''' sits on page 0, and otherwise always on page 1.
        ''' </summary>
        Public Sub UpdateCalibTabTitles(ByVal IdTabMdi As Integer)

            If ApplicationState.CalibrationWindowModule.CalibrationLayoutMode = 1 Then

                Try

                    ' Any exception here, for example a missing page or Parent, is only printed
                    ' through SuperDebugPrint, and the titles stay unchanged.
                    If CalibrationGlobals.CalibrationMenus(IdTabMdi).Parent.Equals(AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0)) Then

                        ' ImageIndex -1 shows no image next to the built title. When
                        ' IllegalNameAndDateField is set, image 0 is shown with blank text
                        ' instead.
                        If Not CalibrationGlobals.Calibrations(IdTabMdi).IllegalNameAndDateField Then
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0).ImageIndex = -1
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0).Text = BuildTabTitle(IdTabMdi)
                        Else
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0).ImageIndex = 0
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(0).Text = ""
                        End If

                    Else

                        If Not CalibrationGlobals.Calibrations(IdTabMdi).IllegalNameAndDateField Then
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1).ImageIndex = -1
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1).Text = BuildTabTitle(IdTabMdi)
                        Else
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1).ImageIndex = 0
                            AppForms.AppRoot.MainForms.MainWindow.CalibTab.TabPages(1).Text = ""
                        End If

                    End If

                Catch ex As Exception

                    SuperDebugPrint(ex.Message)

                End Try

            End If

        End Sub

        ''' <summary>
        ''' Replaces each "[" with "[[]", the bracket-list form that matches a literal "[" in VB
        ''' Like and DataTable LIKE patterns. For example, "a[1]" becomes "a[[]1]"; "]" is left
        ''' unchanged.
        ''' </summary>
        Public Function EscapeOpenBrackets(ByVal percorso As String) As String

            Dim percorso_raddoppiato As String = percorso.Replace("[", "[[]")
            Return percorso_raddoppiato

        End Function

        ''' <summary>
        ''' Returns "..." for any non-empty input rather than appending to it. Nothing compares
        ''' equal to "" in VB, so Nothing gives "".
        ''' </summary>
        Public Function EllipsisIfNotEmpty(ByVal percorso As String) As String
            If percorso = "" Then
                EllipsisIfNotEmpty = ""
            Else
                EllipsisIfNotEmpty = "..."
            End If
        End Function

        ''' <summary>
        ''' Texts are read at index LanguageId + 1, so language 0 uses entry 1. The group box shows
        ''' the description plus the unit suffix, and its tooltip shows the display identifier for
        ''' the same language.
        ''' </summary>
        Public Sub UpdateGroupBoxText(ByVal IdTabMdi As Integer,
                                      ByVal mIndiceOggetto As Integer)

            CalibrationGlobals.CalibrationMenus(IdTabMdi).GroupBoxPrincipaleArrayCalibrazione.Text = CalibrationGlobals.Calibrations(IdTabMdi).OGGETTI_ARRAY(mIndiceOggetto).DescrizioneOggetto(CInt(CalibrationGlobals.LanguageId + 1)) + FormatUnitSuffix(CalibrationGlobals.Calibrations(IdTabMdi).OGGETTI_ARRAY(mIndiceOggetto))
            CalibrationGlobals.CalibrationMenus(IdTabMdi).ToolTip_main.SetToolTip(CalibrationGlobals.CalibrationMenus(IdTabMdi).GroupBoxPrincipaleArrayCalibrazione,
                                                                                 CalibrationGlobals.Calibrations(IdTabMdi).OGGETTI_ARRAY(mIndiceOggetto).DisplayIdentifierOggetto(CInt(CalibrationGlobals.LanguageId + 1)))

        End Sub

        ''' <summary>
        ''' Solid red borders with a 5-pixel left edge and 3-pixel other edges, and square corners
        ''' with diameter 0.
        ''' </summary>
        Public Sub ApplyRedBorderStyle(ByVal elemento As DevComponents.Tree.ElementStyle)

            elemento.BorderBottom = DevComponents.Tree.eStyleBorderType.Solid
            elemento.BorderBottomWidth = 3
            elemento.BorderColor = System.Drawing.Color.Red
            elemento.BorderLeft = DevComponents.Tree.eStyleBorderType.Solid
            elemento.BorderLeftWidth = 5
            elemento.BorderRight = DevComponents.Tree.eStyleBorderType.Solid
            elemento.BorderRightWidth = 3
            elemento.BorderTop = DevComponents.Tree.eStyleBorderType.Solid
            elemento.BorderTopWidth = 3
            elemento.CornerDiameter = 0
            elemento.CornerType = DevComponents.Tree.eCornerType.Square

        End Sub

    End Module
End Namespace
