' Packs a list of files into one tmem package and unpacks such a package into the temporary
' directory. WritePackage builds a record table, then an index with a name section and a folder
' section, then the raw file bytes, and appends a two-byte checksum. ReadPackage parses the same
' layout, checks the length and the checksum, and writes each file under the temporary directory.
' Both sides use 128-byte fixed-width name slots from PadFixedWidth and 4-byte integers in
' BitConverter byte order.
Imports System.IO
Imports CalneZa

Namespace Packaging
Module PackageFile

    Public SequenceNumber As Integer

    ''' <summary>
    ''' Crea il tmem con i file indicati
    ''' </summary>
    ''' <param name="strFileNames">Nomi da memorizzare per ogni file</param>
    ''' <param name="strFilePaths">Percorsi dei file da inserire</param>
    ''' <param name="strTmemFilename">Full path del tmem</param>
    ''' <remarks></remarks>
    Public Sub WritePackage(ByRef strFileNames() As String, ByRef strFilePaths() As String, ByRef strTmemFilename As String)

        Dim strItemTmp As String
        Dim nCntIdx As Integer
        Dim nCntNamOff As Integer
        Dim nCntConOff As Integer
        Dim nCntIdxOffTmp As Integer
        Dim nHdrOff As Integer
        Dim nNumFiles As Integer
        Dim nNumSecs As Integer
        Dim nOffsetDataFile As Integer
        Dim nSizeDataFile As Integer
        Dim nContor As Integer
        Dim aComplSize(1) As Byte
        Dim byDat(3) As Byte
        Dim byFN(127) As Byte
        Dim byFlNewIdx() As Byte
        Dim byFlNew() As Byte
        Dim byFlNewIdxComposed() As Byte
        Dim nRemSz As Integer
        Dim nTot As Integer

        ' The file count comes from strFilePaths, but strFileNames is indexed with the same
        ' counter later, so it needs at least as many entries.
        nNumFiles = UBound(strFilePaths) + 1
        nNumSecs = 2

        ' The index starts with a 20-byte header holding the section count and an offset and
        ' length for each of the two sections. Each section is a 4-byte type followed by 128 bytes
        ' per file. With two files, nCntIdx is 20, nCntNamOff and nCntConOff are 260 each, and
        ' nHdrOff is 540.
        nCntIdx = 4 + (8 * nNumSecs)
        nCntNamOff = 4 + (128 * nNumFiles)
        nCntConOff = 4 + (128 * nNumFiles)

        nHdrOff = nCntIdx + nCntNamOff + nCntConOff

        ' byFlNewIdx holds the whole index, and nCntIdxOffTmp is its write cursor, advanced after
        ' every copy.
        ReDim byFlNewIdx(0 To nHdrOff - 1)
        nCntIdxOffTmp = 0

        ' System sections memorizzate 
        ' N.sezioni 
        Call IntToBytes(nNumSecs, 4, byDat)
        ' ConstrainedCopy throws if the cursor runs past the end of the array, so nHdrOff must
        ' match exactly what is written.
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Inizio nomi
        Call IntToBytes(nCntIdx + 0, 4, byDat)
        ' Section offsets are relative to the start of the index, so the name section begins at
        ' 20, right after this header.
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Lunghezza nomi (blocco di nomi)
        Call IntToBytes(nCntNamOff, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Inizio cont
        Call IntToBytes(nCntIdx + nCntNamOff, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Lunghezza cont
        Call IntToBytes(nCntConOff, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Tipo record 1
        Call IntToBytes(1, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Inizializzazione prima section (nomi)
        For nContor = 0 To UBound(strFilePaths)
            ' Each slot holds the file name and extension taken from the path, padded or cut to
            ' 128 characters. Code page 1252 uses one byte per character, so every slot is exactly
            ' 128 bytes and the precomputed offsets hold.
            strItemTmp = PadFixedWidth(FileModule.GetFileAndExt(strFilePaths(nContor)), 128)
            byFN = System.Text.Encoding.GetEncoding(1252).GetBytes(strItemTmp)
            ' Dispongo nell'idx i nomi dei file
            Array.ConstrainedCopy(byFN, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byFN) + 1)
            nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byFN) + 1)
        Next nContor

        ' Tipo record 2
        Call IntToBytes(2, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Inizializzazione contenuti
        For nContor = 0 To UBound(strFilePaths)
            ' The second section stores strFileNames in the same slot layout. ReadPackage reads it
            ' back into strFileNames and uses each entry as the subfolder of the matching file.
            strItemTmp = PadFixedWidth(strFileNames(nContor), 128)
            byFN = System.Text.Encoding.GetEncoding(1252).GetBytes(strItemTmp)
            ' Dispongo nell'idx i nomi dei file
            Array.ConstrainedCopy(byFN, 0, byFlNewIdx, nCntIdxOffTmp, UBound(byFN) + 1)
            nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byFN) + 1)
        Next nContor

        ' Inizializzazione dati files allegati
        nRemSz = 4 + (8 * (nNumFiles + 1))
        ' The record table is a 4-byte count plus an offset/length pair for the index and for each
        ' file, so two files give 4 + 8 * 3 = 28 bytes.
        ReDim byFlNew(0 To nRemSz - 1)
        nCntIdxOffTmp = 0

        ' Num record
        Call IntToBytes(nNumFiles + 1, 4, byDat)
        ' The count is files + 1 because entry 0 describes the index, and ReadPackage derives the
        ' file count as this value minus 1.
        Array.ConstrainedCopy(byDat, 0, byFlNew, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Lunghezza record
        Call IntToBytes(nRemSz, 4, byDat)
        ' Entry 0 says the index starts right after the table, at offset nRemSz, and is nHdrOff
        ' bytes long.
        Array.ConstrainedCopy(byDat, 0, byFlNew, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' Lunghezza record file system
        Call IntToBytes(nHdrOff, 4, byDat)
        Array.ConstrainedCopy(byDat, 0, byFlNew, nCntIdxOffTmp, UBound(byDat) + 1)
        nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

        ' File data follows the table and the index back to back. With the example sizes, the
        ' first file starts at 28 + 540 = 568 and the next at 568 plus the first file's length.
        nOffsetDataFile = nRemSz + nHdrOff
        For nContor = 0 To UBound(strFilePaths)
            ' The offsets here come from FileLen, while the copy below reads the same paths in the
            ' same order with ReadAllBytes, so both must see the same lengths for the table to
            ' match the data.
            nSizeDataFile = CInt(FileLen(strFilePaths(nContor)))
            Call IntToBytes(nOffsetDataFile, 4, byDat)
            Array.ConstrainedCopy(byDat, 0, byFlNew, nCntIdxOffTmp, UBound(byDat) + 1)
            nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

            Call IntToBytes(nSizeDataFile, 4, byDat)
            Array.ConstrainedCopy(byDat, 0, byFlNew, nCntIdxOffTmp, UBound(byDat) + 1)
            nCntIdxOffTmp = nCntIdxOffTmp + (UBound(byDat) + 1)

            nOffsetDataFile = nOffsetDataFile + nSizeDataFile
            ' nTot adds up all data lengths to size the final buffer.
            nTot = nTot + nSizeDataFile
        Next nContor

        nCntIdxOffTmp = 0
        ' The final buffer holds the table, the index and the file data, in the order ReadPackage
        ' expects.
        ReDim byFlNewIdxComposed((nRemSz + nHdrOff + nTot) - 1)
        ' Sezione record
        Array.ConstrainedCopy(byFlNew, 0, byFlNewIdxComposed, nCntIdxOffTmp, nRemSz)
        nCntIdxOffTmp = nCntIdxOffTmp + nRemSz
        ' Sezione idx
        Array.ConstrainedCopy(byFlNewIdx, 0, byFlNewIdxComposed, nCntIdxOffTmp, nHdrOff)
        nCntIdxOffTmp = nCntIdxOffTmp + nHdrOff

        ' Dati dei file
        For nContor = 0 To UBound(strFilePaths)
            Dim byTmp() As Byte
            byTmp = My.Computer.FileSystem.ReadAllBytes(strFilePaths(nContor))
            nSizeDataFile = UBound(byTmp) + 1
            Array.ConstrainedCopy(byTmp, 0, byFlNewIdxComposed, nCntIdxOffTmp, nSizeDataFile)
            nCntIdxOffTmp = nCntIdxOffTmp + nSizeDataFile
        Next nContor

        ' Calcolo checksum
        Dim nCkSumTmp As Integer = 0
        ' The checksum is the sum of every byte, kept to 16 bits. For example, bytes FF and 02
        ' give 0x101.
        For nContor = 0 To UBound(byFlNewIdxComposed)
            nCkSumTmp = (nCkSumTmp + byFlNewIdxComposed(nContor)) And &HFFFF
        Next nContor

        Call IntToBytes(nCkSumTmp, 4, byDat)
        ' Only the two low bytes are kept, so 0x101 is written as 01 01 in little-endian order.
        Array.ConstrainedCopy(byDat, 0, aComplSize, 0, 2)

        ' The package body is written first, replacing any existing file, and then the checksum is
        ' appended. The total size is table + index + data + 2, which is what ReadPackage checks.
        My.Computer.FileSystem.WriteAllBytes(strTmemFilename, byFlNewIdxComposed, False)
        My.Computer.FileSystem.WriteAllBytes(strTmemFilename, aComplSize, True)
    End Sub

    ''' <summary>
    ''' Porta la stringa alla lunghezza indicata, troncandola eventualmente
    ''' alla sua destra, o riempiendola alla sua destra con spazi
    ''' </summary>
    ''' <param name="strData"></param>
    ''' <param name="nLen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PadFixedWidth(ByVal strData As String, ByVal nLen As Integer) As String

        Dim strCurLine As String

        ' Appending nLen spaces and then taking nLen characters both pads and truncates: "AB" with
        ' 4 gives "AB  ", and "ABCDEF" gives "ABCD".
        strCurLine = Left(strData & Space(nLen), nLen)
        PadFixedWidth = strCurLine
    End Function

    ''' <summary>
    ''' Ottiene da nVal la sua rappresentazione binaria
    ''' </summary>
    ''' <param name="nVal"></param>
    ''' <param name="nLen"></param>
    ''' <param name="byDat"></param>
    ''' <remarks></remarks>
    Public Sub IntToBytes(ByVal nVal As Integer, ByVal nLen As Integer, ByRef byDat() As Byte)

        ' byDat is replaced by a new 4-byte array in BitConverter order, so callers copy
        ' UBound(byDat) + 1 = 4 bytes.
        byDat = BitConverter.GetBytes(nVal)

    End Sub

    ''' <summary>
    ''' Espande il tmem
    ''' </summary>
    ''' <param name="fo"></param>
    ''' <param name="strTmemFilename"></param>
    ''' <param name="strFileNames"></param>
    ''' <param name="strPaths"></param>
    ''' <param name="strTmemDeltaFolderRealMode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadPackage(ByVal fo As Form, ByVal strTmemFilename As String, ByRef strFileNames() As String, ByRef strPaths() As String,
    ByRef strTmemDeltaFolderRealMode As String) As Boolean

        Dim lNumFiles As Integer
        Dim nNumSections As Integer
        Dim lBkPtr As Integer
        Dim lRep As Integer
        Dim nCid As Integer
        Dim nNumItem As Integer
        Dim nNumOffsetsArr() As Integer
        Dim nNumLenghtsArr() As Integer
        Dim nRecOffsetsArr() As Integer
        Dim nRecLengthsArr() As Integer
        Dim sName As String
        Dim byLV(3) As Byte
        Dim byFN(127) As Byte
        Dim nRecTyp As Integer
        Dim byCkSumData() As Byte
        Dim byFileData() As Byte
        Dim byFileContent() As Byte
        Dim nCkSum As Integer
        Dim nCkSumCalc As UShort
        Dim nCkSumFile As UShort
        Dim nExpectedLen As Integer
        Dim sDestNames() As String
        Dim nLen As Integer

        ' Any runtime error, such as an offset or length pointing past the end of the file, jumps
        ' to L3, and the function returns False.
        On Error GoTo L3
        ReadPackage = False

        lBkPtr = 0
        byFileContent = My.Computer.FileSystem.ReadAllBytes(strTmemFilename)

        nLen = UBound(byFileContent) + 1
        '- - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -
        nNumSections = BitConverter.ToInt32(byFileContent, lBkPtr)
        ' Len of an Integer is 4, so the pointer moves one field at a time. The first field is the
        ' record-table count, files + 1.
        lBkPtr = lBkPtr + Len(nNumSections)

        ReDim nNumOffsetsArr(0 To nNumSections - 1)
        ReDim nNumLenghtsArr(0 To nNumSections - 1)

        ' Entry 0 is the index, so a count below 2 means there are no files, and the function
        ' returns False without a message.
        lNumFiles = nNumSections - 1
        If lNumFiles >= 1 Then
            ReDim strPaths(0 To lNumFiles - 1)
            ReDim sDestNames(0 To lNumFiles - 1)
            ReDim strFileNames(0 To lNumFiles - 1)

            nNumOffsetsArr(0) = BitConverter.ToInt32(byFileContent, lBkPtr)
            lBkPtr = lBkPtr + Len(nNumOffsetsArr(0))
            nNumLenghtsArr(0) = BitConverter.ToInt32(byFileContent, lBkPtr)
            lBkPtr = lBkPtr + Len(nNumLenghtsArr(0))

            For nCid = 1 To lNumFiles
                nNumOffsetsArr(nCid) = BitConverter.ToInt32(byFileContent, lBkPtr)
                lBkPtr = lBkPtr + Len(nNumOffsetsArr(nCid))
                nNumLenghtsArr(nCid) = BitConverter.ToInt32(byFileContent, lBkPtr)
                lBkPtr = lBkPtr + Len(nNumLenghtsArr(nCid))
            Next nCid

            ' Lunghezza attesa: fine dell'ultimo file + 2 byte di checksum
            nExpectedLen = nNumOffsetsArr(lNumFiles) + nNumLenghtsArr(lNumFiles) + 2
            ' The last file's offset plus its length plus 2 checksum bytes must equal the file
            ' size. For example, a last file at 568 with 100 bytes requires 670 bytes. A mismatch
            ' shows a message and returns False.
            If nLen <> nExpectedLen Then
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 171, Nothing)
            Else
                lBkPtr = nExpectedLen - 2
                ' The stored checksum is the last two bytes. The sum below covers every byte
                ' before them, as WritePackage computed it.
                nCkSumFile = BitConverter.ToUInt16(byFileContent, lBkPtr)

                ReDim byCkSumData(0 To nExpectedLen - 2 - 1)
                lBkPtr = 0
                System.Array.ConstrainedCopy(byFileContent, lBkPtr, byCkSumData, 0, UBound(byCkSumData) + 1)

                ' Calcolo checksum
                nCkSum = 0
                For nCid = 0 To UBound(byCkSumData)
                    nCkSum = (nCkSum + byCkSumData(nCid)) And &HFFFF
                Next nCid
                Call IntToBytes(nCkSum, 4, byLV)
                ' The 16-bit sum is turned into a UShort from its first two bytes so it can be
                ' compared with the stored value.
                nCkSumCalc = BitConverter.ToUInt16(byLV, 0)

                If nCkSumFile <> nCkSumCalc Then
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 172, Nothing)
                Else
                    ' Tabella dei record
                    lBkPtr = nNumOffsetsArr(0)
                    ' The index begins with its own section count and offset/length pairs. Each
                    ' section offset is relative to the index start and is added to it below.
                    nNumItem = BitConverter.ToInt32(byFileContent, lBkPtr)
                    lBkPtr = lBkPtr + Len(nNumItem)

                    ReDim nRecOffsetsArr(0 To nNumItem - 1)
                    ReDim nRecLengthsArr(0 To nNumItem - 1)

                    For nCid = 0 To nNumItem - 1
                        nRecOffsetsArr(nCid) = BitConverter.ToInt32(byFileContent, lBkPtr)
                        lBkPtr = lBkPtr + Len(nRecOffsetsArr(nCid))
                        nRecLengthsArr(nCid) = BitConverter.ToInt32(byFileContent, lBkPtr)
                        lBkPtr = lBkPtr + Len(nRecLengthsArr(nCid))
                    Next nCid

                    For nCid = 0 To nNumItem - 1
                        ' Each section begins with a 4-byte type: 1 holds file names and 2 holds
                        ' destination folders. Any other type is skipped.
                        lBkPtr = nNumOffsetsArr(0) + nRecOffsetsArr(nCid)
                        nRecTyp = BitConverter.ToInt32(byFileContent, lBkPtr)
                        lBkPtr = lBkPtr + Len(nRecTyp)
                        Select Case nRecTyp
                            Case (1)
                                ' Nomi dei file
                                For lRep = 0 To lNumFiles - 1
                                    System.Array.ConstrainedCopy(byFileContent, lBkPtr, byFN, 0, UBound(byFN) + 1)
                                    lBkPtr = lBkPtr + UBound(byFN) + 1
                                    sName = PadFixedWidth("", 128)
                                    sName = System.Text.Encoding.GetEncoding(1252).GetString(byFN).Trim()

                                    Dim sTmpExt As String
                                    Dim sPkgExt As String

                                    sTmpExt = Path.GetExtension(sName).Trim()
                                    sPkgExt = Path.GetExtension(strTmemFilename)
                                    ' The package extension can force the file extension. In an
                                    ' .HDP package, a name not ending in .HDR keeps its old
                                    ' extension inside the name, so DATA.BIN becomes DATA_BIN.HDR.
                                    ' A .CRP package does the same with .CPT, and other package
                                    ' extensions keep names as stored.
                                    Select Case sPkgExt
                                        Case ("." + "HDP")
                                            If Not (sTmpExt = ".HDR") Then
                                                Dim sFileNameTmp As String

                                                sFileNameTmp = Path.GetFileNameWithoutExtension(sName) & Replace(sTmpExt, ".", "_") & ".HDR"
                                                sName = sFileNameTmp
                                            End If

                                        Case ("." + "CRP")
                                            If Not (sTmpExt = ".CPT") Then
                                                Dim sFileNameTmp As String

                                                sFileNameTmp = Path.GetFileNameWithoutExtension(sName) & Replace(sTmpExt, ".", "_") & ".CPT"
                                                sName = sFileNameTmp
                                            End If

                                    End Select

                                    sDestNames(lRep) = Trim(sName)
                                    StringModule.SostituisciStringa(sDestNames(lRep), "\\", "\")

                                Next lRep
                            Case (2)
                                ' Cartelle di destinazione
                                If Not (nRecLengthsArr(nCid) = 4 + (128 * lNumFiles)) Then

                                    If (nRecLengthsArr(nCid) = 132) Then
                                        ' Una sola cartella per tutti i file
                                        System.Array.ConstrainedCopy(byFileContent, lBkPtr, byFN, 0, UBound(byFN) + 1)
                                        lBkPtr = lBkPtr + UBound(byFN)
                                        sName = PadFixedWidth("", 128)
                                        sName = System.Text.Encoding.GetEncoding(1252).GetString(byFN)
                                        For lRep = 0 To lNumFiles - 1
                                            strFileNames(lRep) = Trim(sName)
                                        Next lRep
                                    Else
                                        ReDim sDestNames(0)
                                        ReDim strFileNames(0)
                                        Exit Function
                                    End If
                                Else
                                    For lRep = 0 To lNumFiles - 1
                                        System.Array.ConstrainedCopy(byFileContent, lBkPtr, byFN, 0, UBound(byFN) + 1)
                                        lBkPtr = lBkPtr + UBound(byFN) + 1
                                        sName = PadFixedWidth("", 128)
                                        sName = System.Text.Encoding.GetEncoding(1252).GetString(byFN)
                                        strFileNames(lRep) = Trim(sName)
                                    Next lRep
                                End If

                        End Select
                    Next nCid

                    ' Estrazione dei file
                    For nCid = 1 To lNumFiles

                        lBkPtr = nNumOffsetsArr(nCid)

                        ' Each file's bytes are copied using its entry from the record table,
                        ' entries 1 to lNumFiles.
                        ReDim byFileData(0 To nNumLenghtsArr(nCid) - 1)

                        System.Array.ConstrainedCopy(byFileContent, lBkPtr, byFileData, 0, UBound(byFileData) + 1)
                        lBkPtr = lBkPtr + UBound(byFileData)

                        Dim sDestDir As String
                        ' An empty folder name sends the file to a fixed default subfolder of the
                        ' temporary directory. Doubled backslashes are collapsed in the built
                        ' paths.
                        If Not (strFileNames(nCid - 1) = "") Then
                            sDestDir = Replace(FileModule.GetTemporaryDirectory() & "\" & strFileNames(nCid - 1), "\\", "\")
                        Else
                            sDestDir = Replace(FileModule.GetTemporaryDirectory() & "\HDPCRPDefaultWorkingDirectory", "\\", "\")
                        End If
                        strPaths(nCid - 1) = Replace(sDestDir & "\" & sDestNames(nCid - 1), "\\", "\")
                        ' The final path must resolve inside the temporary directory. If a name
                        ' with .. climbs out, extraction stops and returns False, leaving earlier
                        ' files already written.
                        If Not IsPathInsideFolder(FileModule.GetTemporaryDirectory(), strPaths(nCid - 1)) Then
                            Exit Function
                        End If

                        ' The folder is created before writing, and WriteAllBytes with False
                        ' replaces any existing file.
                        FileModule.SafeMakeDir(sDestDir)

                        My.Computer.FileSystem.WriteAllBytes(strPaths(nCid - 1), byFileData, False)

                    Next nCid

                    ' Reached only after every file has been written.
                    ReadPackage = True
                End If
            End If
        End If

L3:

    End Function

    ''' <summary>
    ''' Both paths are made absolute. The base gets a trailing separator so C:\Temp does not match
    ''' C:\TempX\a, and the path must be strictly longer, so the base itself fails. The comparison
    ''' ignores case. For example, C:\Temp\..\x.bin resolves to C:\x.bin and fails.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal strBase As String, ByVal strPath As String) As Boolean

        Dim strBaseFull As String = Path.GetFullPath(Replace(strBase & "\", "\\", "\"))
        If Not strBaseFull.EndsWith(Path.DirectorySeparatorChar) Then strBaseFull = strBaseFull & Path.DirectorySeparatorChar
        Dim strPathFull As String = Path.GetFullPath(strPath)
        Return strPathFull.Length > strBaseFull.Length AndAlso strPathFull.StartsWith(strBaseFull, StringComparison.OrdinalIgnoreCase)

    End Function

End Module
End Namespace
