Imports CalneZa.BriraLix
Imports RemoteDeviceManagementStartStop
Imports CalneZa
Imports TalvaLor.SerializeClass
Imports System.IO.File
Imports System.Reflection
Imports CalneZa.EvneZa
Imports System.Data.DataTable
Imports RemotableChartValueGetSetStartStop
Imports RemotableChartValue
Imports CalneZa.StringModule
Imports ECTCheckSumProvider.ECTCheckSumModuleModule
Imports System.Reflection.Assembly
Imports System.Windows.Forms
Imports RemoteDeviceManagementInterface
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels
Imports RemotableChartValueGetSetInterface
Imports qBNnyW6iYYVmNCL75Ns
Imports LtKHV42CHgLA7p87a7v

Namespace MenuTexts
Module MenuHelper
    Public Function GetMenuItemText(ByVal Apath As String, ByVal estenzione As String) As String
        Dim TemN0 As String = ""
        Dim TemN1 As String = ""
        ' Str puts a leading space before non-negative numbers, so Trim is needed to build the
        ' language key. For example, index 2 gives "L2", not "L 2".
        TemN0 = "L" & Trim(Str(ProgramSettings.LanguageIndex))
        ' Returns whatever GetMenuItem finds for this path, language and extension in
        ' DatasetMenuComponenti.
        TemN1 = EvneZa.GetMenuItem(DatasetMenuComponenti, Apath, TemN0, estenzione, "", Nothing, False)
        Return TemN1
    End Function
End Module
End Namespace
