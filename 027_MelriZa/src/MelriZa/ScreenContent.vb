' Rebroadcasts keyboard input as KeyDownPre and KeyUpPre events, and reports clicks, mouse presses
' and focus to the calibration tools by a window index fixed at construction. ProcessKeyPreview
' tracks Control and Shift in its own flags and folds them into each key code it raises.
' ProcessCmdKey raises KeyDownPre too, reading the live modifier state instead of those flags.
Option Explicit On
Imports TalvaLor.AllRecipeClass
Namespace MelriZa
Partial Public Class ScreenContent
    Public Event KeyDownPre(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event KeyUpPre(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event KeyTab()
    ''' <summary>
    ''' Set only in the constructor; this is the index passed to ActivateWindowByIndex.
    ''' </summary>
    Private windowindex As Short
    Private _isControlDown As Boolean
    Private _isShiftDown As Boolean
    Public Sub New(ByVal in_windowindex As Short)
        MyBase.New()
        InitializeComponent()
        windowindex = in_windowindex

        ' The scroll bar starts visible but disabled.
        VScrollBarO.Enabled = False
        VScrollBarO.Visible = True
        _isControlDown = False
        _isShiftDown = False
    End Sub


    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        ' WParam holds the virtual key code; the modifiers come from the live keyboard state, so
        ' Ctrl held with S gives Keys.S Or Keys.Control.
        Dim keydata_key As Keys = CType(CType(msg.WParam, Int32), Keys)

        If My.Computer.Keyboard.CtrlKeyDown Then
            keydata_key = keydata_key Or Keys.Control
        End If
        If My.Computer.Keyboard.ShiftKeyDown Then
            keydata_key = keydata_key Or Keys.Shift
        End If

        Dim keybargs As New System.Windows.Forms.KeyEventArgs(keydata_key)
        RaiseEvent KeyDownPre(Me, keybargs)

        ' Returning False reports the key as unprocessed, so it continues through normal dispatch.
        Return False

    End Function

    Protected Overrides Function ProcessKeyPreview(ByRef m As Message) As Boolean

        Dim handledresult As Boolean = False

        Select Case m.Msg
            ' &H100 is the Win32 key-down message and &H101 the key-up message.
            Case &H100
                Dim lexcom As Int32 = CType(m.WParam, Int32)
                ' A press of Control itself only sets the flag, and its own code is raised without
                ' the Control bit; &H20000 and &H10000 are the Keys.Control and Keys.Shift bits.
                If (CType(m.WParam, Int32) = Keys.ControlKey) Then
                    _isControlDown = True
                Else
                    If (_isControlDown) Then
                        lexcom = lexcom Or (&H20000) 'control
                    End If
                End If
                If CType(m.WParam, Int32) = Keys.ShiftKey Then
                    _isShiftDown = True
                Else
                    If _isShiftDown Then
                        lexcom = lexcom Or (&H10000) 'shift
                    End If
                End If

                Dim newkey As New System.Windows.Forms.KeyEventArgs(CType(lexcom, Keys))
                RaiseEvent KeyDownPre(Me, newkey)

                handledresult = True
            Case &H101
                ' The flags are cleared before being folded in, so releasing Shift alone gets no
                ' Shift bit from the flag.
                Dim lexcom As Int32 = (CType(m.WParam, Int32) Or ModifierKeys)

                If CType(m.WParam, Int32) = Keys.ControlKey Then
                    _isControlDown = False
                End If
                If CType(m.WParam, Int32) = Keys.ShiftKey Then
                    _isShiftDown = False
                End If
                If _isShiftDown Then
                    lexcom = lexcom Or (&H10000) 'shift
                End If
                If _isControlDown Then
                    lexcom = lexcom Or (&H20000) 'control
                End If
                Dim newkey As New System.Windows.Forms.KeyEventArgs(CType(lexcom, Keys))

                RaiseEvent KeyUpPre(Me, newkey)
                handledresult = True
        End Select

        If Not handledresult Then
            handledresult = MyBase.ProcessKeyPreview(m)
        End If
        ' True only when the message was handled and neither flag is set; after Ctrl down then A
        ' down, this returns False.
        Return handledresult And (Not _isControlDown) And (Not _isShiftDown)

    End Function

    Public Function GetwindowIndex() As Short
        Return windowindex
    End Function


    ''' <summary>
    ''' A click, a mouse press and gaining focus each activate this window by its index.
    ''' </summary>
    Private Sub screen_Click(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.Click
        App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(windowindex)
    End Sub

    Private Sub screen_MouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(windowindex)
    End Sub

    Private Sub screen_GotFocus(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        App.DeviceStatus.CalibrationTools.ActivateWindowByIndex(windowindex)
    End Sub

    Private Sub screen_LostFocus(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub screen_Load(ByVal b As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub
End Class
End Namespace
