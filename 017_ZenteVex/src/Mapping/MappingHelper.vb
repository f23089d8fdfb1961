Namespace Mapping
Module MappingHelper

    ''' <summary>
    ''' Apre sul device la mappa del comando, se il comando è abilitato
    ''' </summary>
    ''' <param name="strCommand">Comando da inviare</param>
    ''' <param name="nArgumentLen">Lunghezza argomento da inviare a device</param>
    ''' <param name="nSecurityCode">Codice sicurezza comando</param>
    ''' <param name="strArgument">Argomento da inviare al device</param>
    ''' <param name="clnData">Dato usato nella verifica del comando</param>
    ''' <returns>TRUE se il comando non ha argomento o se la mappa è stata aperta. FALSE se il comando non è abilitato o se la mappa non è stata aperta</returns>
    ''' <remarks></remarks>
    Public Function OpenMapping(ByVal strCommand As String, ByVal nArgumentLen As Short, ByVal nSecurityCode As Byte, ByVal strArgument As String, ByVal clnData As ULong,
    Optional ByVal blnErrorsOnGUIObject As Boolean = True) As Boolean

        Dim blnCommandAllowed As Boolean

        ' A command with no argument returns True at once, without checking whether it is allowed
        ' and without opening any mapping.
        If strArgument = "" Then
            ' Il comando non ha parametri
            OpenMapping = True
            Exit Function
        End If

        ' A zero length is raised to 1 before validation, so the validator and the mapping always
        ' get a length of at least one.
        If nArgumentLen = 0 Then nArgumentLen = 1

        blnCommandAllowed = Commands.CommandValidator.IsCommandAllowed(strCommand, clnData, nArgumentLen)
        If blnCommandAllowed Then
            ' Apro la mappa solo per un comando abilitato
            OpenMapping = Globals.GlobalData.Devices(0).ECTCommObj.ApriMappa(strCommand, strArgument, nArgumentLen, Connection.ConnectionState.IsOnline)
        Else
            OpenMapping = False
        End If

    End Function

End Module
End Namespace
