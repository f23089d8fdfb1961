' Gives registry access through the 32-bit view, turning full paths that start with
' HKEY_LOCAL_MACHINE, HKEY_CURRENT_USER or HKEY_CLASSES_ROOT into a base key plus a subkey path.
' GetKey32 and CreateSubKey32 are the base that every other helper here builds on. Client settings
' are looked up under the current user's ECTSettings key first and then under the local machine's.
' A value found only on the machine side, or a non-Nothing default, is copied into the user key so
' that later reads find it there. Most failures come back as Nothing, an empty string or a skipped
' write rather than an exception.
Imports Microsoft.Win32

Public Module RegistryUtilityModule

#Region "RegistryFunctions"
    ''' <summary>
    ''' restituisce solo le chiavi 32-bit
    ''' </summary>
    Public Function GetKey32(keypath As String, ByVal writable As Boolean) As RegistryKey
        ' The root must be followed by a backslash and must be one of these three roots. For
        ' example, "HKEY_CURRENT_USER\Software\App" opens Software\App under CurrentUser. Any
        ' other root yields Nothing.
        If keypath.ToUpper.StartsWith("HKEY_LOCAL_MACHINE\") Then
            keypath = keypath.Replace("HKEY_LOCAL_MACHINE\", "")

            Try
                ' OpenSubKey returns Nothing for a missing subkey, and any exception, such as
                ' denied write access, is turned into Nothing as well.
                Return RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                Return Nothing
            End Try

        ElseIf keypath.ToUpper.StartsWith("HKEY_CURRENT_USER\") Then
            keypath = keypath.Replace("HKEY_CURRENT_USER\", "")

            Try
                Return RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                Return Nothing
            End Try

        ElseIf keypath.ToUpper.StartsWith("HKEY_CLASSES_ROOT\") Then
            keypath = keypath.Replace("HKEY_CLASSES_ROOT\", "")

            Try
                Return RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32).OpenSubKey(keypath, writable)
            Catch
                Return Nothing
            End Try

        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Opens the key if it exists or creates it if not, under the same three roots. An unknown root
    ''' or any exception leaves R at Nothing.
    ''' </summary>
    Public Function CreateSubKey32(ByVal keypath As String) As RegistryKey
        Dim R As RegistryKey = Nothing

        If keypath.ToUpper.StartsWith("HKEY_LOCAL_MACHINE\") Then
            keypath = keypath.Replace("HKEY_LOCAL_MACHINE\", "")

            Try
                R = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try

        ElseIf keypath.ToUpper.StartsWith("HKEY_CURRENT_USER\") Then
            keypath = keypath.Replace("HKEY_CURRENT_USER\", "")

            Try
                R = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try

        ElseIf keypath.ToUpper.StartsWith("HKEY_CLASSES_ROOT\") Then
            keypath = keypath.Replace("HKEY_CLASSES_ROOT\", "")

            Try
                R = RegistryKey.OpenBaseKey(RegistryHive.ClassesRoot, RegistryView.Registry32).CreateSubKey(keypath)
            Catch
            End Try
        End If

        Return R
    End Function

    Public Function RegistryKeyExists(keyname As String) As Boolean
        ' True only when the key opens for reading, so a key that exists but cannot be read counts
        ' as absent here.
        Return Not GetKey32(keyname, False) Is Nothing
    End Function

    Public Function RegistryValueExists(keyname As String, ValueName As String) As Boolean
        Dim boo As Boolean = False
        Dim K As RegistryKey = GetKey32(keyname, False)
        ' Value names are matched with exact, case-sensitive string equality. A key that cannot be
        ' opened gives False.
        If Not K Is Nothing Then boo = Array.IndexOf(K.GetValueNames, ValueName) > -1
        Return boo
    End Function

    Public Function GetValue(ByVal KeyFullName As String, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        ' When the key cannot be opened the result is Nothing, not Defaultvalue. Defaultvalue is
        ' returned only when the key opens but lacks the value.
        If Not GetKey32(KeyFullName, False) Is Nothing Then
            Return GetKey32(KeyFullName, False).GetValue(ValueName, Defaultvalue)
        End If
        Return Nothing
    End Function

    Public Sub SetValue(ByVal KeyFullName As String, ByVal ValueName As String, ByVal Value As Object)
        ' Tries to open the key for writing first and falls back to creating it, so a missing path
        ' is built before the write. If both fail, or SetValue throws, the call silently does
        ' nothing.
        Dim R As RegistryKey = GetKey32(KeyFullName, True)

        If R Is Nothing Then
            R = CreateSubKey32(KeyFullName)
        End If

        If Not R Is Nothing Then
            Try
                R.SetValue(ValueName, Value)
            Catch
            End Try
        End If
    End Sub

    Public Sub DeleteValue(ByVal KeyFullName As String, ByVal ValueName As String)
        ' RegistryKey.DeleteValue throws for a missing value, and that exception is swallowed, so
        ' deleting an absent value or key has no effect.
        Dim R As RegistryKey = GetKey32(KeyFullName, True)

        If Not R Is Nothing Then
            Try
                R.DeleteValue(ValueName)
            Catch
            End Try
        End If
    End Sub

    Public Function JalriRiaRegistrySubKeys(ByVal rootkeyname As String) As List(Of String)
        Dim retlist As New List(Of String)
        ' rootkeyname is appended without a separator, so it must start with a backslash, e.g.
        ' "\Profiles" opens ECUCommClient\Profiles. The user key wins and the machine key is the
        ' fallback. If neither opens, the list is empty.
        Dim R As RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient" & rootkeyname, False)
        If R Is Nothing Then
            R = GetKey32("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient" & rootkeyname, False)
        End If
        If Not R Is Nothing Then
            ' Only the names of the immediate subkeys are returned, and the key is closed once
            ' they are read.
            retlist = R.GetSubKeyNames.ToList
            R.Close()
        End If
        Return retlist
    End Function

#End Region

#Region "Get/Set registry values (public)"
    Public Function GetPseudoProgrammerRegistryValue(ByVal Elemento As String) As String
        Try
            ' A missing key makes GetKey32 return Nothing, so the chained GetValue throws. That
            ' case, like a value that CStr cannot convert, ends as an empty string.
            Return CStr(GetKey32("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommProg", False).GetValue(Elemento, ""))
        Catch ex As Exception
            Return ""
        End Try


    End Function
    Public Function GetEcuComServerRegistryValue(ByVal Elemento As String) As String
        Try
            ' Same pattern as above, applied to the server key.
            Return CStr(GetKey32("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommServer", False).GetValue(Elemento, ""))
        Catch ex As Exception
            Return ""
        End Try


    End Function
    Public Function GetJalriRiaSettingRegistryValue(ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        Dim ReturnValue As Object = Nothing
        ' Lookup order: user key, then machine key, then the default. With none of these, Nothing
        ' is returned.
        If RegistryValueExists("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", ValueName) Then
            ReturnValue = GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", False).GetValue(ValueName, Defaultvalue)
        ElseIf RegistryValueExists("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", ValueName) Then
            ReturnValue = GetKey32("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", False).GetValue(ValueName, Defaultvalue)
            ' A value present only under the machine key is copied to the user key, so the next
            ' read stops at the first branch.
            If Not ReturnValue Is Nothing Then
                SetJalriRiaSettingRegistryValue(ValueName, ReturnValue)
            End If
        ElseIf Not Defaultvalue Is Nothing Then
            ' The default is returned, and stored under the current user so the next read finds it
            ' there.
            ReturnValue = Defaultvalue
            SetJalriRiaSettingRegistryValue(ValueName, Defaultvalue)
        End If
        Return ReturnValue
    End Function
    ''' <summary>
    ''' The form most callers use: a leading flag (always False there) before the name. A read never
    ''' writes, so the flag changes nothing.
    ''' </summary>
    Public Function GetJalriRiaSettingRegistryValue(ByVal writable As Boolean, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        Return GetJalriRiaSettingRegistryValue(ValueName, Defaultvalue)
    End Function
    Public Sub SetJalriRiaSettingRegistryValue(ByVal ValueName As String, ByVal Value As Object)
        If GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True) Is Nothing Then 'crea directory
            ' Creates the ECTSettings path under the current user when it cannot be opened for
            ' writing. The Replace leaves a path relative to CurrentUser, ending in
            ' ECUCommClient\ECTSettings.
            Registry.CurrentUser.CreateSubKey(Replace("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient", "HKEY_CURRENT_USER\", "") & "\ECTSettings")
        End If
        ' A Nothing value is skipped, because RegistryKey.SetValue rejects a null value.
        If Value IsNot Nothing Then GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True).SetValue(ValueName, Value)
    End Sub
    Public Function GetJalriRiaSettingSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, Optional ByVal Defaultvalue As Object = Nothing) As Object
        Dim RootKey As String = "HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient"
        ' The machine root is used only when the subkey is missing for the user but present on the
        ' machine. In every other case, including both missing, the user root is used.
        If Not RegistryKeyExists("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings" & "\" & SubKeyName) And RegistryKeyExists("HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings" & "\" & SubKeyName) Then
            RootKey = "HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient"
        End If
        ' ECTSettings is opened writable so the subkey can be created beneath it. If it cannot be
        ' opened, nothing is created and the function returns Nothing.
        Dim SettingsKey As Microsoft.Win32.RegistryKey = GetKey32(RootKey & "\ECTSettings", True)
        If Not SettingsKey Is Nothing Then
            If SettingsKey.OpenSubKey(SubKeyName, True) Is Nothing Then
                SettingsKey.CreateSubKey(SubKeyName)
            End If
            SettingsKey.Close()


            ' With the user root, a missing value returns Defaultvalue without storing it, unlike
            ' GetJalriRiaSettingRegistryValue, which saves the default.
            Dim ReturnValue As Object = GetKey32(RootKey & "\ECTSettings" & "\" & SubKeyName, False).GetValue(ValueName, Defaultvalue)

            ' A value read from the machine key is copied into the user key; a missing value with
            ' no default copies nothing.
            If RootKey = "HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommClient" AndAlso ReturnValue IsNot Nothing Then
                SetJalriRiaSettingSubKeyRegistryValue(SubKeyName, ValueName, ReturnValue)
            End If

            Return ReturnValue

        End If
        Return Nothing
    End Function

    Public Sub SetJalriRiaSettingSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object)
        ' Writes only under the current user, creating SubKeyName first when it is absent. If
        ' ECTSettings cannot be opened for writing, nothing is written.
        Dim SettingsKey As Microsoft.Win32.RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True)
        If Not SettingsKey Is Nothing Then
            If SettingsKey.OpenSubKey(SubKeyName, True) Is Nothing Then
                SettingsKey.CreateSubKey(SubKeyName)
            End If
            SettingsKey.Close()

            GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings" & "\" & SubKeyName, True).SetValue(ValueName, Value)
        End If
    End Sub



#End Region

#Region "Wrappers for common values (public)"
    Public Sub SetJalriRiaSubKeyRegistryValue(ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object)
        ' Same open-create-write sequence, but the subkey sits directly under ECUCommClient rather
        ' than under ECTSettings.
        Dim ClientKey As Microsoft.Win32.RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient", True)
        If Not ClientKey Is Nothing Then
            If ClientKey.OpenSubKey(SubKeyName, True) Is Nothing Then
                ClientKey.CreateSubKey(SubKeyName)
            End If
            ClientKey.Close()

            GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient" & "\" & SubKeyName, True).SetValue(ValueName, Value)
        End If
    End Sub
    Public Function GetJalriRiaPathANDAddSubFolder(ByVal SubFolderName As String) As String
        ' Joins the Path setting and the folder with a backslash. The default passed here is not
        ' Nothing, so a missing Path setting is also stored in the user key on this call.
        Return CStr(GetJalriRiaSettingRegistryValue("Path", "")) & "\" & SubFolderName
    End Function


    ''' <summary>
    ''' Carica il valore di Ip del Client.
    ''' </summary>
    Public Function CaricaIPClientDaRegistro(ByVal ForcedIP As String) As String
        If String.IsNullOrEmpty(ForcedIP) Then
            Return CStr(GetJalriRiaSettingRegistryValue("IP", "127.0.0.1"))
        Else
            Return ForcedIP
        End If
    End Function

    Public Sub SalvaIPClientInRegistro(ByVal VALORE As String)
        ' Writes directly without creating the key. If ECTSettings cannot be opened for writing,
        ' GetKey32 returns Nothing and this line throws.
        GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True).SetValue("IP", VALORE)
    End Sub


    Public Function CaricaIP2ClientDaRegistro() As String
        Return CStr(GetJalriRiaSettingRegistryValue("IP2", "127.0.0.1"))
    End Function

    Public Sub SalvaIP2ClientInRegistro(ByVal VALORE As String)
        GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\ECUCommClient\ECTSettings", True).SetValue("IP2", VALORE)
    End Sub

