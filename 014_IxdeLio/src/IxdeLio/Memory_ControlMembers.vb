Namespace IxdeLio
Partial Public Class Memory_Control

    ''' <summary>
    ''' A memory-map record is shown only to a user whom the interface's permission key allows (DorroLio.XMLClass reads
    ''' the key through the communication server); without the connection or the right, False.
    ''' </summary>
    Private Function ConnectionAvailableAndUserAbletoDoProgramming() As Boolean
        Using chiave As New DorroLio.XMLClass
            Return chiave.UtenteAbilitato
        End Using
    End Function

    ''' <summary>Whether the learn parameters are offered: nothing in the editor enables them.</summary>
    Private VersioneEnabledLearn As Boolean

    ''' <summary>The current record shown again as the MemoryMap table holds it now.</summary>
    Private Sub ReSyncMemoryMap()
        If MemoryMapNavigator.BindingSource IsNot Nothing Then MemoryMapNavigator.BindingSource.ResetCurrentItem()
    End Sub

    ''' <summary>The navigator's data source read again: True when the table's columns changed.</summary>
    Private Sub Settaggio_cambiamento_data_source(ByVal colonneCambiate As Boolean)
        If MemoryMapNavigator.BindingSource IsNot Nothing Then MemoryMapNavigator.BindingSource.ResetBindings(colonneCambiate)
    End Sub

    ''' <summary>The memory map's ToDeviceVia code of each place of the channel list (0 CAN, 1 UART, 2 file at a flash address, 3 CAN2, 4 external application, 5 UART2; 017's Dispositivo.Canali).</summary>
    Private ReadOnly CostantDeviceVia() As Integer = {0, 1, 2, 3, 4, 5}
    ''' <summary>The kind of channel of each place of the list: the same codes (2: a file the S19 copy is offered for, 4: an external application).</summary>
    Private ReadOnly crp_ChannelType() As Integer = CostantDeviceVia
    ''' <summary>The flashing protocol of each place of the list (a ClientEnum); negative: none. No device channel names one.</summary>
    Private ReadOnly CalibProtocolArray() As Integer = {-1, -1, -1, -1, -1, -1}

    ''' <summary>The flashing protocols the panel shows parameters for.</summary>
    Private Enum ClientEnum
        NK_APP_NONE
        WITHOUT_NK
        NK
        Siemens
        IAV_EES25
        IAV_EES25_BOOT
    End Enum

    ''' <summary>Whether the device's memory is written as an S-record file: its S-record group and tab shown. Nothing in the editor sets it.</summary>
    Private FILE_S19 As Boolean

    ''' <summary>True when the row has its mode (CalibrationType); else it gets mode 0 and False.</summary>
    Private Function DefaultMemoryMapMode(ByVal riga As DataRow) As Boolean
        If Not IsDBNull(riga("CalibrationType")) Then Return True
        riga("CalibrationType") = 0
        Return False
    End Function

    ''' <summary>True when the row's calibration type is one of the mode list's (0 to 3); else it gets 0 and False.</summary>
    Private Function DefaultMemoryMapCalibrationType(ByVal riga As DataRow) As Boolean
        If Not IsDBNull(riga("CalibrationType")) AndAlso CInt(riga("CalibrationType")) >= 0 AndAlso CInt(riga("CalibrationType")) <= 3 Then Return True
        riga("CalibrationType") = 0
        Return False
    End Function

    ''' <summary>True when the row's flags (Editable, ASCII and binary format) are set; an empty one becomes False and the answer False.</summary>
    Private Function DefaultMemoryMapFlags(ByVal riga As DataRow) As Boolean
        Dim completi As Boolean = True
        For Each colonna As String In New String() {"Editable", "ASCII_Format", "Binary_Format"}
            If riga.Table.Columns.Contains(colonna) AndAlso IsDBNull(riga(colonna)) Then
                riga(colonna) = False
                completi = False
            End If
        Next
        Return completi
    End Function

    ''' <summary>The row's categories, byte-array settings and CPT0 scale: the device template's MemoryMap (EFIDbModule) has none of them, so each row stands as it is.</summary>
    Private Function VerifyIfMemoryMapIsCategorized(ByVal riga As DataRow) As Boolean
        Return True
    End Function

    Private Function VerifyIfByteArrayIsProperty(ByVal riga As DataRow) As Boolean
        Return True
    End Function

    Private Function VerifyIfDefaultFromCPT0ActiveScale(ByVal riga As DataRow) As Boolean
        Return True
    End Function

    Private Sub VerifyIfByteArrayIdMatchByteArraySizeAfterRead(ByVal aggiorna As Boolean)
        If aggiorna Then ReSyncMemoryMap()
    End Sub

    Private Sub SetDescDifferentOnlyFirstByte()
        ReSyncMemoryMap()
    End Sub

    ''' <summary>The navigator's list shown again after a row was added or deleted (True: its columns changed too).</summary>
    Private Sub SetDirtyThings(ByVal colonneCambiate As Boolean)
        If MemoryMapNavigator.BindingSource IsNot Nothing Then MemoryMapNavigator.BindingSource.ResetBindings(colonneCambiate)
    End Sub

    ''' <summary>A field's error mark cleared after its value was chosen: the field white, the row's errors cleared.</summary>
    Private Sub Azzera_buffer_errori_DB_con_FORZATURA(ByVal riga As DataRow, ByVal campo As Control)
        riga.ClearErrors()
        campo.BackColor = Color.White
    End Sub

End Class
End Namespace
