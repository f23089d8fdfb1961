' Shared calibration helpers: a fixed-layout byte record for passing calibration-edit requests,
' cached program folders, menu and localization lookups, error logging and centred message boxes.
' The core is one scaling model, value = (raw·G1 + O1) / (raw·G2 + O2). GetScalingParameters or
' GetFormulaScaling supply the four coefficients. The Bintoing and IngOrigToScaledIng functions
' apply the model, and the Ingtobin and IngToIng functions invert it with clamping.
' MinMaxIngCalcolato samples the model to find the reachable engineering range. Module state is
' limited to the cached folder paths and one shared Evaluator instance.
Option Strict Off
Option Explicit On
Imports ECTSCLibrary2

Imports System.Math
Public Module EvneZa
    '------------------------------------------------------------------------------
    '       FUNZIONI PER CALIBRAZIONI
    '------------------------------------------------------------------------------

    Public Structure SituazioneArrayCalibrazioneType
        ''' <summary>
        ''' Grid position (current row and column) plus the list of selected cells, each given as a
        ''' pair of breakpoint indexes.
        ''' </summary>
        Dim Currow As Integer
        Dim CurCol As Integer
        Dim Selezionati As List(Of GridBPsIndexes)
    End Structure


    Public Structure ModifiedByteInfo
        Dim offset As Integer
        Dim valueBefore As Byte
        Dim valueAfter As Byte
    End Structure

    ''' <summary>
    ''' Record exchanged as a flat byte block. ToByteArray and FromByteArray walk the fields in one
    ''' fixed order, and StructureSize gives the block length both sides must agree on. Each of the
    ''' three Char() fields takes exactly 256 bytes in the block, whatever its length in memory. The
    ''' marshalling attributes declare the same size, but the two methods build the layout by hand
    ''' and do not use them.
    ''' </summary>
    Public Structure PassaggioDatiEditazioneCalibrazione
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public FullDeviceName() As Char
        Dim CalibrationType As Integer
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public Descriptor() As Char
        Dim CalibrationIndex1based As Integer
        Dim CalibrationStartAddress As UInt64
        Dim CalibrationSize As Integer

        Dim DD_ByteUpdateDelay As Integer
        Dim DD_PageSize As Integer


        Dim ChangedMemoryAreaStartAddress As UInt64
        Dim ChangedMemoryAreaSize As Integer
        Dim ECTModifierClientID As Integer

        <VBFixedString(256), System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public ECTObjectGUID() As Char
        Dim StartTick As Long
        Dim Index As Integer
        ''' <summary>The device name under the name the senders give it: the same field as FullDeviceName.</summary>
        Public Property FullDeviceNameWithMultiIDAndElf As Char()
            Get
                Return FullDeviceName
            End Get
            Set(value As Char())
                FullDeviceName = value
            End Set
        End Property
        ''' <summary>
        ''' Layout in bytes: device name 256, CalibrationType 4, Descriptor 256,
        ''' CalibrationIndex1based 4, CalibrationStartAddress 8, CalibrationSize 4,
        ''' DD_ByteUpdateDelay 4, DD_PageSize 4, ChangedMemoryAreaStartAddress 8,
        ''' ChangedMemoryAreaSize 4, ECTObjectGUID 256, ECTModifierClientID 4, StartTick 8, Index 4.
        ''' The GUID is written before the client ID, unlike the declaration order, and
        ''' FromByteArray must keep this same order.
        ''' </summary>
        Public Function ToByteArray() As Byte()
            Dim arraybytes(0 To StructureSize() - 1) As Byte
            Dim positionptr As Integer = 0

            Dim temps As String

            ' Each text field is cut to 256 characters and right-padded with spaces. Code page
            ' 1252 writes one byte per character, so the field fills exactly 256 bytes. Characters
            ' the code page lacks are replaced instead of widening the field.
            temps = New String(FullDeviceName)


            If temps.Length > 256 Then
                temps = temps.Substring(0, 256)
            End If
            temps = temps.PadRight(256)
            System.Text.Encoding.GetEncoding(1252).GetBytes(temps).CopyTo(arraybytes, positionptr)
            positionptr += 256

            ' BitConverter writes in the machine's byte order, and FromByteArray reads it back the
            ' same way, so both ends must share that order. Len gives 4 for Integer and 8 for
            ' UInt64 and Long, which keeps positionptr in step with the bytes written.
            System.BitConverter.GetBytes(CalibrationType).CopyTo(arraybytes, positionptr)
            positionptr += Len(CalibrationType)


            temps = New String(Descriptor)


            If temps.Length > 256 Then
                temps = temps.Substring(0, 256)
            End If
            temps = temps.PadRight(256)
            System.Text.Encoding.GetEncoding(1252).GetBytes(temps).CopyTo(arraybytes, positionptr)
            positionptr += 256


            System.BitConverter.GetBytes(CalibrationIndex1based).CopyTo(arraybytes, positionptr)
            positionptr += Len(CalibrationIndex1based)

            System.BitConverter.GetBytes(CalibrationStartAddress).CopyTo(arraybytes, positionptr)
            positionptr += Len(CalibrationStartAddress)

            System.BitConverter.GetBytes(CalibrationSize).CopyTo(arraybytes, positionptr)
            positionptr += Len(CalibrationSize)

            System.BitConverter.GetBytes(DD_ByteUpdateDelay).CopyTo(arraybytes, positionptr)
            positionptr += Len(DD_ByteUpdateDelay)

            System.BitConverter.GetBytes(DD_PageSize).CopyTo(arraybytes, positionptr)
            positionptr += Len(DD_PageSize)

            System.BitConverter.GetBytes(ChangedMemoryAreaStartAddress).CopyTo(arraybytes, positionptr)
            positionptr += Len(ChangedMemoryAreaStartAddress)

            System.BitConverter.GetBytes(ChangedMemoryAreaSize).CopyTo(arraybytes, positionptr)
            positionptr += Len(ChangedMemoryAreaSize)

            temps = New String(ECTObjectGUID)


            If temps.Length > 256 Then
                temps = temps.Substring(0, 256)
            End If
            temps = temps.PadRight(256)
            System.Text.Encoding.GetEncoding(1252).GetBytes(temps).CopyTo(arraybytes, positionptr)
            positionptr += 256

            System.BitConverter.GetBytes(ECTModifierClientID).CopyTo(arraybytes, positionptr)
            positionptr += Len(ECTModifierClientID)

            System.BitConverter.GetBytes(StartTick).CopyTo(arraybytes, positionptr)
            positionptr += Len(StartTick)

            System.BitConverter.GetBytes(Index).CopyTo(arraybytes, positionptr)
            positionptr += Len(Index)

            Return arraybytes
        End Function
        ''' <summary>
        ''' Decodes only a block whose length equals StructureSize(), 824 bytes. Any other length
        ''' leaves every field as it was and raises no error. Text fields come back with their
        ''' trailing padding spaces, so compare them after Trim, as
        ''' UguaglianzaDatiEditazioneCalibrazione does.
        ''' </summary>
        Public Sub FromByteArray(ByVal arione() As Byte)
            Dim positionptr As Integer = 0
            If arione.Length = StructureSize() Then
                ' With Option Strict Off, the decoded String is converted implicitly to the Char()
                ' field here, and again for Descriptor and ECTObjectGUID.
                FullDeviceName = System.Text.Encoding.GetEncoding(1252).GetString(arione, positionptr, 256)
                positionptr += 256
                CalibrationType = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(CalibrationType)


                Descriptor = System.Text.Encoding.GetEncoding(1252).GetString(arione, positionptr, 256)
                positionptr += 256

                CalibrationIndex1based = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(CalibrationIndex1based)

                CalibrationStartAddress = BitConverter.ToUInt64(arione, positionptr)
                positionptr += Len(CalibrationStartAddress)

                CalibrationSize = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(CalibrationSize)

                DD_ByteUpdateDelay = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(DD_ByteUpdateDelay)
                DD_PageSize = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(DD_PageSize)

                ChangedMemoryAreaStartAddress = BitConverter.ToUInt64(arione, positionptr)
                positionptr += Len(ChangedMemoryAreaStartAddress)

                ChangedMemoryAreaSize = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(ChangedMemoryAreaSize)

                ECTObjectGUID = System.Text.Encoding.GetEncoding(1252).GetString(arione, positionptr, 256)
                positionptr += 256


                ECTModifierClientID = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(ECTModifierClientID)

                StartTick = BitConverter.ToInt64(arione, positionptr)
                positionptr += Len(StartTick)

                Index = BitConverter.ToInt32(arione, positionptr)
                positionptr += Len(Index)


            End If
        End Sub
        ''' <summary>
        ''' Three 256-byte text fields plus 56 bytes of numbers: 768 + 56 = 824. The sum is built
        ''' from Len of each field, so it follows the field types, and ToByteArray allocates exactly
        ''' this many bytes.
        ''' </summary>
        Public Function StructureSize() As Integer
            StructureSize = 256 + Len(CalibrationType) + 256 + Len(CalibrationIndex1based) + Len(CalibrationStartAddress) + Len(CalibrationSize) + Len(DD_ByteUpdateDelay) + Len(DD_PageSize) + Len(ChangedMemoryAreaStartAddress) + Len(ChangedMemoryAreaSize) + 256 + Len(ECTModifierClientID) + Len(StartTick) + Len(Index)
        End Function
        ''' <summary>
        ''' Resets every field to empty or zero, except DD_PageSize, which starts at 1.
        ''' </summary>
        Public Sub Initialize()
            FullDeviceName = CType("", Char())
            CalibrationType = 0
            Descriptor = CType("", Char())
            CalibrationIndex1based = 0
            CalibrationStartAddress = 0UL
            CalibrationSize = 0
            DD_ByteUpdateDelay = 0
            DD_PageSize = 1
            ChangedMemoryAreaStartAddress = 0UL
            ChangedMemoryAreaSize = 0
            ECTObjectGUID = CType("", Char())
            ECTModifierClientID = 0
            StartTick = 0
            Index = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Field order and the 16-bit field sizes match the Win32 SYSTEMTIME that GetLocalTime fills in
    ''' InstantErrorLog. Reordering or resizing the fields would scramble the logged timestamp.
    ''' </summary>
    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    Public Structure GRUPPO_TIPO
        Dim nome() As String
        Dim numero_oggetti As Integer
        Dim GroupISVisible As Boolean
        Dim ID_Db As String
        Dim NodeTag As Integer
        Dim ChildrenIndexes As List(Of Integer)
        Dim Notes As String
        ''' <summary>
        ''' ReDim nome(10) creates 11 slots, indexes 0 to 10. ChildrenIndexes and Notes start empty
        ''' rather than Nothing, while the other fields keep their default values.
        ''' </summary>
        Public Sub Initialize()
            ReDim nome(10)
            ChildrenIndexes = New List(Of Integer)
            Notes = ""
        End Sub
    End Structure

    Public Structure CalibraType
        Dim ID As Integer
        Dim Partenza As ULong
        Dim Arrivo As ULong
        Dim fbs As String
        Dim source As String
        Dim Description As String
    End Structure

    Public Structure DatiInterpolazioneType
        Dim Prompt As String
        Dim OggettoInModifica As OggettoDescrittoreClass
        Dim Selezionati As List(Of GridBPsIndexes)
        Dim val_min As Double
        Dim val_max As Double
        Dim VALORE_RC1 As Double
        Dim VALORE_RC2 As Double
        Dim RigCell1 As Integer
        Dim ColCell1 As Integer
        Dim RigCell2 As Integer
        Dim ColCell2 As Integer
        Dim VarName_BP1RC1 As String
        Dim VarName_BP1RC2 As String
        Dim Formato_BP1 As String
        Dim Valore_BP1RC() As Double
        Dim VarName_BP2RC1 As String
        Dim VarName_BP2RC2 As String
        Dim Formato_BP2 As String
        Dim Valore_BP2RC() As Double
        Dim Formato_VALORI As String
        Dim cancel As Boolean
        Dim AsseCondiviso As Boolean
    End Structure

    Public Structure Graph_variables
        Dim background_color As Integer
        Dim Grid_color As Integer
        Dim llines_color As Integer
        Dim hline_color As Integer
        Dim hline_thickness As Integer
        Dim cursor_color As Integer
        Dim currentvalue_color As Integer
    End Structure

    Public Structure GridBPsIndexes
        Dim Bp2Index_Base1 As Integer
        Dim Bp1Index_Base1 As Integer
    End Structure

    Public Structure frmAddressSpace_var_type
        Dim DefaultIndex As Integer
        Dim FirstAvailableIndex As Integer
        Dim ResultIndex As Integer
        Dim cancel As Boolean
    End Structure

    ''' <summary>
    ''' Two requests count as equal when the trimmed device name, CalibrationType and
    ''' CalibrationIndex1based all match. Trimming makes a name read back from a byte block,
    ''' space-padded to 256, equal to the unpadded original. Addresses, sizes, GUID, ticks and Index
    ''' play no part in the result.
    ''' </summary>
    Function UguaglianzaDatiEditazioneCalibrazione(ByVal dati1 As PassaggioDatiEditazioneCalibrazione, ByVal dati2 As PassaggioDatiEditazioneCalibrazione) As Boolean
        Dim temp1 As String = New String(dati1.FullDeviceName).Trim
        Dim temp2 As String = New String(dati2.FullDeviceName).Trim
        Return temp1 = temp2 And dati1.CalibrationType = dati2.CalibrationType And dati1.CalibrationIndex1based = dati2.CalibrationIndex1based
    End Function




