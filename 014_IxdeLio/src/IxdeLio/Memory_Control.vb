' Moves the memory map to the record number typed in the navigator box and reloads that record's
' values, only while the panel is ready and not initializing.
Imports CalneZa.CommonModuleAC
Imports GallaNor.CrcModule
Imports GallaNor.StringUtilitiesAC
Imports ECTSCLibrary2
Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    Private Sub MemoryMapNavigatorPositionItem_TextChanged(ByVal e As System.Object, ByVal m As System.EventArgs) Handles MemoryMapNavigatorPositionItem.TextChanged

        If ServerOnClient Then Exit Sub
        If MemoryMapNavigationEnabled Then
            Try
                ' Typed numbers are 1-based and BindingSource is 0-based, so typing 3 selects
                ' index 2; text CInt cannot convert throws and is only logged.
                MemoryMapNavigator.BindingSource.Position = CInt(MemoryMapNavigatorPositionItem.Text) - 1
            Catch
                SuperDebugPrint("catch")
            End Try
            ' Runs even after a failed conversion, reloading the record that is still selected.
            LeggiValoriRecordMemoryMap()
        End If

    End Sub

    ''' <summary>The position box moves the memory map only once the panel is ready and not being filled.</summary>
    Private ReadOnly Property MemoryMapNavigationEnabled As Boolean
        Get
            Return MMReadyToWork AndAlso Not DuranteInizializzazione
        End Get
    End Property

End Class
End Namespace
