''' <summary>
''' Declares a contract, with no implementation, for saving and loading DataSet contents to and from
''' named XML files, reading two kinds of file date, getting and setting a string array keyed by a
''' device name, and reporting a version number. Every function except Version returns a Boolean and
''' passes further results back through ByRef parameters, such as the file date, lock state,
''' checksum bytes and encryption flags, so callers must supply variables to receive them. Each
''' device read and write method has two overloads that are identical except that one first takes a
''' Windows Forms owner form. Two read-write Boolean properties are exposed alongside the methods.
''' </summary>
Public Interface RemoteDeviceManagementInterface

    Property SkipCommunicationCheck() As Boolean
    Property ServerEnable() As Boolean

    Function MyWriteXML_general(ByRef db As DataSet, ByVal XMLfilename As String, ByRef XMLfileDate As Date, ByVal xmlwm As XmlWriteMode, ByRef IsLocked As Boolean) As Boolean

    Function MyWriteXML_device_WithoutNullFields(ownerform As Windows.Forms.Form, ByRef db As DataSet, ByVal XMLfilename As String, ByRef XMLfileDate As Date, ByVal xmlwm As XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean

    Function MyWriteXML_device_WithoutNullFields(ByRef db As DataSet, ByVal XMLfilename As String, ByRef XMLfileDate As Date, ByVal xmlwm As XmlWriteMode, ByVal criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean

    Function MyReadXML_general(ByRef db As DataSet, ByVal XMLFileName As String, ByRef XMLFiledate As Date, ByRef IsLocked As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean

    Function MyReadXML_device(ownerform As Windows.Forms.Form, ByRef db As DataSet, ByVal XMLFileName As String, _
                              ByRef XMLfileDate As Date, _
                              ByVal IndiceDevice As Integer, _
                              ByRef IsLocked As Boolean, _
                              ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, _
                              ByVal Separator As Integer, _
                              ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, _
                              ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, _
                              ByVal Orig_DeviceIsEncryptedFlag As Boolean, _
                              ByVal Orig_DeviceIsPPFlag As Boolean, _
                              ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, _
                              ByVal aptu As Boolean) As Boolean

    Function MyReadXML_device(ByRef db As DataSet, ByVal XMLFileName As String, _
                              ByRef XMLfileDate As Date, _
                              ByVal IndiceDevice As Integer, _
                              ByRef IsLocked As Boolean, _
                              ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, _
                              ByVal Separator As Integer, _
                              ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, _
                              ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, _
                              ByVal Orig_DeviceIsEncryptedFlag As Boolean, _
                              ByVal Orig_DeviceIsPPFlag As Boolean, _
                              ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, _
                              ByVal aptu As Boolean) As Boolean

    Function GetStoredFileDate(ByVal XMLFileName As String, ByRef XMLFileDate As Date) As Boolean

    Function GetSystemFileDate(ByVal XMLFileName As String, ByRef XMLFileDate As Date) As Boolean

    Function GetCommonDeviceSpok(ByVal DeviceName As String, ByRef Spok() As String) As Boolean

    Function SetCommonDeviceSpok(ByVal DeviceName As String, ByVal Spok() As String) As Boolean

    Function Version() As Long

End Interface
