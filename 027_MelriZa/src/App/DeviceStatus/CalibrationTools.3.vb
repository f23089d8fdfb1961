' Loads a display form's controls from database rows and manages form slots and strip chart
' settings. LoadDeviceFromRow fills one control from a row and resolves its device database file
' through the caller's alias and device lists. When that file is missing, it asks the operator for
' a replacement; if none is found, it clears that form's ControlCache entry and marks its
' FormStates slot unloaded. AllocateDisplaySlot hands out FormStates slots by that same Loaded
' flag. The two strip chart readers take settings from a database table or a DataSet, and both
' snap the interval through ClosestLog2.
Option Explicit On
Imports DorroLio
Imports DorroLio.EFITBaseNET
Imports TalvaLor
Imports CalneZa.StringModule
Imports CalneZa.ECTConst
Imports CalneZa
Imports CalneZa.EvneZa
Imports System.IO
Imports MelriZa
Imports MelriZaCommon
Imports ClientHelpers
Imports CalneZa.MessageModule
Namespace App.DeviceStatus
Partial Module CalibrationTools

    ''' <summary>
    ''' Returns False only when no device file can be found, either directly or through an alias or
    ''' the operator's choice; every other path ends at the True assignment. aliasList and
    ''' deviceList belong to the caller and grow across calls. DeviceNamePrev lets consecutive rows
    ''' for the same device skip reloading its properties.
    ''' </summary>
    Private Function LoadDeviceFromRow(ByVal dt As DataRow, ByRef n As CtrlWinClass, ByRef deviceList As List(Of NameValuePair), ByRef aliasList As List(Of NameValuePair), ByVal num_form As Integer, ByRef DeviceNamePrev As String, ByVal LoadControlIfNonExistInModelDevice_MainFileDevice As String) As Boolean
        Dim DeviceName As String
        DeviceName = dt.Item("DeviceName")
        DeviceName = DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(DeviceName)
        n.VarAddressAndSize.VarSource.FactoryName = dt.Item("FactoryName")
        n.VarAddressAndSize.VarSource.CustomSize(IsGridVisible) = dt.Item("MemorySize")
        n.DtbELFVarType = dt.Item("SourceVarType")
        Dim tesm_dch As Integer
        ' The EFIID is kept so it can be handed to CurrentConfig if the device dialog is needed.
        tesm_dch = dt.Item("EFIID")
        Dim AddressString As String
        AddressString = dt.Item("Address")
        ' An address beginning with "*" holds a static table index, taken from the text after the
        ' star. Any other address gets index -1, which the address type choice below tests with
        ' ">= 0".
        If AddressString.StartsWith("*") Then
            n.VarAddressAndSize.VarSource.StaticTableIndex = AddressString.Remove(0, 1)
        Else
            Dim Result As Long
            Dim address_s As AddressS
            n.VarAddressAndSize.VarSource.StaticTableIndex = -1
            Result = ValEsa(AddressString)
            address_s = New AddressS
            address_s.Initialize()
            ' A negative parse result leaves the address in its initialized state instead of
            ' storing the value.
            If Result < 0 Then
                address_s.Initialize()
            Else
                address_s.SetAddress(Result)
            End If
            n.VarAddressAndSize.VarSource.FullAddressProperty(IsGridVisible) = address_s
        End If
        Dim DbBase As String
        Dim DbModel As String
        Dim DbDevice As String
        ' The three outputs are reset before each lookup so values from an earlier call cannot
        ' leak into DbMis_set.
        DbBase = ""
        DbModel = ""
        DbDevice = ""
        ' The row's device key is expanded by ResolveDevicePath, uppercased and passed through
        ' Xmlforce before being split into base, model and complete forms.
        Call DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(DeviceCatalog.Xmlforce(UCase(ResolveDevicePath(DeviceName))), DbBase, DbModel, DbDevice)
        Call n.DbMis_set(DbBase, DbModel, DbDevice)
        Dim vart As String
        Dim row As NameValuePair
        If Not File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(n.DbMisCompleto_get)) Then
            vart = n.DbMisBasePuro_get
            Dim alias_device_main_file_device As String
            alias_device_main_file_device = ""
            ' An alias matches when its Key equals the complete form (trimmed, case-insensitive)
            ' and its Description equals the base name exactly. A match reuses an earlier
            ' substitution without asking again.
            For Each row In aliasList
                If (Trim(UCase(row.Key)) = Trim(UCase(n.DbMisCompleto_get)) And row.Description = vart) Then
                    alias_device_main_file_device = UCase(row.Value)
                    Exit For
                End If
            Next
            ' With no alias, the operator is asked, with the missing name shown in brackets,
            ' whether to pick another device.
            If alias_device_main_file_device = "" Then
                Dim sim(0) As String
                sim(0) = "[" & n.DbMisCompleto_get & "]"
                Dim risp As MsgBoxResult
                risp = MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, OperatorName, MsgBoxStyle.YesNo, 18, sim)
                If risp = MsgBoxResult.Yes Then
                    CurrentConfig.ChannelName = ""
                    CurrentConfig.ChannelIndex = 0
                    CurrentConfig.DeviceBaseName = vart
                    CurrentConfig.EfiId = tesm_dch
                    CurrentConfig.ChannelDescription = ""
                    CurrentConfig.ChannelUnit = ""
                    CurrentConfig.SelectedDevice = ""
                    CurrentConfig.IsNewChannel = False
                    CurrentConfig.IsReadOnly = False
                    CurrentConfig.MainFileDevice = LoadControlIfNonExistInModelDevice_MainFileDevice
                    CurrentConfig.IsSpecialControl = (n.tipo = 6)
                    ' AppContext.AppContext.ChannelDialogMode is forced on only while the device dialog is open and
                    ' restored afterwards. The operator's choice comes back in
                    ' CurrentConfig.SelectedDevice.
                    Dim oldvirtualform As Boolean
                    oldvirtualform = AppContext.AppContext.ChannelDialogMode
                    AppContext.AppContext.ChannelDialogMode = True
                    ClockIconIndex = num_form
                    Call frmDeviceChannel.ShowDialog(frmMDI)
                    AppContext.AppContext.ChannelDialogMode = oldvirtualform
                    ' After the dialog, the base name is cleared and the EFIID is written back, so
                    ' only SelectedDevice carries the operator's choice.
                    CurrentConfig.DeviceBaseName = ""
                    CurrentConfig.EfiId = tesm_dch
                    alias_device_main_file_device = DeviceCatalog.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(CurrentConfig.SelectedDevice)
                    ' Only a choice whose file exists is accepted. The form is flagged as
                    ' modified, and an alias from the missing name to the chosen path is added so
                    ' later rows naming the same device resolve without the dialog.
                    If File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(alias_device_main_file_device)) Then
                        FormStates(num_form).StatoDatiModificati = True
                        alias_device_main_file_device = Trim(UCase(alias_device_main_file_device))
                        Dim cajetita As NameValuePair
                        cajetita.Key = UCase(n.DbMisCompleto_get)
                        cajetita.Value = UCase(alias_device_main_file_device)
                        cajetita.Description = vart
                        aliasList.Add(cajetita)
                        If FormStates(num_form).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, alias_device_main_file_device, DeviceCatalog) Then
                            Dim expert_caricato As Boolean
                            expert_caricato = False
                            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, IsGridVisible, expert_caricato, True, True, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.Dataset, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, alias_device_main_file_device, DeviceName)
                        End If
                    Else
                        alias_device_main_file_device = ""
                    End If
                Else
                    alias_device_main_file_device = ""
                End If
            End If
            ' Reached with an empty path when the operator declined, picked nothing usable, or no
            ' alias existed. This also covers an alias whose target file no longer exists.
            If Not File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(alias_device_main_file_device)) Then
                '**** CLEAR ********************************************************************
                If ControlCache.ContainsKey(num_form) = True Then
                    Dim ctrl As CtrlWinClass
                    For Each ctrl In ControlCache(num_form).Values
                        RequestCalibrationIfConfigured(ctrl)
                    Next
                    ControlCache(num_form).Clear()
                End If
                ControlCache.Remove(num_form)
                FormStates(num_form).StatoDatiModificati = False
                FormStates(num_form).Loaded = False
                Return False
                '**** CLEAR *******************************************************************
            End If

            ' The control's database names are rebuilt from the alias path, so DbMisCompleto_get
            ' now points at an existing file for the loads below.
            DbBase = ""
            DbModel = ""
            DbDevice = ""
            Call DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(UCase(alias_device_main_file_device), DbBase, DbModel, DbDevice)
            Call n.DbMis_set(DbBase, DbModel, DbDevice)
            If FormStates(num_form).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, n.DbMisCompleto_get, DeviceCatalog) Then
                Dim expert_caricato As Boolean
                expert_caricato = False
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, IsGridVisible, expert_caricato, True, True, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.Dataset, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, n.DbMisCompleto_get, DeviceName)
            End If
        Else
            ' DeviceNamePrev is compared and stored in upper case. Rows for the same device as the
            ' previous one skip setCurrentDtb and the property load.
            If UCase(n.DbMisCompleto_get) <> DeviceNamePrev Then
                If FormStates(num_form).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, n.DbMisCompleto_get, DeviceCatalog) Then
                    Dim expert_caricato As Boolean
                    expert_caricato = False
                    DeviceProperties.Get_MainDevice_Properties_ByDeviceName(DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientUtilityModule.DeviceKeyList, IsGridVisible, expert_caricato, True, True, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.Dataset, FormStates(num_form).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, n.DbMisCompleto_get, DeviceName)
                End If
                DeviceNamePrev = UCase(n.DbMisCompleto_get)
            End If
        End If
        ' The base name is replaced with the row's device key. The deviceList entry and the
        ' DevIDVAR lookup below are therefore keyed by the row's device, not by the name DbMis_set
        ' produced.
        Call n.DbMisBasePuro_set(DeviceName)
        If File.Exists(DeviceCatalog.CleanMultiDeviceSuffix(n.DbMisCompleto_get)) Then
            Dim risultatone As Boolean
            risultatone = False
            ' deviceList gets one entry per pair of complete path (trimmed, uppercase) and base
            ' name, with an empty Key, whatever the number of rows that use it.
            For Each row In deviceList
                If (Trim(UCase(row.Value)) = Trim(UCase(n.DbMisCompleto_get)) And row.Description = n.DbMisBasePuro_get) Then
                    risultatone = True
                    Exit For
                End If
            Next
            If risultatone = False Then
                Dim rli As NameValuePair
                rli.Value = Trim(UCase(n.DbMisCompleto_get))
                rli.Description = n.DbMisBasePuro_get
                rli.Key = ""
                deviceList.Add(rli)
            End If
        End If

        ' Address type rules. On ELF-oriented devices, a "0x"/"0X" address on tipo 11 or 13 gives
        ' DEA, or BSEGxOFFSxDEA if a factory name is set. Otherwise a factory name gives
        ' BSEGxOFFSxDEA, a static index Static, and anything else BSEGxOFFS. Example: address "*4"
        ' with no factory name sets index 4, giving Static.
        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(n.DbMisBasePuro_get).ElfOriented Then
            If AddressString.ToUpper.StartsWith("0X") And (n.tipo = 11 Or n.tipo = 13) Then
                If n.VarAddressAndSize.VarSource.FactoryName = "" Then
                    n.VarAddressAndSize.VarSource.Type = AddressType.DEA
                Else
                    n.VarAddressAndSize.VarSource.Type = AddressType.BSEGxOFFSxDEA
                End If
            Else
                If n.VarAddressAndSize.VarSource.FactoryName <> "" Then
                    n.VarAddressAndSize.VarSource.Type = AddressType.BSEGxOFFSxDEA
                Else
                    If n.VarAddressAndSize.VarSource.StaticTableIndex >= 0 Then
                        n.VarAddressAndSize.VarSource.Type = AddressType.Static
                    Else
                        n.VarAddressAndSize.VarSource.Type = AddressType.BSEGxOFFS
                    End If
                End If
            End If
        Else
            ' On devices that are not ELF-oriented, the factory name is ignored. Only the hex
            ' prefix with tipo 11 or 13 and the "*" prefix change the type from BSEGxOFFS.
            If AddressString.ToUpper.StartsWith("0X") And (n.tipo = 11 Or n.tipo = 13) Then
                n.VarAddressAndSize.VarSource.Type = AddressType.DEA
            Else
                If AddressString.StartsWith("*") Then
                    n.VarAddressAndSize.VarSource.Type = AddressType.Static
                Else
                    n.VarAddressAndSize.VarSource.Type = AddressType.BSEGxOFFS
                End If
            End If
        End If
        n.MinimumSamplingIntervalInSeconds = dt.Item("MinimumSamplingInterval")
        n.SamplingType = dt.Item("SamplingType")

        LoadDeviceFromRow = True
    End Function

    ''' <summary>
    ''' Reuses the lowest slot whose Loaded flag is False, replacing it with a fresh state object.
    ''' If every slot is loaded, the array is grown by one and the new last index is returned. The
    ''' slot is marked Loaded before returning, so the next call will not hand it out again.
    ''' </summary>
    Public Function AllocateDisplaySlot() As Short
        Dim i, J As Short
        J = UBound(FormStates, 1)
        For i = 0 To J
            If FormStates(i).Loaded = False Then
                FormStates(i) = New DisplayFormStateClass
                FormStates(i).Loaded = True
                Return i
            End If
        Next
        i = UBound(FormStates, 1) + 1
        ReDim Preserve FormStates(i)
        FormStates(i) = New DisplayFormStateClass
        FormStates(i).Loaded = True
        Return i
    End Function

    ''' <summary>
    ''' Concatenates the form number as 2 digits, the control number as 3 digits and the tick count
    ''' divided by 1000 as 12 characters, each left-padded with zeros and cut from the right.
    ''' Example: form 3, control 7, TickCount 5000 gives "03" &amp; "007" &amp; "000000000005". A
    ''' form number of 123 keeps only "23", and a fractional tick value keeps its decimal point
    ''' inside the 12 characters.
    ''' </summary>
    Public Function BuildTimestampedId(ByVal formNumber As Integer, ByVal controlNumber As Integer) As String
        BuildTimestampedId = Right("0" & Trim(Str(formNumber)), 2) & _
                      Right("00" & Trim(Str(controlNumber)), 3) & _
                      Right("000000000000" & Trim(Str(My.Computer.Clock.TickCount / 1000)), 12)
    End Function

    Public Function ResolveDevicePath(ByVal tf_name_nopath As String) As String
        Dim name_complete As String
        name_complete = tf_name_nopath
        ' Only a name starting exactly at position 1 with ".\DEVICE" is rewritten. The leading "."
        ' is dropped and the data directory prepended, so ".\DEVICE\A" becomes that directory
        ' followed by "\DEVICE\A".
        If InStr(name_complete, ".\DEVICE") = 1 Then
            ResolveDevicePath = GET_Directory_Data_ECT("") & Right(name_complete, Len(name_complete) - 1)
        Else
            ResolveDevicePath = name_complete
        End If
    End Function

    'this procedure gets the long term stripchart parameters from the database
    Public Sub LoadStripChartSettings(ByVal LocalDtb As EFITBaseNET, ByVal DevID As Short, ByRef displaymode As Short, ByRef track As Short, ByRef single_track As Boolean, ByRef seks As Integer, ByRef horizontal_legend_mode As Integer)
        ' Each of the five fields is read when present. Otherwise it is added to the table, its
        ' default is written, and the same default is returned, so a second call finds every
        ' field. The visibility default comes from FormStates(DevID), so DevID must be a valid
        ' slot index.
        With LocalDtb
            If .EFIDtbTableFieldExists("StripChartVisible") Then
                displaymode = LocalDtb.EFIDtbTableRecordSet("StripChartVisible")
            Else
                LocalDtb.EFIDtbTableAddField("StripChartVisible", EFITypeCode.ETdouble)
                LocalDtb.EFIDtbTableRecordSet("StripChartVisible") = CStr(FormStates(DevID).Sottomodalita_comunicazione)
                displaymode = FormStates(DevID).Sottomodalita_comunicazione
            End If
            If .EFIDtbTableFieldExists("StripChartDisplayMode") Then
                track = LocalDtb.EFIDtbTableRecordSet("StripChartDisplayMode")
            Else
                LocalDtb.EFIDtbTableAddField("StripChartDisplayMode", EFITypeCode.ETInteger)
                LocalDtb.EFIDtbTableRecordSet("StripChartDisplayMode") = CStr(1) 'horizontal
                track = 1
            End If
            If .EFIDtbTableFieldExists("StripChartTracks") Then
                ' A stored track count of 1 means single track, and any other value means several
                ' tracks.
                single_track = (LocalDtb.EFIDtbTableRecordSet("StripChartTracks") = 1)
            Else
                LocalDtb.EFIDtbTableAddField("StripChartTracks", EFITypeCode.ETInteger)
                LocalDtb.EFIDtbTableRecordSet("StripChartTracks") = CStr(1) 'single track
                single_track = True
            End If
            If .EFIDtbTableFieldExists("StripChartInterval") Then
                seks = LocalDtb.EFIDtbTableRecordSet("StripChartInterval")
            Else
                LocalDtb.EFIDtbTableAddField("StripChartInterval", EFITypeCode.ETInteger)
                LocalDtb.EFIDtbTableRecordSet("StripChartInterval") = CStr(8)
                seks = 8
            End If
            If .EFIDtbTableFieldExists("StripChartLegendDockMode") Then
                horizontal_legend_mode = LocalDtb.EFIDtbTableRecordSet("StripChartLegendDockMode")
            Else
                LocalDtb.EFIDtbTableAddField("StripChartLegendDockMode", EFITypeCode.ETInteger)
                LocalDtb.EFIDtbTableRecordSet("StripChartLegendDockMode") = CStr(5)  'horizontal by default
                horizontal_legend_mode = 5
            End If
            ' Only the returned interval is snapped to a power of two; a stored value that is not
            ' a power of two stays unchanged in the table.
            Call ClosestLog2(seks)
        End With
    End Sub
    'this procedure gets the long term stripchart parameters from the dataset
    Public Sub ReadStripChartSettingsFromDataSet(ByVal DS As DataSet, ByVal DevID As Short, ByRef displaymode As Short, ByRef track As Short, ByRef single_track As Boolean, ByRef seks As Integer, ByRef horizontal_legend_mode As Integer, ByRef handles_active As Integer)
        ' Settings come from the first row of table "Main". track and handles_active are not
        ' assigned and keep whatever the caller passed, and the legend mode is always 5.
        displaymode = MathModule.BoolToInt01(DS.Tables("Main").Rows(0).Item("StripChartVisible"))

        single_track = DS.Tables("Main").Rows(0).Item("StripChartSingleTrack")

        seks = DS.Tables("Main").Rows(0).Item("StripChartSecondsInterval")
        horizontal_legend_mode = 5
        Call ClosestLog2(seks)
    End Sub

    'this procedure gets the closest largest integer power of 2 to input value
    Public Sub ClosestLog2(ByRef value As Integer)
        Dim i As Short
        Dim k As Integer, MinDist As Integer, BestK As Integer
        MinDist = 256
        BestK = -1
        For i = 1 To 8
            k = 2 ^ i
            If Math.Abs(k - value) < MinDist Then
                BestK = k
                MinDist = Math.Abs(k - value)
            End If
        Next
        value = BestK
        ' A value of 512 or more, or -254 or less, is never within 256 of any candidate, so BestK
        ' stays -1 and the result falls back to 8.
        If value = -1 Then value = 8
    End Sub

End Module
End Namespace
