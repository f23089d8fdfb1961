''' <summary>
''' Keeps a bounded cache of DataSet entries, one NameDataset per file name, found by comparing each
''' entry's GetName with the trimmed, upper-cased file name. Callers reserve a name with Lock, fill
''' it with SetDataset, read it with GetDataset and release it with UnLock. GetDataset reports a hit
''' only when the entry is fully defined and the file on disk still has the cached timestamp. Lock
''' and SetDataset change the list under syncObj, while the read methods and UnLock scan a ToList
''' copy without taking the lock. Before a new name is added, MaxList evicts an entry if the list is
''' full.
''' </summary>
Public Class DatasetDictionary
    ''' <summary>
    ''' The only constructor overwrites this default, and MaxList brings the count below it before
    ''' each new entry is added.
    ''' </summary>
    Private maxSize As Integer = 20
    Private ListaDatasetName As New List(Of NameDataset)
    Private ReadOnly syncObj As New Object

    Public Sub New(maX As Integer)
        maxSize = maX
    End Sub

    ''' <summary>
    ''' Returns False for an unknown name, otherwise the entry's own busy state.
    ''' </summary>
    Public Function IsBusy(XMLFileName As String) As Boolean
        Dim b As Boolean = False
        For Each Item In ListaDatasetName.ToList
            If StrComp(Item.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                b = Item.IsBusy
                Exit For
            End If
        Next
        Return b
    End Function

    ''' <summary>
    ''' For a known name this returns that entry's Lock result. For a new name it inserts a busy
    ''' placeholder that is not fully defined, with an empty DataSet and a default date, and reports
    ''' True. The nested SetDataset takes syncObj again, which Monitor allows on the same thread.
    ''' </summary>
    Public Function [Lock](XMLFileName As String, XMLType As Integer) As Boolean
        Dim b As Boolean = False
        Dim trovato As Boolean = False
        SyncLock syncObj
        For Each Item In ListaDatasetName.ToList
            If StrComp(Item.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                b = Item.Lock
                trovato = True
                Exit For
            End If
        Next
        If Not trovato Then
            'Scrive il dataset nel dictionary
            SetDataset(XMLFileName, False, True, New DataSet, Nothing, XMLType)
            b = True
        End If
        End SyncLock
        Return b
    End Function

    Public Sub UnLock(XMLFileName As String)
        For Each Item In ListaDatasetName.ToList
            If StrComp(Item.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                Item.UnLock()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' For an unknown name this returns False and leaves XMLFileDate as passed.
    ''' </summary>
    Public Function GetFileDate(XMLFileName As String, ByRef XMLFileDate As DateTime) As Boolean
        Dim FullyDefined As Boolean = False
        For Each Item In ListaDatasetName.ToList
            If StrComp(Item.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                XMLFileDate = Item.GetXMLFileDate()
                FullyDefined = Item.GetFullyDefined
                Exit For
            End If
        Next
        Return FullyDefined
    End Function
    ''' <summary>
    ''' For an unknown name this returns False and leaves every ByRef argument as the caller passed
    ''' it.
    ''' </summary>
    Public Function GetDataset(XMLFileName As String, ByRef db As DataSet, ByRef XMLFileDate As DateTime, ByRef XMLType As Integer, Optional ByRef checksumexists As Boolean = False, Optional ByRef checksumresult As Boolean = False, Optional ByRef checksum_b1_value As Byte = 0, Optional ByRef checksum_b2_value As Byte = 0, Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean
        Dim FullyDefined As Boolean = False
        For Each Item In ListaDatasetName.ToList
            If StrComp(Item.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                db = Item.GetData()
                XMLType = Item.GetXMLType()
                XMLFileDate = Item.GetXMLFileDate()
                checksumexists = Item.GetChecksumExists
                checksumresult = Item.GetChecksumResult
                checksum_b1_value = Item.GetChecksum_b1_value
                checksum_b2_value = Item.GetChecksum_b2_value
                DeviceIsEncryptedFlag = Item.GetDeviceIsEncryptedFlag
                DeviceIsPPFlag = Item.GetDeviceIsPPFlag

                ' True only when the file's current timestamp equals the cached date to the
                ' second. A missing file makes FileDateTime throw, which leaves this False and
                ' forces a miss.
                Dim FileChanged As Boolean = False
                Try
                    FileChanged = (DateDiff(DateInterval.Second, XMLFileDate, FileDateTime(XMLFileName)) = 0)
                Catch

                End Try

                FullyDefined = Item.GetFullyDefined() And FileChanged

                Exit For
            End If
        Next
        Return FullyDefined
    End Function

    Public Sub SetDataset(XMLFileName As String, FullyDefined As Boolean, Busy As Boolean, ByRef db As DataSet, XMLFileDate As DateTime, XMLType As Integer, Optional checksumexists As Boolean = False, Optional checksumresult As Boolean = False, Optional checksum_b1_value As Byte = 0, Optional checksum_b2_value As Byte = 0, Optional DeviceIsEncryptedFlag As Boolean = False, Optional DeviceIsPPFlag As Boolean = False)
        Dim thisname As NameDataset = Nothing
        Dim indice As Integer = -1
        Dim trovato As Boolean = False
        Dim er As Boolean = False
        SyncLock syncObj
        ' The scan restarts whenever reading the list throws. Every change to the list is made
        ' under syncObj, so no other caller shrinks it mid-scan.
        Do
            er = False
            For i As Integer = 0 To ListaDatasetName.ToList.Count - 1
                Try
                    If ListaDatasetName.ToList.Count > i Then
                        Dim tNameData As NameDataset = ListaDatasetName.Item(i)
                        If StrComp(tNameData.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                            thisname = tNameData
                            indice = i
                            trovato = True
                            Exit For
                        End If
                    End If
                Catch ex As Exception
                    er = True
                    Exit For
                End Try

            Next
        Loop While (er)
        ' XMLType is stored only on a new entry, so an existing entry keeps its earlier type.
        If Not trovato Then
            ' funzione maxList = La lista di ingresso è gia al massimo, quindi elimino il primo che non è cached (es. DEVICE.DLIX o dataset temporanei "~")
            MaxList()
            thisname = New NameDataset
            thisname.SetXMLType(XMLType)
        End If
        ' Busy sets the lock state on every call, so calling with Busy False also releases an
        ' entry taken by Lock.
        If (Busy) Then
            thisname.Lock()
        Else
            thisname.UnLock()
        End If
        thisname.SetFullyDefined(FullyDefined)
        thisname.SetName(XMLFileName)
        thisname.SetXMLFileDate(XMLFileDate)
        thisname.SetData(db)
        thisname.SetChecksumExists(checksumexists)
        thisname.SetChecksumResult(checksumresult)
        thisname.SetChecksum_b1_value(checksum_b1_value)
        thisname.SetChecksum_b2_value(checksum_b2_value)
        thisname.SetDeviceIsEncryptedFlag(DeviceIsEncryptedFlag)
        thisname.SetDeviceIsPPFlag(DeviceIsPPFlag)

        ' Replacing at the found index keeps the entry's place in the list, which MaxList's
        ' front-first eviction depends on.
        If Not trovato Then
            ListaDatasetName.Add(thisname)
        Else
            ListaDatasetName.Item(indice) = thisname
        End If
        End SyncLock
    End Sub

    Private Sub MaxList()
        ' The first pass drops the earliest entry that is neither DEVICE.DLIX nor a name starting
        ' with "~". Example: with maxSize 20, twenty entries and only the first one protected, the
        ' second entry goes and the count becomes 19.
        If ListaDatasetName.ToList.Count >= maxSize Then
            For Each Item In ListaDatasetName.ToList

                If System.IO.Path.GetFileName(Item.GetName).ToUpper <> "DEVICE.DLIX" And Not System.IO.Path.GetFileNameWithoutExtension(Item.GetName).ToUpper.StartsWith("~") Then
                    MessageModule.SendDebugMessage(10, "Removing 2 " & Item.GetName)
                    ListaDatasetName.Remove(Item)
                    Exit For
                End If
            Next
        End If
        ' If every entry is protected, the one at index 0 is removed anyway, so the count drops
        ' back under the limit.
        If ListaDatasetName.ToList.Count >= maxSize Then
            MessageModule.SendDebugMessage(10, "Removing 3 " & ListaDatasetName.Item(0).GetName)
            ListaDatasetName.RemoveAt(0)
        End If
    End Sub
End Class
