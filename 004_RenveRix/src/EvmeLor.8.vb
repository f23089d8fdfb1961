' Migrates and reads the communication-line settings, device file names, ELF source parameters and
' per-profile settings held in ADO.NET DataSets loaded from XML files. Carica_BitRate brings the
' CommunicationLineSettings table into the expected shape. It copies the table from
' CANLineSettings, re-creates Int16 bit-rate columns, and adds missing columns or a first row. It
' returns the line names and bit rates through its ByRef arguments and sets modified whenever the
' dataset changed. The line getters, the kernel bit-rate calculation and the P_CANK_Id property
' all read row 0 of their tables, so they rely on that row existing. The profile helpers share one
' path scheme and one read sequence: open the .PDBX file, fall back to
' CheckProfileDatabaseFileName when it is missing, select from Settings by Section and Variable,
' then write the whole dataset back after each change.
Imports CalneZa
Imports RemotableInterfaceLib
Imports System.Xml
Imports System.IO

Partial Public Class EvmeLor
    Implements IDisposable

#Region " Const "

#End Region

#Region " "

    ''' <summary>
    ''' Normalises the CommunicationLineSettings table and returns its values through the ByRef
    ''' arguments. The outputs start at CAN and 1000 and are replaced only by what the table (or,
    ''' for an empty table, PrgProgrammerHeader) holds. Every later step reads
    ''' CommunicationLineSettings without checking that it exists, so on entry the dataset must
    ''' contain it or CANLineSettings. Lines lists the accepted application line names.
    ''' </summary>
    Public Sub Carica_BitRate(ByRef devdataset As DataSet, ByRef BitRate_Application As Integer, ByRef BitRate_Kernel As Integer, Lines As List(Of String), ByRef LineString_Application As String, ByRef LineString_Kernel As String, ByRef Applied_BitRate_Application As Integer, ByRef Applied_BitRate_Kernel As Integer, ByRef modified As Boolean)

        ' modified is reset first so that it reports only changes made by this call; each branch
        ' that adds or replaces a table, column or row sets it to True.
        modified = False
        LineString_Application = "CAN"
        LineString_Kernel = "CAN"
        BitRate_Application = 1000
        BitRate_Kernel = 1000
        Applied_BitRate_Application = 1000
        Applied_BitRate_Kernel = 1000

        ' When only CANLineSettings exists, a copy is stored under the name
        ' CommunicationLineSettings and the original table stays in the dataset, so the code below
        ' finds the table it reads.
        If Not devdataset.Tables.Contains("CommunicationLineSettings") And _
        devdataset.Tables.Contains("CANLineSettings") Then
            Dim dtDestCommunicationLineSettings As System.Data.DataTable

            dtDestCommunicationLineSettings = New System.Data.DataTable
            dtDestCommunicationLineSettings = devdataset.Tables("CANLineSettings").Copy
            dtDestCommunicationLineSettings.TableName = "CommunicationLineSettings"
            CalneZa.DataSetUtilitiesModule.CopyTables(devdataset.Tables("CANLineSettings"), dtDestCommunicationLineSettings, "")
            ' The rename must come before Add, because a table still named CANLineSettings would
            ' collide with the original already in the dataset.
            devdataset.Tables.Add(dtDestCommunicationLineSettings)
            modified = True
        End If

        ' 15/02/2012: questa funzione migra il database dell'ECT
        ' in una semplice modifica della tabella CommunicationLineSettings:
        ' la colonna BitRate, inizialmente definita come intero a 16 bit,

        If devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate") AndAlso _
            devdataset.Tables("CommunicationLineSettings").Columns("BitRate").DataType Is GetType(Int16) Then
            ' A column's data type cannot be changed once the table holds data, so the value in
            ' row 0 is saved, the column is dropped and re-added through AggiungiCampo, and the
            ' value is put back. Only row 0 carries its value across; a stored 500 is read as 500
            ' and written back as 500.
            Dim TEMP_BITRATE As Integer = 0
            ' CInt widens the Int16 value. With no rows TEMP_BITRATE stays 0 and nothing is
            ' restored.
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then TEMP_BITRATE = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate"))

            ' se il valore di BitRate è stato definito a 16 bit, CI SONO PROBLEMI!
            ' niente paura, rimediamo...
            ' cancelliamo la colonna
            devdataset.Tables("CommunicationLineSettings").Columns.Remove("BitRate")
            ' la creiamo di nuovo a 32 bit
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate", 4))
            ' The restore must follow the Add, since until then row 0 has no BitRate column; the
            ' re-added column is appended at the end of the column order.
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate") = TEMP_BITRATE
            modified = True
        End If

        ' Same migration for BitRate_Kernel, done independently, so a table where only one of the
        ' two columns is Int16 gets only that column replaced.
        If devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") AndAlso _
            devdataset.Tables("CommunicationLineSettings").Columns("BitRate_Kernel").DataType Is GetType(Int16) Then
            Dim TEMP_BITRATE As Integer = 0
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then TEMP_BITRATE = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"))
            ' se il valore di BitRate è stato definito a 16 bit, CI SONO PROBLEMI!
            ' niente paura, rimediamo...

            ' cancelliamo la colonna
            devdataset.Tables("CommunicationLineSettings").Columns.Remove("BitRate_Kernel")
            ' la creiamo di nuovo a 32 bit
            devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4))
            If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel") = TEMP_BITRATE
            modified = True
        End If


        ' An empty table gets a single row built from defaults. A non-empty table is read from row
        ' 0, and only its missing or Int16 columns are repaired.
        If devdataset.Tables("CommunicationLineSettings").Rows.Count = 0 Then

            ' With no settings row, PrgProgrammerHeader's BitRate seeds all four rates when that
            ' column exists. This reads row 0 of that table, so it needs a row whenever it has the
            ' column.
            If devdataset.Tables.Contains("PrgProgrammerHeader") AndAlso _
                        devdataset.Tables("PrgProgrammerHeader").Columns.Contains("BitRate") Then
                BitRate_Application = CInt(devdataset.Tables("PrgProgrammerHeader").Rows(0)("BitRate"))
                BitRate_Kernel = BitRate_Application
                Applied_BitRate_Application = BitRate_Application
                Applied_BitRate_Kernel = BitRate_Kernel
            End If

            Dim CANLineSettingsRow As System.Data.DataRow

            CANLineSettingsRow = devdataset.Tables("CommunicationLineSettings").NewRow

            ' Each column the new row fills is added first if it is absent, since setting an item
            ' on a missing column would fail.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate", 4))
            End If
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4))
            End If
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Line", 10))
            End If
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Line_Kernel", 10))
            End If
            ' Applied_BitRate is either added or, when it is still Int16, replaced. The table has
            ' no rows here, so the Rows.Count checks leave the temporary value at 0 and the column
            ' is swapped with nothing to restore.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate", 4))
            ElseIf devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate").DataType Is GetType(Int16) Then
                Dim TMP_TEMP_BITRATE As Integer = 0
                If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then TMP_TEMP_BITRATE = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate"))
                ' se il valore di BitRate è stato definito a 16 bit, CI SONO PROBLEMI!
                ' niente paura, rimediamo...
                ' cancelliamo la colonna
                devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate")
                ' la creiamo di nuovo a 32 bit
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate", 4))
                If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = TMP_TEMP_BITRATE
            End If
            ' Same handling for Applied_BitRate_Kernel, with the same empty-table outcome.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4))
            ElseIf devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate_Kernel").DataType Is GetType(Int16) Then
                Dim TMP_TEMP_BITRATE As Integer = 0
                If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then TMP_TEMP_BITRATE = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel"))
                ' se il valore di BitRate è stato definito a 16 bit, CI SONO PROBLEMI!
                ' niente paura, rimediamo...
                ' cancelliamo la colonna
                devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate_Kernel")
                ' la creiamo di nuovo a 32 bit
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4))
                If devdataset.Tables("CommunicationLineSettings").Rows.Count > 0 Then devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = TMP_TEMP_BITRATE
            End If
            '------------------------------------------------------------------------
            CANLineSettingsRow("BitRate") = CStr(BitRate_Application)
            ' The values are stored as strings, and the Applied columns start equal to the plain
            ' bit rates. With the defaults, the new row holds CAN for both lines and 1000 in all
            ' four rate columns.
            CANLineSettingsRow("BitRate_Kernel") = CStr(BitRate_Kernel)
            CANLineSettingsRow("Line") = LineString_Application
            CANLineSettingsRow("Line_Kernel") = LineString_Kernel
            CANLineSettingsRow("Applied_BitRate") = CStr(BitRate_Application)
            CANLineSettingsRow("Applied_BitRate_Kernel") = CStr(BitRate_Kernel)
            '------------------------------------------------------------------------
            devdataset.Tables("CommunicationLineSettings").Rows.Add(CANLineSettingsRow)
            ' A row was created, so this branch always reports the dataset as modified.
            modified = True
        Else
            ' From here on the table has at least one row, so row 0 can be written right after a
            ' missing column is added. A missing Line column receives the default CAN.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Line", 10))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Line") = LineString_Application
                modified = True
            Else
                ' A stored application line is accepted only when Lines contains it, which is an
                ' exact, case-sensitive match. With Lines = {CAN, ETHERNET}, a stored "can" leaves
                ' the output at CAN while the table keeps "can".
                Dim TMP_LineString As String = CStr(devdataset.Tables("CommunicationLineSettings").Rows(0)("Line"))
                If Lines.Contains(TMP_LineString) Then
                    LineString_Application = TMP_LineString
                End If
            End If
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Line_Kernel", 10))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel") = LineString_Kernel
                modified = True
            Else
                ' The kernel line is taken from the table as it is, with no check against Lines.
                LineString_Kernel = CStr(devdataset.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))
            End If

            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate", 4))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate") = CStr(BitRate_Application)
                modified = True
            Else
                ' Existing bit rates are read from row 0 and override the 1000 defaults; a missing
                ' column instead receives the current default and marks the dataset modified.
                BitRate_Application = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate"))
            End If
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("BitRate_Kernel", 4))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel") = CStr(BitRate_Kernel)
                modified = True
            Else
                BitRate_Kernel = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"))
            End If
            ' The Applied outputs are first set equal to the bit rates and are replaced only when
            ' an Applied column already exists in the table.
            Applied_BitRate_Application = BitRate_Application
            Applied_BitRate_Kernel = BitRate_Kernel
            ' When Applied_BitRate is missing, the value written to the table comes from
            ' Applied_BitRate_Application_Calculation. The ByRef Applied_BitRate_Application keeps
            ' the bit rate copied just above.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate", 4))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = CStr(Applied_BitRate_Application_Calculation(devdataset))
                modified = True
            Else
                ' The value is read before the Int16 check, so it survives the column being
                ' dropped and recreated and is written back as the Integer just read.
                Applied_BitRate_Application = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate"))
                If devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate").DataType Is GetType(Int16) Then
                    devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate")
                    devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate", 4))
                    devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate") = Applied_BitRate_Application
                    modified = True
                End If
            End If
            ' For a missing kernel column, the stored value is computed from BitRate_Kernel and
            ' Line_Kernel, which both exist by now because the blocks above add them. For example,
            ' BitRate_Kernel 250 with Line_Kernel K-LINE stores 250.
            If Not devdataset.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4))
                devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = CStr(Applied_BitRate_Kernel_Calculation(devdataset))
                modified = True
            Else
                Applied_BitRate_Kernel = CInt(devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel"))
                If devdataset.Tables("CommunicationLineSettings").Columns("Applied_BitRate_Kernel").DataType Is GetType(Int16) Then
                    devdataset.Tables("CommunicationLineSettings").Columns.Remove("Applied_BitRate_Kernel")
                    devdataset.Tables("CommunicationLineSettings").Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Applied_BitRate_Kernel", 4))
                    devdataset.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel") = Applied_BitRate_Kernel
                    modified = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Derives the kernel's applied bit rate from row 0 of CommunicationLineSettings. It returns 0
    ''' when the table or the BitRate_Kernel column is absent. Otherwise it returns BitRate_Kernel
    ''' for ETHERNET, CAN and K-LINE alike, and also for any other or missing Line_Kernel value: 500
    ''' with line CAN gives 500. Row 0 must exist once the column does.
    ''' </summary>
    Public Function Applied_BitRate_Kernel_Calculation(ByRef DbDataSet As DataSet) As Int32

        Dim AppliedBitRate As Integer = 0
        If DbDataSet.Tables.Contains("CommunicationLineSettings") AndAlso _
            DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
            Dim BitRate As Integer = CInt(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"))
            AppliedBitRate = BitRate
            If DbDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                Dim linea As String = CStr(DbDataSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))
                Select Case linea
                    Case "ETHERNET"
                        Return BitRate
                    Case "CAN"
                        Return BitRate
                    Case "K-LINE"
                        Return BitRate
                End Select
            End If
        End If
        Return AppliedBitRate
    End Function

    ''' <summary>
    ''' Returns row 0's application line, or CAN when the Line column is missing. The
    ''' CommunicationLineSettings table and its row 0 must exist.
    ''' </summary>
    Public Function GetLine_App(ByVal MyDataSet As DataSet) As String

        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
            Return CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line"))
        Else
            Return "CAN"
        End If

    End Function
    ''' <summary>
    ''' Kernel counterpart of GetLine_App, reading Line_Kernel with the same CAN fallback and the
    ''' same need for row 0.
    ''' </summary>
    Public Function GetLine_Kernel(ByVal MyDataSet As DataSet) As String

        If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
            Return CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel"))
        Else
            Return "CAN"
        End If

    End Function

    ''' <summary>
    ''' Returns stringaInDb unchanged, whatever Linea holds.
    ''' </summary>
    Public Function F_CANK_Id(ByVal Linea As String, ByVal stringaInDb As String) As String
        Return stringaInDb
    End Function

    ''' <summary>
    ''' Reads or writes one identifier column in row 0 of the CAN_Id table. Campo selects the
    ''' column, whose name matches the enum member, so CANK_ID.Kernel_CAN_Id maps to column
    ''' Kernel_CAN_Id. Both accessors repeat the same mapping, so a new enum member has to be added
    ''' to both Select blocks.
    ''' </summary>
    Public Property P_CANK_Id(ByVal MyDataSet As DataSet, ByVal Campo As CANK_ID) As String
        Get
            Dim stringaInDb As String = ""
            Dim Line As String

            Select Case Campo
                Case CANK_ID.ToEcu_App_CAN_Id
                    stringaInDb = "ToEcu_App_CAN_Id"
                    Line = GetLine_App(MyDataSet)
                Case CANK_ID.ToEcu_Kernel_CAN_Id
                    stringaInDb = "ToEcu_Kernel_CAN_Id"
                    Line = GetLine_Kernel(MyDataSet)
                Case CANK_ID.App_CAN_Id
                    stringaInDb = "App_CAN_Id"
                    Line = GetLine_App(MyDataSet)
                Case CANK_ID.Kernel_CAN_Id
                    stringaInDb = "Kernel_CAN_Id"
                    Line = GetLine_Kernel(MyDataSet)
            End Select

            Return CStr(MyDataSet.Tables("CAN_Id").Rows(0).Item(stringaInDb))
        End Get
        Set(ByVal value As String)
            Dim stringaInDb As String = ""
            Dim Line As String

            Select Case Campo
                Case CANK_ID.ToEcu_App_CAN_Id
                    stringaInDb = "ToEcu_App_CAN_Id"
                    Line = GetLine_App(MyDataSet)
                Case CANK_ID.ToEcu_Kernel_CAN_Id
                    stringaInDb = "ToEcu_Kernel_CAN_Id"
                    Line = GetLine_Kernel(MyDataSet)
                Case CANK_ID.App_CAN_Id
                    stringaInDb = "App_CAN_Id"
                    Line = GetLine_App(MyDataSet)
                Case CANK_ID.Kernel_CAN_Id
                    stringaInDb = "Kernel_CAN_Id"
                    Line = GetLine_Kernel(MyDataSet)
            End Select

            ' The new value replaces the item in row 0 of CAN_Id; nothing here saves the dataset.
            MyDataSet.Tables("CAN_Id").Rows(0).Item(stringaInDb) = value

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True only when the device's complete and base paths differ and the complete file
    ''' exists. In that case the base file is deleted and SetDeviceAsMain is called for the same
    ''' index. Identical paths or a missing complete file return False without touching the disk.
    ''' </summary>
    Public Function ResetMainDevice(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal indicedevice As Integer) As Boolean
        If GetDevice_PathAndCompleteName(indicedevice) <> GetDevice_PathAndBaseName(indicedevice) Then

            If System.IO.File.Exists(GetDevice_PathAndCompleteName(indicedevice)) Then
                DeleteDeviceBaseFile(indicedevice)
                SetDeviceAsMain(MyRemotableInterface, indicedevice)
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Deletes the base-name file through File_SafeDelete, and only when that file exists.
    ''' </summary>
    Private Sub DeleteDeviceBaseFile(ByVal indicedevice As Integer)
        If System.IO.File.Exists(GetDevice_PathAndBaseName(indicedevice)) Then
            File_SafeDelete(GetDevice_PathAndBaseName(indicedevice))
        End If

    End Sub

    ' estrae dai vari attributi relativi al database da aprire il nome completo e quello base
    ' (il base senza l'estensione)
    Public Sub GetBaseAndCompletoFromUnknown(ByVal DbUnknown As String, ByRef DbBase As String, ByRef DbComplete As String, ByRef DbDescrizione As String)
        Dim i As Integer

        ' GetDevice_MainIndex gives a non-negative index for a known name; all three outputs then
        ' come from that device entry.
        i = GetDevice_MainIndex(DbUnknown)

        If i >= 0 Then
            DbComplete = GetDevice_PathAndCompleteName(i)
            DbBase = GetDevice_PathAndBaseName(i)
            DbDescrizione = GetDevice_Description(i)
        Else
            ' Otherwise both paths are derived from the name itself. ...\ABC.V2.XML gives pure
            ' name ABC and extended name ABC.V2, so DbBase ends in \ABC.XML and DbComplete in
            ' \ABC.V2.XML, both under GetDevice_Path_DaStringa(ABC).
            Dim purename As String
            Dim extendedName As String

            purename = ExtractPureDeviceName(DbUnknown)
            extendedName = ExtractExtendedDeviceName(DbUnknown)

            ' An empty pure name or the single character ! leaves both paths equal to the
            ' unchanged input.
            If purename = "" Or purename = "!" Then
                DbBase = DbUnknown
                DbComplete = DbUnknown
            Else
                DbBase = GetDevice_Path_DaStringa(purename) & "\" & purename & ".XML"
                DbComplete = GetDevice_Path_DaStringa(purename) & "\" & extendedName & ".XML"
            End If
            ' A description is known only for a registered device, so it is empty on this path.
            DbDescrizione = ""
        End If

    End Sub

    ''' <summary>
    ''' Returns the upper-cased file name without its folder and last extension; C:\D\abc.v2.xml
    ''' gives ABC.V2.
    ''' </summary>
    Public Function ExtractExtendedDeviceName(ByVal DatabaseNameIn As String) As String
        Return System.IO.Path.GetFileNameWithoutExtension(DatabaseNameIn).ToUpper
    End Function


    ''' <summary>
    ''' Takes the part before the first dot of the extension-less file name, provided that part and
    ''' the next one are both non-empty. Otherwise it returns the whole extension-less name. The
    ''' result is upper-cased either way: abc.v2.xml gives ABC, abc.xml gives ABC, and .v2.xml gives
    ''' .V2.
    ''' </summary>
    Public Function ExtractPureDeviceName(ByVal DatabaseNameIn As String) As String
        Dim TMP As String
        Dim TMPARR() As String

        TMP = System.IO.Path.GetFileNameWithoutExtension(DatabaseNameIn)

        ' TMPARR(0) --> base --> sinistra rispetto al primo .
        ' TMPARR(1) --> resto   --> destra rispetto al primo .
        TMPARR = Split(TMP, ".")
        If TMPARR.Length > 1 Then
            If TMPARR(0).Length > 0 And TMPARR(1).Length > 0 Then
                Return TMPARR(0).ToUpper
            Else
                Return TMP.ToUpper
            End If
        Else
            Return TMP.ToUpper
        End If
    End Function

    ''' <summary>
    ''' Copies the ELF source identity from row 0 of ELFData into devidvar_TMP and sets its ELF
    ''' flags. Without an ELFData table, or with an empty source name, the object is marked as not
    ''' ELF oriented and all source fields are cleared. The memory map is reloaded only when the
    ''' incoming source name differs from the object's current one, so repeated calls for the same
    ''' source skip the load.
    ''' </summary>
    Public Sub DefineSourceRelatedParameters(ByRef MyDataSet As DataSet, ByVal DeviceIsEncrypted As Boolean, ByRef devidvar_TMP As DeviceMapClass)
        If MyDataSet.Tables.Contains("ELFData") Then

            Dim TMP_sourceNome As String
            Dim TMP_sourceIDName As String
            Dim TMP_sourceIDSize As Integer
            Dim TMP_sourceIDValue As String
            Dim TMP_sourceIDAddress As ULong

            ' Each field is fetched through StringaNonNull from row 0, so ELFData must have a row.
            ' The name column is the one given by ElfEstNameIndevices.
            TMP_sourceNome = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), ElfEstNameIndevices)
            TMP_sourceIDName = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
            ' Val parses the leading number and gives 0 for text that does not start with one, so
            ' a missing or non-numeric size becomes 0.
            TMP_sourceIDSize = CInt(Val(StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize")))
            TMP_sourceIDValue = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue")
            TMP_sourceIDAddress = 0
            ' CULng throws for values outside the ULong range, such as -5 returned by Val; the
            ' Catch turns those into address 0.
            Try
                Dim TMP_TMP_sourceIDAddress As String
                TMP_TMP_sourceIDAddress = StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress")
                TMP_sourceIDAddress = CULng(Val(TMP_TMP_sourceIDAddress))
            Catch ex As Exception
                TMP_sourceIDAddress = 0
            End Try
            ' The load runs before the identity fields are overwritten, so ELVENODtbLoadMemoryMap
            ' is called while the object still carries the previous source's values.
            If devidvar_TMP.SourceName <> TMP_sourceNome Then
                devidvar_TMP.ELVENODtbLoadMemoryMap(MyDataSet, DeviceIsEncrypted)

                devidvar_TMP.SourceName = TMP_sourceNome
                devidvar_TMP.SourceIDName = TMP_sourceIDName
                devidvar_TMP.SourceIDSize = TMP_sourceIDSize
                devidvar_TMP.SourceIDValue = TMP_sourceIDValue
                devidvar_TMP.SourceIDAddress = TMP_sourceIDAddress
            End If

            ' The validation flags are reset and re-read on every call, even when the map was not
            ' reloaded. Each becomes True only if ValidationResult row 0 holds a true value in the
            ' matching column.
            If devidvar_TMP.SourceName <> "" Then
                'lavoriamo su un device elf oriented!!!
                devidvar_TMP.ElfOriented = True
                devidvar_TMP.ElfIsFullyValidated = False
                devidvar_TMP.DescriptorsAreValidated = False

                If MyDataSet.Tables.Contains("ValidationResult") Then
                    If MyDataSet.Tables("ValidationResult").Rows.Count > 0 Then
                        If MyDataSet.Tables("ValidationResult").Columns.Contains("OverallValidationResult") Then
                            If CBool(MyDataSet.Tables("ValidationResult").Rows(0)("OverallValidationResult")) Then
                                devidvar_TMP.ElfIsFullyValidated = True
                            End If
                        End If
                        If MyDataSet.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") Then
                            If CBool(MyDataSet.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult")) Then
                                devidvar_TMP.DescriptorsAreValidated = True
                            End If
                        End If
                    End If
                End If

                devidvar_TMP.AddressMapLocation = 2
            Else
                ' An empty source name leads to the same cleared state as a missing ELFData table.
                devidvar_TMP.ElfOriented = False
                devidvar_TMP.AddressMapLocation = 0

                devidvar_TMP.SourceName = ""
                devidvar_TMP.SourceIDName = ""
                devidvar_TMP.SourceIDSize = 0
                devidvar_TMP.SourceIDValue = ""
                devidvar_TMP.SourceIDAddress = 0
            End If
        Else
            devidvar_TMP.ElfOriented = False
            devidvar_TMP.AddressMapLocation = 0

            devidvar_TMP.SourceName = ""
            devidvar_TMP.SourceIDName = ""
            devidvar_TMP.SourceIDSize = 0
            devidvar_TMP.SourceIDValue = ""
            devidvar_TMP.SourceIDAddress = 0
        End If
    End Sub

    ''' <summary>
    ''' Looks up one value in the Settings table of the profile's .PDBX file; profile OP1 maps to
    ''' Directory_Base_ECT()\User\OP1.USR\OP1.PDBX. FoundValue tells a missing entry apart from a
    ''' stored empty string, since both return an empty string.
    ''' </summary>
    Private Function ReadProfileSetting(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal profilename As String, ByVal SectionName As String, ByVal ParameterName As String, ByRef FoundValue As Boolean) As String

        FoundValue = False
        Dim ParameterValue As String = ""
        Dim databasecompletename As String

        databasecompletename = Directory_Base_ECT() & "\User\" & profilename & ".USR" & "\" & profilename & ".PDBX"

        Dim MyProfileDataSet As New DataSet
        Dim b_letto As Boolean = False
        Dim MyWriteLocked As Boolean = False
        Dim MyReadReadOnly As Boolean = False

        ' A failed read of an existing file is not retried. The fallback below runs only when the
        ' file is absent, and then only if CheckProfileDatabaseFileName returns True.
        If System.IO.File.Exists(databasecompletename) Then

            If MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly) Then
                b_letto = True
            Else
                b_letto = False
            End If
        End If

        If Not b_letto Then

            If Not System.IO.File.Exists(databasecompletename) Then
                b_letto = CheckProfileDatabaseFileName(databasecompletename)
                If b_letto Then
                    b_letto = MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly)
                End If
            End If

        End If

        If Not MyProfileDataSet Is Nothing Then
            If b_letto AndAlso MyProfileDataSet.Tables.Contains("Settings") Then
                ' Single quotes are doubled so that names containing them stay valid in the filter
                ' expression: a section Don't becomes 'Don''t'. Only the first matching row is
                ' used.
                Dim rows() As DataRow = MyProfileDataSet.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(ParameterName, "'", "''") & "'")
                If rows.Length > 0 Then
                    ParameterValue = CStr(rows(0).Item("Value"))
                    FoundValue = True
                End If
            End If

        End If

        MyProfileDataSet = Nothing

        Return ParameterValue

    End Function
    ''' <summary>
    ''' Sets a value in the profile's Settings table and saves the whole dataset with its schema.
    ''' Returns True only when the entry already existed, whether or not its value changed; a newly
    ''' created row is saved but the function returns False. An unchanged value causes no write, and
    ''' nothing is written when the file cannot be read or has no Settings table.
    ''' </summary>
    Private Function WriteProfileSetting(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal profilename As String, ByVal SectionName As String, ByVal ParameterName As String, ByVal parametervalue As String) As Boolean

        Dim FoundValue As Boolean = False

        Dim databasecompletename As String

        databasecompletename = Directory_Base_ECT() & "\User\" & profilename & ".USR" & "\" & profilename & ".PDBX"

        Dim MyProfileDataSet As New DataSet
        Dim b_letto As Boolean = False
        Dim MyWriteLocked As Boolean = False
        Dim MyReadReadOnly As Boolean = False

        If System.IO.File.Exists(databasecompletename) Then

            If MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly) Then
                b_letto = True
            Else
                b_letto = False
            End If
        End If

        If Not b_letto Then
            If Not System.IO.File.Exists(databasecompletename) Then
                b_letto = CheckProfileDatabaseFileName(databasecompletename)
                If b_letto Then
                    b_letto = MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly)
                End If
            End If
        End If

        ' ora questo database potrebbe non avere
        ' il sezioni giuste!
        ' facciamo così
        ' nel caso di sezione non presente, la creiamo nuova!


        If Not MyProfileDataSet Is Nothing Then
            If b_letto AndAlso MyProfileDataSet.Tables.Contains("Settings") Then
                Dim rows() As DataRow = MyProfileDataSet.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(ParameterName, "'", "''") & "'")
                If rows.Length > 0 Then
                    If CStr(rows(0).Item("Value")) <> parametervalue Then
                        rows(0).Item("Value") = parametervalue

                        ' scriviamo e poi settiamo la variabile!
                        If MyProfileDataSet.DataSetName <> profilename Then
                            ' The dataset name becomes the root element of the saved XML, so it is
                            ' forced to the profile name before writing.
                            MyProfileDataSet.DataSetName = profilename
                        End If
                        ' AcceptChanges clears the row states before the write. WriteSchema embeds
                        ' the schema in the file, so column types are restored on the next read.
                        MyProfileDataSet.AcceptChanges()
                        MyWriteXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, XmlWriteMode.WriteSchema, MyWriteLocked)

                    End If
                    FoundValue = True
                Else
                    ' riga non trovata per cui CREO la RIGA
                    Dim rowNew As DataRow = MyProfileDataSet.Tables("Settings").NewRow

                    rowNew.Item("Section") = SectionName
                    rowNew.Item("Variable") = ParameterName
                    rowNew.Item("Value") = parametervalue

                    ' A missing entry is added as a new row with Section, Variable and Value
                    ' filled, then saved the same way as an update.
                    MyProfileDataSet.Tables("Settings").Rows.Add(rowNew)
                    If MyProfileDataSet.DataSetName <> profilename Then
                        MyProfileDataSet.DataSetName = profilename
                    End If

                    MyProfileDataSet.AcceptChanges()
                    MyWriteXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, XmlWriteMode.WriteSchema, MyWriteLocked)

                End If
            End If

        End If

        MyProfileDataSet = Nothing

        Return FoundValue
    End Function

    ''' <summary>
    ''' Removes the first Settings row matching the section and variable, then saves the file.
    ''' Returns True only when such a row was found and deleted; any further matching rows stay in
    ''' the table.
    ''' </summary>
    Private Function DeleteProfileSetting(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal profilename As String, ByVal SectionName As String, ByVal ParameterName As String) As Boolean

        Dim FoundValue As Boolean = False
        Dim databasecompletename As String

        databasecompletename = Directory_Base_ECT() & "\User\" & profilename & ".USR" & "\" & profilename & ".PDBX"

        Dim MyProfileDataSet As New DataSet
        Dim b_letto As Boolean = False
        Dim MyWriteLocked As Boolean = False
        Dim MyReadReadOnly As Boolean = False

        If System.IO.File.Exists(databasecompletename) Then

            If MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly) Then
                b_letto = True
            Else
                b_letto = False
            End If
        End If

        If Not b_letto Then
            If Not System.IO.File.Exists(databasecompletename) Then
                b_letto = CheckProfileDatabaseFileName(databasecompletename)
                If b_letto Then
                    b_letto = MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly)
                End If
            End If
        End If

        If Not MyProfileDataSet Is Nothing Then
            If b_letto AndAlso MyProfileDataSet.Tables.Contains("Settings") Then
                Dim rows() As DataRow = MyProfileDataSet.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(ParameterName, "'", "''") & "'")
                If rows.Length > 0 Then
                    ' trovato! deleted
                    rows(0).Delete()

                    ' scriviamo e poi settiamo la variabile!
                    If MyProfileDataSet.DataSetName <> profilename Then
                        MyProfileDataSet.DataSetName = profilename
                    End If
                    ' AcceptChanges removes the row marked by Delete from the table before the
                    ' dataset is saved.
                    MyProfileDataSet.AcceptChanges()
                    MyWriteXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, XmlWriteMode.WriteSchema, MyWriteLocked)
                    ' cancellato!
                    FoundValue = True
                End If
            End If
        End If
        MyProfileDataSet = Nothing

        Return FoundValue

    End Function
    ''' <summary>
    ''' Checks only for the profile's .USR folder, not for the .PDBX file inside it.
    ''' </summary>
    Public Function ProfileFolderExists(profilename As String) As Boolean
        Return Directory.Exists(Directory_Base_ECT() & "\User\" & profilename & ".USR")
    End Function


    ' 27 APRILE 2016
    Public Sub CheckProfileDatabaseFileHealth(ByVal MyRemotableInterface As RemoteDeviceManagementInterface, ByVal ProfileName As String)

        ' Deletes the profile's .PDBX file when it starts with the text <Nini>. It also deletes
        ' the file when two reads one pause apart both fail and the last read did not report the
        ' file as write-locked. A missing file is left alone, and delete failures are only logged
        ' through SuperDebugPrint.
        Dim MyProfileDataSet As New DataSet
        Dim databasecompletename As String

        databasecompletename = Directory_Base_ECT() & "\User\" & ProfileName & ".USR" & "\" & ProfileName & ".PDBX"

        If File.Exists(databasecompletename) Then
            Dim MyWriteLocked As Boolean = False
            Dim MyReadReadOnly As Boolean = False

            ' controliamo che il database non cominci per la riga <Nini>
            ' primo controllo, le prime linee del file database per vedere se inizia con tag  NINI
            ' se c'è, cancellare il database di questo PROFILO!

            If File.ReadAllText(databasecompletename).StartsWith("<Nini>") Then
                ' The whole file is read as text only to test its first characters. The test is
                ' case-sensitive and needs <Nini> at the very start.
                Try
                    File.Delete(databasecompletename)
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                End Try
            Else

                If Not MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly) Then
                    ' se il database dell'ultimo profilo caricato non può essere letto
                    ' riproviamo dopo una pausa
                    TimeModule.msPause(1000)
                    ' A second failure after the pause leads on to deletion.
                    If Not MyReadXML_general(MyRemotableInterface, MyProfileDataSet, databasecompletename, MyWriteLocked, MyReadReadOnly) Then
                        ' MyWriteLocked, as left by the last read, keeps a locked file from being
                        ' deleted.
                        If Not MyWriteLocked Then
                            Try
                                File.Delete(databasecompletename)
                            Catch ex As Exception
                                SuperDebugPrint("catch: " & ex.Message)
                            End Try
                        End If
                    End If
                End If
            End If
        End If

    End Sub


End Class