#End Region

#Region "Get/Set generic registry value (public)"
    Public Function CaricaSettaggioGenericoDaRegistro(ByVal stringadona As String) As String
        Dim rootkey As Long = -1

        Dim resultstring As String = ""
        Dim keystring As String = ""
        Dim valuestring As String = ""

        Dim pezzi() As String = Split(stringadona, "\")
        ' At least three segments are needed: root, key and value name. Fewer segments show a
        ' message box and return an empty string.
        If UBound(pezzi) >= 2 Then
            'CASO DATO STRINGA
            Dim rootstring As String
            rootstring = pezzi(0)
            valuestring = pezzi(UBound(pezzi))
            ' The key path lies between the root and the value name. For
            ' "HKEY_CURRENT_USER\Software\App\Width", the start is Len(root)+2 and the length is
            ' the total minus the root, the value name and the two separators, which gives
            ' "Software\App".
            keystring = Mid(stringadona, Len(rootstring) + 2, Len(stringadona) - Len(rootstring) - Len(valuestring) - 2)
            Try
                ' A missing key (GetKey32 returns Nothing) or a value CStr cannot convert ends as
                ' an empty string.
                resultstring = CStr(GetKey32(rootstring & "\" & keystring, False).GetValue(valuestring, ""))
            Catch
                resultstring = ""
            End Try

        Else
            MsgBox("Error while trying to read the registry value" & vbCrLf & "Root:   " & rootkey & vbCrLf & "Key:    " & keystring & vbCrLf & "Name:   " & valuestring)
        End If

        Return resultstring

    End Function
#End Region

#Region "Get ELVENO registry tree (public)"
    ''' <summary>
    ''' Walks this subtree of the local machine's 32-bit view depth-first and returns it as text,
    ''' with bracketed key headers followed by name=value lines.
    ''' </summary>
    Public Function GetELVENORegistryTree() As String
        Dim ssropot As String = "Software\ELVENO Technology Srl"
        Dim Contenuto As String = ""
        Call EnumAllKeys(ssropot, Contenuto, 0)
        Return Contenuto
    End Function
    Private Sub EnumAllKeys(ByVal KeyName As String, ByRef Result As String, InDeep As Integer)
        Dim Tab As String = ""
        If InDeep > 0 Then
            ' Each level of depth indents its lines by one more space.
            Tab = New String(" "c, InDeep)
        End If
        ' The header is written before the key is opened, so a key that cannot be read still
        ' appears as a header with no values beneath it.
        Result = Result & Tab & "[HKEY_LOCAL_MACHINE\" & Adject4key32ELVENO(KeyName) & "]" & vbCrLf
        Dim R As RegistryKey = GetKey32("HKEY_LOCAL_MACHINE\" & KeyName, False)
        If R Is Nothing Then Return

        ' get all values of key
        For i As Integer = 0 To R.GetValueNames.Length - 1
            Dim nome As String = R.GetValueNames(i)
            Dim cont As String = R.GetValue(nome).ToString
            ' "@" is the notation for a key's default value, and names are written in quotes.
            Dim cntr As String = "@"
            If nome IsNot "" Then
                cntr = """" & nome & """"
            End If
            Result = Result & Tab & cntr & "=" & cont & vbCrLf
        Next

        ' A blank line separates a key's values from its subkeys.
        Result = Result & vbCrLf

        ' loop throught all subkeys
        For i As Integer = 0 To R.GetSubKeyNames.Length - 1
            Dim subKey As String = R.GetSubKeyNames(i)
            ' Recursion adds one level of depth, and Result is passed ByRef so every level appends
            ' to the same text.
            EnumAllKeys(KeyName & "\" & subKey, Result, InDeep + 1)
        Next i

    End Sub

    Private Function Adject4key32ELVENO(KeyName As String) As String
        'se ho s.o. 64 bit "Software\Wow6432Node\ELVENO
        If CommonModuleAC.Is64BitOperatingSystem Then
            ' On a 64-bit OS the header shows the Wow6432Node path, which is where the 32-bit
            ' view's keys lie in the 64-bit tree.
            Adject4key32ELVENO = Replace(KeyName, "Software\ELVENO Technology Srl", "Software\Wow6432Node\ELVENO Technology Srl")
        Else
            Adject4key32ELVENO = KeyName
        End If
    End Function
#End Region

    ''' <summary>
    ''' Reads the default value of HTTP\shell\open\command, lowercases it and removes the quotes. If
    ''' the result does not end in "exe", everything after the last ".exe" is cut off, so
    ''' "\"c:\b\x.exe\" -url \"%1\"" becomes c:\b\x.exe.
    ''' </summary>
    Public Function GetDefaultBrowser() As String
        Dim browser As String = String.Empty
        Dim key As RegistryKey = Nothing
        Try
            key = Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
            'trim off quotes
            browser = key.GetValue(Nothing).ToString().ToLower().Replace("""", "")
            If Not browser.EndsWith("exe") Then
                'get rid of everything after the ".exe"
                browser = browser.Substring(0, browser.LastIndexOf(".exe") + 4)
            End If
        Finally
            ' The key is closed in Finally, but with no Catch, a missing key or value lets the
            ' exception reach the caller.
            If Not key Is Nothing Then key.Close()
        End Try
        Return browser
    End Function

End Module
