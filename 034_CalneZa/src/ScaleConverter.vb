Imports System.Math
' Built in CalneZa because RigaClass hands rows' scalings out as ScaleConverter; the name stays
' GallaNor.ScaleConverter, as its callers write it.
Namespace Global.GallaNor
#Region "ScaleConverter"
Public Class ScaleConverter
    Implements ICloneable

    Private m_g1 As Double = 1R 'cifre significative del numeratore./////////
    Private m_o1 As Double = 0R 'termine noto del numeratore /////////
    Private m_g2 As Double = 0R 'cifre significative del denominatore/////////
    Private m_o2 As Double = 1R 'termine noto del denominatore/////////
    Private m_g3 As Double = 1R
    Private m_o3 As Double = 0R

    Private m_Type As Integer = 1 'type of scaling conversion from bin to Ing: 1 = linear/////////
    Private m_LimitType As Integer = 0 'physical limits ( to bound for numeric 0-->255 or signed 
    'linear mode: 0=Limiti su Byte 1=Limiti su ING  Nessuno=0/////////
    Private m_Limitmode As Integer = 0 'mode of acting at limits: 0--> clamping: the out of limit is truncated at 
    'max or min and signalled as "out of range"  1--> limiting: 


    '(for the sets): 
    '  modality 5.0.4.270: aggiungiamo il campo: "CorrezioneDelRangeOpzionaleInCasoDiNumeroDiPunti"
    '  i cui possibili valori sono:
    '   0: "CorrezioneDelRangeOpzionaleInCasoDiNumeroDiPunti_no",//no cambiamenti
    '   1:  "CorrezioneDelRangeOpzionaleInCasoDiNumeroDiPunti_a_meta_punto",//correzione di G2 ( test disabilitazione soglia GAZ ma non pesante)
    '   2: "CorrezioneDelRangeOpzionaleInCasoDiNumeroDiPunti_su_primo_punto",//Correzione di G1 (previsto primo punto inclusooo)
    '   3: "CorrezioneDelRangeOpzionaleInCasoDiNumeroDiPunti_bp_intermedi"//Correzione di G2 e (il primo punto non  in genere realistico, ma va incluso )
    Private m_RangeCorrectionModeForEquiSpacedBP As Integer = 0
    'numero dei punti in caso di  Punti Equidistanziati:  
    Private m_EquiSpacedBPCount As Integer = 0


    Public ReadOnly Property G1() As Double
        Get
            Return m_g1
        End Get
    End Property
    Public ReadOnly Property O1() As Double
        Get
            Return m_o1
        End Get
    End Property

    Public ReadOnly Property G2() As Double
        Get
            Return m_g2
        End Get
    End Property
    Public ReadOnly Property O2() As Double
        Get
            Return m_o2
        End Get
    End Property

    Public ReadOnly Property G3() As Double
        Get
            Return m_g3
        End Get
    End Property
    Public ReadOnly Property O3() As Double
        Get
            Return m_o3
        End Get
    End Property
    Public ReadOnly Property Type() As Integer
        Get
            Return m_Type
        End Get
    End Property

    Public Property LimitType() As Integer
        Get
            Return m_LimitType
        End Get
        Set(ByVal value As Integer)
            m_LimitType = value
        End Set
    End Property

    '***   the physical limits ( to bound for numeric 0-->255
    Public ReadOnly Property Limitmode() As Integer
        Get
            Return m_Limitmode
        End Get
    End Property


    '******* modifica punti equidistanziati:  "OpzioneDelRangeInCasoDiPuntiEquidistanziati":
    Public ReadOnly Property RangeCorrectionModeForEquiSpacedBP() As Integer
        Get
            Return m_RangeCorrectionModeForEquiSpacedBP
        End Get
    End Property

    Public ReadOnly Property EquiSpacedBPCount() As Integer
        Get
            Return m_EquiSpacedBPCount
        End Get
    End Property

    Public Sub SetG1(ByVal in_g1 As Double)
        m_g1 = in_g1
    End Sub

    Public Sub SetG2(ByVal in_g2 As Double)
        m_g2 = in_g2
    End Sub

    Public Sub SetO1(ByVal in_o1 As Double)
        m_o1 = in_o1
    End Sub

    Public Sub SetO2(ByVal in_o2 As Double)
        m_o2 = in_o2
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return CType(MemberwiseClone(), ScaleConverter)
    End Function


    Public Function IsValid() As Boolean
        If (m_g1 = 0 And m_o1 = 0) Or (m_g2 = 0 And m_o2 = 0) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function IsEqual(ByVal other As ScaleConverter) As Boolean
        If Math.Abs(m_g1 - other.m_g1) < 0.0000001 _
            AndAlso Math.Abs(m_o1 - other.m_o1) < 0.0000001 _
            AndAlso Math.Abs(m_g2 - other.m_g2) < 0.0000001 _
            AndAlso Math.Abs(m_o2 - other.m_o2) < 0.0000001 _
            AndAlso Math.Abs(m_g3 - other.m_g3) < 0.0000001 _
            AndAlso Math.Abs(m_o3 - other.m_o3) < 0.0000001 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub New()
        m_g1 = 1R
        m_o1 = 0R
        m_g2 = 0R
        m_o2 = 1R
        m_g3 = 1R
        m_o3 = 0R

        m_Type = 1
        m_LimitType = 0
        m_Limitmode = 0
        m_RangeCorrectionModeForEquiSpacedBP = 0
        m_EquiSpacedBPCount = 0
    End Sub
    Public Sub New(ByVal in_g1 As Double, ByVal in_o1 As Double, ByVal in_g2 As Double, ByVal in_o2 As Double _
                    , Optional ByVal in_g3 As Double = 1R, Optional ByVal in_o3 As Double = 0R _
                    , Optional ByVal in_Type As Integer = 1 _
                    , Optional ByVal in_LimitType As Integer = 0 _
                    , Optional ByVal in_LimitMode As Integer = 0 _
                    , Optional ByVal in_RangeCorrectionModeForEquiSpacedBP As Integer = 0 _
                    , Optional ByVal in_EquiSpacedBPCount As Integer = 0 _
                    )
        m_g1 = in_g1
        m_o1 = in_o1
        m_g2 = in_g2
        m_o2 = in_o2
        m_g3 = in_g3
        m_o3 = in_o3
        m_Type = in_Type
        m_LimitType = in_LimitType
        m_Limitmode = in_LimitMode
        m_RangeCorrectionModeForEquiSpacedBP = in_RangeCorrectionModeForEquiSpacedBP
        m_EquiSpacedBPCount = in_EquiSpacedBPCount
    End Sub

    Public Sub New(ByVal scalingDataRow As DataRow)
        Try

            m_g1 = Convert.ToDouble(scalingDataRow("G1"))
            m_o1 = Convert.ToDouble(scalingDataRow("O1"))
            m_g2 = Convert.ToDouble(scalingDataRow("G2"))
            m_o2 = Convert.ToDouble(scalingDataRow("O2"))

            '0_sharing parameters with ECTFileCreator: added G3 and O3 into dataset!

            If scalingDataRow.Table.Columns.Contains("G3") Then
                m_g3 = Convert.ToDouble(scalingDataRow("G3"))
            Else
                m_g3 = 1R
            End If

            If scalingDataRow.Table.Columns.Contains("O3") Then
                m_o3 = Convert.ToDouble(scalingDataRow("O3"))
            Else
                m_o3 = 0R
            End If

            m_Type = Convert.ToInt32(scalingDataRow("Type"))
            Int32.TryParse(Convert.ToString(scalingDataRow("LimitType")), m_LimitType)
            m_Limitmode = Convert.ToInt32(scalingDataRow("LimitMode"))

            'Parametri che servono in ECT FC:

            'ECT FC x Redmine #19169
            m_RangeCorrectionModeForEquiSpacedBP = Convert.ToInt32(scalingDataRow("RangeCorrectionModeForEquiSpacedBP"))
            m_EquiSpacedBPCount = Convert.ToInt32(scalingDataRow("EquiSpacedBPCount"))

        Catch
        End Try
    End Sub

    Public Function Bintoing_X(ByVal valorebin_positivo As ULong _
                                                        , ByVal nbyte As Integer _
                                                        , ByVal signed As Boolean _
                                                        ) As Double 'restituzione in ingegn

        Dim t As Double  'autoinizializzata a zero
        Dim OrigUnsignedValue As Double

        If nbyte > 4 Then Return 0

        OrigUnsignedValue = valorebin_positivo 'originale, sempre positivo

        If signed Then
            If OrigUnsignedValue > (256 ^ nbyte) / 2 - 1 Then
                OrigUnsignedValue = OrigUnsignedValue - (256 ^ nbyte)
            End If
        End If


        t = OrigUnsignedValue * G2 + O2  'denominator

        If t = 0 Then
            'In case of 0 denominator: "Fake" saturation: so we signal "out of range" by returning a proper string
            '(i must return something but it compares to nothing already defined) .
            If Math.Sign(OrigUnsignedValue * G1 + O1) >= 0 Then
                Bintoing_X = Double.PositiveInfinity
            Else
                Bintoing_X = Double.NegativeInfinity
            End If
        Else
            Bintoing_X = ((OrigUnsignedValue * G1 + O1) / t) * G3 + O3
        End If

    End Function

    Public Function Bintoing_X_Absolute(ByVal valorebin_positivo As ULong, ByVal MaxBinAssoluto As ULong, ByVal Signed As Boolean _
                                    ) As Double 'restituzione in ingegn

        Dim OrigUnsignedValue As Double
        Dim t As Double  'autoinizializzata a zero

        If MaxBinAssoluto <= 4294967296 Then
            OrigUnsignedValue = valorebin_positivo 'originale, sempre positivo

            If Signed Then
                If OrigUnsignedValue > (MaxBinAssoluto / 2) - 1 Then
                    OrigUnsignedValue = OrigUnsignedValue - MaxBinAssoluto
                End If
            End If

            t = OrigUnsignedValue * G2 + O2  'denominator

            If t = 0 Then
                'In case of 0 denominator: "Fake" saturation: so we signal "out of range" by returning a proper string
                '(i must return something but it compares to nothing already defined) .
                If Math.Sign(OrigUnsignedValue * G1 + O1) >= 0 Then
                    Bintoing_X_Absolute = Double.PositiveInfinity
                Else
                    Bintoing_X_Absolute = Double.NegativeInfinity
                End If
            Else
                Bintoing_X_Absolute = ((OrigUnsignedValue * G1 + O1) / t) * G3 + O3
            End If
        Else
            Bintoing_X_Absolute = 0
        End If

    End Function

    Public Function bintoing_edit_bit(ByVal valorebin As UInt32 _
                                                          , ByVal QBit As Byte _
                                                          , ByVal Signed As Boolean _
                                                          ) As Double 'restituzione in ingegn

        Dim binvalue As Long

        binvalue = valorebin
        If QBit > 1 Then
            If Signed Then
                Dim numberofunsignedbits As UInt32
                Dim pmax As UInt32
                numberofunsignedbits = (2 ^ QBit)
                pmax = (numberofunsignedbits / 2 - 1)
                If binvalue > pmax Then
                    binvalue = binvalue - numberofunsignedbits
                End If
            End If
        End If

        If binvalue * G2 + O2 = 0 Then
            bintoing_edit_bit = ((255 * Math.Sign(binvalue * G1 + O1)) * G3 + O3)
        Else
            Return ((binvalue * G1 + O1) / (binvalue * G2 + O2)) * G3 + O3
        End If

    End Function

    Public Function IngOrigToScaledIng_X_Double(ByVal valore As Double) As Double
        Dim denom As Double

        If Double.IsPositiveInfinity(valore) Or Double.IsNegativeInfinity(valore) Or Double.IsNaN(valore) Then
            Return valore
        End If

        denom = valore * G2 + O2

        If denom = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Double.MaxValue
            Else
                Return Double.MinValue
            End If
        End If

        Return ((valore * G1 + O1) / denom) * G3 + O3
    End Function

    Public Function IngOrigToScaledIng_X_Single(ByVal valore As Single) As Single
        Dim denom As Double

        If Single.IsPositiveInfinity(valore) Or Single.IsNegativeInfinity(valore) Or Single.IsNaN(valore) Then
            Return valore
        End If

        denom = valore * G2 + O2

        If denom = 0 Then
            If Math.Sign(valore * G1 + O1) >= 0 Then
                Return Single.MaxValue
            Else
                Return Single.MinValue
            End If
        End If

        Return CSng((((valore * G1 + O1) / denom) * G3 + O3))
    End Function

    Public Function Ingtobin_X_Segnato(ByVal valoreing As Double _
                                                    , ByVal nbyte As Integer _
                                                    , ByVal signed As Boolean _
                                                    , Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False _
                                                    ) As Long

        Dim Val_bin1 As Double
        Dim MinBIN As Long 'ricordare INT64 !! segnato
        Dim MaxBIN As Long 'ricordare INT64 !! segnato

        If nbyte > 4 Then Return 0

        MinBIN = 0 'forse non mai sotto zero ...to manage!
        MaxBIN = (256 ^ nbyte) - 1
        If signed Then
            MinBIN = -CLng((256 ^ nbyte) / 2)
            MaxBIN = (-MinBIN) - 1
        End If

        RicondottoForzatamenteNeiLimiti = False ' non prevedibile
        Val_bin1 = ((valoreing - O3) / G3)
        If G1 - (Val_bin1 * G2) = 0 Then
            RicondottoForzatamenteNeiLimiti = True ' non prevedibile
            Return MaxBIN
        End If

        Try
            Val_bin1 = ((Val_bin1 * O2 - O1) / (G1 - (Val_bin1 * G2)))
        Catch hh As Exception
            RicondottoForzatamenteNeiLimiti = True
            Return MaxBIN
        End Try

        If signed Then
            If Val_bin1 > (256 ^ nbyte) / 2 - 1 Then
                Val_bin1 = (256 ^ nbyte) / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
        End If

        If Val_bin1 < MinBIN Then
            Val_bin1 = MinBIN
            RicondottoForzatamenteNeiLimiti = True
        ElseIf Val_bin1 > MaxBIN Then
            Val_bin1 = MaxBIN
            RicondottoForzatamenteNeiLimiti = True
        End If

        Dim Val_binlong As Long = 0
        Try
            Val_binlong = Val_bin1
        Catch ee As Exception
        End Try
        Return Val_binlong

    End Function

    Public Function Ingtobin_X_Absolute(ByVal valoreing As Double _
                                                    , ByVal signed As Boolean _
                                                    , ByVal MaxBinAssoluto As ULong _
                                                    , Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False _
                                        ) As ULong

        Dim Val_bin1 As Double
        Dim MinBIN As ULong 'ricordare INT64 !! segnato
        Dim MaxBIN As ULong 'ricordare INT64 !! segnato

        If MaxBinAssoluto <= 4294967296 Then
            MinBIN = 0 'forse non mai sotto zero ...to manage!
            MaxBIN = MaxBinAssoluto - 1

            RicondottoForzatamenteNeiLimiti = False ' non prevedibile
            Val_bin1 = ((valoreing - O3) / G3)
            If G1 - (Val_bin1 * G2) = 0 Then
                RicondottoForzatamenteNeiLimiti = True ' non prevedibile
                Return MaxBIN
            End If

            Try
                Val_bin1 = ((Val_bin1 * O2 - O1) / (G1 - (Val_bin1 * G2)))
            Catch hh As Exception
                RicondottoForzatamenteNeiLimiti = True
                Return MaxBIN
            End Try

            If signed Then
                If Val_bin1 > (MaxBinAssoluto / 2) - 1 Then
                    Val_bin1 = (MaxBinAssoluto / 2) - 1
                    RicondottoForzatamenteNeiLimiti = True
                End If
                If Val_bin1 < -(MaxBinAssoluto / 2) Then
                    Val_bin1 = -(MaxBinAssoluto / 2)
                    RicondottoForzatamenteNeiLimiti = True
                End If
                If Val_bin1 < 0 Then
                    Val_bin1 = Val_bin1 + MaxBinAssoluto
                End If
            End If

            If Val_bin1 < MinBIN Then
                Val_bin1 = MinBIN
                RicondottoForzatamenteNeiLimiti = True
            ElseIf Val_bin1 > MaxBIN Then
                Val_bin1 = MaxBIN
                RicondottoForzatamenteNeiLimiti = True
            End If

            Dim Val_binULong As ULong = 0
            Try
                Val_binULong = Val_bin1
            Catch ee As Exception
            End Try
            Return Val_binULong
        Else
            Return 0
        End If

    End Function

    'vale solo per float e double  
    Public Function IngToIng_Scaled_to_Orig_X_Double(ByVal valoreing As Double _
                                                , Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False _
                                                ) As Double

        Dim ValOrig As Double
        Dim MinORIG As Double 'ricordare INT64 !! segnato
        Dim MaxORIG As Double 'ricordare INT64 !! segnato

        MinORIG = (Double.MinValue)
        MaxORIG = (Double.MaxValue)

        ValOrig = ((valoreing - O3) / G3)
        If G1 - (ValOrig * G2) = 0 Then
            If ValOrig * O2 - O1 > 0 Then
                ValOrig = MaxORIG
            Else
                ValOrig = MinORIG
            End If
            RicondottoForzatamenteNeiLimiti = True
            Return ValOrig
        End If

        Try
            ValOrig = ((ValOrig * O2 - O1) / (G1 - (ValOrig * G2)))
        Catch hh As Exception
            ValOrig = MaxORIG
            RicondottoForzatamenteNeiLimiti = True
            Return ValOrig
        End Try

        If ValOrig > MaxORIG Then
            ValOrig = MaxORIG
            RicondottoForzatamenteNeiLimiti = True
        ElseIf ValOrig < MinORIG Then
            ValOrig = MinORIG
            RicondottoForzatamenteNeiLimiti = True
        End If

        Return ValOrig

    End Function


    'vale solo per float e double  
    Public Function IngToIng_Scaled_to_Orig_X_Single(ByVal valoreing As Single _
                                                , Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False _
                                                ) As Single

        Dim ValOrig As Single
        Dim MinORIG As Single 'ricordare INT64 !! segnato
        Dim MaxORIG As Single 'ricordare INT64 !! segnato

        MinORIG = (Single.MinValue)
        MaxORIG = (Single.MaxValue)

        If G1 - (((valoreing - O3) / G3) * G2) = 0 Then
            If ((valoreing - O3) / G3) * O2 - O1 > 0 Then
                ValOrig = MaxORIG
            Else
                ValOrig = MinORIG
            End If
            RicondottoForzatamenteNeiLimiti = True
            Return ValOrig
        End If

        Try
            ValOrig = ((valoreing - O3) / G3)
            ValOrig = ((ValOrig * O2 - O1) / (G1 - (ValOrig * G2)))
        Catch hh As Exception
            ValOrig = MaxORIG
            RicondottoForzatamenteNeiLimiti = True
            Return ValOrig
        End Try

        If ValOrig > MaxORIG Then
            ValOrig = MaxORIG
            RicondottoForzatamenteNeiLimiti = True
        ElseIf ValOrig < MinORIG Then
            ValOrig = MinORIG
            RicondottoForzatamenteNeiLimiti = True
        End If

        Return ValOrig

    End Function


    ''no scalings..just plain ok ranges:
    Public Function Ingtobin_X(ByVal valoreing As Double _
                                            , ByVal Nbyte As Integer _
                                            , ByVal Signed As Boolean _
                                            , Optional ByRef RicondottoForzatamenteNeiLimiti As Boolean = False _
                                            ) As ULong

        Dim Val_bin1 As Double
        Dim MinBIN As ULong
        Dim MaxBIN As ULong

        If Nbyte > 4 Then Return 0
        MinBIN = 0I
        MaxBIN = (256 ^ Nbyte) - 1I


        'date di fabbrica:
        'non si sarebbe capiti: d'ora in avanti G3 e O3 sono le altre O1 e G2: usando 3 sistemi di riferimento

        'G3 is the coeff turning indications in Fahrenheit deg to celsius for the plain T specific case.
        'G3 is the difference  because O1 are not on the same base structurally: different vehicles when corrections apply
        '  use different O1 what follows are never used except the first one, but we for now add writing in protocol for the future
        '       just in case we could in a more complex way, ad in this way determine min max switch border of the physical values
        '       and we stick to the simple old math.


        RicondottoForzatamenteNeiLimiti = False 'non prevedibile
        Val_bin1 = ((valoreing - O3) / G3)
        If G1 - (Val_bin1 * G2) = 0 Then
            RicondottoForzatamenteNeiLimiti = True 'non prevedibile
            Return MaxBIN
        End If

        Try
            Val_bin1 = ((Val_bin1 * O2 - O1) / (G1 - ((Val_bin1) * G2)))
        Catch hh As Exception
            RicondottoForzatamenteNeiLimiti = True
            Return MaxBIN
        End Try

        If Signed Then
            If Val_bin1 > (256 ^ Nbyte) / 2 - 1 Then
                Val_bin1 = (256 ^ Nbyte) / 2 - 1
                RicondottoForzatamenteNeiLimiti = True
            End If
            If Val_bin1 < -((256 ^ Nbyte) / 2) Then
                Val_bin1 = -((256 ^ Nbyte) / 2)
                RicondottoForzatamenteNeiLimiti = True
            End If
            If Val_bin1 < 0 Then
                Val_bin1 = Val_bin1 + (256 ^ Nbyte)
            End If
        End If

        If Val_bin1 < MinBIN Then
            Val_bin1 = MinBIN
            RicondottoForzatamenteNeiLimiti = True
        ElseIf Val_bin1 > MaxBIN Then
            Val_bin1 = MaxBIN
            RicondottoForzatamenteNeiLimiti = True
        End If

        Dim Val_binUlong As ULong = 0
        Try
            Val_binUlong = Val_bin1
        Catch ee As Exception
        End Try
        Return Val_binUlong

    End Function

    Public Function ingtobin_edit_bit(ByVal ValoreIng As Double _
                                      , ByVal QBit As Byte _
                                      , ByVal Signed As Boolean _
                                     ) As Byte
        ''
        Dim Val_binDouble As Double

        Dim Val_bin As Integer
        Dim MaxBIN As Byte

        MaxBIN = ((2 ^ QBit) - 1)
        If MaxBIN = 0 Then MaxBIN = 1

        'data di fabrica:
        'non si sarebbe capiti: d'ora in avanti G3 e O3 sono le altre O1 e G2: usando 3 sistemi di riferimento
        ' cmq G3 e' il coeff for covertireing F to C, al momento a parte questo caso  dove e' la verita'
        ' la difff perche' tanto gli 01 e compagnia non potrebbero essere sullo stesso piano, cmq
        ' si sta salvando le differenze nel caso, in qeusto modo potremmo anche, cosi', per un valore di ing bin, 
        ' piu complicato trattare gli o1 non a metute etc, magari in protocollo, ma per ora non serve il numeretto.


        Val_binDouble = ((ValoreIng - O3) / G3)
        If G1 - (Val_binDouble * G2) = 0 Then
            Val_bin = 0
        Else

            Val_binDouble = ((Val_binDouble * O2 - O1) / (G1 - ((Val_binDouble) * G2)))

            If Val_binDouble >= 0 And Val_binDouble <= MaxBIN Then
                Val_bin = Val_binDouble
            Else
                If Val_binDouble < 0 Then
                    If Signed And QBit > 1 Then
                        Val_bin = Math.Max(Val_binDouble, -((MaxBIN + 1) / 2))
                    Else
                        Val_bin = 0
                    End If
                Else
                    Val_bin = MaxBIN
                End If
            End If
        End If

        If QBit > 1 Then
            If Signed Then
                If Val_bin < 0 Then
                    Val_bin = Val_bin + (MaxBIN + 1)
                End If
            End If
        End If

        If Val_bin > MaxBIN Then Val_bin = MaxBIN
        If Val_bin < 0 Then Val_bin = 0

        Return Val_bin

    End Function


    Public Function Show(ByVal signedstring As String, Optional ByVal separator As String = ",") As String
        Dim retstring As String = ""

        retstring = NUM_to_STRINGA_decimali_significativi(m_g1, 3, ".") + separator + NUM_to_STRINGA_decimali_significativi(m_o1, 3, ".") + separator + _
                                    NUM_to_STRINGA_decimali_significativi(m_g2, 3, ".") + separator + NUM_to_STRINGA_decimali_significativi(m_o2, 3, ".")

        If Not (m_g3 = 1.0R) Or Not (m_o3 = 0.0R) Then retstring = retstring + _
            "  " + NUM_to_STRINGA_decimali_significativi(m_g3, 3, ".") + separator + NUM_to_STRINGA_decimali_significativi(m_o3, 3, ".")

        If signedstring <> "" Then retstring = retstring + "  " + signedstring

        Return retstring
    End Function

End Class
#End Region
End Namespace
