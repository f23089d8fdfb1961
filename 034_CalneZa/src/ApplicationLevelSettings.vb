Imports System.IO
''' <summary>
''' Uno dei setting a livello Applicazione
''' </summary>
<Serializable()> Public Class JalroTec

    ''' <summary>
    ''' Valore del setting
    ''' </summary>
    Public settingValue As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Dichiarazione del Setting dalla stringa Value
    ''' </summary>
    ''' <param name="value">Valore in stringa</param>
    Public Sub New(ByVal value As String)
        settingValue = value
    End Sub

    ''' <summary>
    ''' Dichiarazione del Setting dalla Valore in formato booleano
    ''' </summary>
    ''' <param name="value">Valore Booleano</param>
    Public Sub New(ByVal value As Boolean)
        settingValue = Me.BoolToString(value)
    End Sub

    ''' <summary>
    ''' Dichiarazione del Setting dalla Valore in formato intero
    ''' </summary>
    ''' <param name="value">Valore Intero</param>
    Public Sub New(ByVal value As Integer)
        settingValue = value.ToString.Trim
    End Sub

    ''' <summary>
    ''' Trasforma un valore booleano in Stringa
    ''' </summary>
    ''' <param name="valuein">Valore Booleano</param>
    ''' <returns>Stringa della vlore Booleano</returns>
    Private Function BoolToString(ByVal valuein As Boolean) As String
        If valuein = True Then
            Return Boolean.TrueString
        Else
            Return Boolean.FalseString
        End If
    End Function

End Class
''' <summary>
''' Gestione dei settaggi a livello della Intera Applicazione
''' </summary>
Public Class ECTGPSettings


    ''' <summary>
    ''' Nome Applicazione
    ''' </summary>
    ''' <remarks></remarks>
    Dim mAppname As String

    ''' <summary>
    ''' Nome del DB dei Settings
    ''' </summary>
    ''' <remarks></remarks>
    Dim mFileNAme As String

    ''' <summary>
    ''' Tabella dei Settings
    ''' </summary>
    ''' <remarks></remarks>
    Dim mSettingTable As DataSet

    ''' <summary>
    ''' Creazione dei Settings a livello di applicazione. Usa Application DATA
    ''' </summary>
    ''' <param name="folder">The special folder the settings live under (callers pass ApplicationData)</param>
    ''' <param name="Appname"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal folder As Environment.SpecialFolder, ByVal Appname As String)

        mAppname = Appname

        ' Each folder level is created in turn, the parent first and then its ECT subfolder. Any
        ' failure here is not caught and escapes the constructor.
        Dim dirdest As String = System.Environment.GetFolderPath(folder) & "\ELVENO Technology"
        If System.IO.Directory.Exists(dirdest) = False Then
            System.IO.Directory.CreateDirectory(dirdest)
        End If
        dirdest = System.Environment.GetFolderPath(folder) & "\ELVENO Technology\ECT"
        If System.IO.Directory.Exists(dirdest) = False Then
            System.IO.Directory.CreateDirectory(dirdest)
        End If

        Dim directoryNAme As String = System.Environment.GetFolderPath(folder) & "\ELVENO Technology\ECT\" & Appname
        Dim directoryNAme2 As String = System.Environment.GetFolderPath(folder) & "\ELVENO Technology\" & Appname
        ' A settings folder found directly under the parent, with no ECT copy yet, is moved into
        ' ECT so its file is kept. The move runs only when the target is missing, because
        ' Directory.Move fails if the destination already exists.
        If System.IO.Directory.Exists(directoryNAme2) = True And System.IO.Directory.Exists(directoryNAme) = False Then
            System.IO.Directory.Move(directoryNAme2, directoryNAme)
        End If
        If System.IO.Directory.Exists(directoryNAme) = False Then
            System.IO.Directory.CreateDirectory(directoryNAme)
        End If

        ' For Appname "Foo" this gives ...\ECT\Foo\Foo.MDBX. CreateFile only accepts the .MDBX
        ' extension.
        mFileNAme = directoryNAme & "\" & Appname & ".MDBX"
        ' The file is read once here. Every later read uses this in-memory DataSet, so edits made
        ' to the file afterwards are not seen.
        mSettingTable = GetSettingsTable()
    End Sub


    ''' <summary>
    ''' Estrae il SettingTable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSettingsTable() As DataSet
        Dim ret As New DataSet
        ' If the template cannot be copied, ReadXml fails on the missing file and the error is
        ' swallowed. The DataSet then has no "Settings" table, so every read returns its default
        ' and every write returns False.
        If System.IO.File.Exists(mFileNAme) = False Then CreateFile(mFileNAme)
        Try
            ret = New DataSet
            ret.ReadXml(mFileNAme)
        Catch ex As Exception
            ret = Nothing
        End Try

        If ret Is Nothing Then
            'file xml danneggiato lo cancello
            Try
                System.IO.File.Delete(mFileNAme)
            Catch ex As Exception
            End Try
            'ancora un tentativo
            CreateFile(mFileNAme)
            Try
                ret = New DataSet
                ret.ReadXml(mFileNAme)
            Catch ex As Exception
            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Estrae un Valore di General Setting
    ''' </summary>
    ''' <param name="VariableName">Nome Risorsa</param>
    ''' <param name="DefaultValueBool">Valore Booleano</param>
    ''' <returns>Risorsa dell'applicazione Booleana</returns>
    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValueBool As Boolean) As JalroTec
        Dim valueInt As String = BoolToString(DefaultValueBool)
        Return GetGeneralSetting(VariableName, valueInt)
    End Function

    ''' <summary>
    ''' Converte un Booleano in stringa
    ''' </summary>
    ''' <param name="valuein">Stringa Booleana</param>
    ''' <returns>Valore Booleano</returns>
    Private Function BoolToString(ByVal valuein As Boolean) As String
        If valuein = True Then
            Return Boolean.TrueString
        Else
            Return Boolean.FalseString
        End If
    End Function

    ''' <summary>
    ''' Estrae un Valore di General Setting
    ''' </summary>
    ''' <param name="VariableName">Nome risorsa</param>
    ''' <param name="DefaultValueInt">Valore Integer</param>
    ''' <returns>Valore di Risorsa come Integer</returns>
    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValueInt As Integer) As JalroTec
        Dim valueInt As String = DefaultValueInt.ToString.Trim
        Return GetGeneralSetting(VariableName, valueInt)
    End Function

    ''' <summary>
    ''' Estrae un Valore di General Setting
    ''' </summary>
    ''' <param name="VariableName">Nome della risorsa</param>
    ''' <param name="DefaultValue">Valore della risorsa</param>
    ''' <returns>Risorsa in formato stringa</returns>
    ''' <remarks></remarks>
    Public Function GetGeneralSetting(ByVal VariableName As String, ByVal DefaultValue As String) As JalroTec
        ' All the General overloads read and write the fixed section "General".
        Return GetSetting("General", VariableName, DefaultValue)
    End Function

    ''' <summary>
    ''' Estrae un Valore di General Setting
    ''' </summary>
    ''' <param name="SectionName">Nome della Sorgente</param>
    ''' <param name="VariableName">Nome della risorsa</param>
    ''' <param name="DefaultValue">Valore di default della risorsa</param>
    ''' <returns>Valore di ritorno della famiglia nomesorgente/nomerisorsa</returns>
    ''' <remarks></remarks>
    Public Function GetSetting(ByVal SectionName As String, ByVal VariableName As String, ByVal DefaultValue As String) As JalroTec
        ' A new object is returned on every call. It holds the default unless a matching row is
        ' found and read without error.
        Dim ret As New JalroTec
        ret.settingValue = DefaultValue
        If mSettingTable IsNot Nothing Then
            Try
                If mSettingTable.Tables.Contains("Settings") = True Then
                    ' Single quotes are doubled for the Select filter, so the name it's becomes
                    ' 'it''s'. If several rows match, only the first one is used.
                    Dim Toreturn As DataRow() = mSettingTable.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    If Toreturn.Length > 0 Then
                        ' A DBNull Value cannot convert to String and throws here. The catch then
                        ' leaves the default in place.
                        ret.settingValue = Toreturn(0)("Value")
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Setta un valore di General Setting
    ''' </summary>
    ''' <param name="VariableName">Nome della Risorsa</param>
    ''' <param name="setting">Valore della risorsa</param>
    ''' <returns><b>TRUE</b>=ok,<b>FALSE</b>=errore</returns>
    ''' <remarks></remarks>
    Public Function SetGeneralSetting(ByVal VariableName As String, ByVal setting As JalroTec) As Boolean
        Return SetSetting("General", VariableName, setting)
    End Function


    ''' <summary>
    ''' Setta un valore di General Setting
    ''' </summary>
    ''' <param name="Sectionname">Nome della Sorgente</param>
    ''' <param name="VariableName">Nome della Risorsa</param>
    ''' <param name="setting">Val;ore della Risorsa</param>
    ''' <returns><b>TRUE</b>=ok,<b>FALSE</b>=errore</returns>
    ''' <remarks></remarks>
    Public Function SetSetting(ByVal Sectionname As String, ByVal VariableName As String, ByVal setting As JalroTec) As Boolean
        Dim retBOOL As Boolean = False
        If mSettingTable IsNot Nothing Then
            Try
                If mSettingTable.Tables.Contains("Settings") = True Then
                    Dim Toreturn As DataRow() = mSettingTable.Tables("Settings").Select("Section='" & Replace(Sectionname, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    ' For an existing row the file is rewritten only when the value differs.
                    ' Setting the same value again leaves the file untouched.
                    If Toreturn.Length > 0 Then
                        If CStr(Toreturn(0)("Value")) <> setting.settingValue Then
                            ' The row is changed in memory before WriteXml runs. If the write
                            ' throws, memory holds the new value while the file keeps the old one.
                            Toreturn(0)("Value") = setting.settingValue
                            ' WriteXml uses DataSetName as the root element of the file.
                            If mSettingTable.DataSetName <> mAppname Then mSettingTable.DataSetName = mAppname
                            mSettingTable.AcceptChanges()
                            ' The whole file is rewritten on every change. The embedded schema
                            ' lets a later ReadXml rebuild the Settings columns.
                            mSettingTable.WriteXml(mFileNAme, XmlWriteMode.WriteSchema)
                        End If
                    Else
                        ' Assumes the table has Section, Variable and Value columns. If one is
                        ' missing an exception is thrown, which is caught.
                        Dim dr As DataRow = mSettingTable.Tables("Settings").NewRow
                        dr("Section") = Sectionname
                        dr("Variable") = VariableName
                        dr("Value") = setting.settingValue
                        mSettingTable.Tables("Settings").Rows.Add(dr)
                        If mSettingTable.DataSetName <> mAppname Then mSettingTable.DataSetName = mAppname
                        mSettingTable.AcceptChanges()
                        mSettingTable.WriteXml(mFileNAme, XmlWriteMode.WriteSchema)
                    End If
                    retBOOL = True
                End If
            Catch ex As Exception
                Dim messaggio As String = ex.Message
            End Try
        End If

        Return retBOOL
    End Function
    ''' <summary>
    ''' Cancella un General Setting
    ''' </summary>
    ''' <param name="VariableName">Nome della Risorsa</param>
    ''' <returns><b>TRUE</b>=ok,<b>FALSE</b>=errore</returns>
    ''' <remarks></remarks>
    Public Function DeleteSetting(ByVal VariableName As String) As Boolean
        ' Only the General section can be deleted from outside this class, because the sectioned
        ' overload is Private.
        Return DeleteSetting("General", VariableName)
    End Function

    ''' <summary>
    ''' Cancella un Setting
    ''' </summary>
    ''' <param name="Sectionname">Nome della Sorgente</param>
    ''' <param name="VariableName">Nome della Risorsa</param>
    ''' <returns><b>TRUE</b>=ok,<b>FALSE</b>=errore</returns>
    ''' <remarks></remarks>
    Private Function DeleteSetting(ByVal Sectionname As String, ByVal VariableName As String) As Boolean
        Dim retBOOL As Boolean = False
        If mSettingTable IsNot Nothing Then
            Try
                If mSettingTable.Tables.Contains("Settings") = True Then
                    Dim Toreturn As DataRow() = mSettingTable.Tables("Settings").Select("Section='" & Replace(Sectionname, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")
                    If Toreturn.Length > 0 Then
                        ' Only the first matching row is removed, so duplicates stay in the table.
                        Toreturn(0).Delete()
                        If mSettingTable.DataSetName <> mAppname Then mSettingTable.DataSetName = mAppname
                        ' AcceptChanges takes the deleted row out of the Rows collection before
                        ' the file is written.
                        mSettingTable.AcceptChanges()
                        mSettingTable.WriteXml(mFileNAme, XmlWriteMode.WriteSchema)
                        retBOOL = True
                    End If
                End If
            Catch ex As Exception
                Dim messaggio As String = ex.Message
            End Try

        End If
        Return retBOOL
    End Function

    ''' <summary>
    ''' Crea un file dei Settings se non esiste
    ''' </summary>
    ''' <param name="databaseFileName">Nome del file di DB</param>
    ''' <returns><b>TRUE</b>=ok,<b>FALSE</b>=errore</returns>
    ''' <remarks></remarks>
    Public Function CreateFile(ByVal databaseFileName As String) As Boolean
        Dim retBool As Boolean = False

        ' The extension test ignores case. Any other extension returns False and creates nothing.
        If System.IO.Path.GetExtension(databaseFileName).ToUpper.Trim = ".MDBX" Then

            ' An existing file is never overwritten and counts as success.
            If System.IO.File.Exists(databaseFileName) = True Then
                retBool = True
            Else
                Try
                    'cerco il template verso la Installation Path
                    Dim dirBusiness As String = RegistryUtilityModule.GetJalriRiaSettingRegistryValue("Path", "")
                    ' The template is looked up under the installation path read from the registry
                    ' value "Path". If that value is empty, the path becomes
                    ' \Templates\Template.XDBX on the current drive.
                    If System.IO.File.Exists(dirBusiness & "\Templates\Template.XDBX") Then
                        Try
                            System.IO.File.Copy(dirBusiness & "\Templates\Template.XDBX", databaseFileName, True)

                            ' The sibling file with the same base name, Foo.MDBX giving Foo.ADBX,
                            ' is deleted. If that delete fails, the result is unchanged.
                            Dim databaseFileName2 As String = Path.GetDirectoryName(databaseFileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(databaseFileName) & ".ADBX"
                            If System.IO.File.Exists(databaseFileName2) Then
                                Try
                                    System.IO.File.Delete(databaseFileName2)
                                Catch ex As Exception
                                End Try
                            End If
                            retBool = True
                        Catch ex As Exception
                            Dim errormessage As String = ex.Message
                        End Try
                    End If

                Catch ex As Exception
                    Dim errormessage As String = ex.Message
                End Try
            End If
        End If
        Return retBool
    End Function
End Class
