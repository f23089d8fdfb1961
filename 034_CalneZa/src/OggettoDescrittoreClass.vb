' Holds one descriptor: its byte layout (start, length, bytes per value, sign, float), four
' RigaClass rows, shared-axis links, chart settings and the edit increments used when its value is
' changed. The constructor sets the defaults, including riga slots 1 to 4. Clone replaces the
' rows, the byte fields, Places and the description arrays with copies made by their own Clone or
' by new arrays. CalcolaParametriBasePerModifiche takes a scaling's gains and offsets and an
' allowed edit range, and derives the engineering range and the base and shift increments, either
' from the db_ values or from that range.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Public Class OggettoDescrittoreClass
    Implements ICloneable

    ''' <summary>
    ''' Values 1 to 4, the same range as the riga slots the constructor fills; LIMROW has the same
    ''' value as YROW.
    ''' </summary>
    Public Const TROW As Integer = 1
    Public Const YROW As Integer = 2
    Public Const XROW As Integer = 3
    Public Const ZROW As Integer = 4
    Public Const LIMROW As Integer = 2

    Public Bp1Count As Integer
    Public Bp2Count As Integer

    Public Compare_Stabile As Boolean
    Public Compare_Uguale As Boolean
    Public Compare_indice_oggetto_finestra_confronto As Integer

    Public Primo_Bp1_Visibile As Integer = 1
    Public Primo_Bp2_Visibile As Integer = 1
    ''' <summary>
    ''' Private; written only by CalcolaParametriBasePerModifiche as the width of the clamped range,
    ''' which the default increments are then derived from.
    ''' </summary>
    Dim DeltaIng As Double ' VIENE RICALCOLATA AUTOMATICAMENTE

    Public ValoreIngMin As Double
    Public ValoreIngMax As Double
    '6.07.01AC
    Public IncrementoIngMinimo As Double
    Public IncrementoPercMinimo As Double
    ''' <summary>
    ''' Read only when IncrementiDefiniti is True; otherwise the working values below are computed.
    ''' </summary>
    Public db_IncrementoIngBase As Double ' MEMORIZZANO I VALORI SPECIFICATI NEL DB
    Public db_IncrementoIngShift As Double
    Public db_PercentChange As Boolean
    Public db_IncrementoPercBase As Double
    Public db_IncrementoPercShift As Double

    ''' <summary>
    ''' CalcolaParametriBasePerModifiche overwrites the two Ing values on every call, but the Perc
    ''' values and PercentChange only when IncrementiDefiniti is True, so otherwise those keep what
    ''' New or a caller set.
    ''' </summary>
    Public IncrementoIngBase As Double
    Public IncrementoIngShift As Double
    Public PercentChange As Boolean
    Public IncrementoPercBase As Double
    Public IncrementoPercShift As Double

    Public IncrementiDefiniti As Boolean
    Public groupNList As Integer()
    Public groupList As String()

    Public tipo As Short
    Public SubType As UInt16
    Public tipondim As Byte
    Public tipoBP As Byte
    Public DaRiordinare As Boolean
    Public DaRiassegnareInBpNascosti As Boolean

    Public AsseCondiviso As Boolean
    Public ArrayConAssiCondivisi As Boolean
    Public Bp1SharedAxes_FactoryName As String
    Public Bp1SharedAxes_Index As Integer
    Public Bp2SharedAxes_FactoryName As String
    Public Bp2SharedAxes_Index As Integer

    Public ThreeD_type As Boolean
    Public Equispaziato As Boolean
    Public BpVirtuali As Boolean
    Public RangeCorrectionModeForEquiSpacedBP As Integer
    Public DisplayIdentifierOggetto As String()

    Public DescrizioneOggetto As String()
    Public Exportable As Boolean = False
    Public Notes As String = ""
    Public Unita As String
    '6.07.01AE
    Public FactoryName As String
    Public ASAPName As String
    '6.17.10AC
    Public riga As RigaClass()
    Public Address As UInt64
    Public ASAP3UsesELFAddress As Boolean
    '6.05.x     ELVENOLowClass.dll
    Public byte_inizio As ByteBitClass
    Public lunghezza_in_bytes As ByteBitClass
    '6.05.x     ELVENOLowClass.dll
    Public BytesSingolaVar As Byte
    Public FloatValue As Boolean
    Public Signed As Boolean
    Public GiaLetto As Boolean
    Public Places As List(Of String)
    Public ChartElevation As Single
    Public ChartRotation As Single
    Public GridIsVisible As Boolean
    Public TwoDChartIsVisible As Boolean
    Public StripRC As Integer
    Public OneCurve As Boolean
    Public ThreeDChartIsVisible As Boolean

    Public Sub New()
        Compare_Stabile = False
        Compare_Uguale = False
        Compare_indice_oggetto_finestra_confronto = -1
        Places = New List(Of String)
        ReDim groupList(0)
        Address = 0
        ASAP3UsesELFAddress = False
        Bp1Count = 1
        Bp2Count = 1

        ' Slots 1 to 4 are filled and slot 0 stays Nothing; Clone also copies only slots 1 to 4.
        ReDim riga(4)
        riga(1) = New RigaClass()
        riga(2) = New RigaClass()
        riga(3) = New RigaClass()
        riga(4) = New RigaClass()

        byte_inizio = New ByteBitClass()
        lunghezza_in_bytes = New ByteBitClass()

        ReDim DescrizioneOggetto(9)
        ReDim DisplayIdentifierOggetto(9)
        BytesSingolaVar = 1
        FloatValue = False
        ReDim groupNList(0)
        ThreeD_type = False
        Equispaziato = False


        FactoryName = ""
        ASAPName = ""

        ArrayConAssiCondivisi = False
        AsseCondiviso = False
        Bp1SharedAxes_Index = -1
        Bp1SharedAxes_FactoryName = ""
        Bp2SharedAxes_Index = -1
        Bp2SharedAxes_FactoryName = ""

        DaRiordinare = False
        DaRiassegnareInBpNascosti = False

        ' INCREMENTI, default parameters
        db_PercentChange = False
        db_IncrementoIngBase = 0.0
        db_IncrementoIngShift = 0.0
        db_IncrementoPercBase = 0.0
        db_IncrementoPercShift = 0.0

        PercentChange = False
        IncrementoIngBase = 0.0
        IncrementoIngShift = 0.0
        ' These percent defaults of 0.5 and 5.0 survive CalcolaParametriBasePerModifiche unless
        ' IncrementiDefiniti is True.
        IncrementoPercBase = 0.5
        IncrementoPercShift = 5.0
        IncrementiDefiniti = False
        IncrementoPercMinimo = 0.1

        ChartElevation = 38
        ChartRotation = -28
        GridIsVisible = True
        TwoDChartIsVisible = False
        StripRC = 0
        ThreeDChartIsVisible = False
        Exportable = False

        Notes = ""

        Primo_Bp1_Visibile = 1
        Primo_Bp2_Visibile = 1

    End Sub

    ''' <summary>
    ''' MemberwiseClone copies every field, so reference fields start out shared with the source.
    ''' The lines below give the copy its own byte fields, rows, Places and three arrays, while
    ''' groupList stays shared with the source.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim retv As OggettoDescrittoreClass

        retv = CType(Me.MemberwiseClone(), OggettoDescrittoreClass)

        retv.byte_inizio = CType(Me.byte_inizio.Clone(), ByteBitClass)
        retv.lunghezza_in_bytes = CType(Me.lunghezza_in_bytes.Clone, ByteBitClass)

        ' The new array has the source's bound but only slots 1 to 4 get copies; slot 0, and any
        ' slot above 4, is Nothing.
        ReDim retv.riga(UBound(Me.riga))
        retv.riga(1) = CType(Me.riga(1).Clone, RigaClass)
        retv.riga(3) = CType(Me.riga(3).Clone, RigaClass)
        retv.riga(2) = CType(Me.riga(2).Clone, RigaClass)
        retv.riga(4) = CType(Me.riga(4).Clone, RigaClass)

        retv.Places = New List(Of String)
        ' A new list with the same strings, so adding to one object's Places leaves the other
        ' unchanged.
        retv.Places.AddRange(Me.Places)

        'ONLY FOR COMPATIBILITY
        ReDim retv.groupNList(UBound(Me.groupNList))
        ' UBound + 1 is the element count, for example 1 for the single-element array New creates.
        Array.Copy(Me.groupNList, retv.groupNList, UBound(Me.groupNList) + 1)

        ReDim retv.DisplayIdentifierOggetto(UBound(Me.DisplayIdentifierOggetto))
        Array.Copy(Me.DisplayIdentifierOggetto, retv.DisplayIdentifierOggetto, UBound(Me.DisplayIdentifierOggetto) + 1)
        ReDim retv.DescrizioneOggetto(UBound(Me.DescrizioneOggetto))
        Array.Copy(Me.DescrizioneOggetto, retv.DescrizioneOggetto, UBound(Me.DescrizioneOggetto) + 1)

        Return retv
    End Function

    ''' <summary>
    ''' Needs BytesSingolaVar, Signed, FloatValue and lunghezza_in_bytes set first, because every
    ''' conversion below reads them. Leaves ValoreIngMin, ValoreIngMax, IncrementoIngMinimo and both
    ''' IncrementoIng values set.
    ''' </summary>
    Public Sub CalcolaParametriBasePerModifiche(ByVal g1Val As Double,
                                                ByVal o1Val As Double,
                                                ByVal g2Val As Double,
                                                ByVal o2Val As Double,
                                                ByVal MinEdit As Double,
                                                ByVal MaxEdit As Double,
                                                ByVal Format As String)
        Dim MIN As Double = Double.MaxValue
        Dim MAX As Double = Double.MinValue
        Dim qg1g2 As Double
        Dim qo1o2 As Double
        Dim qg1g2bin As ULong
        Dim qo1o2bin As ULong
        Call EvneZa.MinMaxIngCalcolato(g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Me.lunghezza_in_bytes.QBit, Signed, FloatValue, qg1g2, qo1o2, qg1g2bin, qo1o2bin)
        ' The two results are ordered here so that MIN is not above MAX, whichever of them comes
        ' back larger.
        If (qg1g2 < qo1o2) Then
            MIN = qg1g2
            MAX = qo1o2
        Else
            MIN = qo1o2
            MAX = qg1g2
        End If
        ' A limit outside the edit range is clamped, then converted by Ingtobin_X and back by
        ' Bintoing_X. It thus becomes the value that round trip yields, not the raw edit limit.
        If (MIN < MinEdit) Then
            MIN = MinEdit
            MIN = EvneZa.Bintoing_X(EvneZa.Ingtobin_X(MIN, g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed, False), g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed)
        End If
        If (MAX > MaxEdit) Then
            MAX = MaxEdit
            MAX = EvneZa.Bintoing_X(EvneZa.Ingtobin_X(MAX, g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed, False), g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed)
        End If
        ' For example, with MIN -10 and MAX 90, DeltaIng is 100.
        DeltaIng = Math.Abs(MAX - MIN)
        ' The limits are formatted with Format and read back with Val, which accepts only a period
        ' as decimal separator and stops at the first character it can't parse.
        ValoreIngMin = Val(FORMATTA_VALORE(MIN, Format))
        ValoreIngMax = Val(FORMATTA_VALORE(MAX, Format))

        'Incremento minimo: è la differenza ingegneristica tra 0 binario e 1 binario
        Dim bin0 As Double
        Dim bin1 As Double
        bin0 = EvneZa.Bintoing_X(0, g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed)
        bin1 = EvneZa.Bintoing_X(1, g1Val, o1Val, g2Val, o2Val, BytesSingolaVar, Signed)
        IncrementoIngMinimo = Math.Abs(bin1 - bin0)

        IncrementoIngBase = IncrementoIngMinimo
        IncrementoIngShift = IncrementoIngMinimo

        If IncrementiDefiniti Then PercentChange = db_PercentChange
        If IncrementiDefiniti Then
            IncrementoIngBase = db_IncrementoIngBase
        Else
            ' Default base step: 1/255 of the range, rounded to the nearest multiple of
            ' IncrementoIngMinimo. With DeltaIng 100 and a minimum of 0.1: 100 / 255 = 0.392, and
            ' 0.392 / 0.1 = 3.92. CInt makes that 4, so the step is 0.4. CInt rounds halves to
            ' even.
            IncrementoIngBase = DeltaIng / 255.0
            If (IncrementoIngMinimo <> 0) Then
                ' CInt throws OverflowException when the quotient is beyond the Integer range; the
                ' step then becomes 0 and is lifted to IncrementoIngMinimo just after.
                Try
                    IncrementoIngBase = CInt(IncrementoIngBase / IncrementoIngMinimo) * IncrementoIngMinimo
                Catch
                    IncrementoIngBase = 0
                End Try
            End If
        End If
        ' On both paths no step ends up below one binary count, so a stored db_ value of 0 becomes
        ' IncrementoIngMinimo.
        If IncrementoIngBase < IncrementoIngMinimo Then
            IncrementoIngBase = IncrementoIngMinimo
        End If

        If IncrementiDefiniti Then
            IncrementoIngShift = db_IncrementoIngShift
        Else
            ' Default shift step: 1/100 of the range, rounded the same way. With DeltaIng 100 and
            ' minimum 0.1 it is 1.0, against 0.4 for the base step.
            IncrementoIngShift = DeltaIng / 100.0
            If (IncrementoIngMinimo <> 0) Then
                Try
                    IncrementoIngShift = CInt(IncrementoIngShift / IncrementoIngMinimo) * IncrementoIngMinimo
                Catch
                    IncrementoIngShift = 0
                End Try
            End If
        End If
        If IncrementoIngShift < IncrementoIngMinimo Then
            IncrementoIngShift = IncrementoIngMinimo
        End If
        If IncrementiDefiniti Then
            IncrementoPercBase = db_IncrementoPercBase
            IncrementoPercShift = db_IncrementoPercShift
        End If
    End Sub

    ''' <summary>The same, with the gains and offsets of a row's scaling (G1, O1, G2, O2).</summary>
    Public Sub CalcolaParametriBasePerModifiche(ByVal scaling As GallaNor.ScaleConverter, ByVal MinEdit As Double, ByVal MaxEdit As Double, ByVal Format As String)
        CalcolaParametriBasePerModifiche(scaling.G1, scaling.O1, scaling.G2, scaling.O2, MinEdit, MaxEdit, Format)
    End Sub

End Class
