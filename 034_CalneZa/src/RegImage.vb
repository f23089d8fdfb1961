' Structures laid out in field order to mirror the Windows bitmap file header and the bitmap info
' header. A further structure joins the two, and another follows that pair with two
' blue-green-red-alpha palette entries.
Imports System.Runtime.InteropServices

''' <summary>
''' Pack 2 keeps bfSize right after the 2-byte bfType, giving a 14-byte file header with no padding.
''' The info header comes to 40 bytes, so in WhiteBitmapStructure the palette bytes start at byte
''' 54.
''' </summary>
<StructLayout(LayoutKind.Sequential, Charset:=CharSet.Unicode, Pack:=2)> _
Structure BitmapFileHeader
    Public bfType As UInt16
    Public bfSize As UInt32
    Public bfReserved1 As UInt16
    Public bfReserved2 As UInt16
    Public bfOffBits As UInt32
End Structure


<StructLayout(LayoutKind.Sequential, Charset:=CharSet.Unicode, Pack:=2)> _
Structure BitmapInfoHeader
    Public biSize As UInt32
    Public biWidth As Int32
    Public biHeight As Int32
    Public biPlanes As UInt16
    Public biBitCount As UInt16
    Public biCompression As Integer
    Public biSizeImage As UInt32
    Public biXPelsPerMeter As Int32
    Public biYPelsPerMeter As Int32
    Public biClrUsed As UInt32
    Public biClrImportant As UInt32
End Structure

<StructLayout(LayoutKind.Sequential)> _
Structure BitmapFileInfo
    Public FileHeader As BitmapFileHeader
    Public bmiHeader As BitmapInfoHeader
End Structure
<StructLayout(LayoutKind.Sequential)> _
Structure WhiteBitmapStructure
    Public BITMAPFILEINFO As BitmapFileInfo
    Public Color0B As Byte
    Public Color0G As Byte
    Public Color0R As Byte
    Public Color0A As Byte
    Public Color1B As Byte
    Public Color1G As Byte
    Public Color1R As Byte
    Public Color1A As Byte
End Structure
