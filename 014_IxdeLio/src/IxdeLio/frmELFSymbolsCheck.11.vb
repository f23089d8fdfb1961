' Designer half of a Windows Form: it disposes the form's component container, then the base form,
' and declares two labels and four private Boolean flags.
Imports DorroLio.Database.t_datab
Imports DorroLio.Database.t_varid
Imports DorroLio.Database.t_ecupar
Imports DorroLio.Database.t_edtpar
Imports DorroLio

Namespace IxdeLio
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the container throws.
        Try
            ' Managed components are released only on an explicit Dispose call (disposing True)
            ' and only when the container was created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this control's events.
    ''' </summary>
    Friend WithEvents multibyte As DevComponents.DotNetBar.LabelX
    Friend WithEvents Label_Equispaced As System.Windows.Forms.Label

    ''' <summary>
    ''' These Boolean flags start as False until set.
    ''' </summary>
    Dim _isSearchEnabled As Boolean
    Dim _isSizeChanged As Boolean
    Dim _isNameChanged As Boolean
    'elf
    Dim _isCalibrationTable As Boolean

End Class
End Namespace
