Imports System.IO
Imports MelvaFen.MelvaFen
Imports Xunit

' 012 MelvaFen, the notes editor: the main menu hands a calibration's notes over in a file and reads
' the file back once the editor has ended.
Public Class MelvaFenTests

    <Fact>
    Public Sub NotesFileIsLoadedEditedAndSavedBack()
        Dim note As String = Path.Combine(Path.GetTempPath(), "ect-note-" & Guid.NewGuid().ToString("N") & ".RTF")
        File.WriteAllText(note, "{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0\fs20 Injector map tuned\par}")
        Try
            Using doc As New frmDocument()
                doc.OpenFile(note)
                Dim text As RichTextBox = CType(doc.Controls(0), RichTextBox)
                Assert.Equal("Injector map tuned", text.Text.Trim())
                Assert.False(doc.DocumentChanged)
                text.AppendText("Idle raised")
                Assert.True(doc.DocumentChanged)
                doc.SaveFile()
                Assert.False(doc.DocumentChanged)
            End Using
            Dim saved As String = File.ReadAllText(note)
            Assert.StartsWith("{\rtf", saved)
            Assert.Contains("Injector map tuned", saved)
            Assert.Contains("Idle raised", saved)
        Finally
            File.Delete(note)
        End Try
    End Sub

End Class
