Namespace IxdeLio
''' <summary>
''' Whether the editor's ELF (DeviceModule.ElfClassObject) is read, and the ELF variable that FrmELFSymbolsCheck shows: its address, size in bytes, sign
''' code (ELFVarType: 1 unsigned, 2 signed) and whether it is an array taken at its full size.
''' </summary>
Partial Module globale

    Public ElfCaricato As Boolean

    Public ELFVarAddress As String = ""
    Public ELFVarSize As Integer
    Public ELFVarSignChar As Byte
    Public IsArray As Boolean
    Public UseMaxSize As Boolean

    Public Function ELFVarIsSigned(ByVal signChar As Byte) As Boolean
        Return signChar = 2
    End Function

    ''' <summary>The row's address, size and sign taken again from the ELF variable of its FactoryName, when the ELF holds it.</summary>
    Public Sub AggiornaSimboli(ByVal row As DataRow)
        If ElfClassObject Is Nothing OrElse Not row.Table.Columns.Contains("FactoryName") Then Exit Sub
        Dim name As String = Convert.ToString(row("FactoryName"))
        For Each v As TALDARIO.ELF.Sections.Dwarf_analyzer.ElfObjectType_ECT In ElfClassObject.ListaVariabiliElfOriginale
            If v.DaDll.Name <> name Then Continue For
            If row.Table.Columns.Contains("Address") Then row("Address") = "0x" & Hex(v.DaDll.Address)
            If row.Table.Columns.Contains("NByte") Then row("NByte") = CStr(v.DaDll.byteSize)
            If row.Table.Columns.Contains("ELFVarType") Then row("ELFVarType") = v.DaDll.flagELFVarType
            Exit Sub
        Next
    End Sub

End Module
End Namespace
