' Adds new controls to the current device window according to tipo. For one kind it builds a
' single control directly. For every other handled kind it first sets up the modal device/channel
' dialog through the shared ChannelSelection object, and the dialog fills SelectedChannels. Each
' new CtrlWinClass gets a free ID and key and a DPI-scaled position from PopupX and PopupY;
' outside the plain case it also gets device database settings and an address. The control is then
' added to AllControls, built, arranged, recorded with RecordRedo, selected and offered to
' ChannelLogger. Multi-channel branches stack controls downward and wrap into a new column near
' the bottom of the screen, and the calibration branch also stores the chosen device and
' descriptor on WindowData. Unless a branch exits early, the sub then refreshes the view, marks
' the window modified, rebuilds the selection and writes the log header when needed.
Imports AppContext.AppState
Imports AppContext2.AppContext
Imports Common.WindowManager
Imports MessageDispatcher.CommunicationModes
Imports ControlValidation
Imports CalibrationWriter
Imports ChannelLogging
Imports Descriptors
Imports UiServices
Imports TalvaLor, DorroLio
Imports CalneZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

#Region "Add Controls"
    ''' <summary>
    ''' Add a general Controls
    ''' </summary>
    ''' <param name="tipo"></param>
    Public Sub PopulateChannelWindow(ByVal tipo As Short, ByVal newSamplingType As Integer, ByVal CalibrationListType As Integer)
        Dim IsValidDevice As Boolean
        Dim bVisible3 As Boolean
        Dim bVisible5 As Boolean
        Dim bVisible7 As Boolean
        Dim bVisible8 As Boolean

        Dim newX As Integer, newY As Integer
        Dim newCt As CtrlWinClass
        Dim ctrlFont As System.Drawing.Font, prefix As String
        Dim height As Integer
        Dim ID As Integer
        Dim StartingPosYyy As Integer
        Dim bSomethingDone As Boolean

        Dim newWidthMAX As Integer

        Dim sTempa As String = "", sTempb As String = "", sTempc As String = "", sTempd As String = ""
        Dim sPartA As String, sPartB As String, sPartC As String
        Dim bSamplingTypeSet As Boolean
        Dim DSettb As DataTable

        ' bSomethingDone records whether ChannelLogger accepted any new control, and it decides at
        ' the end whether the log header is written again.
        bSomethingDone = False

        ' Any pending value edit is closed and the selection cleared before new controls appear,
        ' so the controls created here, each marked Selected below, start from an empty selection.
        Call EndValueEdit()
        Call ClearSelection()

        RebuildSelection(3, False)

        ' The placement origin is snapped to the grid first. StartingPosYyy keeps this snapped Y
        ' so the multi-channel branches can return to the top row when they start a new column.
        PopupX = SnapToGridX(PopupX)
        PopupY = SnapToGridY(PopupY)
        StartingPosYyy = PopupY

        ' Of the four names GetDbNames fills, only sTempa is read below, where each dialog branch
        ' passes it to PrepareChannelSelection.
        Call GetDbNames(sTempa, sTempb, sTempc, sTempd)

        Select Case tipo
            ' No dialog is shown here: one control is created with the default colors, the title
            ' "TEXT" and SamplingType -1, and no device database or address is attached to it.
            Case 1
                ID = FindFreeId(WindowIndex) 'trova il primo ID libero in questa finestra
                prefix = BuildControlKey(WindowIndex, ID)

                newCt = New CtrlWinClass
                newCt.MyKeyInCollection = prefix
                newCt.windowindex = WindowIndex
                newCt.ID = ID
                newCt.OrdineScritturaPerLogStoreEChart = ID
                newCt.tipo = tipo
                newCt.CustomTitleForeColor = DefaultTitleForeColor
                newCt.CustomTitleBackColor = DefaultTitleBackColor
                newCt.CustomValueForecolor = DefaultValueForeColor
                newCt.CustomValueBackcolor = DefaultValueBackColor

                ctrlFont = New Font(ControlFont.Name, ControlFont.Size)
                newCt.Fonte = ctrlFont

                ' Positions are kept unscaled in PopupX and PopupY and multiplied by the DPI
                ' factors only when written to the control; for example, PopupX 40 with DpiScaleX
                ' 1.5 gives posx 60.
                newX = PopupX * DpiScaleX
                newY = PopupY * DpiScale
                newCt.posx = newX
                newCt.posy = newY
                ' CtrlAggiornabile is held False while the control is configured and is set True
                ' only after AddANewSerialCommand and the rest of the setup, just before the
                ' control enters AllControls; every branch keeps this order.
                newCt.CtrlAggiornabile = False

                Call AddANewSerialCommand(newCt)
                newCt.CustomTitle = "TEXT"
                newCt.SamplingType = -1
                newCt.CtrlAggiornabile = True
                ' BuildControl is handed only the key, so the control is added to AllControls
                ' under that key first.
                AllControls.Add(newCt, newCt.MyKeyInCollection)
                Call BuildControl(newCt.MyKeyInCollection)

                Call ArrangeControl(True, newCt, -1, False, True, True)

                ' RecordRedo is called after ArrangeControl, once the control has its arranged
                ' position.
                Call RecordRedo(newCt)
                newCt.Selected = True

                ' UpdatePickupLoop is called for this window after each new control is in place.
                Call UpdatePickupLoop(WindowIndex)

            ' One control is built per entry in SelectedChannels, using the Variable* colors. tipo
            ' 4 and tipo 5 also get a LedOrGaugeSize (27 and 300), and tipo 5 is passed to
            ' ConfigureGauge after it is built.
            Case 2, 4, 5
                ' The dialog takes its setup from the shared ChannelSelection object; here it
                ' offers the "Channels" table across all devices, with a single, non-optional
                ' pick.
                ChannelSelection.SourceKey = DescriptorConstants.DefaultSourceKey
                ChannelSelection.SourceSection = DescriptorConstants.DefaultSourceSection
                ChannelSelection.DeviceFilter = ""
                ChannelSelection.DeviceSlot = 0
                PrepareChannelSelection(sTempa)

                ChannelSelection.AllDevices = True
                ChannelSelection.ShowCalibrations = False
                ChannelSelection.TableName = "Channels"
                ChannelSelection.MultipleSelection = False
                ChannelSelection.OptionalSelection = False

                ' SelectedChannels is cut down to one reset entry before the dialog, so an entry
                ' left over from an earlier call cannot pass the FactoryName test afterwards.
                ReDim SelectedChannels(0)
                SelectedChannels(0).Reset()

                ' MainDeviceOnly is forced True only while the modal dialog is open and is then
                ' restored to the value it had before.
                Dim DeviceIsMain3 As Boolean
                DeviceIsMain3 = MainDeviceOnly
                MainDeviceOnly = True

                SelectionWindowIndex = WindowIndex

                MainForms.FormHost.frmDeviceChannel.ShowDialog(MainForms.FormHost.MainForm)

                MainDeviceOnly = DeviceIsMain3

                ' Both a device short name and a FactoryName on the first entry are required.
                ' Otherwise the sub exits before the refresh steps at the end, so the window is
                ' not marked modified.
                If ChannelSelection.SelectedDeviceShortName <> "" And SelectedChannels(0).FactoryName <> "" Then
                    Dim sTemp As String

                    sTemp = ""

                    ' setCurrentDtb must succeed before its Dataset is used. If it returns False,
                    ' no control is created, but the end-of-sub steps still run.
                    If WindowData(WindowIndex).setCurrentDtb(HostForm, CommLink, ChannelSelection.SelectedDeviceFile, Devices) Then

                        Call PrepareDataset(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)

                        ' Fills MainVariable, IsValidDevice and sTemp for the selected device's
                        ' main index; sTemp is then stored on each control through
                        ' DbMisBasePuro_set and chooses the address type.
                        Call DeviceProperties.GetMainDevicePropertiesByDeviceIndex(Devices, DeviceSlots(0).ECTCommObj, CurrentMode, MainVariable, IsValidDevice, True, True, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, sTemp, Devices.GetDevice_MainIndex(ChannelSelection.SelectedDeviceFile))

                        Dim iGt As Integer, iGtMAX As Integer
                        iGtMAX = UBound(SelectedChannels, 1)
                        newWidthMAX = 0
                        ' A fresh ID is requested on every pass, after the previous control has
                        ' already been added, and the key is built from the window index and that
                        ' ID.
                        For iGt = 0 To iGtMAX
                            ID = FindFreeId(WindowIndex)
                            prefix = BuildControlKey(WindowIndex, ID)
                            newCt = New CtrlWinClass
                            newCt.AlignToDB = (AlignMode = 1)
                            newCt.MyKeyInCollection = prefix
                            newCt.windowindex = WindowIndex
                            newCt.ID = ID
                            newCt.OrdineScritturaPerLogStoreEChart = ID
                            newCt.tipo = tipo
                            If tipo = 4 Then
                                newCt.LedOrGaugeSize = 27
                            ElseIf tipo = 5 Then
                                newCt.LedOrGaugeSize = 300
                            End If
                            newCt.CustomTitleForeColor = VariableTitleForeColor
                            newCt.CustomTitleBackColor = VariableTitleBackColor
                            newCt.CustomValueForecolor = VariableValueForeColor
                            newCt.CustomValueBackcolor = VariableValueBackColor

                            ctrlFont = New Font(ControlFont.Name, ControlFont.Size)
                            newCt.Fonte = ctrlFont

                            newX = PopupX * DpiScaleX
                            newY = PopupY * DpiScale
                            newCt.posx = newX
                            newCt.posy = newY
                            newCt.CtrlAggiornabile = False
                            newCt.CustomTitlePosition = 1
                            newCt.CustomAuxiliaryTextPosition = 1

                            Call AddANewSerialCommand(newCt)

                            sPartA = ""
                            sPartB = ""
                            sPartC = ""
                            ' GetBaseAndCompletoFromUnknown splits the selected device file into
                            ' three parts, which DbMis_set stores together on the control.
                            Devices.GetBaseAndCompletoFromUnknown(ChannelSelection.SelectedDeviceFile, sPartA, sPartB, sPartC)
                            newCt.DbMis_set(sPartA, sPartB, sPartC)

                            ' The channel's StaticTableIndex is written both to DtbChannelIndex
                            ' and to the variable source, and its FactoryName names the variable.
                            newCt.DtbChannelIndex = SelectedChannels(iGt).StaticTableIndex
                            newCt.VarAddressAndSize.VarSource.StaticTableIndex = SelectedChannels(iGt).StaticTableIndex
                            newCt.VarAddressAndSize.VarSource.FactoryName = SelectedChannels(iGt).FactoryName

                            newCt.DbMisBasePuro_set(sTemp)

                            ' When sTemp is not empty, the device's ElfOriented flag selects
                            ' address type 3, otherwise type 2; when sTemp is empty, the type is
                            ' left as the new control had it.
                            If sTemp <> "" Then
                                If DeviceSlots(0).ECTCommObj.DevIDVAR(sTemp).ElfOriented = True Then ' devo riavere ecttype ed indirizzo e aggiornare
                                    newCt.VarAddressAndSize.VarSource.Type = CType(3, ECTConst.AddressType)
                                Else
                                    newCt.VarAddressAndSize.VarSource.Type = CType(2, ECTConst.AddressType)
                                End If
                            End If

                            ' Word size, point types and display format are taken from the
                            ' selected device's Dataset. SyncControlWithDatabase and the
                            ' real-address call on the communication object run only after all
                            ' source fields are set.
                            ApplyWordDimensionPointTypes(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)
                            ApplyDisplayFormat(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)

                            Call SyncControlWithDatabase(newCt)

                            Call DeviceSlots(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainVariable, newCt)

                            ' SamplingType is set to 0 right after SetSamplingType, so 0 is what
                            ' remains in that field for these controls.
                            Call SetSamplingType(newCt, False, bSamplingTypeSet)

                            newCt.SamplingType = 0
                            newCt.CtrlAggiornabile = True

                            AllControls.Add(newCt, newCt.MyKeyInCollection)
                            Call BuildControl(newCt.MyKeyInCollection)

                            ' Only tipo 5 gets extra setup after BuildControl; tipo 2 and tipo 4
                            ' need none at this point.
                            Select Case tipo
                                Case 5
                                    Call AddressResolver.AddressResolver.ConfigureGauge(WindowIndex, newCt)
                                Case Else

                            End Select

                            Call ArrangeControl(True, newCt, -1, False, True, True)

                            ' A new Control is assigned before TryGetControl so its size can be
                            ' read even if the lookup leaves it unchanged. newWidthMAX tracks the
                            ' widest control in the current column.
                            Dim HTmpXXXX As Control = New Control
                            Call TryGetControl(newCt.MyKeyInCollection, bVisible3, HTmpXXXX)
                            If HTmpXXXX.Width > newWidthMAX Then newWidthMAX = HTmpXXXX.Width

                            ' The next control goes one unit below this one and is then snapped;
                            ' for example, PopupY 100 with a height of 40 gives 141 before
                            ' snapping.
                            PopupY += HTmpXXXX.Height + 1
                            PopupY = SnapToGridY(PopupY)

                            ' If the next control would pass the screen height minus the strip
                            ' chart's visible height, placement returns to StartingPosYyy and
                            ' moves right by the widest control of the column; for example, widths
                            ' 80 and 120 shift PopupX by 120 and start a new column.
                            If PopupY + HTmpXXXX.Height > Screen.Height - StripChart.GetVisibleHeight() - 0 Then
                                PopupY = StartingPosYyy
                                PopupX += newWidthMAX
                                PopupX = SnapToGridX(PopupX)
                                newWidthMAX = 0
                            End If

                            RecordRedo(newCt)
                            newCt.Selected = True
                            Call UpdatePickupLoop(WindowIndex) 'aggiorna il loop di pickup dei dati

                            ' The result of RegisterControl only feeds bSomethingDone; the control
                            ' stays in the window whether or not it was accepted.
                            If ChannelLogger.RegisterControl(newCt, False, False) Then
                                bSomethingDone = True
                            End If

                        Next
                    End If
                Else
                    Exit Sub
                End If

            ' Works like the single-channel branch, but with multiple selection allowed, the
            ' default colors, title positions 0, SliderID 7 and SliderOrientation 1.
            ' BitMaskHelper.ConfigureLines runs after each control is built.
            Case 6
                ChannelSelection.SourceKey = DescriptorConstants.DefaultSourceKey
                ChannelSelection.SourceSection = DescriptorConstants.DefaultSourceSection
                ChannelSelection.DeviceFilter = ""
                ChannelSelection.DeviceSlot = 0
                PrepareChannelSelection(sTempa)

                ChannelSelection.AllDevices = True
                ChannelSelection.ShowCalibrations = False
                ChannelSelection.TableName = "Channels"
                ChannelSelection.MultipleSelection = True
                ChannelSelection.OptionalSelection = False

                ReDim SelectedChannels(0)
                SelectedChannels(0).Reset()
                Dim DeviceIsMain As Boolean
                DeviceIsMain = MainDeviceOnly
                MainDeviceOnly = True

                SelectionWindowIndex = WindowIndex
                MainForms.FormHost.frmDeviceChannel.ShowDialog(MainForms.FormHost.MainForm)
                MainDeviceOnly = DeviceIsMain

                ' Here the device file, rather than the short name, must be set, together with a
                ' FactoryName on the first entry.
                If ChannelSelection.SelectedDeviceFile <> "" And SelectedChannels(0).FactoryName <> "" Then
                    Dim sTemp As String, si As Integer

                    sTemp = ""
                    If WindowData(WindowIndex).setCurrentDtb(HostForm, CommLink, ChannelSelection.SelectedDeviceFile, Devices) Then

                        Dim IsOk5 As Boolean = False
                        Call DeviceProperties.GetMainDevicePropertiesByDeviceIndex(Devices, DeviceSlots(0).ECTCommObj, CurrentMode, MainVariable, IsOk5, True, True, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, sTemp, Devices.GetDevice_MainIndex(ChannelSelection.SelectedDeviceFile))

                        newWidthMAX = 0
                        For si = 0 To UBound(SelectedChannels) Step 1
                            ID = FindFreeId(WindowIndex)
                            prefix = BuildControlKey(WindowIndex, ID)
                            newCt = New CtrlWinClass
                            newCt.AlignToDB = (AlignMode = 1)
                            newCt.MyKeyInCollection = prefix
                            newCt.windowindex = WindowIndex
                            newCt.ID = ID
                            newCt.OrdineScritturaPerLogStoreEChart = ID
                            newCt.tipo = tipo
                            newCt.CustomTitleForeColor = DefaultTitleForeColor
                            newCt.CustomTitleBackColor = DefaultTitleBackColor
                            newCt.CustomValueForecolor = DefaultValueForeColor
                            newCt.CustomValueBackcolor = DefaultValueBackColor
                            ctrlFont = New Font(ControlFont.Name, ControlFont.Size)
                            newCt.Fonte = ctrlFont

                            newX = PopupX * DpiScaleX
                            newY = PopupY * DpiScale
                            newCt.posx = newX
                            newCt.posy = newY
                            newCt.CtrlAggiornabile = False
                            newCt.CustomTitlePosition = 0
                            newCt.CustomAuxiliaryTextPosition = 0
                            newCt.SliderID = 7
                            newCt.SliderOrientation = 1

                            Call AddANewSerialCommand(newCt)

                            sPartA = ""
                            sPartB = ""
                            sPartC = ""
                            Devices.GetBaseAndCompletoFromUnknown(ChannelSelection.SelectedDeviceFile, sPartA, sPartB, sPartC)
                            newCt.DbMis_set(sPartA, sPartB, sPartC)

                            newCt.DtbChannelIndex = SelectedChannels(si).StaticTableIndex
                            newCt.VarAddressAndSize.VarSource.StaticTableIndex = SelectedChannels(si).StaticTableIndex
                            newCt.VarAddressAndSize.VarSource.FactoryName = SelectedChannels(si).FactoryName

                            newCt.DbMisBasePuro_set(sTemp)

                            If sTemp <> "" Then
                                If DeviceSlots(0).ECTCommObj.DevIDVAR(sTemp).ElfOriented = True Then ' devo riavere ecttype ed indirizzo e aggiornare
                                    newCt.VarAddressAndSize.VarSource.Type = CType(3, ECTConst.AddressType)
                                Else
                                    newCt.VarAddressAndSize.VarSource.Type = CType(2, ECTConst.AddressType)
                                End If
                            End If

                            ApplyWordDimensionPointTypes(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)
                            ApplyDisplayFormat(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)

                            Call SyncControlWithDatabase(newCt)

                            Call DeviceSlots(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainVariable, newCt)

                            Call SetSamplingType(newCt, False, bSamplingTypeSet)

                            newCt.SamplingType = 0
                            newCt.CtrlAggiornabile = True

                            AllControls.Add(newCt, newCt.MyKeyInCollection)
                            Call BuildControl(newCt.MyKeyInCollection)

                            Call BitMaskHelper.ConfigureLines(WindowIndex, newCt)

                            Call ArrangeControl(True, newCt, -1, False, True, True)

                            Dim HTmp2XXXX As Control = New Control
                            Call TryGetControl(newCt.MyKeyInCollection, bVisible5, HTmp2XXXX)
                            If HTmp2XXXX.Width > newWidthMAX Then newWidthMAX = HTmp2XXXX.Width
                            ' Rows here are three units apart instead of one; the column wrap
                            ' below works as in the single-channel branch.
                            PopupY += HTmp2XXXX.Height + 3
                            PopupY = SnapToGridY(PopupY)
                            If PopupY + HTmp2XXXX.Height > Screen.Height - StripChart.GetVisibleHeight() - 0 Then
                                PopupY = StartingPosYyy
                                PopupX += newWidthMAX
                                PopupX = SnapToGridX(PopupX)
                                newWidthMAX = 0
                            End If

                            RecordRedo(newCt)
                            newCt.Selected = True
                            Call UpdatePickupLoop(WindowIndex) 'aggiorna il loop di pickup dei dati

                            If ChannelLogger.RegisterControl(newCt, False, False) Then
                                bSomethingDone = True
                            End If
                        Next
                    End If
                Else
                    Exit Sub
                End If

            ' Adds calibration lists from the "CalibrationValues", "CalibrationCurves" or
            ' "CalibrationMaps" table. Placement starts below the lowest visible control already
            ' in the window, not at the popup point.
            Case 103, 104, 105
                WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

                ' height starts at -1 so that a control at Top 0 still counts. PopupY ends one
                ' unit below the control with the greatest Top; for example, Tops 0 and 50 with
                ' heights 20 and 30 give 81 before snapping. When Tops are equal, the first
                ' control found wins.
                height = -1

                ' Both coordinates are reset to 0, so a window with no visible controls starts
                ' placement at the corner.
                PopupX = 0
                PopupY = 0
                Dim Element As Control

                For Each ele As CtrlWinClass In AllControls
                    If ele.windowindex = WindowIndex Then

                        Element = New Control
                        TryGetControl(ele.MyKeyInCollection, bVisible7, Element)
                        If bVisible7 = True Then

                            If Element.Top > height Then
                                PopupY = Element.Top + Element.Height + 1
                                PopupY = SnapToGridY(PopupY)
                                height = Element.Top
                            End If
                        End If
                    End If
                Next ele
                ChannelSelection.SourceKey = DescriptorConstants.DefaultSourceKey
                ChannelSelection.SourceSection = DescriptorConstants.DefaultSourceSection
                ChannelSelection.DeviceFilter = ""
                ChannelSelection.DeviceSlot = 0
                PrepareChannelSelection(sTempa)

                ChannelSelection.AllDevices = True
                ChannelSelection.ShowCalibrations = True
                ' The window's stored descriptor, category and calibration index preselect the
                ' dialog. The index is kept 1-based on the window and passed 0-based, so 1 becomes
                ' 0 here and is stored back as 1 below.
                ChannelSelection.Descriptor = WindowData(WindowIndex).Base.Descriptor
                ChannelSelection.CalibrationIndex = WindowData(WindowIndex).Base.Calibration1BasedIndex - 1
                ChannelSelection.DescriptorCategory = WindowData(WindowIndex).Base.DescriptorCategory

                ' Value lists require a pick, while the curve and map tables set OptionalSelection
                ' True.
                Select Case tipo
                    Case 103
                        ChannelSelection.TableName = "CalibrationValues"
                        ChannelSelection.OptionalSelection = False
                    Case 104
                        ChannelSelection.TableName = "CalibrationCurves"
                        ChannelSelection.OptionalSelection = True
                    Case 105
                        ChannelSelection.TableName = "CalibrationMaps"
                        ChannelSelection.OptionalSelection = True
                End Select

                ChannelSelection.MultipleSelection = False 'SELECT_ONE_MULTIPLE = SINGLE

                ReDim SelectedChannels(0)
                SelectedChannels(0).Reset()

                Dim DeviceMain4 As Boolean
                DeviceMain4 = MainDeviceOnly
                MainDeviceOnly = True

                SelectionWindowIndex = WindowIndex
                MainForms.FormHost.frmDeviceChannel.ShowDialog(MainForms.FormHost.MainForm)
                MainDeviceOnly = DeviceMain4

                If ChannelSelection.SelectedDeviceFile <> "" Then
                    Dim sTemp4 As String, sjk As Integer
                    sTemp4 = ""

                    Dim IsOk4 As Boolean = False
                    ' Device properties are read before the acceptance test in this branch,
                    ' because sTemp4 decides IsElf5 and the test depends on it.
                    Call DeviceProperties.GetMainDevicePropertiesByDeviceIndex(Devices, DeviceSlots(0).ECTCommObj, CurrentMode, MainVariable, IsOk4, True, True, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, sTemp4, Devices.GetDevice_MainIndex(ChannelSelection.SelectedDeviceFile))

                    Dim IsElf5 As Boolean = False
                    If sTemp4 <> "" Then IsElf5 = DeviceSlots(0).ECTCommObj.DevIDVAR(sTemp4).ElfOriented

                    ' Elf-oriented devices need a FactoryName; other devices need a
                    ' CalibrationOffset of 0 or more, so an offset of 0 passes and -1 is rejected.
                    ' A failed test exits before the refresh steps.
                    If ChannelSelection.SelectedDeviceFile <> "" And ((SelectedChannels(0).FactoryName <> "" And IsElf5) Or (SelectedChannels(0).CalibrationOffset >= 0 And Not IsElf5)) Then

                        If WindowData(WindowIndex).setCurrentDtb(HostForm, CommLink, ChannelSelection.SelectedDeviceFile, Devices) Then

                            Call PrepareDataset(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)

                            Select Case tipo
                                Case 103
                                    DSettb = WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                                Case 104
                                    DSettb = WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                                Case 105
                                    DSettb = WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                                Case Else
                                    Exit Sub
                            End Select

                            ' The window records the list type, the device names and indexes, the
                            ' descriptor and the calibration index, and the next call prefills the
                            ' dialog from these.
                            WindowData(WindowIndex).CalibrationListType = tipo
                            WindowData(WindowIndex).Base.DeviceShortName_full = WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.DataSetName
                            WindowData(WindowIndex).Base.DeviceCompleFileName_full = ChannelSelection.SelectedDeviceFile
                            WindowData(WindowIndex).Base.DeviceShortName_base = ChannelSelection.SelectedBaseDevice
                            WindowData(WindowIndex).Base.IndiceDevice_Base = Devices.GetDevice_BaseIndex(ChannelSelection.SelectedBaseDevice)
                            WindowData(WindowIndex).Base.IndiceDevice_full = Devices.GetDevice_Index(ChannelSelection.SelectedDeviceFile)
                            If sTemp4 <> "" Then
                                WindowData(WindowIndex).Base.Devicename = DeviceSlots(0).ECTCommObj.DevIDVAR(sTemp4).GetDevicename
                            End If
                            WindowData(WindowIndex).Base.Descriptor = ChannelSelection.Descriptor
                            WindowData(WindowIndex).Base.Calibration1BasedIndex = ChannelSelection.CalibrationIndex + 1
                            WindowData(WindowIndex).Base.DescriptorCategory = ChannelSelection.DescriptorCategory

                            Dim newWidthMAX7 As Integer = 0
                            For sjk = 0 To UBound(SelectedChannels) Step 1
                                ID = FindFreeId(WindowIndex)
                                prefix = BuildControlKey(WindowIndex, ID)
                                newCt = New CtrlWinClass
                                sPartA = ""
                                sPartB = ""
                                sPartC = ""
                                Devices.GetBaseAndCompletoFromUnknown(ChannelSelection.SelectedDeviceFile, sPartA, sPartB, sPartC)
                                newCt.DbMis_set(sPartA, sPartB, sPartC)

                                ' Elf-oriented entries take address type 3 with the name and
                                ' offset. Other entries take type 1 and also copy the entry's Size
                                ' into both CustomSize and VariableDesignedSize for MainVariable.
                                If IsElf5 = True Then ' devo riavere ecttype ed indirizzo e aggiornare
                                    newCt.VarAddressAndSize.VarSource.Type = CType(3, ECTConst.AddressType)
                                    newCt.VarAddressAndSize.VarSource.FactoryName = SelectedChannels(sjk).FactoryName
                                    newCt.VarAddressAndSize.VarSource.CalibrationOffset = SelectedChannels(sjk).CalibrationOffset
                                Else
                                    newCt.VarAddressAndSize.VarSource.Type = CType(1, ECTConst.AddressType)
                                    newCt.VarAddressAndSize.VarSource.FactoryName = SelectedChannels(sjk).FactoryName
                                    newCt.VarAddressAndSize.VarSource.CalibrationOffset = SelectedChannels(sjk).CalibrationOffset
                                    newCt.VarAddressAndSize.VarSource.CustomSize(MainVariable) = SelectedChannels(sjk).Size
                                    newCt.VarAddressAndSize.VarSource.VariableDesignedSize(MainVariable) = SelectedChannels(sjk).Size
                                End If
                                newCt.MyKeyInCollection = prefix
                                newCt.windowindex = WindowIndex
                                newCt.ID = ID
                                newCt.OrdineScritturaPerLogStoreEChart = ID
                                newCt.tipo = tipo
                                newCt.posx = PopupX * DpiScaleX
                                newCt.posy = PopupY * DpiScale
                                newCt.CtrlAggiornabile = False
                                ' LoadCalibrationData runs with the chosen table DSettb before
                                ' AddANewSerialCommand and the real-address call. Colors and font
                                ' are not set in this branch.
                                Call LoadCalibrationData(HostForm, newCt, DSettb, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowIndex, sTemp4)
                                Call AddANewSerialCommand(newCt)

                                Call DeviceSlots(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(MainVariable, newCt)

                                ' Value lists get SamplingType 0; curves and maps get -1 and have
                                ' their grid shown.
                                Select Case tipo
                                    Case 103
                                        newCt.SamplingType = 0
                                    Case 104, 105
                                        newCt.GridIsVisible = True ' altrimenti fa schifo, lo metto visibile by default
                                        newCt.SamplingType = -1
                                    Case Else
                                End Select

                                newCt.CtrlAggiornabile = True
                                ' Both calibration array flags are raised on each new control
                                ' before it is built.
                                newCt.CalibrationArray_First_Run = True
                                newCt.CalibrationArray_Reset_Layout = True

                                AllControls.Add(newCt, newCt.MyKeyInCollection)
                                Call BuildControl(newCt.MyKeyInCollection)

                                Call ArrangeControl(True, newCt, -1, False, True, True)

                                Dim HTmp4XXXX As Control = New Control
                                Call TryGetControl(newCt.MyKeyInCollection, bVisible8, HTmp4XXXX)
                                If HTmp4XXXX.Width > newWidthMAX7 Then newWidthMAX7 = HTmp4XXXX.Width
                                ' In this branch controls only stack downward; no column wrap is
                                ' done.
                                PopupY += HTmp4XXXX.Height + 1
                                PopupY = SnapToGridY(PopupY)

                                RecordRedo(newCt)
                                newCt.Selected = True
                                Call UpdatePickupLoop(WindowIndex) 'aggiorna il loop di pickup dei dati
                                If ChannelLogger.RegisterControl(newCt, False, False) Then
                                    bSomethingDone = True
                                End If
                                ' When QuantitaOggettiFinestra equals 1, the window is initialised
                                ' for calibration and CalibrazionePassaggio is sent through
                                ' DelayHelper with a delay argument of 1000.
                                If WindowData(WindowIndex).QuantitaOggettiFinestra = 1 Then
                                    Call InitCalibrationWindow(WindowIndex)
                                    DelayHelper.SendWithDelay(WindowData(WindowIndex).CalibrazionePassaggio, 1000, Nothing)
                                End If

                            Next sjk

                        End If
                        ' HandleResize runs once after the loop, including when setCurrentDtb
                        ' returned False.
                        HandleResize(True)
                    Else
                        Exit Sub
                    End If
                End If

            ' Creates one control for a picked device without reading any channel entry: only
            ' SelectedDeviceFile is tested, and AllDevices is False, unlike in the other branches.
            Case 11, 13
                ChannelSelection.SourceKey = DescriptorConstants.DefaultSourceKey
                ChannelSelection.SourceSection = DescriptorConstants.DefaultSourceSection
                ChannelSelection.DeviceFilter = ""
                ChannelSelection.DeviceSlot = 0
                PrepareChannelSelection(sTempa)

                ChannelSelection.AllDevices = False
                ChannelSelection.ShowCalibrations = False
                ChannelSelection.TableName = "Channels"
                ChannelSelection.MultipleSelection = False
                ChannelSelection.OptionalSelection = False

                ReDim SelectedChannels(0)
                SelectedChannels(0).Reset()

                Dim DviceMainSelected As Boolean
                DviceMainSelected = MainDeviceOnly
                MainDeviceOnly = True

                SelectionWindowIndex = WindowIndex

                MainForms.FormHost.frmDeviceChannel.ShowDialog(MainForms.FormHost.MainForm)

                MainDeviceOnly = DviceMainSelected

                If ChannelSelection.SelectedDeviceFile <> "" Then
                    ID = FindFreeId(WindowIndex)
                    prefix = BuildControlKey(WindowIndex, ID)
                    newCt = New CtrlWinClass

                    newCt.MyKeyInCollection = prefix
                    newCt.windowindex = WindowIndex
                    newCt.ID = ID
                    newCt.OrdineScritturaPerLogStoreEChart = ID
                    newCt.tipo = tipo
                    newCt.CustomTitleForeColor = DefaultTitleForeColor
                    newCt.CustomTitleBackColor = DefaultTitleBackColor
                    newCt.CustomValueForecolor = DefaultValueForeColor
                    newCt.CustomValueBackcolor = DefaultValueBackColor

                    ctrlFont = New Font(ControlFont.Name, ControlFont.Size)
                    newCt.Fonte = ctrlFont

                    newX = PopupX * DpiScaleX
                    newY = PopupY * DpiScale

                    newCt.posx = newX
                    newCt.posy = newY

                    newCt.CtrlAggiornabile = False

                    If tipo = 11 Then
                        newCt.CustomTitlePosition = 1
                        newCt.CustomAuxiliaryTextPosition = 1
                        newCt.CustomFormat = "##0"
                        newCt.CustomAuxiliaryText = ""
                        newCt.CustomConversionANDType = 512
                    End If
                    If tipo = 13 Then
                        newCt.CustomTitlePosition = 0
                        newCt.CustomAuxiliaryTextPosition = 0
                    End If

                    sPartA = ""
                    sPartB = ""
                    sPartC = ""
                    Devices.GetBaseAndCompletoFromUnknown(ChannelSelection.SelectedDeviceFile, sPartA, sPartB, sPartC)
                    newCt.DbMis_set(sPartA, sPartB, sPartC)

                    Dim sTemp888 As String = ""
                    ' The database is selected from the control's own DbMisCompleto_get, built
                    ' from the device file by DbMis_set. The properties use GetDevice_Index on
                    ' that name instead of the main index used by the channel branches.
                    If WindowData(WindowIndex).setCurrentDtb(HostForm, CommLink, newCt.DbMisCompleto_get, Devices) Then
                        Call AddANewSerialCommand(newCt)

                        Dim IsElf8 As Boolean = False

                        Call DeviceProperties.GetMainDevicePropertiesByDeviceIndex(Devices, DeviceSlots(0).ECTCommObj, CurrentMode, MainVariable, IsElf8, True, True, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, sTemp888, Devices.GetDevice_Index(newCt.DbMisCompleto_get))

                        newCt.DbMisBasePuro_set(sTemp888)

                        Call ApplyWordDimensionPointTypes(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)
                        Call ApplyDisplayFormat(WindowData(WindowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, newCt)
                        newCt.CustomTitle = "0x0"

                        ' The address type is fixed to 1, and the address and size are computed
                        ' directly by CalcolaIndirizzoASize from sTemp888 and the current
                        ' StaticTableIndex, instead of through the real-address call used
                        ' elsewhere.
                        newCt.VarAddressAndSize.VarSource.Type = CType(1, ECTConst.AddressType)
                        newCt.VarAddressAndSize.CalcolaIndirizzoASize(DeviceSlots(0).ECTCommObj, sTemp888, MainVariable, newCt.VarAddressAndSize.VarSource.Type, newCt.VarAddressAndSize.VarSource.StaticTableIndex, "", 0, 0)

                        newCt.CustomG1 = 1
                        newCt.CustomO1 = 0
                        newCt.CustomG2 = 0
                        newCt.CustomO2 = 1

                        If tipo = 13 Then
                            newCt.VarAddressAndSize.VarSource.CustomSize(MainVariable) = 1
                            newCt.EsponenteBase2NByteMemDumpRiga = 4
                        End If

                        newCt.SamplingType = 0
                        newCt.CtrlAggiornabile = True

                        AllControls.Add(newCt, newCt.MyKeyInCollection)
                        Call BuildControl(newCt.MyKeyInCollection)

                        Call ArrangeControl(True, newCt, -1, False, True, True)

                        Call RecordRedo(newCt)
                        newCt.Selected = True
                        Call UpdatePickupLoop(WindowIndex)
                        If ChannelLogger.RegisterControl(newCt, False, False) Then
                            bSomethingDone = True
                        End If

                    End If
                Else
                    Exit Sub
                End If
        End Select

        ' The steps below run after any branch that did not exit early, including tipo values that
        ' no case matches, where nothing was added.
        Call RefreshView(False)
        Call UpdateModifiedAttributes(WindowIndex)
        Call BitMaskHelper.UpdateLogicalChannelState()
        Call UpdateCommandState()

        ' StatoDatiModificati marks the window's data as changed before the window list is
        ' refreshed.
        WindowData(WindowIndex).StatoDatiModificati = True
        Call RefreshWindowList()

        ' The window's controls are rebuilt only while GetDisplayMode reports Compact.stopped.
        If GetDisplayMode() = Compact.stopped Then
            Call RebuildWindowControls(False, False)
        End If

        ' Channel and calibration kinds rebuild the selection with 3, as at entry; tipo 1, 11, 13
        ' and any unmatched value use 2.
        Select Case tipo
            Case 2, 4, 5, 6, 103, 104, 105
                Call RebuildSelection(3, False)
            Case Else
                Call RebuildSelection(2, False)
        End Select

        ' The log header is written only if at least one control was registered and logging is
        ' enabled for this window.
        If bSomethingDone = True Then
            If WindowData(WindowIndex).LogEnable = True Then Call ChannelLogger.WriteLogHeader(WindowLogs(WindowIndex).LogChannel)
        End If
        If SelectOutsideControls(True, False) = True Then

        End If
        If SelectStackedControls(True) = True Then

        End If
    End Sub
#End Region

End Class
End Namespace
