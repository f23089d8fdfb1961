' Keeps per-user profile settings and converts channel units with stored conversion formulas.
' CheckProfileDatabaseFileName makes sure a settings XML file exists: it keeps an existing file,
' otherwise builds one from the Settings table of a same-named .PDB file, otherwise copies an
' installed template. Carica_Settaggi, Salva_Settaggi and Cancella_Settaggi guard on the user
' name, then hand off to the profile read, write and delete routines. LoadConversionFormulas reads
' the user's formula GroupID and the formulas file and calls ApplyConversionFormula. That routine
' re-points every ScalingID column whose unit matches a formula to a scaling row that
' EnsureCalibrationScaling finds or adds, then rescales the row's limits.
Imports System.IO
Imports System.Data
Imports Microsoft.Win32
Imports DorroLio.EKB
Imports CalneZa.StringModule
Imports GallaNor.GraphicUtilityModule
Imports DorroLio.DataSetUtilityModule
Imports RemoteDeviceManagementInterface
Imports System.Data.SqlClient
Namespace Global.DorroLio

Partial Public Class EvmeLor
    Implements IDisposable

#Region "Enumerators & Structures"
    ''' <summary>
    ''' Each settings method passes this value on unchanged to the profile and XML routines it
    ''' calls.
    ''' </summary>
    Public Enum AlterDeviceEnum
        CanAlterDevice = 0
        DoNotAlterDevice = 1
        ' ECTServer.ECT loads its devices with this value.
        LoadDevice_AlwaysOpenThem = 2
    End Enum
    Public Structure FileListType
        Public Name As String
        Public ELFESTName As String
        Public CompleteName As String
        Public FileDate As Date
        Public VirtualFile As Boolean
    End Structure
