' Shared client helpers. They forward settings reads and writes to RegistryUtilityModule, check at
' startup that two native DLLs export the functions the client calls, and show a styled toast on
' the main form. They also record a chosen device into MelriZaCommonModule.CurrentConfig and the
' device catalog, and copy one stream into another in chunks. RememberDevice fills CurrentConfig
' first and then hands the stored values to the catalog, so the catalog always receives what the
' session now holds. The two stream copies rewind the source before reading, and they move its
' position as they go.
Imports System.IO
Imports DevComponents.DotNetBar
Imports CalneZa
Imports MelriZaCommon

Namespace ClientHelpers
    Friend Module ClientUtilityModule

        Public IsSessionOpen As Boolean
        Public DeviceKeyList As New List(Of String)
        Public LastDeviceName As String

        ''' <summary>
        ''' Passes bFlag, the key and the fallback value straight to RegistryUtilityModule and
        ''' returns its result as Object, so the caller must cast it.
        ''' </summary>
        Public Function GetClientSetting(bFlag As Boolean, strKey As String, defaultValue As Object) As Object
            Return RegistryUtilityModule.GetJalriRiaSettingRegistryValue(bFlag, strKey, defaultValue)
        End Function

        Public Sub SetClientSetting(strKey As String, value As Object)
            RegistryUtilityModule.SetJalriRiaSettingRegistryValue(strKey, value)
        End Sub

        ''' <summary>
        ''' Both DLLs are checked even when the first is missing, so the user gets one message per
        ''' missing DLL. The result is True only when both exported functions are found.
        ''' </summary>
        Public Function CheckRequiredDlls() As Boolean
            Dim bAllFound As Boolean = True
            If Not FileModule.FunctionExists_in_DLL("ecbclientdll.dll", "ecbObj_isConnected") Then
                DialogService.MessageBoxHelper.MsgBoxFrm(AppContext.AppContext.MainForm, "Can't find 'EcbClientDLL.dll'!", MsgBoxStyle.OkOnly, "!!!")
                bAllFound = False
            End If
            If Not FileModule.FunctionExists_in_DLL("BinGen.dll", "binaryGenerator") Then
                DialogService.MessageBoxHelper.MsgBoxFrm(AppContext.AppContext.MainForm, "Can't find 'BinGen.dll'!", MsgBoxStyle.OkOnly, "!!!")
                bAllFound = False
            End If
            Return bAllFound
        End Function

        Public Sub ShowToast(strMessage As String)
            ' An empty message shows nothing and leaves the toast styling as it was.
            If strMessage = "" Then Return
            ToastNotification.CustomGlowColor = Color.FromArgb(48, Color.Red)
            Dim glowColor As eToastGlowColor = CType(2, eToastGlowColor)
            ToastNotification.ToastBackColor = Color.Orange
            ToastNotification.ToastForeColor = Color.DarkBlue
            ' The font size comes from the current zoom factor through FontModule, so the toast
            ' text follows the zoom setting.
            Dim toastFont As Font = New Font("Microsoft Sans Serif", FontModule.GetCustomFontSize(MelriZaCommonModule.ZoomFactor))
            ToastNotification.ToastFont = toastFont
            Dim position As eToastPosition = eToastPosition.BottomCenter
            ' The timeout grows by 50 ms per character, so a 20-character message stays for 1000
            ' ms.
            ToastNotification.Show(AppContext.AppContext.MainForm, strMessage, Nothing, Len(strMessage) * 50, glowColor, position)
        End Sub

        Public Sub RememberDevice(strDevice As String)
            ' An empty device string leaves CurrentConfig and the catalog unchanged.
            If strDevice <> "" Then
                MelriZaCommonModule.CurrentConfig.DeviceBaseKey = AppContext.AppContext.DeviceCatalog.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(strDevice)
                Dim strMainDevice As String = ""
                Dim strBaseForm As String = ""
                Dim strCompleteForm As String = ""
                ' The catalog fills the three ByRef outputs, but only the base form is used below,
                ' as the device file path.
                AppContext.AppContext.DeviceCatalog.GetDevice_MainDevice_BaseForm_CompleteForm_Description_FromUnknown(strDevice, strMainDevice, strBaseForm, strCompleteForm)
                MelriZaCommonModule.CurrentConfig.DeviceFilePath = strBaseForm
                ' The complete name is the base-form path without its folder and extension, so a
                ' base form of Dev\Alpha.dat gives Alpha.
                MelriZaCommonModule.CurrentConfig.DeviceCompleteName = Path.GetFileNameWithoutExtension(MelriZaCommonModule.CurrentConfig.DeviceFilePath)
                AppContext.AppContext.DeviceCatalog.MemorizzaDeviceBaseInRegistro_WITHMultiDeviceId(MelriZaCommonModule.CurrentConfig.DeviceBaseKey)
                AppContext.AppContext.DeviceCatalog.MemorizzaDeviceCompletoInRegistro_WITHMultiDeviceId(MelriZaCommonModule.CurrentConfig.DeviceCompleteName)
            End If
        End Sub

        ''' <summary>
        ''' Copies the whole stream under the source writer, starting at position 0, to targetWriter
        ''' at its current position, reading at most 10485760 bytes (10 MiB) per pass. The source
        ''' must be readable and no longer than Integer.MaxValue, because its length goes through
        ''' CInt.
        ''' </summary>
        Public Sub CopyStreamFromStart(sourceWriter As BinaryWriter, targetWriter As BinaryWriter)
            Dim nTotalLength As Integer = CInt(sourceWriter.BaseStream.Length)
            Dim nChunkSize As Integer = nTotalLength
            Dim nOffset As Integer = 0
            Dim nMaxChunkSize As Integer = 10485760
            ' A 25 MiB source is read as chunks of 10, 10 and 5 MiB, and anything up to 10 MiB is
            ' read in one pass.
            If nTotalLength > nMaxChunkSize Then nChunkSize = nMaxChunkSize
            sourceWriter.Seek(0, SeekOrigin.Begin)
            Do
                ' Shrinks the last chunk to the bytes that remain. For an empty source the chunk
                ' is 0, so the loop runs once, writes nothing and stops.
                If nOffset + nChunkSize > nTotalLength Then nChunkSize = nTotalLength - nOffset
                ' A new buffer is made on each pass, so its length always equals the chunk.
                ' Because Write(buffer) writes the whole array, no bytes left over from a larger
                ' earlier chunk are written.
                Dim buffer As Byte() = New Byte() {}
                Array.Resize(buffer, nChunkSize)
                sourceWriter.BaseStream.Read(buffer, 0, nChunkSize)
                targetWriter.Write(buffer)
                nOffset += nChunkSize
            Loop While nOffset < nTotalLength
        End Sub

        ''' <summary>
        ''' Works like CopyStreamFromStart but takes a reader and appends. The source is rewound and
        ''' the target is moved to its end first, so the target's existing content is kept.
        ''' </summary>
        Public Sub AppendStreamInChunks(sourceReader As BinaryReader, targetWriter As BinaryWriter)
            Dim nTotalLength As Integer = CInt(sourceReader.BaseStream.Length)
            Dim nChunkSize As Integer = nTotalLength
            Dim nOffset As Integer = 0
            Dim nMaxChunkSize As Integer = 10485760
            If nTotalLength > nMaxChunkSize Then nChunkSize = nMaxChunkSize
            sourceReader.BaseStream.Seek(0L, SeekOrigin.Begin)
            targetWriter.BaseStream.Seek(0L, SeekOrigin.End)
            Do
                If nOffset + nChunkSize > nTotalLength Then nChunkSize = nTotalLength - nOffset
                Dim buffer As Byte() = New Byte() {}
                Array.Resize(buffer, nChunkSize)
                sourceReader.BaseStream.Read(buffer, 0, nChunkSize)
                targetWriter.Write(buffer)
                nOffset += nChunkSize
            Loop While nOffset < nTotalLength
        End Sub

    End Module
End Namespace
