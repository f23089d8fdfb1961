' Keeps strip-chart time axes in step with a shared start tick in MelriZaCommonModule.
' RefreshSingleStripChart counts the windows that are loaded, hold at least one object and are in
' strip-chart display mode. When exactly one such window exists, it restarts the clock and calls
' UpdateStripChartTimes, which applies the elapsed time to every such window. FormStates and
' ItemControllers are read with the same index, so ItemControllers needs an entry for every
' FormStates index.
Namespace StripChartRefresh
    Module StripChartTimer

        Public RefreshEnabled As Boolean
        Public RefreshCounter As Short
        Public LastVisibleIndex As Short

        ''' <summary>
        ''' Elapsed time runs from MelriZaCommonModule.StripChartStartTick, e.g. 2500 ms gives 2.5 s; every
        ''' loaded strip-chart window with at least one object is reset and then set to that value.
        ''' </summary>
        Public Sub UpdateStripChartTimes()
            Dim index As Short
            Dim elapsedMilliseconds As Double = My.Computer.Clock.TickCount - MelriZaCommonModule.StripChartStartTick
            Dim elapsedSeconds As Double = elapsedMilliseconds / 1000
            For index = 0 To UBound(MelriZaCommonModule.FormStates, 1)
                If MelriZaCommonModule.FormStates(index).Loaded Then
                    If MelriZaCommonModule.FormStates(index).QuantitaOggettiFinestra > 0 Then
                        If MelriZaCommonModule.FormStates(index).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                            MelriZaCommonModule.ItemControllers(index).ChartPane.ResetTimeWindow()
                            MelriZaCommonModule.ItemControllers(index).ChartPane.UpdateTimeAxis(elapsedSeconds)
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' With two or more strip charts open, the start tick is left alone, so existing axes keep
        ''' running. With exactly one, the tick is reset to now, and the update that follows gives
        ''' an elapsed time near 0 s.
        ''' </summary>
        Public Sub RefreshSingleStripChart()
            Dim index As Short
            Dim stripChartCount As Short = 0
            For index = 0 To UBound(MelriZaCommonModule.FormStates, 1)
                If MelriZaCommonModule.FormStates(index).Loaded Then
                    If MelriZaCommonModule.FormStates(index).QuantitaOggettiFinestra > 0 Then
                        If MelriZaCommonModule.FormStates(index).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                            stripChartCount += 1
                        End If
                    End If
                End If
            Next
            If stripChartCount = 1 Then
                MelriZaCommonModule.StripChartStartTick = My.Computer.Clock.TickCount
                UpdateStripChartTimes()
            End If
        End Sub

    End Module
End Namespace
