Option Strict On
Option Explicit On

Namespace ZenteVex
Partial Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    Public WithEvents TrasmettiEntrambi As DevComponents.DotNetBar.ButtonX
    Public WithEvents SalvaBinNk As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveMainCalibrationNK As DevComponents.DotNetBar.ButtonX
    Public WithEvents SendMainCalibration As DevComponents.DotNetBar.ButtonX
    Public WithEvents ListaDestTab As System.Windows.Forms.CheckedListBox
    Public WithEvents SalvaSRecord_B As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveMainCalibrationSRecord As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveSetupCalibrationSRecord As DevComponents.DotNetBar.ButtonX
    Public WithEvents SaveSetupCalibrationNK As DevComponents.DotNetBar.ButtonX
    Public WithEvents SendSetupCalibration As DevComponents.DotNetBar.ButtonX
End Class
End Namespace
