' Keeps a database of named tables in an ADO.NET DataSet and lets callers reach it through 1-based
' table, field and record numbers, which map onto the zero-based collections underneath. Two
' integers form a cursor, the active table and the current record, and the field and record
' members share it. All of those members go through Active, so they throw when no table is active.
' EFIDtbLoad or EFIDtbSetDatabaseFileName must supply a file name before EFIDtbSave can write. The
' members that change tables, fields, records or the password set DtbHasChanged, and only a load
' from a file or a successful save clears it.
Imports System.IO
Imports System.Security.Cryptography
Namespace Global.DorroLio

''' <summary>Field types of the legacy database files, as the callers pass them (10 = text).</summary>
Public Enum EFIDtbDataType As Integer
    Boolean_ = 1
    Byte_ = 2
    Integer_ = 3
    Longint_ = 4
    Numeric_ = 7
    TextualString_ = 10
End Enum

''' <summary>
''' The legacy table database (.WDB, .CDB, .EDB, .PDB …): named tables of typed fields whose records
''' hold text, a cursor on the active table and record, and a password. On disk: a 10-digit length,
''' that many flag digits (versions at 0-2, PP flag at 3, frozen flag at 28), then the tables as
''' DataSet XML; the password is kept as its SHA-256.
''' </summary>
Public Class EFITBaseNET
    Implements IDisposable

    ''' <summary>
    ''' This number is also what the length prefix holds, so in a saved file the XML starts at byte
    ''' 50.
    ''' </summary>
    Private Const FlagCount As Integer = 40
    Private _db As New DataSet("EFIDtb")
    Private _fileName As String = ""
    Private _parola As String = ""
    Private _table As Integer
    Private _record As Integer
    Public Property DtbHasChanged As Boolean

    Private Shared Function Hash(pw As String) As String
        ' An empty password is kept as empty. Any other password goes through SHA-256 as UTF-8
        ' bytes and comes back as hex digits, with the dashes that BitConverter puts between bytes
        ' removed.
        If pw = "" Then Return ""
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(pw))).Replace("-", "")
        End Using
    End Function

    ''' <summary>Loads FileName with the password pw; an empty name starts an empty database.</summary>
    Public Function EFIDtbLoad(ByVal FileName As String, ByVal pw As String) As Boolean
        Dim db As New DataSet("EFIDtb")
        ' The cursor is reset before anything is read, so even a failed load leaves no active
        ' table.
        _table = 0
        _record = 0
        If FileName = "" Then
            _db = db
            _parola = Hash(pw)
            Return True
        End If
        Try
            Dim bytes() As Byte = File.ReadAllBytes(FileName)
            ' Val reads the 10-digit length prefix. For example, "0000000040" gives n = 40, so the
            ' flag digits are skipped and the XML is read from byte 50 to the end.
            Dim n As Integer = CInt(Val(System.Text.Encoding.ASCII.GetString(bytes, 0, 10)))
            Using ms As New MemoryStream(bytes, 10 + n, bytes.Length - 10 - n)
                db.ReadXml(ms, XmlReadMode.ReadSchema)
            End Using
        Catch ex As Exception
            ' A missing or short file, a bad length or malformed XML all end here, and the
            ' database already in memory is kept.
            Return False
        End Try
        Dim stored As String = ""
        ' A file with no Parola property opens only with an empty pw.
        If db.ExtendedProperties.ContainsKey("Parola") Then stored = CStr(db.ExtendedProperties("Parola"))
        ' A wrong password returns before anything is replaced.
        If stored <> Hash(pw) Then Return False
        _db = db
        _parola = stored
        _fileName = FileName
        DtbHasChanged = False
        ' Only the table is set, not through EFICurrentTableIndex, so the record stays 0 and
        ' EFIDtbTableRecordsEof is True until a move.
        If _db.Tables.Count > 0 Then _table = 1
        Return True
    End Function

    Public Function EFIDtbSave() As Boolean
        If _fileName = "" Then Return False
        Try
            Dim flags As New String("0"c, FlagCount)
            ' FileMode.Create replaces any existing file. The prefix and the flag digits go first
            ' so that EFIDtbLoad can skip them by length.
            Using fs As New FileStream(_fileName, FileMode.Create)
                Dim head() As Byte = System.Text.Encoding.ASCII.GetBytes(FlagCount.ToString("0000000000") & flags)
                fs.Write(head, 0, head.Length)
                ' The password hash is stored as a DataSet extended property, which WriteSchema
                ' writes out and EFIDtbLoad reads back with ReadSchema.
                _db.ExtendedProperties("Parola") = _parola
                _db.WriteXml(fs, XmlWriteMode.WriteSchema)
            End Using
            DtbHasChanged = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub EFIDtbSetDatabaseFileName(ByVal FileName As String, Optional ByVal Index As Integer = 0)
        _fileName = FileName
    End Sub

    Public Function EFIDtbGetDatabaseFileName(Optional ByVal Index As Integer = 0) As String
        Return _fileName
    End Function

    ''' <summary>Changes the password when Old is the current one.</summary>
    Public Function EFIDtbSetNewParola(ByVal Old As String, ByVal NewParola As String) As Boolean
        ' The check compares hashes. The new password stays in memory and reaches disk only at the
        ' next EFIDtbSave.
        If Hash(Old) <> _parola Then Return False
        _parola = Hash(NewParola)
        DtbHasChanged = True
        Return True
    End Function

#Region "tables"
    Public ReadOnly Property EFIDtbTablesCount As Integer
        Get
            Return _db.Tables.Count
        End Get
    End Property

    Public Function EFIDtbTableName(ByVal Index As Integer) As String
        ' An out-of-range number gives an empty name instead of an exception.
        If Index < 1 Or Index > _db.Tables.Count Then Return ""
        Return _db.Tables(Index - 1).TableName
    End Function

    ''' <summary>1-based index of the table, 0 when there is none.</summary>
    Public Function EFIDtbTableIndexByName(ByVal Name As String, Optional ByVal Start As Integer = 0) As Integer
        If Not _db.Tables.Contains(Name) Then Return 0
        Return _db.Tables.IndexOf(Name) + 1
    End Function

    Public Function EFIDtbAddTable(ByVal Name As String) As Integer
        ' For a name that already exists, nothing is added and the existing table's index is
        ' returned, though DtbHasChanged is still set.
        If Not _db.Tables.Contains(Name) Then _db.Tables.Add(Name)
        DtbHasChanged = True
        Return EFIDtbTableIndexByName(Name)
    End Function

    Public Sub EFIDtbRemoveTable(ByVal Index As Integer)
        If Index < 1 Or Index > _db.Tables.Count Then Exit Sub
        _db.Tables.RemoveAt(Index - 1)
        ' The active table is clamped only when it now points past the end. With three tables and
        ' table 3 active, removing any one of them leaves table 2 active.
        _table = Math.Min(_table, _db.Tables.Count)
        DtbHasChanged = True
    End Sub

    Public Property EFICurrentTableIndex As Integer
        Get
            Return _table
        End Get
        Set(value As Integer)
            ' There is no range check here; a bad number only shows up when Active next throws.
            _table = value
            _record = 1
        End Set
    End Property

    Public Function EFIDtbSetActiveTable(ByVal Name As String, Optional ByRef Index As Integer = 0, Optional ByRef Errore As Boolean = False) As Boolean
        Index = EFIDtbTableIndexByName(Name)
        Errore = (Index = 0)
        If Errore Then Return False
        EFICurrentTableIndex = Index
        Return True
    End Function

    Private ReadOnly Property Active As DataTable
        Get
            ' Every field and record member goes through this property, so with no active table
            ' they throw InvalidOperationException.
            If _table < 1 Or _table > _db.Tables.Count Then Throw New InvalidOperationException("No active table")
            Return _db.Tables(_table - 1)
        End Get
    End Property
