' Turns one stored device record into live state for a display panel, and also hands out display
' slots and reads strip-chart settings. ApplyDeviceRow copies a DataRow into a CtrlWinClass and
' finds the device database file the row names, either directly, through a substitute already
' recorded in pCollection, or by asking the user in frmDeviceChannel. It then makes that file the
' panel's current database and works out the variable's address type. The caller keeps
' pCollection, dCollection and passworddb across calls, so later rows reuse choices and loads made
' for earlier ones. Both strip-chart readers fill ByRef outputs and pass the interval through
' SnapToPowerOfTwo.
Imports System.Data.SqlClient
Imports System
Imports System.IO
Imports System.String
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.Controls
Imports Nevron.Chart
Imports CalneZa
Imports TalvaLor, DorroLio
Imports DevComponents.Instrumentation

Imports DevComponents.Editors
Imports System.Windows.Forms


Imports DevComponents.AdvTree
Imports AppData
Imports AppConfig
Imports Messaging

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader
    ''' <summary>
    ''' Returns False only when no database file can be found for the row; in that case it has also
    ''' removed every control window of the panel and marked the panel unloaded. Otherwise it
    ''' returns True once addressing, database, address type and sampling fields are set on newele.
    ''' </summary>
    Private Function ApplyDeviceRow(ByVal reader As System.Data.DataRow, ByRef newele As CtrlWinClass, ByRef pCollection As List(Of ApplicationState.DatabaseFileEntry), ByRef dCollection As List(Of ApplicationState.DatabaseFileEntry), ByVal numero_pannello As Integer, ByRef passworddb As String, ByVal DeviceMemoryPassword As String) As Boolean
        Dim NomeDevicefile As String = reader("DeviceName")
        newele.VarAddressAndSize.VarSource.FactoryName = reader("FactoryName")
        newele.VarAddressAndSize.VarSource.CustomSize(ApplicationState.ActiveTargetIndex) = reader("MemorySize")
        newele.DtbELFVarType = reader("SourceVarType")
        Dim ECTIDInDb As Integer = reader("EFIID")
        Dim dsName As String = reader("Address")
        ' An address such as "*12" means entry 12 of the static function table; CInt throws if the
        ' text after the star is not a number.
        If dsName.StartsWith("*") Then
            newele.VarAddressAndSize.VarSource.StaticTableIndex = CInt(dsName.Remove(0, 1))
        Else

            ' Any other address is parsed by ValEsa. A negative result leaves kk in its
            ' initialized state instead of setting an address.
            newele.VarAddressAndSize.VarSource.StaticTableIndex = -1
            Dim addr As Int64 = ValEsa(dsName)
            Dim kk As New AddressS()
            kk.Initialize()
            If addr >= 0 Then
                kk.SetAddress(addr)
            Else
                kk.Initialize()
            End If

            newele.VarAddressAndSize.VarSource.FullAddressProperty(ApplicationState.ActiveTargetIndex) = kk
        End If
        Dim BaseOnly As String = ""
        Dim CompleteName As String = ""
        Dim DevicePath As String = ""
        ' ResolveDevicePath runs before UCase, so only a name beginning with exactly ".\DEVICE" is
        ' expanded to the base directory.
        MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(MainForm.DeviceTable.xmlforce(UCase(ResolveDevicePath(NomeDevicefile))), BaseOnly, CompleteName, DevicePath)

        newele.DbMis_set(BaseOnly, CompleteName, DevicePath)

        ' If the stored database file is gone, the code first looks for a substitute the user
        ' already picked for the same database name and base name in an earlier row.
        If System.IO.File.Exists(newele.DbMisCompleto_get) = False Then

            Dim dbstring As String = newele.DbMisBasePuro_get()
            Dim dbPath As String = ""
            For Each dataPlus As ApplicationState.DatabaseFileEntry In pCollection
                If Trim(UCase(dataPlus.DbName)) = Trim(UCase(newele.DbMisBase_get())) And dataPlus.BaseName = dbstring Then
                    dbPath = UCase(dataPlus.DbPath)
                    Exit For
                End If

            Next
            ' With no recorded substitute the user is asked to locate the database. A No answer
            ' leaves dbPath empty, which leads to the unload branch below.
            If dbPath = "" Then

                Dim ss(0) As String

                ss(0) = "[" & newele.DbMisCompleto_get() & "]"
                Dim dialogResult As MsgBoxResult = MessageBoxHelper.ShowTranslated(MainForm.ActiveProject, MainForm.DbNotFoundMessage, MainForm.LocateDbTitle, ApplicationState.LanguageIndex, MsgBoxStyle.YesNo, 18, ss)
                If dialogResult = MsgBoxResult.Yes Then

                    ' These values prepare the shared edit context that frmDeviceChannel reads.
                    ' The requested base and device id tell the dialog what to look for.
                    ApplicationState.DtbEditContext.SelectedName = ""
                    ApplicationState.DtbEditContext.SelectedIndex = 0
                    ApplicationState.DtbEditContext.RequestedBase = dbstring
                    ApplicationState.DtbEditContext.DeviceId = ECTIDInDb
                    ApplicationState.DtbEditContext.Description = ""
                    ApplicationState.DtbEditContext.Version = ""
                    ApplicationState.DtbEditContext.SelectedDevicePath = ""
                    ApplicationState.DtbEditContext.StartOffset = 0
                    ApplicationState.DtbEditContext.EndOffset = 0
                    ApplicationState.DtbEditContext.IsReadOnly = False
                    ApplicationState.DtbEditContext.IsConfirmed = False
                    ApplicationState.DtbEditContext.MemoryPassword = DeviceMemoryPassword
                    ApplicationState.DtbEditContext.IsFreeType = (newele.tipo = typeof13x3.LIBERO)
                    ' DeviceSelectionOnly is forced True only while the modal dialog is open and
                    ' is restored straight after, so the global mode is unchanged for the rest of
                    ' the application.
                    Dim flag_devsrc As Boolean = MainForm.DeviceSelectionOnly
                    MainForm.DeviceSelectionOnly = True
                    ApplicationState.CurrentPanelIndex = numero_pannello

                    My.Forms.frmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                    MainForm.DeviceSelectionOnly = flag_devsrc
                    ApplicationState.DtbEditContext.RequestedBase = ""
                    ApplicationState.DtbEditContext.DeviceId = ECTIDInDb
                    ' The dialog's answer comes back through SelectedDevicePath and is turned into
                    ' a file path here.
                    dbPath = MainForm.DeviceTable.GetDevice_PathAndBaseName_DaStringa(ApplicationState.DtbEditContext.SelectedDevicePath)


                    ' A usable choice is remembered in pCollection with the uppercased path, so
                    ' other rows naming the same database and base name skip the dialog. The panel
                    ' is also flagged as modified.
                    If System.IO.File.Exists(dbPath) = True Then
                        ApplicationState.DisplayForms(numero_pannello).StatoDatiModificati = True
                        dbPath = Trim(UCase(dbPath))
                        Dim valfe As New ApplicationState.DatabaseFileEntry
                        valfe.DbName = UCase(newele.DbMisBase_get())
                        valfe.DbPath = UCase(dbPath)
                        valfe.BaseName = dbstring
                        pCollection.Add(valfe)
                        If (ApplicationState.DisplayForms(numero_pannello).setCurrentDtb(MainForm.ActiveProject, MainForm.ProjectFolder, dbPath, MainForm.DeviceTable)) Then
                            Dim flag As Boolean = False
                            DeviceProperties.GetMainDevicePropertiesByDeviceIndex(MainForm.DeviceTable, MainForm.CommChannels(0).ECTCommObj, CommModes.Standard, ApplicationState.ActiveTargetIndex, flag, True, True, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, NomeDevicefile, MainForm.DeviceTable.GetDevice_MainIndex(dbPath))
                        End If
                    Else
                        dbPath = ""
                    End If



                Else
                    dbPath = ""
                End If

            End If

            ' Still no file: every control window belonging to this panel is deleted and the panel
            ' is reset, so it is left without data.
            If System.IO.File.Exists(dbPath) = False Then

                For Each cwc As CtrlWinClass In ApplicationState.ControlWindowList
                    If cwc.windowindex = numero_pannello Then ECTDisplay_CancellaCtrlWinClass(cwc)
                Next
                ApplicationState.DisplayForms(numero_pannello).StatoDatiModificati = False
                ApplicationState.DisplayForms(numero_pannello).Loaded = False
                Return False
            Else

                ' The names are derived again from the chosen path, so DbMisCompleto_get now
                ' points at the substitute file.
                Dim BaseOnly2 As String = ""
                Dim CompleteName2 As String = ""
                Dim DevicePath2 As String = ""
                MainForm.DeviceTable.GetBaseAndCompletoFromUnknown(UCase(dbPath), BaseOnly2, CompleteName2, DevicePath2)
                newele.DbMis_set(BaseOnly2, CompleteName2, DevicePath2)
                If (ApplicationState.DisplayForms(numero_pannello).setCurrentDtb(MainForm.ActiveProject, MainForm.ProjectFolder, newele.DbMisCompleto_get(), MainForm.DeviceTable)) Then
                    Dim flag As Boolean = False
                    DeviceProperties.GetMainDevicePropertiesByDeviceIndex(MainForm.DeviceTable, MainForm.CommChannels(0).ECTCommObj, CommModes.Standard, ApplicationState.ActiveTargetIndex, flag, True, True, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, NomeDevicefile, MainForm.DeviceTable.GetDevice_Index(newele.DbMisCompleto_get()))

                End If

            End If
        Else
            ' passworddb holds the uppercased path of the last database loaded across calls.
            ' Consecutive rows using the same file therefore skip setCurrentDtb and the property
            ' reload.
            If (UCase(newele.DbMisCompleto_get()) <> passworddb) Then
                If (ApplicationState.DisplayForms(numero_pannello).setCurrentDtb(MainForm.ActiveProject, MainForm.ProjectFolder, newele.DbMisCompleto_get(), MainForm.DeviceTable)) Then
                    Dim flag As Boolean = False
                    DeviceProperties.GetMainDevicePropertiesByDeviceIndex(MainForm.DeviceTable, MainForm.CommChannels(0).ECTCommObj, CommModes.Standard, ApplicationState.ActiveTargetIndex, flag, True, True, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.Dataset, ApplicationState.DisplayForms(numero_pannello).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, NomeDevicefile, MainForm.DeviceTable.GetDevice_Index(newele.DbMisCompleto_get()))


                End If
                passworddb = UCase(newele.DbMisCompleto_get())
            End If

        End If
        ' From here on the pure base name is the row's raw DeviceName. The dCollection entry and
        ' the DevIDVAR lookup below both use it.
        newele.DbMisBasePuro_set(NomeDevicefile)
        If System.IO.File.Exists(newele.DbMisCompleto_get) = True Then
            Dim trovato As Boolean = False

            ' dCollection gets one entry for each distinct pair of path and base name. Paths are
            ' compared trimmed and uppercased, base names exactly. DbName is left empty.
            For Each kv As ApplicationState.DatabaseFileEntry In dCollection

                If Trim(UCase(kv.DbPath)) = Trim(UCase(newele.DbMisCompleto_get())) And kv.BaseName = newele.DbMisBasePuro_get() Then
                    trovato = True
                    Exit For
                End If

            Next

            If trovato = False Then
                Dim vulcol As New ApplicationState.DatabaseFileEntry
                vulcol.DbPath = Trim(UCase(newele.DbMisCompleto_get()))
                vulcol.BaseName = newele.DbMisBasePuro_get()
                vulcol.DbName = ""
                dCollection.Add(vulcol)

            End If

        End If

        ' ELF-oriented devices also consider the factory name. Example: address "0x1A2B" on an IEC
        ' bit with a factory name gives SourceDeviceAndFunction, and without one gives
        ' IEC61499Function. A non-hex address with a factory name is always
        ' SourceDeviceAndFunction. Without one, a star address gives FunctionTable and anything
        ' else gives address.
        If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(newele.DbMisBasePuro_get()).ElfOriented = True Then

            If dsName.ToUpper.StartsWith("0X") And (newele.tipo = typeof13x3.IECSTANDARDBIT Or newele.tipo = typeof13x3.IECSTANDARDWORD) Then
                If newele.VarAddressAndSize.VarSource.FactoryName = "" Then
                    newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.IEC61499Function
                Else
                    newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.SourceDeviceAndFunction
                End If

            Else
                If (newele.VarAddressAndSize.VarSource.FactoryName) <> "" Then
                    newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.SourceDeviceAndFunction
                Else
                    If newele.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                        newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FunctionTable
                    Else
                        newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.address

                    End If

                End If

            End If
        Else
            ' For other devices the factory name is ignored: a hex IEC bit or word gives
            ' IEC61499Function, "*n" gives FunctionTable, and everything else gives a plain
            ' address.
            If dsName.ToUpper.StartsWith("0X") And (newele.tipo = typeof13x3.IECSTANDARDBIT Or newele.tipo = typeof13x3.IECSTANDARDWORD) Then
                newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.IEC61499Function
            Else
                If dsName.StartsWith("*") Then

                    newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.FunctionTable
                Else
                    newele.VarAddressAndSize.VarSource.Type = ECTConst.AddressType.address


                End If

            End If
        End If
        newele.MinimumSamplingIntervalInSeconds = reader("MinimumSamplingInterval")
        newele.SamplingType = reader("SamplingType")

        Return True
    End Function
#Region "helpers"
    ''' <summary>
    ''' The first unloaded entry is replaced by a fresh state object and reused. Example: entries 0
    ''' to 3 all loaded, so the array grows to 0 to 4 and 4 is returned. The returned slot is
    ''' already marked Loaded.
    ''' </summary>
    Public Function AllocateDisplaySlot() As Short
        Dim i As Short
        For i = 0 To UBound(ApplicationState.DisplayForms)
            If (ApplicationState.DisplayForms(i).Loaded = False) Then
                ApplicationState.DisplayForms(i) = New MelriZa.DisplayFormStateClass()
                ApplicationState.DisplayForms(i).Loaded = True
                Return i
            End If
        Next
        i = UBound(ApplicationState.DisplayForms) + 1
        ReDim Preserve ApplicationState.DisplayForms(i)
        ApplicationState.DisplayForms(i) = New MelriZa.DisplayFormStateClass()
        ApplicationState.DisplayForms(i).Loaded = True
        Return i
    End Function
