' Main ribbon window that hosts child documents in an MDI client area. The constructor builds the
' designer-defined controls, then hooks both the child-added and child-removed events of the MDI
' client to one shared handler. Only after that does it run further form setup, so any children
' added during that setup already raise the handler. Dispose releases the component container
' before handing off to the base form.
Imports MelvaFen.MelvaFen.Library
Imports DevComponents.DotNetBar

Namespace MelvaFen.MelvaFen
Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.RibbonForm

    Private _mdiClient As MdiClient


    Private _components As System.ComponentModel.IContainer

    Private _balloonSearch As BalloonSearch = Nothing

    Private WithEvents buttonStyleCustom As DevComponents.DotNetBar.ColorPickerDropDown

    Private WithEvents AppCommandNew As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandOpen As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandSave As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandSaveAs As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandTheme As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandExit As DevComponents.DotNetBar.Command
    Private WithEvents AppCommandGoToUrl As DevComponents.DotNetBar.Command

    Private WithEvents RibbonStateCommand As DevComponents.DotNetBar.Command
    Private WithEvents ribbonBar4 As DevComponents.DotNetBar.RibbonBar
    Private WithEvents buttonFind As DevComponents.DotNetBar.ButtonItem
    Private WithEvents itemContainer5 As DevComponents.DotNetBar.ItemContainer
    Private WithEvents buttonReplace As DevComponents.DotNetBar.ButtonItem
    Private WithEvents buttonGoto As DevComponents.DotNetBar.ButtonItem

    Friend WithEvents ChangesApplierTimer As System.Windows.Forms.Timer

    Private _isUpdating As Boolean = False

    Private _currentStyle As eStyle = eStyle.Office2010Silver

    Public Sub New()
        InitializeComponent()
        ' _mdiClient must already be set by InitializeComponent, since AddHandler on a field still
        ' holding Nothing would throw.
        AddHandler _mdiClient.ControlAdded, AddressOf OnMdiClientControlsChanged
        AddHandler _mdiClient.ControlRemoved, AddressOf OnMdiClientControlsChanged
        InitializeForm()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit dispose, not on the finalizer path where
        ' disposing is False.
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
