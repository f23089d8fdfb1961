Imports System.IO

''' <summary>
''' What the programs the tests start read from the registry, written each time and flushed: each program is a process
''' of its own that reads the registry from disk, and Mono writes changes out only later.
''' </summary>
Friend Module EcuServerRegistry
    ''' <summary>What the communication server's installer writes (stubs/setup-registry.sh): the programs stop at start without it.</summary>
    Sub Write()
        Using server As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\ELVENO Technology Srl\ECUCommServer")
            server.SetValue("Class", "ECUCommServer.Application")
            server.SetValue("FileName", Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "Bin", "ECUCommServer.exe")))
            server.SetValue("WinName", "ECServer TCP/IP")
            server.Flush()
        End Using
    End Sub

    ''' <summary>The data folder (registry value Path) the programs use, and the communication server's key.</summary>
    Sub WriteDataPath(ByVal dataPath As String)
        CalneZa.RegistryUtilityModule.SetJalriRiaSettingRegistryValue("Path", dataPath)
        Using settings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True)
            settings.Flush()
        End Using
        Write()
    End Sub
End Module
