Imports System.IO
Imports CalneZa
Imports TalvaLor
Imports DorroLio
Imports RemoteDeviceManagementStartStop
Imports DevComponents.DotNetBar.Wizard
Imports DevComponents.DotNetBar
Imports ECTSCLibrary
Imports Nevron.Chart
Imports System.Drawing.Printing
Imports Nevron.Chart.WinForm
Imports DevComponents.DotNetBar.Metro
Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    Private _valueColumnIndex As Byte

#Region "Procedure gestione Grid"

    'Della property Grid dei controlli
    Sub VisibilityParametriScalaturaInFunzioneDellaBitSequence()
        ' The grid may not be built yet, and then there is nothing to show or hide.
        If _scalingGrid Is Nothing Then Exit Sub
        Try
            'Proprietà associate ai bit sequence
            _scalingGrid.Rows(1).Visible = ((FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False) And FormController.ActiveControl.tipo <> 11 'Media
            _scalingGrid.Rows(2).Visible = (FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False 'Minimo
            _scalingGrid.Rows(5).Visible = ((FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False) And FormController.ActiveControl.tipo <> 11 'Media
            _scalingGrid.Rows(6).Visible = (FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False 'Massimo
            _scalingGrid.Rows(3).Visible = ((FormController.ActiveControl.BitSequence = "") _
                        Or FormController.ActiveControl.CommandEnabled = False) And FormController.ActiveControl.tipo <> 11 'Consumo media
            _scalingGrid.Rows(4).Visible = (FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False 'Minimo
            _scalingGrid.Rows(7).Visible = ((FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False) And FormController.ActiveControl.tipo <> 11 'Consumo media
            _scalingGrid.Rows(8).Visible = (FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False 'Massimo
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ' Kept as a separate Try so an exception among rows 1 to 8 still lets rows 9 to 12 be set.
        Try
            ' Rows 11 and 9 are also hidden for tipo 4, but rows 12 and 10 are not.
            _scalingGrid.Rows(11).Visible = ((FormController.ActiveControl.BitSequence = "") _
                                Or FormController.ActiveControl.CommandEnabled = False) _
                                And FormController.ActiveControl.tipo <> 11 _
                                And FormController.ActiveControl.tipo <> 4 'Consumo Giornaliero
            _scalingGrid.Rows(12).Visible = ((FormController.ActiveControl.BitSequence = "") _
                                Or FormController.ActiveControl.CommandEnabled = False)  'Consumo Totale
            _scalingGrid.Rows(9).Visible = ((FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False) _
            And FormController.ActiveControl.tipo <> 11 _
            And FormController.ActiveControl.tipo <> 4 'Timer
            _scalingGrid.Rows(10).Visible = ((FormController.ActiveControl.BitSequence = "") _
            Or FormController.ActiveControl.CommandEnabled = False) ' Email
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows rows 0 and 1 and hides rows 7 to 10; other rows keep their earlier visibility. No Try
    ''' here, so exceptions reach the caller.
    ''' </summary>
    Sub Proprieta_CTRL_TIPO_CALIBRAZIONE()
        'DB Misura
        _mainGrid.Rows(0).Cells(_valueColumnIndex).Value = _
        IO.Path.GetFileNameWithoutExtension(FormController.ActiveControl.DbMisBase)
        _mainGrid.Rows(0).Visible = True
        'Variabile associata al controllo ID
        Dim StringaCon_The_Static_Table_Number_Of_Variable As String = ""
        ' Only when this device is not ElfOriented is the static table index appended. Str pads
        ' positive numbers with a leading space, which Trim removes, so index 12 gives " [12]" and
        ' the cell reads "FactoryName [12]".
        If Global.AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR _
        (FormController.ActiveControl.DbMisBasePuro).ElfOriented = False Then
            StringaCon_The_Static_Table_Number_Of_Variable = " [" & _
            Trim(Str(FormController.ActiveControl.VarAddressAndSize. _
                                    VarSource.StaticTableIndex)) & "]"
        End If
        _mainGrid.Rows(1).Cells(_valueColumnIndex).Value() = _
        FormController.ActiveControl.VarAddressAndSize. _
        VarSource.FactoryName + StringaCon_The_Static_Table_Number_Of_Variable
        ' Tag keeps the bare FactoryName without the " [n]" suffix, so code reading Tag never has
        ' to strip it.
        _mainGrid.Rows(1).Cells(_valueColumnIndex).Tag() = FormController.ActiveControl. _
                    VarAddressAndSize.VarSource.FactoryName
        _mainGrid.Rows(1).Visible = True
        _mainGrid.Rows(9).Visible = False
        _mainGrid.Rows(10).Visible = False
        _mainGrid.Rows(7).Visible = False
        _mainGrid.Rows(8).Visible = False
        ' Sizes are recomputed after the visibility changes so they fit the rows now shown.
        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub


    Sub Proprieta_CTRL_TIPO_DTBGENERAL(ByVal Locale As CtrlWinClass, ByVal Needlook As Boolean)
        'DB Misura
        Try
            ' The file name is shown without folder or extension, so "data\Line1.mdb" appears as
            ' "Line1".
            _mainGrid.Rows(0).Cells(_valueColumnIndex).Value = _
            IO.Path.GetFileNameWithoutExtension(Locale.DbMisBase)
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ' Every main row except row 0 is hidden, including rows shown by an earlier control.
        For Indice As Integer = 0 To _mainGrid.Rows.Count - 1
            Select Case Indice
                Case 0
                    'Recupera le proprieta associate al name
                    _mainGrid.Rows(Indice).Visible = True
                Case Else
                    _mainGrid.Rows(Indice).Visible = False
            End Select
        Next
        ' When Needlook is False the appearance grid is neither filled nor resized.
        If Needlook Then
            'Finestra dell'element
            Try
                ' Value holds the font as text for display, and Tag keeps the font itself.
                _appearanceGrid.Rows(1).Cells(_valueColumnIndex).Value = CalneZa _
                    .FontModule.StringaFonte(Locale.Fonte)
                _appearanceGrid.Rows(1).Cells(_valueColumnIndex).Tag = Locale.Fonte
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            _appearanceGrid.Rows(1).Visible = True
            'Colore del carattere ITEM
            Try
                ' Colours are shown as the cell's back colour rather than as text.
                _appearanceGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = CalneZa _
                    .FormAndControlModule.GetNETColorFromInt(Locale.CustomValueForecolor)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            _appearanceGrid.Rows(3).Visible = True
            'Colore dello sfondo ITEM
            Try
                _appearanceGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = CalneZa _
                    .FormAndControlModule.GetNETColorFromInt(Locale.CustomValueBackcolor)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            _appearanceGrid.Rows(5).Visible = True
            'Colore del carattere TITOLO
            Try
                _appearanceGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = CalneZa _
                    .FormAndControlModule.GetNETColorFromInt(Locale.CustomTitleForeColor)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            _appearanceGrid.Rows(7).Visible = True
            'Colore dello sfondo TITOLO
            Try
                _appearanceGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = CalneZa _
                    .FormAndControlModule.GetNETColorFromInt(Locale.CustomTitleBackColor)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            _appearanceGrid.Rows(9).Visible = True
            ' Only tipo 2 and 11 get the title and auxiliary text position rows, and only while
            ' their ColumnVisibility flag is False.
            Select Case Locale.tipo
                Case 2, 11
                    'Posizione del titolo
                    If FormController.ColumnVisibility(11) = False Then
                        'Esegue il vecchio metodo di correzione dei valori
                        _appearanceGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
                        Try
                            ' CustomTitlePosition is used as an index into the combo items. An
                            ' out-of-range value throws, is logged, and leaves the cell's previous
                            ' value.
                            _appearanceGrid.Rows(11).Cells(_valueColumnIndex).Value = _
                            CType(_appearanceGrid.Rows(11).Cells(_valueColumnIndex), _
                            DataGridViewComboBoxCell).Items _
                            .Item(Locale.CustomTitlePosition).ToString
                        Catch ex As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                        _appearanceGrid.Rows(11).Visible = True
                    End If
                    'Posizione del testo Aux
                    If FormController.ColumnVisibility(13) = False Then
                        'Esegue il vecchio metodo di correzione dei valori
                        _appearanceGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = False
                        Try
                            _appearanceGrid.Rows(13).Cells(_valueColumnIndex).Value = _
                            CType(_appearanceGrid.Rows(13).Cells(_valueColumnIndex), _
                            DataGridViewComboBoxCell).Items _
                            .Item(Locale.CustomAuxiliaryTextPosition).ToString
                        Catch ex As Exception
                            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        End Try
                        _appearanceGrid.Rows(13).Visible = True
                    End If
                ' Every other tipo sets both flags to True, and while they stay True, rows 11 and
                ' 13 are skipped for tipo 2 and 11 as well.
                Case Else
                    FormController.ColumnVisibility(11) = True
                    FormController.ColumnVisibility(13) = True
            End Select
            _appearanceGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            _appearanceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End If
        _mainGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _mainGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        ' These run after the loop that sets every main row's visibility, so what they set is not
        ' undone here.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
    End Sub

#End Region

End Class
End Namespace
