' Loads the variable descriptions of an ELF file and indexes them so they can be looked up by
' dotted path. LoadElfForValidation drives the load. DatiElfAttivo picks an analyzer from the
' file's first bytes and the CheckDev setting: an in-process analyzer, an external reader process
' that talks through a memory-mapped file, or native DLL functions whose results are marshalled
' from pointers. Each route fills ListaVariabiliElfOriginali. From that list the class builds
' VariableMap, a compact list with one entry per scalar or array, and MM_TREE, a tree that stores
' only each array's element-0 layout plus its element count and the list distance between
' elements. Naviga2 walks MM_TREE with a path such as a[2].b and turns it into a list position,
' while the My* fields cache the last symbol lookup.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO.MemoryMappedFiles
Imports CalneZa
Imports CalneZa.ProcessAndWindowModule
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.CommonModuleAC
Imports TALDARIO
Imports TALDARIO.ELF
Imports TALDARIO.ELF.Sections
Imports TALDARIO.ELF.Consts

Namespace IxdeLio
Partial Public Class ElfClass
    Implements IDisposable
    'variable name; value = index in base array
    Public VariableMap As New Dictionary(Of String, Integer)

    Public Const lib_dwarf_analyze_Major As Integer = 03
    Public Const lib_dwarf_analyze_Minor As Integer = 03
    Public Const lib_dwarf_analyze_Build As Integer = 02
    Public Const lib_dwarf_analyze_Revision As Integer = 00

    ''' <summary>
    ''' Native analysis entry points. DatiElfAttivo calls the AllVars variants with bufVar(0) passed
    ''' by reference and Buffersize as the usable byte count, then decodes bufVar as the symbol's
    ''' content. ArraySize receives the symbol count, AddressVarNota the symbol's address and Status
    ''' the result code. The returned pointer is read as an array of ArraySize pointers to
    ''' ElfObjectType structures.
    ''' </summary>
    Public Declare Function dwarf_doAnalysis Lib "lib_dwarf_analyze.dll" Alias "dwarf_doAnalysis" (ByVal FileName As String, ByRef Dwarf_version As Integer, ByRef ArraySize As Integer, ByVal Nome As String, ByRef buffer As Byte, ByVal Buffersize As Integer, ByRef AddressVarNota As Integer, ByRef Status As Integer) As IntPtr
    Public Declare Function dwarf_doAnalysisAllVars Lib "lib_dwarf_analyze.dll" Alias "dwarf_doAnalysisAllVars" (ByVal FileName As String, ByRef Dwarf_version As Integer, ByRef ArraySize As Integer, ByVal Nome As String, ByRef buffer As Byte, ByVal Buffersize As Integer, ByRef AddressVarNota As Integer, ByRef Status As Integer) As IntPtr
    ''' <summary>
    ''' Called in DatiElfAttivo only after every structure has been copied out with PtrToStructure
    ''' and before the copied lists are merged.
    ''' </summary>
    Public Declare Sub dwarf_clearAnalysisResult Lib "lib_dwarf_analyze.dll" Alias "dwarf_clearAnalysisResult" ()

    ''' <summary>
    ''' Same parameter shape as the dwarf_ functions. DatiElfAttivo uses this library when the
    ''' file's first three bytes are &amp;H45 &amp;H53 &amp;H54 instead of a leading &amp;H7F.
    ''' </summary>
    Public Declare Function est_doAnalysis Lib "lib_est_analyze.dll" Alias "est_doAnalysis" (ByVal FileName As String, ByRef est_version As Integer, ByRef ArraySize As Integer, ByVal Nome As String, ByRef buffer As Byte, ByVal Buffersize As Integer, ByRef AddressVarNota As Integer, ByRef Status As Integer) As IntPtr
    Public Declare Function est_doAnalysisAllVars Lib "lib_est_analyze.dll" Alias "est_doAnalysisAllVars" (ByVal FileName As String, ByRef est_version As Integer, ByRef ArraySize As Integer, ByVal Nome As String, ByRef buffer As Byte, ByVal Buffersize As Integer, ByRef AddressVarNota As Integer, ByRef Status As Integer) As IntPtr
    Public Declare Sub est_clearAnalysisResult Lib "lib_est_analyze.dll" Alias "est_clearAnalysisResult" ()

    Private ElfDataPointer As IntPtr

    ''' <summary>
    ''' Working list of loaded symbols, with regular entries first and static ones after them. Tree
    ''' nodes built by CercaAQuestoLivelloTree store positions in this list, and Naviga2 reads it.
    ''' populateElfObjectElementsTree rewrites its names from "][" to "].SL[".
    ''' </summary>
    Private ListaVariabiliElfOriginali() As Dwarf_analyzer.ElfObjectType_ECT = {}
    ''' <summary>
    ''' Copy of the working list, made in LoadElfForValidation before the tree is built. VariableMap
    ''' values and the compact list refer to positions in this array.
    ''' </summary>
    Public ListaVariabiliElfOriginale() As Dwarf_analyzer.ElfObjectType_ECT = {}
    ''' <summary>
    ''' One entry per scalar symbol or per array run, built in LoadElfForValidation.
    ''' ArrayElementsCount and LastName track how many list entries were folded into each array
    ''' entry.
    ''' </summary>
    Public ListaVariabiliElfOriginaleCompatta() As ElfCompactObjectType_ECT = {}
    ''' <summary>
    ''' Parallel to ListaVariabiliElfOriginale: True where that entry opened a new compact entry.
    ''' </summary>
    Public ListaVariabiliElfOriginaleFirstArray() As Boolean
    Public ElfIsLoaded As Boolean = False

    ''' <summary>
    ''' Compact-list element. oggettobase is the first entry of the run, LastName the last entry
    ''' folded into it, and ArrayElementsCount the number of entries folded in, which stays 0 for a
    ''' name without brackets.
    ''' </summary>
    <Serializable>
    Public Structure ElfCompactObjectType_ECT
        Public oggettobase As Dwarf_analyzer.ElfObjectType_ECT
        Public LastName As String
        Public ArrayElementsCount As Integer
    End Structure

    ''' <summary>
    ''' Root of the navigation tree. CommonSubroutineForNaviga recreates it and
    ''' populateElfObjectElementsTree fills it; Naviga2 and DisplayCurrentTree read it.
    ''' </summary>
    Private MM_TREE As GenericObjectTree


    Private ReadOnly c34 As Char = Chr(34)
    ''' <summary>
    ''' Cache of the last lookup. LoadElfForValidation returns the stored content and address
    ''' without reloading when both file and symbol name match and the stored content is not empty.
    ''' </summary>
    Public MyElfoLetto As Boolean = False
    ''' <summary>
    ''' Set only after a successful load, so the cache never matches a file whose load failed.
    ''' </summary>
    Private MyNomeFileElfLetto As String = ""
    Public MyNomeVarDaIndividuare As String = ""
    Public MyVarDaIndividuare As String = ""
    Public MyAddressOfVarDaIndividuare As Long = 0
    ''' <summary>
    ''' True when the results must be read from the native pointer array. False when the in-process
    ''' analyzer or the external reader has already filled the list.
    ''' </summary>
    Private est_formatElfXml As Boolean = False

    ''' <summary>
    ''' Data held by each tree node. index is the list position of the member inside element 0, and
    ''' minOccurs and maxOccurs both hold the element count. offset is the number of list positions
    ''' between two consecutive elements, and arrayFlag tells whether the segment is indexed.
    ''' </summary>
    Public Structure OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
        Public NomeVariabile As String
        Public arrayFlag As Boolean
        Public index As Integer
        Public minOccurs As Integer
        Public maxOccurs As Integer
        Public offset As Integer
    End Structure

    ''' <summary>
    ''' Filled by Naviga2 with the entry found, its name and address, and the name and address of
    ''' the last element along the indexed segments of the path.
    ''' </summary>
    Public Structure ELFChildType
        Public Originale As Dwarf_analyzer.ElfObjectType_ECT
        Public NewName As String
        Public NewNameAddress As UInteger
        Public [LastName] As String
        Public [LastNameAddress] As UInteger
        Public [ArrayElementsCount] As Integer
    End Structure

    ''' <summary>
    ''' Runs the analysis in a separate reader process. The parameters travel as an XML DataSet
    ''' written into a named memory-mapped file. The reader writes a plain XML result back over the
    ''' parameter area and a deflated XML variable list into the second area. The reader's exit code
    ''' is returned, and a failure while parsing the returned XML turns the result into &amp;HFF.
    ''' </summary>
    Private Function DatiElfAttivo_Only_FormatoXLM(ByVal FileName As String _
                                     , ByVal List_ExcludedPrefixesList As List(Of String) _
                                     , ByVal useIncludedAddressRangesList As Boolean _
                                     , ByVal List_IncludedAddressRangesList As List(Of Dwarf_analyzer.AddressRange) _
                                     , ByVal NomeVarDaIndividuare As String _
                                     , ByRef p_ListaVariabiliElf() As Dwarf_analyzer.ElfObjectType_ECT _
                                     , ByRef p_IDsymbolAddress As Long _
                                     , ByRef p_IdSymbolcontent As String _
                                     ) As DWARF_ANALYSIS_RESULTCODE

        Dim resultCode As DWARF_ANALYSIS_RESULTCODE = &HFF


        Dim column As DataColumn
        Dim row As DataRow

        ' Create a DataSet 
        Dim dst = New DataSet
        ' The DataSet name becomes the root element of the XML sent to the reader.
        dst.DataSetName = "elf"

        Dim dtMainData = New DataTable()
        dtMainData.TableName = "MainData"

        column = New DataColumn("fileName", Type.GetType("System.String"))
        dtMainData.Columns.Add(column)

        column = New DataColumn("idSymbolName", Type.GetType("System.String"))
        dtMainData.Columns.Add(column)

        ' idSymbolAddress and idSymbolValue are sent empty and read back from the first MainData
        ' row after the reader has run.
        column = New DataColumn("idSymbolAddress", Type.GetType("System.Int64"))
        dtMainData.Columns.Add(column)

        column = New DataColumn("idSymbolValue", Type.GetType("System.String"))
        dtMainData.Columns.Add(column)

        column = New DataColumn("useIncludedAddressRangesList", Type.GetType("System.Boolean"))
        dtMainData.Columns.Add(column)

        column = New DataColumn("resultFileName", Type.GetType("System.String"))
        dtMainData.Columns.Add(column)

        row = dtMainData.NewRow()
        ' The reader runs in Bin, so it gets the file by its full local path.
        row("fileName") = LocalProgramPath(FileName)
        row("idSymbolName") = NomeVarDaIndividuare
        row("idSymbolAddress") = 0
        row("idSymbolValue") = ""
        row("useIncludedAddressRangesList") = useIncludedAddressRangesList
        row("resultFileName") = ""
        dtMainData.Rows.Add(row)

        dst.Tables.Add(dtMainData)


        ' One row per prefix. An empty list still writes this table's schema.
        Dim dtExcludedPrefixes As DataTable = New DataTable()
        dtExcludedPrefixes.TableName = "ExcludedPrefix"

        column = New DataColumn("prefix", Type.GetType("System.String"))
        dtExcludedPrefixes.Columns.Add(column)

        For Each ex In List_ExcludedPrefixesList
            row = dtExcludedPrefixes.NewRow()
            row("prefix") = ex
            dtExcludedPrefixes.Rows.Add(row)
        Next

        dst.Tables.Add(dtExcludedPrefixes)


        ' Ranges are stored as UInt32 columns, so each startAddress and endAddress must fit an
        ' unsigned 32-bit value when assigned to the row.
        Dim dtIncludedRanges As DataTable = New DataTable()
        dtIncludedRanges.TableName = "IncludedRange"

        column = New DataColumn("startAddress", Type.GetType("System.UInt32"))
        dtIncludedRanges.Columns.Add(column)

        column = New DataColumn("endAddress", Type.GetType("System.UInt32"))
        dtIncludedRanges.Columns.Add(column)

        For Each xr In List_IncludedAddressRangesList
            row = dtIncludedRanges.NewRow()
            row("startAddress") = xr.startAddress
            row("endAddress") = xr.endAddress
            dtIncludedRanges.Rows.Add(row)
        Next

        dst.Tables.Add(dtIncludedRanges)

        Dim sw = New StringWriter
        ' WriteSchema embeds the column types, so a DataSet reading this XML gets Int64, Boolean
        ' and UInt32 values back instead of plain strings.
        dst.WriteXml(sw, XmlWriteMode.WriteSchema)
        Dim xmlParameterStr As String = sw.ToString

        ' Code page 1252 is used here and when decoding the results, one byte per character, so
        ' Length is the byte count written at offset 0.
        Dim xmlParameters() As Byte = Encoding.GetEncoding(1252).GetBytes(xmlParameterStr)
        Dim xmlResults() As Byte = {}
        Dim readXmlResultEsito As Boolean = False
        Dim xmlResults_compressed() As Byte = {}


        ' Layout of the mapped file shared with TALDARIOReader.exe. Offset 0 holds an Int32 length
        ' and the XML bytes start at offset 4. The compressed result has its Int32 length at 20000
        ' and its data from 20004. The parameter XML must stay within 19996 bytes so it does not
        ' reach the compressed area.
        Dim mmapId As String = Environment.TickCount.ToString
        'elf reader's offsets in mmapped file
        Const datalength_offset As Integer = 0           'data length as Integer
        ' The tick count makes the map name differ between calls made at different milliseconds.
        ' Only this id is passed to the reader with -m.
        Const xmlData_offset As Integer = 4             'xmlData as Bytes array
        Dim datalengthCompressed_offset As Integer = 20000          'datalength_compressed as Integer
        Dim mmapSize As Integer = 30000000 '30 megabytes

        ' CreateNew throws if a map with this name already exists. The map lives only inside this
        ' Using block, so the results are read before it ends.
        Using mmf As MemoryMappedFile = MemoryMappedFile.CreateNew("_elfxml_" & mmapId & "_", mmapSize)
            Using viewAccessor As MemoryMappedViewAccessor = mmf.CreateViewAccessor()
                viewAccessor.Write(datalength_offset, xmlParameters.Length) 'offset 0 shall be used as Integer
                viewAccessor.WriteArray(Of Byte)(xmlData_offset, xmlParameters, 0, xmlParameters.Length)
                ' Arguments: -m the map id, -s the map size and -h the offset of the
                ' compressed-result header.
                Dim elfReaderParametersString As String = " -m" & mmapId & " -s" & mmapSize.ToString & " -h" & datalengthCompressed_offset.ToString
                resultCode = ExecProcess(Convert.ToString(GET_Directory_Installation_ECT("")) & "\Bin\TALDARIOReader.exe", elfReaderParametersString, True)

                ' Only an exit code of 0 leads to reading the map. An exception while reading or
                ' inflating is swallowed, and the parse step below then works on whatever arrays
                ' were filled.
                readXmlResultEsito = (resultCode = 0)
                If readXmlResultEsito Then
                    Try
                        ' The reader overwrites offset 0 with the result length, so the same
                        ' header slot serves both input and output.
                        Dim xmlDataLength As Integer = viewAccessor.ReadInt32(0)
                        Array.Resize(xmlResults, xmlDataLength)
                        viewAccessor.ReadArray(Of Byte)(xmlData_offset, xmlResults, 0, xmlResults.Length)

                        Dim compressedDataLength As Integer = viewAccessor.ReadInt32(datalengthCompressed_offset + 0)
                        Dim arrayInput As Byte() = New Byte() {}
                        Array.Resize(arrayInput, compressedDataLength)
                        viewAccessor.ReadArray(Of Byte)(datalengthCompressed_offset + 4, arrayInput, 0, arrayInput.Length)

                        ' DeflateStream reads raw deflate data. The inflated bytes are decoded
                        ' below as the XML holding the Variable table.
                        Using cDataInput As New MemoryStream(arrayInput)
                            Using cDataOutput As New MemoryStream
                                Using gzipstream As New System.IO.Compression.DeflateStream(cDataInput, System.IO.Compression.CompressionMode.Decompress)
                                    gzipstream.CopyTo(cDataOutput)
                                End Using
                                xmlResults_compressed = cDataOutput.ToArray
                            End Using
                        End Using
                    Catch ex As Exception
                    End Try
                End If
            End Using
        End Using
        If readXmlResultEsito Then
            Try

                ' The first MainData row carries the address and content of the symbol named in
                ' idSymbolName.
                Dim xmlResultStr As String = Encoding.GetEncoding(1252).GetString(xmlResults, 0, xmlResults.Length)
                Dim readXmlStringReader = New StringReader(xmlResultStr)
                dst = New DataSet
                dst.ReadXml(readXmlStringReader)

                row = dst.Tables("MainData").Rows(0)
                p_IDsymbolAddress = row("idSymbolAddress")
                p_IdSymbolcontent = row("idSymbolValue")

                Dim dst_comp = New DataSet
                Dim xmlResultStr_comp As String = Encoding.GetEncoding(1252).GetString(xmlResults_compressed, 0, xmlResults_compressed.Length)
                Dim readXmlStringReader_comp = New StringReader(xmlResultStr_comp)
                dst_comp.ReadXml(readXmlStringReader_comp)

                ' One list entry per Variable row. A missing table, column or bad conversion
                ' throws, and the catch turns the result into &HFF.
                ReDim p_ListaVariabiliElf(dst_comp.Tables("Variable").Rows.Count - 1)
                For counter = 0 To dst_comp.Tables("Variable").Rows.Count - 1
                    Dim varRow As DataRow = dst_comp.Tables("Variable").Rows(counter)

                    Dim SingleObject As Dwarf_analyzer.ElfObjectType
                    SingleObject.Name = varRow("name")
                    SingleObject.Address = varRow("address")
                    SingleObject.bitOffset = varRow("bitOffset")
                    SingleObject.bitSize = varRow("bitSize")
                    SingleObject.byteSize = varRow("byteSize")
                    SingleObject.flagBitValue = varRow("flagBitValue")
                    SingleObject.flagELFVarType = varRow("flagELFVarType")

                    SingleObject.flagStatic = varRow("flagStatic")
                    SingleObject.functionName = varRow("functionName")
                    SingleObject.moduleName = varRow("moduleName")

                    ' DaDll carries the raw symbol fields, and MyCleanName comes from the separate
                    ' cleanName column.
                    p_ListaVariabiliElf(counter).DaDll = SingleObject

                    p_ListaVariabiliElf(counter).MyCleanName = varRow("cleanName")
                Next

            Catch ex As Exception
                resultCode = &HFF
            End Try
        End If

        Return resultCode

    End Function

    ''' <summary>
    ''' In-process analysis used when CheckDev is set. A non-zero code from ELFReader.Load2 is
    ''' returned unchanged. Otherwise Dwarf_analyzer fills the list and the symbol outputs, and its
    ''' code is returned.
    ''' </summary>
    Private Function DatiElfAttivo_CheckDEV(ByVal FileName As String _
                                     , ByVal List_ExcludedPrefixesList As List(Of String) _
                                     , ByVal useIncludedAddressRangesList As Boolean _
                                     , ByVal List_IncludedAddressRangesList As List(Of Dwarf_analyzer.AddressRange) _
                                     , ByVal NomeVarDaIndividuare As String _
                                     , ByRef p_ListaVariabiliElf() As Dwarf_analyzer.ElfObjectType_ECT _
                                     , ByRef p_IDsymbolAddress As Long _
                                     , ByRef p_IdSymbolcontent As String _
                                     ) As DWARF_ANALYSIS_RESULTCODE
        Dim crr_IElf As IELF = Nothing
        Dim resultCode As DWARF_ANALYSIS_RESULTCODE = ELFReader.Load2(FileName, crr_IElf)
        If resultCode <> 0 Then
            Return resultCode
        End If


        Dim anal As New Dwarf_analyzer(FileName, crr_IElf, List_ExcludedPrefixesList, useIncludedAddressRangesList, List_IncludedAddressRangesList)
        resultCode = anal.Analyze(NomeVarDaIndividuare, p_ListaVariabiliElf, p_IDsymbolAddress, p_IdSymbolcontent)
        Return resultCode

    End Function
    ''' <summary>
    ''' Fills ListaVariabiliElfOriginali and, when NomeVarDaIndividuare is given, that symbol's
    ''' content and address. The in-process and external-reader routes fill the list directly. On
    ''' the native DLL route, the pointer results are filtered, renamed and split here into regular
    ''' and static entries. Error codes are shown in message boxes and become False.
    ''' </summary>
    Private Function DatiElfAttivo(ByVal FileName As String _
                                     , ByVal List_ExcludedPrefixesList As List(Of String) _
                                     , ByVal useIncludedAddressRangesList As Boolean _
                                     , ByVal List_IncludedAddressRangesList As List(Of Dwarf_analyzer.AddressRange) _
                                     , ByVal IDsymbol_YN As Boolean _
                                     , ByVal NomeVarDaIndividuare As String _
                                     , ByVal VarSize As Integer _
                                     , ByRef p_IdSymbolcontent As String _
                                     , ByRef p_IDsymbolAddress As Long _
                                     ) As Boolean
        Dim SymbolCount As Integer = Nothing
        Dim ResultPointer As IntPtr = Nothing
        Dim dwarf_version As Integer = Nothing
        Dim est_version As Integer = Nothing
        Dim resultCode As Integer = Nothing

        ' bufVar always has at least one element, so bufVar(0) can be passed by reference. With
        ' VarSize 0 it holds one byte and size 0 is passed.
        Dim size As Integer = VarSize

        Dim bufVar() As Byte
        If size = 0 Then
            ReDim bufVar(0)
        Else
            ReDim bufVar(size - 1)
        End If


        Dim AddressVarNota As Integer = Nothing

        Dim esttf As Boolean = False
        Dim jjjFile As FileStream = Nothing
        ' Only the first four bytes are read, to choose the route. An error opening or reading the
        ' file leaves esttf False, so the ELF route is taken.
        Try
            jjjFile = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Try
                Dim ff(3) As Byte
                jjjFile.Read(ff, 0, 4)
                ' A first byte of &H7F, the ELF magic start, keeps the ELF route, and the three
                ' bytes &H45 &H53 &H54 select the est_ library. Any other start also falls through
                ' to the ELF route.
                If ff(0) = &H7F Then '0x7f = 0b 01111111
                Else
                    If ff(0) = &H45 And ff(1) = &H53 And ff(2) = &H54 Then '45 53 54 
                        esttf = True
                    End If
                End If
            Catch ex As Exception
            End Try
            jjjFile.Close()
        Catch ex As Exception
        End Try
        est_formatElfXml = False
        If esttf Then
            est_formatElfXml = True
            Try
                ' The est_ route always reads its results through the pointer marshalling further
                ' down.
                ResultPointer = est_doAnalysisAllVars(FileName, est_version, SymbolCount, NomeVarDaIndividuare, bufVar(0), size, AddressVarNota, resultCode)
            Catch ex As Exception
                Return False
            End Try
        Else
            est_formatElfXml = False
            Dim resultCodeA As DWARF_ANALYSIS_RESULTCODE
            ' Both analyzers receive ListaVariabiliElfOriginali by reference and fill it, together
            ' with the symbol address and content.
            If CommonModuleAC.CheckDev Then
                resultCodeA = DatiElfAttivo_CheckDEV(FileName _
                                     , List_ExcludedPrefixesList _
                                     , useIncludedAddressRangesList _
                                     , List_IncludedAddressRangesList _
                                     , NomeVarDaIndividuare _
                                     , ListaVariabiliElfOriginali _
                                     , p_IDsymbolAddress _
                                     , p_IdSymbolcontent _
                                     )
            Else
                resultCodeA = DatiElfAttivo_Only_FormatoXLM(FileName _
                                                        , List_ExcludedPrefixesList _
                                                        , useIncludedAddressRangesList _
                                                        , List_IncludedAddressRangesList _
                                                        , NomeVarDaIndividuare _
                                                        , ListaVariabiliElfOriginali _
                                                        , p_IDsymbolAddress _
                                                        , p_IdSymbolcontent _
                                                        )


            End If


            ' Code 0 means the list is ready. Code 4 retries with the native DWARF library and
            ' reads its results through pointers. Any other code ends the load with False.
            Select Case resultCodeA
                Case 0
                    est_formatElfXml = False
                    ' Writes one comma-separated line per symbol (name, module, function, hex
                    ' address, size, type flag, static flag) next to the input file. The assembly
                    ' version forms the end of the file extension.
                    If CommonModuleAC.CheckDev Then
                        Dim a2l_Variables_List As New List(Of String)
                        a2l_Variables_List.Clear()


                        For ii = 0 To UBound(ListaVariabiliElfOriginali, 1)
                            a2l_Variables_List.Add(ListaVariabiliElfOriginali(ii).DaDll.Name & "," & ListaVariabiliElfOriginali(ii).DaDll.moduleName & "," & ListaVariabiliElfOriginali(ii).DaDll.functionName & ",0x" & Hex(ListaVariabiliElfOriginali(ii).DaDll.Address) & "," & ListaVariabiliElfOriginali(ii).DaDll.byteSize & "," & ListaVariabiliElfOriginali(ii).DaDll.flagELFVarType & "," & ListaVariabiliElfOriginali(ii).DaDll.flagStatic)
                        Next

                        Dim a2l_Variables_Report As String = DaListaAStringaAcapo(a2l_Variables_List)
                        Dim assembly As System.Reflection.Assembly = Me.[GetType]().Assembly
                        Dim AssemblyVersion = assembly.GetName().Version.ToString()

                        File.WriteAllText(Path.GetDirectoryName(FileName) & "\" & Path.GetFileNameWithoutExtension(FileName) & ".vardll_CS_" & AssemblyVersion, a2l_Variables_Report)
                    End If

                Case 4
                    est_formatElfXml = True
                    Try
                        ResultPointer = dwarf_doAnalysisAllVars(FileName, dwarf_version, SymbolCount, NomeVarDaIndividuare, bufVar(0), size, AddressVarNota, resultCode)
                    Catch ex As Exception
                        Return False
                    End Try
                Case Else
                    Return False
            End Select
        End If

        ' On the analyzer routes the list is already complete, so the symbol found is cached and
        ' True is returned without the checks below.
        If Not est_formatElfXml Then
            If NomeVarDaIndividuare <> "" Then
                MyNomeVarDaIndividuare = NomeVarDaIndividuare
                MyVarDaIndividuare = p_IdSymbolcontent
                MyAddressOfVarDaIndividuare = p_IDsymbolAddress
            End If
            MyElfoLetto = True
            Return True
        End If

        ' Native route: the symbol's bytes come from bufVar, decoded with code page 1252 and
        ' cleaned, and its address comes from AddressVarNota.
        If NomeVarDaIndividuare <> "" Then
            p_IdSymbolcontent = Space(VarSize)
            p_IdSymbolcontent = Encoding.GetEncoding(1252).GetString(bufVar, 0, VarSize)
            p_IdSymbolcontent = PULISCI_STRINGA(p_IdSymbolcontent, False)
            p_IDsymbolAddress = AddressVarNota

            Dim IncludeVarSymbol As Boolean = False
            ' With the range list enabled, the symbol is kept only when its address lies inside
            ' some inclusive range: 0x2000 is kept by 0x1000..0x2000 but 0x2001 is not. A rejected
            ' symbol clears the outputs and the cache.
            If Not useIncludedAddressRangesList Then
                IncludeVarSymbol = True
            Else
                For Each xr In List_IncludedAddressRangesList
                    If p_IDsymbolAddress >= xr.startAddress And p_IDsymbolAddress <= xr.endAddress Then
                        IncludeVarSymbol = True
                        Exit For
                    End If
                Next
            End If


            If IncludeVarSymbol Then
                MyNomeVarDaIndividuare = NomeVarDaIndividuare
                MyVarDaIndividuare = p_IdSymbolcontent
                MyAddressOfVarDaIndividuare = p_IDsymbolAddress
            Else
                p_IdSymbolcontent = ""
                p_IDsymbolAddress = Nothing
                MyNomeVarDaIndividuare = ""
                MyVarDaIndividuare = ""
                MyAddressOfVarDaIndividuare = 0
            End If

        End If
        ' The cache and outputs are set before the status below is checked, so a status from 1 to
        ' 6 returns False with MyElfoLetto already True.
        MyElfoLetto = True

        ' Statuses 1 to 6 are reported here and stop the load. 7 and any other code are reported
        ' at the end, after the list has been built.
        Select Case resultCode
            Case Is = 0
            Case Is = 1
                MsgBox("Error: " & resultCode & vbCrLf & "Null file name", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Is = 2
                MsgBox("Error: " & resultCode & vbCrLf & "Can't find file: " & FileName, MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Is = 3
                MsgBox("Error: " & resultCode & vbCrLf & "File " & FileName & " is empty", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Is = 4
                MsgBox("Error: " & resultCode & vbCrLf & "File " & FileName & " is corrupted", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Is = 5
                MsgBox("Error: " & resultCode & vbCrLf & "File " & FileName & " does not contain any section", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Is = 6
                MsgBox("Error: " & resultCode & vbCrLf & "File " & FileName & " does not contain any valid debug section", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
        End Select

        ' A success status with no symbols is still treated as an error.
        If SymbolCount = 0 Then
            MsgBox("Error: Status is ok but symbol count is 0.", MsgBoxStyle.Exclamation, "ELF analysis")
            Return False
        End If

        ' Receives SymbolCount pointers, one per ElfObjectType structure in native memory.
        Dim VarArray(SymbolCount - 1) As IntPtr

        System.Runtime.InteropServices.Marshal.Copy(ResultPointer, VarArray, 0, SymbolCount)

        'array of names not yet cleaned up (e.g. variable.arrayelement[0][0])
        Dim ListaVariabiliElf() As Dwarf_analyzer.ElfObjectType_ECT
        ReDim ListaVariabiliElf(-1)
        Dim ListaVariabiliElfSttc() As Dwarf_analyzer.ElfObjectType_ECT
        ReDim ListaVariabiliElfSttc(-1)
        ' Both lists are sized for every symbol. jj and jjJ track the last slot used in each, so
        ' trailing unused slots are never copied.
        ReDim ListaVariabiliElf(SymbolCount - 1)
        ReDim ListaVariabiliElfSttc(SymbolCount - 1)
        Dim jj As Integer = -1
        Dim jjJ As Integer = -1
        Dim PrevName As String = ""
        Dim prevallindex_Memory As Integer = 0
        Dim d_ect_index1 As Integer = 0
        ' Each symbol is copied out of native memory and filtered by address range and size. It is
        ' optionally renamed for _ECT groups and then placed in the regular or static list.
        For counter = 0 To SymbolCount - 1

            ' Copies the native structure into a managed value, so the native result can be
            ' cleared after the loop.
            Dim SingleObject As Dwarf_analyzer.ElfObjectType = System.Runtime.InteropServices.Marshal.PtrToStructure(VarArray(counter), GetType(Dwarf_analyzer.ElfObjectType))

            Dim IncludeVarSymbol As Boolean = False
            If Not useIncludedAddressRangesList Then
                IncludeVarSymbol = True
            Else
                For Each xr In List_IncludedAddressRangesList
                    If SingleObject.Address >= xr.startAddress And SingleObject.Address <= xr.endAddress Then
                        IncludeVarSymbol = True
                        Exit For
                    End If
                Next
            End If


            If IncludeVarSymbol Then
                'GLOBAL VARIABLES
                Dim bool_IntDouble_flagBitValue As Boolean = (SingleObject.byteSize = 8 And SingleObject.flagELFVarType = 3) 'float is seen as BigDecimal  not a simple  double
                ' Kept only when byteSize is positive, the symbol is not a bit field or is one
                ' covering whole bytes from bit 0, and it is not an 8-byte value of type 3. For
                ' example, byteSize 4 with bitOffset 0 and bitSize 32 is kept. bitOffset 3 and
                ' bitSize 1 with a non-zero flagBitValue is skipped.
                If (SingleObject.byteSize > 0 And (SingleObject.flagBitValue = 0 Or (SingleObject.bitOffset = 0 And SingleObject.bitSize = SingleObject.byteSize * 8))) And Not bool_IntDouble_flagBitValue Then
                    ' bit-offset = 0 And bit-size = byte-size x 8

                    If IDsymbol_YN Then

                        'example of SingleObject.Name:
                        'ECTWIDGET_transitionTable
                        'ECTWIDGET_transitionTable_ECT[0][1].x
                        'ECTWIDGET_transitionTable_ECT[0][2].y

                        If SingleObject.Name.Contains("_ECT") Then
                            ' A name with _ECT0[n] is renamed to _ECT[n], and n is remembered in
                            ' prevallindex_Memory; at n = 0 the text before the marker becomes
                            ' PrevName. Later _ECT1 and _ECT2 names with the same base continue
                            ' the numbering. Any name outside this pattern resets the state.
                            If Not SingleObject.Name.StartsWith("_ECT") Then
                                If SingleObject.Name.Contains("_ECT0[") Then
                                    Dim ect0Start As Integer = 0
                                    Dim ect0End As Integer = 0
                                    prevallindex_Memory = Val(EstrapolaStringaFraDelimitatoriSemplificato(SingleObject.Name, "_ECT0[", "]", ect0Start, ect0End)) 'variable index number
                                    SingleObject.Name = SingleObject.Name.Replace("_ECT0[", "_ECT[")
                                    If prevallindex_Memory = 0 Then
                                        PrevName = SingleObject.Name.Substring(0, ect0Start - 5 - 1)
                                    End If
                                ElseIf SingleObject.Name.Contains("_ECT1[") And prevallindex_Memory > 0 Then
                                    Dim ect1Start As Integer = 0
                                    Dim ect1End As Integer = 0
                                    d_ect_index1 = Val(EstrapolaStringaFraDelimitatoriSemplificato(SingleObject.Name, "_ECT1[", "]", ect1Start, ect1End)) 'variable index number
                                    Dim varnameString_2 As String = SingleObject.Name.Substring(0, ect1Start - 5 - 1)
                                    If PrevName = varnameString_2 Then
                                        ' Continues the numbering after the last _ECT0 index: with
                                        ' prevallindex_Memory 3, _ECT1[0] becomes _ECT[4] and
                                        ' _ECT1[2] becomes _ECT[6]. The new name is the base plus
                                        ' the bracket, so nothing after the original closing
                                        ' bracket is kept.
                                        SingleObject.Name = SingleObject.Name.Substring(0, ect1Start - 5 - 1) & "_ECT[" & Trim(Str(prevallindex_Memory + 1 + d_ect_index1)) & "]"
                                    Else
                                        ' A different base ends the group, and this name keeps its
                                        ' original form.
                                        prevallindex_Memory = 0
                                        d_ect_index1 = 0
                                        PrevName = ""
                                    End If
                                ElseIf SingleObject.Name.Contains("_ECT2[") And prevallindex_Memory > 0 And d_ect_index1 > 0 Then
                                    Dim ect2Start As Integer = 0
                                    Dim ect2End As Integer = 0
                                    Dim d_ect_index0 As Integer = Val(EstrapolaStringaFraDelimitatoriSemplificato(SingleObject.Name, "_ECT2[", "]", ect2Start, ect2End)) 'variable index number
                                    Dim varnameString_2 As String = SingleObject.Name.Substring(0, ect2Start - 5 - 1)

                                    If PrevName = varnameString_2 Then
                                        ' _ECT2 ignores its own index and counts on from the last
                                        ' _ECT1 value. After _ECT1[2] with prevallindex_Memory 3,
                                        ' the following _ECT2 entries become _ECT[7], _ECT[8] and
                                        ' so on.
                                        d_ect_index1 += 1
                                        SingleObject.Name = SingleObject.Name.Substring(0, ect2Start - 5 - 1) & "_ECT[" & Trim(Str(prevallindex_Memory + 1 + d_ect_index1)) & "]"
                                    Else
                                        prevallindex_Memory = 0
                                        d_ect_index1 = 0
                                        PrevName = ""
                                    End If

                                End If
                            Else
                                prevallindex_Memory = 0
                                d_ect_index1 = 0
                                PrevName = ""
                            End If
                        Else
                            prevallindex_Memory = 0
                            d_ect_index1 = 0
                            PrevName = ""
                        End If
                    End If


                    ' Static symbols go to their own list under a qualified name, while
                    ' MyCleanName keeps the unqualified one.
                    If SingleObject.flagStatic = 1 Then
                        'Static variable
                        jjJ = jjJ + 1
                        ListaVariabiliElfSttc(jjJ).MyCleanName = SingleObject.Name

                        ' The qualified name is STATIC_ plus the module with spaces turned into
                        ' underscores, then the function and the symbol, each after a dot when
                        ' non-empty. Module "my mod", function "f" and symbol "v" give
                        ' STATIC_my_mod.f.v.
                        Dim PADREDITUTTO = "STATIC_"
                        If SingleObject.moduleName <> "" Then
                            PADREDITUTTO &= Replace(SingleObject.moduleName, " ", "_")
                        End If
                        If SingleObject.functionName <> "" Then
                            PADREDITUTTO &= "." & SingleObject.functionName
                        End If
                        If SingleObject.Name <> "" Then
                            PADREDITUTTO &= "." & SingleObject.Name
                        End If
                        SingleObject.Name = PADREDITUTTO

                        ListaVariabiliElfSttc(jjJ).DaDll = SingleObject
                    Else
                        'NOT STATIC IS OK
                        jj = jj + 1
                        ListaVariabiliElf(jj).MyCleanName = SingleObject.Name
                        ListaVariabiliElf(jj).DaDll = SingleObject
                    End If

                Else
                    'not valid = not of byte() array of variable bitsize=bytesize*8 and bitOffset=0



                End If
            End If

        Next

        'clean area
        If esttf Then
            ' Clears the result of whichever native library produced it, after all structures have
            ' been copied out above.
            est_clearAnalysisResult()
        Else
            dwarf_clearAnalysisResult()
        End If


        ' Regular entries take positions 0..jj and static ones follow. With jj = 4 and jjJ = 1 the
        ' array has 7 slots, with static entries at 5 and 6. When nothing was kept both are -1 and
        ' the array is empty.
        ReDim ListaVariabiliElfOriginali(0 To jj + 1 + jjJ)
        Dim i As Integer
        For i = 0 To jj
            ListaVariabiliElfOriginali(i) = ListaVariabiliElf(i)
        Next

        For i = 0 To jjJ
            'static elements are appended after the regular ones
            ListaVariabiliElfOriginali(jj + 1 + i) = ListaVariabiliElfSttc(i)
        Next

        ' Status 7 still leaves the list built but returns False.
        Select Case resultCode
            Case Is = 0
                Return True
            Case Is = 7
                MsgBox("Custom error: " & resultCode & vbCrLf & "Can't find var " & NomeVarDaIndividuare, MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case Else
                MsgBox("Custom error: " & resultCode & vbCrLf & "Analyzer returned unrecognized error.", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Appends copies of the given rows to dtTarget and returns it. When the first row's column
    ''' count differs from the target, nothing is added. An empty array also returns the target
    ''' unchanged.
    ''' </summary>
    Public Function DataRowToDataTable(arrDataRow() As DataRow, dtTarget As DataTable) As DataTable
        If arrDataRow.Length > 0 Then
            If arrDataRow(0).ItemArray.Length <> dtTarget.Columns.Count Then
                Return dtTarget
            End If
        End If
        Dim dRow As DataRow = Nothing
        For Each dr As DataRow In arrDataRow
            dRow = dtTarget.NewRow
            dRow.ItemArray = dr.ItemArray
            dtTarget.Rows.Add(dRow)
        Next
        Return dtTarget
    End Function

    ''' <summary>
    ''' Returns False when validation is disabled and answers repeat requests from the cache.
    ''' Otherwise it reloads the file, rebuilds VariableMap and the compact list, and then builds
    ''' the navigation tree. ElfIsLoaded is set only when every step succeeds, and ArrayGroupingFlag
    ''' turns on the _ECT renaming in DatiElfAttivo.
    ''' </summary>
    Public Function LoadElfForValidation(ByVal AutomaticValidationIsEnabledFlag As Boolean,
                        ByVal NomeFileCompleto As String,
                        ByVal ExcludedPrefixesList As List(Of String),
                        ByVal useIncludedAddressRangesList As Boolean,
                        ByVal IncludedAddressRangesList As List(Of Dwarf_analyzer.AddressRange),
                        ByVal ArrayGroupingFlag As Boolean,
                        ByVal NomeVarDaIndividuare As String,
                        ByVal SizeVarDaIndividuare As Integer,
                       ByRef VarDaIndividuare As String,
                       ByRef AddressOfVarDaIndividuare As Long) As Boolean

        If Not AutomaticValidationIsEnabledFlag Then
            Return False
        End If

        ' Cache hit: the same name was already found with non-empty content in the same file. The
        ' stored values are returned, and neither the file nor the lists are reloaded.
        If MyElfoLetto And MyVarDaIndividuare <> "" And MyNomeVarDaIndividuare = NomeVarDaIndividuare And MyNomeFileElfLetto = NomeFileCompleto Then
            VarDaIndividuare = MyVarDaIndividuare
            AddressOfVarDaIndividuare = MyAddressOfVarDaIndividuare
            Return True
        End If

        ' The public lists are reset to one empty element, the tree root is recreated and the map
        ' is cleared before loading. A failed load therefore leaves this reset state instead of
        ' the previous file's data.
        ReDim ListaVariabiliElfOriginale(0)
        ReDim ListaVariabiliElfOriginaleFirstArray(0)
        ReDim ListaVariabiliElfOriginaleCompatta(0)
        CommonSubroutineForNaviga()
        Me.VariableMap.Clear() 'the searchable map (dictionary) is rebuilt while loading the elf
        Dim TimeElapsed As Long = My.Computer.Clock.TickCount

        Dim p_IDsymbolAddress As Long = TimeElapsed
        ' The name is recorded only after DatiElfAttivo succeeds, so the cache check above cannot
        ' match a failed file.
        MyNomeFileElfLetto = ""
        If Not DatiElfAttivo(NomeFileCompleto, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, ArrayGroupingFlag, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare) Then
            If ListaVariabiliElfOriginali.Length = 0 Then
                Return False
            End If
            Return False
        Else
            MyNomeFileElfLetto = NomeFileCompleto
        End If

        TimeElapsed = My.Computer.Clock.TickCount
        ' Sizes the public arrays to the loaded list. The compact list is trimmed at the end, once
        ' its entry count is known.
        ReDim ListaVariabiliElfOriginale(ListaVariabiliElfOriginali.Length - 1)
        ReDim ListaVariabiliElfOriginaleFirstArray(ListaVariabiliElfOriginali.Length - 1)
        ReDim ListaVariabiliElfOriginaleCompatta(ListaVariabiliElfOriginali.Length - 1)
        Array.Copy(ListaVariabiliElfOriginali, ListaVariabiliElfOriginale, ListaVariabiliElfOriginali.Length)

        ' pippo is the index of the last compact entry, -1 while none exists, and pluto walks the
        ' public list. Entries whose name is Nothing or already in VariableMap are skipped, so
        ' only the first of duplicate names is mapped and compacted.
        Dim pippo As Integer = -1
        For pluto = 0 To ListaVariabiliElfOriginale.Length - 1
            ListaVariabiliElfOriginaleFirstArray(pluto) = False
            If ListaVariabiliElfOriginale(pluto).DaDll.Name IsNot Nothing Then
                If Not VariableMap.ContainsKey(ListaVariabiliElfOriginale(pluto).DaDll.Name) Then 'build the searchable map (dictionary)
                    VariableMap.Add(ListaVariabiliElfOriginale(pluto).DaDll.Name, pluto)
                    ' Removing "][" merges multidimensional indices into one bracket, so a[0][1]
                    ' becomes a[01] and the zero test below covers every dimension at once.
                    Dim v As String = ListaVariabiliElfOriginale(pluto).DaDll.Name.Replace("][", "")
                    Dim offset As Integer = v.IndexOf("[")
                    If offset > -1 Then
                        Dim flagIsAnArray As Boolean = True
                        Do
                            Dim offsetsearch As Integer = v.IndexOf("]", offset)
                            If offsetsearch > -1 Then
                                ' An entry whose brackets are all zeros starts a new compact
                                ' entry. Any non-zero index counts toward the current one when it
                                ' belongs to the same array, otherwise it starts a new one. For
                                ' example, a[0][0], a[0][1] and a[1][0] give one entry with count
                                ' 3 and LastName a[1][0].
                                If v.Substring(offset + 1, offsetsearch - offset - 1) <> New String("0"c, offsetsearch - offset - 1) Then
                                    If pippo > -1 AndAlso NomeBaseArray(ListaVariabiliElfOriginaleCompatta(pippo).oggettobase.DaDll.Name) = NomeBaseArray(ListaVariabiliElfOriginale(pluto).DaDll.Name) Then
                                        flagIsAnArray = False
                                        ListaVariabiliElfOriginaleCompatta(pippo).ArrayElementsCount += 1
                                        ListaVariabiliElfOriginaleCompatta(pippo).LastName = ListaVariabiliElfOriginale(pluto).DaDll.Name
                                    End If
                                    Exit Do
                                End If
                            Else
                                ' A '[' without a closing ']' adds nothing to the compact list.
                                flagIsAnArray = False
                                Exit Do
                            End If
                            offset = v.IndexOf("[", offsetsearch)
                        Loop While offset > -1

                        ' When no non-zero index was found, or a non-zero index sits under a
                        ' different base name, a new compact entry starts with count 1.
                        If flagIsAnArray Then
                            pippo += 1
                            ListaVariabiliElfOriginaleCompatta(pippo).oggettobase = ListaVariabiliElfOriginale(pluto)
                            ListaVariabiliElfOriginaleCompatta(pippo).ArrayElementsCount = 1
                            ListaVariabiliElfOriginaleFirstArray(pluto) = True
                        End If
                    Else
                        ' A name without brackets gets a compact entry of its own, with
                        ' ArrayElementsCount left at 0.
                        pippo += 1
                        ListaVariabiliElfOriginaleCompatta(pippo).oggettobase = ListaVariabiliElfOriginale(pluto)
                        ListaVariabiliElfOriginaleFirstArray(pluto) = True
                    End If
                Else
                    'Duplicated variable name in ELF file
                End If
            Else
            End If
        Next
        ' Trims the compact list to the entries used; with pippo = -1 it becomes empty.
        ReDim Preserve ListaVariabiliElfOriginaleCompatta(pippo)

        Dim Elf_ok As Boolean = True
        Elf_ok = populateElfObjectElementsTree


        If Elf_ok Then ElfIsLoaded = True
        Return Elf_ok
    End Function


    ''' <summary>
    ''' Text before the first '[', or the whole name when there is none: a[2].b gives a.
    ''' </summary>
    Private Function NomeBaseArray(ByVal nome As String) As String
        Dim p As Integer = nome.IndexOf("[")
        If p > -1 Then Return nome.Substring(0, p)
        Return nome
    End Function

    ''' <summary>
    ''' Removes every bracket pair with its content, so a[12].b[3] gives a.b. The loop stops at the
    ''' first '[' whose ']' is missing or directly follows it, so a[] comes back unchanged.
    ''' </summary>
    Public Function EliminaContenutoQuadre(ByVal stringa As String) As String
        While InStr(stringa, "[") > 0
            Dim indexA = InStr(stringa, "[") + 1
            Dim indexB = InStr(indexA, stringa, "]") - 1
            If indexB >= indexA Then
                stringa = Left(stringa, indexA - 2) & Right(stringa, Len(stringa) - indexB - 1)
            Else
                Exit While
            End If
        End While
        Return stringa
    End Function

    ''' <summary>
    ''' Recreates MM_TREE with a root whose data is the MemoryMap marker (index -1, one occurrence).
    ''' DisplayCurrentTree skips this marker and Naviga2 matches it by name.
    ''' </summary>
    Private Sub CommonSubroutineForNaviga()
        Dim tmpID As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
        tmpID.NomeVariabile = "MemoryMap"
        tmpID.arrayFlag = False
        tmpID.index = -1
        tmpID.minOccurs = 1
        tmpID.maxOccurs = 1
        tmpID.offset = 0
        MM_TREE = New GenericObjectTree(tmpID, "MemoryMap")
    End Sub

    ''' <summary>
    ''' Rewrites each "][" to "].SL[" so every further index of a multidimensional array becomes its
    ''' own dotted level named SL; a[0][1] becomes a[0].SL[1]. It then builds the tree from list
    ''' position 0 under the MemoryMap node and returns True once the build finishes.
    ''' </summary>
    Private Function populateElfObjectElementsTree() As Boolean
        Dim TimeElapsed As Long = My.Computer.Clock.TickCount

        Dim i As Integer

        For i = 0 To UBound(ListaVariabiliElfOriginali, 1)

            Dim sOutput As String = ListaVariabiliElfOriginali(i).DaDll.Name
            SostituisciStringa(sOutput, "][", "].SL[")
            ListaVariabiliElfOriginali(i).DaDll.Name = sOutput
        Next

        CommonSubroutineForNaviga()
        i = 0

        Dim StartFromHere As String = ""
        CercaAQuestoLivelloTree_PER_DatiDaOldDllCheNonHannoInfoSuArray(StartFromHere, i, MM_TREE("MemoryMap"))

        Return True
    End Function


    ''' <summary>
    ''' Depth-first dump of the tree into sb. Each named node adds its full dotted path, and after
    ''' its children it adds its entry's hex start address and last byte address, start + byteSize -
    ''' 1 (&amp;H1000 with size 4 gives &amp;H1003). prefix grows by the node name for the children
    ''' and is trimmed back afterwards, so siblings see their parent's prefix.
    ''' </summary>
    Protected Sub DisplayCurrentTree(ByVal Branch As GenericObjectTree, ByRef prefix As String, ByRef finaladdress As UInteger, ByRef sb As System.Text.StringBuilder)
        Dim tmpData As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray

        Dim currPrefix As String = ""
        Dim currFinAddr As String = ""

        If Branch.Data IsNot Nothing Then
            tmpData = CType(Branch.Data, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)
            If tmpData.NomeVariabile <> "MemoryMap" Then
                If tmpData.NomeVariabile.Trim = "" Then
                Else
                    sb.Append(prefix & tmpData.NomeVariabile)
                    currFinAddr = ListaVariabiliElfOriginali(tmpData.index).DaDll.Address.ToString("X")
                    currPrefix = tmpData.NomeVariabile & "."
                    finaladdress = ListaVariabiliElfOriginali(tmpData.index).DaDll.Address + ListaVariabiliElfOriginali(tmpData.index).DaDll.byteSize - 1
                End If
            End If
        End If

        prefix &= currPrefix
        For Each key As String In Branch.Keys
            DisplayCurrentTree(Branch(key), prefix, finaladdress, sb)
        Next

        ' finaladdress is shared by reference, so a node without an entry of its own prints the
        ' value left by the last named node visited.
        If sb.ToString <> "" Then sb.Append(" " & currFinAddr & " " & finaladdress.ToString("X") & Environment.NewLine)

        If currPrefix.Length > 0 Then
            If prefix.Length = currPrefix.Length Then
                prefix = ""
            Else
                prefix = prefix.Substring(0, prefix.Length - currPrefix.Length)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Resolves a dotted path such as a[2].b to a position in ListaVariabiliElfOriginali. The tree
    ''' holds only element 0 of each array, so each level moves to the node for index 0 and
    ''' accumulates index times that node's offset. The sum is added to the final node's index.
    ''' IndiceBase is -1 when a segment is missing, an index is out of range, the brackets don't
    ''' match the node's arrayFlag, or the entry is a rejected float or larger than
    ''' SingleVarSizeLimit.
    ''' </summary>
    Public Sub Naviga2(ByVal CercaMi As String, ByVal NoFloat As Boolean, ByVal SingleVarSizeLimit As Integer _
                    , ByRef IndiceBase As Integer, ByRef StringaElemento As String _
                    , ByRef FiglioTrovato As ELFChildType)

        Dim returnoutofbounds As Boolean
        Dim m_Strin_Ultimo_Figlio_Trovato As String = ""

        StringaElemento = ""

        'for example MemoryMap.array[0].memberofarray1[1].memberofarray2[2]
        SostituisciStringa(CercaMi, "][", "].SL[")

        ' T3(0) is always MemoryMap, matching the root node; the path a[2].b gives {MemoryMap,
        ' a[2], b}.
        Dim T3() As String = Split("MemoryMap." & CercaMi, ".", , CompareMethod.Binary)

        Dim i As Integer = 1
        Dim indexStart As Integer
        Dim indexStringa As String = ""
        Dim indexStartA As Integer
        Dim indexStartB As Integer
        Dim NomeMM As String
        Dim currNomeStringa As String

        Dim addressAdder As Integer = 0
        Dim maxOccurs_parentMemory As UInteger = 0
        Dim temp8A As Boolean = False
        Dim temp8MM As Boolean = False

        IndiceBase = -1

        If MM_TREE Is Nothing Then
            Exit Sub
        End If


        If MM_TREE.Count > 0 Then
            Dim currStringa As String
            Dim prevStringa As String
            currStringa = T3(0)
            prevStringa = T3(1)
            NomeMM = currStringa
            ' indexStartA > -1 means the segment has a bracket. temp8A records this for the
            ' comparison with the node's arrayFlag.
            indexStringa = EstrapolaStringaFraDelimitatoriSemplificato(prevStringa, "[", "]", indexStartA, indexStartB)
            If indexStartA > -1 Then
                indexStart = CInt(Val(indexStringa))
                currNomeStringa = prevStringa.Remove(indexStartA - 1)
                temp8A = True
            Else
                indexStart = 0
                currNomeStringa = prevStringa
                temp8A = False
            End If

            Dim CurrentChild As New GenericObjectTree
            Dim subCurrentChild As New GenericObjectTree
            CurrentChild = MM_TREE("MemoryMap")

            If CurrentChild IsNot Nothing Then
                Dim RevPath As String = ""
                Do

                    Dim tmpMM As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                    tmpMM = CType(CurrentChild.Data, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)
                    ' The current node must carry the previous segment's name before its child is
                    ' looked up.
                    Dim strcmp As Integer = StrComp(tmpMM.NomeVariabile, NomeMM, CompareMethod.Binary)
                    If strcmp = 0 Then

                        IndiceBase = tmpMM.index
                        Dim footer As Boolean = False


                        ' RevPath builds the node key, such as a and then a[0].b for array a. The
                        ' [0] appended further down matches the keys the builder created from each
                        ' array's first element.
                        If RevPath <> "" Then
                            RevPath &= "." & currNomeStringa
                        Else
                            RevPath = currNomeStringa
                        End If

                        subCurrentChild = CurrentChild.FindNodeByUniqueIdentifier(RevPath) 'RevPath is the concatenated path of the searched node
                        If subCurrentChild IsNot Nothing Then
                            Dim tmpMM1 As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                            tmpMM1 = CType(subCurrentChild.Data, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)
                            Dim strcmp1 As Integer = StrComp(tmpMM1.NomeVariabile, currNomeStringa, CompareMethod.Binary)
                            If strcmp1 = 0 Then
                                maxOccurs_parentMemory = CUInt(tmpMM1.maxOccurs)
                                temp8MM = tmpMM1.arrayFlag

                                ' The index must be below the element count. offset times index is
                                ' added, so offset 2 with index 2 adds 4.
                                If indexStart < maxOccurs_parentMemory Then
                                    IndiceBase = tmpMM1.index

                                    Dim mah As Integer = tmpMM1.offset
                                    addressAdder += mah * indexStart
                                    footer = True
                                Else
                                    'OUT OF BOUNDS
                                End If
                            End If

                            If footer Then
                                If m_Strin_Ultimo_Figlio_Trovato.Length = 0 Then
                                    m_Strin_Ultimo_Figlio_Trovato = currNomeStringa
                                Else
                                    m_Strin_Ultimo_Figlio_Trovato &= "." & currNomeStringa
                                End If
                                ' LastName takes the highest index of each indexed segment: for
                                ' array a with 4 elements, a[2].b gives a[3].b.
                                If temp8MM Then
                                    m_Strin_Ultimo_Figlio_Trovato &= "[" & Trim(Str(maxOccurs_parentMemory - 1)) & "]"
                                End If
                                ' An out-of-range index, brackets on a plain segment or missing
                                ' brackets on an array segment stop the walk, and IndiceBase is
                                ' set to -1 at the end.
                                returnoutofbounds = indexStart < 0 Or indexStart > maxOccurs_parentMemory - 1 Or temp8A <> temp8MM
                                If i < UBound(T3, 1) And returnoutofbounds = False Then
                                    If temp8MM Then
                                        RevPath &= "[0]"
                                    End If
                                    NomeMM = currNomeStringa
                                    i += 1
                                    prevStringa = T3(i)

                                    indexStringa = EstrapolaStringaFraDelimitatoriSemplificato(prevStringa, "[", "]", indexStartA, indexStartB)
                                    If indexStartA > -1 Then
                                        indexStart = CInt(Val(indexStringa))
                                        currNomeStringa = prevStringa.Remove(indexStartA - 1)
                                        temp8A = True
                                    Else
                                        indexStart = 0
                                        currNomeStringa = prevStringa
                                        temp8A = False
                                    End If
                                    CurrentChild = subCurrentChild
                                Else
                                    ' Final position is the node's index plus the summed offsets.
                                    ' With a[0].b at position 10 and offset 2, a[2].b resolves to
                                    ' position 14.
                                    IndiceBase += addressAdder

                                    If IndiceBase > UBound(ListaVariabiliElfOriginali, 1) Then
                                        IndiceBase = -1
                                        Exit Do
                                    End If

                                    If NoFloat AndAlso ListaVariabiliElfOriginali(IndiceBase).DaDll.flagELFVarType = 3 Then
                                        'this is a float but it is not allowed to select float in the resource combo
                                        IndiceBase = -1
                                        Exit Do
                                    End If

                                    If ListaVariabiliElfOriginali(IndiceBase).DaDll.byteSize > SingleVarSizeLimit Then
                                        IndiceBase = -1
                                        Exit Do
                                    End If

                                    StringaElemento = ListaVariabiliElfOriginali(IndiceBase).DaDll.Name
                                    SostituisciStringa(StringaElemento, "].SL[", "][")
                                    SostituisciStringa(m_Strin_Ultimo_Figlio_Trovato, "].SL[", "][")

                                    FiglioTrovato.Originale = ListaVariabiliElfOriginali(IndiceBase)
                                    FiglioTrovato.NewName = StringaElemento
                                    FiglioTrovato.NewNameAddress = FiglioTrovato.Originale.DaDll.Address
                                    FiglioTrovato.LastName = m_Strin_Ultimo_Figlio_Trovato
                                    ' The last bracket index of LastName plus 1, or 1 when
                                    ' LastName doesn't end in a bracket.
                                    FiglioTrovato.ArrayElementsCount = GetArraySize_PER_DatiDaOldDllCheNonHannoInfoSuArray(m_Strin_Ultimo_Figlio_Trovato)

                                    ' A count of 0 points just past this entry. Otherwise the
                                    ' address assumes equal, consecutive elements: for a[1] at
                                    ' &H104 with byteSize 4 and LastName a[3], &H104 + (4 - 2) * 4
                                    ' gives &H10C.
                                    If FiglioTrovato.ArrayElementsCount = 0 Then
                                        FiglioTrovato.LastNameAddress = FiglioTrovato.NewNameAddress + FiglioTrovato.Originale.DaDll.byteSize
                                    Else
                                        FiglioTrovato.LastNameAddress = FiglioTrovato.NewNameAddress + (FiglioTrovato.ArrayElementsCount - GetArraySize_PER_DatiDaOldDllCheNonHannoInfoSuArray(StringaElemento)) * FiglioTrovato.Originale.DaDll.byteSize
                                    End If
                                    Exit Do
                                End If
                            Else
                                IndiceBase = -1
                                Exit Do
                            End If

                        Else
                            IndiceBase = -1
                            Exit Do
                        End If
                    End If
                Loop

                SostituisciStringa(m_Strin_Ultimo_Figlio_Trovato, "].SL[", "][")

            Else
                IndiceBase = -1
            End If
        Else
            IndiceBase = -1
        End If
        If returnoutofbounds Then
            IndiceBase = -1
        End If
    End Sub

    ''' <summary>
    ''' Recursive tree builder. From Puntatore on, it takes each entry whose name begins with
    ''' prefisso and adds a node for the first dotted segment; for a segment with children it
    ''' recurses with that segment plus a dot as the new prefix. An array run is added once, from
    ''' its first element, with the count taken from the last element's index and the offset from
    ''' the list distance to the first element whose index is 1 or more.
    ''' </summary>
    Public Sub CercaAQuestoLivelloTree_PER_DatiDaOldDllCheNonHannoInfoSuArray( _
                    ByVal prefisso As String _
                    , ByRef Puntatore As Integer _
                    , ByRef VariableTree As GenericObjectTree _
                                                            )

        Dim VarA As String = ""
        Dim VarB As String = ""
        Dim HavingChild As Boolean = False
        Dim ArrayVarName As String = ""
        Dim ArrayIndex As String = ""
        Dim flag1 As Integer = 0
        Dim flag2 As Integer = 0

        Dim i As Integer
        Dim MidPointerGlobal As Integer
        Dim MidPointerGlobalGiovane As Integer
        Dim midFlagManaged As Boolean
        Dim levelUp_GIOVANE As Integer
        Dim index As Integer
        Dim occurs As Integer
        Dim subindex As Integer

        ' The loop stops at the first entry outside the prefix, so entries sharing a prefix must
        ' be adjacent in the list.
        Dim CurrentTerminationPoint_GLOBALLEVEL As Integer = Puntatore
        For i = CurrentTerminationPoint_GLOBALLEVEL To UBound(ListaVariabiliElfOriginali, 1)
            VarA = ListaVariabiliElfOriginali(i).DaDll.Name
            index = i

            If VarA.StartsWith(prefisso) Then
                If Len(prefisso) = 0 Then
                    VarB = VarA
                Else
                    VarB = VarA.Substring(prefisso.Length, VarA.Length - prefisso.Length)
                End If

                'IDENTIFY PARENT
                HavingChild = VarB.IndexOf(".") > -1
                ' ArrayVarName gets the first dotted segment of the remainder, such as a[0] from
                ' a[0].b. The next extraction cuts it at '[' to leave a, and flag1 > 0 selects the
                ' array branch.
                EstrapolaStringaFraDelimitatori(1, "." & VarB & ".", ".", ".", ArrayVarName, flag1, flag2, False)

                MidPointerGlobalGiovane = i
                subindex = 0
                ArrayIndex = ArrayVarName
                EstrapolaStringaFraDelimitatori(1, "@" & ArrayVarName, "@", "[", ArrayVarName, flag1, flag2, False)
                If flag1 > 0 Then
                    Dim primaFoglia As String = ""
                    Dim secondaFoglia As String = ""
                    Dim stringaIndice As String = ""

                    midFlagManaged = True
                    levelUp_GIOVANE = i + 1
                    ' Scans forward over entries that begin with the prefix, the name and '['.
                    ' With a[0].x at 10, a[0].y at 11 and a[1].x at 12, the index at 12 is 1, so
                    ' subindex = 12 - 10 = 2. MidPointerGlobalGiovane ends on the run's last
                    ' entry.
                    For MidPointerGlobal = levelUp_GIOVANE To UBound(ListaVariabiliElfOriginali, 1)
                        If ListaVariabiliElfOriginali(MidPointerGlobal).DaDll.Name.IndexOf(prefisso & ArrayVarName & "[") = 0 Then
                            'look for the last element, to move the pointer of the outer loop
                            If subindex = 0 Then
                                primaFoglia = ListaVariabiliElfOriginali(MidPointerGlobal).DaDll.Name
                                secondaFoglia = primaFoglia.Substring(prefisso.Length)
                                EstrapolaStringaFraDelimitatori(1, secondaFoglia, "[", "]", stringaIndice, flag1, flag2, False)
                                occurs = CInt(stringaIndice) + 1
                                If occurs > 1 Then
                                    'distance between two elements of the array
                                    subindex = MidPointerGlobal - i
                                End If
                            End If

                            MidPointerGlobalGiovane = MidPointerGlobal
                        Else
                            Exit For
                        End If
                    Next
                    ' The element count is the last run entry's index plus 1, so a[3].y gives 4.
                    primaFoglia = ListaVariabiliElfOriginali(MidPointerGlobalGiovane).DaDll.Name
                    secondaFoglia = primaFoglia.Substring(prefisso.Length)
                    EstrapolaStringaFraDelimitatori(1, secondaFoglia, "[", "]", stringaIndice, flag1, flag2, False)
                    occurs = CInt(stringaIndice) + 1

                Else
                    ' Plain segment: the full segment name is restored, with one occurrence and
                    ' offset 0.
                    ArrayVarName = ArrayIndex
                    midFlagManaged = False
                    occurs = 1
                End If

                If HavingChild Then

                    Dim ggg As String = prefisso & ArrayVarName
                    Dim OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray

                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.NomeVariabile = ArrayVarName
                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.arrayFlag = midFlagManaged
                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.index = index
                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.minOccurs = occurs
                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.maxOccurs = occurs
                    OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.offset = subindex


                    ' The node key is the full prefix plus the bare name. A duplicate key is only
                    ' printed, and the existing node is used for the recursion.
                    If Not VariableTree.ContainsKey(ggg) Then
                        VariableTree.AddChild(OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar, ggg)
                    Else
                        SuperDebugPrint(ggg)
                    End If
                    ' Children are read from the first element's entries, with prefix a[0]., and i
                    ' is advanced by reference past them. The other elements are reached only
                    ' through the offset in Naviga2.
                    CercaAQuestoLivelloTree_PER_DatiDaOldDllCheNonHannoInfoSuArray( _
                        prefisso & ArrayIndex & "." _
                        , i _
                        , VariableTree(ggg) _
                                                                                  )
                    ' Jumps past the rest of the array run so its other elements add no nodes.
                    If i < MidPointerGlobalGiovane Then i = MidPointerGlobalGiovane


                Else
                    Dim ggg As String = prefisso & ArrayVarName
                    If midFlagManaged Then
                        Dim OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.NomeVariabile = ArrayVarName
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.arrayFlag = midFlagManaged
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.index = i
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.minOccurs = occurs
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.maxOccurs = occurs
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.offset = subindex
                        VariableTree.AddChild(OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar, ggg)
                    Else
                        Dim OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.NomeVariabile = ArrayVarName
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.arrayFlag = midFlagManaged
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.index = i
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.minOccurs = occurs
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.maxOccurs = occurs
                        OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar.offset = subindex
                        VariableTree.AddChild(OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray_localvar, ggg)
                    End If
                    ' For a leaf, the node's index is the current position, and the whole run is
                    ' skipped in one step.
                    i = MidPointerGlobalGiovane
                End If
            Else
                Exit For
            End If
        Next

        ' One before the stopping position, because the caller's Next adds one. If this loop
        ' stopped at 15, the caller resumes at 15.
        Puntatore = i - 1
    End Sub
    ''' <summary>
    ''' Element count from a name's last bracket, so x[5] gives 6. An empty name, a name not ending
    ''' in ']', or an empty bracket such as x[] gives 1.
    ''' </summary>
    Public Function GetArraySize_PER_DatiDaOldDllCheNonHannoInfoSuArray(ByVal StringaUltimoElemento As String) As Integer
        Dim bright_piecestr = Len(StringaUltimoElemento)
        If bright_piecestr = 0 Then Return 1
        If Right(StringaUltimoElemento, 1) <> "]" Then Return 1
        Dim starquadra As Integer = InStrRev(StringaUltimoElemento, "[")
        If starquadra > 0 And starquadra < bright_piecestr - 1 Then

            Dim indexvar As Integer = Val(Mid(StringaUltimoElemento, starquadra + 1, bright_piecestr - starquadra - 1))
            Return indexvar + 1

        End If
        Return 1
    End Function

#Region "IDisposable Support"

    Protected disposed As Boolean = False

    ''' <summary>
    ''' Marks the object disposed; the managed branch has nothing to release.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposed Then
            If disposing Then

            End If
        End If
        Me.disposed = True


    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
