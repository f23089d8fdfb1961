' Declares the contract for loading and saving DataSets as XML files, along with file dates,
' per-device string arrays and a version number. Each method reports success as a Boolean and
' hands extra results back through ByRef parameters, such as file dates, lock state, checksum
' bytes and encryption flags. The device read and write methods come in pairs that differ only by
' a leading Form argument.
Imports System.Windows.Forms

Public Interface IRemoteDeviceManagementInterface
    ''' <summary>
    ''' Both properties are read-write Booleans, so a caller can change them between calls.
    ''' </summary>
    Property SkipCommunicationCheck As Boolean
    Property ServerEnable As Boolean

    ''' <summary>
    ''' MyEncoding is 1252 when the caller omits it.
    ''' </summary>
    Function MyWriteXML_general(ByRef db As DataSet, XMLfilename As String, ByRef XMLfileDate As Date, xmlwm As XmlWriteMode, ByRef IsLocked As Boolean, Optional ByVal MyEncoding As Integer = 1252) As Boolean
    ''' <summary>
    ''' The two checksum bytes and the two optional flags are ByRef, so their values can be passed
    ''' back to the caller.
    ''' </summary>
    Function MyWriteXML_device_WithoutNullFields(ownerform As Form, ByRef db As DataSet, XMLfilename As String, ByRef XMLfileDate As Date, xmlwm As XmlWriteMode, criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean
    Function MyWriteXML_device_WithoutNullFields(ByRef db As DataSet, XMLfilename As String, ByRef XMLfileDate As Date, xmlwm As XmlWriteMode, criptato As Boolean, ByRef IsLocked As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Optional ByVal aptu As Boolean = False, Optional ByVal aptuP As String = "", Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean
    Function MyReadXML_general(ByRef db As DataSet, XMLFileName As String, ByRef XMLFiledate As Date, ByRef IsLocked As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean
    ''' <summary>
    ''' The Orig_ flags are passed by value and the matching flags by reference, so the caller
    ''' supplies earlier values and gets the current ones back.
    ''' </summary>
    Function MyReadXML_device(ownerform As Form, ByRef db As DataSet, XMLFileName As String, ByRef XMLfileDate As Date, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, Separator As Integer, ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Orig_DeviceIsEncryptedFlag As Boolean, Orig_DeviceIsPPFlag As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, aptu As Boolean) As Boolean
    Function MyReadXML_device(ByRef db As DataSet, XMLFileName As String, ByRef XMLfileDate As Date, ByRef IsLocked As Boolean, ByRef ModificatoDevicesXML As Boolean, ByRef ModificatoDevice As Boolean, Separator As Integer, ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, ByRef checksum_b1_value As Byte, ByRef checksum_b2_value As Byte, Orig_DeviceIsEncryptedFlag As Boolean, Orig_DeviceIsPPFlag As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, aptu As Boolean) As Boolean

    ''' <summary>
    ''' Both date methods take a file name, return the date through the ByRef argument and report
    ''' success as a Boolean.
    ''' </summary>
    Function GetStoredFileDate(XMLFileName As String, ByRef XMLFileDate As Date) As Boolean
    Function GetSystemFileDate(XMLFileName As String, ByRef XMLFileDate As Date) As Boolean
    ''' <summary>
    ''' The getter fills the ByRef array, while the setter only receives an array.
    ''' </summary>
    Function GetCommonDeviceSpok(DeviceName As String, ByRef Spok As String()) As Boolean
    Function SetCommonDeviceSpok(DeviceName As String, Spok As String()) As Boolean

    Function Version() As Long
    ''' <summary>Empties the server's cache of read device files, so the next reads come from disk.</summary>
    Sub ClearDatasetDictionary()
End Interface
''' <summary>
''' Module1 declares no members.
''' </summary>
Module Module1

End Module
