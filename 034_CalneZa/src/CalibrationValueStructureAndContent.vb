''' <summary>
''' Tipo che comprende la struttura di dato, la riga che la
''' definisce nella tabella dei descrittori e il valore nella tabella 
''' dei dati.
''' </summary>
Public Class CalibrationValueStructureAndContent

    ''' <summary>
    ''' Until this row is assigned, ValueIsReady stays False.
    ''' </summary>
    Private _CalibrationDescriptorRow As DataRow = Nothing
    Private _value As Double = 0
    Private _IsFilled As Boolean = False

    '=================================================================
    ''' <summary>
    ''' Riga del descrittore nella tabella descrittori.
    ''' Questa proprieta' deve essere settata prima di accedere al Value
    ''' </summary>
    '=================================================================
    Public Property Valuerow() As DataRow
        Get
            Return _CalibrationDescriptorRow
        End Get
        Set(ByVal value As DataRow)
            _CalibrationDescriptorRow = value
            ' Any assignment, including Nothing, marks the value as ready, and nothing shown ever
            ' clears the flag again.
            _IsFilled = True
        End Set
    End Property

    '=================================================================
    ''' <summary>
    ''' Valore attuale del dato
    ''' </summary>
    '=================================================================
    Public Property Value() As Double
        Get
            Return _value
        End Get
        Set(ByVal value As Double)
            ' Writing the value leaves ValueIsReady unchanged, because that flag tracks only the
            ' descriptor row.
            _value = value
        End Set
    End Property

    '=================================================================
    ''' <summary>
    ''' Valore che definisce se il dato e' stato già inizializzato
    ''' </summary>
    '=================================================================
    Public ReadOnly Property ValueIsReady() As Boolean
        Get
            ' True once Valuerow has been assigned at least once. Value stays 0 until it is
            ' written.
            Return _IsFilled
        End Get
    End Property

End Class
