' Holds the application directory, communication object and XML manager; InitLibraries assigns
' them.
Imports TalvaLor, DorroLio

Namespace App.Shared
Module SharedState

    Public _appDirectory As String
    Public _communication As SyneBex
    Public _xmlManager As XMLClass

End Module
End Namespace
