' Partial form logic that moves values between the property grids and
' FormController.ActiveControl, indexed by the shared _TmpColumnIndex column.
' VerificaAddressMemDump reads the address (row 3), size (row 5) and grouping (row 6) cells of
' _mainGrid, rebuilds the address on a clone of the active control, then copies the result back
' and marks the form changed when something differs. contenuto_memadr_ok checks the row 3 address
' text without changing the cell. Proprieta_CTRL_TIPO_TESTO fills the title, font and colour rows
' from the active control.
#Region "Imports"

Imports TalvaLor
Imports CalneZa
Imports DorroLio
Imports RemoteDeviceManagementInterface
Imports ECTSCLibrary
Imports ECTSCLibrary2
Imports NetComm
Imports PropertiesPanel

#End Region

Namespace MelriZa
    Partial Public Class frmProperties
        Inherits DevComponents.DotNetBar.Metro.MetroForm

        ''' <summary>
        ''' Column read and written in both _mainGrid and _appearanceGrid by every method here;
        ''' being a Byte it can only address columns 0 to 255.
        ''' </summary>
        Private _TmpColumnIndex As Byte


        Public Sub VerificaAddressMemDump()
            ' Returns before reading or changing anything unless EnabledRow reports all three rows
            ' as enabled.
            If Not EnabledRow(_mainGrid, 3) Or Not EnabledRow(_mainGrid, 5) Or Not EnabledRow(_mainGrid, 6) Then Exit Sub 'indirizzo della memoria, dimensione memoria, raggruppa
            Dim Src As String
            Src = CStr(_mainGrid.Rows(3).Cells(_TmpColumnIndex).Value)
            Dim DimensioneMemoria As Integer = FormController.ActiveControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
            Dim DimensioneMemoria2 As Integer
            Try
                ' If the size text makes the parser throw, the cell is reset to 1 and parsed
                ' again, so a bad entry becomes size 1 rather than aborting the update.
                DimensioneMemoria2 = CInt(StringModule.ValTollerante_EsaDecSeparatori(CStr(_mainGrid.Rows(5).Cells(_TmpColumnIndex).Value), False))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
                _mainGrid.Rows(5).Cells(_TmpColumnIndex).Value = 1
                DimensioneMemoria2 = CInt(StringModule.ValTollerante_EsaDecSeparatori(CStr(_mainGrid.Rows(5).Cells(_TmpColumnIndex).Value), False))
            End Try

            Dim Tmp As New MyVarAddressAndSize
            Tmp = FormController.ActiveControl.VarAddressAndSize

            ' The new address and size are built on a clone so they can be compared with the
            ' control's current VarAddressAndSize before anything is assigned.
            Dim RifCtlSrc As CtrlWinClass = DirectCast(FormController.ActiveControl.Clone(), CtrlWinClass)
            Dim RifEsponete As Integer
            ' Maps the grouping byte count to its base-2 exponent, e.g. 4 bytes gives 2. Any value
            ' not listed, including 3, leaves RifEsponete at 0.
            Select Case CInt(_mainGrid.Rows(6).Cells(_TmpColumnIndex).Value)
                Case 1 '8 bit (Byte)
                    RifEsponete = 0
                Case 2 '16 bit (Word)
                    RifEsponete = 1
                Case 4 '32 bit (Double word)
                    RifEsponete = 2
                Case 8 '64 bit (Long word)
                    RifEsponete = 3
                Case 16 'Float 32 bit (Real)
                    RifEsponete = 4
                Case 3 '128 bit (Reserved)
            End Select

            ' Resolves the address text through device 0's communication object for the clone's
            ' base, then overwrites the custom size (and the designed size for Variable addresses)
            ' with the grid value.
            RifCtlSrc.VarAddressAndSize.CalcolaIndirizzoASize(AppContext.AppContext.Devices(0).ECTCommObj, RifCtlSrc.DbMisBasePuro_get(), MelriZaCommonModule.IsGridVisible, Src, 0)
            RifCtlSrc.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) = DimensioneMemoria2
            If RifCtlSrc.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.Variable Then RifCtlSrc.VarAddressAndSize.VarSource.VariableDesignedSize(MelriZaCommonModule.IsGridVisible) = DimensioneMemoria2

            ' Clearing the three text widths to 0 only when the source or grouping actually
            ' changed avoids resetting layout on a no-op edit; _hasChanges records the edit for
            ' the form.
            If Not FormController.ActiveControl.VarAddressAndSize.Equals(RifCtlSrc.VarAddressAndSize) Or Not (FormController.ActiveControl.EsponenteBase2NByteMemDumpRiga = RifEsponete) Then 'indica che la sorgente o la modalità sono modificate
                FormController.ActiveControl.LarghezzaTesto1 = 0
                FormController.ActiveControl.LarghezzaTesto2 = 0
                FormController.ActiveControl.LarghezzaTestoV = 0
                _hasChanges = True
            End If
            If Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Or RifCtlSrc.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTable Then 'Se FullAddress-><0x00000000> altrimenti <Testo Link>
                ' Hex gives no prefix or padding, so an address of 4096 becomes the title
                ' "0x1000".
                FormController.ActiveControl.CustomTitle = "0x" & Hex(RifCtlSrc.VarAddressAndSize.VarSource.FullAddressProperty(MelriZaCommonModule.IsGridVisible).ReadOnlyAddressValue())
                ' Str adds a leading space for non-negative numbers, which Trim removes, e.g.
                ' index 3 appends "(*3)" giving "0x1000(*3)".
                If RifCtlSrc.VarAddressAndSize.VarSource.Type = CalneZa.ECTConst.AddressType.StaticTable Then FormController.ActiveControl.CustomTitle = FormController.ActiveControl.CustomTitle & "(*" & Trim(Str(RifCtlSrc.VarAddressAndSize.VarSource.StaticTableIndex)) & ")" 'Il numero nella tabella!!!!!
            Else
                ' When the device variable table is ElfOriented and the source is not a static
                ' table, the title is the text the user typed.
                FormController.ActiveControl.CustomTitle = Src
            End If
            FormController.ActiveControl.EsponenteBase2NByteMemDumpRiga = RifEsponete
            ' Committed only after the title was built, so the title and the stored address come
            ' from the same clone.
            FormController.ActiveControl.VarAddressAndSize = RifCtlSrc.VarAddressAndSize
            ' Rewrites the grouping cell with the combo item at the exponent position, so a value
            ' of 8 is shown as Items(3).
            _mainGrid.Rows(6).Cells(_TmpColumnIndex).Value = DirectCast(_mainGrid.Rows(6).Cells(_TmpColumnIndex), DataGridViewComboBoxCell).Items(RifEsponete).ToString
        End Sub


        ''' <summary>
        ''' Returns whether the row 3 address text is acceptable; the cleaned text stays local and
        ''' the grid cell is not rewritten.
        ''' </summary>
        Public Function contenuto_memadr_ok() As Boolean
            ' ElfOriented tables accept any text, since it is then used as a link name rather than
            ' a numeric address.
            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented = True Then
                contenuto_memadr_ok = True
                Exit Function
            End If
            contenuto_memadr_ok = False
            Dim temp_contenuto As String
            temp_contenuto = CStr(_mainGrid.Rows(3).Cells(_TmpColumnIndex).Value)
            Dim pos_asterisco As Integer
            Dim LeftTmp As String
            Dim RightTmp As String
            ' Text of zero or one character is always rejected.
            If Len(temp_contenuto) > 1 Then
                ' Only text starting with "0x" (any case) or "*" can pass; anything else falls
                ' through with the result still False.
                If Not Strings.Left(UCase(temp_contenuto), 2) = "0X" And Not Strings.Left((temp_contenuto), 1) = "*" Then
                    temp_contenuto = ""
                    '''''' non va bene!!!
                Else
                    ' A "*" after the first position only strips that character; the result stays
                    ' False in this branch.
                    If InStr(temp_contenuto, "*") > 1 Then
                        pos_asterisco = InStr(temp_contenuto, "*")
                        LeftTmp = Strings.Left(temp_contenuto, pos_asterisco - 1)
                        If pos_asterisco < Len(temp_contenuto) Then
                            RightTmp = Strings.Right(temp_contenuto, Len(temp_contenuto) - pos_asterisco)
                        Else
                            RightTmp = ""
                        End If
                        temp_contenuto = LeftTmp & RightTmp
                    Else
                        If InStr(temp_contenuto, "*") = 1 Then
                            If Len(temp_contenuto) = 1 Then
                            Else
                                RightTmp = Strings.Right(temp_contenuto, Len(temp_contenuto) - 1)
                                ' A leading "*" form is the static table index syntax; after the
                                ' remainder is masked to decimal digits it passes only if at least
                                ' one digit survives.
                                temp_contenuto = "*" & MASCHERA_INPUT_STRINGA_CUSTOM(RightTmp, "0123456789", "")
                                If Len(temp_contenuto) > 1 Then contenuto_memadr_ok = True
                            End If
                        Else
                            ' A bare "0x" with no digits is rejected.
                            If UCase(temp_contenuto) = "0X" Then
                                ''''' devo uscire
                            Else
                                If Len(temp_contenuto) > 1 Then
                                    If (InStr(UCase(temp_contenuto), "X") > 0) And Not (InStr(UCase(temp_contenuto), "X") = 2) Then
                                        temp_contenuto = "0x"
                                        Exit Function
                                    End If
                                End If
                                If InStr(UCase(temp_contenuto), "0X") > 1 Then
                                    pos_asterisco = InStr(UCase(temp_contenuto), "0X")
                                    LeftTmp = Strings.Left(temp_contenuto, pos_asterisco - 1)
                                    If pos_asterisco + 1 < Len(temp_contenuto) Then
                                        RightTmp = Strings.Right(temp_contenuto, Len(temp_contenuto) - (pos_asterisco + 1))
                                    Else
                                        RightTmp = ""
                                    End If
                                    temp_contenuto = LeftTmp & RightTmp
                                    Mid(temp_contenuto, InStr(CShort(UCase(temp_contenuto)), "0X", CStr(1))) = ""
                                Else
                                    If InStr(UCase(temp_contenuto), "0X") = 1 Then
                                        RightTmp = UCase(Strings.Right(temp_contenuto, Len(temp_contenuto) - 2))
                                        ' The part after "0x" is uppercased and masked to hex
                                        ' digits before its length is checked.
                                        temp_contenuto = "0x" & MASCHERA_INPUT_STRINGA_CUSTOM(RightTmp, "0123456789ABCDEF", "")
                                        ' Accepts 1 to 8 hex digits: "0x12345678" has length 10
                                        ' and passes, while nine digits give length 11 and fail.
                                        If Len(temp_contenuto) = 2 Or Len(temp_contenuto) > 10 Then 'SOLO siamo a 0x FINE
                                            contenuto_memadr_ok = False
                                        Else
                                            contenuto_memadr_ok = True
                                        End If
                                    Else

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else

            End If
        End Function
        ''' <summary>
        ''' Title False skips the title and title-font rows and refreshes only the font and value
        ''' colour rows, which are always filled.
        ''' </summary>
        Public Sub Proprieta_CTRL_TIPO_TESTO(Optional ByVal Title As Boolean = True)
            If Title = True Then
                _mainGrid.Rows(8).Cells(_TmpColumnIndex).Value = FormController.ActiveControl.CustomTitle
                ' The title row is shown only when exactly one item is selected in the active
                ' window's controller, because a single title cannot be applied to several
                ' controls.
                _mainGrid.Rows(8).Visible = MelriZaCommonModule.ItemControllers(App.DeviceStatus.CalibrationTools.GetActiveWindowIndex()).CountSelected() = 1

                Me._mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                Me._mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

                ' The title font row is filled but hidden, while rows 2 and 4 show fixed black and
                ' white swatches.
                _appearanceGrid.Rows(0).Cells(_TmpColumnIndex).Value = FontModule.StringaFonte(MelriZaCommonModule.Fonte_Testo_Title)
                _appearanceGrid.Rows(0).Visible = False
                _appearanceGrid.Rows(2).Cells(_TmpColumnIndex).Style.BackColor = Color.Black
                _appearanceGrid.Rows(2).Visible = True
                _appearanceGrid.Rows(4).Cells(_TmpColumnIndex).Style.BackColor = Color.White
                _appearanceGrid.Rows(4).Visible = True

            End If

            _appearanceGrid.Rows(1).Cells(_TmpColumnIndex).Value = FontModule.StringaFonte(FormController.ActiveControl.Fonte)
            ' The Tag keeps the font object itself next to its display string, so later code can
            ' read the font without parsing the text.
            _appearanceGrid.Rows(1).Cells(_TmpColumnIndex).Tag = FormController.ActiveControl.Fonte
            _appearanceGrid.Rows(1).Visible = True

            ' The control stores colours as integers; GetNETColorFromInt turns them into Color
            ' values for the cell backgrounds.
            _appearanceGrid.Rows(3).Cells(_TmpColumnIndex).Style.BackColor = CalneZa.FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomValueForecolor)
            _appearanceGrid.Rows(3).Visible = True
            _appearanceGrid.Rows(5).Cells(_TmpColumnIndex).Style.BackColor = CalneZa.FormAndControlModule.GetNETColorFromInt(FormController.ActiveControl.CustomValueBackcolor)
            _appearanceGrid.Rows(5).Visible = True

            ' Columns 11 and 13 are turned on so the fore and back colour columns appear together
            ' with rows 3 and 5.
            FormController.ColumnVisibility(11) = True '*** FORE COLOR
            FormController.ColumnVisibility(13) = True '*** BACK COLOR
            _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

    End Class
End Namespace
