' Builds report text lines for the devices behind the updatable controls of one window or of all
' windows, and counts such controls in a single window. BuildReportLines walks the shared control
' cache and loads each distinct device once through that window's form state. For each device it
' appends lines to ExcludedTitles. CountActiveUpdatableControls reads the same cache for one
' window key.
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Reflection
Imports TalvaLor
Imports CalneZa.FileModule
Imports DorroLio.EFIDbModule

Namespace App.DeviceStatus
Partial Module CalibrationTools

    ''' <summary>
    ''' BuildReportLines rebuilds this array on each call; index 0 is left as Nothing, so the lines
    ''' start at index 1.
    ''' </summary>
    Public ExcludedTitles As String()

    ''' <summary>
    ''' With b = -1 controls from every window are used; any other value keeps only controls whose
    ''' windowindex equals b.
    ''' </summary>
    Public Sub BuildReportLines(ByVal b As Short)
        Dim nomeFile As String = ""
        Dim kw As String = ""
        Dim altro As String = ""
        Dim percorso As String = ""
        Dim devicename As String = ""
        ReDim ExcludedTitles(0)
        ' mislist holds each device name once, so several controls on the same device add its
        ' lines only once.
        Dim mislist As New List(Of String)
        For Each dw As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each k As CtrlWinClass In dw.Values
                If k.windowindex = b Or b = -1 Then
                    If k.CtrlAggiornabile = True Then
                        'modifico il vettore del direcorty con le nuove mesurements nel db delle schede
                        Select Case k.tipo
                            Case 2, 4, 5, 6, 11, 13, 103, 104, 105, 110
                                ' Empty device names are skipped.
                                If mislist.Contains(k.DbMisCompleto_get) = False And k.DbMisCompleto_get <> "" Then
                                    mislist.Add(k.DbMisCompleto_get)
                                    devicename = k.DbMisCompleto_get
                                    dividi_nome_file(devicename, kw, nomeFile, percorso)
                                    ' Each line grows the array by one slot. A device whose
                                    ' database cannot be set still gets this name line and nothing
                                    ' more.
                                    ReDim Preserve ExcludedTitles(UBound(ExcludedTitles) + 1)
                                    ExcludedTitles(UBound(ExcludedTitles)) = AppContext.AppContext.LoadPhrase("frmInfoECU", "DEVICENAME", Nothing) & " " & nomeFile
                                    ' Only when setCurrentDtb returns True are the other four
                                    ' lines added, so a loaded device gives five lines; for
                                    ' example, two loaded devices leave UBound at 10.
                                    If MelriZaCommonModule.FormStates(k.windowindex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, devicename, AppContext.AppContext.DeviceCatalog) = True Then
                                        Dim misbasepuro As String = ""
                                        Dim DeviceIsEncrypted As Boolean = False
                                        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(AppContext.AppContext.DeviceCatalog, AppContext.AppContext.Devices(0).ECTCommObj, ClientHelpers.ClientUtilityModule.DeviceKeyList, MelriZaCommonModule.IsGridVisible, DeviceIsEncrypted, True, True, MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, k.DbMisCompleto_get, misbasepuro)
                                        ' The base name is stored before DevIDVAR and
                                        ' FormatVectorValues read it back below.
                                        k.DbMisBasePuro_set(misbasepuro)
                                        ReDim Preserve ExcludedTitles(UBound(ExcludedTitles) + 1)
                                        ' The description comes from the first row of TabCan, so
                                        ' that table needs at least one row.
                                        ExcludedTitles(UBound(ExcludedTitles)) = AppContext.AppContext.LoadPhrase("frmInfoECU", "DESCRIPTION", Nothing) & " " & MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("TabCan").Rows(0).Item("Descrizione")
                                        Dim TabCh As DataTable = MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")
                                        ' This runs before the DeviceInformation table is read;
                                        ' that table's first row supplies the ReportStructure
                                        ' template formatted below.
                                        CreadeviceInformationDaTabCanInfo(MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(k.DbMisBasePuro_get).ElfOriented)
                                        Dim ReportStructure As String = ""
                                        Dim DeviceDescription As String = ""
                                        Dim TabDevInfo As DataTable = MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("DeviceInformation")
                                        ReportStructure = TabDevInfo.Rows(0).Item("ReportStructure")
                                        DeviceDescription = FormatVectorValues(ReportStructure, MelriZaCommonModule.FormStates(k.windowindex).update_controllo_da_vettore_DbDeviceDiverso, k.DbMisBasePuro_get, TabCh)
                                        ReDim Preserve ExcludedTitles(UBound(ExcludedTitles) + 1)
                                        ExcludedTitles(UBound(ExcludedTitles)) = DeviceDescription
                                        ' Two single-space lines separate this device's block from
                                        ' the next one.
                                        ReDim Preserve ExcludedTitles(UBound(ExcludedTitles) + 1)
                                        ExcludedTitles(UBound(ExcludedTitles)) = " "
                                        ReDim Preserve ExcludedTitles(UBound(ExcludedTitles) + 1)
                                        ExcludedTitles(UBound(ExcludedTitles)) = " "
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Unlike BuildReportLines, b = -1 here is just an ordinary key, and a window missing from the
    ''' cache gives 0.
    ''' </summary>
    Public Function CountActiveUpdatableControls(ByVal b As Short) As Short
        'serve a contare tutti i controlli delle finestre aperte abilitati alla comunicazione e aggiornabili
        Dim Ret As Short = 0
        Dim dic As Dictionary(Of Integer, CtrlWinClass)
        If MelriZaCommonModule.ControlCache.ContainsKey(b) Then
            dic = MelriZaCommonModule.ControlCache(b)

            For Each k As CtrlWinClass In dic.Values
                ' A control counts only when it is both enabled for communication and updatable.
                If k.AbilitatoAllaComunicazione Then
                    If k.CtrlAggiornabile = True Then
                        Ret = Ret + 1
                    End If
                End If
            Next
        End If
        Return Ret
    End Function
End Module
End Namespace
