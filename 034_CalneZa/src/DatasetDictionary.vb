' Caches DataSets in memory per XML file name, each with busy and fully-defined flags, the file's
' timestamp, a type code, and checksum and device flags. Every lookup compares the stored name
' with the trimmed, upper-cased file name through StrComp. Lock reserves a name with a busy
' placeholder, and SetDataset fills or replaces an entry. GetDataset succeeds only for a fully
' defined entry whose date still matches the file. Lock and SetDataset serialize on syncObj, and
' adding to a full list first evicts one entry.
Imports System.IO

Public Class DatasetDictionary

    Private datasets As List(Of NameDataset)
    ''' <summary>
    ''' The constructor argument replaces this 10.
    ''' </summary>
    Private ReadOnly MaxDatasets As Integer = 10
    Private ReadOnly syncObj As New Object

    Sub New(ByVal maX As Integer)

        MaxDatasets = maX

        datasets = New List(Of NameDataset)

    End Sub

    Public Function IsBusy(ByVal XMLFileName As String) As Boolean

        Dim ret As Boolean = False

        For Each d As NameDataset In datasets
            If StrComp(d.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                ret = d.IsBusy
                Exit For
            End If
        Next

        Return ret

    End Function

    ''' <summary>
    ''' An unknown name gets a busy, not fully defined placeholder with an empty DataSet and returns
    ''' True; SetDataset's nested SyncLock on the same object works because Monitor locks are
    ''' reentrant on one thread.
    ''' </summary>
    Public Function Lock(ByVal XMLFileName As String, ByVal XMLType As Integer) As Boolean

        Dim ret As Boolean = False, Trov As Boolean = False

        SyncLock syncObj
        For Each d As NameDataset In datasets
            If StrComp(d.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                ret = d.Lock
                Trov = True
                Exit For
            End If
        Next

        If Not Trov Then
            Dim db As New DataSet
            Me.SetDataset(XMLFileName, False, True, db, Nothing, XMLType)
            ret = True
        End If
        End SyncLock

        Return ret

    End Function

    Public Sub UnLock(ByVal XMLFileName As String)

        For Each d As NameDataset In datasets
            If StrComp(d.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                d.UnLock()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' An unknown name returns False and leaves XMLFileDate unchanged.
    ''' </summary>
    Public Function GetFileDate(ByVal XMLFileName As String, ByRef XMLFileDate As Date) As Boolean

        Dim ret As Boolean = False

        For Each d As NameDataset In datasets
            If StrComp(d.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                XMLFileDate = d.GetXMLFileDate
                ret = d.GetFullyDefined
                Exit For
            End If
        Next

        Return ret

    End Function

    Public Function GetDataset(ByVal XMLFileName As String, ByRef db As DataSet, ByRef XMLFileDate As DateTime, ByRef XMLType As Integer, Optional ByRef checksumexists As Boolean = False, Optional ByRef checksumresult As Boolean = False, Optional ByRef checksum_b1_value As Byte = 0, Optional ByRef checksum_b2_value As Byte = 0, Optional ByRef DeviceIsEncryptedFlag As Boolean = False, Optional ByRef DeviceIsPPFlag As Boolean = False) As Boolean

        Dim ret As Boolean = False

        For Each d As NameDataset In datasets
            If StrComp(d.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                db = d.GetData
                XMLType = d.GetXMLType
                XMLFileDate = d.GetXMLFileDate
                checksumexists = d.GetChecksumExists
                checksumresult = d.GetChecksumResult
                checksum_b1_value = d.GetChecksum_b1_value
                checksum_b2_value = d.GetChecksum_b2_value
                DeviceIsEncryptedFlag = d.GetDeviceIsEncryptedFlag
                DeviceIsPPFlag = d.GetDeviceIsPPFlag

                ' The ByRef outputs are already filled here, even when the result ends up False.
                Dim DateCorrect As Boolean = False
                Try
                    ' If FileDateTime throws, as for a missing file, DateCorrect stays False and
                    ' the entry counts as stale.
                    DateCorrect = DateDiff(DateInterval.Second, XMLFileDate, FileDateTime(XMLFileName)) = 0
                Catch ex As Exception

                End Try

                ret = d.GetFullyDefined And DateCorrect
                Exit For
            End If
        Next

        Return ret

    End Function

    Public Sub SetDataset(ByVal XMLFileName As String, ByVal FullyDefined As Boolean, ByVal Busy As Boolean, ByRef db As DataSet, _
                           ByVal XMLFileDate As DateTime, ByVal XMLType As Integer, _
                           Optional ByVal checksumexists As Boolean = False, Optional ByVal checksumresult As Boolean = False, Optional ByVal checksum_b1_value As Byte = 0, Optional ByVal checksum_b2_value As Byte = 0, _
                           Optional ByVal DeviceIsEncryptedFlag As Boolean = False, Optional ByVal DeviceIsPPFlag As Boolean = False)

        Dim d As NameDataset = Nothing, Idx As Integer = -1, ExistingDataset As Boolean, ok As Boolean

        SyncLock syncObj
        ' Restarts the scan from the beginning whenever reading an item throws, until one pass
        ' completes without an exception.
        Do
            ok = False
            For k As Integer = 0 To datasets.Count - 1
                Try
                    Dim o As NameDataset = datasets.Item(k)
                    If StrComp(o.GetName, XMLFileName.Trim.ToUpper) = 0 Then
                        d = o
                        Idx = k
                        ExistingDataset = True
                        Exit For
                    End If
                Catch ex As Exception
                    ok = True
                    Exit For
                End Try
            Next
        Loop While ok

        ' Only a new entry takes XMLType, so updates keep the type the entry was created with.
        If Not ExistingDataset Then
            CheckMaxDataSet()
            d = New NameDataset
            d.SetXMLType(XMLType)
        End If

        ' Every other field is overwritten, so omitted optional arguments reset the checksum and
        ' device values to their defaults.
        If Busy Then d.Lock() Else d.UnLock()
        d.SetFullyDefined(FullyDefined)
        d.SetName(XMLFileName)
        d.SetXMLFileDate(XMLFileDate)
        d.SetData(db)
        d.SetChecksumExists(checksumexists)
        d.SetChecksumResult(checksumresult)
        d.SetChecksum_b1_value(checksum_b1_value)
        d.SetChecksum_b2_value(checksum_b2_value)
        d.SetDeviceIsEncryptedFlag(DeviceIsEncryptedFlag)
        d.SetDeviceIsPPFlag(DeviceIsPPFlag)

        If Not ExistingDataset Then
            datasets.Add(d)
        Else
            ' Writing d back keeps the list current whether NameDataset is a class or a structure.
            datasets.Item(Idx) = d
        End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' When the list is full, removes one entry: the first whose file name without extension starts
    ''' with ~, else the first not named DEVICES, else index 0. With MaxDatasets 3 holding
    ''' DEVICES.xml, A.xml and B.xml, A.xml goes; new entries are appended, so earlier entries come
    ''' first.
    ''' </summary>
    Private Sub CheckMaxDataSet()
        'Se DEVICES c'è sempre, altrimenti cancellare il più vecchio che non sia DEVICES

        If datasets.Count >= MaxDatasets Then
            For Each d As NameDataset In datasets

                If Path.GetFileNameWithoutExtension(d.GetName).ToUpper.StartsWith("~") Then

                    ' Leaving the loop right after Remove avoids the exception a For Each raises
                    ' when its List changes.
                    datasets.Remove(d)
                    Exit For
                End If

            Next
        End If

        If datasets.Count >= MaxDatasets Then
            For Each d As NameDataset In datasets

                If Path.GetFileNameWithoutExtension(d.GetName).ToUpper <> "DEVICES" Then

                    datasets.Remove(d)
                    Exit For
                End If

            Next
        End If

        If datasets.Count >= MaxDatasets Then
            datasets.RemoveAt(0)
        End If

    End Sub

End Class
