Namespace Localization
    ''' <summary>
    ''' The interface languages the main menu offers: index (the "Default Language" setting) to
    ''' the text column of the lang\*.SDBX files.
    ''' </summary>
    Module InterfaceLanguage

        Public Languages As New Dictionary(Of Integer, String)

        Public Sub FillDictionary()
            Languages.Clear()
            Languages.Add(0, "L0")
            Languages.Add(1, "L1")
        End Sub

    End Module
End Namespace
