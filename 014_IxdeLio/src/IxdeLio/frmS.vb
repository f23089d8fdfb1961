Imports CalneZa.EvneZa
Imports CalneZa.StringModule

Namespace IxdeLio
''' <summary>
''' The scaling editor's (FrmScalingEdit) exchange with the panels that open it: the scaling row it edits,
''' whether OK closed it, and the checks of its fields (each field's Tag, else its name or the part of it after the first _, names the row's column).
''' </summary>
Module frmS

    Public Class DatiScalaturaInModifica
        Public RigaSelezionata As DataRow
        Public Modalita As Integer
        Public ConfermaModifiche As Boolean
    End Class

    Public DatiScalatura As New DatiScalaturaInModifica

    Private ReadOnly Suggerimento As New ToolTip

    ''' <summary>
    ''' Checks the number in campo for the column campo.Tag of riga; an empty field takes valoreSeVuoto when
    ''' ammettiVuoto. A wrong number colours the field (segnala) and leaves the row; soloVerifica checks only.
    ''' </summary>
    Public Function ValidaCampoScalatura(ByVal riga As DataRow, ByRef campo As Control, ByVal ammettiVuoto As Boolean, ByVal valoreSeVuoto As String, ByVal soloVerifica As Boolean, ByVal segnala As Boolean) As Boolean
        If riga Is Nothing OrElse campo Is Nothing Then Return False
        Dim colonna As String = If(TypeOf campo.Tag Is String AndAlso CStr(campo.Tag) <> "", CStr(campo.Tag), campo.Name)
        If Not riga.Table.Columns.Contains(colonna) Then colonna = colonna.Substring(colonna.IndexOf("_"c) + 1)
        If Not riga.Table.Columns.Contains(colonna) Then Return False
        Dim testo As String = Trim(campo.Text)
        If testo = "" AndAlso ammettiVuoto Then testo = valoreSeVuoto
        Dim numero As Double
        Dim numerico As Boolean = riga.Table.Columns(colonna).DataType IsNot GetType(String)
        Dim valido As Boolean = Not numerico OrElse Double.TryParse(testo, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, numero)
        If segnala Then campo.BackColor = If(valido, SystemColors.Window, Color.LightCoral)
        If valido AndAlso Not soloVerifica Then
            If numerico Then riga(colonna) = Convert.ChangeType(numero, riga.Table.Columns(colonna).DataType) Else riga(colonna) = testo
        End If
        Return valido
    End Function

    ''' <summary>The scaling in words on its four fields: y = (G1·x + O1) / (G2·x + O2) for type 1, the limits' scaling for type 2.</summary>
    Public Sub AggiornaDescrizioneScalatura(ByVal g1 As Control, ByVal o1 As Control, ByVal g2 As Control, ByVal o2 As Control, ByVal tipo As Integer)
        Dim testo As String = "y = (" & g1.Text & " * x + " & o1.Text & ") / (" & g2.Text & " * x + " & o2.Text & ")"
        If tipo = 2 Then testo = GetLangItem("frmDeviceEditor", "LABEL_C_SCALINGLIMITS", Nothing) & " " & testo
        For Each campo As Control In New Control() {g1, o1, g2, o2}
            Suggerimento.SetToolTip(campo, testo)
        Next
    End Sub

    ''' <summary>True when the object's values of that part (prefisso: Var_, BreakPoint1…3) follow its formula, not its scaling.</summary>
    Public Function ParametroBloccato(ByVal riga As DataRow, ByVal prefisso As String) As Boolean
        If Not prefisso.EndsWith("_") Then prefisso &= "_"
        Return StringaNonNull(riga, prefisso & "FormulaID") <> ""
    End Function

    ''' <summary>The engineering limits (Min, Max) of each part of a calibration row worked out again from its scaling.</summary>
    Public Sub RicalcolaLimitiRiga(ByVal riga As DataRow)
        For Each prefisso As String In New String() {"Var_", "BreakPoint1_", "BreakPoint2_", "BreakPoint3_"}
            If Not riga.Table.Columns.Contains(prefisso & "ScalingID") Then Continue For
            Dim idScalatura As String = StringaNonNull(riga, prefisso & "ScalingID")
            If idScalatura = "" OrElse Not riga.Table.Columns.Contains(prefisso & "Min") OrElse ParametroBloccato(riga, prefisso) Then Continue For
            Dim scala As New GallaNor.ScaleConverter
            If Not GetScalingParameters(riga, DeviceDataSet.Tables("CalibrationScalings"), prefisso & "ScalingID", scala) Then Continue For
            Dim nByte As Integer = CInt(Val(StringaNonNull(riga, If(riga.Table.Columns.Contains(prefisso & "ItemSize"), prefisso & "ItemSize", "NByteSingleValue"))))
            If nByte = 0 Then nByte = 1
            Dim minimo, massimo As Double
            MinMaxIngCalcolato(scala, nByte, 0, StringaNonNull(riga, If(riga.Table.Columns.Contains(prefisso & "Signed"), prefisso & "Signed", "Signed")) = "True", False, minimo, massimo)
            riga(prefisso & "Min") = minimo
            riga(prefisso & "Max") = massimo
        Next
    End Sub

End Module
End Namespace
