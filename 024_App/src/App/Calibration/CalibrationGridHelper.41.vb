' Drives the editing of one calibration object whose tipondim is 1 or 2 through the shared
' CalibrationEditor, then writes the result to the device and, when online with TabelType 1,
' straight to memory through SendCalibrationMessage. EditCalibrationObject and
' LoadCalibrationObject follow the same sequence. PrepareCellEdit fills a descriptor and
' selchange_proibito is raised. InizializzaDati then loads the editor with the calibration's data
' and RequestedByteType. The changed data is written and passed to RecuperaDatiModificati, and
' only then is the flag lowered. The remaining routines find tree nodes named by an object's
' places, unload reference calibrations, classify object types, clear two animation channel titles
' and copy a grid to the clipboard with a localised decimal separator.
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports System.Data.OleDb
Imports GallaNor.OggettoDescrittoreModule
Imports GallaNor.PlotLibClass_Signals
Imports GallaNor.PlotLibModule
Imports RemotableChartValueGetSetInterface.ECTChartCommandsCharts
Imports DevComponents.DotNetBar.Controls
Imports GallaNor
Imports CalneZa
Imports GallaNor.TransProtocolModule
Imports CalneZa.EvneZa
Imports ECTReportSupport
Imports RemoteDeviceManagementInterface
Imports DorroLio.FileTypesModule
Imports DorroLio.ReportsUtilityModule
Imports RemoteDeviceManagementStartStop
Imports RemotableChartValueGetSetStartStop
Imports AppState
Imports AppState2
Imports CalibrationEditor
Imports CalibrationEditor2
Imports MessageDisplay
Imports AppWindowState
Imports Calibration.Comparison

Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Module-wide value handed to InizializzaDati by both edit routines; whatever was last
    ''' assigned here applies to every later edit of any calibration.
    ''' </summary>
    Public RequestedByteType As Integer

    ''' <summary>
    ''' Edits the object at objIndex only after asking the user. Editor changes are written to the
    ''' device on Yes, and on No the editor's default-restoring call runs instead. In both cases the
    ''' data is passed to RecuperaDatiModificati before ApplyObjectChange runs.
    ''' </summary>
    Public Sub EditCalibrationObject(ByVal ownerForm As System.Windows.Forms.Form, ByVal calibIndex As Integer, ByVal objIndex As Integer)
        'GESTIONE EVENTO MODIFICA CELLA IN REAL


        Dim descriptor As OggettoDescrittoreClass = Nothing
        Dim retIndexA, retIndexB As Integer
        Dim aRetScaleConverter As New ScaleConverter
        Dim retValueA, retValueB As Double
        Dim retTextA As String = ""
        Dim retTextB As String = ""
        Dim retTextC As String = ""
        Dim aRetGridBPsIndexes As New List(Of GridBPsIndexes)
        Dim retValueC, retValueD As Double
        Dim retTextD As String = ""
        Dim retTextE As String = ""
        Dim retTextF As String = ""
        Dim retArrayA() As Double = New Double(-1) {}
        Dim retTextG As String = ""
        Dim retTextH As String = ""
        Dim retTextI As String = ""
        Dim retArrayB() As Double = New Double(-1) {}

        ' Index 0 and empty slots in OGGETTI_ARRAY are never edited.
        If objIndex = 0 Then
            Exit Sub
        End If
        If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex) Is Nothing Then
            Exit Sub
        End If

        ' Only tipondim 1 or 2 goes on; any other value leaves the editor untouched.
        Select Case CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).tipondim
            Case 1, 2
                'OK
            Case Else
                Exit Sub
        End Select

        ' The grid selection is saved before PrepareCellEdit, which must return True for anything
        ' else to happen; of all the variables passed for it to fill, only descriptor is used
        ' afterwards.
        CalibrationFormHelper.SaveGridSelection(calibIndex)
        If CalibrationFormHelper.PrepareCellEdit(calibIndex, objIndex, descriptor, -1, -1, retIndexA, retIndexB, aRetScaleConverter, retValueA, retValueB, retTextA, retTextB, retTextC, aRetGridBPsIndexes, retValueC, retValueD, retTextD, retTextE, retTextF, retArrayA, retTextG, retTextH, retTextI, retArrayB) Then
            ' Stays True from here to the end of this branch, covering the editor call, the
            ' question, the writes and ApplyObjectChange.
            CalibrationGlobals.Calibrations(calibIndex).selchange_proibito = True
            ' The table's modified flag is copied into aVettoreCorrente, handed to InizializzaDati
            ' and RecuperaDatiModificati, and on Yes stored back with SetTableModified.
            Dim aVettoreCorrente As Boolean = CalibrationGlobals.IsTableModified(calibIndex)
            ' The start position comes from the grid's first visible Bp2 and Bp1, and the sizes
            ' from the descriptor filled by PrepareCellEdit.
            ApplicationModule.CalibrationEditor.InizializzaDati(calibIndex, _
            CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo, _
            CalibrationGlobals.Calibrations(calibIndex).StepChangedBufferInfo, _
            CalibrationGlobals.Calibrations(calibIndex).ECTCommObj, _
            CalibrationGlobals.Calibrations(calibIndex).CalibECTDevicesXMLClassObj, _
            CalibrationGlobals.CalibrationMenus(calibIndex), _
            descriptor, _
            ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, _
            CalibrationGlobals.LanguageId, _
            ApplicationModule.ContentArray, _
            CalibrationGlobals.Calibrations(calibIndex).Tabella_array_0based, _
            aVettoreCorrente, _
            CalibrationGlobals.Calibrations(calibIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.Devicename).LSBMSB, _
            RequestedByteType, DefaultMode, _
            GetFirstBp2Visible(calibIndex, objIndex), _
            GetFirstBp1Visible(calibIndex, objIndex), _
            descriptor.Bp2Count, _
            descriptor.Bp1Count, _
            CalibrationGlobals.Calibrations(calibIndex).BPModificabileNelVettoreCorrente, CalibrationModeFlags, CalibrationGlobals.Calibrations(calibIndex).SessionDataLocalCopy)

            ' Nothing is asked, written or refreshed when the editor reports the array unchanged.
            If ApplicationModule.CalibrationEditor.Vettore_immutato = False Then
                Dim RispostaYesNo As MsgBoxResult
                Dim aCommandLineArray(-1) As String
                ' Message 39 is shown as a Yes/No question with an empty argument list.
                RispostaYesNo = MessageService.ShowMessage(My.Forms.MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNo, 39, aCommandLineArray)
                If RispostaYesNo = MsgBoxResult.Yes Then
                    WriteArrayToDevice(ownerForm, calibIndex, objIndex)
                Else
                    ' On No, RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE runs instead of the
                    ' device write; the RecuperaDatiModificati call below still happens.
                    ApplicationModule.CalibrationEditor.RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE()
                End If
                ' Runs for both answers and receives ContentArray, the table, the modified flag
                ' and StepChangedBufferInfo.
                ApplicationModule.CalibrationEditor.RecuperaDatiModificati(ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(calibIndex).Tabella_array_0based, aVettoreCorrente, CalibrationGlobals.Calibrations(calibIndex).StepChangedBufferInfo)
                If RispostaYesNo = MsgBoxResult.Yes Then
                    CalibrationGlobals.SetTableModified(calibIndex, aVettoreCorrente)
                    ' The address is the selected table's absolute start plus the object's
                    ' byte_inizio; e.g. a table at &H4000 and an object starting at byte &H20 send
                    ' &H4020, with lunghezza_in_bytes as the length.
                    If CalibrationEditorModule.IsOnline And CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.TabelType = 1 Then
                        'ASSOLUTE: SCRIVO DIRETTAMENTE SULLA MAPPA
                        SendCalibrationMessage(calibIndex, (CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QByte), CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte)
                    End If
                End If
                ' Called with True whichever answer was given, as long as the editor reported a
                ' change.
                CalibrationFormHelper.ApplyObjectChange(calibIndex, objIndex, True)
            End If
            CalibrationGlobals.Calibrations(calibIndex).selchange_proibito = False
        End If

    End Sub

    ''' <summary>
    ''' Same editor round trip as EditCalibrationObject but with no question: a reported change, or
    ''' forceChange, writes the array and stores the flag. Unlike EditCalibrationObject it neither
    ''' checks objIndex 0, an empty slot or tipondim before PrepareCellEdit, nor saves the grid
    ''' selection or calls ApplyObjectChange.
    ''' </summary>
    Public Sub LoadCalibrationObject(ByVal ownerForm As System.Windows.Forms.Form, ByVal calibIndex As Integer, ByVal objIndex As Integer, Optional ByVal forceChange As Boolean = False)

        'gestione evento modifica stato in real se nro Byte associati = nro oggetto.
        'in tal caso il valore + grande o + piccolo che posso modificare è dovuto ad altri oggetti. 
        Dim descriptor As OggettoDescrittoreClass
        Dim retIndexA As Integer
        Dim retIndexB As Integer
        Dim aRetScaleConverter As New ScaleConverter
        Dim retValueA, retValueB As Double
        Dim retTextA As String = ""
        Dim retTextB As String = ""
        Dim retTextC As String = ""
        Dim aRetGridBPsIndexes As New List(Of GridBPsIndexes)
        Dim retValueC, retValueD As Double
        Dim retTextD As String = ""
        Dim retTextE As String = ""
        Dim retTextF As String = ""
        Dim retArrayA() As Double = New Double(-1) {}
        Dim retTextG As String = ""
        Dim retTextH As String = ""
        Dim retTextI As String = ""
        Dim retArrayB() As Double = New Double(-1) {}
        Dim Real_index As Integer
        Dim Real_stato As Integer

        Dim NrDimX As Integer
        Dim NrDimY As Integer

        descriptor = Nothing
        If CalibrationFormHelper.PrepareCellEdit(calibIndex, objIndex, descriptor, -1, -1, retIndexA, retIndexB, aRetScaleConverter, retValueA, retValueB, retTextA, retTextB, retTextC, aRetGridBPsIndexes, retValueC, retValueD, retTextD, retTextE, retTextF, retArrayA, retTextG, retTextH, retTextI, retArrayB) Then


            CalibrationGlobals.Calibrations(calibIndex).selchange_proibito = True
            'POSSO FORZARE IL VALORE IN REAL NEL RANGE
            NrDimY = 0
            NrDimX = 0
            ' Sizes come from the object itself: tipondim 1 with Bp1Count 16 gives NrDimY 1 and
            ' NrDimX 16; tipondim 2 gives Bp2Count by Bp1Count; any other tipondim leaves both at
            ' 0.
            Select Case CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).tipondim
                Case 1
                    NrDimY = 1
                    NrDimX = CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).Bp1Count
                Case 2
                    NrDimY = CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).Bp2Count
                    NrDimX = CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).Bp1Count
            End Select

            ' Only the object currently selected in the calibration (indice_oggetto) starts at its
            ' first visible breakpoints; any other object starts at 1, 1.
            If objIndex = CalibrationGlobals.Calibrations(calibIndex).indice_oggetto Then
                Real_index = GetFirstBp2Visible(calibIndex, objIndex)
                Real_stato = GetFirstBp1Visible(calibIndex, objIndex)
            Else
                Real_index = 1
                Real_stato = 1
            End If
            Dim aVettoreCorrente As Boolean = CalibrationGlobals.IsTableModified(calibIndex)
            ApplicationModule.CalibrationEditor.InizializzaDati(calibIndex, _
            CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo, _
            CalibrationGlobals.Calibrations(calibIndex).StepChangedBufferInfo, _
            CalibrationGlobals.Calibrations(calibIndex).ECTCommObj, _
            CalibrationGlobals.Calibrations(calibIndex).CalibECTDevicesXMLClassObj, _
            CalibrationGlobals.CalibrationMenus(calibIndex), _
            descriptor, _
            ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, _
            CalibrationGlobals.LanguageId, _
            ApplicationModule.ContentArray, _
            CalibrationGlobals.Calibrations(calibIndex).Tabella_array_0based, _
            aVettoreCorrente, _
            CalibrationGlobals.Calibrations(calibIndex).ECTCommObj.DevIDVAR(CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.Devicename).LSBMSB, _
            RequestedByteType, DefaultMode, _
            Real_index, Real_stato, _
            NrDimY, _
            NrDimX, _
            CalibrationGlobals.Calibrations(calibIndex).BPModificabileNelVettoreCorrente, CalibrationModeFlags, CalibrationGlobals.Calibrations(calibIndex).SessionDataLocalCopy)


            ' Both operands are plain Booleans, so forceChange alone triggers the write even when
            ' the editor reports the array unchanged.
            If ApplicationModule.CalibrationEditor.Vettore_immutato = False Or forceChange Then 'nella selez cella abbiamo force change 
                'SCRIVO IN DIRECT SUL VETTORE CORRENTE
                WriteArrayToDevice(ownerForm, calibIndex, objIndex)
                ApplicationModule.CalibrationEditor.RecuperaDatiModificati(ApplicationModule.ContentArray, CalibrationGlobals.Calibrations(calibIndex).Tabella_array_0based, aVettoreCorrente, _
                CalibrationGlobals.Calibrations(calibIndex).StepChangedBufferInfo)
                ' Unlike the Yes path in EditCalibrationObject, the flag is stored back every time
                ' this branch runs.
                CalibrationGlobals.SetTableModified(calibIndex, aVettoreCorrente)
                ' Same absolute address as in EditCalibrationObject, here converted with CUInt
                ' before being widened to the ULong parameter.
                If CalibrationEditorModule.IsOnline And CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.TabelType = 1 Then
                    'ASSOLUTE: SCRIVO DIRETTAMENTE SULLA MAPPA
                    SendCalibrationMessage(calibIndex, CUInt(CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).byte_inizio.QByte), _
                    CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).lunghezza_in_bytes.QByte)
                End If
            End If

            CalibrationGlobals.Calibrations(calibIndex).selchange_proibito = False
        End If

    End Sub

    ''' <summary>
    ''' Sends command 1300 for the given address and byte length through CalibrationProgressMonitor,
    ''' together with the table's modified flag; offline it does nothing, even though both callers
    ''' already check IsOnline.
    ''' </summary>
    Public Sub SendCalibrationMessage(ByVal calibIndex As Integer, ByVal address As ULong, ByVal length As Integer)
        If CalibrationEditorModule.IsOnline Then

            CalibrationProgressMonitor.SendCommand(calibIndex, _
                CalibrationGlobals.IsTableModified(calibIndex), 1300, _
                address, _
                length)
        End If
    End Sub

    ''' <summary>
    ''' For each place of the object, the node named by it is looked up and, when found,
    ''' UpdateComparisonColumns runs on that node's parent with False; places with no matching node
    ''' are skipped.
    ''' </summary>
    Public Sub SelectPlacedNodes(ByVal calibIndex As Integer, ByVal objIndex As Integer, ByVal showNodes As Boolean)
        'cerco tutti i places relativi ad 1 oggetto e li mostro
        'evidentemente in questo caso dovrò avere caso mai + di un  device principale
        For Each place As String In CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).Places
            Dim node As DevComponents.AdvTree.Node = FindDeviceNode(calibIndex, place)
            If node IsNot Nothing Then
                ComparisonHelpers.UpdateComparisonColumns(calibIndex, node.Parent, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Place strings are split on ';' and the second field is the node text, so a place needs at
    ''' least one ';' or parts(1) throws; e.g. "X;Sensor" looks for "Sensor". Only the direct
    ''' children of the first root node are searched, the first matching text wins, and Nothing is
    ''' returned for an empty tree or no match.
    ''' </summary>
    Public Function FindDeviceNode(ByVal calibIndex As Integer, ByVal place As String) As DevComponents.AdvTree.Node
        Dim parts() As String, nodeText As String
        parts = Split(place, ";")
        nodeText = parts(1)
        If CalibrationGlobals.CalibrationMenus(calibIndex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            For Each node As DevComponents.AdvTree.Node In CalibrationGlobals.CalibrationMenus(calibIndex).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes
                If node.Text = nodeText Then
                    Return node
                End If
            Next
        End If
        Return Nothing
    End Function

    Public Sub RefreshLoadedCalibrations()
        ' Walks every slot of Calibrations from index 0. It unloads the reference calibration of
        ' each loaded calibration that is not itself a reference type and has one loaded, and
        ' reloads nothing.
        For i As Integer = 0 To UBound(CalibrationGlobals.Calibrations)
            If CalibrationGlobals.Calibrations(i).FormLoaded Then
                If Not CalibrationGlobals.Calibrations(i).ReferenceCalibrationType Then
                    If CalibrationGlobals.Calibrations(i).ReferenceCalibrationLoaded Then
                        ComparisonHelpers.UnloadReferenceCalibration(i)
                    End If
                End If
            End If
        Next
    End Sub

    Public Function IsEditableObjectType(ByVal calibIndex As Integer, ByVal objIndex As Integer) As Boolean
        ' Types listed here return False; every other tipo, including 21 and any value above 30,
        ' returns True.
        Select Case CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(objIndex).tipo
            Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, _
            22, 23, 24, 25, 26, 27, 28, 29, 30
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Only channels 1 and 2 are cleared, both their custom title and their source factory name.
    ''' </summary>
    Public Sub ClearAnimationChannelTitles(ByVal calibIndex As Integer)
        CalibrationGlobals.Calibrations(calibIndex).CanaliAnimazioni(1).CustomTitle = ""
        CalibrationGlobals.Calibrations(calibIndex).CanaliAnimazioni(1).VarAddressAndSize.VarSource.FactoryName = ""
        CalibrationGlobals.Calibrations(calibIndex).CanaliAnimazioni(2).CustomTitle = ""
        CalibrationGlobals.Calibrations(calibIndex).CanaliAnimazioni(2).VarAddressAndSize.VarSource.FactoryName = ""
    End Sub

    ''' <summary>
    ''' Copies the grid's clipboard content without headers, reads it back as text and passes it to
    ''' SostituisciStringa with '.' and SeparatoreDecimali. That text is then written back, so the
    ''' clipboard ends up holding only plain text in place of the grid's other formats.
    ''' </summary>
    Public Sub CopyGridToClipboard(ByVal grid As DataGridViewX)
        'METTE IL CONTENUTO DELLR GRID IN CLIPBOARD


        'La misura ricopiata non è corretta per problemi di separatore dec. Aprendo l'Excel e mettendolo a Inglese
        ' i dati in clipboard sono corretti.
        Try
            grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
            Dim dataObj As DataObject = grid.GetClipboardContent()
            Clipboard.SetDataObject(dataObj)
            Dim mystr As String = Clipboard.GetText(TextDataFormat.Text)
            ' Every '.' in the copied text is handed over, not only decimal points in numbers.
            SostituisciStringa(mystr, ".", SeparatoreDecimali)
            Clipboard.SetText(mystr, TextDataFormat.Text)
        Catch ex As Exception
            ' Failures, such as an empty selection giving no clipboard content to set, are only
            ' printed for debugging, and a failure after SetDataObject leaves the unconverted copy
            ' on the clipboard.
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try


    End Sub

End Module
End Namespace
