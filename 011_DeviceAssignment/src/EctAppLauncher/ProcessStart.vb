Namespace EctAppLauncher
    Module ProcessStart
        ''' <summary>
        ''' Starts a tool and does not wait for it; False when it cannot be started. Under Mono a
        ''' .exe is run by the runtime itself, and the path's "\" separators are turned into the
        ''' system's and the path made full (starting a process neither maps them nor finds a relative
        ''' path). The tool inherits the current folder.
        ''' </summary>
        Public Function ExecProcessAndLetGo(ByVal fileName As String, ByVal arguments As String) As Boolean
            Try
                Process.Start(New ProcessStartInfo(IO.Path.GetFullPath(fileName.Replace("\"c, IO.Path.DirectorySeparatorChar)), arguments) With {.UseShellExecute = False})
                Return True
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                Return False
            End Try
        End Function
    End Module
End Namespace
