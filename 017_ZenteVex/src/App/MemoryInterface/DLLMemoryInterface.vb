' Writes the main window's placement and one page string to an export file in the workspace
' directory. It also reads a placement back from an import file and applies it to the main window,
' and deletes both files. Both files are DataSet XML named from ToolId, and the read path expects
' the Tools table shape that the export writes. The file also holds a placement structure and two
' module-wide display settings.
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.ProcessAndWindowModule
Imports PriteVia
Imports System.IO


Namespace App.MemoryInterface
Module MemoryInterfaceStore

    Public IsBusy As Boolean

    ''' <summary>
    ''' ToolId is the suffix of both exchange file names and also the ID that import matches rows
    ''' against, so changing it leaves existing files unrecognised.
    ''' </summary>
    Private ToolId As String = "MemoryInterface"


#Region "XML-Schnittstelle"

    ''' <summary>
    ''' Does nothing when the workspace directory is missing. The schema is written with the data so
    ''' that column types survive reading back.
    ''' </summary>
    Public Sub ExportPage(ByVal page As String)

        Dim hasError As Boolean
        Dim workspaceDir As String = GetWorkspaceDirectory("")

        If Directory.Exists(workspaceDir) Then

            ' neue Tabellen erzeugen

            Dim fileName As String = workspaceDir & "\~Export_" & ToolId

            Dim ds As New DataSet
            ds.DataSetName = "MemoryInterface_WorkSpace"

            ds.Tables.Add("Tools") ' Allgemeines zum Programm

            With ds.Tables("Tools")
                .Columns.Add("ID", GetType(String))
                .Columns.Add("OnLine", GetType(Boolean))
                .Columns.Add("WindowState", GetType(Integer))
                .Columns.Add("Left", GetType(Integer))
                .Columns.Add("Top", GetType(Integer))
                .Columns.Add("Right", GetType(Integer))
                .Columns.Add("Bottom", GetType(Integer))
            End With

            ds.Tables.Add("MemoryInterfaceContents") ' Inhalte Memmory Interface

            ds.Tables("MemoryInterfaceContents").Columns.Add("Page", GetType(String))


            With ds.Tables("Tools")

                .Rows.Clear()

                ' Rows.Add with the single value 1 fills only the first column, which is
                ' overwritten on the next lines.
                .Rows.Add(1)
                With .Rows(.Rows.Count - 1)
                    .Item("ID") = ToolId ' einfach eine Kennung reinschreiben
                    .Item("OnLine") = JalriRia.MainFormController._isDeviceMode
                    .Item("WindowState") = WindowStateInNumero(frmMDI.WindowState)
                    .Item("Left") = frmMDI.Left
                    ' Right and Bottom hold edge coordinates rather than sizes, and import
                    ' subtracts to recover width and height.
                    .Item("Right") = frmMDI.Right
                    .Item("Top") = frmMDI.Top
                    .Item("Bottom") = frmMDI.Bottom
                End With

            End With

            With ds.Tables("MemoryInterfaceContents")
                ' Seiten speichern
                .Rows.Clear()

                ' Only one page row is ever written, so each export replaces the previous page.
                .Rows.Add(1)
                .Rows(.Rows.Count - 1).Item("Page") = page

            End With

            StartupModule.SharedData.MyWriteXML_general(StartupModule.RemoteDeviceManager, ds, fileName, XmlWriteMode.WriteSchema, hasError, 1252)
            ds.Dispose()
        End If


    End Sub

    ''' <summary>
    ''' Leaves the window unchanged when the directory or import file is missing or the read fails.
    ''' Only the first row whose ID equals ToolId is applied.
    ''' </summary>
    Public Sub ImportWindowState()

        Dim hasError, noData As Boolean
        Dim workspaceDir As String = GetWorkspaceDirectory("")

        If Directory.Exists(workspaceDir) Then

            Dim fileName As String = workspaceDir & "\~Import_" & ToolId

            If File.Exists(fileName) Then

                Dim ds As New DataSet
                If StartupModule.SharedData.MyReadXML_general(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ds, fileName, hasError, noData) Then

                    Try
                        ' form Positions lesen siehe auch Fenster form
                        If ds.Tables.Contains("Tools") AndAlso ds.Tables("Tools").Rows.Count > 0 Then

                            With ds.Tables("Tools")

                                For Each row As DataRow In .Rows
                                    If CType(row.Item("ID"), String) = ToolId Then
                                        ' A missing or unconvertible cell throws here and is
                                        ' caught below, and properties assigned before the failure
                                        ' keep their new values.
                                        frmMDI.WindowState = NumeroInWindowState(CType(row.Item("WindowState"), Short))
                                        frmMDI.Left = CType(row.Item("Left"), Integer)
                                        ' With Left 100 and Right 900 the width becomes 800, and
                                        ' height is derived from Top and Bottom the same way.
                                        frmMDI.Width = CType(row.Item("Right"), Integer) - CType(row.Item("Left"), Integer)
                                        frmMDI.Top = CType(row.Item("Top"), Integer)
                                        frmMDI.Height = CType(row.Item("Bottom"), Integer) - CType(row.Item("Top"), Integer)
                                        Exit For
                                    End If
                                Next ' row

                            End With

                        End If

                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try

                End If

                ' The DataSet is disposed whether or not the read succeeded.
                ds.Dispose()
            End If
        End If

    End Sub

#End Region

#Region "Kill"
    ''' <summary>
    ''' IsBusy is cleared before the directory check, so the flag resets even when no files can be
    ''' deleted.
    ''' </summary>
    Public Sub DeleteExchangeFiles()

        IsBusy = False

        Dim workspaceDir As String = GetWorkspaceDirectory("")

        If Directory.Exists(workspaceDir) Then
            Dim fileName As String = workspaceDir & "\~Export_" & ToolId
            If File.Exists(fileName) Then File.Delete(fileName)

            fileName = workspaceDir & "\~Import_" & ToolId
            If File.Exists(fileName) Then File.Delete(fileName)

        End If

    End Sub
#End Region

End Module
End Namespace

Namespace App.WindowPlacement
Module WindowPlacementHelpers

    Public Structure StoredPlacement ' memory variables

        Dim Left As Integer      ' adress
        Dim Top As Integer      ' control info
        Dim IsVisible As Boolean      ' used (yes/No)
        Dim Depth As Integer      ' value(4 Byte max)
        Dim State As Byte     ' in hex
    End Structure

End Module
End Namespace

Namespace App.Settings
''' <summary>
''' These shared values start at 0 and False until code assigns them.
''' </summary>
Module DisplayOptions
    Public Scale As Double
    Public ShowGrid As Boolean
End Module
End Namespace
