Namespace CommonForms
''' <summary>
''' The device editor window's reload after the special functions (SpeTabManToolStripMenuItem_Click): the ELF
''' read again, the views of what the special functions change (the general page, the ELF settings, the CAN-id
''' list, the descriptors' selector columns, the channels) shown again from the device, and each array panel
''' bound again to its table. Each step works on the window (frmDeviceEditor) and its panels. The ELF symbols
''' form's style and its row in edit, under the names its second copy gives them.
''' </summary>
Module FormHelpers

    ''' <summary>The ELF fileName (GetELFName's full path) read again for the device, with the window's ELF settings.</summary>
    Public Sub ReloadElf(ByVal fileName As String, ByVal checkSumEnabled As Boolean, ByVal elfEcuComp As Boolean, ByVal selectedEcuComp As String, ByVal selectedInsideFiles As Boolean, ByRef onlyCheckSumMessage As Boolean)
        frmDeviceEditor.OpenElf_DialogConfirmation(fileName, checkSumEnabled, elfEcuComp, selectedEcuComp, selectedInsideFiles, onlyCheckSumMessage)
    End Sub

    ''' <summary>The general page's kernel boxes shown again.</summary>
    Public Sub RefreshKernelForm()
        frmDeviceEditor.RefreshKernelForm()
    End Sub

    ''' <summary>The ELF's fields of the general page shown again (ELFData).</summary>
    Public Sub ShowElfData()
        frmDeviceEditor.ValorizzaDatiELF()
    End Sub

    ''' <summary>The CAN-id list shown again (CAN_Id_List).</summary>
    Public Sub RefreshCanIds()
        frmDeviceEditor.CanIDs()
    End Sub

    ''' <summary>The descriptors' panel shown again on CalibrationTypes, whose selector columns may have come or gone.</summary>
    Public Sub RefreshDescriptors()
        Dim navigatore As BindingNavigator = GetTypesControl().TypesNavigator
        CollegaNavigatore(navigatore, "CalibrationTypes")
        If navigatore.BindingSource IsNot Nothing Then navigatore.BindingSource.ResetBindings(True)
    End Sub

    ''' <summary>The channels' grid filled again.</summary>
    Public Sub RefreshChannels()
        GetChannelsControl().RiempiDataGridCanali()
    End Sub

    ''' <summary>An array panel's navigator and grid bound to its table of the device, as the other panels bind theirs.</summary>
    Public Sub BindArrayPanel(ByVal pannello As ArrayContainerControl, ByVal tabella As DataTable)
        If tabella Is Nothing Then Exit Sub
        CollegaNavigatore(pannello.MyNavigator, tabella.TableName)
        pannello.ARRAY_ALL.DataSource = pannello.MyNavigator.BindingSource
    End Sub

    ''' <summary>The window's pages drawn again, the data logger's among them while the device has one.</summary>
    Public Sub RefreshPages()
        frmDeviceEditor.GestionePaginaDatalogger()
        frmDeviceEditor.MainTabs.Refresh()
    End Sub

    ''' <summary>The form given the editor's style.</summary>
    Public Sub ImpostaStile(ByVal form As Form)
        ImpostaControllo(form)
    End Sub

    ''' <summary>The grid's row in edit and its first shown row, kept while the row is written.</summary>
    Private RigaInModifica As Integer = -1
    Private PrimaRigaVisibile As Integer = -1

    Public Sub ImpostaRigaInModifica(ByVal griglia As DataGridView)
        RigaInModifica = If(griglia.CurrentRow Is Nothing, -1, griglia.CurrentRow.Index)
        PrimaRigaVisibile = griglia.FirstDisplayedScrollingRowIndex
    End Sub

    ''' <summary>The kept row made current again and scrolled to where it was.</summary>
    Public Sub ReimpostaRigaInModifica(ByVal griglia As DataGridView)
        If RigaInModifica < 0 OrElse RigaInModifica >= griglia.Rows.Count OrElse griglia.FirstDisplayedCell Is Nothing Then Exit Sub
        griglia.CurrentCell = griglia.Rows(RigaInModifica).Cells(griglia.FirstDisplayedCell.ColumnIndex)
        If PrimaRigaVisibile >= 0 AndAlso PrimaRigaVisibile < griglia.Rows.Count Then griglia.FirstDisplayedScrollingRowIndex = PrimaRigaVisibile
    End Sub

End Module
End Namespace
