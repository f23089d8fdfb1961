Namespace IxdeLio
<System.Serializable()> Public Class GenericObjectTree
    Inherits Dictionary(Of String, GenericObjectTree)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A missing key throws KeyNotFoundException, as Dictionary does.
    ''' </summary>
    Default Public Overloads Property Item(ByVal key As String) As IxdeLio.GenericObjectTree
        Get
            Return MyBase.Item(key)
        End Get
        Set(ByVal value As IxdeLio.GenericObjectTree)
            MyBase.Item(key) = value
        End Set
    End Property

    Private m_data As Object
    Public Overloads Property Data As Object
        Get
            Return m_data
        End Get
        Set(ByVal value As Object)
            m_data = value
        End Set
    End Property

    Private m_firstKey As String
    Public Property firstKey As String
        Get
            Return m_firstKey
        End Get
        Set(ByVal value As String)
            m_firstKey = value
        End Set
    End Property

    Private m_lastKey As String
    Public Property lastKey As String
        Get
            Return m_lastKey
        End Get
        Set(ByVal value As String)
            m_lastKey = value
        End Set
    End Property


    'This is used to add the child elements but not attach them to the parent object.
    Private Sub New(ByVal childData As Object, ByVal skipemptyroot As Boolean)
        MyBase.New()
        Me.Data = childData
    End Sub

    Public Sub New(ByVal treeData As Object, Optional ByVal mykey As String = "")
        MyBase.New()
        Dim lkey As String
        ' An empty key gets a fresh GUID, so callers can rely on uniqueness without supplying one.
        lkey = IIf(mykey = "", System.Guid.NewGuid().ToString, mykey)
        ' The root node becomes the single entry of this instance, which acts as its container.
        MyBase.Add(lkey, New IxdeLio.GenericObjectTree())
        Me.Item(lkey).Data = treeData
        Me.firstKey = lkey
        Me.lastKey = lkey
    End Sub

    Public Overridable Function AddChild(ByVal childData As Object, Optional ByVal mykey As String = "") As String
        Dim lkey As String
        lkey = IIf(mykey = "", System.Guid.NewGuid().ToString, mykey)
        ' On a duplicate key the existing child and its Data are kept, childData is dropped, and
        ' only lastKey is rewritten.
        If MyBase.ContainsKey(lkey) = False Then
            MyBase.Add(lkey, New IxdeLio.GenericObjectTree(childData, True))
        End If
        If Me.firstKey = Nothing Then Me.firstKey = lkey
        Me.lastKey = lkey
        Return lkey
    End Function

    Public Overridable Function GetRootKey() As String
        Return Me.firstKey
    End Function

    Public Overridable Function GetLastKey() As String
        Return Me.lastKey
    End Function


    'Returns the node with the correct unique identifier
    Public Overridable Function FindNodeByUniqueIdentifier(ByVal uniqueID As String) As GenericObjectTree

        ' Direct children are checked before descending, so the shallowest match in this branch
        ' wins; Nothing when the key is absent everywhere below.
        If ContainsKey(uniqueID) Then
            Return Me.Item(uniqueID)
        Else
            For Each key In Me.Keys
                Dim found As GenericObjectTree = Me.Item(key).FindNodeByUniqueIdentifier(uniqueID)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End If
    End Function

    'Returns if this is the last key or if another parent at this level should be shown
    '<- determines if the next parent's child recursion should be displayed
    Public Overridable Function ShouldDisplayLast(ByVal uniqueID As String) As ShouldDisplayLastReturn
        ' The first child whose own entries hold uniqueID decides, by comparing against that
        ' child's lastKey.
        For Each key In Me.Keys
            If Me.Item(key).ContainsKey(uniqueID) Then
                'OK we found that the current parent has the child element. 
                If uniqueID = Me.Item(key).GetLastKey Then
                    'this is the last child in the list
                    Return ShouldDisplayLastReturn.Display
                Else
                    Return ShouldDisplayLastReturn.DoNotDisplay
                End If
            Else
                Dim temp As ShouldDisplayLastReturn = Me.Item(key).ShouldDisplayLast(uniqueID)
                ' Unknown means the key is not in that subtree, so the loop goes on to the next
                ' sibling.
                If temp <> ShouldDisplayLastReturn.Unknown Then Return temp
            End If
        Next
        'hmm we didn't find it in this subtree
        Return ShouldDisplayLastReturn.Unknown
    End Function

#Region "Serialization for Saving to file"
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        ' The formatter needs this constructor to rebuild the dictionary entries and node fields
        ' written by GetObjectData.
        MyBase.New((info), (context))
        For Each entry As System.Runtime.Serialization.SerializationEntry In info
            Select Case entry.Name
                Case "GenericObjectTree.Data" : m_data = entry.Value
                Case "GenericObjectTree.firstKey" : m_firstKey = CStr(entry.Value)
                Case "GenericObjectTree.lastKey" : m_lastKey = CStr(entry.Value)
            End Select
        Next
    End Sub

    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData((info), (context))
        info.AddValue("GenericObjectTree.Data", m_data)
        info.AddValue("GenericObjectTree.firstKey", m_firstKey)
        info.AddValue("GenericObjectTree.lastKey", m_lastKey)
    End Sub
#End Region

End Class
End Namespace
