' Two unrelated pieces of code share this file. The first adds to ArrayContainerControl the
' refresh of a breakpoint control's editable items from the navigator's current row, plus tab
' handlers that refresh the visible property bar. The second is Asap2MemorySegmentManager, which
' reads an ini file and follows the SOURCE entry of its [MOD_PAR] section to a definition file. It
' parses every "/begin MEMORY_SEGMENT" block into a list and flags any address overlap. The list
' then answers address-to-segment lookups and fills a DataTable; all of this is fixed at
' construction.
Imports DorroLio
Imports CalneZa


Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits System.Windows.Forms.UserControl
    'Verifica se occorre scrivere su EcuDev_Parameter le variabili modificabili di TUTTI i Breakpoint presenti in questo ArrayContainerControl
    Public Sub AggiornaVariabiliModificabiliBpArray(ByVal V_Control As BpControl, ByVal prefisso As String)
        ' Nothing is refreshed until the navigator is set up, and an empty list is skipped because
        ' Current would not hold a DataRowView to cast.
        If Not Navigator_inizializzato Then Exit Sub
        If MyNavigator.BindingSource.List.Count <= 0 Then Exit Sub
        ' The binding source must be bound to DataRowView items, so every later lookup reads
        ' columns of this one row.
        Dim myrigacorrente As DataRow = CType(MyNavigator.BindingSource.Current, DataRowView).Row
        ' Stays 0 unless the ClassEprom flag is set and the row has an ELFVarType column; the
        ' value only feeds CheckMinMaxVisibility_BP further down.
        Dim type_posizionename As Byte = 0
        If My.ClassEprom.IsDuplexa87x And myrigacorrente.Table.Columns.Contains("ELFVarType") Then
            type_posizionename = myrigacorrente("ELFVarType")
        End If
        ' The value returned here is kept in myfreeze and handed back in the last call of the
        ' method, so the two calls must stay paired around all item changes.
        Dim myfreeze As Boolean = My.MySupport.ExChangeRow_PrimaChiamata(True)
        'gestione scaling e formula
        V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.ScalingID, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' Missing columns leave both values empty. FormulaID wins over ScalingID: with "F1" and
        ' "S1" the item shows "F1", and with FormulaID empty it shows "S1".
        Dim myScalingIDValue As String = ""
        Dim myFormulaIDValue As String = ""
        If myrigacorrente.Table.Columns.Contains(prefisso + "ScalingID") Then myScalingIDValue = myrigacorrente(prefisso + "ScalingID")
        If myrigacorrente.Table.Columns.Contains(prefisso + "FormulaID") Then myFormulaIDValue = myrigacorrente(prefisso + "FormulaID")
        'ECTScaling
        If myFormulaIDValue <> "" Then
            V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.ScalingID, Nothing, myFormulaIDValue, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.ScalingID, Nothing, myScalingIDValue, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
        'Stringa
        Dim myisstringtype As Boolean = False
        ' Only the four string types set myisstringtype, which later hides the axis items and
        ' picks the string branch for the symmetric references.
        Select Case Convert.ToInt32(myrigacorrente("Type"))
            Case BreakPoint_Generic.ECTDEVType.STRINGA, BreakPoint_Generic.ECTDEVType.STRINGAC, BreakPoint_Generic.ECTDEVType.WSTRINGA, BreakPoint_Generic.ECTDEVType.WSTRINGAC
                myisstringtype = True
            Case Else
        End Select
        'condivisione assi
        Select Case Convert.ToInt32(myrigacorrente("Type"))
            ' For curves, maps and map axes the axis counts as shared only when the prefixed
            ' FactoryName column exists. Its rows are taken from CalibrationSharedAxes by matching
            ' both FactoryName and CalibrationTypeID. Every other type clears the shared flag.
            Case BreakPoint_Generic.ECTDEVType.SCURVA, BreakPoint_Generic.ECTDEVType.CURVA, BreakPoint_Generic.ECTDEVType.MAPPA, BreakPoint_Generic.ECTDEVType.SMAPPA, BreakPoint_Generic.ECTDEVType.ASSEXMAPPA, BreakPoint_Generic.ECTDEVType.ASSEYMAPPA
                If myrigacorrente.Table.Columns.Contains(prefisso + "FactoryName") Then
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Factoryname, Nothing, CType(myrigacorrente(prefisso + "FactoryName"), String), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.SetBpAsseCondiviso(True)
                    V_Control.righessecondiviso = DeviceDataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" + CType(myrigacorrente(prefisso + "FactoryName"), String) + "' AND CalibrationTypeID='" + CType(myrigacorrente("CalibrationTypeID"), String) + "'")
                Else
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Factoryname, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.SetBpAsseCondiviso(False)
                End If
            Case Else
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Factoryname, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.SetBpAsseCondiviso(False)
        End Select
        'gestione equispaced
        If myrigacorrente.Table.Columns.Contains("EquiSpaced") Then
            ' AxisValues and AxisTable are hidden for an equispaced row whose prefix contains
            ' "BreakPoint", and for any string type. Otherwise they are shown, so a non-string row
            ' without the EquiSpaced column always shows them.
            If CType(myrigacorrente("EquiSpaced"), Boolean) And prefisso.Contains("BreakPoint") Then
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisValues, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisTable, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                If myisstringtype Then
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisValues, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisTable, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisValues, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisTable, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If
            End If
        Else
            If myisstringtype Then
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisValues, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisTable, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisValues, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.AxisTable, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If
        'gestione min max
        V_Control.CheckMinMaxVisibility_BP(type_posizionename, myisstringtype)
        'gestione dei riferimenti simmetrici
        If V_Control.GetBpAsseCondiviso Then
            ' With a shared axis the Increment item is always hidden, whatever the prefix.
            AggiornaVariabiliModificabiliBpArray_AssiCondivisi(V_Control, prefisso, myrigacorrente)
            V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Increment, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ' String types take the no-axis path unless the prefix is "Var_". All other cases,
            ' including strings under "Var_", take the included-axis path.
            If myisstringtype And prefisso <> "Var_" Then
                AggiornaVariabiliModificabiliBpArray_SenzaAssi(V_Control, prefisso, myrigacorrente)
            Else
                AggiornaVariabiliModificabiliBpArray_AssiInclusi(V_Control, prefisso, myrigacorrente)
            End If

            ' Only under "Var_" is Increment filled and shown. Its value comes from the
            ' Var_IncrementID column, read without a Contains check, so that column must exist.
            If prefisso = "Var_" Then
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Increment, Nothing, CType(myrigacorrente(prefisso + "IncrementID"), String), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Increment, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(BreakPoint_Generic.ControlList.Increment, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

        End If
        'gestione dei validity dei reference channel dei band
        V_Control.EsaminaSituazioneDiValidityDelReferenceChannel()
        'gestione modifica xcount ed xvalues
        ArrayBPXCOUNTChanged()

        ' Restores the value saved in myfreeze.
        My.MySupport.ExChangeRow_PrimaChiamata(myfreeze)
    End Sub

    ''' <summary>
    ''' Both tab handlers share one rule. When the selected tab is named "MainBand", the array's own
    ''' bar is refreshed. Otherwise, if the first child of the tab control holds exactly one
    ''' control, that control is cast to BpControl and its bar is refreshed.
    ''' </summary>
    Private Sub ArrayTabControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ArrayTabControl.VisibleChanged
        If CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab Is Nothing Then Exit Sub
        If CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab.Name Is Nothing Then Exit Sub
        Dim tabname As String = CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab.Name
        Select Case tabname
            Case "MainBand"
                ArrayBar.PropertyControlRefresh()
                Exit Sub
            Case Else
        End Select
        If CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls.Count = 1 Then CType(CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls(0), BpControl).BpBar.PropertyControlRefresh()
    End Sub

    ''' <summary>
    ''' Same steps as the VisibleChanged handler, run on tab change so the shown bar matches the
    ''' newly selected tab.
    ''' </summary>
    Private Sub ArrayTabControl_SelectedTabChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.TabStripTabChangedEventArgs) Handles ArrayTabControl.SelectedTabChanged
        If CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab Is Nothing Then Exit Sub
        If CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab.Name Is Nothing Then Exit Sub
        Dim tabname As String = CType(sender, DevComponents.DotNetBar.TabControl).SelectedTab.Name
        Select Case tabname
            Case "MainBand"
                ArrayBar.PropertyControlRefresh()
                Exit Sub
            Case Else
        End Select
        If CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls.Count = 1 Then CType(CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls(0), BpControl).BpBar.PropertyControlRefresh()
    End Sub
End Class

    ''' <summary>
    ''' Keeps the segments read from the definition file, in file order. SegmentsInitialized becomes
    ''' True once parsing ends without an exception, and SegmentsOverlapped becomes True once any
    ''' two segments share an address.
    ''' </summary>
    Public Class Asap2MemorySegmentManager
        ''' <summary>
        ''' The order of these three lists matches the enums below, so an IndexOf result can be
        ''' stored as an enum value. An unknown word gives -1, which GetSegmentTable turns back into
        ''' an empty text.
        ''' </summary>
        Private PrgTypes As List(Of String) = New List(Of String) From {"CALIBRATION_VARIABLES", "CODE", "DATA", "EXCLUDE_FROM_FLASH", "OFFLINE_DATA", "RESERVED", "SERAM", "VARIABLES"}
        Private MemoryTypes As List(Of String) = New List(Of String) From {"EEPROM", "EPROM", "FLASH", "RAM", "ROM", "REGISTER"}
        Private Attributes As List(Of String) = New List(Of String) From {"INTERN", "EXTERN"}
        Private ecuproject_deffilepath As String
        Private MemorySegments As List(Of MEMORY_SEGMENT) = New List(Of MEMORY_SEGMENT)
        Private _SegmentsInitialized As Boolean = False
        Private _SegmentsOverlapped As Boolean = False
        Enum PrgTypesEnum
            CALIBRATION_VARIABLES = 0
            CODE = 1
            DATA = 2
            EXCLUDE_FROM_FLASH = 3
            OFFLINE_DATA = 4
            RESERVED = 5
            SERAM = 6
            VARIABLES = 7
        End Enum
        Enum MemoryTypesEnum
            EEPROM = 0
            EPROM = 1
            FLASH = 2
            RAM = 3
            ROM = 4
            REGISTER = 5
        End Enum
        Enum AttributesEnum
            INTERN = 0
            EXTERN = 1
        End Enum
        Public Structure MEMORY_SEGMENT
            Dim Name As String
            Dim LongIdentifier As String
            Dim PrgType As PrgTypesEnum
            Dim MemoryType As MemoryTypesEnum
            Dim Attribute As AttributesEnum
            Dim StartAddress As UInt64
            Dim Size As UInt64
            Dim EndAddress As UInt64
        End Structure

        ''' <summary>
        ''' Leaves an empty manager: GetSegmentName returns "" for any address and both flags stay
        ''' False.
        ''' </summary>
        Public Sub New()
            MemorySegments = New List(Of MEMORY_SEGMENT)
            _SegmentsInitialized = False
            _SegmentsOverlapped = False
        End Sub
        ''' <summary>
        ''' A missing ini file, a missing SOURCE entry or a missing definition file each leave the
        ''' manager empty with both flags False.
        ''' </summary>
        Public Sub New(ByVal inifile As String)
            MemorySegments = New List(Of MEMORY_SEGMENT)
            _SegmentsInitialized = False
            _SegmentsOverlapped = False
            If Not IO.File.Exists(inifile) Then
                Exit Sub
            End If
            Dim analizeSESSIONPARAMETER As Boolean = False
            Dim iniContent() As String = IO.File.ReadAllLines(inifile)
            For Each line As String In iniContent
                ' The [MOD_PAR] test comes after this check, so the header line itself is never
                ' taken as SOURCE, and only lines after it are searched.
                If analizeSESSIONPARAMETER Then
                    If line.Trim.ToUpper.StartsWith("SOURCE") Then
                        ' Everything after the first "=" is kept untrimmed: "Source=proj\def.txt"
                        ' gives "proj\def.txt". A line ending in "=" is skipped and the search
                        ' goes on.
                        Dim index As Integer = line.IndexOf("=")
                        If index > -1 Then
                            If line.Length > index + 1 Then
                                line = line.Substring(index + 1, line.Length - index - 1)
                                ecuproject_deffilepath = line 'il file ini si trova sotto la directory di progetto
                                Exit For
                            End If
                        End If
                    End If
                End If
                If line.Trim.ToUpper = "[MOD_PAR]" Then analizeSESSIONPARAMETER = True
            Next

            If ecuproject_deffilepath Is Nothing Then
                Exit Sub
            End If
            ' The SOURCE path is taken relative to the folder of the ini file.
            ecuproject_deffilepath = IO.Path.Combine(IO.Path.GetDirectoryName(inifile), ecuproject_deffilepath)
            If Not IO.File.Exists(ecuproject_deffilepath) Then
                Exit Sub
            End If
            ' Any exception here is swallowed; segments added before it stay in the list, and the
            ' flags keep whatever values they had reached.
            Try
                Dim Deffilecontent() As String = IO.File.ReadAllLines(ecuproject_deffilepath)
                ' Empty lines are dropped and the rest are joined with a space. Tabs become
                ' spaces so that SplitEsa only has to split on single spaces.
                Dim preset As List(Of String) = (From p As String In Deffilecontent Where Not String.IsNullOrEmpty(p)).ToList
                Dim realcontent As String = String.Join(" ", preset)
                realcontent = realcontent.Trim
                realcontent = realcontent.Replace(vbTab, " ")
                ' Because double quotes are passed as the delimiter, a quoted long identifier with
                ' spaces stays one word.
                Dim words() As String = SplitEsa(realcontent, " ", """", True)
                ' Removes the empty words left by consecutive spaces.
                words = (From stringa As String In words Where Not String.IsNullOrEmpty(stringa)).ToArray
                For i As Integer = 0 To words.Length - 1
                    Dim word As String = words(i)
                    Dim nextword As String = ""
                    If i < words.Length - 1 Then nextword = words(i + 1)
                    ' Requires words i+2 through i+8 to exist. The layout is: /begin
                    ' MEMORY_SEGMENT, name, long identifier, program type, memory type, attribute,
                    ' start, size.
                    If word = "/begin" And nextword = "MEMORY_SEGMENT" And i + 1 + 7 < words.Length Then
                        Dim MemSegm As MEMORY_SEGMENT
                        MemSegm.Name = words(i + 2)
                        MemSegm.LongIdentifier = words(i + 3).Replace("""", "")
                        MemSegm.PrgType = PrgTypes.IndexOf(words(i + 4))
                        MemSegm.MemoryType = MemoryTypes.IndexOf(words(i + 5))
                        MemSegm.Attribute = Attributes.IndexOf(words(i + 6))
                        MemSegm.StartAddress = StringModule.ValEsa(words(i + 7))
                        MemSegm.Size = StringModule.ValEsa(words(i + 8))
                        ' EndAddress is inclusive: start 0x1000 with size 0x100 gives 0x10FF. Only
                        ' start 0 with size 0 has a zero sum; it gets EndAddress 0 rather than
                        ' subtracting 1 from an unsigned zero.
                        If (MemSegm.StartAddress + MemSegm.Size) > 0 Then 'caso pnBSDMEM
                            MemSegm.EndAddress = CType((MemSegm.StartAddress + MemSegm.Size - 1), UInt64)
                        Else
                            MemSegm.EndAddress = 0
                        End If
                        MemorySegments.Add(MemSegm)
                    End If
                Next
                ' Set before the overlap scan, so it stays True even if the scan throws.
                _SegmentsInitialized = True
                'l'overlap viene rilevato a condizione che un segmento contenga o sia contenuto in un altro segmento
                'il segmento pnBSDMEM è escluso perchè è un segmento unico ma identificato con due subsegments
                For i As Integer = 0 To MemorySegments.Count - 1
                    ' Any shared address counts as overlap, not only containment: 0x1000–0x10FF
                    ' and 0x10FF–0x11FE overlap at 0x10FF. A zero-size segment at 0 covers address
                    ' 0 and overlaps any segment starting there. The first hit stops both loops.
                    For j As Integer = 0 To MemorySegments.Count - 1
                        If j <> i Then
                            Dim eventoOverlap As Boolean = (MemorySegments(i).StartAddress <= MemorySegments(j).EndAddress And
                                                            MemorySegments(i).EndAddress >= MemorySegments(j).StartAddress)
                            If eventoOverlap Then
                                _SegmentsOverlapped = True
                                Exit For
                            End If
                        End If
                    Next
                    If _SegmentsOverlapped Then Exit For
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' The ByRef flag counts every segment containing the address, excluded types included. The
        ''' name is returned only when exactly one non-excluded segment contains it. An address in a
        ''' CODE and a DATA segment, with CODE excluded, gives the DATA name and the flag True.
        ''' excludedPrgTypeList is used through Contains, so Nothing throws once any segment exists.
        ''' </summary>
        Public Function GetSegmentName(address As UInt64, excludedPrgTypeList As List(Of PrgTypesEnum), ByRef belongToMoreThanOneSegment As Boolean) As String
            Dim res As String = ""
            belongToMoreThanOneSegment = False
            Dim multipleforcontrol As New List(Of Integer)
            For i As Integer = 0 To MemorySegments.Count - 1
                If address <= MemorySegments(i).EndAddress And address >= MemorySegments(i).StartAddress Then
                    multipleforcontrol.Add(i)
                End If
            Next
            belongToMoreThanOneSegment = (multipleforcontrol.Count > 1)


            'impone l'esclusione di prgtype prima di verificare l'unicità o meno
            Dim indexvalid As New List(Of Integer)
            For i As Integer = 0 To MemorySegments.Count - 1
                If Not excludedPrgTypeList.Contains(MemorySegments(i).PrgType) Then
                    If address <= MemorySegments(i).EndAddress And address >= MemorySegments(i).StartAddress Then
                        indexvalid.Add(i)
                    End If
                End If
            Next
            ' Zero or several matching segments both give "", so callers can tell them apart only
            ' through the count behind the ByRef flag.
            If indexvalid.Count = 1 Then
                res = MemorySegments(indexvalid(0)).Name
            ElseIf indexvalid.Count = 0 Then
                res = ""
            Else
                'caso di indirizzo che appartiene a più segmenti contemporaneamente
                res = ""
            End If
            Return res
        End Function

        Public ReadOnly Property SegmentsInitialized As Boolean
            Get
                Return _SegmentsInitialized
            End Get
        End Property

        Public ReadOnly Property SegmentsOverlapped As Boolean
            Get
                Return _SegmentsOverlapped
            End Get
        End Property

        ''' <summary>
        ''' Scans one character at a time. Each delimiter toggles the quoted state, and a separator
        ''' outside quotes ends the current word. Delimiters stay inside the words. caso is passed
        ''' as String.Compare's ignoreCase. Input a "b c" d gives a, "b c", d. Consecutive
        ''' separators yield empty words, and an empty input yields an empty array.
        ''' </summary>
        Private Function SplitEsa(s As String, sep As String, delimit As String, caso As Boolean) As String()
            Dim quote As Boolean = False
            Dim startword As Integer = 0
            Dim ArrayList As New ArrayList
            For pi As Integer = 0 To s.Length - 1
                If delimit IsNot Nothing AndAlso String.Compare(s.Substring(pi, delimit.Length), delimit, caso) = 0 Then
                    quote = Not quote
                ElseIf Not quote AndAlso sep IsNot Nothing AndAlso String.Compare(s.Substring(pi, sep.Length), sep, caso) = 0 Then
                    ArrayList.Add(s.Substring(startword, pi - startword))
                    startword = pi + 1
                End If
            Next
            ' Adds the last word only if text follows the last separator, so a trailing separator
            ' adds no empty item.
            If startword < s.Length Then
                ArrayList.Add(s.Substring(startword, s.Length - startword))
            End If
            Dim stringArray(ArrayList.Count - 1) As String
            ArrayList.CopyTo(stringArray)
            Return stringArray
        End Function
        ''' <summary>
        ''' Builds one row per stored segment in file order, with columns made by
        ''' CommonModuleAC.AggiungiCampo. Enum values are mapped back to their words through the
        ''' lists, and -1 becomes "". Start and size are written as hex with a "0x" prefix, and
        ''' EndAddress is not included.
        ''' </summary>
        Public Function GetSegmentTable() As DataTable
            Dim res As New DataTable
            res.TableName = "MemorySegment"
            res.Columns.Add(CommonModuleAC.AggiungiCampo("Name", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("LongIdentifier", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("PrgType", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("MemoryType", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("Attribute", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("StartAddress", 10, Nothing))
            res.Columns.Add(CommonModuleAC.AggiungiCampo("Size", 10, Nothing))
            For Each m As MEMORY_SEGMENT In MemorySegments
                Dim row As DataRow = res.NewRow
                row("Name") = m.Name
                row("LongIdentifier") = m.LongIdentifier
                row("PrgType") = If(m.PrgType >= 0, PrgTypes(m.PrgType), "")
                row("MemoryType") = If(m.MemoryType >= 0, MemoryTypes(m.MemoryType), "")
                row("Attribute") = If(m.Attribute >= 0, Attributes(m.Attribute), "")
                row("StartAddress") = "0x" + StringModule.HEX_From_Dec(m.StartAddress)
                row("Size") = "0x" + StringModule.HEX_From_Dec(m.Size)
                res.Rows.Add(row)
            Next
            Return res
        End Function

    End Class
End Namespace
