' Event handlers for a memory-map editing control. Each handler writes edits from text boxes and
' check boxes into the current row of the "MemoryMap" table in DeviceDataSet, and that row is
' located through MemoryMapNavigator's BindingSource position. Most handlers return at once while
' StartupModule.ApplicationReady is False or CommonModule1.vLockSuMod is True, so updates made
' while the control is being filled do not count as user edits. Text boxes hand off to the shared
' CommonModule1 handlers along with Current_Memory_Pos and the table name. Check boxes write to
' the table themselves and call SetChangedflag only when the value really differs. Other methods
' set enabled and visible states from AbilitazioniInFunzioneDiExpertMode and from the channel type
' of the entry selected in ToDeviceViaComboBox.
Option Explicit On

Imports System.IO
Imports System.Xml.Schema
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports Arction.WinForms.Charting
Imports ValnoTix
Imports CalneZa
Imports lib_a2lgen_DN
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid


Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Every text box here has three handlers (KeyDown, LostFocus, TextChanged) with the same
    ''' shape: two guard checks, then a call to the matching CommonModule1 handler. The parameter
    ''' named e is the sender and m is the event args, so CType(e, TextBox) recovers the box that
    ''' raised the event.
    ''' </summary>
    Private Sub G2ScalingShutDownTime_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles G2ScalingShutDownTime.KeyDown
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        ' KeyDown also passes the KeyEventArgs, so the shared handler can act on the key that was
        ' pressed. LostFocus and TextChanged pass only the box, the position and the table name.
        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub G2ScalingShutDownTime_LostFocus(ByVal e As Object, ByVal m As System.EventArgs) Handles G2ScalingShutDownTime.LostFocus
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub G2ScalingShutDownTime_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles G2ScalingShutDownTime.TextChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O1ScalingShutDownTime_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles O1ScalingShutDownTime.KeyDown
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O1ScalingShutDownTime_LostFocus(ByVal e As Object, ByVal m As System.EventArgs) Handles O1ScalingShutDownTime.LostFocus
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O1ScalingShutDownTime_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles O1ScalingShutDownTime.TextChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O2ScalingShutDownTime_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles O2ScalingShutDownTime.KeyDown
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O2ScalingShutDownTime_LostFocus(ByVal e As Object, ByVal m As System.EventArgs) Handles O2ScalingShutDownTime.LostFocus
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub O2ScalingShutDownTime_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles O2ScalingShutDownTime.TextChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    ''' <summary>
    ''' The check box handlers read the row at BindingSource.Position without checking for -1. They
    ''' therefore expect a current record, and a DBNull in the column would make CInt throw here
    ''' with nothing to catch it.
    ''' </summary>
    Private Sub ManualOffOn_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles ManualOffOn.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
        ' Math.Abs turns a stored -1 (VB's True as an Integer) into 1, so it compares equal to
        ' BoolToInt01's result. For example, stored -1 with the box checked gives 1 = 1, so
        ' nothing is written. Stored 0 with the box checked gives 0 <> 1, so 1 is written and the
        ' changed flag is set.
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("ManualOffOn"))) <> MathModule.BoolToInt01(ManualOffOn.Checked) Then
            ' The write goes to the table by index rather than through the BindingSource. The
            ' binding position and the table row index must therefore refer to the same record.
            DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("ManualOffOn") = MathModule.BoolToInt01(ManualOffOn.Checked)
            SetChangedflag(True)
        End If
    End Sub

    Private Sub AllowRetry_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles AllowRetry.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("AllowRetry"))) <> MathModule.BoolToInt01(AllowRetry.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("AllowRetry") = MathModule.BoolToInt01(AllowRetry.Checked)
            SetChangedflag(True)
        End If
    End Sub

    Private Sub TestIdDevice_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles TestIdDevice.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("TestIdDevice"))) <> MathModule.BoolToInt01(TestIdDevice.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("TestIdDevice") = MathModule.BoolToInt01(TestIdDevice.Checked)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Same compare-then-write pattern as the other check boxes, but the control name and the
    ''' column differ: EditableBox maps to "Editable".
    ''' </summary>
    Private Sub EditableBox_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles EditableBox.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("Editable"))) <> MathModule.BoolToInt01(EditableBox.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("Editable") = MathModule.BoolToInt01(EditableBox.Checked)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' ReadOnlyBox maps to the "ReadOnly" column and follows the same 0/1 comparison before
    ''' writing.
    ''' </summary>
    Private Sub ReadOnlyBox_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles ReadOnlyBox.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
        If Math.Abs(CInt(DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("ReadOnly"))) <> MathModule.BoolToInt01(ReadOnlyBox.Checked) Then
            DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("ReadOnly") = MathModule.BoolToInt01(ReadOnlyBox.Checked)
            SetChangedflag(True)
        End If
    End Sub

    ''' <summary>
    ''' Applies the expert-mode enabling again each time the control becomes visible, so a mode
    ''' change made while it was hidden shows when it returns.
    ''' </summary>
    Private Sub Memory_Control_VisibleChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles Me.VisibleChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        If Me.Visible Then
            VerificaAbilitazioniInFunzioneDiExpertMode()
        End If
    End Sub

    Private Sub Memory_Control_Load(ByVal e As Object, ByVal m As System.EventArgs) Handles MyBase.Load
        ' The navigator is bound before the guard checks, so it stays connected even when the rest
        ' of loading is skipped.
        CollegaNavigatore(MemoryMapNavigator, "MemoryMap")
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        If Me.Visible Then
            ' The panel highlight and the address checks run only when the control is already
            ' visible at load time. A hidden control gets only the enabling step later, from
            ' VisibleChanged.
            CommonModule1.ImpostaInAggiornamentoPerCambioExpertMode(True, True)

            EvidenziaPannelloCorrispondenteATipoTrasmissione()
            VerificheInizialiAIndirizzi()
            ' Sets Delete from expert mode and the record count, so Delete stays off with no
            ' records.
            VerificaAbilitazioniInFunzioneDiExpertMode()
        End If
    End Sub

    Sub VerificaAbilitazioniInFunzioneDiExpertMode()
        ' One expert-mode value enables or disables all editing groups and the Add and Delete
        ' buttons together. Delete also needs at least one record.
        MMMainGB.Enabled = AbilitazioniInFunzioneDiExpertMode
        MMTransmissionGB.Enabled = AbilitazioniInFunzioneDiExpertMode
        MMAddressGB.Enabled = AbilitazioniInFunzioneDiExpertMode
        SRecordGroup.Enabled = AbilitazioniInFunzioneDiExpertMode
        MainCalibrationParametersGroup.Enabled = AbilitazioniInFunzioneDiExpertMode
        ' The learn group needs both LearnEnable checked and the expert-mode value. Turning either
        ' one off hides it.
        learnGB.Visible = LearnEnable.Checked And AbilitazioniInFunzioneDiExpertMode
        BindingNavigatorAddNewItem.Enabled = AbilitazioniInFunzioneDiExpertMode
        ' AndAlso short-circuits, so Count is never read on a Nothing BindingSource.
        BindingNavigatorDeleteItem.Enabled = AbilitazioniInFunzioneDiExpertMode AndAlso MemoryMapNavigator.BindingSource IsNot Nothing AndAlso MemoryMapNavigator.BindingSource.Count > 0
    End Sub

    ''' <summary>
    ''' Refreshes only the Delete button from the record count, without the expert-mode value, and
    ''' does so only while the control is visible. Any exception is sent to SuperDebugPrint instead
    ''' of propagating.
    ''' </summary>
    Sub VerificaVisibilityButtonsMemoryControl()
        If Me.Visible Then
            If MemoryMapNavigator.BindingSource IsNot Nothing Then
                Try
                    BindingNavigatorDeleteItem.Enabled = MemoryMapNavigator.BindingSource.Count > 0
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

            End If
        End If
    End Sub

    Private Sub ExternalApplicationFileName_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles ExternalApplicationFileName.KeyDown
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ExternalApplicationFileName_LostFocus(ByVal e As Object, ByVal m As System.EventArgs) Handles ExternalApplicationFileName.LostFocus
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ExternalApplicationFileName_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles ExternalApplicationFileName.TextChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
        ' Runs after the shared handler has stored the text, so the colour and the parameters box
        ' follow each change to the file name.
        VerificaNomeFileEParametri()
    End Sub

    ''' <summary>
    ''' The parameters box is enabled only when the translated file name exists, and then the name
    ''' shows white. Otherwise the colour depends on the channel type of the selected entry: a
    ''' negative type gives orange, type 4 gives red, and any other type gives red unless the name
    ''' is blank. For example, type 1 with the text "  " trims to "", so the box stays white. With
    ''' no selection (index -1) the colour is left unchanged.
    ''' </summary>
    Public Sub VerificaNomeFileEParametri()
        If IO.File.Exists(TranslatedFileName(ExternalApplicationFileName.Text)) Then
            ExternalApplicationFileName.BackColor = Color.White
            ExternalApplicationParameters.Enabled = True
        Else
            ExternalApplicationParameters.Enabled = False
            If ToDeviceViaComboBox.SelectedIndex >= 0 Then
                Select Case crp_ChannelType(ToDeviceViaComboBox.SelectedIndex)
                    Case Is < 0
                        ExternalApplicationFileName.BackColor = Color.Orange
                    Case 4
                        ExternalApplicationFileName.BackColor = Color.Red
                    Case Else
                        If ExternalApplicationFileName.Text.Trim = "" Then
                            ExternalApplicationFileName.BackColor = Color.White
                        Else
                            ExternalApplicationFileName.BackColor = Color.Red

                        End If
                End Select
            End If
        End If
    End Sub

    Private Sub ExternalApplicationParameters_KeyDown(ByVal e As Object, ByVal m As System.Windows.Forms.KeyEventArgs) Handles ExternalApplicationParameters.KeyDown
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxKeyDownHandler(CType(e, TextBox), m, Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ExternalApplicationParameters_LostFocus(ByVal e As Object, ByVal m As System.EventArgs) Handles ExternalApplicationParameters.LostFocus
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxLostFocusHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub ExternalApplicationParameters_TextChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles ExternalApplicationParameters.TextChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        CommonModule1.TextBoxTextChangedHandler(CType(e, TextBox), Current_Memory_Pos, "MemoryMap")
    End Sub

    Private Sub LoadExternalApplication(ByVal e As Object, ByVal m As System.EventArgs) Handles BrowseExternalApplicationFile.Click
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Dim pathname(0) As String
        ' The last-used browse directory is read per user under the
        ' "LoadExternalApplication"/"Directory" setting.
        Dim LastDir As String = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExternalApplication", "Directory")
        ' If nothing has been saved yet, the browse starts in the data directory plus "\DEVICE\".
        If LastDir = "" Then LastDir = GET_Directory_Data_ECT("") & "\DEVICE\"

        ' pathname has exactly one slot, which ApriFile fills only when it returns True. On cancel
        ' the method returns without touching any setting.
        If ApriFile(FindForm(), pathname, Determina_titolo_filedialog(SharedVars, "Open_Ext_App_Title_Generic", "STANDARD_OPEN"), "", "", LastDir, "File (*.*)|*.*") Then

            ' Saves the folder of the chosen file so the next browse opens there.
            SharedVars.ECTDevicesXMLClassObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "LoadExternalApplication", "Directory", GetPath(pathname(0)))
            ' Setting Text raises TextChanged when the text differs, and that handler stores the
            ' value and re-checks the file.
            ExternalApplicationFileName.Text = pathname(0)

            ' This runs after the new name is in the box, against the row at the current binding
            ' position.
            Azzera_buffer_errori_DB_con_FORZATURA(DeviceDataSet.Tables("MemoryMap").Rows(MemoryMapNavigator.BindingSource.Position), ExternalApplicationFileName)
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' The automatic S19 option is shown only when the selected entry's channel type is 2, and
    ''' negative or any other type hides it. With no selection the visibility is left as it was.
    ''' </summary>
    Public Sub VerificaSeProporreCreazioneAutomaticaS19()
        If ToDeviceViaComboBox.SelectedIndex >= 0 Then
            Select Case crp_ChannelType(ToDeviceViaComboBox.SelectedIndex)
                Case Is < 0
                    AutomaticallyCreateS19CopyOfHdrCptFile.Visible = False

                Case 2
                    AutomaticallyCreateS19CopyOfHdrCptFile.Visible = True

                Case Else
                    AutomaticallyCreateS19CopyOfHdrCptFile.Visible = False
            End Select
        End If
    End Sub

    Private Sub VerificaSeCreareAutomaticaS19(ByVal e As Object, ByVal m As System.EventArgs) Handles AutomaticallyCreateS19CopyOfHdrCptFile.CheckedChanged
        If Not StartupModule.ApplicationReady Then
            Exit Sub
        End If

        If CommonModule1.vLockSuMod = True Then
            Exit Sub
        End If

        Try
            Dim currRow As DataRow
            Dim currIndex As Integer = MemoryMapNavigator.BindingSource.Position
            ' A position of -1 means the list has no current record, so nothing is read or
            ' written.
            If currIndex >= 0 Then
                ' The row is read through the BindingSource's DataRowView, while the write further
                ' down goes to the table by the same index.
                currRow = DirectCast(MemoryMapNavigator.BindingSource.List(currIndex), DataRowView).Row
                Dim SRecordAutoGen As Boolean = False
                ' Rows from a table without the "SRecordAutoGen" column are treated as False.
                If currRow.Table.Columns.Contains("SRecordAutoGen") Then
                    SRecordAutoGen = currRow.Item("SRecordAutoGen")
                End If
                ' Nothing is written unless the box and the stored value differ. For example, with
                ' the column absent and the box checked, True <> False, so the column is added
                ' with default False and then set to True.
                If AutomaticallyCreateS19CopyOfHdrCptFile.Checked <> SRecordAutoGen Then
                    If Not currRow.Table.Columns.Contains("SRecordAutoGen") Then
                        ' The column is added to the whole table, so every row gets it at once.
                        currRow.Table.Columns.Add(AggiungiCampo("SRecordAutoGen", CalneZa.CommonModuleAC.TyDataColumn.BooleanType, False))
                    End If
                    DeviceDataSet.Tables("MemoryMap").Rows(currIndex)("SRecordAutoGen") = AutomaticallyCreateS19CopyOfHdrCptFile.Checked
                    ' The data-source change and the changed flag are both set, and only after the
                    ' value has been written.
                    Settaggio_cambiamento_data_source(True)
                    SetChangedflag(True)

                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a DBNull that cannot become a Boolean, is only logged. The row
            ' may then keep its old value.
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


End Class
End Namespace