#End Region

#Region "fields"
    Public Function EFIDtbTableFieldExists(ByVal Name As String, Optional ByRef Index As Integer = 0) As Boolean
        ' IndexOf gives -1 for a missing name, so Index comes back as 0.
        Index = Active.Columns.IndexOf(Name) + 1
        Return Index > 0
    End Function

    Public Sub EFIDtbTableAddField(ByVal Name As String, ByVal Tipo As Integer, Optional ByVal Size As Integer = 0)
        If Active.Columns.Contains(Name) Then Exit Sub
        ' Every field is stored as text whatever its type. Tipo and Size travel only as column
        ' properties, which the schema keeps.
        Dim col As DataColumn = Active.Columns.Add(Name, GetType(String))
        col.DefaultValue = If(Tipo = 10, "", "0")
        col.ExtendedProperties("Type") = Tipo
        col.ExtendedProperties("Size") = Size
        ' The column is added before its default is set, so existing rows would otherwise hold
        ' DBNull; this loop gives them the default.
        For Each r As DataRow In Active.Rows
            r(col) = col.DefaultValue
        Next
        DtbHasChanged = True
    End Sub

    Public Sub EFIDtbRenameField(ByVal Index As Integer, ByVal NewName As String)
        ' Index is the 1-based field number; an out-of-range number throws.
        Active.Columns(Index - 1).ColumnName = NewName
        DtbHasChanged = True
    End Sub

    Private Shared Function FieldInfo(col As DataColumn, key As String, dflt As Integer) As Integer
        ' Falls back to dflt when the column has no such property.
        If col.ExtendedProperties.ContainsKey(key) Then Return CInt(col.ExtendedProperties(key))
        Return dflt
    End Function
