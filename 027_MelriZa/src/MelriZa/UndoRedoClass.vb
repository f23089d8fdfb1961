' Holds one public CtrlWinClass instance created with the class, and declares no procedures.
Imports StripChartRefresh.StripChartTimer
Imports DeviceVersionLoader.DeviceVersionService
Imports CollezioneOggettiWinNSpace

Namespace MelriZa
  Public Class UndoRedoClass

#Region "Variabili"
    Public CtrlWinCfg As New TalvaLor.CtrlWinClass
#End Region

#Region "Procedure e funzioni"
#End Region

  End Class
End Namespace
