' Writes the log held by a LoggerPartClass as an MDF 3.30 file. The file has an identification
' block, an HD header and a TX comment, then one DG with one CG. That CG holds a master time CN
' followed by one CN per row of Parteo.Channels, their CC conversions and per-channel TX and CE
' blocks. After those come the data records, copied through a temporary file, and an optional TR
' trigger block. Every block is first built in memory. Each write helper advances the shared
' bytesOffset counter, so bytesOffset tracks the absolute file position of the next byte as long
' as blocks are built in the same order Write emits them. Builders record where their empty link
' fields sit, and Write later fills each link with the offset of a block built after it, either
' inside a pending buffer or by seeking in the output file.
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports ECTSCLibrary2
Imports CalneZa

Namespace MelriZa
Public Class MDFWriter
    Dim NomeFile As String
    Dim TestoIntestazione As String
    ''' <summary>
    ''' Only decides the master time channel's unit: "s" when positive, "index" otherwise.
    ''' </summary>
    Dim MyDurata As Double
    Dim Parteo As LoggerPartClass
    ''' <summary>
    ''' Running absolute file offset. It is reset at the start of Write and advanced by every
    ''' StringInBuffer/NumberInBuffer call and by explicit skips, so a position captured before a
    ''' placeholder is written is that placeholder's offset in the finished file.
    ''' </summary>
    Private bytesOffset As UInt32 = 0

    ''' <summary>
    ''' Absolute positions of still-zero UInt32 link fields, captured while the HD, DG, CG, CN and
    ''' TR blocks are built. Write stores a four-byte block offset at each one.
    ''' </summary>
    Dim OffsetIdDG1 As UInt32
    Dim OffsetIdTX1 As UInt32
    Dim OffsetProgramBlock As UInt32
    Dim IdCN1 As UInt32
    Dim OffsetIdCG1 As UInt32
    Dim OffsetIdTR0 As UInt32
    Dim OffsetIdDG2 As UInt32
    Dim IdCN2 As UInt32
    Dim OffsetIdCN1 As UInt32
    ''' <summary>
    ''' Next-CN link position of the most recently built CN. Every CreateChannelBlockBuffer call
    ''' overwrites it, which is how Write chains each CN to the one built after it.
    ''' </summary>
    Dim IdCN3 As UInt32
    ''' <summary>
    ''' CC link position of the master time CN, which has no row index and so no slot in
    ''' OffsetIdCC2.
    ''' </summary>
    Dim IdCC3 As UInt32
    ''' <summary>
    ''' Per-row link positions, indexed by channel row. Write sizes them to the row count before any
    ''' CN is built, because CreateChannelBlockBuffer stores into them by index.
    ''' </summary>
    Dim OffsetIdCC2() As UInt32
    Dim OffsetIdTX3() As UInt32
    Dim OffsetIdTX4() As UInt32
    Dim OffsetIdCE() As UInt32
    Dim OffsetIdTR1 As UInt32

    ''' <summary>
    ''' Only stores its arguments, and nothing touches the file here. A Nothing header becomes an
    ''' empty string so the TX builder can Trim it.
    ''' </summary>
    Friend Sub New(filename As String, Intestazione As String, Durata As Double, Parteo As LoggerPartClass)
        bytesOffset = 0
        Me.NomeFile = filename
        If Intestazione Is Nothing Then
            Me.TestoIntestazione = ""
        Else
            Me.TestoIntestazione = Intestazione
        End If
        MyDurata = Durata
        Me.Parteo = Parteo
    End Sub

    ''' <summary>
    ''' Returns True once the whole file is written and False if any step throws, with the exception
    ''' swallowed. Names longer than 31 characters go into ReducedNames, and units longer than 19
    ''' into ReducedUnits, before being cut.
    ''' </summary>
    Public Function Write(ByRef ReducedNames As List(Of String), ByRef ReducedUnits As List(Of String)) As Boolean
        Write = False
        Try
            ' Restarting from zero lets the same instance write again; all recorded link positions
            ' are rebuilt from this value.
            bytesOffset = 0

            Array.Resize(OffsetIdCC2, Parteo.Channels.Rows.Count)
            Array.Resize(OffsetIdTX3, Parteo.Channels.Rows.Count)
            Array.Resize(OffsetIdTX4, Parteo.Channels.Rows.Count)
            Array.Resize(OffsetIdCE, Parteo.Channels.Rows.Count)

            Dim NxtQuanto As Byte()
            ' The 64-byte ID block and the 208-byte HD block come first, so the header-comment TX
            ' starts at file offset 272.
            Dim MdfHeader As Byte() = CreateMDFHeaderBuffer()
            Dim HDBlock As Byte() = CreateHDBlockBuffer()

            ' Captured before the TX is built, so it is the TX block's own start; it is later
            ' written into the HD's TX link.
            Dim TXOffset As UInt32 = bytesOffset
            Dim TXBuffer As Byte() = CreateTXBlockBuffer()

            ' DGStart is the base for patching links inside DGBlock before it is written;
            ' DGOffset, the same value, goes into the HD's DG link.
            Dim DGStart As UInt32 = bytesOffset
            Dim DGOffset As UInt32 = bytesOffset
            Dim DGBlock As Byte() = CreateDGBufferBlock()
            Dim CGOffset As UInt32 = bytesOffset
            Dim CGBuffer As Byte() = CreateCGBufferBlock()
            ' Every CN-area link position is absolute, so subtracting CNStart gives its index
            ' inside CNBuffer.
            Dim CNStart As UInt32 = bytesOffset

            Dim CNBuffer As Byte() = New Byte() {}
            Dim startbufferind As Integer = 0
            Dim myQuantoo As UInt32 = bytesOffset
            ' The master channel (row -1, channel type 1, name "t") is built first, so it heads
            ' the chain the CG points to.
            Dim MyCNBuf As Byte() = CreateChannelBlockBuffer(-1, 1, ReducedNames)
            ReDim Preserve CNBuffer(0 To CNBuffer.Length + MyCNBuf.Length - 1)
            MyCNBuf.CopyTo(CNBuffer, startbufferind)
            startbufferind = startbufferind + MyCNBuf.Length

            For indice = 0 To Parteo.Channels.Rows.Count - 1
                ' Before channel indice is built, bytesOffset is where its CN will start. That
                ' value goes into the next link of the CN built just before, whose position IdCN3
                ' still holds. With CNStart = 1000, the time CN spans 1000–1227 with its next link
                ' at 1004, so 1228 is written at CNBuffer index 4. The last CN keeps a zero link,
                ' which ends the chain.
                myQuantoo = bytesOffset
                NxtQuanto = BitConverter.GetBytes(myQuantoo)
                ' Len of a UInt32 is 4, so exactly the four link bytes are replaced.
                Array.Copy(NxtQuanto, 0, CNBuffer, IdCN3 - CNStart, Len(myQuantoo))
                MyCNBuf = CreateChannelBlockBuffer(indice, 0, ReducedNames)
                ReDim Preserve CNBuffer(0 To CNBuffer.Length + MyCNBuf.Length - 1)
                MyCNBuf.CopyTo(CNBuffer, startbufferind)
                startbufferind = startbufferind + MyCNBuf.Length
            Next

            Dim CCBuffer As Byte() = New Byte() {}
            Dim start3bufferind As Integer = 0
            ' After the last CN, bytesOffset is where the CC area starts. The master's CC comes
            ' first and its offset goes into the master CN's CC link at IdCC3.
            myQuantoo = bytesOffset
            NxtQuanto = BitConverter.GetBytes(myQuantoo)
            Array.Copy(NxtQuanto, 0, CNBuffer, IdCC3 - CNStart, Len(myQuantoo))
            Dim MyCCBuf As Byte() = CreateCCBlockBuffer(-1, ReducedUnits)
            ReDim Preserve CCBuffer(0 To CCBuffer.Length + MyCCBuf.Length - 1)
            MyCCBuf.CopyTo(CCBuffer, start3bufferind)
            start3bufferind = start3bufferind + MyCCBuf.Length

            ' Each row's CC follows in row order, and its offset is patched into that row's CN at
            ' OffsetIdCC2(indice).
            For indice = 0 To Parteo.Channels.Rows.Count - 1
                myQuantoo = bytesOffset
                NxtQuanto = BitConverter.GetBytes(myQuantoo)
                Array.Copy(NxtQuanto, 0, CNBuffer, OffsetIdCC2(indice) - CNStart, Len(myQuantoo))
                MyCCBuf = CreateCCBlockBuffer(indice, ReducedUnits)
                ReDim Preserve CCBuffer(0 To CCBuffer.Length + MyCCBuf.Length - 1)
                MyCCBuf.CopyTo(CCBuffer, start3bufferind)
                start3bufferind = start3bufferind + MyCCBuf.Length
            Next

            ' TX blocks holding the full factory names, not the cut short names, linked from the
            ' field at OffsetIdTX3. The master CN records none of these positions, so its fields
            ' stay zero.
            Dim TXBuffer1 As Byte() = New Byte() {}
            Dim startTX1 As Integer = 0
            Dim myQuantoo1 As UInt32 = bytesOffset
            Dim NxtQuanto1 As Byte() = BitConverter.GetBytes(myQuantoo1)
            Dim MytxBuff As Byte() = New Byte() {}
            For indice = 0 To Parteo.Channels.Rows.Count - 1
                myQuantoo1 = bytesOffset
                NxtQuanto1 = BitConverter.GetBytes(myQuantoo1)
                Array.Copy(NxtQuanto1, 0, CNBuffer, OffsetIdTX3(indice) - CNStart, Len(myQuantoo1))
                MytxBuff = CreateTextBlockBuffer(GetFactoryName(indice))
                Array.Resize(TXBuffer1, TXBuffer1.Length + MytxBuff.Length)
                MytxBuff.CopyTo(TXBuffer1, startTX1)
                startTX1 = startTX1 + MytxBuff.Length
            Next

            ' Same pattern for display names, linked from the field at OffsetIdTX4.
            Dim TXBuffer2 As Byte() = New Byte() {}
            Dim startTX2 As Integer = 0
            Dim myQuantoo2 As UInt32 = bytesOffset
            Dim NxtQuanto2 As Byte()
            Dim MytxBuff2 As Byte() = New Byte() {}
            For indice = 0 To Parteo.Channels.Rows.Count - 1
                myQuantoo2 = bytesOffset
                NxtQuanto2 = BitConverter.GetBytes(myQuantoo2)
                Array.Copy(NxtQuanto2, 0, CNBuffer, OffsetIdTX4(indice) - CNStart, Len(myQuantoo2))
                MytxBuff2 = CreateTextBlockBuffer(GetDisplayName(indice))
                Array.Resize(TXBuffer2, TXBuffer2.Length + MytxBuff2.Length)
                MytxBuff2.CopyTo(TXBuffer2, startTX2)
                startTX2 = startTX2 + MytxBuff2.Length
            Next

            ' Despite the TX naming, this loop builds CE blocks, linked from each CN's field at
            ' OffsetIdCE.
            Dim TXBuffer3 As Byte() = New Byte() {}
            Dim startTX3 As Integer = 0
            Dim myQuantoo3 As UInt32 = bytesOffset
            Dim NxtQuanto3 As Byte()
            Dim MytxBuff3 As Byte() = New Byte() {}
            For indice = 0 To Parteo.Channels.Rows.Count - 1
                myQuantoo3 = bytesOffset
                NxtQuanto3 = BitConverter.GetBytes(myQuantoo3)
                Array.Copy(NxtQuanto3, 0, CNBuffer, OffsetIdCE(indice) - CNStart, Len(myQuantoo3))
                MytxBuff3 = CreateCEBlockBuffer(indice)
                Array.Resize(TXBuffer3, TXBuffer3.Length + MytxBuff3.Length)
                MytxBuff3.CopyTo(TXBuffer3, startTX3)
                startTX3 = startTX3 + MytxBuff3.Length
            Next

            ' The data section starts right after the last CE. Its offset goes into the DG's data
            ' link, patched inside DGBlock because that buffer is not yet written.
            Dim myQuantoo_1 As UInt32 = bytesOffset
            NxtQuanto = BitConverter.GetBytes(myQuantoo_1)
            Array.Copy(NxtQuanto, 0, DGBlock, OffsetIdDG2 - DGStart, Len(myQuantoo_1))

            ' The records go to a temporary file first so their length is known; bytesOffset then
            ' moves past them and the TR block can be placed after the data.
            Dim DataTempFile As String = ECTSCLibrary2.FileSystem.GetECTTempFileName()
            Dim MyDataBinaryWriter As BinaryWriter = New BinaryWriter(New FileStream(DataTempFile, FileMode.Create, FileAccess.Write), System.Text.Encoding.GetEncoding(65001))
            CreateDataBlock(MyDataBinaryWriter)
            bytesOffset = bytesOffset + MyDataBinaryWriter.BaseStream.Length
            MyDataBinaryWriter.Close()

            Dim TRBuffer As Byte() = New Byte() {}
            Dim startTRbufferindex As Integer = 0

            Dim TXTRBuffer As Byte() = New Byte() {}
            Dim startTXTRbufferindex As Integer = 0

            Dim myQuantoo_2 As UInt32 = bytesOffset

            ' With no trigger ticks, TRBuffer stays empty, the DG trigger link stays zero and
            ' nothing follows the data.
            If Parteo.LogTriggerTimeTicks.Length > 0 Then
                NxtQuanto = BitConverter.GetBytes(myQuantoo_2)
                ' The TR block starts at the current offset, directly after the data.
                Array.Copy(NxtQuanto, 0, DGBlock, OffsetIdTR0 - DGStart, Len(myQuantoo_2))
                Dim MyTRBuf As Byte() = CreateTriggerBuffer()
                ReDim Preserve TRBuffer(0 To TRBuffer.Length + MyTRBuf.Length - 1)
                MyTRBuf.CopyTo(TRBuffer, startTRbufferindex)
                startTRbufferindex = startTRbufferindex + MyTRBuf.Length

                Dim myQuantoo2_1 As UInt32 = bytesOffset
                Dim MyTXBuf_1 = New Byte() {}
                NxtQuanto = BitConverter.GetBytes(myQuantoo2_1)
                ' OffsetIdTR1 is absolute, so subtracting myQuantoo_2, the TR start, gives its
                ' index in TRBuffer. That link points to the "Start/Stop trigger" TX built right
                ' after the TR.
                Array.Copy(NxtQuanto, 0, TRBuffer, OffsetIdTR1 - myQuantoo_2, Len(myQuantoo2_1))
                MyTXBuf_1 = CreateTextBlockBuffer("Start/Stop trigger")
                ReDim Preserve TXTRBuffer(0 To TXTRBuffer.Length + MyTXBuf_1.Length - 1)
                MyTXBuf_1.CopyTo(TXTRBuffer, startTXTRbufferindex)
                startTXTRbufferindex = startTXTRbufferindex + MyTXBuf_1.Length
            End If

            ' offsSeek counts the bytes written so far, which at each block boundary equals the
            ' bytesOffset value captured while building.
            Dim MyBinaryWriter As BinaryWriter = New BinaryWriter(New FileStream(NomeFile, FileMode.Create, FileAccess.Write), System.Text.Encoding.GetEncoding(65001))
            Dim offsSeek As Integer = 0

            MyBinaryWriter.Write(MdfHeader)
            offsSeek = offsSeek + MdfHeader.Length

            MyBinaryWriter.Write(HDBlock)
            offsSeek = offsSeek + HDBlock.Length

            ' The HD's TX and DG links lie in bytes already written, so the writer seeks to each
            ' recorded absolute position, writes the four-byte offset and seeks back to offsSeek
            ' to keep appending. The DG's CG link and the CG's first-CN link below use the same
            ' pattern.
            NxtQuanto = BitConverter.GetBytes(TXOffset)
            MyBinaryWriter.Seek(OffsetIdTX1, SeekOrigin.Begin)
            MyBinaryWriter.Write(NxtQuanto)
            MyBinaryWriter.Seek(offsSeek, SeekOrigin.Begin)

            NxtQuanto = BitConverter.GetBytes(DGOffset)
            MyBinaryWriter.Seek(OffsetIdDG1, SeekOrigin.Begin)
            MyBinaryWriter.Write(NxtQuanto)
            MyBinaryWriter.Seek(offsSeek, SeekOrigin.Begin)

            MyBinaryWriter.Write(TXBuffer)
            offsSeek = offsSeek + TXBuffer.Length

            MyBinaryWriter.Write(DGBlock)
            offsSeek = offsSeek + DGBlock.Length

            NxtQuanto = BitConverter.GetBytes(CGOffset)
            MyBinaryWriter.Seek(OffsetIdCG1, SeekOrigin.Begin)
            MyBinaryWriter.Write(NxtQuanto)
            MyBinaryWriter.Seek(offsSeek, SeekOrigin.Begin)
            MyBinaryWriter.Write(CGBuffer)
            offsSeek = offsSeek + CGBuffer.Length

            NxtQuanto = BitConverter.GetBytes(CNStart)
            MyBinaryWriter.Seek(OffsetIdCN1, SeekOrigin.Begin)
            MyBinaryWriter.Write(NxtQuanto)
            MyBinaryWriter.Seek(offsSeek, SeekOrigin.Begin)
            MyBinaryWriter.Write(CNBuffer)
            offsSeek = offsSeek + CNBuffer.Length

            ' Write order must match build order: CC blocks, factory-name TX, display-name TX,
            ' then CE. Otherwise the offsets patched into the CN blocks point at the wrong bytes.
            MyBinaryWriter.Write(CCBuffer)
            offsSeek = offsSeek + CCBuffer.Length

            MyBinaryWriter.Write(TXBuffer1)
            offsSeek = offsSeek + TXBuffer1.Length

            MyBinaryWriter.Write(TXBuffer2)
            offsSeek = offsSeek + TXBuffer2.Length

            MyBinaryWriter.Write(TXBuffer3)
            offsSeek = offsSeek + TXBuffer3.Length


            Dim MyDataBinaryReader As BinaryReader = New BinaryReader(New FileStream(DataTempFile, FileMode.Open, FileAccess.Read))

            ' Streams the temporary data into the output in chunks rather than loading it all into
            ' memory.
            CopyStreamToWriter(MyDataBinaryReader, MyBinaryWriter)
            offsSeek = offsSeek + MyDataBinaryReader.BaseStream.Length

            MyDataBinaryReader.Close()

            ' A failed delete of the temporary file is ignored and does not change the result.
            Try
                System.IO.File.Delete(DataTempFile)
            Catch ex As Exception
            End Try

            ' TR is written before its TX, the same order that fixed the TR's text-link target.
            If TRBuffer.Length > 0 Then
                MyBinaryWriter.Write(TRBuffer)
                offsSeek = offsSeek + TRBuffer.Length
                MyBinaryWriter.Write(TXTRBuffer)
                offsSeek = offsSeek + TXTRBuffer.Length
            End If

            MyBinaryWriter.Close()

            Write = True
        Catch ex As Exception
            Write = False
        End Try
    End Function

    ''' <summary>
    ''' Copies from the reader's current position to the end in chunks of 2^22 = 4,194,304 bytes.
    ''' Only the count each Read returned is written, so the last partial chunk is not padded. The
    ''' caller must position the reader; a freshly opened FileStream starts at 0.
    ''' </summary>
    Private Sub CopyStreamToWriter(ByVal Reader As BinaryReader, ByVal Writer As BinaryWriter)
        Dim MyBuf As Byte() = New Byte() {}
        Dim BufferSize As Integer = 2 ^ 22
        Array.Resize(MyBuf, BufferSize)
        While Reader.BaseStream.Position < Reader.BaseStream.Length
            Dim LenBuf As Integer = Reader.Read(MyBuf, 0, BufferSize)
            Writer.Write(MyBuf, 0, LenBuf)
        End While
    End Sub


    ''' <summary>
    ''' Builds the 64-byte (8·2^3) identification block: three space-padded 8-character strings,
    ''' then four UInt16 values. Those are 0 (byte order), 0 (float format), version 330 and code
    ''' page 65001. Code page 65001 is UTF-8, the encoding every string helper uses.
    ''' </summary>
    Private Function CreateMDFHeaderBuffer() As Byte()
        Dim IdMDF_Size As Integer = 8 * 2 ^ 3
        Dim MdfHeader(0 To IdMDF_Size - 1) As Byte
        Dim indice As Integer = 0

        'ID
        Dim boh As String = "MDF".PadRight(8, " ")
        StringInBuffer(boh, MdfHeader, indice)

        'Version
        Dim buho As String = "3.30".PadRight(8, " ")
        StringInBuffer(buho, MdfHeader, indice)

        'Program Identification
        Dim bihh As String = "DAQLOG".PadRight(8, " ")
        StringInBuffer(bihh, MdfHeader, indice)

        'NumberOfBytesInfloatingFormat
        Dim Nbytes As UInt16 = 0
        NumberInBuffer(Nbytes, MdfHeader, indice)

        'NumberOfBytesInSystemType
        Dim Nbytes_t As UInt16 = 0
        NumberInBuffer(Nbytes_t, MdfHeader, indice)

        'Version Number
        Dim m_V_n As UInt16 = 330
        NumberInBuffer(m_V_n, MdfHeader, indice)

        'codepage number
        Dim codepage_n As UInt16 = 65001
        NumberInBuffer(codepage_n, MdfHeader, indice)

        'incrementa contatore di 2 bytes per saltare i byte di zeri non utilizzati
        bytesOffset = bytesOffset + 2

        'incrementa contatore di 30 zeri di riempimento per saltare i byte di zeri non utilizzati
        bytesOffset = bytesOffset + 30

        Return MdfHeader

    End Function

    ''' <summary>
    ''' Builds the 208-byte HD block. Fields in order: id, size, three UInt32 links (DG, TX, program
    ''' block), UInt16 count 1, a 10-byte date and 8-byte time, four 32-byte null fields, a UInt64
    ''' timestamp, an Int16 hour offset, a UInt16 zero and a 32-byte time-quality text.
    ''' </summary>
    Private Function CreateHDBlockBuffer() As Byte()
        Dim HD_Size As Integer = 208
        Dim HDBuffer(0 To HD_Size - 1) As Byte
        Dim indice As Integer = 0

        'ID
        Dim boh As String = "HD"
        StringInBuffer(boh, HDBuffer, indice)

        'DIMENSIONE BLOCCO BYTES
        Dim BlockDimensionInBytes As UInt16 = HD_Size
        NumberInBuffer(BlockDimensionInBytes, HDBuffer, indice)

        'offset to next dg block
        Dim DGOffset As UInt32 = 0
        ' Each link position is captured before its placeholder is written, so it is the field's
        ' own absolute offset.
        OffsetIdDG1 = bytesOffset
        NumberInBuffer(DGOffset, HDBuffer, indice)

        'offset to TX block commento
        Dim TextOffset As UInt32 = 0
        OffsetIdTX1 = bytesOffset
        NumberInBuffer(TextOffset, HDBuffer, indice)

        'offset al programblock
        Dim programOffest As UInt32 = 0
        OffsetProgramBlock = bytesOffset
        NumberInBuffer(programOffest, HDBuffer, indice)

        Dim NumberOfRealIndexe As UInt16 = 1
        NumberInBuffer(NumberOfRealIndexe, HDBuffer, indice)

        ' Two-digit day and month and a four-digit year joined by colons make exactly 10 bytes;
        ' the invariant culture keeps the separators fixed. "HH:mm:ss" gives 8.
        Dim stringadata As String = Parteo.Parte_DataInizio.ToString("dd:MM:yyyy", System.Globalization.CultureInfo.InvariantCulture)
        StringInBuffer(stringadata, HDBuffer, indice)

        Dim stringatime As String = Parteo.Parte_DataInizio.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        StringInBuffer(stringatime, HDBuffer, indice)

        Dim Serial As String = "".PadRight(32, vbNullChar)
        StringInBuffer(Serial, HDBuffer, indice)

        Dim MERGEINDEX As String = "".PadRight(32, vbNullChar)
        StringInBuffer(MERGEINDEX, HDBuffer, indice)

        Dim SERIALINDEX As String = "".PadRight(32, vbNullChar)
        StringInBuffer(SERIALINDEX, HDBuffer, indice)

        Dim PCINDENTIFIER As String = "".PadRight(32, vbNullChar)
        StringInBuffer(PCINDENTIFIER, HDBuffer, indice)

        'lon in nanosecondi che indicano l'inizio della misurazione
        Dim InalNanosecAt1970 As ULong

        Dim MyOEAD1970 As DateTime = New Date(1970, 1, 1) '1 gennaio 1970 00:00:00.000
        MyOEAD1970 = MyOEAD1970.ToUniversalTime
        Dim DataInizioUTC = Parteo.Parte_DataInizio.ToUniversalTime
        ' One tick is 100 ns, so the tick difference times 100 is nanoseconds. A start one second
        ' after the 1970 reference gives 10,000,000 ticks and writes 1,000,000,000.
        InalNanosecAt1970 = (DataInizioUTC.Ticks - MyOEAD1970.Ticks) * 100
        NumberInBuffer(InalNanosecAt1970, HDBuffer, indice)

        'offset di tempo locale in ore
        Dim TimeZoneOffset As Int16 = Parteo.Parte_UTCOffsetInMinutes / 60
        NumberInBuffer(TimeZoneOffset, HDBuffer, indice)

        'daylightsaving ofsset in seconi
        Dim DayLight As UInt16 = 0
        NumberInBuffer(DayLight, HDBuffer, indice)

        'Time quality class
        Dim TimeQuality As String = "Local PC Reference Time".PadRight(32, vbNullChar)
        StringInBuffer(TimeQuality, HDBuffer, indice)

        Return HDBuffer
    End Function

    ''' <summary>
    ''' Size is the 4-byte head, plus the UTF-8 byte count of the trimmed text, plus one terminating
    ''' zero; an 8-byte text gives 13. An empty header gives a 5-byte block.
    ''' </summary>
    Private Function CreateTXBlockBuffer() As Byte()
        Dim tx_len As UInt16 = 4 + System.Text.Encoding.GetEncoding(65001).GetByteCount(TestoIntestazione.Trim) + 1
        Dim TXBuffer(0 To tx_len - 1) As Byte
        Dim indice As Integer = 0

        'ID_Block
        Dim boh As String = "TX"
        StringInBuffer(boh, TXBuffer, indice)

        Dim la_len As UInt16 = tx_len
        NumberInBuffer(la_len, TXBuffer, indice)

        Dim TextTrimmed As String = TestoIntestazione.Trim

        StringInBuffer(TextTrimmed, TXBuffer, indice)

        ' The terminator byte is already zero in the new array; only bytesOffset must step by 1 to
        ' stay aligned with the buffer's length.
        indice += 1

        ' Padding with one zero bytes [one empty bytes]
        bytesOffset = bytesOffset + 1

        Return TXBuffer

    End Function

    ''' <summary>
    ''' Builds the 28-byte DG block: id, size, four UInt32 links in order (next DG, CG, TR, data),
    ''' UInt16 1 for the single CG, UInt16 0 and a UInt32 zero.
    ''' </summary>
    Private Function CreateDGBufferBlock() As Byte()
        Dim iddg_Size As UInt16 = 28
        Dim DGBuffer(0 To iddg_Size - 1) As Byte
        Dim Indice As Integer = 0


        'ID del blocco
        Dim boh As String = "DG"
        StringInBuffer(boh, DGBuffer, Indice)

        'BYTES numeri
        Dim BlockDimensionInBytes As UInt16 = iddg_Size
        NumberInBuffer(BlockDimensionInBytes, DGBuffer, Indice)

        Dim DgBCNumber As UInt32 = 0
        IdCN1 = bytesOffset
        NumberInBuffer(DgBCNumber, DGBuffer, Indice)

        'placeholder per indice di cg
        Dim DgBCNumber_c As UInt32 = 0
        OffsetIdCG1 = bytesOffset
        NumberInBuffer(DgBCNumber_c, DGBuffer, Indice)

        'placeholder per trigger
        Dim DgBDATATRnumber As UInt32 = 0
        ' Filled only when trigger ticks exist; otherwise it stays zero.
        OffsetIdTR0 = bytesOffset
        NumberInBuffer(DgBDATATRnumber, DGBuffer, Indice)

        'placeholder per data
        Dim DgBDATAnumber As UInt32 = 0
        OffsetIdDG2 = bytesOffset
        NumberInBuffer(DgBDATAnumber, DGBuffer, Indice)

        Dim DGReserved1 As UInt16 = 1
        NumberInBuffer(DGReserved1, DGBuffer, Indice)

        Dim DGReserved2 As UInt16 = 0
        NumberInBuffer(DGReserved2, DGBuffer, Indice)

        ' reserved two quantomeno (UInt32) a 0 
        Dim DGReserved32 As UInt32 = 0
        NumberInBuffer(DGReserved32, DGBuffer, Indice)

        Return DGBuffer
    End Function

    ''' <summary>
    ''' Builds the 30-byte CG block. After id and size come a zero UInt32 link, the first-CN link at
    ''' OffsetIdCN1 and a zero UInt32, then UInt16 zero, channel count and record size, then the
    ''' record count and a final zero UInt32.
    ''' </summary>
    Private Function CreateCGBufferBlock() As Byte()
        Dim cgbufferlen As UInt16 = 30
        Dim CGBuffer(0 To cgbufferlen - 1) As Byte
        Dim Indice As Integer = 0

        'ID del blocco
        Dim boh As String = "CG"
        StringInBuffer(boh, CGBuffer, Indice)

        'BYTES numeri
        Dim BlockDimensionInBytes As UInt16 = cgbufferlen
        NumberInBuffer(BlockDimensionInBytes, CGBuffer, Indice)

        Dim cg_cn_id As UInt32 = 0
        IdCN2 = bytesOffset
        NumberInBuffer(cg_cn_id, CGBuffer, Indice)

        Dim cg_tx_block As UInt32 = 0
        OffsetIdCN1 = bytesOffset
        NumberInBuffer(cg_tx_block, CGBuffer, Indice)

        Dim cg_recordid As UInt32 = 0
        NumberInBuffer(cg_recordid, CGBuffer, Indice)

        Dim cg_numbero As UInt16 = 0
        NumberInBuffer(cg_numbero, CGBuffer, Indice)

        ' The extra 1 counts the master time channel; 5 rows give 6.
        Dim cn_numbero As UInt16 = Parteo.Channels.Rows.Count + 1
        NumberInBuffer(cn_numbero, CGBuffer, Indice)

        Dim cg_sizeo As UInt16 = GetSizeOfDataRecord()
        ' Adds the 8-byte master time value that leads each record. Rows of sizes 2, 4 and 8 give
        ' 14 + 8 = 22.
        cg_sizeo = cg_sizeo + 8
        NumberInBuffer(cg_sizeo, CGBuffer, Indice)

        Dim cg_record_c As UInt32 = Parteo.Parte_Records
        NumberInBuffer(cg_record_c, CGBuffer, Indice)

        Dim cg_record_h As UInt32 = 0
        NumberInBuffer(cg_record_h, CGBuffer, Indice)

        Return CGBuffer
    End Function

    ''' <summary>
    ''' Builds one 228-byte CN block, for the master time channel when indicec is -1 and for that
    ''' channel row otherwise. It records its link positions in the shared fields, so it must run in
    ''' file order after Write has sized the per-row arrays. The layout is id, size, five UInt32
    ''' links (next, CC, CE, CD, comment), type, a 32-byte name and a 128-byte blank, then start
    ''' bit, bit count, data type and range flag. Min and max, an 8-byte zero double, two TX links
    ''' and a UInt16 zero end the block.
    ''' </summary>
    Public Function CreateChannelBlockBuffer(ByVal indicec As Integer, ByVal ChannelType As UInt16, ByRef ReducedNames As List(Of String)) As Byte()
        Dim cn_buffer_len As UInt16 = 228
        Dim CNBuffer(0 To cn_buffer_len - 1) As Byte
        Dim indice As Integer = 0

        'ID_Block
        Dim boh As String = "CN"
        StringInBuffer(boh, CNBuffer, indice)


        Dim BlockDimensionInBytes As UInt16 = cn_buffer_len
        NumberInBuffer(BlockDimensionInBytes, CNBuffer, indice)

        Dim CN_BLOCK_NEXT As UInt32 = 0
        ' Overwritten by each call; Write must read it before building the next CN.
        IdCN3 = bytesOffset
        NumberInBuffer(CN_BLOCK_NEXT, CNBuffer, indice)

        Dim cc_first_block As UInt32 = 0
        If indicec >= 0 Then
            OffsetIdCC2(indicec) = bytesOffset
        Else
            IdCC3 = bytesOffset
        End If
        NumberInBuffer(cc_first_block, CNBuffer, indice)
        ' The CE link sits right after the CC link; the master channel records no CE position.
        If Not indicec < 0 Then OffsetIdCE(indicec) = bytesOffset
        Dim CE_Block As UInt32 = 0
        NumberInBuffer(CE_Block, CNBuffer, indice)
        Dim CD_Block As UInt32 = 0
        NumberInBuffer(CD_Block, CNBuffer, indice)
        Dim CN_TX_B_Comment As UInt32 = 0
        NumberInBuffer(CN_TX_B_Comment, CNBuffer, indice)

        '/* 10 */ BYTE  cn_type;             /* channel type */
        NumberInBuffer(ChannelType, CNBuffer, indice)
        '/* 11 */ char  cn_sname[32];       /* channel short name */ \0 terminated
        Dim ShortName As String
        ' A name over 31 characters is reported and cut to 31. Then it is trimmed, cut to 31 UTF-8
        ' bytes and null-padded to 32, keeping a terminator. A 40-character ASCII name becomes 31
        ' characters plus one null. A shorter name with multi-byte characters can be cut by bytes
        ' without being reported.
        If indicec >= 0 Then
            ShortName = GetFactoryName(indicec)
            If ShortName.Length > 31 Then
                ReducedNames.Add(ShortName)
                ShortName = ShortName.Substring(0, 31)
            End If
            ShortName = PadToBytes(CutToBytes(ShortName.Trim, 31), 32)
        Else
            ShortName = "t".PadRight(32, vbNullChar)
        End If
        StringInBuffer(ShortName, CNBuffer, indice)
        ' lascia gli zero sino alla fine che non ci consistono a mettere qualkosa
        indice = indice + 128
        bytesOffset = bytesOffset + 128


        'offset iniziale in bit
        Dim Sbitso As UInt16
        If indicec >= 0 Then
            ' The master double fills bits 0–63, so rows start after it. Preceding row sizes of 2
            ' and 4 bytes give 6·8 + 64 = 112.
            Sbitso = GetStartOffset(indicec) * 8 + 64
        Else
            Sbitso = 0
        End If
        NumberInBuffer(Sbitso, CNBuffer, indice)

        'lunghezze in bit con dati
        Dim Ebitso As UInt16
        If indicec >= 0 Then
            Ebitso = GetChannelSize(indicec) * 8
        Else
            Ebitso = 64
        End If
        NumberInBuffer(Ebitso, CNBuffer, indice)

        'calculate datatype
        Dim chantyp As UInt16 = 0
        ' MDF data-type codes: 0 unsigned integer (the default), 1 signed integer, 2 four-byte
        ' float, 3 eight-byte float. The master time channel is always 3.
        If indicec >= 0 Then
            If GetChannelFloat(indicec) Then
                Select Case GetChannelSize(indicec)
                    Case 4
                        chantyp = 2
                    Case 8
                        chantyp = 3
                End Select
            Else
                If GetChannelSigned(indicec) Then
                    chantyp = 1
                End If
            End If

        Else
            chantyp = 3
        End If
        NumberInBuffer(chantyp, CNBuffer, indice)

        ' Value 1 marks the following minimum and maximum as valid.
        Dim chlocal As UInt16 = 1
        NumberInBuffer(chlocal, CNBuffer, indice)

        'max e min
        Dim CN_min As Double = 0
        If indicec >= 0 Then
            CN_min = GetMinimum(indicec)
        Else
            ' The master channel's range is the first and last value of the time stream.
            CN_min = GetFirstTime()

        End If
        NumberInBuffer(CN_min, CNBuffer, indice)

        Dim CN_max As Double = 0
        If indicec >= 0 Then
            CN_max = GetMaximum(indicec)
        Else
            CN_max = GetLastTime()
        End If
        NumberInBuffer(CN_max, CNBuffer, indice)

        ' An 8-byte zero double follows the maximum.
        Dim conversionformula As Double = 0.0
        NumberInBuffer(conversionformula, CNBuffer, indice)

        Dim TempoT As UInt32 = 0
        ' Positions of the two TX links that Write points at the factory-name and display-name
        ' blocks.
        If Not indicec < 0 Then OffsetIdTX3(indicec) = bytesOffset
        NumberInBuffer(TempoT, CNBuffer, indice)
        Dim TempoR As UInt32 = 0
        If Not indicec < 0 Then OffsetIdTX4(indicec) = bytesOffset
        NumberInBuffer(TempoR, CNBuffer, indice)
        Dim CN_Reserve As UInt16 = 0
        NumberInBuffer(CN_Reserve, CNBuffer, indice)

        Return CNBuffer
    End Function

    ''' <summary>
    ''' Builds a 94-byte CC block. After id and size come a UInt16 1, min and max, a 20-byte unit,
    ''' conversion type 9 and parameter count 6, then six doubles. Type 9 is the rational form
    ''' (P1·x²+P2·x+P3)/(P4·x²+P5·x+P6).
    ''' </summary>
    Private Function CreateCCBlockBuffer(indicec As Integer, ByRef ReducedUnits As List(Of String)) As Byte()
        Dim ccbuffLen As UInt16 = 94
        Dim CCBuffer(0 To ccbuffLen - 1) As Byte
        Dim indice As Integer = 0

        'intestazione
        Dim boh As String = "CC"
        StringInBuffer(boh, CCBuffer, indice)

        'DIMENSIONE BLOCCO BYTES
        Dim BlockDimensionInBytes As UInt16 = ccbuffLen
        NumberInBuffer(BlockDimensionInBytes, CCBuffer, indice)

        Dim conuv As UInt16 = 1
        Dim CCValueConvUnit As UInt16 = conuv
        NumberInBuffer(CCValueConvUnit, CCBuffer, indice)

        'max e min
        Dim CN_min As Double = 0
        If indicec >= 0 Then
            CN_min = GetMinimum(indicec)
        Else
            CN_min = GetFirstTime()
        End If
        NumberInBuffer(CN_min, CCBuffer, indice)

        Dim CN_max As Double = 0
        If indicec >= 0 Then
            CN_max = GetMaximum(indicec)
        Else
            CN_max = GetLastTime()
        End If
        NumberInBuffer(CN_max, CCBuffer, indice)

        'unitta di misurazione
        Dim unitta As String = ""
        If indicec >= 0 Then
            unitta = GetUnit(indicec)
            ' Units over 19 characters are reported and cut. The unit is then cut to 19 UTF-8
            ' bytes and null-padded to 20, keeping a terminator.
            If unitta.Length > 19 Then
                ReducedUnits.Add(unitta)
                unitta = unitta.Substring(0, 19)
            End If
            unitta = PadToBytes(CutToBytes(unitta, 19), 20)
        Else
            If MyDurata > 0 Then
                unitta = "s".PadRight(20, vbNullChar)
            Else
                unitta = "index".PadRight(20, vbNullChar)
            End If
        End If
        StringInBuffer(unitta, CCBuffer, indice)

        Dim sd As UInt16 = 9
        NumberInBuffer(sd, CCBuffer, indice)

        Dim sdd As UInt16 = 6
        NumberInBuffer(sdd, CCBuffer, indice)

        Dim cc_g1 As Double
        Dim cc_o1 As Double
        Dim cc_zero As Double
        Dim cc_g3 As Double
        Dim cc_o3 As Double
        'fattore conversione
        Dim operaz As Double = 0
        ' P1 and P4 stay 0, giving (G1·x+O1)/(G2·x+O2). With G1=2, O1=1, G2=0 and O2=1, a raw 3
        ' reads as 7.
        If indicec >= 0 Then
            cc_g1 = GetG1(indicec)
            cc_o1 = GetO1(indicec)
            cc_g3 = GetG2(indicec)
            cc_o3 = GetO2(indicec)
            ' When G3/O3 differ from 1/0, the same test GetChannelSize and GetChannelFloat apply,
            ' the formula falls back to x/1. Stored values then pass through unchanged.
            If (GetG3(indicec) <> 1) Or (GetO3(indicec) <> 0) Then
                cc_g1 = 1
                cc_o1 = 0
                cc_g3 = 0
                cc_o3 = 1
            End If
        Else
            If MyDurata > 0 Then
                cc_g1 = 1
                cc_o1 = 0
                cc_g3 = 0
                cc_o3 = 1
            Else
                cc_g1 = 1
                cc_o1 = 0
                cc_g3 = 0
                cc_o3 = 1
            End If
        End If
        NumberInBuffer(operaz, CCBuffer, indice)
        NumberInBuffer(cc_g1, CCBuffer, indice)
        NumberInBuffer(cc_o1, CCBuffer, indice)
        NumberInBuffer(cc_zero, CCBuffer, indice)
        NumberInBuffer(cc_g3, CCBuffer, indice)
        NumberInBuffer(cc_o3, CCBuffer, indice)

        Return CCBuffer
    End Function

    ''' <summary>
    ''' The copied bytes are read using the record layout the CN blocks declare: 8-byte time first,
    ''' then each row at its GetStartOffset.
    ''' </summary>
    Public Sub CreateDataBlock(MyDataBinaryWriter As BinaryWriter)
        ClientHelpers.ClientUtilityModule.CopyStreamFromStart(Parteo.DataBlockBinaryWriter, MyDataBinaryWriter)
    End Sub


    ''' <summary>
    ''' Size is 10 header bytes plus 24 per trigger (three doubles); two triggers give 58.
    ''' </summary>
    Public Function CreateTriggerBuffer() As Byte()
        Dim TR_Size As UInt16 = 10 + 24 * Parteo.LogTriggerTimeTicks.Length
        Dim TRBuffer(0 To TR_Size - 1) As Byte
        Dim Indice As Integer = 0

        'ID_Block
        Dim boh As String = "TR"
        StringInBuffer(boh, TRBuffer, Indice)

        Dim BlockDimensionInBytes As UInt16 = TR_Size
        NumberInBuffer(BlockDimensionInBytes, TRBuffer, Indice)

        ' Position of the TR's text link; Write points it at the "Start/Stop trigger" TX.
        OffsetIdTR1 = bytesOffset
        Dim NextBlock As UInt32 = 0
        NumberInBuffer(NextBlock, TRBuffer, Indice)

        Dim ContaTrigger As UInt16 = Parteo.LogTriggerTimeTicks.Length
        NumberInBuffer(ContaTrigger, TRBuffer, Indice)

        For puddu = 0 To Parteo.LogTriggerTimeTicks.Length - 1
            ' Subtracts the start as converted by LogService.TicksToMilliseconds, divides by 1000
            ' and adds the first time-stream value. A difference of 2500 with a first time of 10
            ' gives 12.5.
            Dim CH_Trigger_time As Double = (Parteo.LogTriggerTimeTicks(puddu) - LogService.TicksToMilliseconds(Parteo.Parte_DataInizio.Ticks)) / 1000 + GetFirstTime()
            NumberInBuffer(CH_Trigger_time, TRBuffer, Indice)

            Dim Time_Pre_Trigger As Double = 0
            NumberInBuffer(Time_Pre_Trigger, TRBuffer, Indice)

            Dim Time_Post_Trigger As Double = 0
            NumberInBuffer(Time_Post_Trigger, TRBuffer, Indice)
        Next

        Return TRBuffer
    End Function

    ''' <summary>
    ''' Trims the text and sizes the block as 4 + UTF-8 byte count + 1. "Speed" gives 10 bytes, the
    ''' last being the zero written through the Byte overload.
    ''' </summary>
    Private Function CreateTextBlockBuffer(ByVal testo As String) As Byte()
        testo = testo.Trim
        Dim TXBuffer_Size As UInt16 = 4 + System.Text.Encoding.GetEncoding(65001).GetByteCount(testo) + 1
        Dim TXBuffer(0 To TXBuffer_Size - 1) As Byte
        Dim indice As Integer = 0

        'ID_Block
        Dim boh As String = "TX"
        StringInBuffer(boh, TXBuffer, indice)

        'DIMENSIONE BLOCCO BYTES
        Dim BlockDimensionInBytes As UInt16 = TXBuffer_Size
        NumberInBuffer(BlockDimensionInBytes, TXBuffer, indice)

        StringInBuffer(testo, TXBuffer, indice)

        Dim blabla As Byte = 0
        NumberInBuffer(blabla, TXBuffer, indice) 'termina la striga che prende 1 byte in piu per il carattere 0 di fine stringa

        Return TXBuffer
    End Function

    ''' <summary>
    ''' Only rows 0 and up reach here; the master time channel gets no CE block.
    ''' </summary>
    Private Function CreateCEBlockBuffer(ByVal indicec As Integer) As Byte()
        ' 128 bytes: 12 of id, size, two UInt16 and a UInt32, then an 80-character ID symbol, a
        ' 32-character device name and a UInt32. Longer UTF-8 text is cut at a character boundary
        ' to fit the 80-byte ID symbol and the 32-byte device name.
        Dim CE_Size As UInt16 = 128
        Dim CEBuffer(0 To CE_Size - 1) As Byte
        Dim i As Integer = 0

        'ID_Block
        Dim boh As String = "CE"
        StringInBuffer(boh, CEBuffer, i)

        'DIMENSIONE BLOCCO BYTES
        Dim VR0 As UInt16 = CE_Size
        NumberInBuffer(CE_Size, CEBuffer, i)

        'link
        Dim CE_len As UInt16 = 2
        NumberInBuffer(CE_len, CEBuffer, i)

        'type
        Dim CE_type As UInt16 = 1
        NumberInBuffer(CE_type, CEBuffer, i)

        'reserved
        Dim CE_rsv As UInt32 = 0
        NumberInBuffer(CE_rsv, CEBuffer, i)

        'extesible constant                             id

        Dim CE_EC_tag As String = GetIDSymbol(indicec)
        ' Cut and padded to exactly 80 bytes, so text that fills the field has no terminator; the
        ' device name is handled the same way in 32 bytes.
        CE_EC_tag = PadToBytes(CutToBytes(CE_EC_tag, 80), 80)
        StringInBuffer(CE_EC_tag, CEBuffer, i)

        Dim CE_Description As String = GetDevice(indicec)
        CE_Description = PadToBytes(CutToBytes(CE_Description, 32), 32)
        StringInBuffer(CE_Description, CEBuffer, i)
        Dim CE_rsv2 As UInt32 = 0
        NumberInBuffer(CE_rsv2, CEBuffer, i)

        Return CEBuffer
    End Function

    Public Function GetNumberOfRecords() As UInt32
        Return Parteo.Parte_Records
    End Function

    Public Function GetFactoryName(indicec As Integer) As String
        ' The "Name" column feeds both the cut CN short name and the full factory-name TX block.
        Dim tempo As String = Parteo.Channels.Rows(indicec)("Name")
        Return tempo
    End Function


    Public Function GetDisplayName(indicec As Integer) As String
        Dim tempo As String = Parteo.Channels.Rows(indicec)("DisplayName")
        Return tempo
    End Function

    Public Function GetDevice(indicec As Integer) As String
        Dim tempo As String = Parteo.Channels.Rows(indicec)("DeviceName")
        Return tempo
    End Function

    Public Function GetIDSymbol(indicec As Integer) As String
        ' The ID-symbol text comes from the IDSymbolBase64 column passed through FromBase64.
        Dim tempo As String = FromBase64(Parteo.Channels.Rows(indicec)("IDSymbolBase64"))
        Return tempo
    End Function

