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

Namespace fCLw40Oveky4EmgcmsmN
Partial Friend Class frmDeviceEditor
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Records whether the handlers below are attached, so repeated calls of SetCanIdEventHandlers
    ''' never subscribe a handler twice or remove one that is not there.
    ''' </summary>
    Private H2qOtsEqJfQ As Boolean

    ''' <summary>
    ''' Attaches or detaches the input handlers of the four identifier boxes, so edits are only
    ''' tracked while wanted. Calling it twice with the same value does nothing the second time.
    ''' </summary>
    Private Sub SetCanIdEventHandlers(ByVal attach As Boolean)

        If (attach = True) Then
            ' Without this guard a second attach would make each handler run twice per event, and
            ' a single detach would leave one copy attached.
            If (Me.H2qOtsEqJfQ = False) Then
                AddHandler CanIDBaseToEcu_App.TextChanged, AddressOf Me.mpCOjWa25q7
                AddHandler CanIDBaseToEcu_App.LostFocus, AddressOf Me.gDvOjFpci0m
                AddHandler CanIDBaseToEcu_App.KeyDown, AddressOf Me.kJrOjdMY60D
                ' Only this box also reacts to the mouse entering and leaving; the other three
                ' boxes take just TextChanged, LostFocus and KeyDown.
                AddHandler CanIDBaseToEcu_App.MouseEnter, AddressOf Me.Yg4Oj0Trtxq
                AddHandler CanIDBaseToEcu_App.MouseLeave, AddressOf Me.qpTOjrDPImZ

                AddHandler CanIDBaseToPC_App.TextChanged, AddressOf Me.YxIOwIRXUZ6
                AddHandler CanIDBaseToPC_App.LostFocus, AddressOf Me.vMaOw01AtmA
                AddHandler CanIDBaseToPC_App.KeyDown, AddressOf Me.HHjOwrcPNld

                AddHandler CanIDBaseToEcu_Kernel.TextChanged, AddressOf Me.MJ4Ojv51Xt2
                AddHandler CanIDBaseToEcu_Kernel.LostFocus, AddressOf Me.x14OjjFIRW8
                AddHandler CanIDBaseToEcu_Kernel.KeyDown, AddressOf Me.u2GOjwwVEHM

                AddHandler CanIDBaseToPC_Kernel.TextChanged, AddressOf Me.IfoOjHlir0G
                AddHandler CanIDBaseToPC_Kernel.LostFocus, AddressOf Me.E2WOjtJqlYn
                AddHandler CanIDBaseToPC_Kernel.KeyDown, AddressOf Me.GEbOjeU8flu
                Me.H2qOtsEqJfQ = True
            End If
        Else
            ' This list must mirror the attach list exactly; a handler missing here would stay
            ' attached after the flag is cleared.
            If (Me.H2qOtsEqJfQ = True) Then
                RemoveHandler CanIDBaseToEcu_App.TextChanged, AddressOf Me.mpCOjWa25q7
                RemoveHandler CanIDBaseToEcu_App.LostFocus, AddressOf Me.gDvOjFpci0m
                RemoveHandler CanIDBaseToEcu_App.KeyDown, AddressOf Me.kJrOjdMY60D
                RemoveHandler CanIDBaseToEcu_App.MouseEnter, AddressOf Me.Yg4Oj0Trtxq
                RemoveHandler CanIDBaseToEcu_App.MouseLeave, AddressOf Me.qpTOjrDPImZ

                RemoveHandler CanIDBaseToPC_App.TextChanged, AddressOf Me.YxIOwIRXUZ6
                RemoveHandler CanIDBaseToPC_App.LostFocus, AddressOf Me.vMaOw01AtmA
                RemoveHandler CanIDBaseToPC_App.KeyDown, AddressOf Me.HHjOwrcPNld

                RemoveHandler CanIDBaseToEcu_Kernel.TextChanged, AddressOf Me.MJ4Ojv51Xt2
                RemoveHandler CanIDBaseToEcu_Kernel.LostFocus, AddressOf Me.x14OjjFIRW8
                RemoveHandler CanIDBaseToEcu_Kernel.KeyDown, AddressOf Me.u2GOjwwVEHM

                RemoveHandler CanIDBaseToPC_Kernel.TextChanged, AddressOf Me.IfoOjHlir0G
                RemoveHandler CanIDBaseToPC_Kernel.LostFocus, AddressOf Me.E2WOjtJqlYn
                RemoveHandler CanIDBaseToPC_Kernel.KeyDown, AddressOf Me.GEbOjeU8flu

                ' Cleared only after all removals, matching the attach branch, which sets the flag
                ' only after all additions.
                Me.H2qOtsEqJfQ = False
            End If

        End If

    End Sub

End Class

End Namespace
