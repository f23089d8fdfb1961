' Keeps the member names of the older EvmeLor copy working by handing each call on to the member
' that now does the work. Some of these members build a file name on the way: the folder, a
' backslash, the base name, an optional ELF extension and ".XML". The registry members go to the
' multi-device forms, so the old and new names read and write the same values.
Imports CalneZa.RegistryUtilityModule
Namespace Global.DorroLio

' The names under which the older copy of EvmeLor (004) offered these members, still called by the
' tools: each one hands on to the member that does the work here.
Partial Public Class EvmeLor

    Public Function GetDevice_BaseName(ByVal IndiceDevice As Integer) As String
        Return GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice)
    End Function

    Public Function GetDevice_Path_DaStringa(ByVal stringa As String) As String
        Return GetDevice_Path_FromStringa(stringa)
    End Function

    Public Function GetDevice_PathAndBaseName(ByVal IndiceDevice As Integer) As String
        ' For example, folder Dev and base ABC give Dev\ABC.XML.
        Return GetDevice_Path_FromDeviceDatabaseIndex(IndiceDevice) & "\" & GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceDevice) & ".XML"
    End Function

    Public Function GetDevice_PathAndBaseName_DaStringa(ByVal Stringa As String) As String
        Dim NomeFileBase As String = "", NomeFileComplessivo As String = "", Descrizione As String = ""
        ' Only the complete form is returned; the base name and the description are discarded.
        GetBaseAndCompletoFromUnknown(Stringa, NomeFileBase, NomeFileComplessivo, Descrizione)
        Return NomeFileComplessivo
    End Function

    ''' <summary>Without an ELF extension, the argument comes back unchanged.</summary>
    Public Function GetDevice_ElfedName(ByVal NomeFileFiglio As String) As String
        ' The device is found by its file name, and its ELF extension is then read by that index.
        Dim IndiceFiglio As Integer = GetDevice_Index(NomeFileFiglio)
        Dim EsaminatoElfEstName As String = GetDevice_ElfEstNameDevice(IndiceFiglio)
        If EsaminatoElfEstName = "" Then Return NomeFileFiglio
        ' For example, folder Dev, base ABC and extension X1 give Dev\ABC.X1.XML.
        Return GetDevice_Path_FromDeviceDatabaseIndex(IndiceFiglio) & "\" & GetDevice_BaseNameFromDeviceDatabaseIndex(IndiceFiglio) & "." & EsaminatoElfEstName & ".XML"
    End Function

    Public Function LeggiDeviceBaseDaRegistro() As String
        Return LeggiDeviceBaseDaRegistro_WITHMultiDeviceID()
    End Function

    Public Sub MemorizzaDeviceBaseInRegistro(ByVal nome As String)
        MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(nome)
    End Sub

    Public Sub MemorizzaDeviceCompletoInRegistro(ByVal nome As String)
        MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(nome)
    End Sub

    Public Sub GetBaseAndCompletoFromUnknown(ByVal DbUnknown As String, ByRef DbBase As String, ByRef DbComplete As String, ByRef DbDescrizione As String)
        GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(DbUnknown, DbBase, DbComplete, DbDescrizione)
    End Sub

    Public Sub InheritOldS3IDB()
        Dim myPath As String = CStr(GetJalriRiaSettingRegistryValue("Path", ""))
        Dim fname As String = myPath & "\User\User.IDBX"
    End Sub

End Class
End Namespace
