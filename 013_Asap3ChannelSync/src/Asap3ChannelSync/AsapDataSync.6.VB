Imports System.Reflection

Imports CalneZa.DiagConnectionHandler
Imports Hook
Imports CalneZa.DiagConnectionHandler.ECUCommunicationHandler
Imports DevComponents.Editors.IntegerInput
Imports CalneZa
Imports Asap3ClassLibrary

Namespace Asap3ChannelSync
Partial Module AsapDataSync


    Public Function LoadCalibration(ByVal ownerForm As System.Windows.Forms.Form, ByVal sourceName As String, ByVal calibrationData As DataSet, ByVal descriptorName As String, ByVal calIndex As Integer) As Boolean
        Dim w As Boolean
        Dim xbFromDict As Boolean = True

        Dim Oggetto As CalneZa.OggettoDescrittoreClass
        Dim Bias As CalneZa.OggettoDescrittoreClass 'bias per la conversione x-->pc
        Dim Oggetto_vale_tanti_bytes As Integer
        Dim NumOggetti As Integer
        Dim Indice As Integer

        Dim TotColumnName As String
        Dim TotConversionFormulaName As String
        Dim TotUnitName As String

        Dim Oggetto_byte_inizio As Integer
        Dim Oggetto_byte_fine As Integer
        Dim Oggetto_Bytes_Singola_Var As Integer

        Dim Bytes_da_modificare As Integer  ' numero di bytes necessari da modificare nella lista nella memoira storadel descrittore di calibrazione  perchè stia alla dimansione fissa del descrittore
        Dim nvar As Integer
        Dim aggiornaBytes As Boolean
        Dim Indice_Byte_Assoluto As ULong
        Dim dentrocom As Integer
        Dim Ok As Boolean
        Dim ipS(3) As Byte
        Dim temp As UInteger

        Dim ridottoINT4toInt2 As Integer
        Dim aggiornaInt2toInt4 As Integer
        Dim temp2 As UInteger

        Dim ValC8 As Double
        Dim ValC16 As Double

        Dim ValCNoDelimiter As Double

        Dim index As Integer
        Dim index2 As String
        Dim T1 As Integer

        Dim Totale_bytes_in_meno As Integer

        Dim Dimensione_descrittore As Integer

        Dim listOUConnect As String
        Dim lun As Integer
        Dim ii As Integer
        Dim variableDictionary As Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)

        Bias = New CalneZa.OggettoDescrittoreClass

        Dim nrVarMod As Integer
        Oggetto_byte_fine = 0
        Oggetto_byte_inizio = 0
        Bytes_da_modificare = 0
        Dim Indice_Successivo_Assoluto As UInteger
        Totale_bytes_in_meno = 0

        Indice_Byte_Assoluto = 0
        Indice_Successivo_Assoluto = 0
        Indice_Byte_Assoluto = Device.Calibration(calIndex).e4startAddress.ReadOnlyAddressValue
        aggiornaBytes = True
        Ok = False
        w = False
        nvar = 0
        dentrocom = 0
        Dim WasEncrypted As Boolean = False
        If (Device.deviceIsEncrypted And calibrationData.Tables("CalibrationValues").Columns.Contains("Open")) Then
            WasEncrypted = True
        End If
        Dim nonHasAsap3Address As Boolean = False
        If (calibrationData.Tables("CalibrationValues").Columns.Contains("ASAPNAme")) Then
            nonHasAsap3Address = True
        End If
        Dim Oggetti() As OggettoDescrittoreClass = {}
        Dim arrayFatti() As OggettoDescrittoreClass = {}
        ECTCalibrationMethods.RicavaOggettiSenzaBuchi(calibrationData, Oggetti, arrayFatti, descriptorName, Nothing, WasEncrypted, nonHasAsap3Address, "", False)

        If UBound(arrayFatti) > -1 Then
            listOUConnect = vbCrLf
            For lun = 0 To UBound(arrayFatti)
                listOUConnect = listOUConnect & arrayFatti(lun).FactoryName & " (" & arrayFatti(lun).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1) & ")"
                listOUConnect = listOUConnect & vbCrLf
            Next
        End If
        NumOggetti = UBound(Oggetti) 'numero di oggetti descrittori della calibrazione
        ReDim Device.Calibration(calIndex).OGGETTI_ARRAY(UBound(Oggetti))
        For Indice = 1 To UBound(Oggetti)
            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice) = New CalneZa.OggettoDescrittoreClass
            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice) = CType(Oggetti(Indice).Clone, OggettoDescrittoreClass)
        Next
        dentrocom = NumOggetti

        For Indice = 1 To UBound(Device.Calibration(calIndex).indiceOggettoLim)
            Device.Calibration(calIndex).indiceOggettoLim(Indice) = 0
        Next

        variableDictionary = New Dictionary(Of String, CalneZa.CalibrationValueStructureAndContent)
        EvneZa.RicavaVariabiliFormule(calibrationData, variableDictionary, descriptorName)
        Device.Calibration(calIndex).indiceOggettoLim(1) = -1

        For Indice = 1 To NumOggetti
            Select Case Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo

                Case 12 'canali a larghezza variabile
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2
                    If Device.Calibration(calIndex).indiceOggettoLim(22) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(22)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(22)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(22)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = 4
                            ridottoINT4toInt2 = 4
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = 4
                        ridottoINT4toInt2 = 4
                    End If
                    'ridotto
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If

                Case 22 'canali a larghezza variabile duplicati
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2
                    If Device.Calibration(calIndex).indiceOggettoLim(12) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(12)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(12)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(12)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = 4
                            ridottoINT4toInt2 = 4
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = 4
                        ridottoINT4toInt2 = 4
                    End If
                    'ridotto
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If


                Case 13 'array a larghezza variabile

                    If (Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(1).ParaDes2 = 0) Then
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                        ridottoINT4toInt2 = 4
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 1
                        ridottoINT4toInt2 = 2
                    End If

                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2

                    If Device.Calibration(calIndex).indiceOggettoLim(23) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(23)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(23)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(23)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                    End If
                    'ridotto
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If

                Case 23 'array a larghezza variabile duplicati

                    If (Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(1).ParaDes2 = 0) Then
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                        ridottoINT4toInt2 = 4
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 1
                        ridottoINT4toInt2 = 2
                    End If

                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2

                    If Device.Calibration(calIndex).indiceOggettoLim(13) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(13)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(13)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(13)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                    End If
                    'ridotto
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If

                Case 14 To 20 'segmentoUW
                    'ridotto
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                    ridottoINT4toInt2 = 4
                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2
                    If Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo + 10) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo + 10)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo + 10)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo + 10)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                    End If
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If
                Case 24 To 30 'segmentoUW duplicato
                    'ridotto
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).BytesSingolaVar = 2
                    ridottoINT4toInt2 = 4
                    Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo) = Indice
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MinEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes1
                    Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).MaxEdit = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).riga(3).ParaDes2
                    If Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo - 10) > 0 Then
                        If (Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo - 10)).lunghezza_in_bytes.QByte > 0) Then
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo - 10)).byte_inizio.QByte
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).OGGETTI_ARRAY(Device.Calibration(calIndex).indiceOggettoLim(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo - 10)).lunghezza_in_bytes.QByte
                        Else
                            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                        End If
                    Else
                        Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = ridottoINT4toInt2
                    End If
                    If (Not ConvertRawValue(calIndex, Indice, sourceName, Indice_Byte_Assoluto, aggiornaBytes, Device.Calibration(calIndex).e4Data)) Then
                        GoTo uscita
                    End If

                Case 1  'scalare l=.il numero di bytes per grandezza è fisso quindi non necessita modifiche

                    If variableDictionary.ContainsKey(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).FactoryName) Then
                        Dim buff() As Byte = {0, 0, 0, 0}
                        ExtractBitField(Device.Calibration(calIndex).e4Data, Device.Calibration(calIndex).OGGETTI_ARRAY(Indice), buff, sourceName)

                        temp = BitConverter.ToUInt32(buff, 0)
                        With Device.Calibration(calIndex).OGGETTI_ARRAY(Indice)
                            If .BytesSingolaVar >= 2 Then
                                ValCNoDelimiter = EvneZa.Bintoing_X(temp, .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                            Else
                                ValCNoDelimiter = EvneZa.Bintoing_X(CByte(temp), .riga(2).ParaDes1, .riga(2).ParaDes2, .riga(2).ParaDes3, .riga(2).ParaDes4, .BytesSingolaVar, .Signed)
                            End If
                        End With
                        temp = CUInt(ValCNoDelimiter)

                        variableDictionary(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).FactoryName).Value = temp

                    End If

                Case Else

            End Select
        Next

        For Indice = 1 To NumOggetti
            Dim curObj As OggettoDescrittoreClass = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice)


            Select Case curObj.tipo

                Case 50 'sottoparti non necessita modifiche
                    Dim EndingPos As Integer = Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte + Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte - 1
                    With Device.Calibration(calIndex).OGGETTI_ARRAY(Indice)

                    End With

                'Begin modifica 18/10/2018
                Case 1
                    Select Case Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte
                        Case 4, 2, 1
                            'alternativa modo corto
                            If curObj.riga(2).Assoluto Then
                                curObj.riga(2).MinEdit = curObj.riga(3).ParaDes1
                                curObj.riga(2).MaxEdit = curObj.riga(3).ParaDes2
                            Else
                                curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                                If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                                    If xbFromDict Then
                                        GoTo uscita
                                    Else
                                        Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                        GoTo uscita
                                    End If

                                End If
                            End If
                            curObj.riga(2).MinMaxEditflag = True
                            curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                        Case Else
                            GoTo uscita
                    End Select

                    Exit Select
                    'End modifica 18/10/2018
                Case 9
                    If curObj.riga(2).Assoluto Then
                        curObj.riga(2).MinEdit = curObj.riga(3).ParaDes1
                        curObj.riga(2).MaxEdit = curObj.riga(3).ParaDes2
                    Else
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).MinMaxEditflag = True
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 7 'curva guadagno offset
                    curObj.tipondim = 1
                    curObj.tipoBP = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If

                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                Case 8 '*curva tied up
                    curObj.tipondim = 2
                    curObj.tipoBP = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                Case 2 'curva
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 3 '*curva shift dx
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If curObj.ThreeD_type Then
                        If Not curObj.riga(1).Assoluto Then
                            curObj.riga(1).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(1).ParaDes1)
                            If Not UpdateRowLimits(calIndex, Indice, 1, variableDictionary, False) Then
                                If xbFromDict Then
                                    GoTo uscita
                                Else
                                    Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                    GoTo uscita
                                End If
                            End If
                        End If
                    End If
                Case 4 '*punti
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 5 '*centro assi
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If curObj.ThreeD_type Then
                        If Not curObj.riga(1).Assoluto Then
                            curObj.riga(1).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(1).ParaDes1)
                            If Not UpdateRowLimits(calIndex, Indice, 1, variableDictionary, False) Then
                                If xbFromDict Then
                                    GoTo uscita
                                Else
                                    Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                    GoTo uscita
                                End If
                            End If
                        End If
                    End If
                Case 60 '*asse dati
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 1
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 61 '*asse valori
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 67 'curva1d_guadagno offset
                    curObj.tipondim = 1
                    curObj.tipoBP = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                Case 68 '*curva1d tied up
                    curObj.tipondim = 2
                    curObj.tipoBP = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 62 'curva1d
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 63 '*curva1d_dx 'curva
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 64 '*punti1d
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 65 '*centro1d assi
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(3).Assoluto Then
                        curObj.riga(3).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(3).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 3, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(3).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                    If Not curObj.riga(4).Assoluto Then
                        curObj.riga(4).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(4).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 4, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(4).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 72 '*bitfield
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 74 '*timebase
                    curObj.tipondim = 1
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)

                Case 73 '*tempi_array
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 1
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 75 '*byte_array
                    curObj.tipondim = 2
                    curObj.tipoBP = 1
                    curObj.BytesSingolaVar = 2
                    If Not curObj.riga(2).Assoluto Then
                        curObj.riga(2).indice_correlato = Device.Calibration(calIndex).indiceOggettoLim(curObj.riga(2).ParaDes1)
                        If Not UpdateRowLimits(calIndex, Indice, 2, variableDictionary, False) Then
                            If xbFromDict Then
                                GoTo uscita
                            Else
                                Utilities.AppHelpers.ShowDataSetMessage(ownerForm, DeviceSession.AppContext.LanguageDataSet, DeviceSession.AppContext.MessagesDataSet, DeviceSession.AppContext.LanguageCode, MsgBoxStyle.OkOnly, 172, New String() {Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(DeviceSession.AppContext.LanguageIndex + 1)})
                                GoTo uscita
                            End If

                        End If
                    End If
                    curObj.riga(2).riduci_i_limiti(curObj.BytesSingolaVar, curObj.lunghezza_in_bytes, curObj.Signed, curObj.FloatValue)
                Case 6 'canali semplici
                Case 66 'sottogruppo
                    'nessuna variable locale da modificare
                Case 69 'curveasse_y
                Case 70 'curveasse_x
                Case 71 'caratteristica
            End Select
        Next


        Dimensione_descrittore = ECTCalibrationMethods.DimensioneDescrittore(calibrationData, descriptorName)
        Device.Calibration(calIndex).DescriptorSize = Dimensione_descrittore
        If Dimensione_descrittore > Device.Calibration(calIndex).CalibrationSize Then
            If (UBound(Device.Calibration(calIndex).e4Data) < (Dimensione_descrittore - 1)) Then
                ReDim Preserve Device.Calibration(calIndex).e4Data(0 To (Dimensione_descrittore - 1))
            End If
            Device.Calibration(calIndex).CalibrationSize = Dimensione_descrittore
        ElseIf Dimensione_descrittore < Device.Calibration(calIndex).CalibrationSize Then
            dentrocom = dentrocom + 1
            ReDim Preserve Device.Calibration(calIndex).OGGETTI_ARRAY(dentrocom)
            Device.Calibration(calIndex).OGGETTI_ARRAY(dentrocom) = New CalneZa.OggettoDescrittoreClass
            Indice = dentrocom
            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).tipo = 51
            For index = 1 To UBound(Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto)
                Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).DescrizioneOggetto(index) = ""
            Next

            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).byte_inizio.QByte = Dimensione_descrittore 'inserisco un buco di RAM
            Device.Calibration(calIndex).OGGETTI_ARRAY(Indice).lunghezza_in_bytes.QByte = Device.Calibration(calIndex).CalibrationSize - Dimensione_descrittore
        End If

        w = True

uscita:
        Return w
    End Function


End Module
End Namespace
