Imports System.IO
Imports CalneZa
Imports Xunit

''' <summary>
''' The ECU client jobs through the stand-ins of stubs/native: the programs' start check of the
''' communication server, SyneBex reaching ECU memory, and calibrations kept as S-records.
''' </summary>
Public Class EcuClientTests

    ''' <summary>
    ''' The start of the main menu, calibration editor, device manager and programmer stops unless
    ''' the client library exports the settings call of server 2.7.0 or later.
    ''' </summary>
    <Fact>
    Public Sub StartCheckFindsTheServerLibraryAndItsExports()
        Assert.True(FileModule.FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings"))
        Assert.True(FileModule.FunctionExists_in_DLL("BinGen.dll", "binaryGenerator"))
        Assert.False(FileModule.FunctionExists_in_DLL("EcbClientDll.dll", "ecbObj_notExported"))
        Assert.False(FileModule.FunctionExists_in_DLL("NoSuchLibrary.dll", "ecbObj_isConnected"))
    End Sub

    <Fact>
    Public Sub SyneBexWritesThenReadsBackEcuMemory()
        Dim client As New TalvaLor.SyneBex("127.0.0.1", False)
        Assert.True(client.SCO_InitComunicazione("tests"))
        Dim device As String = TalvaLor.SyneBex.VirtualDeviceName_InterfacciaParallela
        ' Fresh bytes each run: the ECU image outlives the test.
        Dim written() As Byte = Guid.NewGuid().ToByteArray().Take(5).ToArray()
        client.SCO_WriteCAN_ArrayBytes_Versioni(device, &H2000UL, written, 0, CByte(written.Length))
        Dim read() As Byte = Nothing
        Assert.Equal(CShort(5), client.SCO_ReadCAN_ArrayBytes_Versioni(True, device, &H2000UL, read, 5))
        Assert.Equal(written, read.Skip(1).ToArray())
        Assert.True(client.SCO_ChiudiServerComunicazione())
        ' Once closed, reads fail instead of giving stale bytes.
        Assert.Equal(CShort(-1), client.SCO_ReadCAN_ArrayBytes_Versioni(True, device, &H2000UL, read, 5))
        Assert.False(client.SCO_ReadNBytesCAN(True, device, &H2000UL, 5, read))
    End Sub

    <Fact>
    Public Sub CalibrationSavedAsS19ReadsBackToTheSameBytes()
        Dim file As String = Path.Combine(Path.GetTempPath(), "EcuClientTests.S19")
        Dim data() As Byte = Enumerable.Range(0, 300).Select(Function(i) CByte((i * 7) And 255)).ToArray()
        Dim index As Integer, failed As Boolean, message As String = ""
        Assert.True(TalvaLor.CalibrationModule.SalvaBufferSRecord("S19", &H8000UL, &H8000UL + 299UL, data, &HFF, file, 0, index, failed, message, Nothing, ""))
        Assert.Equal(0, index)
        Dim back() As Byte = Nothing
        Assert.Equal(0, ECTCalibrationMethods.ConvertiDaSrecord(file, back, message, &H8000UI, &H8000UI + 299UI))
        Assert.Equal(data, back)
    End Sub

    ''' <summary>
    ''' A range past 64 KiB needs the wider address space whatever the extension, and a buffer
    ''' shorter than the range is padded with the fill byte.
    ''' </summary>
    <Fact>
    Public Sub S19RangePast64KUsesWiderAddressesAndPadsShortBuffers()
        Dim file As String = Path.Combine(Path.GetTempPath(), "EcuClientTests.wide.S19")
        Dim data() As Byte = Enumerable.Range(0, 200).Select(Function(i) CByte(i)).ToArray()
        Dim index As Integer, failed As Boolean, message As String = ""
        Assert.True(TalvaLor.CalibrationModule.SalvaBufferSRecord("S19", &HFF00UL, &H100FFUL, data, &HA5, file, 0, index, failed, message, Nothing, ""))
        Assert.Equal(1, index)
        Assert.StartsWith("S2", System.IO.File.ReadAllLines(file)(1))
        Dim back() As Byte = Nothing
        Assert.Equal(0, ECTCalibrationMethods.ConvertiDaSrecord(file, back, message, &HFF00UI, &H100FFUI))
        Assert.Equal(data, back.Take(200).ToArray())
        Assert.All(back.Skip(200), Sub(b) Assert.Equal(CByte(&HA5), b))
        Assert.Equal(512, back.Length)
    End Sub

End Class
