' Declares two private native entry points from lib_s19tobin.dll, callable only from code inside
' this module.
#Region "Option Directives/Imports"

Option Explicit On
Option Strict On
Option Infer Off

Imports DevComponents.DotNetBar
Imports EFILibrary

#End Region

Partial Public Module ECTCalibrationMethods

#Region "Class Level Variables"

#Region "Declarations"
    ''' <summary>
    ''' p3 and p4 are passed ByRef, so the native function gets their addresses and can write values
    ''' back into them.
    ''' </summary>
    Private Declare Function s19tobin_doConversionEB Lib "lib_s19tobin.dll" (p0 As String, p1 As String, p2 As Byte, ByRef p3 As UInt32, ByRef p4 As UInt32) As Int32
    ''' <summary>
    ''' A Declare without Ansi or Unicode marshals String arguments as ANSI, both here and in the
    ''' declaration above.
    ''' </summary>
    Private Declare Function s19tobin_getErrorMsg Lib "lib_s19tobin.dll" (p0 As Integer, p1 As String, p2 As Integer) As Int32
#End Region

#End Region

End Module