#End Region

    ''' <summary>
    ''' Returns True only when the file already exists, was converted from a matching .PDB file,
    ''' or the template copy succeeds; errors are swallowed and give False.
    ''' </summary>
    Public Function CheckProfileDatabaseFileName(ByVal databaseFileName As System.String) As Boolean
        ' Stays False unless the file already exists, a .PDB conversion finishes, or the template
        ' copy succeeds.
        Dim rc As Boolean = False
        Dim extensionName As System.String = ""

        extensionName = Path.GetExtension(databaseFileName).ToUpper.Trim
        If File.Exists(databaseFileName) Then
            rc = True
        Else
            Try

                ' Controlla se il file .XDBX è stato correttamente salvato rispetto al .PDB
                If Not File.Exists(databaseFileName) Then
                    ' Looks for a .PDB file in the same folder with the same base name, e.g.
                    ' D\User.XDBX looks for D\User.PDB.
                    Dim SourceFileName As String = Path.GetDirectoryName(databaseFileName) & "\" & Path.GetFileNameWithoutExtension(databaseFileName) & ".PDB"

                    If File.Exists(SourceFileName) Then
                        Dim efiBase As New EFITBaseNET
                        ' Conversion happens only when the .PDB loads; otherwise rc stays False
                        ' and the template is tried next.
                        If efiBase.EFIDtbLoad(SourceFileName, "") Then

                            Dim sourceDbDataSet As New DataSet
                            Dim dbTextRows() As String = {}
                            EFIDbModule.CaricaDatabaseTestoInDataSet(efiBase, dbTextRows, sourceDbDataSet)
                            sourceDbDataSet.AcceptChanges()
                            Dim settingDataTable As New DataTable
                            ' Copy gives a table that belongs to no DataSet, so it can be added to
                            ' destDataSet; a DataTable can belong to only one DataSet at a time.
                            settingDataTable = sourceDbDataSet.Tables("Settings").Copy
                            CalneZa.DataSetUtilitiesModule.CopyTables(sourceDbDataSet.Tables("Settings"), settingDataTable, "")

                            Dim destDataSet As New DataSet
                            destDataSet.DataSetName = Path.GetFileNameWithoutExtension(databaseFileName)
                            destDataSet.Tables.Add(settingDataTable)
                            ' Writing the schema with the data keeps column types when the file is
                            ' read back.
                            destDataSet.WriteXml(databaseFileName, XmlWriteMode.WriteSchema)
                            rc = True
                        End If
                    End If

                    ' Controlla se il file .XDBX è stato correttamente salvato rispetto al template
                    If Not File.Exists(databaseFileName) Then
                        ' Reached only when neither the file nor a usable .PDB produced it; the
                        ' template comes from the installation folder.
                        Dim templatePath As String = CalneZa.EvneZa.GET_Directory_Installation_ECT("")
                        If File.Exists(templatePath & "\Templates\Template.XDBX") Then


                            Try
                                ' Overwrite is on, although the file is known not to exist at this
                                ' point; a failed copy leaves rc False.
                                File.Copy(templatePath & "\Templates\Template.XDBX", databaseFileName, True)
                                rc = True
                            Catch ex As Exception
                                Dim dummy As String = ex.Message
                            End Try
                        End If

                    End If
                End If

            Catch ex As Exception
                ' Any other failure is ignored, and the function returns whatever rc held when the
                ' exception was raised.
                Dim dummy As String = ex.Message
            End Try
        End If

        Return rc
    End Function
    ''' <summary>
    ''' A blank or all-space user name returns "" with Trovato False, without calling
    ''' ReadProfileSetting.
    ''' </summary>
    Public Function Carica_Settaggi(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef Trovato As Boolean = False) As String
        Dim Valore As String = ""

        Trovato = False

        If Trim(username) <> "" Then
            'Scelta del tipo di lettura da effettuare
            Valore = ReadProfileSetting(MyRemotableInterface, AlterParameter, username, Sezione, Elemento, Trovato)
        End If

        Return Valore
    End Function
    ''' <summary>
    ''' When True, Salva_Settaggi writes nothing; Cancella_Settaggi is not affected by this flag.
    ''' </summary>
    Public Property DisableSettingWriteProperty As Boolean
        Get
            Return _disableSettingWrite
        End Get
        Set(value As Boolean)
            _disableSettingWrite = value
        End Set
    End Property
    ''' <summary>
    ''' Trovato is reset first, so every early exit below reports False to the caller.
    ''' </summary>
    Public Sub Salva_Settaggi(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, ByVal DATO As String, Optional ByRef Trovato As Boolean = False, Optional ByVal AllowZeroValue As Boolean = False)
        Trovato = False

        ' An empty value is skipped unless AllowZeroValue is set, which lets a setting be stored
        ' as an empty string.
        If (DATO = "" And AllowZeroValue = False) Then Exit Sub
        If Trim(username) = "" Then Exit Sub
        If _disableSettingWrite Then Exit Sub

        Trovato = WriteProfileSetting(MyRemotableInterface, AlterParameter, username, Sezione, Elemento, DATO)
    End Sub
    ''' <summary>
    ''' Unlike the load and save methods, trovato is not reset here, so a blank user name leaves the
    ''' caller's value unchanged.
    ''' </summary>
    Public Sub Cancella_Settaggi(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef trovato As Boolean = False)
        If Trim(username) = "" Then Exit Sub

        trovato = DeleteProfileSetting(MyRemotableInterface, AlterParameter, username, Sezione, Elemento)

    End Sub

    ''' <summary>
    ''' Uses only row 0 of CommunicationLineSettings, so that table must hold at least one row. A
    ''' missing table or BitRate column gives 0; otherwise the base bit rate is returned for
    ''' ETHERNET, CAN, K-LINE, any other line value, or no Line column.
    ''' </summary>
    Public Function Applied_BitRate_Application_Calculation(ByRef DbDataSet As DataSet) As Integer
        Dim ReturnBitrate As Integer = 0
        Dim BaseBitrate As Integer = 0

        If DbDataSet.Tables.Contains("CommunicationLineSettings") AndAlso DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
            BaseBitrate = CType(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate"), Integer)
            ReturnBitrate = BaseBitrate
            If DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                Select Case CType(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("Line"), String)
                    Case "ETHERNET"
                        Return BaseBitrate
                    Case "CAN"
                        Return BaseBitrate
                    Case "K-LINE"
                        Return BaseBitrate
                End Select

            End If
        End If
        Return ReturnBitrate
    End Function
    ''' <summary>
    ''' Returns True only when the user name, a numeric GroupID setting and the formulas file are
    ''' all available and the file has been read and applied; otherwise DbDataSet is left as it was.
    ''' </summary>
    Private Function LoadConversionFormulas(ByRef DbDataSet As DataSet, ByVal MyRemotableinterface As IRemoteDeviceManagementInterface, ByVal AlterParameter As AlterDeviceEnum) As Boolean
        Dim AdjustConversionFormulaResult As Boolean = False


        If DbDataSet.Tables.Contains("Channels") AndAlso DbDataSet.Tables.Contains("CalibrationTypes") AndAlso DbDataSet.Tables.Contains("CalibrationScalings") Then
            Dim username As String = ""
            Dim GroupIDTrovato As Boolean = False
            Try
                ' The user name comes from the registry with a default of "DEFAULT"; a read
                ' failure leaves it empty, which ends the method below.
                username = CType(CalneZa.RegistryUtilityModule.GetJalriRiaSettingRegistryValue(False, "UserName", "DEFAULT"), String)
            Catch ex As Exception

            End Try

            If username = "" Then Return AdjustConversionFormulaResult

            Dim GroupID As String = Carica_Settaggi(MyRemotableinterface, AlterParameter, username, "ConversionFormula", "GroupID", GroupIDTrovato)

            Dim FileTrovato As Boolean = False
            Dim IsProtected As Boolean = False
            ' The GroupID must be found and be an integer, e.g. "12" becomes 12.
            If GroupIDTrovato AndAlso IsInt(GroupID) Then
                Dim MyGroupID As Integer = Convert.ToInt32(GroupID)

                If System.IO.File.Exists(CalneZa.EvneZa.Nome_File_Memorizzazione_ConversionFormulas) Then


                    Dim ConversionFormulasDbDataSet As New DataSet
                    ConversionFormulasDbDataSet.DataSetName = "ConversionFormulaDb"
                    ' The file-found and protection flags returned by the read are not used here.
                    If MyReadXML_general(MyRemotableinterface, AlterParameter, ConversionFormulasDbDataSet, CalneZa.EvneZa.Nome_File_Memorizzazione_ConversionFormulas, FileTrovato, IsProtected) Then
                        ApplyConversionFormula(DbDataSet, ConversionFormulasDbDataSet, MyGroupID)
                        ConversionFormulasDbDataSet.Dispose()
                        AdjustConversionFormulaResult = True
                    End If


                End If
            End If
        End If

        Return AdjustConversionFormulaResult

    End Function

    ''' <summary>
    ''' For each formula in the group, scans every table for columns ending in ScalingID. Each row
    ''' whose unit equals the formula's source unit gets a scaling with the formula's gain and
    ''' offset as third stage, the target unit, and limits mapped through value*Gain+Offset.
    ''' </summary>
    Private Sub ApplyConversionFormula(ByRef DbDataSet As DataSet, ByRef ConversionFormulasDbDataSet As DataSet, ByVal GroupID As Integer)

        Dim ScalingDataTable As DataTable = DbDataSet.Tables("CalibrationScalings")

        ' Adds G3 and O3 with identity defaults (gain 1, offset 0), so existing scalings keep
        ' their meaning and new scalings can store a third stage.
        If Not ScalingDataTable.Columns.Contains("G3") Then
            Dim ColG3 As New DataColumn("G3", Type.GetType("System.Double"))
            ColG3.DefaultValue = 1
            ScalingDataTable.Columns.Add(ColG3)
        End If
        If Not ScalingDataTable.Columns.Contains("O3") Then
            Dim ColO3 As New DataColumn("O3", Type.GetType("System.Double"))
            ColO3.DefaultValue = 0
            ScalingDataTable.Columns.Add(ColO3)
        End If


        ' GroupID is an integer, so it can be placed in the filter without quotes.
        Dim matchedConvRows() As DataRow = ConversionFormulasDbDataSet.Tables("Formula").Select("GroupID = " & Convert.ToString(GroupID))

        For ConversionFormulaIndex As Integer = 0 To matchedConvRows.Length - 1

            Dim matchedRow As DataRow = matchedConvRows(ConversionFormulaIndex)

            Dim SourceUnitName As String = Convert.ToString(matchedRow("SourceUnitName"))
            Dim TargetUnitName As String = Convert.ToString(matchedRow("TargetUnitName"))

            For Each Dt As DataTable In DbDataSet.Tables

                Dim CaseSensitive As Boolean = Dt.CaseSensitive
                ' Turning case sensitivity off makes the unit match in Select ignore case; the
                ' original setting is restored after each table.
                Dt.CaseSensitive = False

                Try
                    For Each Col As DataColumn In Dt.Columns
                        ' Each ScalingID column is handled separately, so one table can convert
                        ' several quantities.
                        If Col.ColumnName.EndsWith("ScalingID") Then
                            Dim MinColumnName As String = ""
                            Dim MaxColumnName As String = ""
                            Dim MinGraphColumnName As String = ""
                            Dim MaxGraphColumnName As String = ""

                            Dim CH As String
                            ' Tables named ...Channels use the unprefixed Unit, Min, Max, MinGraph
                            ' and MaxGraph columns. Elsewhere the prefix is taken from the column
                            ' name, e.g. XScalingID uses XUnit, XMin, XMax, XMinEdit and XMaxEdit.
                            If Dt.TableName.EndsWith("Channels") Then
                                CH = ""

                                MinColumnName = "Min"
                                MaxColumnName = "Max"
                                MinGraphColumnName = "MinGraph"
                                MaxGraphColumnName = "MaxGraph"
                            Else
                                CH = Col.ColumnName.Replace("ScalingID", "")

                                MinColumnName = CH & "Min"
                                MaxColumnName = CH & "Max"
                                MinGraphColumnName = CH & "MinEdit"
                                MaxGraphColumnName = CH & "MaxEdit"
                            End If

                            ' The source unit is quoted inside the filter text, so the unit name
                            ' becomes part of the Select expression.
                            Dim matchedRows() As DataRow = Dt.Select(CH & "Unit = '" & SourceUnitName & "'")

                            For LoopIndex As Integer = 0 To matchedRows.Length - 1
                                Dim Row As DataRow = matchedRows(LoopIndex)
                                Dim ScalingID As String = Convert.ToString(Row(Col))

                                ' Row 0 of this lookup supplies the current scaling. If no scaling
                                ' has this ID, the exception is caught below and ends this table's
                                ' remaining columns for the current formula.
                                Dim FatherMatchedRows() As DataRow = ScalingDataTable.Select("ID = '" & ScalingID & "'")

                                ' The new scaling copies the first two stages and limit settings
                                ' of the current one and puts the formula's gain and offset in the
                                ' third stage.
                                Dim NewScalingID As String = EnsureCalibrationScaling( _
                                                                 DbDataSet, _
                                                                 Convert.ToInt32(FatherMatchedRows(0)("Type")), _
                                                                 Convert.ToDouble(FatherMatchedRows(0)("G1")), _
                                                                 Convert.ToDouble(FatherMatchedRows(0)("O1")), _
                                                                 Convert.ToDouble(FatherMatchedRows(0)("G2")), _
                                                                 Convert.ToDouble(FatherMatchedRows(0)("O2")), _
                                                                 Convert.ToDouble(matchedRow("Gain")), _
                                                                 Convert.ToDouble(matchedRow("Offset")), _
                                                                 Convert.ToString(FatherMatchedRows(0)("LimitType")), _
                                                                 Convert.ToInt32(FatherMatchedRows(0)("LimitMode")), _
                                                                 Convert.ToInt32(FatherMatchedRows(0)("RangeCorrectionModeForEquiSpacedBP")), _
                                                                 Convert.ToInt32(FatherMatchedRows(0)("EquiSpacedBPCount")))

                                Row(Col) = NewScalingID
                                Row(CH & "Unit") = TargetUnitName

                                ' Each limit is mapped linearly, e.g. Min 10 with Gain 2 and
                                ' Offset 5 becomes 25.
                                Row(MinColumnName) = Convert.ToDouble(Row(MinColumnName)) * Convert.ToDouble(matchedRow("Gain")) + Convert.ToDouble(matchedRow("Offset"))
                                Row(MaxColumnName) = Convert.ToDouble(Row(MaxColumnName)) * Convert.ToDouble(matchedRow("Gain")) + Convert.ToDouble(matchedRow("Offset"))
                                Row(MinGraphColumnName) = Convert.ToDouble(Row(MinGraphColumnName)) * Convert.ToDouble(matchedRow("Gain")) + Convert.ToDouble(matchedRow("Offset"))
                                Row(MaxGraphColumnName) = Convert.ToDouble(Row(MaxGraphColumnName)) * Convert.ToDouble(matchedRow("Gain")) + Convert.ToDouble(matchedRow("Offset"))
                                ' Accepting the row marks the conversion as its original state, so
                                ' it does not show up as a pending change.
                                Row.AcceptChanges()

                            Next


                        End If
                    Next
                Catch ex As Exception

                End Try

                ' Ripristina
                Dt.CaseSensitive = CaseSensitive
            Next

        Next


    End Sub
    ''' <summary>
    ''' Builds an ID that describes the scaling and returns it in upper case, adding a
    ''' CalibrationScalings row only when no row has that ID in any letter case. Identical
    ''' parameters therefore share one row.
    ''' </summary>
    Private Function EnsureCalibrationScaling(ByRef DbDataSet As DataSet, ByVal Type As Integer, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double, ByVal G3 As Double, ByVal O3 As Double, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer) As String
        Dim NewScalingID As String = ""
        Dim ScalingExtendedID As String = ""

        ' Type 1 IDs encode all six gains and offsets. Other types encode only the limit settings,
        ' e.g. LimitType "A", LimitMode 2, correction mode 0 and count 5 give "S_A_2_0_5". Str
        ' puts a leading space before non-negative numbers, which Trim removes.
        If Type = 1 Then
            NewScalingID = "S_" & Trim(Str(Type)) & "_" & NUM_to_STRINGA_decimali_significativi(G1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(G2, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O2, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(G3, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O3, 10, ".") & ScalingExtendedID
        Else
            NewScalingID = "S_" & Trim(LimitType) & "_" & Trim(Str(LimitMode)) & "_" & Trim(Str(RangeCorrectionModeForEquiSpacedBP)) & "_" & Trim(Str(EquiSpacedBPCount)) & ScalingExtendedID
        End If


        Dim Trovato As Boolean = False

        ' Upper-casing both sides makes the lookup ignore case, which matches the upper-case IDs
        ' this method returns.
        For Each CalibrationScalingsRow As DataRow In DbDataSet.Tables("CalibrationScalings").Rows
            If UCase(CType(CalibrationScalingsRow("ID"), String)) = UCase(NewScalingID) Then
                Trovato = True
                Exit For
            End If
        Next

        ' The row is stored with the ID as built, while the caller receives the upper-case form;
        ' later lookups still match because they ignore case.
        If Not Trovato Then
            'The New Row is Added in the DataTable
            Dim MatchedNewRow As DataRow = DbDataSet.Tables("CalibrationScalings").NewRow

            'Assignment of Values to the New Row
            MatchedNewRow("ID") = NewScalingID

            MatchedNewRow("Type") = Type

            MatchedNewRow("G1") = G1
            MatchedNewRow("O1") = O1
            MatchedNewRow("G2") = G2
            MatchedNewRow("O2") = O2
            MatchedNewRow("G3") = G3
            MatchedNewRow("O3") = O3
            MatchedNewRow("LimitType") = LimitType

            MatchedNewRow("LimitMode") = LimitMode

            MatchedNewRow("RangeCorrectionModeForEquiSpacedBP") = RangeCorrectionModeForEquiSpacedBP
            MatchedNewRow("EquiSpacedBPCount") = EquiSpacedBPCount

            'Add the New Row of Values to the Specified DataTable in the Current Dataset
            DbDataSet.Tables("CalibrationScalings").Rows.Add(MatchedNewRow)
            'Accept Changes
            DbDataSet.Tables("CalibrationScalings").AcceptChanges()
        End If

        ' Callers write this value into their ScalingID columns, so rows always refer to the
        ' upper-case form.
        Return NewScalingID.ToUpper
    End Function
End Class
End Namespace