#Region "Directories Functions"

    ''' <summary>
    ''' This value is read on every call. The log and workspace folder functions below cache their
    ''' result after the first call, so a later change here does not reach them.
    ''' </summary>
    Public Function Directory_Base_ECT() As String
        'READS from registry the path of ECT 
        Return GetJalriRiaSettingRegistryValue("Path", Nothing)
    End Function

    Public Function Directory_Common_ECT() As String
        Dim path As String
        path = GetJalriRiaPathANDAddSubFolder("Common")
        Return path
    End Function

    ''' <summary>
    ''' Cached user-data path, built once under the user's application-data folder and not under the
    ''' base folder. It is not created here. In VB a Nothing string equals "", so the first call
    ''' builds it.
    ''' </summary>
    Private percorsoDatiUtente As String
    Public Function Directory_Utente_Dati_ECT() As String
        If percorsoDatiUtente = "" Then
            percorsoDatiUtente = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "ELVENO Technology\ECT\Data"
        End If
        Return percorsoDatiUtente
    End Function

    ''' <summary>
    ''' The path is cached before the folder is created, and a failed CreateDirectory is swallowed.
    ''' Creation is therefore attempted only once, and callers may receive a path that does not
    ''' exist.
    ''' </summary>
    Private percorsoLogFile As String
    Public Function Directory_Log_File_ECT() As String
        If percorsoLogFile = "" Then
            percorsoLogFile = Directory_Base_ECT() & "\Logfiles"
            If Not System.IO.Directory.Exists(percorsoLogFile) Then
                Try
                    System.IO.Directory.CreateDirectory(percorsoLogFile)
                Catch ex As Exception
                End Try
            End If
        End If
        Return percorsoLogFile
    End Function

    ''' <summary>
    ''' Same pattern as the log folder: creation is tried once, errors are ignored, and the path is
    ''' cached whether or not the folder now exists.
    ''' </summary>
    Private percorsoWorkspaces As String
    Public Function Directory_Workspaces_ECT() As String
        If percorsoWorkspaces = "" Then
            Dim temp As String
            temp = Directory_Base_ECT() & "\Workspace"
            If Not System.IO.Directory.Exists(temp) Then
                Try
                    System.IO.Directory.CreateDirectory(temp)
                Catch ex As Exception
                End Try

            End If
            percorsoWorkspaces = temp
        End If
        Return percorsoWorkspaces
    End Function

    ''' <summary>
    ''' Passing a user path returns that path with "\Workspace" appended, for example "D:\Users\a"
    ''' becomes "D:\Users\a\Workspace", and the folder is neither created nor cached. An empty
    ''' argument returns the cached default from Directory_Workspaces_ECT.
    ''' </summary>
    Public Function GetWorkspaceDirectory(Optional ByVal CurrentUserPath As String = "") As String
        If CurrentUserPath = "" Then
            GetWorkspaceDirectory = Directory_Workspaces_ECT()
        Else
            GetWorkspaceDirectory = CurrentUserPath & "\Workspace"
        End If
    End Function
    ''' <summary>
    ''' A single module-level Evaluator that every GetFormulaScaling call reuses for its expression
    ''' evaluations.
    ''' </summary>
    Private WithEvents EvaluatorTest As Evaluator = New Evaluator
    ''' <summary>
    ''' Reduces a text formula to the straight line through its values at the two raw-value
    ''' extremes. First every {name} is replaced with that variable's Value. Then the raw
    ''' placeholder #B is set to 0 and to the maximum raw value, the two results become MinEdit and
    ''' maxedit, and G1, O1, G2 and O2 are set so the scaling model reproduces that line. Returns
    ''' False only when a placeholder cannot be resolved, and in that case the ByRef outputs stay
    ''' untouched.
    ''' </summary>
    Function GetFormulaScaling(formula As String, ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), NByteSingleValue As Integer, Signed As Boolean, ByRef MinEdit As Double, ByRef maxedit As Double, ByRef G1 As Double, ByRef O1 As Double, ByRef G2 As Double, ByRef O2 As Double) As Boolean
        ' Calcola i parametri di scaling a partire dalla formula di calibrazione specificata in input per i giusti valori 
        ' minimo e massimo

        Dim istart As Integer = 0
        Dim ilen As Integer = 0
        Dim nxar As String

        Dim VALORE_MIN_CALCOLATO As Double
        Dim VALORE_MAX_CALCOLATO As Double
        Dim maxbyte As Double
        Dim minbyte As Double

        Dim easyformula_to_eval As String
        Dim easyformula_to_eval_maxline As String
        Dim trova As Object
        Dim listof_errors As List(Of String)

        ' Each pass takes the first {name} and replaces every occurrence of it. A Nothing
        ' dictionary or an unknown name ends the function with False. The loop stops once no "{"
        ' is followed by a "}".
        While InStr(formula, "{") > 0 And (InStr(formula, "}") > InStr(formula, "{"))
            nxar = ""
            EstrapolaStringaFraDelimitatori(1, formula, ("{"), ("}"), nxar, istart, ilen, False)

            If ListaVariabiliFormule Is Nothing Then
                Return False
            ElseIf ListaVariabiliFormule.ContainsKey(nxar) Then
                formula = Replace(formula, "{" & nxar & "}", ListaVariabiliFormule(nxar).Value)
            Else
                Return False
            End If

        End While
        VALORE_MIN_CALCOLATO = 0
        VALORE_MAX_CALCOLATO = 0

        ' #B stands for the raw binary value. Only the two extremes are evaluated, so a non-linear
        ' formula is replaced by the chord through its end points.
        Dim maxbinario As ULong = CULng(MAXINTERO(NByteSingleValue)) ' valore massimo : 256^N-1
        minbyte = 0
        maxbyte = maxbinario

        easyformula_to_eval = Replace(formula, "#B", CStr(minbyte).Trim)
        easyformula_to_eval_maxline = Replace(formula, "#B", CStr(maxbyte).Trim)
        listof_errors = New List(Of String)
        ' Evaluation errors collect in listof_errors but are not examined. Val of a non-numeric
        ' result gives 0, so a formula that fails to evaluate yields a bound of 0 rather than a
        ' False return.
        trova = EvaluatorTest.Eval(easyformula_to_eval, listof_errors)
        Try
            VALORE_MIN_CALCOLATO = Val(trova)

        Catch ex2 As Exception

        End Try

        listof_errors = New List(Of String)

        trova = EvaluatorTest.Eval(easyformula_to_eval_maxline, listof_errors)

        Try
            VALORE_MAX_CALCOLATO = Val(trova)
        Catch ex2 As Exception

        End Try
        ' A decreasing formula such as "100-#B" gives a larger value at raw 0. The swap keeps
        ' MinEdit at or below maxedit, and it also makes G1 non-negative.
        If VALORE_MAX_CALCOLATO < VALORE_MIN_CALCOLATO Then
            swap(VALORE_MAX_CALCOLATO, VALORE_MIN_CALCOLATO)
        End If
        maxedit = VALORE_MAX_CALCOLATO
        MinEdit = VALORE_MIN_CALCOLATO
        ' With G2 = 0 and O2 = 1, the value is raw × G1 + O1, spread over maxbyte steps. Example:
        ' for 1 byte, bounds 0 and 127.5 give G1 = 0.5, so raw 200 maps to 100.
        G1 = (VALORE_MAX_CALCOLATO - VALORE_MIN_CALCOLATO) / maxbyte 'la pendenza da min a max è la stessa (simmetria)
        O1 = VALORE_MIN_CALCOLATO

        G2 = 0 'la pendenza della retta y = 0 è nulla, per cui G2 va azzerato
        O2 = 1
        Return True
    End Function


    ''' <summary>
    ''' Collects the variables referenced by the formulas of one calibration type. For each {name}
    ''' in any formula row of that type, the CalibrationValues row with the same FactoryName is
    ''' copied into the dictionary under that name. The dictionary is always replaced by a new
    ''' instance, so a missing CalibrationFormulas table leaves it empty. The Formula column must
    ''' not be null for any matching row.
    ''' </summary>
    Sub RicavaVariabiliFormule(DeviceDataSet As DataSet, ByRef ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), CalibrationTypeID As String)
        Dim istart As Integer
        Dim ilen As Integer
        Dim nxar As String
        Dim stringatemp As String
        Dim wherestringa As String
        Dim trovati() As DataRow
        ListaVariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
        If DeviceDataSet.Tables.Contains("CalibrationFormulas") Then
            trovati = DeviceDataSet.Tables("CalibrationFormulas").Select("(CalibrationTypeID='" & CalibrationTypeID & "')")
            For icalf As Integer = 0 To trovati.Length - 1
                stringatemp = CStr(trovati(icalf)("Formula"))
                istart = 0
                ilen = 0


                While InStr(stringatemp, "{") > 0 And (InStr(stringatemp, "}") > InStr(stringatemp, "{"))
                    nxar = ""
                    EstrapolaStringaFraDelimitatori(1, stringatemp, ("{"), ("}"), nxar, istart, ilen, False)
                    If Not ListaVariabiliFormule.ContainsKey(nxar) Then
                        wherestringa = "(CalibrationTypeID='" & CalibrationTypeID & "') AND (FactoryName='" & nxar & "')"
                        ' The CalibrationValues table is assumed to exist whenever
                        ' CalibrationFormulas does. A name with zero or several matches is not
                        ' added, and GetFormulaScaling later returns False for it.
                        Dim trovatoliste() As DataRow = DeviceDataSet.Tables("CalibrationValues").Select(wherestringa)
                        If trovatoliste.Length = 1 Then
                            Dim tempcalibvar As New CalibrationValueStructureAndContent
                            ' NewRow gives a row with the table's columns that is never added to
                            ' the table. Copying the cloned ItemArray into it means edits to the
                            ' variable's row do not alter the DataSet.
                            Dim falseValueRow As DataRow = DeviceDataSet.Tables("CalibrationValues").NewRow
                            falseValueRow.ItemArray = trovatoliste(0).ItemArray.Clone
                            tempcalibvar.Valuerow = falseValueRow
                            ListaVariabiliFormule.Add(nxar, tempcalibvar)
                        End If
                    End If
                    ' Removing the placeholder from the working copy ensures the loop advances
                    ' even when the name was unmatched or already collected.
                    stringatemp = Replace(stringatemp, "{" & nxar & "}", "")
                End While
            Next
        End If

    End Sub
    Public Function ContenutoCampoStpp(ContenutoCampoStppVar As String) As String
        'Ritorna il contenuto del campo spp fornito in ingresso, se questo è vuoto, lo setta a un valore
        ' sensato di default
        If ContenutoCampoStppVar <> "" Then
            Return ContenutoCampoStppVar
        Else
            Return "*133"
        End If

    End Function
    ''' <summary>
    ''' Returns 256^n − 1, for example 255 for n = 1 and 65535 for n = 2. From n = 8 upward the
    ''' power exceeds the Long range, the conversion throws, and the catch returns 4294967295.
    ''' </summary>
    Function MAXBYTEWORD(ByVal BytesSingolaVar As Byte) As Long
        Try
            MAXBYTEWORD = 256 ^ BytesSingolaVar - 1

        Catch ex As Exception
            MAXBYTEWORD = 4294967295
        End Try
    End Function
