' Shows the folders and files under the data folder's DEVICE directory as an expanded tree and
' deletes a chosen file after a Yes/No prompt. FolderNode builds the tree recursively when the
' form loads, putting each node's full path in its Tag, which the delete handler reads back.
Imports System.IO

Namespace IxdeLio

    ''' <summary>
    ''' The device explorer of the device list: the folders and files of &lt;data&gt;\DEVICE as a tree;
    ''' Delete removes the file chosen (the device list reloads when the explorer closes).
    ''' </summary>
    Public Class DExplorer
        Inherits Form

        Private ReadOnly DeviceTree As New TreeView With {.Dock = DockStyle.Fill}
        Private WithEvents DeleteButton As New Button With {.Text = "Delete", .Dock = DockStyle.Bottom}

        Public Sub New()
            Text = "DEVICE"
            Size = New Size(400, 500)
            StartPosition = FormStartPosition.CenterParent
            ' The button is added after the tree, so it takes the bottom strip and the tree fills
            ' only the space left.
            Controls.Add(DeviceTree)
            Controls.Add(DeleteButton)
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            DeviceTree.Nodes.Clear()
            Dim root As String = CalneZa.EvneZa.GET_Directory_Data_ECT("") & "\DEVICE"
            ' When the folder is missing, the tree stays empty.
            If Directory.Exists(root) Then DeviceTree.Nodes.Add(FolderNode(root))
            DeviceTree.ExpandAll()
        End Sub

        Private Function FolderNode(ByVal folder As String) As TreeNode
            Dim node As New TreeNode(Path.GetFileName(folder)) With {.Tag = folder}
            For Each subFolder As String In Directory.GetDirectories(folder)
                node.Nodes.Add(FolderNode(subFolder))
            Next
            For Each file As String In Directory.GetFiles(folder)
                node.Nodes.Add(New TreeNode(Path.GetFileName(file)) With {.Tag = file})
            Next
            Return node
        End Function

        Private Sub DeleteButton_Click(sender As Object, e As EventArgs) Handles DeleteButton.Click
            ' Folder nodes fail File.Exists, so only file nodes can be deleted.
            If DeviceTree.SelectedNode Is Nothing OrElse Not File.Exists(CStr(DeviceTree.SelectedNode.Tag)) Then Return
            ' DefaultButton2 makes No the default answer.
            If MsgBox(CStr(DeviceTree.SelectedNode.Tag), MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, Text) = MsgBoxResult.Yes Then
                File.Delete(CStr(DeviceTree.SelectedNode.Tag))
                DeviceTree.SelectedNode.Remove()
            End If
        End Sub
    End Class

End Namespace
