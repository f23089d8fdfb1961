' Finds the XML files under the workspace directory whose "Main" table has a first-row "Profile"
' value equal to a requested name, ignoring case. FindProfileFiles shows the wait cursor, gives
' the caller a new collection and passes the workspace root to ScanDirectory. ScanDirectory checks
' the files in each folder before it recurses into that folder's subfolders, adding the full path
' of each match. An XML file that throws while being read or checked is renamed to a ".BAK" name,
' so its extension is no longer ".XML" and later scans skip it.
Namespace ProfileScan
Public Module ProfileFinder

    Private foundFiles As Collection

    Public Sub FindProfileFiles(e As String, ByRef m As Collection)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim mPathWorkspace As String = CalneZa.EvneZa.GetWorkspaceDirectory("")

        ' The caller's collection is replaced rather than cleared, so results from any earlier
        ' call are dropped.
        m = New Collection

        ScanDirectory(e, mPathWorkspace, m)

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    Private Sub ScanDirectory(e As String, m As String, ByRef o As Collection)
        Dim listFile() As String
        listFile = IO.Directory.GetFiles(m)

        For X As Integer = 0 To UBound(listFile)
            Dim FInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(listFile(X))
            Dim mFileExtension As String = FInfo.Extension
            ' The name without its extension comes from the length difference, e.g. "a.xml" (5)
            ' minus ".xml" (4) gives "a".
            Dim mFileName As String = Microsoft.VisualBasic.Left(FInfo.Name, CalneZa.StringModule.SafeLen(FInfo.Name) - CalneZa.StringModule.SafeLen(mFileExtension))

            If UCase(mFileExtension) = ".XML" Then
                Try
                    Dim mDataSet As DataSet = New DataSet
                    Dim myhasShift, myHasShiftSet As Boolean
                    If EctMain.MainMenuStartup.SharedData.MyReadXML_general(EctMain.MainMenuStartup.RemoteDeviceManager, EctMain.MainMenuStartup.DeviceAlterMode, mDataSet, listFile(X), myhasShift, myHasShiftSet) Then
                        ' Only row 0 of "Main" is read, so a file with no such table or row throws
                        ' and is renamed by the Catch.
                        If UCase(CStr(mDataSet.Tables("Main").Rows(0).Item("Profile"))) = UCase(e) Then
                            o.Add(listFile(X))
                        End If
                    End If
                    mDataSet.Dispose()
                Catch ex As Exception
                    CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    Dim mFileBackUpName As String = FInfo.FullName & ".BAK"
                    Dim ctr As Integer = 0
                    ' The suffix counts up until a free name is found, e.g. with "p.xml.BAK"
                    ' taken, the next name tried is "p.xml.BAK1".
                    While IO.File.Exists(mFileBackUpName)
                        ctr += 1
                        mFileBackUpName = FInfo.FullName & ".BAK" & ctr.ToString.Trim
                    End While
                    IO.File.Move(FInfo.FullName, mFileBackUpName)
                End Try
            End If
        Next

        ' Subfolders are visited after this folder's files, so a parent's matches come before its
        ' children's.
        Dim listDir() As String = IO.Directory.GetDirectories(m)
        For Each Canc As String In listDir
            ScanDirectory(e, Canc, o)
        Next


    End Sub



End Module
End Namespace
