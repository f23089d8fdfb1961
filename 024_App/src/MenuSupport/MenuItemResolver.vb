' Looks up a menu entry in the shared menu data set under a language key built from the current
' language index, and returns the result.
Option Strict Off
Option Explicit On

Imports CalneZa

Namespace MenuSupport
Module MenuItemResolver
    Public Function ResolveMenuItem(ByVal p_Folder As String, ByVal p_NomeMenu As String) As String
        Dim lc_descr As String = ""
        Dim nome_tipo As String = ""
        ' Str puts a leading space before non-negative numbers, so Trim is needed; for example,
        ' index 2 gives the key "L2".
        lc_descr = "L" & Trim(Str(AppContext.AppState.LanguageIndex))
        nome_tipo = EvneZa.GetMenuItem(VectorDisplayHost.MenuDataSet, p_Folder, lc_descr, p_NomeMenu)
        Return nome_tipo
    End Function
End Module
End Namespace