#End Region

#Region "records"
    Public ReadOnly Property EFIDtbTableRecordsCount As Integer
        Get
            Return Active.Rows.Count
        End Get
    End Property

    Public Sub EFIDtbTableRecordsMoveFirst()
        _record = 1
    End Sub

    Public Sub EFIDtbTableRecordsMoveNext()
        ' There is no bounds check; callers test EFIDtbTableRecordsEof after each move.
        _record += 1
    End Sub

    Public ReadOnly Property EFIDtbTableRecordsEof As Boolean
        Get
            ' The test is True outside 1..Rows.Count, so an empty table is at Eof straight after
            ' MoveFirst.
            Return _record < 1 Or _record > Active.Rows.Count
        End Get
    End Property

    ''' <summary>The current record, 1-based.</summary>
    Public Property EFIDtbTableRecordsPointerOut As Integer
        Get
            Return _record
        End Get
        Set(value As Integer)
            _record = value
        End Set
    End Property

    Public Sub EFIDtbTableAddRecord(ByVal Count As Integer)
        For i As Integer = 1 To Count
            Active.Rows.Add(Active.NewRow())
        Next
        ' The cursor lands on the last record; with Count 0 it moves to the current last record.
        _record = Active.Rows.Count
        DtbHasChanged = True
    End Sub

    Public Sub EFIDtbTableRemoveRecord(ByVal First As Integer, ByVal Count As Integer)
        ' The loop runs from the highest number down so each removal leaves the lower ones in
        ' place. For example, First 2 and Count 3 removes records 4, 3 and 2; numbers past the end
        ' are skipped.
        For i As Integer = First + Count - 1 To First Step -1
            If i >= 1 And i <= Active.Rows.Count Then Active.Rows.RemoveAt(i - 1)
        Next
        DtbHasChanged = True
    End Sub

    ''' <summary>The field of the current record, as text.</summary>
    Default Public Property EFIDtbTableRecordSet(ByVal Field As String) As String
        Get
            ' A cursor outside 1..Rows.Count throws here, so check EFIDtbTableRecordsEof first.
            Dim v As Object = Active.Rows(_record - 1)(Field)
            If IsDBNull(v) Then Return ""
            Return CStr(v)
        End Get
        Set(value As String)
            Active.Rows(_record - 1)(Field) = value
            DtbHasChanged = True
        End Set
    End Property

    ''' <summary>Field names, types and sizes (1-based) and the records as Matrix(field, record).</summary>
    Public Sub EFIDtbTableGetRecordMatrix(ByRef Names() As String, ByRef Types() As Integer, ByRef Sizes() As Integer, ByRef Matrix(,) As String, ByVal Flag As Integer)
        Dim t As DataTable = Active
        ' Each array gets one slot per column plus slot 0, which stays unused. With 2 fields and 3
        ' records, Matrix is (0..2, 0..3).
        ReDim Names(t.Columns.Count), Types(t.Columns.Count), Sizes(t.Columns.Count)
        ReDim Matrix(t.Columns.Count, t.Rows.Count)
        For c As Integer = 1 To t.Columns.Count
            Names(c) = t.Columns(c - 1).ColumnName
            Types(c) = FieldInfo(t.Columns(c - 1), "Type", 10)
            Sizes(c) = FieldInfo(t.Columns(c - 1), "Size", 0)
            For r As Integer = 1 To t.Rows.Count
                Matrix(c, r) = If(IsDBNull(t.Rows(r - 1)(c - 1)), "", CStr(t.Rows(r - 1)(c - 1)))
            Next
        Next
    End Sub

    ''' <summary>Replaces the fields and records of the active table.</summary>
    Public Sub EFIDtbTableSetRecordMatrix(ByVal Names() As String, ByVal Types() As Integer, ByVal Sizes() As Integer, ByVal Matrix(,) As String, ByVal Flag As Integer)
        Dim t As DataTable = Active
        ' The fields are rebuilt through EFIDtbTableAddField on this same active table, so each
        ' one gets its default and type properties.
        t.Rows.Clear()
        t.Columns.Clear()
        ' UBound gives the last index, so element 0, left unused by EFIDtbTableGetRecordMatrix, is
        ' skipped.
        For c As Integer = 1 To UBound(Names)
            EFIDtbTableAddField(Names(c), Types(c), Sizes(c))
        Next
        For r As Integer = 1 To UBound(Matrix, 2)
            Dim row As DataRow = t.NewRow()
            For c As Integer = 1 To UBound(Names)
                row(c - 1) = Matrix(c, r)
            Next
            t.Rows.Add(row)
        Next
        _record = 1
        DtbHasChanged = True
    End Sub
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        _db.Dispose()
    End Sub
End Class
End Namespace
