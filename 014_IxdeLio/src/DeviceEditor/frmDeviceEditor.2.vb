' Wires up, or removes as one group, the handlers of this form that respond to text changes, focus
' loss and key presses on four CAN ID base text boxes, plus mouse hover on the first of them. A
' single Boolean field records whether the group is currently attached, so repeated calls with the
' same argument change nothing. While the group is detached, code can set the boxes' text without
' any of these handlers running.
Imports CalneZa
Imports ECTSCLibrary2
Imports DorroLio
Imports Arction.WinForms.Charting
Imports Arction.WinForms.Charting.Axes
Imports Arction.WinForms.Charting.Views.ChartView
Imports Arction.WinForms.Charting.Views.BarView
Imports Arction.WinForms.Charting.Views.BarView.Bar
Imports Arction.WinForms.Charting.Views.BarView.Group
Imports TALDARIO
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTCheckSumProvider
Imports lib_a2lgen_DN

Namespace DeviceEditor
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Starts as False by default, so a first call with attach set to False does nothing.
    ''' </summary>
    Private CanIdEventHandlersAttached As Boolean

    ''' <summary>
    ''' Passing True adds the handlers and passing False removes them. In either case the flag is
    ''' checked first.
    ''' </summary>
    Private Sub SetCanIdEventHandlers(ByVal attach As Boolean)

        If (attach = True) Then
            ' Adding a handler twice would subscribe it twice and make it run twice per event, so
            ' each handler is added only when the flag says none are attached.
            If (Me.CanIdEventHandlersAttached = False) Then
                AddHandler CanIDBaseToEcu_App.TextChanged, AddressOf Me.CanIDBaseToEcu_App_TextChanged
                AddHandler CanIDBaseToEcu_App.LostFocus, AddressOf Me.CanIDBaseToEcu_App_LostFocus
                AddHandler CanIDBaseToEcu_App.KeyDown, AddressOf Me.CanIDBaseToEcu_App_KeyDown
                ' Only the application ECU box gets the mouse hover handlers for the tooltip.
                AddHandler CanIDBaseToEcu_App.MouseEnter, AddressOf Me.ShowTooltipFormat
                AddHandler CanIDBaseToEcu_App.MouseLeave, AddressOf Me.HideTooltipFormat

                AddHandler CanIDBaseToPC_App.TextChanged, AddressOf Me.CanIDBaseToPC_App_TextChanged
                AddHandler CanIDBaseToPC_App.LostFocus, AddressOf Me.CanIDBaseToPC_App_Leave
                AddHandler CanIDBaseToPC_App.KeyDown, AddressOf Me.CanIDBaseToPC_App_KeyDown

                AddHandler CanIDBaseToEcu_Kernel.TextChanged, AddressOf Me.CanIDBaseToEcu_Kernel_TextChanged
                AddHandler CanIDBaseToEcu_Kernel.LostFocus, AddressOf Me.CanIDBaseToEcu_Kernel_Leave
                AddHandler CanIDBaseToEcu_Kernel.KeyDown, AddressOf Me.CanIDBaseToEcu_Kernel_KeyDown

                AddHandler CanIDBaseToPC_Kernel.TextChanged, AddressOf Me.CanIDBaseToPC_Kernel_TextChanged
                AddHandler CanIDBaseToPC_Kernel.LostFocus, AddressOf Me.CanIDBaseToPC_Kernel_Leave
                AddHandler CanIDBaseToPC_Kernel.KeyDown, AddressOf Me.CanIDBaseToPC_Kernel_KeyDown
                ' The flag is set only after every handler is added.
                Me.CanIdEventHandlersAttached = True
            End If
        Else
            If (Me.CanIdEventHandlersAttached = True) Then
                ' This list must match the attach list handler for handler, or a subscription
                ' would survive detaching and keep firing.
                RemoveHandler CanIDBaseToEcu_App.TextChanged, AddressOf Me.CanIDBaseToEcu_App_TextChanged
                RemoveHandler CanIDBaseToEcu_App.LostFocus, AddressOf Me.CanIDBaseToEcu_App_LostFocus
                RemoveHandler CanIDBaseToEcu_App.KeyDown, AddressOf Me.CanIDBaseToEcu_App_KeyDown
                RemoveHandler CanIDBaseToEcu_App.MouseEnter, AddressOf Me.ShowTooltipFormat
                RemoveHandler CanIDBaseToEcu_App.MouseLeave, AddressOf Me.HideTooltipFormat

                RemoveHandler CanIDBaseToPC_App.TextChanged, AddressOf Me.CanIDBaseToPC_App_TextChanged
                RemoveHandler CanIDBaseToPC_App.LostFocus, AddressOf Me.CanIDBaseToPC_App_Leave
                RemoveHandler CanIDBaseToPC_App.KeyDown, AddressOf Me.CanIDBaseToPC_App_KeyDown

                RemoveHandler CanIDBaseToEcu_Kernel.TextChanged, AddressOf Me.CanIDBaseToEcu_Kernel_TextChanged
                RemoveHandler CanIDBaseToEcu_Kernel.LostFocus, AddressOf Me.CanIDBaseToEcu_Kernel_Leave
                RemoveHandler CanIDBaseToEcu_Kernel.KeyDown, AddressOf Me.CanIDBaseToEcu_Kernel_KeyDown

                RemoveHandler CanIDBaseToPC_Kernel.TextChanged, AddressOf Me.CanIDBaseToPC_Kernel_TextChanged
                RemoveHandler CanIDBaseToPC_Kernel.LostFocus, AddressOf Me.CanIDBaseToPC_Kernel_Leave
                RemoveHandler CanIDBaseToPC_Kernel.KeyDown, AddressOf Me.CanIDBaseToPC_Kernel_KeyDown

                ' Clearing the flag lets a later call with True attach the handlers again.
                Me.CanIdEventHandlersAttached = False
            End If

        End If

    End Sub

End Class

End Namespace