#Region "fatte di g2 che sarebbero cg3 e cg4"
    ''' <summary>
    ''' G1/O1 and G2/O2 become the numerator and denominator of the CC formula; G3/O3 are only
    ''' tested against 1 and 0.
    ''' </summary>
    Public Function GetG1(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("G1")
    End Function

    Public Function GetO1(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("O1")
    End Function

    Public Function GetG2(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("G2")
    End Function

    Public Function GetO2(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("O2")
    End Function

    Public Function GetG3(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("G3")
    End Function

    Public Function GetO3(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("O3")
    End Function
#End Region

    Public Function GetUnit(ByVal Indicec As Integer) As String
        ' The unit is trimmed here; the length test and byte cut happen in CreateCCBlockBuffer.
        Dim tempo As String = CStr(Parteo.Channels.Rows(Indicec)("Unit")).Trim

        Return tempo

    End Function

    ''' <summary>
    ''' Reads the first 8 bytes of the time stream as a Double, leaving that stream's position at 8;
    ''' GetLastTime leaves it at the end.
    ''' </summary>
    Public Function GetFirstTime() As Double
        Dim FirstTime As Double
        Dim boh(0 To 7) As Byte
        Parteo.TimeBinaryWriter.BaseStream.Seek(0, SeekOrigin.Begin)
        Parteo.TimeBinaryWriter.BaseStream.Read(boh, 0, 8)
        FirstTime = BitConverter.ToDouble(boh, 0)
        Return FirstTime
    End Function

    Public Function GetLastTime() As Double
        Dim LastTime As Double
        Dim boh(0 To 7) As Byte
        Parteo.TimeBinaryWriter.BaseStream.Seek(-8, SeekOrigin.End)
        Parteo.TimeBinaryWriter.BaseStream.Read(boh, 0, 8)
        LastTime = BitConverter.ToDouble(boh, 0)
        Return LastTime
    End Function

    ''' <summary>
    ''' Minimum and Maximum feed both the CN block and the CC block of the same row.
    ''' </summary>
    Public Function GetMinimum(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice)("Minimum")
    End Function

    Public Function GetMaximum(ByVal chindice As Integer) As Double
        Return Parteo.Channels.Rows(chindice).Item("Maximum")
    End Function

    Public Function GetChannelSigned(ByVal chindice As Integer) As Boolean
        Return Parteo.Channels.Rows(chindice)("Signed")
    End Function

    Public Function GetChannelFloat(ByVal chindice As Integer) As Boolean
        ' A row counts as float if IsFloat is set or if it is below conteggioCanaliLoggati - 1
        ' with non-identity G3/O3. This matches the rows GetChannelSize widens to 8 bytes, so they
        ' get data type 3.
        Return CBool(Parteo.Channels.Rows(chindice)("IsFloat")) Or ((chindice < Parteo.conteggioCanaliLoggati - 1) And ((GetG3(chindice) <> 1) Or (GetO3(chindice) <> 0)))
    End Function

    Public Function GetChannelSize(ByVal chindice As Integer) As UInt16
        ' With conteggioCanaliLoggati = 4, only rows 0–2 can be widened; row 3 always uses its
        ' Size column.
        If (chindice < Parteo.conteggioCanaliLoggati - 1) And ((GetG3(chindice) <> 1) Or (GetO3(chindice) <> 0)) Then
            Return 8
        Else
            Return Parteo.Channels.Rows(chindice)("Size")
        End If
    End Function

    ''' <summary>
    ''' Sums the sizes of the rows before chIndice. With sizes 2, 4 and 8, row 2 starts at byte 6.
    ''' An index past the last row leaves SoLast at 0.
    ''' </summary>
    Public Function GetStartOffset(ByVal chIndice As Integer) As UInt16
        Dim SoLast As UInt16
        Dim SoNow As UInt16 = 0
        For i = 0 To Parteo.Channels.Rows.Count - 1
            If i = chIndice Then
                SoLast = SoNow
                Exit For
            End If
            Dim tempo As UInt16 = GetChannelSize(i)
            SoNow = SoNow + tempo
        Next
        Return SoLast
    End Function

    ''' <summary>
    ''' The CG block adds 8 to this total for the master time value.
    ''' </summary>
    Public Function GetSizeOfDataRecord() As UInt16
        Dim totByte As UInt16 = 0
        For i = 0 To Parteo.Channels.Rows.Count - 1
            Dim tempo As UInt16 = GetChannelSize(i)
            totByte = totByte + tempo
        Next
        Return totByte
    End Function

    ''' <summary>
    ''' Every helper advances offset and bytesOffset together, which keeps the link positions
    ''' recorded during building equal to real file offsets. This one advances by the length of the
    ''' UTF-8 encoding.
    ''' </summary>
    Public Sub StringInBuffer(stringa As String, ByRef Buffer As Byte(), ByRef offset As Integer)
        ' Callers size the buffers so the encoded text fits; Array.Copy throws otherwise.
        Dim boo As Byte() = System.Text.Encoding.GetEncoding(65001).GetBytes(stringa)
        Array.Copy(boo, 0, Buffer, offset, boo.Length)
        offset = offset + boo.Length
        bytesOffset = bytesOffset + boo.Length
    End Sub

    Private Function CutToBytes(ByVal testo As String, ByVal massimo As Integer) As String
        ' Drops trailing characters until the UTF-8 text fits in massimo bytes.
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(65001)
        ' Removes one character at a time from the end. A high surrogate left at the end is
        ' removed too, so a surrogate pair is never split. "ab€" (5 bytes) cut to 3 becomes "ab".
        While testo.Length > 0 AndAlso enc.GetByteCount(testo) > massimo
            testo = testo.Substring(0, testo.Length - 1)
            If testo.Length > 0 AndAlso Char.IsHighSurrogate(testo(testo.Length - 1)) Then testo = testo.Substring(0, testo.Length - 1)
        End While
        Return testo
    End Function

    Private Function PadToBytes(ByVal testo As String, ByVal larghezza As Integer) As String
        ' Appends null characters until the UTF-8 text fills larghezza bytes.
        Dim conta As Integer = System.Text.Encoding.GetEncoding(65001).GetByteCount(testo)
        ' Math.Max keeps text already at or over the width unchanged. After CutToBytes, 29 bytes
        ' padded to 32 get three nulls.
        Return testo & New String(vbNullChar, Math.Max(0, larghezza - conta))
    End Function

    ''' <summary>
    ''' Used for the TX terminator byte.
    ''' </summary>
    Public Sub NumberInBuffer(numero As Byte, ByRef Buffer As Byte(), ByRef offset As Integer)
        Buffer(offset) = numero
        offset = offset + 1
        bytesOffset = bytesOffset + 1
    End Sub

    Public Sub NumberInBuffer(numero As UInt16, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        ' Len of a value type is its storage size: 2 here, 4 for UInt32 and Integer, 8 for UInt64
        ' and Double. BitConverter emits the machine's byte order, little-endian on x86/x64, which
        ' the ID block's zero byte-order field declares.
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    Public Sub NumberInBuffer(numero As Int16, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    Public Sub NumberInBuffer(numero As UInt32, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    Public Sub NumberInBuffer(numero As Integer, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    ''' <summary>
    ''' Carries the HD block's nanosecond timestamp.
    ''' </summary>
    Public Sub NumberInBuffer(numero As UInt64, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    Public Sub NumberInBuffer(numero As Single, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub

    ''' <summary>
    ''' Used for minima, maxima, CC parameters and trigger times.
    ''' </summary>
    Public Sub NumberInBuffer(numero As Double, ByRef Buffer As Byte(), ByRef offset As Integer)
        Dim boo As Byte() = BitConverter.GetBytes(numero)
        Array.Copy(boo, 0, Buffer, offset, Len(numero))
        offset = offset + Len(numero)
        bytesOffset = bytesOffset + Len(numero)
    End Sub
End Class

End Namespace
