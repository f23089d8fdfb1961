' Supplies a property grid editor that shows an integer property as a horizontal track bar.
' CreateEditor builds a new SliderEditorControl on each call, using the bounds given to the
' constructor. That control relays its ValueChanged as EditValueChanged, so the grid learns of
' every move of the slider.
Imports System.ComponentModel
Imports DevComponents.DotNetBar

Namespace MelriZa

    ''' <summary>
    ''' Property grid editor that edits an integer value with a track bar.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TrackBarPropertyEditor
        Inherits PropertyValueEditor

#Region "Variables"

        ''' <summary>
        ''' The only constructor overwrites these defaults. The fields are public, but CreateEditor
        ''' copies them into each new control, so a later change affects only editors created
        ''' afterwards.
        ''' </summary>
        Public Minimum As Integer = 0
        Public Maximum As Integer = 100

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Construct a new instance.
        ''' </summary>
        ''' <param name="minimumValue"></param>
        ''' <param name="maximumValue"></param>
        Public Sub New(minimumValue As Integer, maximumValue As Integer)
            Me.Minimum = minimumValue
            Me.Maximum = maximumValue
        End Sub

#End Region

#Region "Function"

        Public Overrides Function CreateEditor(propertyDescriptor As PropertyDescriptor, targetObject As Object) As IPropertyValueEditor
            ' Turning off ticks and AutoSize and fixing the height at 20 keeps the track bar
            ' within a grid row.
            Dim editor As New SliderEditorControl() With {
                .Minimum = Me.Minimum,
                .Maximum = Me.Maximum,
                .TickStyle = System.Windows.Forms.TickStyle.None,
                .AutoSize = False,
                .Height = 20
            }
            Return editor
        End Function

#End Region

#Region "SliderEditorControl"

        Private Class SliderEditorControl
            Inherits System.Windows.Forms.TrackBar
            Implements IPropertyValueEditor

            Public Event EditValueChanged As EventHandler Implements IPropertyValueEditor.EditValueChanged

            Public Property EditValue() As Object Implements IPropertyValueEditor.EditValue
                Get
                    Return Value
                End Get
                Set(newValue As Object)
                    ' Fix truncates toward zero before the conversion, so 3.7 becomes 3 and -3.7
                    ' becomes -3. A result outside Minimum..Maximum makes TrackBar.Value throw
                    ' ArgumentOutOfRangeException.
                    Value = CInt(Fix(newValue))
                End Set
            End Property

            Protected Overrides Sub OnValueChanged(e As EventArgs)
                ' EditValueChanged is raised before the base call, so the grid sees the new value
                ' before ordinary ValueChanged handlers run.
                OnEditValueChanged(e)
                MyBase.OnValueChanged(e)
            End Sub

            Private Sub OnEditValueChanged(e As EventArgs)
                RaiseEvent EditValueChanged(Me, e)
            End Sub

            Public Property EditorFont() As Font Implements IPropertyValueEditor.EditorFont
                Get
                    Return Font
                End Get
                Set(newFont As Font)
                    Font = newFont
                End Set
            End Property

            Public Sub FocusEditor() Implements IPropertyValueEditor.FocusEditor
                Me.Focus()
            End Sub

            Public ReadOnly Property IsEditorFocused() As Boolean Implements IPropertyValueEditor.IsEditorFocused
                Get
                    Return Me.Focused
                End Get
            End Property

        End Class

#End Region

    End Class

End Namespace
