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

End Class
