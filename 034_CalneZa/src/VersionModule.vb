''' <summary>
''' Four-part versions (Major.Minor.Build.Revision) of the programs and databases, and their
''' comparison.
''' </summary>
Public Module VersionModule

    Public Structure MyVersion
        Dim Major As Integer
        Dim Minor As Integer
        Dim Build As Integer
        Dim Revision As Integer

        Public Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer)
            Me.Major = major
            Me.Minor = minor
            Me.Build = build
            Me.Revision = revision
        End Sub

        ''' <summary>Reads the parts from text such as "1.1.0.0" split by separator; missing or unreadable parts are 0.</summary>
        Public Sub AssegnaDaStringa(ByVal testo As String, ByVal separatore As String)
            Dim parti() As String = testo.Split(New String() {separatore}, StringSplitOptions.None)
            Dim valori(3) As Integer
            For i As Integer = 0 To Math.Min(parti.Length, 4) - 1
                Integer.TryParse(parti(i), valori(i))
            Next
            Major = valori(0) : Minor = valori(1) : Build = valori(2) : Revision = valori(3)
        End Sub
    End Structure

    ''' <summary>Orders two versions on all four parts: negative, zero or positive.</summary>
    Private Function Compare(ByVal first As MyVersion, ByVal second As MyVersion, ByVal parts As Integer) As Integer
        Dim a() As Integer = {first.Major, first.Minor, first.Build, first.Revision}
        Dim b() As Integer = {second.Major, second.Minor, second.Build, second.Revision}
        For i As Integer = 0 To parts - 1
            If a(i) <> b(i) Then Return a(i).CompareTo(b(i))
        Next
        Return 0
    End Function

    ''' <summary>True when version is at least minimum, on Major and Minor only.</summary>
    Public Function VersioneMaggioreOUguale_Main(ByVal version As MyVersion, ByVal minimum As MyVersion) As Boolean
        Return Compare(version, minimum, 2) >= 0
    End Function

    ''' <summary>True when version is at least minimum, on all four parts.</summary>
    Public Function VersioneMaggioreOUguale_COMPLETA(ByVal version As MyVersion, ByVal minimum As MyVersion) As Boolean
        Return Compare(version, minimum, 4) >= 0
    End Function

    ''' <summary>True when version is at most maximum, on all four parts.</summary>
    Public Function VersioneMinoreOUguale_COMPLETA(ByVal version As MyVersion, ByVal maximum As MyVersion) As Boolean
        Return Compare(version, maximum, 4) <= 0
    End Function

    ''' <summary>True when version is below limit, on all four parts.</summary>
    Public Function VersioneMinore_COMPLETA(ByVal version As MyVersion, ByVal limit As MyVersion) As Boolean
        Return Compare(version, limit, 4) < 0
    End Function

End Module
