' Converts an Int16 "Signed" column of a session table to Boolean, and exports calibration object
' descriptors to a CSV file after checking them. It also reads an array-grouping flag from a
' dataset. ExportWithShiftedBytes clones the calibration objects, moves each start byte back by
' one, and passes them to ExportDescriptors. ExportDescriptors fills its own object list from the
' session dataset, checks it, copies descriptions from the supplied objects that match by
' position, and writes the file. Each failed check shows a message and stops the write; the
' progress dialog stays disabled while this runs.
Imports System.Drawing.Printing
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Text
Imports TabOrder
Imports VB = Microsoft.VisualBasic
Imports CalneZa
Imports DevComponents.DotNetBar.SuperGrid
Imports Guifreaks.NavigationBar

Namespace CalibrationData
Partial Module CalibrationHelpers
    ''' <summary>
    ''' Stages values in a temporary "SignedB" column because a DataColumn's type cannot be changed
    ''' once the table holds data. An Int16 of 1 becomes True and any other number becomes False, so
    ''' 0 and 2 both give False. A DBNull cell makes the CType cast throw.
    ''' </summary>
    Public Sub ConvertSignedColumns(ByVal tableName As String)
        Dim src As DataTable = ProjectSession.AppDataContainer.ISDLBDARvQ.Tables(tableName)

        ' Does nothing unless the column exists and is still Int16, so calls after the first
        ' conversion change nothing.
        If src.Columns.Contains("Signed") = True Then
            If src.Columns.Item("Signed").DataType.Equals(Type.GetType("System.Int16")) = True Then

                src.Columns.Add("SignedB", Type.GetType("System.Boolean"))
                Dim r As DataRow
                For Each r In src.Rows
                    r("SignedB") = (CType(r("Signed"), Int16) = 1)
                Next

                ' Removing and re-adding the column moves "Signed" to the end of the column order.
                src.Columns.Remove("Signed")

                src.Columns.Add("Signed", Type.GetType("System.Boolean"))
                Dim r2 As DataRow
                For Each r2 In src.Rows
                    r2("Signed") = CBool(r2("SignedB"))
                Next

                src.Columns.Remove("SignedB")

                ' Accepts changes on the whole dataset, not just this table, so the rebuilt
                ' columns are not reported as pending edits.
                ProjectSession.AppDataContainer.ISDLBDARvQ.AcceptChanges()

                ChangeTracker.CalibrationSession.F5X0hqS8bd(True)
                ChangeTracker.CalibrationSession.yClWGi7pyA()
            End If
        End If

        src = Nothing
    End Sub


    Public Sub ExportWithShiftedBytes(ByVal fileName As String)
        Dim oggetti() As OggettoDescrittoreClass
        Dim i As Integer

        ' Element 0 stays Nothing because the loop starts at 1, and ExportDescriptors also scans
        ' objects from index 1.
        ReDim oggetti(CalibrationObjects.Length - 1)

        For i = 1 To CalibrationObjects.Length - 1
            oggetti(i) = CalibrationObjects(i).Clone()
            ' The shifted start byte is what the matching in ExportDescriptors compares. For
            ' example, a clone whose QByte was 10 matches a list entry whose QByte is 9.
            oggetti(i).byte_inizio.QByte -= 1
        Next
        ExportDescriptors(fileName, oggetti)
    End Sub

    Public Sub ExportDescriptors(ByVal selectedFilePath As String, ByVal objects() As OggettoDescrittoreClass)
        Dim Estensione As String = FileModule.GetExtension(selectedFilePath)
        Dim ByteOrder As String = ApplicationHost.CalibrationSession.XX9RLwh8er

        ' Re-enabled only at the end of the method, so an exception in between leaves the dialog
        ' disabled.
        ApplicationHost.CalibrationSession.ProgressDialog.Enabled = False

        Dim varpointer(-1) As OggettoDescrittoreClass
        Dim stRowList(-1) As OggettoDescrittoreClass

        ' Fills varpointer and stRowList from the session dataset. varpointer is read from index 1
        ' onward, and any entry in stRowList blocks the export.
        ECTCalibrationMethods.RicavaOggettiSenzaBuchi(ProjectSession.AppDataContainer.ISDLBDARvQ, varpointer, stRowList, ByteOrder, ApplicationHost.CalibrationSession.ProgressDialog.GeneralProgressBar, False, False, "", False)

        Dim CSVDownloadPossibile As Boolean = True
        Dim contaCalibNoTipoTroppi As Boolean = False
        Dim contaCalib As Integer = 0
        Dim TestoCalibNoTipo As String = ""
        Dim ParamterNameNotAllowed As Boolean = True
        Dim TestoParamterNameNotAllowed As String = ""
        Dim contaParamterNameNotAllowed As Integer = 0
        Dim ParamterNameNotAllowedTroppi As Boolean = False
        Dim TestoVerificaFactoryNameEsistente As String = ""
        Dim DownloadPossibile As Boolean = True

        ' Lists at most 40 factory names and adds "..." at the 41st. With 45 entries, 40 names are
        ' shown plus "...".
        For i As Integer = 0 To stRowList.Length - 1
            If i < 40 Then
                TestoVerificaFactoryNameEsistente = TestoVerificaFactoryNameEsistente & stRowList(i).FactoryName & vbNewLine
            ElseIf i = 40 Then
                TestoVerificaFactoryNameEsistente = TestoVerificaFactoryNameEsistente & "..." & vbNewLine
            End If
            DownloadPossibile = False
        Next
        If DownloadPossibile = False Then
            Dim m(0) As String
            m(0) = vbNewLine & TestoVerificaFactoryNameEsistente
            Dim sc As MsgBoxResult
            sc = IdGenerator.tL68pbkutR(MessageCaptions.ExportMessages.mfGLOlB3o5, MessageCaptions.ExportMessages.p1lLpD5nbr, Constants.ExportOptions.lB34hilJn2, MsgBoxStyle.OkOnly, 34, m)
        End If
        If DownloadPossibile = True Then
            For i As Integer = 1 To UBound(varpointer)

                ' Flags objects with a blank description at index 1, or with a tipo other than 50,
                ' 51 or 52 and an empty first group. Names are added only while the count is below
                ' 40, so at most 39 are listed.
                If Trim(varpointer(i).DescrizioneOggetto(1)) = "" Or (varpointer(i).tipo <> 50 And varpointer(i).tipo <> 52 And varpointer(i).tipo <> 51 And varpointer(i).groupList(0) = "") Then
                    CSVDownloadPossibile = False
                    contaCalib = contaCalib + 1
                    If contaCalib < 40 Then
                        TestoCalibNoTipo = TestoCalibNoTipo & varpointer(i).FactoryName & vbNewLine
                    Else
                        contaCalibNoTipoTroppi = True
                    End If
                End If

                ' Checks only riga entries 1 through 4 for spaces in the variable name.
                For ciclo As Integer = 1 To 4
                    If varpointer(i).riga(ciclo).VarName.Contains(" ") Then
                        ParamterNameNotAllowed = False
                        contaParamterNameNotAllowed = contaParamterNameNotAllowed + 1
                        If contaParamterNameNotAllowed < 40 Then
                            TestoParamterNameNotAllowed = TestoParamterNameNotAllowed & varpointer(i).riga(ciclo).VarName & vbNewLine
                        Else
                            ParamterNameNotAllowedTroppi = True
                        End If
                    End If
                Next

            Next
            If CSVDownloadPossibile = False Then
                If contaCalibNoTipoTroppi = True Then
                    TestoCalibNoTipo = TestoCalibNoTipo + "..." & vbNewLine
                End If
                Dim m(0) As String
                m(0) = vbNewLine & TestoCalibNoTipo
                Dim st As MsgBoxResult
                st = IdGenerator.tL68pbkutR(MessageCaptions.ExportMessages.mfGLOlB3o5, MessageCaptions.ExportMessages.p1lLpD5nbr, Constants.ExportOptions.lB34hilJn2, MsgBoxStyle.OkOnly, 33, m)
                DownloadPossibile = False
            End If

            ' Runs even when the description check above has already failed, so both messages can
            ' appear in turn.
            If ParamterNameNotAllowed = False Then
                If ParamterNameNotAllowedTroppi = True Then
                    TestoParamterNameNotAllowed = TestoParamterNameNotAllowed + "..." & vbNewLine
                End If
                Dim m(0) As String
                m(0) = vbNewLine & TestoParamterNameNotAllowed
                Dim sc As MsgBoxResult
                sc = IdGenerator.tL68pbkutR(MessageCaptions.ExportMessages.mfGLOlB3o5, MessageCaptions.ExportMessages.p1lLpD5nbr, Constants.ExportOptions.lB34hilJn2, MsgBoxStyle.YesNo, 27, m)
                ' Yes replaces every space with an underscore in varpointer only, and export goes
                ' on. Any other answer cancels the write.
                If sc = MsgBoxResult.Yes Then
                    For i As Integer = 1 To UBound(varpointer)
                        For ciclo As Integer = 1 To 4
                            If varpointer(i).riga(ciclo).VarName.Contains(" ") Then
                                varpointer(i).riga(ciclo).VarName = varpointer(i).riga(ciclo).VarName.Replace(" ", "_")
                            End If
                        Next
                    Next
                Else
                    DownloadPossibile = False
                End If
            End If
        End If
        If DownloadPossibile = True Then
            Dim linestosave As New List(Of String)
            Dim descrstring(0) As String
            Dim TestoScrittura As String
            For i As Integer = 1 To UBound(varpointer)
                Dim index As Integer = 0
                ' Linear search in which the first match on start and length (byte and bit) wins.
                ' An index of 0 means no match, since objects(0) is never examined.
                For contatore As Integer = 1 To UBound(objects)
                    If objects(contatore).byte_inizio.QByte = varpointer(i).byte_inizio.QByte And objects(contatore).byte_inizio.QBit = varpointer(i).byte_inizio.QBit And objects(contatore).lunghezza_in_bytes.QByte = varpointer(i).lunghezza_in_bytes.QByte And objects(contatore).lunghezza_in_bytes.QBit = varpointer(i).lunghezza_in_bytes.QBit Then
                        index = contatore
                        Exit For
                    End If
                Next
                If index > 0 Then
                    ' Copies every language slot of varpointer's description array. This needs the
                    ' matched object's array to be at least as long.
                    For lingua As Integer = 0 To UBound(varpointer(i).DescrizioneOggetto)
                        varpointer(i).DescrizioneOggetto(lingua) = objects(index).DescrizioneOggetto(lingua)
                    Next


                End If

                ' Only a CSV extension adds lines. For any other extension the file is still
                ' written, from an empty list.
                Select Case Estensione.ToUpper
                    Case "CSV"
                        BuildDescriptionLine(ByteOrder, linestosave, varpointer(i), descrstring)
                End Select

            Next

            TestoScrittura = StringModule.DaListaAStringaJoinWithNothing(linestosave)

            ' Overwrites any existing file and encodes the text with code page 1252.
            My.Computer.FileSystem.WriteAllText(selectedFilePath, TestoScrittura, False, System.Text.Encoding.GetEncoding(1252))
        End If


        ApplicationHost.CalibrationSession.ProgressDialog.Enabled = True
    End Sub


    ''' <summary>
    ''' Returns False when the table, the column or any row is missing, and reads only the first
    ''' row. A DBNull value there makes CBool throw.
    ''' </summary>
    Public Function HasArrayGroupingFlag(ByVal ds As DataSet) As Boolean
        HasArrayGroupingFlag = False
        If ds.Tables.Contains("ELFData") = True Then
            If ds.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") = True Then
                If ds.Tables("ELFData").Rows.Count > 0 Then
                    HasArrayGroupingFlag = CBool(ds.Tables("ELFData").Rows(0).Item("ArrayGroupingFlag"))
                End If
            End If
        End If
    End Function


    Private Structure ColumnRange
        Public Name As String
        Public StartIndex As Integer
        Public EndIndex As Integer
    End Structure

    Public Structure CellPosition
        Public Row As Integer
        Public Column As Integer
    End Structure

    ''' <summary>
    ''' Holds a key, a value and a description together as one item.
    ''' </summary>
    Public Structure ColumnUpdate
        Public Key As String
        Public Value As Object
        Public Description As String
    End Structure

End Module
End Namespace