#Region "gesitone buffer dati display e trend chart"
    Public Function BuildTimestampedId(ByVal numero_pannello As Integer, ByVal numero_record As Integer) As String
        ' The id joins the panel as 2 digits, the record as 3 digits and seconds of TickCount as
        ' 12 characters, each padded on the left with zeros and cut from the right. Example: panel
        ' 3, record 42, TickCount 5000 gives "03" & "042" & "000000000005". A panel of 123 keeps
        ' only "23".
        Return Right("0" + Trim(Str(numero_pannello)), 2) & Right("00" + Trim(Str(numero_record)), 3) & Right("000000000000" + Trim(Str(My.Computer.Clock.TickCount / 1000)), 12)
    End Function
#End Region
    Public Function ResolveDevicePath(ByVal NomeIn As String) As String

        Dim nome As String = NomeIn
        ' The match is case-sensitive and must sit at position 1. ".\DEVICE\a.dtb" becomes the
        ' base directory followed by "\DEVICE\a.dtb", with only the leading dot dropped.
        If (InStr(nome, ".\DEVICE", vbBinaryCompare) = 1) Then

            Return (EvneZa.Directory_Base_ECT() & Right(nome, Len(nome) - 1))
        Else
            Return (nome)
        End If
    End Function
    Public Sub LoadStripChartSettings(ByVal appCfg As DorroLio.EFITBaseNET, ByVal pannello As Short, ByRef state As Short, ByRef mode As Short, ByRef tracks As Boolean, ByRef Interval As Integer, ByRef legend As Integer)

        ' Each of the five settings follows the same pattern. A field that is missing is added to
        ' the table, given its default and returned as that default. A field that exists is read
        ' back. So the first load fixes the stored defaults.
        If (Not appCfg.EFIDtbTableFieldExists("StripChartVisible", 0)) Then
            appCfg.EFIDtbTableAddField("StripChartVisible", DataFieldType_Return.Integer_32, 0)
            appCfg.EFIDtbTableRecordSet("StripChartVisible") = CStr(ApplicationState.DisplayForms(pannello).Sottomodalita_comunicazione)
            state = ApplicationState.DisplayForms(pannello).Sottomodalita_comunicazione ' non si può salvare come booleana perchè al momento del controllo di esistenza del campo fallisce 
        Else
            state = appCfg.EFIDtbTableRecordSet("StripChartVisible")
        End If

        If (Not appCfg.EFIDtbTableFieldExists("StripChartDisplayMode", 0)) Then
            appCfg.EFIDtbTableAddField("StripChartDisplayMode", DataFieldType_Return.Integer_16, 0)
            appCfg.EFIDtbTableRecordSet("StripChartDisplayMode") = "1" ' normale, 
            mode = 1
        Else
            mode = appCfg.EFIDtbTableRecordSet("StripChartDisplayMode")
        End If

        If (Not appCfg.EFIDtbTableFieldExists("StripChartTracks", 0)) Then
            appCfg.EFIDtbTableAddField("StripChartTracks", DataFieldType_Return.Integer_16, 0)
            appCfg.EFIDtbTableRecordSet("StripChartTracks") = CStr(1) ' può essere anche 0, che mostra una sola traccia
            tracks = True

        Else
            ' tracks is True only when the stored value is exactly 1. Any other number means a
            ' single track.
            tracks = CShort(appCfg.EFIDtbTableRecordSet("StripChartTracks")) = 1

        End If

        If (Not appCfg.EFIDtbTableFieldExists("StripChartInterval", 0)) Then
            appCfg.EFIDtbTableAddField("StripChartInterval", DataFieldType_Return.Integer_16, 0)
            appCfg.EFIDtbTableRecordSet("StripChartInterval") = CStr(8)
            Interval = 8
        Else
            Interval = appCfg.EFIDtbTableRecordSet("StripChartInterval")
        End If

        If (Not appCfg.EFIDtbTableFieldExists("StripChartLegendDockMode", 0)) Then
            appCfg.EFIDtbTableAddField("StripChartLegendDockMode", DataFieldType_Return.Integer_16, 0)
            appCfg.EFIDtbTableRecordSet("StripChartLegendDockMode") = CStr(5)
            legend = 5
        Else
            legend = appCfg.EFIDtbTableRecordSet("StripChartLegendDockMode") ' 0 nessuna visibilità, 5 su asse x destra, 6 su asse x in basso a sx
        End If

        ' controllo modo stripchart se compatibile e in caso di errore correggo il valore, ovvero visualizza default
        SnapToPowerOfTwo(Interval)

    End Sub
    ''' <summary>
    ''' The settings come from row 0 of table "Main", and legend is always 5 here. Only state,
    ''' tracks, Interval and legend are assigned by this routine.
    ''' </summary>
    Public Sub ReadStripChartSettingsFromDataSet(ByVal appCfg As DataSet, ByVal pannello As Short,
     ByRef state As Short, ByRef mode As Short, ByRef tracks As Boolean, ByRef Interval As Integer,
    ByRef legend As Integer, ByRef seconddurata As Integer)
        state = MathModule.BoolToInt01(CBool(appCfg.Tables("Main").Rows(0)("StripChartVisible")))
        tracks = CBool(appCfg.Tables("Main").Rows(0)("StripChartSingleTrack")) ' può essere anche 0, che mostra una sola traccia
        Interval = CInt(appCfg.Tables("Main").Rows(0)("StripChartSecondsInterval"))
        legend = 5

        ' controllo modo stripchart se compatibile e in caso di errore correggo il valore, ovvero visualizza default
        SnapToPowerOfTwo(Interval)

    End Sub

    ''' <summary>
    ''' Replaces the value with the nearest of 2, 4, 8 up to 256. The strict "&lt;" keeps the
    ''' smaller power on a tie, so 12 becomes 8, and 100 becomes 128.
    ''' </summary>
    Public Sub SnapToPowerOfTwo(ByRef secondi_assoluti As Integer)
        Const mode_max_T = 256

        Dim last_valid As Integer = -1
        ' The first candidate must be closer than 256. Inputs of 512 or more, or of -254 or less,
        ' match nothing, and the fallback sets them to 8; 511 still snaps to 256.
        Dim last_scarto As Integer = mode_max_T
        Dim scarto As Integer
        Dim conto As Short

        For conto = 1 To 8

            scarto = CInt(2 ^ conto)
            If Math.Abs(scarto - secondi_assoluti) < last_scarto Then
                last_valid = scarto
                last_scarto = Math.Abs(scarto - secondi_assoluti)
            End If

        Next

        secondi_assoluti = last_valid

        If secondi_assoluti = -1 Then
            secondi_assoluti = 8
        End If


    End Sub


#End Region

End Module

End Namespace
