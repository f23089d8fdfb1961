' Helpers for calibration descriptors: they parse quoted group names from descriptor lines,
' compute edit limits and scaling for a calibration row, format dates, create a calibration type
' interactively, and import descriptor files. Imports split the file text into lines and cut out
' one block per "[DESCRIPTOR]" header. Each block goes through ParseDescriptorLines and then
' ExportCalibrationType. Groups are kept in a "Groups" table that is seeded or topped up from
' "CalibrationGroups". Both import and table maintenance finish with RemoveDuplicateGroups, which
' deletes blank and case-insensitive duplicate IDs. Every change is flagged and logged in
' ChangeTracker.CalibrationSession.
Imports System.ComponentModel

Namespace CalibrationData
Partial Module CalibrationHelpers

    ''' <summary>
    ''' Reads consecutive group-name lines starting at index m. Line number x (1, 2, ...) fills name
    ''' slot nome(x), and the n-th quoted string on each line goes to group s(n). Element 0 of s is
    ''' only a placeholder, so groups start at 1. For example, lines "A" "!B" then "C" "D" give
    ''' s(1).nome = A, C and s(2).nome = !B, D (after normalization and upper-casing). Visibility is
    ''' rewritten on every line, so the last line's "!" marks decide it. Returns the count of quoted
    ''' strings on the last line read, and leaves m on that last group-names line.
    ''' </summary>
    Public Function ParseGroupNames(ByRef e() As DescriptorLine, ByRef m As Integer, ByVal o As Integer, ByRef s() As CalneZa.EvneZa.GRUPPO_TIPO) As Integer
        Dim x As Short
        Dim y As String = ""
        Dim z As Integer
        Dim aa As Integer
        Dim ab As Integer
        Dim ac As String = ""


        ' Resets the output on every call, so groups from an earlier call never survive.
        ReDim s(0)
        s(0).Initialize()

        'copio tutta la riga interessata
        ac = GetItemOrDefault(e, m).Label

        Do
            x += 1
            'cerco tutti gli elementi fra i delimitatori
            aa = 1
            ' Group counter restarts on each line so that the same position on every line
            ' addresses the same group.
            ab = 0
            Do
                CalneZa.StringModule.EstrapolaStringaFraDelimitatori(aa, ac, """", """", y, z, aa, False)

                ' A string is kept only when the helper reports a positive z and a new position
                ' past z; otherwise z is zeroed, which ends the scan of this line.
                If z > 0 And aa > z Then
                    ab += 1
                    ' Grows s only when a line has more quoted strings than any earlier line, so
                    ' groups already filled keep their names.
                    If UBound(s) < ab Then
                        ReDim Preserve s(ab)
                        s(ab).Initialize()
                    End If

                    s(ab).GroupISVisible = Not y.StartsWith("!")

                    s(ab).nome(x) = CalneZa.StringModule.DesNormalizzaGeneraleConSpazi(Trim(y)).ToUpper
                    aa = aa + 2
                Else
                    z = 0
                End If
            Loop While z > 0


            m += 1
            'copio tutta la riga interessata
            ac = GetItemOrDefault(e, m).Label
        Loop While GetItemOrDefault(e, m).Value = DescriptorLine.LineKind.GroupNames
        ' The outer loop overshoots by one line (the first line that is not a group-names line),
        ' so this step moves m back onto the last line consumed.
        m -= 1

        Return ab
    End Function

    ''' <summary>
    ''' Sets edit limits and scaling for row m of calibration object e from the limit values of the
    ''' linked object s and of s + 1. Returns False, changing nothing, when the row's link index is
    ''' 0. Example with limits 1000 and 200 (span 800): mode 1 gives Max 800, Min 0, ParaDes2 0.
    ''' Mode 2 gives ±400 and ParaDes2 −400. Any other mode gives Max 1000, Min 200, ParaDes2 200.
    ''' ParaDes1 is always 800/256 = 3.125.
    ''' </summary>
    Public Function ComputeRowLimits(ByRef e As Integer, ByRef m As Integer) As Boolean
        Dim o As Boolean = False

        Dim s As Integer
        With CalibrationObjects(e)
            s = CShort(.riga(m).indice_correlato)

            If s = 0 Then
            Else

                If .riga(m).Tipo_di_aggancio_al_limite = 1 Then
                    .riga(m).MaxEdit = LimitValues(CalibrationObjects(s).tipo) - LimitValues(CalibrationObjects(s + 1).tipo)
                    .riga(m).MinEdit = 0
                ElseIf .riga(m).Tipo_di_aggancio_al_limite = 2 Then
                    .riga(m).MaxEdit = (LimitValues(CalibrationObjects(s).tipo) - LimitValues(CalibrationObjects(s + 1).tipo)) / 2
                    .riga(m).MinEdit = -.riga(m).MaxEdit
                Else
                    .riga(m).MaxEdit = LimitValues(CalibrationObjects(s).tipo)
                    .riga(m).MinEdit = LimitValues(CalibrationObjects(s + 1).tipo)
                End If


                ' The span is divided into 256 steps. ParaDes2 then sets the offset: 0 for mode 1,
                ' minus half the span for mode 2 (ParaDes1 × 128), or the lower limit for other
                ' modes.
                .riga(m).ParaDes1 = (LimitValues(CalibrationObjects(s).tipo) - LimitValues(CalibrationObjects(s + 1).tipo)) / 256
                If .riga(m).Tipo_di_aggancio_al_limite = 1 Then
                    .riga(m).ParaDes2 = 0
                ElseIf .riga(m).Tipo_di_aggancio_al_limite = 2 Then
                    .riga(m).ParaDes2 = -(.riga(m).ParaDes1 * 128)
                Else
                    .riga(m).ParaDes2 = LimitValues(CalibrationObjects(s + 1).tipo)
                End If
                .riga(m).ParaDes3 = 0
                .riga(m).ParaDes4 = 1

                o = True
            End If

        End With

        Return o
    End Function

    ''' <summary>
    ''' Reads lines from open file number e until a non-empty line starts with "@" or "#"; that line
    ''' is returned in m together with True. On end of file it returns False, and m keeps the last
    ''' line read, or its old value if nothing was read.
    ''' </summary>
    Public Function ReadToNextSection(ByVal e As Integer, ByRef m As String) As Boolean
        Dim o As Boolean = False

        Do While Not EOF(e)
            m = LineInput(e)
            If Len(m) > 0 Then
                Dim s As String
                s = Left(m, 1)
                If s = "@" OrElse s = "#" Then
                    o = True
                    Exit Do
                End If
            End If
        Loop

        Return o
    End Function


    ''' <summary>
    ''' Expects a 10-character date whose first two characters are the month and whose characters
    ''' 4–5 are the day. It returns day/month text/two-digit year, for example "03/15/2024" gives
    ''' "15/&lt;month of 28/03/1999 as formatted&gt;/24". Any other trimmed length returns an empty
    ''' string. Note that e is ByRef, so the caller's string is trimmed too.
    ''' </summary>
    Public Function FormatCalibrationDate(ByRef e As String) As String
        e = Trim(e)
        If Len(e) <> 10 Then Return ""

        Dim m As String
        Dim o As String
        Dim s As String


        m = Mid(e, 4, 2)
        s = Right(Mid(e, 7, 4), 2)
        Dim x As String
        ' Formats a fixed date using the given month only to obtain its month text; characters 4–6
        ' of the "dd/mmm/yyyy" result are taken as that text.
        x = CalneZa.StringModule.VB6_Formatxx("28/" & Mid(e, 1, 2) & "/1999", "dd/mmm/yyyy")
        o = Mid(x, 4, 3)
        Return (m & "/" & o & "/" & s)

    End Function

    ''' <summary>
    ''' Asks for a new type name, asks for one of three categories, then exports the new type.
    ''' Returns False on cancel, on no category chosen, on a name clash with a CalibrationTypes ID,
    ''' or on a failed export. If ParseDescriptorLines fails, nothing is exported, yet True is still
    ''' returned.
    ''' </summary>
    Public Function SelectCalibrationType() As Boolean
        Call UpgradeCalibrationSchema()

        Dim e As Boolean
        Dim m As String = ""
        Dim o As CalneZa.frmListaStringhePlain

        Dim s As Boolean
        Dim x As Integer

        ' Repeats the name prompt until the normalized name matches no CalibrationTypes ID and
        ' NomeErrato accepts it; the previous answer is offered again each time.
        Do
            Dim y(-1) As String

            m = UserDialogs.IdGenerator.AskForName(MessageCaptions.ExportMessages.ApplicationName, MessageCaptions.ExportMessages.MessageTitle, Constants.ExportOptions.LanguageCode, 5, y, m, "", e, False)
            If e Then Return False


            Dim tab As Boolean
            tab = False

            Dim tipoNominca As String
            tipoNominca = CalneZa.StringModule.DesNormalizzaNomeC(m)
            If ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
                Dim rows() As DataRow
                rows = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(tipoNominca, "'", "''") & "'")
                If rows.Length > 0 Then
                    'è una tabella
                    UserDialogs.IdGenerator.ShowMessage(MessageCaptions.ExportMessages.ApplicationName, MessageCaptions.ExportMessages.MessageTitle, Constants.ExportOptions.LanguageCode, MsgBoxStyle.OkOnly, 26, New String() {vbCrLf & m & " -> " & tipoNominca})
                    tab = True
                End If
            End If
            If Not tab Then
                If Not CalneZa.StringModule.NomeErrato(m) Then
                    Exit Do
                End If
            End If
        Loop

        o = New CalneZa.frmListaStringhePlain
        CalneZa.EvneZa.Carico_lingua_form(MessageCaptions.ExportMessages.ApplicationName, Constants.ExportOptions.LanguageCode, CType(o, Control), "frmListaStringhePlain", True)
        CType(o, Form).Text = ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTTITLE_CATEGORY", Nothing)
        o.My_MultiSelectFlag = False
        o.My_RecordsCount = 0
        o.My_Record = Nothing
        o.My_List = New DataTable
        o.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo(ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY", Nothing), 10, Nothing))
        o.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Index", 4, Nothing))
        o.My_List.Rows.Add(New Object() {ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY1", Nothing), 1})
        o.My_List.Rows.Add(New Object() {ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY2", Nothing), 2})
        o.My_List.Rows.Add(New Object() {ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY3", Nothing), 3})
        o.My_Rowfilter = ""
        o.My_ColumnNameToSort = ""
        'array che contiene i nomi delle colonne da mostrare
        ReDim o.My_ColumnNamesToShowInTheVariableList(0, 1)
        o.My_ColumnNamesToShowInTheVariableList(0, 0) = ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY", Nothing) '0 mostro ad utente questa colonna
        o.My_ColumnNamesToShowInTheVariableList(0, 1) = ApplicationHost.CalibrationSession.GetCaption("frmDeviceEditor", "LISTCATEGORY", Nothing) '1 di questa tabella

        o.CaricaValori()

        ' The device busy flag is saved and forced on while the modal list is open, then restored
        ' to its earlier value rather than cleared.
        s = DeviceControl.DeviceCommands.IsBusy

        DeviceControl.DeviceCommands.IsBusy = True

        CType(o, Form).ShowDialog(ApplicationHost.CalibrationSession.MainForm)

        DeviceControl.DeviceCommands.IsBusy = s

        x = 0
        If Not o.My_Record Is Nothing Then
            x = CInt(o.My_Record(0)("Index"))
            CType(o, Component).Dispose()
        Else
            CType(o, Component).Dispose()
            Return False
        End If

        'controllo se c'è una descrizione di tabella con lo stesso nome della categoria
        If ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
            Dim rows() As DataRow
            rows = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(m, "'", "''") & "'")
            If rows.Length > 0 Then
                'è una tabella
                UserDialogs.IdGenerator.ShowMessage(MessageCaptions.ExportMessages.ApplicationName, MessageCaptions.ExportMessages.MessageTitle, Constants.ExportOptions.LanguageCode, MsgBoxStyle.OkOnly, 26, New String() {vbCrLf & m})

                Return False
            End If
        End If

        ' A one-element empty line array is passed, so the descriptor is built from no file
        ' content.
        Dim n(0) As String

        If ParseDescriptorLines(n) Then

            If Not ExportCalibrationType(m, x, False) Then
                Return False
            End If

            Call ChangeTracker.CalibrationSession.RefreshView()
        End If


        Return True

    End Function

    ''' <summary>
    ''' Imports a .DES, .LDS or .CDS file (kind 1, 2 or 3; 0 for any other extension). The
    ''' upper-cased file name without its extension is the type name. A file without "[DESCRIPTOR]"
    ''' is imported as one type; otherwise each block is imported under its own header name.
    ''' </summary>
    Public Sub ImportDescriptorFile(ByVal e As String)
        Call UpgradeCalibrationSchema()

        Dim m As String
        m = UCase(CalneZa.FileModule.GetFileWithoutExt(e))
        Dim o As String
        o = UCase(CalneZa.FileModule.GetExtension(e))

        Dim s As Integer
        Select Case UCase(o)
            Case Replace(".DES", ".", "")
                s = 1
            Case Replace(".LDS", ".", "")
                s = 2
            Case Replace(".CDS", ".", "")
                s = 3
        End Select

        Dim x As String
        x = My.Computer.FileSystem.ReadAllText(e)
        Dim y() As String

        ' Tries CRLF, then LF, then CR as line separators. A split that yields one element means
        ' that separator was absent.
        y = Split(x, vbCrLf)
        If y.Length = 1 Then
            y = Split(x, vbLf)
            If y.Length = 1 Then y = Split(x, vbCr)
        End If

        ' Marker search ignores case and looks anywhere in the text, not only at line starts.
        If Not x.ToUpper.Contains("[DESCRIPTOR]") Then
            Dim tipoNominca As String
            tipoNominca = CalneZa.StringModule.DesNormalizzaNomeC(m)
            If ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
                Dim rows() As DataRow
                rows = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(tipoNominca, "'", "''") & "'")
                If rows.Length > 0 Then
                    'è una tabella
                    UserDialogs.IdGenerator.ShowMessage(MessageCaptions.ExportMessages.ApplicationName, MessageCaptions.ExportMessages.MessageTitle, Constants.ExportOptions.LanguageCode, MsgBoxStyle.OkOnly, 26, New String() {vbCrLf & m & " -> " & tipoNominca})
                    Exit Sub
                End If
            End If
            If ParseDescriptorLines(y) Then
                ExportCalibrationType(m, s, True)
                RemoveDuplicateGroups()

                Call ChangeTracker.CalibrationSession.ReloadCalibrations()
                Call ChangeTracker.CalibrationSession.RefreshView()
            End If

        Else
            Dim z1() As ColumnRange
            ReDim z1(-1)

            ' Header lines that directly follow another header are blanked inside y itself,
            ' because array elements are shared even though the array is passed ByVal.
            FindDescriptorBlocks(y, z1)

            For i As Integer = 0 To z1.Length - 1
                m = z1(i).Name


                Dim tipoNominca As String
                tipoNominca = CalneZa.StringModule.DesNormalizzaNomeC(m)
                If ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Contains("CalibrationTypes") Then
                    Dim rows() As DataRow
                    rows = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(tipoNominca, "'", "''") & "'")
                    If rows.Length > 0 Then
                        'è una tabella
                        UserDialogs.IdGenerator.ShowMessage(MessageCaptions.ExportMessages.ApplicationName, MessageCaptions.ExportMessages.MessageTitle, Constants.ExportOptions.LanguageCode, MsgBoxStyle.OkOnly, 26, New String() {vbCrLf & m & " -> " & tipoNominca})
                        ' A name clash stops the import of this block and of all blocks after it;
                        ' blocks already imported are kept.
                        Exit For
                    End If
                End If

                Dim cnt As Integer = z1(i).EndIndex - z1(i).StartIndex + 1
                ' Skips headers that have no content lines after them.
                If cnt < 1 Then Continue For
                Dim newarry(0 To cnt - 1) As String
                Array.ConstrainedCopy(y, z1(i).StartIndex, newarry, 0, cnt)


                If ParseDescriptorLines(newarry) Then
                    ExportCalibrationType(m, s, False)
                    RemoveDuplicateGroups()
                    ' In batch mode calibrations are not reloaded after each block; the view is
                    ' still refreshed.
                    If Not ApplicationHost.CalibrationSession.IsBatchMode Then
                        Call ChangeTracker.CalibrationSession.ReloadCalibrations()
                    End If
                    Call ChangeTracker.CalibrationSession.RefreshView()
                End If
            Next
        End If

    End Sub


    Private Sub FindDescriptorBlocks(ByVal e() As String, ByRef m() As ColumnRange)
        Dim s As String = ""
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer

        For z = 0 To e.Length - 1
            If e(z).ToUpper.StartsWith("[DESCRIPTOR]") Then
                'se e' di nuovo il descrittore, significa che quello precedente era vuoto
                If s.ToUpper.StartsWith("[DESCRIPTOR]") Then
                    'precedente vuoto
                    e(z - 1) = ""
                End If
            End If

            ' Upper-cased previous line, so the next iteration can tell whether two headers are
            ' adjacent.
            s = e(z).ToUpper
        Next

        y = -1
        x = -1
        For z = 0 To e.Length - 1
            If e(z).ToUpper.StartsWith("[DESCRIPTOR]") Then
                y += 1
                ReDim Preserve m(y)
                Dim newId As Guid
                newId = Guid.NewGuid
                m(y).Name = newId.ToString
                If e(z).Length > ("[DESCRIPTOR]").Length Then
                    'e' indicato un nome per la tabella
                    m(y).Name = e(z).Substring(("[DESCRIPTOR]").Length, e(z).Length - ("[DESCRIPTOR]").Length)
                    m(y).Name = Replace(m(y).Name, """", "")
                    m(y).Name = m(y).Name.Trim
                End If

                ' A header with no following line never gets EndIndex set here, so it keeps its
                ' default value, and the caller's count comes out below one.
                m(y).StartIndex = z + 1
            Else
                If y >= 0 Then
                    m(y).EndIndex = z
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Makes sure a "Groups" table exists. It is created from "CalibrationGroups" without its
    ''' CalibrationTypeID column, or any CalibrationGroups ID missing from Groups (ignoring case and
    ''' deleted rows) is appended. Duplicates are then removed.
    ''' </summary>
    Public Sub EnsureGroupsTable()

        'prima lista dei gruppi
        If Not ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Contains("Groups") Then
            'creo tabella
            Dim t As DataTable
            ' Copy brings over both the schema and the rows, and the new table must be renamed
            ' before Tables.Add, because the set already holds a table under the original name.
            t = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationGroups").Copy
            CalneZa.DataSetUtilitiesModule.CopyTables(ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationGroups"), t, "")

            t.TableName = "Groups"
            ProjectSession.AppDataContainer.CalibrationDataSet.Tables.Add(t)
            ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Columns.Remove("CalibrationTypeID")

            ChangeTracker.CalibrationSession.SetModified(True)
            ChangeTracker.CalibrationSession.IsChanged = True
            ChangeTracker.CalibrationSession.ChangeLog = ChangeTracker.CalibrationSession.ChangeLog & vbCrLf & "add table Groups"

            If CalneZa.DataSetUtilitiesModule.shortenTables(ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups"), True) Then
                'modificato
            End If
        Else
            Try
                Dim added As Boolean = False
                Dim t1 As DataTable
                Dim t2 As DataTable

                t1 = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("CalibrationGroups")

                t2 = ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups")
                If Not t1 Is Nothing Then
                    Dim i As Integer
                    For i = 0 To t1.Rows.Count - 1

                        Dim tname As String
                        tname = t1.Rows(i).Item("ID")
                        Dim trovato As Boolean
                        trovato = False

                        Dim j As Integer
                        For j = 0 To t2.Rows.Count - 1
                            If t2.Rows(j).RowState = DataRowState.Deleted Then Continue For
                            If String.Compare(tname, CStr(t2.Rows(j).Item("ID")), True) = 0 Then
                                trovato = True
                                Exit For
                            End If
                        Next

                        If Not trovato Then
                            'devo aggiungere questa riga
                            added = True
                            ' The new row is filled by column name from the source row, so every
                            ' Groups column must also exist in CalibrationGroups; otherwise an
                            ' exception is caught and only logged.
                            t2.Rows.Add()
                            Dim currentrw As Integer
                            currentrw = t2.Rows.Count - 1

                            Dim c As DataColumn

                            For Each c In t2.Columns
                                t2.Rows(currentrw).Item(c.ColumnName) = t1.Rows(i).Item(c.ColumnName)
                            Next
                        End If
                    Next
                    If added Then

                        ChangeTracker.CalibrationSession.SetModified(True)
                        ChangeTracker.CalibrationSession.IsChanged = True
                        ChangeTracker.CalibrationSession.ChangeLog = ChangeTracker.CalibrationSession.ChangeLog & vbCrLf & "fix table Groups"
                    End If


                End If

            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint("errore " & ex.Message)
            End Try
        End If
        RemoveDuplicateGroups()

    End Sub

    ''' <summary>
    ''' Deletes Groups rows with a blank ID and every later row whose ID matches an earlier one
    ''' ignoring case, so the first row of each set is kept. After each deletion the scan starts
    ''' over from the top, because deleting a newly added row removes it from Rows and shifts the
    ''' indexes. The loop ends after a full pass with no deletion.
    ''' </summary>
    Public Sub RemoveDuplicateGroups()
        Dim x1 As Boolean
        Do
            x1 = False
            For i As Integer = 0 To ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows.Count - 1
                If ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(i).RowState = DataRowState.Deleted Then
                    Continue For
                End If
                If CStr(ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(i).Item("ID")).Trim = "" Then
                    ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(i).Delete()
                    ChangeTracker.CalibrationSession.SetModified(True)
                    ChangeTracker.CalibrationSession.IsChanged = True
                    ChangeTracker.CalibrationSession.ChangeLog = ChangeTracker.CalibrationSession.ChangeLog & vbCrLf & "empty record Groups"
                    x1 = True
                    Exit For
                Else

                    'cerco le duplicazioni
                    For x As Integer = i + 1 To ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows.Count - 1
                        ' Rows deleted earlier but still pending in the table are skipped, so they
                        ' are never compared or deleted again.
                        If ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(x).RowState = DataRowState.Deleted Then
                            Continue For
                        End If
                        If String.Compare(CStr(ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(i).Item("ID")), CStr(ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(x).Item("ID")), True) = 0 Then
                            'devo cancellare questa *ROW* duplicata
                            ProjectSession.AppDataContainer.CalibrationDataSet.Tables("Groups").Rows(x).Delete()
                            ChangeTracker.CalibrationSession.SetModified(True)
                            ChangeTracker.CalibrationSession.IsChanged = True
                            ChangeTracker.CalibrationSession.ChangeLog = ChangeTracker.CalibrationSession.ChangeLog & vbCrLf & "duplicate record Groups"
                            x1 = True
                            Exit For
                        End If
                    Next
                    If x1 Then
                        Exit For
                    End If
                End If
            Next
        Loop While x1
    End Sub

End Module
End Namespace
