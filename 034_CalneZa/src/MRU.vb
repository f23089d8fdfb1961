Imports Microsoft.Win32

''' <summary>
''' The files last opened by a program, newest first, shown as menu items after the given item
''' and kept in the registry under Software\appName\MRU, so the next start shows them again.
''' Clicking one raises OpenFile with its path.
''' </summary>
Public Class MRU

    Public Event OpenFile(ByVal fileName As String)

    Private ReadOnly _keyName As String
    Private ReadOnly _anchor As ToolStripMenuItem
    Private ReadOnly _maxEntries As Integer
    Private ReadOnly _files As New List(Of String)

    Public Sub New(ByVal appName As String, ByVal anchor As ToolStripMenuItem, ByVal maxEntries As Integer)
        _keyName = "Software\" & appName & "\MRU"
        _anchor = anchor
        _maxEntries = maxEntries
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(_keyName)
            If key IsNot Nothing Then
                For i As Integer = 0 To maxEntries - 1
                    Dim fileName As String = CStr(key.GetValue("File" & i.ToString, ""))
                    If fileName <> "" Then _files.Add(fileName)
                Next
            End If
        End Using
        Show()
    End Sub

    ''' <summary>Puts the file first, once; the oldest entries past the limit are dropped.</summary>
    Public Sub Add(ByVal fileName As String)
        _files.RemoveAll(Function(f) String.Equals(f, fileName, StringComparison.OrdinalIgnoreCase))
        _files.Insert(0, fileName)
        If _files.Count > _maxEntries Then _files.RemoveRange(_maxEntries, _files.Count - _maxEntries)
        Save()
    End Sub

    ''' <summary>Takes the file off the list, e.g. when it could not be opened.</summary>
    Public Sub Remove(ByVal fileName As String)
        _files.RemoveAll(Function(f) String.Equals(f, fileName, StringComparison.OrdinalIgnoreCase))
        Save()
    End Sub

    Private Sub Save()
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(_keyName)
            For i As Integer = 0 To _maxEntries - 1
                If i < _files.Count Then
                    key.SetValue("File" & i.ToString, _files(i))
                Else
                    key.DeleteValue("File" & i.ToString, False)
                End If
            Next
        End Using
        Show()
    End Sub

    ''' <summary>
    ''' Rebuilds the menu items "1 path", "2 path"… right after the anchor item, in place of those
    ''' of any list made before for the same program.
    ''' </summary>
    Private Sub Show()
        Dim menu As ToolStrip = _anchor.Owner
        If menu Is Nothing Then Return
        For Each item As ToolStripItem In menu.Items.Cast(Of ToolStripItem)().Where(Function(i) Equals(i.Tag, _keyName)).ToList()
            menu.Items.Remove(item)
        Next
        Dim position As Integer = menu.Items.IndexOf(_anchor) + 1
        For i As Integer = 0 To _files.Count - 1
            Dim fileName As String = _files(i)
            Dim item As New ToolStripMenuItem((i + 1).ToString & " " & fileName) With {.Tag = _keyName}
            AddHandler item.Click, Sub() RaiseEvent OpenFile(fileName)
            menu.Items.Insert(position + i, item)
        Next
    End Sub

End Class
