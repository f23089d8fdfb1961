Imports System.IO

''' <summary>
''' What the communication server's installer writes (stubs/setup-registry.sh): the programs the tests start stop at
''' start without it. Written each time and flushed, as each program is a process of its own that reads the registry
''' from disk.
''' </summary>
Friend Module EcuServerRegistry
    Sub Write()
        Using server As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\ELVENO Technology Srl\ECUCommServer")
            server.SetValue("Class", "ECUCommServer.Application")
            server.SetValue("FileName", Path.GetFullPath(Path.Combine(System.AppContext.BaseDirectory, "..", "..", "..", "Bin", "ECUCommServer.exe")))
            server.SetValue("WinName", "ECServer TCP/IP")
            server.Flush()
        End Using
    End Sub
End Module
