Imports CalneZa
Imports GallaNor

''' <summary>
''' Scales a table row from its calibration formula (dtbFormula, with {NAME} variables taken from the
''' device's formula variables): the row gets the linear scaling and the edit range the formula gives.
''' </summary>
Public Class GestoreVariabiliLF

    Public Shared Function Build() As GestoreVariabiliLF
        Return New GestoreVariabiliLF
    End Function

    Public Function CalcolaFormula(ByVal Oggetto As OggettoDescrittoreClass, ByVal IndiceRiga As Integer, ByVal ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), ByVal NByteSingleValue As Integer) As Boolean
        Dim riga As RigaClass = CType(Oggetto.riga(IndiceRiga), RigaClass)
        Dim mn, mx, g1, o1, g2, o2 As Double
        If Not CalneZa.EvneZa.GetFormulaScaling(riga.dtbFormula, ListaVariabiliFormule, NByteSingleValue, Oggetto.Signed, mn, mx, g1, o1, g2, o2) Then Return False
        riga.Scaling = New ScaleConverter(g1, o1, g2, o2)
        riga.MinEdit = mn
        riga.MaxEdit = mx
        Return True
    End Function
End Class

''' <summary>Type of a value read from the ECU (DtbELFVarType); ANONE when none is set, TypeFloat
''' for a floating-point value (the code 3 the display and log converters test).</summary>
Public Enum VarTypeByte As Byte
    ANONE = 0
    TypeFloat = 3
End Enum
