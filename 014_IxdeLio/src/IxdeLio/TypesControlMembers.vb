Imports CalneZa.StringModule

Namespace IxdeLio
Partial Public Class TypesControl

    ''' <summary>The panel shown on the device's descriptors when it loads, its handlers then active.</summary>
    Private Sub TypesControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If DeviceDataSet Is Nothing OrElse Not DeviceDataSet.Tables.Contains("CalibrationTypes") Then Exit Sub
        CollegaNavigatore(TypesNavigator, "CalibrationTypes")
        UserEnabled = True
        GestioneEventiAttiva = True
        AggiornaHeader()
    End Sub

    ''' <summary>
    ''' The descriptor's row shown in the panel: its ID label (TYPE_CODE) the ID, each field TYPE_x the row's column x, each selector box the column its
    ''' Tag names; the category's text follows.
    ''' </summary>
    Private Sub Aggiorna_visualizzazione_singolo_record(ByVal riga As DataRow)
        Dim eventi As Boolean = GestioneEventiAttiva
        GestioneEventiAttiva = False
        For Each campo As Control In New Control() {TYPE_CODE, TYPE_ADDRESS, TYPE_MAXSIZE, TYPE_VARIABLENAME, TYPE_CATEGORY, TYPE_NOTES, TextSelectorAddress, TextSelectorValue, TextSelectorSize}
            Dim colonna As String = If(campo Is TYPE_CODE, "ID", If(campo.Name.StartsWith("TYPE_"), campo.Name.Substring(5), CStr(campo.Tag)))
            If riga.Table.Columns.Contains(colonna) Then campo.Text = Convert.ToString(riga(colonna), Globalization.CultureInfo.InvariantCulture)
        Next
        GestioneEventiAttiva = eventi
    End Sub

    ''' <summary>The current descriptor shown in the panel.</summary>
    Private Sub AggiornaHeader()
        If TypesNavigator.BindingSource IsNot Nothing AndAlso TypesNavigator.BindingSource.Current IsNot Nothing Then Aggiorna_visualizzazione_singolo_record(CType(TypesNavigator.BindingSource.Current, DataRowView).Row)
    End Sub

    ''' <summary>The selector's offset, value and size checked against the descriptor.</summary>
    Private Sub ValidateNumericRangeControls()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
    End Sub

    ''' <summary>The maximum size box coloured when it holds no number.</summary>
    Private Sub ValidateCustomControls()
        If TypesNavigator.BindingSource IsNot Nothing AndAlso TypesNavigator.BindingSource.Current IsNot Nothing Then frmS.ValidaCampoScalatura(CType(TypesNavigator.BindingSource.Current, DataRowView).Row, TYPE_MAXSIZE, False, "", True, True)
    End Sub

    ''' <summary>The text starts with a hexadecimal digit.</summary>
    Private Function IsHexChar(ByVal testo As String) As Boolean
        Return testo <> "" AndAlso Uri.IsHexDigit(testo(0))
    End Function

    ''' <summary>An ELF variable's name without its array index and member, e.g. table of table[3].x.</summary>
    Private Function NomeBaseVariabile(ByVal nome As String) As String
        Dim fine As Integer = nome.IndexOfAny({"["c, "."c})
        Return If(fine < 0, nome, nome.Substring(0, fine))
    End Function

    ''' <summary>A descriptor added: read from a descriptor file into the device's tables (importa), or a new one under the name asked.</summary>
    Private Sub AddDescriptor(ByVal importa As Boolean)
        If importa Then
            Dim files(0) As String
            If Not CalneZa.DialogModule.ApriFile(frmDeviceEditor, files, Determina_titolo_filedialog(SharedVars, "OPEN_MIXEDDES_TITLE", "STANDARD_OPEN"), "", "DES", "") Then Exit Sub
            If Not ECTDescriptor.ImportaDescrittore(DeviceDataSet, files(0)) Then Exit Sub
        Else
            Dim annullato As Boolean
            Dim id As String = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 4, New String() {}, "", "", annullato, False)
            If annullato OrElse id = "" OrElse NomeErrato(id) OrElse DeviceDataSet.Tables("CalibrationTypes").Select("ID='" & id.Replace("'", "''") & "'").Length > 0 Then Exit Sub
            Dim riga As DataRow = DeviceDataSet.Tables("CalibrationTypes").NewRow
            riga("ID") = id
            DeviceDataSet.Tables("CalibrationTypes").Rows.Add(riga)
        End If
        SetChangedflag(True)
        If TypesNavigator.BindingSource IsNot Nothing Then TypesNavigator.BindingSource.Position = TypesNavigator.BindingSource.Count - 1
        AggiornaHeader()
    End Sub

    ''' <summary>The current descriptor deleted, with the objects that belong to it (their CalibrationTypeID), as a rename renames them.</summary>
    Private Sub DeleteDescriptor()
        If TypesNavigator.BindingSource Is Nothing OrElse TypesNavigator.BindingSource.Current Is Nothing Then Exit Sub
        Dim riga As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim filtro As String = "CalibrationTypeID='" & Convert.ToString(riga("ID")).Replace("'", "''") & "'"
        For Each tabella As DataTable In DeviceDataSet.Tables
            If tabella Is riga.Table OrElse Not tabella.Columns.Contains("CalibrationTypeID") Then Continue For
            For Each oggetto As DataRow In tabella.Select(filtro)
                oggetto.Delete()
            Next
        Next
        riga.Delete()
        SetChangedflag(True)
        AggiornaHeader()
    End Sub

    ''' <summary>The value written into the descriptor's column (a number column takes only a number); False when it is refused.</summary>
    Private Function AggiornaTabella_CalibrationTypes(ByVal riga As DataRow, ByVal colonna As String, ByVal valore As String, ByVal soloVerifica As Boolean, ByVal segnala As Boolean) As Boolean
        Dim colore As Color
        Dim rifiutato As Boolean
        Return InserisciValoreNelRecord(riga, colonna, valore, True, colore, rifiutato, soloVerifica, segnala)
    End Function

    ''' <summary>The descriptors' list shown again (after a rename).</summary>
    Private Sub Tabella_WorkingIndex_Aggiorna()
        If TypesNavigator.BindingSource IsNot Nothing Then TypesNavigator.BindingSource.ResetBindings(False)
    End Sub

    ''' <summary>Set while the descriptor shown must not be read again.</summary>
    Private BlockReading As Boolean

    Private Sub SetBlockReading(ByVal blocca As Boolean)
        BlockReading = blocca
    End Sub

    ''' <summary>The device's ELF file (data takes its date).</summary>
    Private Function forza_date_frmimp_string(ByRef data As Date) As String
        Return ChannelsModule.GetElfFileName(data)
    End Function

    ''' <summary>The device's ELF read when it is not read yet (with the window's ELF settings); forzato tells whether it was read now.</summary>
    Private Sub forza_date_frmimp(ByVal domanda As Boolean, ByVal report As Boolean, ByRef forzato As Boolean)
        Dim data As Date
        Dim messaggio As String = ""
        Dim indirizzo As Long
        forzato = False
        If DeviceModule.ElfClassObject Is Nothing OrElse DeviceModule.ElfClassObject.ElfIsLoaded OrElse Not Using_ELF_For_Validation Then Exit Sub
        forzato = DeviceModule.ElfClassObject.LoadElfForValidation(FlagRamFactory, forza_date_frmimp_string(data), Get_signature_list_from_ObjXmlDoc(), flagbranchcode(),
                                                                    LoadElfForced(False), AssemblyVersion(DeviceDataSet), "", 0, messaggio, indirizzo)
    End Sub

    ''' <summary>The ELF reading's settings: the window's, as the channel import reads them.</summary>
    Private ReadOnly Property FlagRamFactory As Boolean
        Get
            Return ChannelsModule.PermettiELFConAddressCheck
        End Get
    End Property

    Private Function Get_signature_list_from_ObjXmlDoc() As List(Of String)
        Return ChannelsModule.ValidationEmpty()
    End Function

    Private Function flagbranchcode() As Boolean
        Return ChannelsModule.CaricaTutteILabelELFSalvandoliInValidation()
    End Function

    Private Function LoadElfForced(ByVal errore As Boolean) As List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange)
        Return ChannelsModule.DimensioniCaricamentoELFInElfValidation(errore)
    End Function

    ''' <summary>The ELF's arrays grouped as the device's ELF cache says.</summary>
    Private Function AssemblyVersion(ByVal dati As DataSet) As Boolean
        Return ElfData.GetElfCache(dati)
    End Function

    ''' <summary>The descriptors (or table tabella) take address and size again from the ELF elfFile.</summary>
    Private Sub AggiornaVariabileName(ByVal elfFile As String, Optional ByVal domanda As Boolean = False, Optional ByVal report As Boolean = False,
                                      Optional ByVal tabella As String = "", Optional ByVal soloCorrente As Boolean = False, Optional ByVal segna As Boolean = True)
        ChannelsModule.ValidateElfVariables(elfFile, domanda, report, If(tabella = "", "CalibrationTypes", tabella), soloCorrente, segna)
    End Sub

    ''' <summary>The current descriptor's position in the list.</summary>
    Private Function ObtainLastChangedVariableElfIndexVariableAC() As Integer
        Return TypesNavigator.BindingSource.Position
    End Function

    ''' <summary>Descriptor indice shown again.</summary>
    Private Sub FillDescriptorGrid(ByVal indice As Integer)
        TypesNavigator.BindingSource.Position = indice
        TypesNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>An address written as a number (hexadecimal 0x… or decimal).</summary>
    Private Function Lavora_con_stringa(ByVal valore As String, ByVal nessuno As Boolean, ByVal assoluto As Boolean, ByVal relativo As Boolean, ByVal relativoC As Boolean,
                                        ByVal segnala As Boolean, ByVal testo As String) As Boolean
        Dim errore As Boolean
        ValTollerante_EsaDecSeparatori(valore.Trim, errore)
        Return Not errore
    End Function

    ''' <summary>The descriptor's size: that of its ELF variable (FactoryName); False when the ELF read holds none.</summary>
    Private Function CalcolaSize(ByVal riga As DataRow, ByRef dimensione As Long) As Boolean
        If DeviceModule.ElfClassObject Is Nothing OrElse Not DeviceModule.ElfClassObject.ElfIsLoaded Then Return False
        Dim nome As String = StringaNonNull(riga, "FactoryName")
        For Each v As TALDARIO.ELF.Sections.Dwarf_analyzer.ElfObjectType_ECT In DeviceModule.ElfClassObject.ListaVariabiliElfOriginale
            If v.DaDll.Name = nome Then dimensione = v.DaDll.byteSize : Return True
        Next
        Return False
    End Function

    ''' <summary>The variables the device's objects name (their FactoryName, base name only).</summary>
    Private Sub CaricaVariabiliReferenziate(ByVal referenziate As List(Of String), ByVal soloBase As Boolean)
        For Each tabella As DataTable In DeviceDataSet.Tables
            If Not tabella.Columns.Contains("FactoryName") Then Continue For
            For Each riga As DataRow In tabella.Rows
                If riga.RowState <> DataRowState.Deleted Then referenziate.Add(If(soloBase, NomeBaseVariabile(StringaNonNull(riga, "FactoryName")), StringaNonNull(riga, "FactoryName")))
            Next
        Next
    End Sub

    ''' <summary>The descriptors of category categoria written to nomefile, one row a line, the columns' names first, separated by ;.</summary>
    Private Sub CreaExportCSV(ByVal nomefile As String, ByVal categoria As Integer)
        Dim tabella As DataTable = DeviceDataSet.Tables("CalibrationTypes")
        Dim testo As New System.Text.StringBuilder
        testo.AppendLine(String.Join(";", tabella.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
        For Each riga As DataRow In tabella.Rows
            If riga.RowState = DataRowState.Deleted Then Continue For
            If tabella.Columns.Contains("Category") AndAlso CInt(Val(StringaNonNull(riga, "Category"))) <> categoria Then Continue For
            testo.AppendLine(String.Join(";", tabella.Columns.Cast(Of DataColumn).Select(Function(c) StringaNonNull(riga, c.ColumnName))))
        Next
        System.IO.File.WriteAllText(nomefile, testo.ToString, System.Text.Encoding.GetEncoding(1252))
    End Sub

End Class

''' <summary>The search lists' exact-match switch, which the types panel sets while its ELF variable list is open.</summary>
Friend NotInheritable Class Ftp_TelnetClass
    Public Shared FullStringMatch As Boolean
End Class
End Namespace
