' Works out where a variable lives on a device and how many bytes to use, keeping the result in
' one shared Source that holds a separate address and sizes for online and offline mode. The first
' CalcolaIndirizzoASize overload reads the kind of address from a text reference. The second takes
' the kind and its data already split apart. RicalcolaIndirizzoASize later refreshes the address
' and designed size from the Type, StaticTableIndex or FactoryName stored by either overload.
' AddressIsOk reports whether the chosen mode ended up usable.
Imports CalneZa

Public Class MyVarAddressAndSize
	Implements ICloneable

	Public VarSource As Source

	Public Sub New()
		VarSource = New Source()
	End Sub

	''' <summary>
	''' MemberwiseClone alone would leave both objects pointing at one Source, so the copy's
	''' VarSource is replaced with the result of VarSource.Clone.
	''' </summary>
	Public Function Clone() As Object Implements System.ICloneable.Clone
		Clone = MemberwiseClone()
		CType(Clone, MyVarAddressAndSize).VarSource = CType(VarSource.Clone, Source)
	End Function

	Public Function AddressIsOk(ByVal on_line As Boolean) As Boolean
		' Absolute addresses get a designed size of 0, so for them this is true only when a Size
		' above 0 was passed and stored as CustomSize.
		AddressIsOk = VarSource(on_line).IsOK And (VarSource.VariableDesignedSize(on_line) > 0 Or VarSource.CustomSize(on_line) > 0)
	End Function

	Public Overloads Sub CalcolaIndirizzoASize(ByVal ECTCommObj As SyneBex, ByVal DeviceName As String, ByVal on_line_mode As Boolean, ByVal MagmaString As String, Optional ByVal Size As Integer = 0)
		Dim DeviceSize As Integer
		Dim FSTType As Integer
		Dim FSTAddress As ULong
		Dim FSTSize As Integer
		Dim FSTOffset As Integer

		' Old data is cleared before any check, so a Nothing string still leaves the Source empty.
		VarSource.Initialize()

		If MagmaString Is Nothing Then Exit Sub

		' The branches are tried in order: ValidEsa0x first, then asterisk or numeric text, then
		' an ElfOriented device. A string that matches none leaves VarSource initialized with no
		' Type set.
		If ValidEsa0x(MagmaString) Then
			' variabile diretta
			VarSource.Type = ECTConst.AddressType.AbsoluteAddress

			Try
				VarSource(on_line_mode).SetAddress(ValEsa(MagmaString))
			Catch
				' IF UCODE DOES NOT ADMIT THE DEVICE, IT LEAVES AN EXCEPTION
				VarSource(on_line_mode).Initialize()
				VarSource.VariableDesignedSize(on_line_mode) = 0
			End Try

			VarSource.VariableDesignedSize(on_line_mode) = 0
			If Size > 0 Then
				VarSource.CustomSize(on_line_mode) = Size
			End If

		ElseIf MagmaString.StartsWith("*") Or IsNumeric(MagmaString) Then
			VarSource.Type = ECTConst.AddressType.SCOAddress

			' elimino eventuale asterisco iniziale
			If MagmaString.Length > 1 Then
				' Replace strips every asterisk, so "*12" becomes "12". A lone "*" becomes ""
				' instead, which fails the conversion below.
				MagmaString = Replace(MagmaString, "*", "")
			Else
				MagmaString = ""
			End If

			Try
				' "12" gives index 12. An empty or non-numeric string throws and is caught, so the
				' index becomes -1.
				VarSource.StaticTableIndex = CType(MagmaString, Integer)
			Catch
				VarSource.StaticTableIndex = -1
			End Try

			Dim pippo As New AddressS

			' suppongo che sia una variabile : indirizzo e dimensione languings
			If ECTCommObj.SCO_get_indirizzo_reale_da_Riferimento(on_line_mode, DeviceName, MagmaString, pippo, DeviceSize) Then
				'indirizzo trovato e memorizzo nella var^v()"
				VarSource(on_line_mode) = pippo
				' The looked-up size becomes both the designed size and the default custom size.
				' With DeviceSize 4 and Size 0, CustomSize stays 4. With Size 2, it becomes 2.
				VarSource.VariableDesignedSize(on_line_mode) = DeviceSize
				VarSource.CustomSize(on_line_mode) = DeviceSize
				If Size > 0 Then
					VarSource.CustomSize(on_line_mode) = Size
				End If
			Else
				VarSource(on_line_mode).Initialize()
				VarSource.VariableDesignedSize(on_line_mode) = 0
			End If

		ElseIf ECTCommObj.DevIDVAR(DeviceName).ElfOriented Then
			VarSource.Type = ECTConst.AddressType.FACTORYAddress

			FSTtype = -1
			' FSTtype is preset to -1 so that a lookup that fills nothing in still fails the check
			' below.
			ECTCommObj.DevIDVAR(DeviceName).GetVariableMapAT(MagmaString, "", "", FSTtype, FSTAddress, FSTSize, FSTOffset)
			If FSTtype >= 0 And FSTSize > 0 Then
				VarSource.FactoryName = MagmaString
				VarSource(on_line_mode).SetAddress(FSTAddress)
				VarSource.VariableDesignedSize(on_line_mode) = FSTSize
				VarSource.CustomSize(on_line_mode) = FSTSize

				If Size > 0 Then
					VarSource.CustomSize(on_line_mode) = Size
				End If

			Else
				VarSource(on_line_mode).Initialize()
				VarSource.VariableDesignedSize(on_line_mode) = 0
			End If
		End If

	End Sub

	Public Overloads Sub CalcolaIndirizzoASize(ByVal ECTCommObj As SyneBex, ByVal DeviceName As String, ByVal on_line_mode As Boolean, _
					   ByVal Type As ECTConst.AddressType, ByVal StaticTableIndex As Integer, _
					   ByVal FactoryName As String, ByVal fullAddress As ULong, Optional ByVal Size As Integer = 0)

		Dim DeviceSize As Integer

		Dim FSTtype As Integer
		Dim FSTAddress As ULong
		Dim FSTSize As Integer
		Dim FSTOffset As Integer

		VarSource.Initialize()
		' Type is set even when the matching case below stores nothing. For example, a
		' FACTORYAddress on a device that is not ElfOriented keeps only Type.
		VarSource.Type = Type

		Select Case VarSource.Type

			Case ECTConst.AddressType.AbsoluteAddress
				VarSource(on_line_mode).SetAddress(fullAddress)
				VarSource.VariableDesignedSize(on_line_mode) = 0
				VarSource.CustomSize(on_line_mode) = 0
				If Size > 0 Then
					VarSource.CustomSize(on_line_mode) = Size
				End If

			Case ECTConst.AddressType.FACTORYAddress
				If ECTCommObj.DevIDVAR(DeviceName).ElfOriented Then
					FSTtype = -1
					ECTCommObj.DevIDVAR(DeviceName).GetVariableMapAT(FactoryName, "", "", FSTtype, FSTAddress, FSTSize, FSTOffset)
					If FSTtype >= 0 And FSTAddress >= 0 And FSTSize > 0 Then
						VarSource.FactoryName = FactoryName
						VarSource(on_line_mode).SetAddress(FSTAddress)
						VarSource.VariableDesignedSize(on_line_mode) = FSTSize
						VarSource.CustomSize(on_line_mode) = FSTSize

						If Size > 0 Then
							VarSource.CustomSize(on_line_mode) = Size
						End If

					Else
						VarSource(on_line_mode).Initialize()
						VarSource.VariableDesignedSize(on_line_mode) = 0
					End If
				End If

			Case ECTConst.AddressType.SCOAddress
				VarSource.StaticTableIndex = StaticTableIndex
				Dim pippo As New AddressS

				' suponend che sia una variabile : indirizzo e dimensione languings
				If ECTCommObj.SCO_get_indirizzo_reale_da_Riferimento(on_line_mode, DeviceName, Trim(Str(StaticTableIndex)), pippo, DeviceSize) Then
					'indirizzo trovato e memorizzo nella var^v()"
					VarSource(on_line_mode) = pippo
					VarSource.VariableDesignedSize(on_line_mode) = DeviceSize
					VarSource.CustomSize(on_line_mode) = DeviceSize
					If Size > 0 Then
						VarSource.CustomSize(on_line_mode) = Size
					End If
				Else
					VarSource(on_line_mode).Initialize()
					VarSource.VariableDesignedSize(on_line_mode) = 0
				End If

		End Select

	End Sub

	''' <summary>
	''' This call does not run Initialize, so Type, StaticTableIndex and FactoryName from an earlier
	''' CalcolaIndirizzoASize call are reused. Only the address and VariableDesignedSize of the
	''' given mode are refreshed. CustomSize keeps its earlier value.
	''' </summary>
	Public Sub RicalcolaIndirizzoASize(ByVal ECTCommObj As SyneBex, ByVal DeviceName As String, ByVal on_line_mode As Boolean)
		Dim ScoIndirizzo As AddressS
		Dim ScoDimensione As Integer

		Select Case VarSource.Type
			Case ECTConst.AddressType.SCOAddress
				ScoIndirizzo = New AddressS()
				If ECTCommObj.SCO_get_indirizzo_reale_da_Riferimento(on_line_mode, DeviceName, Trim(Str(VarSource.StaticTableIndex)), ScoIndirizzo, ScoDimensione) Then
					'indirizzo trovato e memorizzo nella var^v()"
					VarSource(on_line_mode) = ScoIndirizzo
					VarSource.VariableDesignedSize(on_line_mode) = ScoDimensione
				Else
					VarSource(on_line_mode).Initialize()
					VarSource.VariableDesignedSize(on_line_mode) = 0
				End If

			Case ECTConst.AddressType.FACTORYAddress
				' ContainsKey is checked before indexing DevIDVAR. If the device is unknown, the
				' stored values are left unchanged.
				If ECTCommObj.DevIDVAR.ContainsKey(DeviceName) AndAlso ECTCommObj.DevIDVAR(DeviceName).ElfOriented Then
					Dim nfst As Integer = -1
					Dim Address As ULong
					Dim DeviceSize As Integer
					Dim DeviceOffset As Integer
					ECTCommObj.DevIDVAR(DeviceName).GetVariableMapAT(VarSource.FactoryName, "", "", nfst, Address, DeviceSize, DeviceOffset)
					If nfst >= 0 And Address >= 0 And DeviceSize > 0 Then
						VarSource(on_line_mode).SetAddress(Address)
						VarSource.VariableDesignedSize(on_line_mode) = DeviceSize
					Else
						VarSource(on_line_mode).Initialize()
						VarSource.VariableDesignedSize(on_line_mode) = 0
					End If
				End If

			' AbsoluteAddress and any other type have nothing to look up, so they stay as they
			' are.
			Case Else

		End Select

	End Sub

End Class