#End Region 'done

#Region "CustomConversion & CalibrationVariables and ScalingElements Handling Functions"

    ''' <summary>
    ''' Parses one descriptor line into row INDICE_riga. The first character marks the row as
    ''' absolute ("@") or relative, and the first two characters are always skipped. Next comes a
    ''' 20-character name column, followed by space-separated fields. For example, "@ " + "RPM"
    ''' padded to 20 + "3 0.5 -10 0 2 T1 0 8000" gives VarName RPM, ParaDes0 3, ParaDes1 0.5,
    ''' ParaDes2 −10, ParaDes3 0, ParaDes4 2, factory name T1, MinEdit 0, MaxEdit 8000 and
    ''' MinMaxEditflag True.
    ''' </summary>
    Public Sub LEGGI_RIGA_DESCRITTORE_SU_FILE(Kappa As String, INDICE_riga As Integer, Oggetto As OggettoDescrittoreClass)
        'the function splits the string to its various substring depending on its type
        ' First Case is '@absolutedes4replace'
        ' Second Case is ' replaceorsuchenlapalabra
        Dim Stringona As String = ""
        Dim MinusFlag As Boolean
        Dim MaxPlusFlag As Boolean
        With Oggetto
            '*1 = '@absolutedes4replace' case
            If Left(Kappa, 1) = "@" Then
                .riga(INDICE_riga).Assoluto = True
            Else
                .riga(INDICE_riga).Assoluto = False
            End If
            ' Two characters are dropped whether or not the line starts with "@", so relative
            ' lines also need a two-character prefix. A line of two characters or fewer yields an
            ' empty remainder, and every numeric field then reads 0.
            If Len(Kappa) > 2 Then
                Stringona = Right(Kappa, Len(Kappa) - 2)
            Else
                Stringona = ""
            End If
            'anyway right now I got a string containing VarName, ParaDes from fields separated  by multiple spaces


            Dim Stringacoda() As String = Split(Stringona, " ")


            ' A first word of 20 characters or fewer means the name is the whole fixed
            ' 20-character column, so a name with inner spaces such as "ENG SPEED" survives, and
            ' the rest starts after column 20. A longer first word is taken whole as the name, and
            ' the rest starts right after it.
            If Len(Stringacoda(0)) <= 20 Then
                .riga(INDICE_riga).VarName = Trim(Mid(Stringona, 1, 20))
                If Len(Stringona) > 20 Then
                    Stringona = Trim(Right(Stringona, Len(Stringona) - 20))
                Else
                    Stringona = ""
                End If
            Else
                .riga(INDICE_riga).VarName = Stringacoda(0)
                If Len(Stringona) > Len(Stringacoda(0)) Then
                    Stringona = Trim(Right(Stringona, Len(Stringona) - Len(Stringacoda(0))))
                Else
                    Stringona = ""
                End If
            End If
            .riga(INDICE_riga).VarName = .riga(INDICE_riga).VarName.Replace(" ", "_")
            ' Runs of spaces are collapsed so Split returns one entry per field. Val turns any
            ' non-numeric entry into 0 rather than failing.
            Do
                Stringona = Stringona.Replace("  ", " ")
            Loop While Stringona.Contains("  ")
            Stringacoda = Split(Stringona, " ")
            'Stringacoda contiene tutte le varie parti separate da Spazi
            If Stringacoda.Length >= 1 Then
                .riga(INDICE_riga).TMP_PRO_DES_ParaDes0 = CInt(Val(Stringacoda(0)))
            End If
            If Stringacoda.Length >= 2 Then
                .riga(INDICE_riga).ParaDes1 = CDbl(Val(Stringacoda(1)))
            End If
            If Stringacoda.Length >= 3 Then
                .riga(INDICE_riga).ParaDes2 = CDbl(Val(Stringacoda(2)))
            End If
            If Stringacoda.Length >= 4 Then
                .riga(INDICE_riga).ParaDes3 = CDbl(Val(Stringacoda(3)))
            End If
            If Stringacoda.Length >= 5 Then
                .riga(INDICE_riga).ParaDes4 = CDbl(Val(Stringacoda(4)))
            End If


            ' Only relative rows copy ParaDes4 into Tipo_di_aggancio_al_limite. Absolute rows keep
            ' whatever value the row already held.
            If .riga(INDICE_riga).Assoluto Then

            Else
                .riga(INDICE_riga).Tipo_di_aggancio_al_limite = .riga(INDICE_riga).ParaDes4
            End If
            ' With six or more fields, a non-blank sixth field sets the factory name and a blank
            ' one leaves it unchanged. With fewer fields the name is cleared.
            If Stringacoda.Length >= 6 Then
                If Trim(Stringacoda(5)) <> "" Then
                    .riga(INDICE_riga).StatTabOFactoryName = Stringacoda(5)

                End If

            Else
                .riga(INDICE_riga).StatTabOFactoryName = ""
            End If
            ' MinEdit and MaxEdit are stored whenever their field is present. MinMaxEditflag
            ' becomes True only when both are present. The two flags are locals, so they start
            ' False on every call.
            If Stringacoda.Length >= 7 AndAlso Trim(Stringacoda(6)) <> "" Then
                .riga(INDICE_riga).MinEdit = CDbl(Val(Stringacoda(6)))
                MinusFlag = True
            End If
            If Stringacoda.Length >= 8 AndAlso Trim(Stringacoda(7)) <> "" Then
                .riga(INDICE_riga).MaxEdit = CDbl(Val(Stringacoda(7)))
                MaxPlusFlag = True
            End If
            .riga(INDICE_riga).MinMaxEditflag = MinusFlag And MaxPlusFlag
        End With
    End Sub

