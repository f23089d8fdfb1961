' Decides whether a calibration file may be used with the selected device file, asking the user
' only when the device name stored in the calibration XML differs from the device file's name. Any
' case that cannot be checked counts as accepted.
Imports DeviceSelection.DevicePropertyLoader
Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub CloseMeEventHandler()


    Public Function VerificaCalibrazioneXMLCondevice(ByVal nomefileCalibrazione As String, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String) As Boolean

        ' With no device file selected there is nothing to compare against, so the file is
        ' accepted.
        If DeviceFileFullPathWithMultiDeviceIDIFRequired = "" Then Return True

        If Not System.IO.File.Exists(nomefileCalibrazione) Then Return True

        Dim ext As String = System.IO.Path.GetExtension(nomefileCalibrazione)

        If ext = ".TABX" OrElse ext = ".LRNX" OrElse ext = ".ECFX" Then

            Dim NomeDeviceFromXML As String = ""
            ' Any failure while reading leaves the name empty, so the check is skipped and the
            ' file accepted. This covers a missing CDFA table, no rows or no DeviceName column.
            Try
                Dim ds As New System.Data.DataSet
                ds.ReadXml(nomefileCalibrazione)
                NomeDeviceFromXML = CStr(ds.Tables("CDFA").Rows(0).Item("DeviceName"))
                ds.Dispose()

            Catch ex As Exception

            End Try

            If NomeDeviceFromXML <> "" Then

                ' Both the XML name and the selected file name are upper-cased before comparing.
                If NomeDeviceFromXML.ToUpper <> System.IO.Path.GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired).ToUpper Then

                    Dim Parlist() As String = {NomeDeviceFromXML, System.IO.Path.GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired)}

                    ' Only an explicit No rejects the file; any other answer falls through and
                    ' accepts it.
                    If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 250, Parlist) = MsgBoxResult.No Then Return False

                End If

            End If

        End If

        Return True
    End Function

    Private Sub OnGridCellClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaDevice.CellContentClick

    End Sub

    Private Sub OnGenericEventRaised(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Function MatchesFilter(ByVal str As String) As Boolean
        ' The result comes straight from IsBlankText.
        Return IsBlankText(str)
    End Function

End Class
End Namespace
