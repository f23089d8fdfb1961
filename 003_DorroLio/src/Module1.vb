' Declares Module1 in the DorroLio namespace; it has no members.
Namespace Global.DorroLio
Module Module1

End Module
End Namespace