#End Region 'Moved and Revamped 7 Marzo 2018

    ''' <summary>
    ''' Makes sure the DataSet has a Microchip table with the MC_LSBMSB and
    ''' MC_ForceTSAddressToMSBLSB boolean columns and a first row with non-null values, adding False
    ''' wherever something is missing. It returns True only when nothing had to be added. The
    ''' DataSet is modified in place, and only row 0 is checked.
    ''' </summary>
    Public Function Verifica_LSBMSB(ByRef localdataset As DataSet) As Boolean
        'funzione che verifica la presenza della tabella dei microcontrollori e del corrispondente record per la gestione della modifica del valore di memoria
        'assicurandosi in particolare che se la tabella e il campo LSBMSB non esistono, vengano creati con valori standard di default (LSBMSB=false)
        Dim flag_metadata_corretti As Boolean
        flag_metadata_corretti = True
        If Not localdataset.Tables.Contains("Microchip") Then
            localdataset.Tables.Add("Microchip")
            flag_metadata_corretti = False
        End If
        Dim microchipTable As DataTable = localdataset.Tables("Microchip")

        If Not microchipTable.Columns.Contains("MC_LSBMSB") Then
            microchipTable.Columns.Add("MC_LSBMSB", Type.GetType("System.Boolean"))
            flag_metadata_corretti = False

        End If
        If Not microchipTable.Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
            microchipTable.Columns.Add("MC_ForceTSAddressToMSBLSB", Type.GetType("System.Boolean"))
            flag_metadata_corretti = False

        End If
        Dim primoarow As DataRow
        If microchipTable.Rows.Count = 0 Then
            primoarow = microchipTable.Rows.Add
            primoarow("MC_LSBMSB") = False
            primoarow("MC_ForceTSAddressToMSBLSB") = False
            flag_metadata_corretti = False
        End If
        primoarow = microchipTable.Rows(0)
        If IsDBNull(primoarow("MC_LSBMSB")) Then
            primoarow("MC_LSBMSB") = False
            flag_metadata_corretti = False
        End If
        If IsDBNull(primoarow("MC_ForceTSAddressToMSBLSB")) Then
            primoarow("MC_ForceTSAddressToMSBLSB") = False
            flag_metadata_corretti = False
        End If


        Return flag_metadata_corretti
    End Function

    ''' <summary>
    ''' Accepts numeric text for a whole number of 0 or more. "12" gives True, "-3" gives False, and
    ''' "1.5" gives False because Val gives 1.5 while CLng rounds it to 2.
    ''' </summary>
    Public Function IsLegalTs(riferimento As String) As Boolean
        If IsNumeric(riferimento) AndAlso Val(riferimento) >= 0 Then
            Return Val(riferimento) = CLng(riferimento)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a number format from the byte count. Float variables (ELFVarType 3 with conversion
    ''' type 0) get six decimals when 4 or 8 bytes wide, or "0" otherwise. Other variables get a "0"
    ''' left-padded with "#" to a digit count that depends on the conversion type. For example, 2
    ''' bytes with type 0 gives 5 digits, "####0". A conversion type not listed leaves cifre at 0,
    ''' and PadLeft then returns "0".
    ''' </summary>
    Public Function DeterminaFormatDefaultCanale(ELFVarType As Byte, CustomConversionANDType As Integer, NByte As Integer) As String
        Dim cifre As Integer
        Dim formatobase As String = "0"
        If ELFVarType = 3 And CustomConversionANDType = 0 Then
            Select Case NByte
                Case 4
                    Return "#0.000000"
                Case 8
                    Return "#0.000000"
                Case Else
                    Return formatobase
            End Select
        End If
        If IsSigned(CustomConversionANDType) Then
            cifre = NByte * 2 + 1
        Else
            Select Case CustomConversionANDType
                Case 0
                    cifre = NByte * 2 + 1
                Case 512, 1280
                    cifre = NByte * 2 + 2
                Case 768
                    cifre = NByte * 10
                Case 1024
                    cifre = NByte
            End Select
        End If
        Return formatobase.PadLeft(cifre, "#"c)
    End Function

    ''' <summary>
    ''' Same scheme keyed by variable type. Type 6 or 50 uses NByte digits, so 2 bytes gives "#0".
    ''' Every other type uses 2·NByte + 1 digits, so 2 bytes gives "####0". Float variables of 4 or
    ''' 8 bytes get "#0.000000".
    ''' </summary>
    Public Function DeterminaFormatDefaultVarCalibrazione(TipoVAriabile As Integer, ELFVartype As Byte, NByte As Integer) As String
        Dim formatobase As String = "0"
        Dim cifre As Integer
        If ELFVartype = 3 Then
            Select Case NByte
                Case 4
                    Return "#0.000000"
                Case 8
                    Return "#0.000000"
                Case Else
                    Return formatobase
            End Select
        End If
        Select Case TipoVAriabile
            Case 6, 50
                cifre = NByte
            Case Else
                cifre = NByte * 2 + 1
        End Select
        Return formatobase.PadLeft(cifre, "#"c)
    End Function

    ''' <summary>
    ''' Folds a signed raw value into its unsigned two's-complement form by adding the range size,
    ''' then clamps the result to 0 through ULong.MaxValue. With a range of 256, −1 becomes 255 and
    ''' −128 becomes 128. When signed is False, any negative value becomes 0.
    ''' </summary>
    Public Function ForcePositiveAbsolute(signedbin As Double, maxbinassoluto As ULong, signed As Boolean) As ULong
        If signed AndAlso signedbin < 0 Then
            signedbin += maxbinassoluto
        End If
        If signedbin < 0 Then
            signedbin = 0
        ElseIf signedbin > ULong.MaxValue Then
            signedbin = ULong.MaxValue
        End If
        Return CULng(signedbin)
    End Function

    ''' <summary>
    ''' Only widths of 1, 2 and 4 bytes are converted, using a range of 256^bytes. Every other width
    ''' returns 0.
    ''' </summary>
    Public Function ForcePositive(signedbin As Double, bytes As Integer, signed As Boolean) As ULong
        Select Case bytes
            Case 1, 2, 4
                Return ForcePositiveAbsolute(signedbin, CULng(256 ^ bytes), signed)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Inverse of the fold above: an unsigned raw value above half the range minus one is shifted
    ''' down by the whole range. With one signed byte, 200 becomes 200 − 256 = −56, while 127 stays
    ''' 127.
    ''' </summary>
    Public Function Segnato(unsignedbin As Double, nbyte As Integer, Signed As Boolean) As Double
        Dim valore As Double = unsignedbin
        If Signed AndAlso valore > 256 ^ nbyte / 2 - 1 Then
            valore -= 256 ^ nbyte
        End If
        Return valore
    End Function

    ''' <summary>
    ''' Raw to engineering value. The raw value is first read as signed when requested, for example
    ''' 255 with a range of 256 becomes −1. Then (v·G1 + O1)/(v·G2 + O2) is applied, so with G1 0.5,
    ''' O1 10, G2 0 and O2 1 the result is 9.5. A zero denominator returns +∞ when the numerator is
    ''' zero or positive, and −∞ otherwise. A range above 2^32 returns 0.
    ''' </summary>
    Public Function Bintoing_X_Absolute(valorebin_positivo As ULong, G1 As Double, O1 As Double, G2 As Double, O2 As Double, MaxBinAssoluto As ULong, Signed As Boolean) As Double
        If MaxBinAssoluto > 4294967296 Then
            Return 0
        End If
        Dim valore As Double = valorebin_positivo
        If Signed AndAlso valore > MaxBinAssoluto / 2 - 1 Then
            valore -= MaxBinAssoluto
        End If
        Dim denominatore As Double = valore * G2 + O2
        If denominatore = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Double.PositiveInfinity
            Else
                Return Double.NegativeInfinity
            End If
        Else
            Return (valore * G1 + O1) / denominatore
        End If
    End Function

    ''' <summary>
    ''' Same conversion with the range taken as 256^Nbyte. Widths above 4 bytes return 0.
    ''' </summary>
    Public Function Bintoing_X(valorebin_positivo As ULong, G1 As Double, O1 As Double, G2 As Double, O2 As Double, Nbyte As Integer, Signed As Boolean) As Double
        If Nbyte > 4 Then
            Return 0
        End If
        Dim valore As Double = valorebin_positivo
        If Signed AndAlso valore > 256 ^ Nbyte / 2 - 1 Then
            valore -= 256 ^ Nbyte
        End If
        Dim denominatore As Double = valore * G2 + O2
        If denominatore = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Double.PositiveInfinity
            Else
                Return Double.NegativeInfinity
            End If
        Else
            Return (valore * G1 + O1) / denominatore
        End If
    End Function

    ''' <summary>
    ''' Applies the scaling model to a value that is already in engineering units. A zero
    ''' denominator returns Double.MaxValue or Double.MinValue, which are finite, so callers testing
    ''' IsInfinity treat them as real samples. Overflow in the arithmetic can still produce an
    ''' infinity.
    ''' </summary>
    Public Function IngOrigToScaledIng_X_Double(valore As Double, G1 As Double, O1 As Double, G2 As Double, O2 As Double) As Double
        Dim denominatore As Double = valore * G2 + O2
        If denominatore = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Double.MaxValue
            Else
                Return Double.MinValue
            End If
        Else
            Return (valore * G1 + O1) / denominatore
        End If
    End Function

    ''' <summary>
    ''' Single-precision variant. valore·G2 is computed in Double and only the quotient is narrowed
    ''' with CSng, so a quotient beyond the Single range becomes an infinity.
    ''' </summary>
    Public Function IngOrigToScaledIng_X_Single(valore As Single, G1 As Double, O1 As Double, G2 As Double, O2 As Double) As Single
        Dim denominatore As Double = valore * G2 + O2
        If denominatore = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Single.MaxValue
            Else
                Return Single.MinValue
            End If
        Else
            Return CSng((valore * G1 + O1) / denominatore)
        End If
    End Function

    ''' <summary>
    ''' Engineering value to signed raw value. Solving v = (r·G1 + O1)/(r·G2 + O2) for r gives r =
    ''' (v·O2 − O1)/(G1 − v·G2). The result is clamped to the signed or unsigned range of Nbyte
    ''' bytes, and RicondottoForzatamenteNeiLimiti is set whenever a clamp or the degenerate case
    ''' applies. Example: 1 signed byte with G1 0.5, O1 10, G2 0, O2 1 maps v = 9.5 to r = −0.5/0.5
    ''' = −1. Widths above 4 bytes return 0.
    ''' </summary>
    Public Function Ingtobin_X_Segnato(valoreing As Double, G1 As Double, O1 As Double, G2 As Double, O2 As Double, Nbyte As Integer, Signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Long
        If Nbyte > 4 Then
            Return 0
        End If
        Dim minimo As Long = 0
        Dim massimo As Long = CLng(256 ^ Nbyte - 1)
        If Signed Then
            minimo = 0 - CLng(256 ^ Nbyte / 2)
            massimo = 0 - minimo - 1
        End If
        RicondottoForzatamenteNeiLimiti = False
        ' When G1 − v·G2 is 0, no raw value produces v, so the function returns the top of the
        ' range and flags the clamp.
        If G1 - valoreing * G2 = 0 Then
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End If
        Dim valorecalcolato As Double
        Try
            valorecalcolato = (valoreing * O2 - O1) / (G1 - valoreing * G2)
        Catch ex As Exception
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End Try
        If Signed AndAlso valorecalcolato > 256 ^ Nbyte / 2 - 1 Then
            valorecalcolato = 256 ^ Nbyte / 2 - 1
            RicondottoForzatamenteNeiLimiti = True
        End If
        ' For one signed byte the limits are −128 and 127. A computed −200 becomes −128 and 300
        ' becomes 127, each setting the flag.
        If valorecalcolato < minimo Then
            valorecalcolato = minimo
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valorecalcolato > massimo Then
            valorecalcolato = massimo
            RicondottoForzatamenteNeiLimiti = True
        End If
        Dim risultato As Long = 0
        Try
            ' CLng rounds halves to the nearest even number, so 2.5 becomes 2 and 3.5 becomes 4.
            risultato = CLng(valorecalcolato)
        Catch ex As Exception
        End Try
        Return risultato
    End Function

    ''' <summary>
    ''' Same inversion with an explicit range size, returning the unsigned raw form. A signed result
    ''' is first clamped to −range/2 through range/2 − 1 and then folded, so −1 with a range of 256
    ''' becomes 255. A range above 2^32 returns 0.
    ''' </summary>
    Public Function Ingtobin_X_Absolute(valoreing As Double, G1 As Double, O1 As Double, G2 As Double, O2 As Double, MaxBinAssoluto As ULong, Signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As ULong
        If MaxBinAssoluto > 4294967296 Then
            Return 0
        End If
        Dim massimo As ULong = CULng(MaxBinAssoluto - 1)
        RicondottoForzatamenteNeiLimiti = False
        If G1 - valoreing * G2 = 0 Then
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End If
        Dim valorecalcolato As Double
        Try
            valorecalcolato = (valoreing * O2 - O1) / (G1 - valoreing * G2)
        Catch ex As Exception
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End Try
        If Signed Then
            If valorecalcolato > MaxBinAssoluto / 2 - 1 Then
                valorecalcolato = MaxBinAssoluto / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valorecalcolato < -(MaxBinAssoluto / 2) Then
                valorecalcolato = -(MaxBinAssoluto / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valorecalcolato < 0 Then
                valorecalcolato += MaxBinAssoluto
            End If
        End If
        If valorecalcolato < 0 Then
            valorecalcolato = 0
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valorecalcolato > massimo Then
            valorecalcolato = massimo
            RicondottoForzatamenteNeiLimiti = True
        End If
        Dim risultato As ULong = 0
        Try
            risultato = CULng(valorecalcolato)
        Catch ex As Exception
        End Try
        Return risultato
    End Function

    ''' <summary>
    ''' Inverts the scaling model for values without a binary range and clamps the result to the
    ''' Double range. When G1 − v·G2 is 0, the sign of v·O2 − O1 picks Double.MaxValue (positive) or
    ''' Double.MinValue (zero or negative). This function only ever sets
    ''' RicondottoForzatamenteNeiLimiti to True, and otherwise leaves it as the caller passed it.
    ''' </summary>
    Public Function IngToIng_Scaled_to_Orig_X_Double(valoreing As Double, G1 As Double, O1 As Double, G2 As Double, O2 As Double, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Double
        Dim risultato As Double
        Dim massimo As Double = Double.MaxValue
        Dim minimo As Double = Double.MinValue
        If G1 - valoreing * G2 = 0 Then
            If valoreing * O2 - O1 > 0 Then
                risultato = massimo
            Else
                risultato = minimo
            End If
            RicondottoForzatamenteNeiLimiti = True
        Else
            Try
                risultato = (valoreing * O2 - O1) / (G1 - valoreing * G2)
            Catch ex As Exception
                risultato = massimo
                RicondottoForzatamenteNeiLimiti = True
                Return risultato
            End Try
            If risultato > massimo Then
                risultato = massimo
                RicondottoForzatamenteNeiLimiti = True
            ElseIf risultato < minimo Then
                risultato = minimo
                RicondottoForzatamenteNeiLimiti = True
            End If
        End If
        Return risultato
    End Function

    ''' <summary>
    ''' Single-precision counterpart of the Double inversion above, with the same degenerate case
    ''' and the same flag behaviour, clamped to the Single range.
    ''' </summary>
    Public Function IngToIng_Scaled_to_Orig_X_Single(valoreing As Single, G1 As Double, O1 As Double, G2 As Double, O2 As Double, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As Single
        Dim risultato As Single
        Dim massimo As Single = Single.MaxValue
        Dim minimo As Single = Single.MinValue
        If G1 - valoreing * G2 = 0 Then
            If valoreing * O2 - O1 > 0 Then
                risultato = massimo
            Else
                risultato = minimo
            End If
            RicondottoForzatamenteNeiLimiti = True
        Else
            Try
                risultato = CSng((valoreing * O2 - O1) / (G1 - valoreing * G2))
            Catch ex As Exception
                risultato = massimo
                RicondottoForzatamenteNeiLimiti = True
                Return risultato
            End Try
            ' CSng turns a Double beyond the Single range into an infinity. This test clamps the
            ' positive one to Single.MaxValue and the negative one to Single.MinValue.
            If risultato > massimo Then
                risultato = massimo
                RicondottoForzatamenteNeiLimiti = True
            ElseIf risultato < minimo Then
                risultato = minimo
                RicondottoForzatamenteNeiLimiti = True
            End If
        End If
        Return risultato
    End Function

    ''' <summary>
    ''' Integer power limited to exponents up to 8. An exponent of 0 is treated as 1, so SafePot(b,
    ''' 0) returns b. An exponent above 8 returns the base itself, so SafePot(2, 10) gives 2, while
    ''' SafePot(16, 3) gives 4096. A result that overflows Long, such as 256^8, falls into the catch
    ''' and also returns the base.
    ''' </summary>
    Public Function SafePot(BASE As Short, esponente As Short) As Long
        If esponente = 0 Then
            esponente = 1
        End If
        If esponente <= 8 Then
            Try
                SafePot = CLng(CLng(BASE) ^ CLng(esponente))
            Catch ex As Exception
                SuperDebugPrint("catch")
                SafePot = BASE
            End Try
        Else
            SafePot = BASE
        End If
    End Function

    ''' <summary>
    ''' Same inversion as Ingtobin_X_Absolute, with the range taken as 256^Nbyte. A signed result is
    ''' clamped to ±half the range and then folded into the unsigned form, so for 2 signed bytes −1
    ''' becomes 65535. Widths above 4 bytes return 0.
    ''' </summary>
    Public Function Ingtobin_X(valoreing As Double, G1 As Double, O1 As Double, G2 As Double, O2 As Double, Nbyte As Integer, Signed As Boolean, Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False) As ULong
        If Nbyte > 4 Then
            Return 0
        End If
        Dim massimo As ULong = CULng(256 ^ Nbyte - 1)
        RicondottoForzatamenteNeiLimiti = False
        If G1 - valoreing * G2 = 0 Then
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End If
        Dim valorecalcolato As Double
        Try
            valorecalcolato = (valoreing * O2 - O1) / (G1 - valoreing * G2)
        Catch ex As Exception
            RicondottoForzatamenteNeiLimiti = True
            Return massimo
        End Try
        If Signed Then
            If valorecalcolato > 256 ^ Nbyte / 2 - 1 Then
                valorecalcolato = 256 ^ Nbyte / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valorecalcolato < -(256 ^ Nbyte / 2) Then
                valorecalcolato = -(256 ^ Nbyte / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If valorecalcolato < 0 Then
                valorecalcolato += 256 ^ Nbyte
            End If
        End If
        If valorecalcolato < 0 Then
            valorecalcolato = 0
            RicondottoForzatamenteNeiLimiti = True
        ElseIf valorecalcolato > massimo Then
            valorecalcolato = massimo
            RicondottoForzatamenteNeiLimiti = True
        End If
        Dim risultato As ULong = 0
        Try
            risultato = CULng(valorecalcolato)
        Catch ex As Exception
        End Try
        Return risultato
    End Function

    ''' <summary>
    ''' Reinterprets an unsigned raw value as signed when requested. For 2 signed bytes, 65535
    ''' becomes −1 and 32767 stays 32767. Widths above 4 bytes are returned unchanged.
    ''' </summary>
    Public Function SegnaBinario(valore As Long, Nbyte As Integer, Signed As Boolean) As Long
        If Nbyte > 4 Then
            Return valore
        End If
        If Signed Then
            Dim minimo As Long = 0 - CLng(256 ^ Nbyte / 2)
            Dim massimo As Long = 0 - minimo - 1
            If valore > massimo Then
                valore = valore - CLng(256 ^ Nbyte)
            End If
        End If
        Return valore
    End Function

    ''' <summary>
    ''' Same reinterpretation, with the width and the signed flag taken from the descriptor object.
    ''' </summary>
    Public Function SegnaBinario(valore As Long, oggetto As OggettoDescrittoreClass) As Long
        If oggetto.BytesSingolaVar > 4 Then
            Return valore
        End If
        If oggetto.Signed Then
            Dim minimo As Long = 0 - CLng(256 ^ oggetto.BytesSingolaVar / 2)
            Dim massimo As Long = 0 - minimo - 1
            If valore > massimo Then
                valore = valore - CLng(256 ^ oggetto.BytesSingolaVar)
            End If
        End If
        Return valore
    End Function

    ''' <summary>
    ''' A conversion type counts as signed when it lies within 1 of CST_CONVERSION_ANDTYPE_signed,
    ''' so that constant and its two neighbours all qualify.
    ''' </summary>
    Public Function IsSigned(ConversionANDType As Integer) As Boolean
        Return Math.Abs(ConversionANDType - CST_CONVERSION_ANDTYPE_signed) <= 1
    End Function

    ''' <summary>
    ''' Type code 3 is the same code the two format functions above treat as floating point.
    ''' </summary>
    Public Function IsFloat(ELVENOVarType As Byte) As Boolean
        Return ELVENOVarType = 3
    End Function

    ''' <summary>
    ''' Engineering range reachable by a 4-byte or 8-byte float scaled by the model. It samples the
    ''' pole (where v·G2 + O2 = 0) and its neighbours, then both ends of the float range, falling
    ''' back one step inward when an end gives an infinity. Any other width gives 0 and 0.
    ''' </summary>
    Public Sub MinMaxIngCalcolato_float(FileDescG1 As Double, FileDescO1 As Double, FileDescG2 As Double, FileDescO2 As Double, BytesIn As Integer, ByRef MinimoCalcolato As Double, ByRef MassimoCalcolato As Double)
        Dim calcolato As Boolean
        Dim valore As Double
        Dim minimoAmmesso As Double
        Dim massimoAmmesso As Double
        ' The running minimum starts at the largest value and the running maximum at the smallest,
        ' so the first finite sample sets both.
        Select Case BytesIn
            Case 4
                minimoAmmesso = Single.MinValue
                massimoAmmesso = Single.MaxValue
                MinimoCalcolato = Single.MaxValue
                MassimoCalcolato = Single.MinValue
            Case 8
                minimoAmmesso = Double.MinValue
                massimoAmmesso = Double.MaxValue
                MinimoCalcolato = Double.MaxValue
                MassimoCalcolato = Double.MinValue
            Case Else
                minimoAmmesso = 0
                massimoAmmesso = 0
                MinimoCalcolato = 0
                MassimoCalcolato = 0
        End Select
        Dim polo As Double
        If FileDescG2 <> 0 Then
            Try
                ' The pole −O2/G2 is rounded to a whole number. For example, G2 = 1 and O2 = −10
                ' gives pole 10, and samples at 9, 10 and 11. The neighbours give the largest
                ' magnitudes on either side of the pole. An overflowing CLng lands in the catch
                ' and skips only the pole step.
                polo = CLng(-FileDescO2 / FileDescG2)
                If polo >= minimoAmmesso And polo <= massimoAmmesso Then
                    Select Case BytesIn
                        Case 4
                            valore = IngOrigToScaledIng_X_Single(CSng(polo), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                        Case 8
                            valore = IngOrigToScaledIng_X_Double(polo, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                    End Select
                    If Not Double.IsInfinity(valore) Then
                        If valore < MinimoCalcolato Then MinimoCalcolato = valore
                        If valore > MassimoCalcolato Then MassimoCalcolato = valore
                        calcolato = True
                    End If
                    If polo - 1 >= minimoAmmesso Then
                        Select Case BytesIn
                            Case 4
                                valore = IngOrigToScaledIng_X_Single(CSng(polo - 1), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                            Case 8
                                valore = IngOrigToScaledIng_X_Double(polo - 1, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                        End Select
                        If Not Double.IsInfinity(valore) Then
                            If valore < MinimoCalcolato Then MinimoCalcolato = valore
                            If valore > MassimoCalcolato Then MassimoCalcolato = valore
                            calcolato = True
                        End If
                    End If
                    If polo + 1 <= massimoAmmesso Then
                        Select Case BytesIn
                            Case 4
                                valore = IngOrigToScaledIng_X_Single(CSng(polo + 1), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                            Case 8
                                valore = IngOrigToScaledIng_X_Double(polo + 1, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                        End Select
                        If Not Double.IsInfinity(valore) Then
                            If valore < MinimoCalcolato Then MinimoCalcolato = valore
                            If valore > MassimoCalcolato Then MassimoCalcolato = valore
                            calcolato = True
                        End If
                    End If
                End If
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If
        ' An infinity at an end of the range comes from overflow, for example Double.MinValue
        ' times a gain of 2. In that case the value one step inward is tried instead.
        Select Case BytesIn
            Case 4
                valore = IngOrigToScaledIng_X_Single(CSng(minimoAmmesso), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
            Case 8
                valore = IngOrigToScaledIng_X_Double(minimoAmmesso, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
        End Select
        If Not Double.IsInfinity(valore) Then
            If valore < MinimoCalcolato Then MinimoCalcolato = valore
            If valore > MassimoCalcolato Then MassimoCalcolato = valore
            calcolato = True
        Else
            Select Case BytesIn
                Case 4
                    valore = IngOrigToScaledIng_X_Single(CSng(minimoAmmesso + 1), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                Case 8
                    valore = IngOrigToScaledIng_X_Double(minimoAmmesso + 1, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
            End Select
            If Not Double.IsInfinity(valore) Then
                If valore < MinimoCalcolato Then MinimoCalcolato = valore
                If valore > MassimoCalcolato Then MassimoCalcolato = valore
                calcolato = True
            Else
                ' When both tries overflow, the sign of the infinity decides the result: −∞ pins
                ' the minimum to the lowest allowed float, and +∞ pins the maximum to the highest.
                If valore < minimoAmmesso Then MinimoCalcolato = minimoAmmesso
                If valore > minimoAmmesso Then MassimoCalcolato = massimoAmmesso
                calcolato = True
            End If
        End If
        Try
            Select Case BytesIn
                Case 4
                    valore = IngOrigToScaledIng_X_Single(CSng(massimoAmmesso), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                Case 8
                    valore = IngOrigToScaledIng_X_Double(massimoAmmesso, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
            End Select
            If Not Double.IsInfinity(valore) Then
                If valore < MinimoCalcolato Then MinimoCalcolato = valore
                If valore > MassimoCalcolato Then MassimoCalcolato = valore
                calcolato = True
            Else
                Try
                    Select Case BytesIn
                        Case 4
                            valore = IngOrigToScaledIng_X_Single(CSng(massimoAmmesso - 1), FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                        Case 8
                            valore = IngOrigToScaledIng_X_Double(massimoAmmesso - 1, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
                    End Select
                    If Not Double.IsInfinity(valore) Then
                        If valore < MinimoCalcolato Then MinimoCalcolato = valore
                        If valore > MassimoCalcolato Then MassimoCalcolato = valore
                        calcolato = True
                    Else
                        If valore < minimoAmmesso Then MinimoCalcolato = minimoAmmesso
                        If valore > minimoAmmesso Then MassimoCalcolato = massimoAmmesso
                        calcolato = True
                    End If
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    calcolato = False
                End Try
            End If
        Catch ex As Exception
            SuperDebugPrint("catch: " & ex.Message)
            MinimoCalcolato = 0
            MassimoCalcolato = 0
            calcolato = False
        End Try
        ' When no sample produced a usable value, the range is reported as 0 to 0.
        If Not calcolato Then
            MinimoCalcolato = 0
            MassimoCalcolato = 0
        End If
    End Sub

    ''' <summary>
    ''' Engineering range reachable over all raw values of the given width. It also returns, as
    ''' unsigned raw values, the inputs that produced the minimum and the maximum. Floats go to
    ''' MinMaxIngCalcolato_float. Integers up to 4 bytes, or up to BitIn bits when BitIn is set, are
    ''' sampled at the pole, at its neighbours and at both ends of the raw range.
    ''' </summary>
    Public Sub MinMaxIngCalcolato(FileDescG1 As Double, FileDescO1 As Double, FileDescG2 As Double, FileDescO2 As Double, BytesIn As Integer, BitIn As Byte, Signed As Boolean, Floatvalue As Boolean, ByRef MinimoCalcolato As Double, ByRef MassimoCalcolato As Double, Optional ByRef ValoreBinarioCorrispondenteAlMinimoCalcolato As ULong = 0UL, Optional ByRef ValoreBinarioCorrispondenteAlMassimoCalcolato As ULong = 0UL)
        If Floatvalue Then
            MinMaxIngCalcolato_float(FileDescG1, FileDescO1, FileDescG2, FileDescO2, BytesIn, MinimoCalcolato, MassimoCalcolato)
            Exit Sub
        End If
        ' And binds tighter than Or, so the test reads (G2 = 0 And O2 = 0) Or (4 < BytesIn < 8). A
        ' denominator that is zero for every raw value, or a width of 5 to 7 bytes, gives a range
        ' of 0 to 0.
        If FileDescG2 = 0 And FileDescO2 = 0 Or BytesIn > 4 And BytesIn < 8 Then
            MinimoCalcolato = 0
            MassimoCalcolato = 0
            Exit Sub
        End If
        Dim calcolato As Boolean
        ' For 8 bytes only the two ends of the Long or ULong range are mapped and then put in
        ' order. The pole is not sampled, and the two binary outputs keep the values passed in.
        If BytesIn = 8 Then
            If Signed Then
                MinimoCalcolato = Long.MinValue
                MassimoCalcolato = Long.MaxValue
            Else
                MinimoCalcolato = 0
                MassimoCalcolato = ULong.MaxValue
            End If
            MinimoCalcolato = IngOrigToScaledIng_X_Double(MinimoCalcolato, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
            MassimoCalcolato = IngOrigToScaledIng_X_Double(MassimoCalcolato, FileDescG1, FileDescO1, FileDescG2, FileDescO2)
            If MinimoCalcolato > MassimoCalcolato Then
                swap(MinimoCalcolato, MassimoCalcolato)
            End If
        Else
            MinimoCalcolato = Double.MaxValue
            MassimoCalcolato = Double.MinValue
            Dim minimoBin As Double
            Dim massimoBin As Double
            Dim valore As Double
            Dim maxBinAssoluto As ULong = 0
            ' A BitIn-bit field takes its range size from a string of BitIn "1" characters with a
            ' "b" suffix, which BIN_TO_ESA and ValEsa turn into a number before one is added.
            ' Without BitIn the size is 256^BytesIn, for example 65536 for 2 bytes.
            If BitIn > 0 Then
                Try
                    Dim maschera As String = ""
                    maschera = maschera.PadLeft(BitIn, "1"c) & "b"
                    maxBinAssoluto = CULng(ValEsa("0x" & BIN_TO_ESA(maschera)) + 1)
                Catch ex As Exception
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    Exit Sub
                End Try
            Else
                Try
                    maxBinAssoluto = CULng(256 ^ BytesIn)
                Catch ex As Exception
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    Exit Sub
                End Try
            End If
            ' For one byte the raw bounds are −128 to 127 when signed and 0 to 255 when unsigned.
            ' Sizes above 2^32, such as BitIn above 32, make Bintoing_X_Absolute return 0 for
            ' every sample.
            If Signed Then
                minimoBin = -(maxBinAssoluto / 2)
            Else
                minimoBin = 0
            End If
            massimoBin = CLng(minimoBin + maxBinAssoluto - 1)
            ' On each side of the pole, (r·G1 + O1)/(r·G2 + O2) is monotonic. Its extremes
            ' therefore lie at the raw range ends or beside the pole, and those are the only
            ' points sampled. Each sample is folded with ForcePositiveAbsolute before conversion,
            ' because Bintoing_X_Absolute unfolds signed values itself.
            If FileDescG2 <> 0 Then
                Try
                    Dim polo As Double = CLng(-FileDescO2 / FileDescG2)
                    If polo >= minimoBin And polo <= massimoBin Then
                        valore = Bintoing_X_Absolute(ForcePositiveAbsolute(polo, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
                        If Not Double.IsInfinity(valore) Then
                            If valore < MinimoCalcolato Then
                                MinimoCalcolato = valore
                                ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(polo, maxBinAssoluto, Signed)
                            End If
                            If valore > MassimoCalcolato Then
                                MassimoCalcolato = valore
                                ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(polo, maxBinAssoluto, Signed)
                            End If
                            calcolato = True
                        End If
                        If polo - 1 >= minimoBin Then
                            valore = Bintoing_X_Absolute(ForcePositiveAbsolute(polo - 1, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
                            If Not Double.IsInfinity(valore) Then
                                If valore < MinimoCalcolato Then
                                    MinimoCalcolato = valore
                                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(polo - 1, maxBinAssoluto, Signed)
                                End If
                                If valore > MassimoCalcolato Then
                                    MassimoCalcolato = valore
                                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(polo - 1, maxBinAssoluto, Signed)
                                End If
                                calcolato = True
                            End If
                        End If
                        If polo + 1 <= massimoBin Then
                            valore = Bintoing_X_Absolute(ForcePositiveAbsolute(polo + 1, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
                            If Not Double.IsInfinity(valore) Then
                                If valore < MinimoCalcolato Then
                                    MinimoCalcolato = valore
                                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(polo + 1, maxBinAssoluto, Signed)
                                End If
                                If valore > MassimoCalcolato Then
                                    MassimoCalcolato = valore
                                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(polo + 1, maxBinAssoluto, Signed)
                                End If
                                calcolato = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
            ' The lowest raw value is tried first, then the next one up if it gives an infinity.
            ' At the pole itself Bintoing_X_Absolute returns an infinity rather than a number.
            valore = Bintoing_X_Absolute(ForcePositiveAbsolute(minimoBin, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
            If Not Double.IsInfinity(valore) Then
                If valore < MinimoCalcolato Then
                    MinimoCalcolato = valore
                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(minimoBin, maxBinAssoluto, Signed)
                End If
                If valore > MassimoCalcolato Then
                    MassimoCalcolato = valore
                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(minimoBin, maxBinAssoluto, Signed)
                End If
                calcolato = True
            Else
                valore = Bintoing_X_Absolute(ForcePositiveAbsolute(minimoBin + 1, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
                If Not Double.IsInfinity(valore) Then
                    If valore < MinimoCalcolato Then
                        MinimoCalcolato = valore
                        ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(minimoBin + 1, maxBinAssoluto, Signed)
                    End If
                    If valore > MassimoCalcolato Then
                        MassimoCalcolato = valore
                        ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(minimoBin + 1, maxBinAssoluto, Signed)
                    End If
                    calcolato = True
                End If
            End If
            Try
                valore = Bintoing_X_Absolute(ForcePositiveAbsolute(massimoBin, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                MinimoCalcolato = 0
                MassimoCalcolato = 0
                calcolato = False
            End Try
            If Not Double.IsInfinity(valore) Then
                If valore < MinimoCalcolato Then
                    MinimoCalcolato = valore
                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(massimoBin, maxBinAssoluto, Signed)
                End If
                If valore > MassimoCalcolato Then
                    MassimoCalcolato = valore
                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(massimoBin, maxBinAssoluto, Signed)
                End If
                calcolato = True
            Else
                Try
                    valore = Bintoing_X_Absolute(ForcePositiveAbsolute(massimoBin - 1, maxBinAssoluto, Signed), FileDescG1, FileDescO1, FileDescG2, FileDescO2, maxBinAssoluto, Signed)
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    calcolato = False
                End Try
                If Not Double.IsInfinity(valore) Then
                    If valore < MinimoCalcolato Then
                        MinimoCalcolato = valore
                        ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(massimoBin - 1, maxBinAssoluto, Signed)
                    End If
                    If valore > MassimoCalcolato Then
                        MassimoCalcolato = valore
                        ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(massimoBin - 1, maxBinAssoluto, Signed)
                    End If
                    calcolato = True
                End If
            End If
            ' With no finite sample, both the range and the raw outputs are reset to 0.
            If Not calcolato Then
                MinimoCalcolato = 0
                MassimoCalcolato = 0
                ValoreBinarioCorrispondenteAlMinimoCalcolato = 0
                ValoreBinarioCorrispondenteAlMassimoCalcolato = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up G1, O1, G2 and O2 for a row. If the row has the scalingid column, its value is an
    ''' ID in the scaling table, and exactly one match is required. Zero or several matches return
    ''' False without trying the row's own columns. If the row lacks that column, the row's own G1
    ''' to O2 columns are used when all four exist.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRow, calibrationscalingtable As DataTable, scalingid As String, ByRef g1 As Double, ByRef o1 As Double, ByRef g2 As Double, ByRef o2 As Double) As Boolean
        If riga.Table.Columns.Contains(scalingid) Then
            Dim trovati() As DataRow = calibrationscalingtable.Select("ID = '" & CStr(riga(scalingid)) & "'")
            If trovati.Length = 1 Then
                g1 = CDbl(trovati(0)("G1"))
                o1 = CDbl(trovati(0)("O1"))
                g2 = CDbl(trovati(0)("G2"))
                o2 = CDbl(trovati(0)("O2"))
                Return True
            Else
                Return False
            End If
        ElseIf riga.Table.Columns.Contains("G1") And riga.Table.Columns.Contains("O1") And riga.Table.Columns.Contains("G2") And riga.Table.Columns.Contains("O2") Then
            g1 = CDbl(riga("G1"))
            o1 = CDbl(riga("O1"))
            g2 = CDbl(riga("G2"))
            o2 = CDbl(riga("O2"))
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' DataRowView variant. It tries the ID lookup first and falls back to the row's own G1 to O2
    ''' columns only when the lookup throws, for example when the column is missing. A lookup with
    ''' zero or several matches returns False. A Nothing table goes straight to the row's own
    ''' columns.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRowView, calibrationscalingtable As DataTable, scalingid As String, ByRef g1 As Double, ByRef o1 As Double, ByRef g2 As Double, ByRef o2 As Double) As Boolean
        If calibrationscalingtable IsNot Nothing Then
            Try
                Dim trovati() As DataRow = calibrationscalingtable.Select("ID = '" & CStr(riga(scalingid)) & "'")
                If trovati.Length = 1 Then
                    g1 = CDbl(trovati(0)("G1"))
                    o1 = CDbl(trovati(0)("O1"))
                    g2 = CDbl(trovati(0)("G2"))
                    o2 = CDbl(trovati(0)("O2"))
                    Return True
                End If
                Return False
            Catch ex As Exception
                Try
                    g1 = CDbl(riga("G1"))
                    o1 = CDbl(riga("O1"))
                    g2 = CDbl(riga("G2"))
                    o2 = CDbl(riga("O2"))
                    Return True
                Catch ex2 As Exception
                    Return False
                End Try
            End Try
        Else
            Try
                g1 = CDbl(riga("G1"))
                o1 = CDbl(riga("O1"))
                g2 = CDbl(riga("G2"))
                o2 = CDbl(riga("O2"))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' The arguments are passed on in GetMenuItem's order, with the language before the item ID.
    ''' </summary>
    Public Function VoceDiDatabaseMenu(db As DataSet, TABELLA As String, VOCE As String, LinguaSel As String, Optional arg() As String = Nothing) As String
        Return GetMenuItem(db, TABELLA, LinguaSel, VOCE, "", arg, False)
    End Function

    ''' <summary>
    ''' Sends WM_ECTDN_RESET_MAIN_DEVICE, with MSender and 1 as its arguments, to each of four
    ''' message-manager windows (device editor, display, calibration and programmer) that can be
    ''' found by name. On Error Resume Next makes a failure at any step move on to the next
    ''' statement, so every window is still tried.
    ''' </summary>
    Public Sub Reset_Main_Device_Request(MSender As Integer)
        On Error Resume Next
        Dim finestra As IntPtr = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_DEVICEEDITOR_MSG_MANAGER", True)
        If CInt(finestra) <> 0 Then
            SuperSendMessage(finestra, WM_ECTDN_RESET_MAIN_DEVICE, MSender, 1)
        End If
        finestra = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_DISPLAY_MSG_MANAGER", True)
        If CInt(finestra) <> 0 Then
            SuperSendMessage(finestra, WM_ECTDN_RESET_MAIN_DEVICE, MSender, 1)
        End If
        finestra = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", True)
        If CInt(finestra) <> 0 Then
            SuperSendMessage(finestra, WM_ECTDN_RESET_MAIN_DEVICE, MSender, 1)
        End If
        finestra = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER", True)
        If CInt(finestra) <> 0 Then
            SuperSendMessage(finestra, WM_ECTDN_RESET_MAIN_DEVICE, MSender, 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns the text in the column named lingua from the first row whose ID matches, falling
    ''' back to IDDefault when that is given. The text passes through DatoCondito with arg, then
    ''' doubled single quotes are collapsed to one. A missing table or row gives "". trovato is True
    ''' only when a row was found.
    ''' </summary>
    Public Function GetMenuItem(MenuDb As DataSet, tableName As String, lingua As String, ID As String, Optional IDDefault As String = "", Optional arg() As String = Nothing, Optional ByRef trovato As Boolean = False) As String
        trovato = False
        ' The DataTableCollection name indexer returns Nothing for an absent table, so this test
        ' avoids an exception.
        If MenuDb.Tables(tableName) Is Nothing Then
            Return ""
        Else
            Dim trovati() As DataRow = MenuDb.Tables(tableName).Select("ID = '" & ID & "'")
            If trovati.Length > 0 Then
                trovato = True
                Return DatoCondito(StringaNonNull(trovati(0)(lingua)), arg).Replace("''", "'")
            ElseIf IDDefault <> "" Then
                Dim trovatiDefault() As DataRow = MenuDb.Tables(tableName).Select("ID = '" & IDDefault & "'")
                If trovatiDefault.Length > 0 Then
                    trovato = True
                    Return DatoCondito(StringaNonNull(trovatiDefault(0)(lingua)), arg).Replace("''", "'")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End If
    End Function

    ''' <summary>
    ''' Among same-folder files with the same base name and extension .WDB, .CDB, .XML or .WDBX (a page's XML) in any
    ''' case, returns the one written last. With no candidate, or no folder, the input path is
    ''' returned unchanged. Ties keep the first file listed.
    ''' </summary>
    Public Function GetLastVersionDb(FullFileName As String) As String
        If FullFileName = "" Then
            Return ""
        End If
        Dim cartella As String = System.IO.Path.GetDirectoryName(FullFileName)
        Dim ultimoFile As String = FullFileName
        Dim infoCartella As New System.IO.DirectoryInfo(cartella)
        If infoCartella.Exists Then
            ' The "name.*" pattern also matches other extensions. The loop below keeps only the
            ' four database and XML kinds.
            Dim elencoFile() As System.IO.FileInfo = infoCartella.GetFiles(System.IO.Path.GetFileNameWithoutExtension(FullFileName) & ".*")
            Dim fileTrovato As System.IO.FileInfo
            Dim dataUltima As New DateTime(1601, 1, 1)
            For Each fileTrovato In elencoFile
                If System.IO.Path.GetExtension(fileTrovato.Name).ToUpper = ".WDB" Or System.IO.Path.GetExtension(fileTrovato.Name).ToUpper = ".CDB" Or System.IO.Path.GetExtension(fileTrovato.Name).ToUpper = ".XML" Or System.IO.Path.GetExtension(fileTrovato.Name).ToUpper = ".WDBX" Then
                    Dim dataFile As DateTime = System.IO.File.GetLastWriteTime(cartella & "\" & fileTrovato.Name)
                    If dataFile > dataUltima Then
                        dataUltima = dataFile
                        ' In the caller's form of the folder (relative stays relative: the callers upper-case it).
                        ultimoFile = cartella & "\" & fileTrovato.Name
                    End If
                End If
            Next
        End If
        Return ultimoFile
    End Function

    ''' <summary>
    ''' Splits a 29-bit identifier into its low 11 bits and the next 18 bits. For example,
    ''' &amp;H12345 gives &amp;H345 and &amp;H24. Bits above bit 28 are discarded.
    ''' </summary>
    Public Sub EstrapolaDatiDaIdEstesoSingolo(id As Integer, ByRef id11bit As Integer, ByRef MS18bit As Integer)
        id11bit = id And &H7FF
        MS18bit = (id And &H1FFFF800) >> 11
    End Sub

    ''' <summary>
    ''' Win32 call that fills the SYSTEMTIME structure with the local date and time.
    ''' </summary>
    Private Declare Ansi Sub GetLocalTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME)

    ''' <summary>
    ''' Appends a line to ErrorLog.log in the log folder, but only while a file named ErrorLog.ask
    ''' exists there. With timeflag set, the line starts with a "yyyy/MM/dd HH.mm.ss.fff " stamp.
    ''' Opening, writing and closing are each retried until they succeed or about a second passes.
    ''' If opening never succeeds, the line is dropped silently.
    ''' </summary>
    Public Sub InstantErrorLog(stringa As String, timeflag As Boolean)
        Dim ora As SYSTEMTIME
        Dim prefisso As String = ""
        If System.IO.File.Exists(Directory_Log_File_ECT() & "\ErrorLog.ask") Then
            If timeflag Then
                GetLocalTime(ora)
                prefisso = ora.wYear.ToString("0000") & "/" & ora.wMonth.ToString("00") & "/" & ora.wDay.ToString("00") & " " & ora.wHour.ToString("00") & "." & ora.wMinute.ToString("00") & "." & ora.wSecond.ToString("00") & "." & ora.wMilliseconds.ToString("000") & " "
            End If
            Dim aperto As Boolean = False
            ' FreeFile reserves a file number for the VB FileOpen, PrintLine and FileClose calls
            ' below. The close is still attempted even when every write attempt failed.
            Dim numeroFile As Integer = FreeFile()
            Dim inizioApertura As Long = My.Computer.Clock.TickCount
            Do
                Try
                    FileOpen(numeroFile, Directory_Log_File_ECT() & "\ErrorLog.log", OpenMode.Append)
                    aperto = True
                    Exit Do
                Catch ex As Exception
                End Try
            Loop While My.Computer.Clock.TickCount - inizioApertura < 1000
            If aperto Then
                Dim inizioScrittura As Long = My.Computer.Clock.TickCount
                Dim inizioChiusura As Long
                Do
                    Try
                        PrintLine(numeroFile, prefisso & stringa)
                        Exit Do
                    Catch ex As Exception
                    End Try
                Loop While My.Computer.Clock.TickCount - inizioScrittura < 1000
                inizioChiusura = My.Computer.Clock.TickCount
                Do
                    Try
                        FileClose(numeroFile)
                        Exit Do
                    Catch ex As Exception
                    End Try
                Loop While My.Computer.Clock.TickCount - inizioChiusura < 1000
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges lang\&lt;nome&gt;.SDBX from the base folder into menudb. DTD processing is prohibited
    ''' and no XmlResolver is set, so nothing outside the file is fetched. A missing file returns
    ''' True with nothing loaded, and a read error returns False.
    ''' </summary>
    Public Function CaricaFileMenu(nome As String, ByRef menudb As DataSet) As Boolean
        Dim esito As Boolean = True
        Dim percorso As String = Directory_Base_ECT() & "\lang\" & nome & ".SDBX"
        If System.IO.File.Exists(percorso) Then
            Try
                Dim impostazioni As New System.Xml.XmlReaderSettings With {.DtdProcessing = System.Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing}
                Using lettore As System.Xml.XmlReader = System.Xml.XmlReader.Create(percorso, impostazioni)
                    menudb.ReadXml(lettore)
                End Using
            Catch ex As Exception
                esito = False
            End Try
        End If
        Return esito
    End Function

    ''' <summary>
    ''' Writes the DataSet with its schema, so a later CaricaFileMenu restores the column types.
    ''' Exceptions reach the caller.
    ''' </summary>
    Public Sub salvaMenuInXML(nome As String, menudb As DataSet)
        Dim percorso As String = Directory_Base_ECT() & "\lang\" & nome & ".SDBX"
        menudb.WriteXml(percorso, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Applies localized text and the configured font size to a form and its controls, and returns
    ''' the window title. The title is taken from the WINNAME entry, and each control's Tag is the
    ''' key of its own text. A control's text changes only when its entry is found.
    ''' </summary>
    Public Function Carico_lingua_form(ApplicationMenu As DataSet, LinguaSel As String, controllo As Control, frmname As String, Optional DoNotChangeFont As Boolean = False) As String
        Dim trovato As Boolean
        Dim ctrl As Control
        Dim collezione As ControlsCollection
        Dim titolo As String = ""
        collezione = New ControlsCollection(controllo)
        Dim dimensioneFont As Single = 9
        ' The font size comes from the registry, clamped to 7 through 11, and an unreadable value
        ' gives 9. When the setting is absent, 9 is written back for next time.
        Dim valoreRegistro As Object = GetJalriRiaSettingRegistryValue("Font Size", Nothing)
        If valoreRegistro Is Nothing Then
            SetJalriRiaSettingRegistryValue("Font Size", dimensioneFont)
        Else
            Try
                dimensioneFont = CSng(valoreRegistro)
            Catch ex As Exception
                dimensioneFont = 9
            End Try
            If dimensioneFont < 7 Then
                dimensioneFont = 7
            End If
            If dimensioneFont > 11 Then
                dimensioneFont = 11
            End If
        End If
        titolo = GetMenuItem(ApplicationMenu, frmname, LinguaSel, "WINNAME", "", Nothing, False)
        ' The main MDI form keeps its own caption and font. Other forms receive the localized
        ' title and, unless DoNotChangeFont is set, the configured size.
        If frmname <> "frmMDI" Then
            controllo.Text = titolo
            If Not DoNotChangeFont Then
                controllo.Font = New Font(controllo.Font.FontFamily, dimensioneFont)
            End If
        End If
        For Each ctrl In collezione.Controls
            If ctrl.GetType().GetProperty("Font") IsNot Nothing Then
                Select Case ctrl.Name
                    ' These named display controls keep both their text and their font.
                    Case "MyTitle", "MyValue", "MyAuxiliaryText", "MyMemoryDumpTitle", "MyDump", "MyPotTitle", "MyPotValue", "MyCursor"
                    Case Else
                        Dim etichetta As String = ""
                        Try
                            etichetta = CStr(ctrl.Tag)
                        Catch ex As Exception
                            etichetta = ""
                        End Try
                        If etichetta IsNot Nothing Then
                            Dim testo As String = GetMenuItem(ApplicationMenu, frmname, LinguaSel, etichetta, "", Nothing, trovato)
                            If trovato Then
                                ctrl.Text = testo
                            End If
                        End If
                        ' Fonts are only enlarged, never shrunk. A control at 12 pt stays at 12 pt
                        ' when the setting is 9.
                        If dimensioneFont > ctrl.Font.Size AndAlso Not DoNotChangeFont Then
                            ctrl.Font = New Font(ctrl.Font.FontFamily, dimensioneFont)
                        End If
                End Select
            End If
        Next
        collezione = Nothing
        Return titolo
    End Function

    ''' <summary>
    ''' Message-box helpers built on MsgBoxStyle arguments: one shows a centred WinForms box, and
    ''' the other builds the equivalent DotNetBar task-dialog description.
    ''' </summary>
    Private NotInheritable Class MessageBoxHelper
        Public Shared Function ShowCenteredMsgBox(owner As Form, message As String, title As String, buttons As MsgBoxStyle, icon As MsgBoxStyle) As MsgBoxResult
            ' A transparent, borderless form covering the whole virtual screen, owned by the
            ' caller's form and kept on top. The message box is parented to it and centred over
            ' it, and the form is disposed after the box closes.
            Dim velo As New Form With {.Owner = owner, .StartPosition = FormStartPosition.CenterParent, .ShowIcon = False, .FormBorderStyle = FormBorderStyle.None, .Opacity = 0}
            Dim schermo As Rectangle = SystemInformation.VirtualScreen
            velo.Size = New Size(schermo.Width, schermo.Height)
            velo.Location = New Point(0, 0)
            Dim finestraOwner As IWin32Window = New WindowWrapper(owner.Handle)
            velo.Show(finestraOwner)
            velo.Focus()
            velo.BringToFront()
            velo.TopMost = True
            Dim risultato As MsgBoxResult
            Dim iconaBox As MessageBoxIcon
            Dim pulsanti As MessageBoxButtons
            Dim pulsanteDefault As MessageBoxDefaultButton
            Select Case icon
                Case MsgBoxStyle.Critical
                    iconaBox = MessageBoxIcon.Hand
                Case MsgBoxStyle.Exclamation
                    iconaBox = MessageBoxIcon.Exclamation
                Case MsgBoxStyle.Information
                    iconaBox = MessageBoxIcon.Asterisk
                Case MsgBoxStyle.Question
                    iconaBox = MessageBoxIcon.Question
            End Select
            ' OkOnly maps to OK. YesNo maps to Yes/No and YesNoCancel to Yes/No/Cancel.
            ' DefaultButton2 or DefaultButton3 moves the default button, and Button1 is the
            ' default otherwise.
            If buttons = MsgBoxStyle.OkOnly Then
                pulsanti = pulsanti Or MessageBoxButtons.OK
                pulsanteDefault = MessageBoxDefaultButton.Button1
            End If
            If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                pulsanti = pulsanti Or MessageBoxButtons.YesNo
                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    pulsanteDefault = MessageBoxDefaultButton.Button2
                Else
                    pulsanteDefault = MessageBoxDefaultButton.Button1
                End If
            End If
            If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                pulsanti = pulsanti Or MessageBoxButtons.YesNoCancel
                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    pulsanteDefault = MessageBoxDefaultButton.Button2
                ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    pulsanteDefault = MessageBoxDefaultButton.Button3
                Else
                    pulsanteDefault = MessageBoxDefaultButton.Button1
                End If
            End If
            ' Cancel, No, Yes and OK are translated back. Any other result, such as closing an
            ' Abort/Retry box, is reported as Cancel.
            Select Case MessageBox.Show(New WindowWrapper(velo.Handle), message, title, pulsanti, iconaBox, pulsanteDefault)
                Case DialogResult.Cancel
                    risultato = MsgBoxResult.Cancel
                Case DialogResult.No
                    risultato = MsgBoxResult.No
                Case DialogResult.Yes
                    risultato = MsgBoxResult.Yes
                Case DialogResult.OK
                    risultato = MsgBoxResult.Ok
                Case Else
                    risultato = MsgBoxResult.Cancel
            End Select
            velo.Dispose()
            Return risultato
        End Function

        ''' <summary>
        ''' Same icon and button mapping for a task dialog, except that Question shows no icon. The
        ''' header text is left empty.
        ''' </summary>
        Public Shared Function BuildTaskDialogInfo(message As String, buttons As MsgBoxStyle, icon As MsgBoxStyle, title As String) As DevComponents.DotNetBar.TaskDialogInfo
            Dim iconaTask As DevComponents.DotNetBar.eTaskDialogIcon
            Dim pulsanti As DevComponents.DotNetBar.eTaskDialogButton
            Dim pulsanteDefault As DevComponents.DotNetBar.eTaskDialogButton
            Select Case icon
                Case MsgBoxStyle.Critical
                    iconaTask = DevComponents.DotNetBar.eTaskDialogIcon.Stop
                Case MsgBoxStyle.Exclamation
                    iconaTask = DevComponents.DotNetBar.eTaskDialogIcon.Exclamation
                Case MsgBoxStyle.Information
                    iconaTask = DevComponents.DotNetBar.eTaskDialogIcon.Information
                Case MsgBoxStyle.Question
                    iconaTask = DevComponents.DotNetBar.eTaskDialogIcon.None
            End Select
            If buttons = MsgBoxStyle.OkOnly Then
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.Ok
                pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.Ok
            End If
            If (buttons And MsgBoxStyle.YesNo) = MsgBoxStyle.YesNo Then
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.Yes
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.No
                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.No
                Else
                    pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.Yes
                End If
            End If
            If (buttons And MsgBoxStyle.YesNoCancel) = MsgBoxStyle.YesNoCancel Then
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.Yes
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.No
                pulsanti = pulsanti Or DevComponents.DotNetBar.eTaskDialogButton.Cancel
                If (buttons And MsgBoxStyle.DefaultButton2) = MsgBoxStyle.DefaultButton2 Then
                    pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.No
                ElseIf (buttons And MsgBoxStyle.DefaultButton3) = MsgBoxStyle.DefaultButton3 Then
                    pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.Cancel
                Else
                    pulsanteDefault = DevComponents.DotNetBar.eTaskDialogButton.Yes
                End If
            End If
            Return New DevComponents.DotNetBar.TaskDialogInfo(title, iconaTask, message, "", pulsanti, pulsanteDefault)
        End Function
    End Class

End Module
