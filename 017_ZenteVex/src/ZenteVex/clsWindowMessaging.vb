Imports App.Notifications

Namespace ZenteVex
    ''' <summary>
    ''' The programmer's message window: an unparented window named after the programmer's
    ''' message manager, so the main menu and the other tools find it. Each message only records
    ''' its value in MainMenuNotifier; MainFormController.RunPeriodicTasks acts on them.
    ''' </summary>
    Public Class clsWindowMessaging
        Inherits System.Windows.Forms.NativeWindow
        Implements IDisposable

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            Select Case m.Msg
                Case CalneZa.CommonModuleAC.WM_ECTDN_CEILING
                    MainMenuNotifier.CounterOne = m.WParam.ToInt32()
                    MainMenuNotifier.StatusFlagTwo = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_ALIGN_TOP
                    MainMenuNotifier.CounterTwo = m.WParam.ToInt32()
                    MainMenuNotifier.FlagThree = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_ALIGN_LEFT
                    MainMenuNotifier.CounterThree = m.WParam.ToInt32()
                    MainMenuNotifier.FlagFour = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_ALIGN_HEIGHT
                    MainMenuNotifier.CounterFour = m.WParam.ToInt32()
                    MainMenuNotifier.FlagFive = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_ALIGN_WIDTH
                    MainMenuNotifier.CounterFive = m.WParam.ToInt32()
                    MainMenuNotifier.FlagSix = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_LANGUAGE
                    MainMenuNotifier.ShortValueOne = CShort(m.WParam.ToInt32())
                    MainMenuNotifier.FlagEight = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_WINDOWSTATE
                    MainMenuNotifier.ShortValueTwo = CShort(m.WParam.ToInt32())
                    MainMenuNotifier.FlagNine = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_SUSPENDCOMMUNICATION
                    MainMenuNotifier.FlagTen = True
                Case CalneZa.CommonModuleAC.WM_ECTDN_RESUMECOMMUNICATION
                    MainMenuNotifier.FlagTen = False
                Case CalneZa.CommonModuleAC.WM_ECTDN_RESET_DEVICE_LIST, CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE
                    MainMenuNotifier.FlagSeven = True
            End Select

            MyBase.WndProc(m)
        End Sub

        Public Sub New()
            Dim cp As New System.Windows.Forms.CreateParams()
            cp.Caption = MainMenuNotifier.ProgrammerMessageManagerName()
            CreateHandle(cp)
        End Sub

        ''' <summary>
        ''' Lets the window go (Mono can't destroy a window that belongs to no control).
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ReleaseHandle()
        End Sub
    End Class
End Namespace
