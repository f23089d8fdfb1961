' Validates the values in the myCol column of _commandGrid and copies them into
' FormController.ActiveControl. It also shows or hides grid rows to match the active control's
' settings. Each Verifica_ method handles one fixed row. It returns when EnabledRow reports that
' row disabled, and does nothing while that row's GroupFlags entry is set. Otherwise it turns the
' cell text into a number, clamping numeric rows and writing corrected text back. Only a number
' that differs from the control's property is assigned, and that sets _hasChanges.
' UpdateRowVisibility drives both _commandGrid and _scalingGrid from BitSequence, CommandEnabled
' and tipo.
Imports TalvaLor
Imports DorroLio
Imports CalneZa

Namespace MelriZa
Partial Public Class frmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Variabili a livello di modulo"

    ''' <summary>
    ''' Column index used by every check below to read and write the value cells of _commandGrid.
    ''' </summary>
    Private myCol As Byte

    Private dgCommand As DBDataGridView

#End Region

#Region "Private subs/functions"

    ''' <summary>
    ''' Verifica validita dei parametri CommandImage_type.
    ''' </summary>
    Public Sub Verifica_CommandImage_type()
        ' se la riga non è abilitata, esco
        If Not EnabledRow(_commandGrid, 3) Then
            ' esco dalla routine
            Exit Sub
        End If
        ' Keeps its default of 0 when the cell text matches neither combo item, so unmatched text
        ' is stored like the first item.
        Dim myImage_type As Byte
        If Not FormController.GroupFlags(3) Then
            Dim myItem As String = _commandGrid.Rows(3).Cells(myCol).Value
            ' The cell text is compared with the item strings rather than a selected index, so the
            ' combo's list order decides the number: item 0 gives 0 and item 1 gives 1.
            If myItem = CType(_commandGrid.Rows(3).Cells(myCol), DataGridViewComboBoxCell).Items(0).ToString Then
                myImage_type = 0
            ElseIf myItem = CType(_commandGrid.Rows(3).Cells(myCol), DataGridViewComboBoxCell).Items(1).ToString Then
                myImage_type = 1
            Else
            End If
            ' Comparing first means an unchanged selection leaves the control and _hasChanges
            ' untouched.
            If FormController.ActiveControl.CommandImage_Type <> myImage_type Then
                FormController.ActiveControl.CommandImage_Type = myImage_type
                ' Only an actual type change clears CommandSizeIsDefined and sets
                ' LastAssignedSwitchStatus to 255.
                FormController.ActiveControl.CommandSizeIsDefined = False
                FormController.ActiveControl.LastAssignedSwitchStatus = 255
                _hasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verifica validita dei parametri CommandSize.
    ''' </summary>
    Public Sub Verifica_CommandSize()
        Dim mySize As Integer

        ' se la riga non è abilitata, esco
        If Not EnabledRow(_commandGrid, 5) Then
            ' esco dalla routine
            Exit Sub
        End If
        If _commandGrid IsNot Nothing Then
            If _commandGrid.Rows(5) IsNot Nothing Then
                If Not FormController.GroupFlags(5) Then
                    Try
                        ' Assigning the cell value to an Integer converts the text. Text that
                        ' cannot convert throws, and the Catch replaces it with 50 and writes that
                        ' back to the cell.
                        mySize = _commandGrid.Rows(5).Cells(myCol).Value
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        mySize = 50
                        _commandGrid.Rows(5).Cells(myCol).Value = mySize.ToString
                    End Try
                    ' Clamps to 15..300 and rewrites the cell so the grid shows what is stored:
                    ' "8" becomes 15, "450" becomes 300, and "120" is kept.
                    If mySize < 15 Then
                        mySize = 15
                        _commandGrid.Rows(5).Cells(myCol).Value = mySize.ToString
                    End If
                    If mySize > 300 Then
                        mySize = 300
                        _commandGrid.Rows(5).Cells(myCol).Value = mySize.ToString
                    End If
                    If FormController.ActiveControl.CommandSize <> mySize Then
                        FormController.ActiveControl.CommandSize = mySize
                        _hasChanges = True
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verifica validita dei parametri CommandHue.
    ''' </summary>
    Public Sub Verifica_CommandHue()
        Dim myHue As Integer
        Dim myColor As Color
        Dim result As Bitmap
        Dim avColor As Color

        ' se la riga non è abilitata, esco
        If Not EnabledRow(_commandGrid, 6) Then
            ' esco dalla routine
            Exit Sub
        End If
        If _commandGrid IsNot Nothing Then
            If _commandGrid.Rows(6) IsNot Nothing Then
                If Not FormController.GroupFlags(6) Then
                    Try
                        ' Same conversion as in Verifica_CommandSize, but unconvertible text falls
                        ' back to 0 and is written back.
                        myHue = _commandGrid.Rows(6).Cells(myCol).Value
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        myHue = 0
                        _commandGrid.Rows(6).Cells(myCol).Value = myHue.ToString
                    End Try
                    ' Hue is kept within 0..360: "-20" becomes 0 and "400" becomes 360.
                    If myHue < 0 Then
                        myHue = 0
                        _commandGrid.Rows(6).Cells(myCol).Value = myHue.ToString
                    End If
                    If myHue > 360 Then
                        myHue = 360
                        _commandGrid.Rows(6).Cells(myCol).Value = myHue.ToString
                    End If
                    If FormController.ActiveControl.CommandHue <> myHue Then
                        FormController.ActiveControl.CommandHue = myHue
                        _hasChanges = True
                    End If
                    ' per ora mi limito a provare a modificare il colore della cella, per rappresentare il nuovo HUE
                    myColor = GetAverageColor(My.Resources.pressedQFlat, My.Resources.pressedQFlat.Width * 0.25, My.Resources.pressedQFlat.Width * 0.5, My.Resources.pressedQFlat.Height * 0.25, My.Resources.pressedQFlat.Height * 0.5)
                    ' Runs on every check, changed or not, so the cell colour is refreshed even
                    ' when the hue was already stored. CommandHue equals myHue at this point.
                    result = ChangeHue(FormController.ActiveControl.CommandHue, My.Resources.pressedQFlat)
                    ' Averages a region of the hue-shifted bitmap defined by a quarter and a half
                    ' of its width and height. The result colours the cell's background as a
                    ' preview of the chosen hue.
                    avColor = GetAverageColor(result, result.Width * 0.25, result.Width * 0.5, result.Height * 0.25, result.Height * 0.5)
                    _commandGrid.Rows(6).Cells(myCol).Style.BackColor = avColor
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Verifica validita dei parametri CommandShortCut.
    ''' </summary>
    Public Sub Verifica_CommandShortCut()
        ' se la riga non è abilitata, esco
        If Not EnabledRow(_commandGrid, 4) Then
            ' esco dalla routine
            Exit Sub
        End If
        ' Stays 0 when the cell text matches none of the ten combo items.
        Dim myHotKey As Byte
        If Not FormController.GroupFlags(4) Then
            Dim myItem As String = _commandGrid.Rows(4).Cells(myCol).Value
            ' Combo items 0 to 9 map in order to shortcut indexes 0 to 9, matched by their text.
            If myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(0).ToString Then
                myHotKey = 0
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(1).ToString Then
                myHotKey = 1
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(2).ToString Then
                myHotKey = 2
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(3).ToString Then
                myHotKey = 3
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(4).ToString Then
                myHotKey = 4
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(5).ToString Then
                myHotKey = 5
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(6).ToString Then
                myHotKey = 6
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(7).ToString Then
                myHotKey = 7
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(8).ToString Then
                myHotKey = 8
            ElseIf myItem = CType(_commandGrid.Rows(4).Cells(myCol), DataGridViewComboBoxCell).Items(9).ToString Then
                myHotKey = 9
            Else
            End If
            ' Assigns and flags a change only when the index differs from the one already on the
            ' control.
            If FormController.ActiveControl.CommandShortCutIndex <> myHotKey Then
                FormController.ActiveControl.CommandShortCutIndex = myHotKey
                _hasChanges = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aggiorna la visibilita delle righe DataGridView che riguardano la configurazione, a seconda che il comando abbia 
    ''' sequenza di bit o meno.
    ''' </summary>
    Private Sub UpdateRowVisibility()
        If _commandGrid Is Nothing Then
            Exit Sub
        End If
        Dim mostra_Range As Boolean
        Dim mostra_PresetCommandRange As Boolean
        ' Rows 1 and 2 of _commandGrid are visible only while the control's BitSequence is empty.
        mostra_Range = FormController.ActiveControl.BitSequence = ""

        Try
            _commandGrid.Rows(1).Visible = mostra_Range
            _commandGrid.Rows(2).Visible = mostra_Range
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        ' Range rows need tipo other than 11 and either an empty BitSequence or a disabled
        ' command. For example, tipo 11 with an empty BitSequence hides the range rows but keeps
        ' the preset rows. VB's And and Or evaluate every operand.
        mostra_PresetCommandRange = (FormController.ActiveControl.tipo <> 11) And (FormController.ActiveControl.BitSequence = "" Or Not FormController.ActiveControl.CommandEnabled)
        Dim mostra_PresetCommand As Boolean = FormController.ActiveControl.BitSequence = "" Or Not FormController.ActiveControl.CommandEnabled
        ' Without a scaling grid, only the _commandGrid rows are updated.
        If _scalingGrid Is Nothing Then
            Exit Sub
        End If
        ' Row 1 serves as the marker for the odd range rows 1, 3, 5, 7, 9 and 11. These rows are
        ' rewritten only when row 1's visibility differs from the target.
        If _scalingGrid.Rows(1).Visible <> mostra_PresetCommandRange Then
            Try
                _scalingGrid.Rows(1).Visible = mostra_PresetCommandRange
                _scalingGrid.Rows(5).Visible = mostra_PresetCommandRange
                _scalingGrid.Rows(3).Visible = mostra_PresetCommandRange
                _scalingGrid.Rows(7).Visible = mostra_PresetCommandRange
                ' Row 11 is additionally hidden whenever tipo is 4, even if the other range rows
                ' are shown.
                _scalingGrid.Rows(11).Visible = mostra_PresetCommandRange And FormController.ActiveControl.tipo <> 4
                _scalingGrid.Rows(9).Visible = mostra_PresetCommandRange
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

        End If


        ' Row 2 plays the same marker role for the even preset rows 2 to 12, and row 12 is
        ' likewise hidden for tipo 4.
        If _scalingGrid.Rows(2).Visible <> mostra_PresetCommand Then
            Try
                _scalingGrid.Rows(2).Visible = mostra_PresetCommand
                _scalingGrid.Rows(6).Visible = mostra_PresetCommand
                _scalingGrid.Rows(4).Visible = mostra_PresetCommand
                _scalingGrid.Rows(8).Visible = mostra_PresetCommand
                _scalingGrid.Rows(12).Visible = mostra_PresetCommand And FormController.ActiveControl.tipo <> 4
                _scalingGrid.Rows(10).Visible = mostra_PresetCommand
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Has the EventHandler signature so it can be attached to grid events. Each call re-lays out
    ''' the columns through RisistemaColonne.
    ''' </summary>
    Private Sub V_Selezione_cell(sender As Object, e As EventArgs)
        RisistemaColonne()
    End Sub

#End Region

End Class
End Namespace
