''' <summary>
''' Tipo che definisce le informazioni necessarie a definire l'accesso alla tabella cui
''' appartiene una data struttura dati.
''' </summary>
Public Class CalibrationInfoType

#Region "PUBLIC_VARIABLES"
    ''' <summary>
    ''' 1 means calibration table and 2 means map. The constructor sets 0, so neither applies until
    ''' a caller picks one.
    ''' </summary>
    Public TabelType As Integer                      'Tipo di tabella: 1) Calibrazione, 2) Mappa 

    ''' <summary>
    ''' Identificativo della famiglia di ECU
    ''' </summary>
    Public DeviceShortName_base As String           'Identificativo della famiglia di ECU

    Public IndiceDevice_Base As Integer               'Indice del dispositivo (trovato scorrendo la lista dei dispositivi (orientati o meno all'elf) del DB). 

    ''' <summary>
    ''' String fields like this one are not set by the constructor, so they stay Nothing until
    ''' assigned.
    ''' </summary>
    Public DeviceShortName_full As String           'Identificativo della ECU

    Public DeviceCompleFileName_full As String


    Public IndiceDevice_full As Integer               'Indice del dispositivo (trovato scorrendo la lista dei dispositivi (orientati o meno all'elf) del DB).


    Public Devicename As String                     'Descrizione del dispositivo
    Public ElfOriented As Boolean                   'Flag che indica se l'Elf si riferisce al dispositivo

    Public Descriptor As String                     'Nome della struttura dati
    Public DescriptorCategory As Integer            'Categoria della struttura dato (Interi, Byte, ...)


    ''' <summary>
    ''' Counted from 1, so the first table row is 1, not 0.
    ''' </summary>
    Public Calibration1BasedIndex As Integer        'Riga della tabella da elaborare

    Public num_bytes_tabella As Integer
    Public num_bytes_tabella_reali As Integer
    Public num_bytes_descrittore As Integer

    Public ContenutoCampoPerAperturaMappa As String
    Public ContenutoCampoMapDcp As String

    Public Parola_richiesta As Boolean
    Public Parola_Ok As Boolean
    ''' <summary>
    ''' The table 1 addresses and the selected-table addresses are kept apart, and the constructor
    ''' resets both pairs.
    ''' </summary>
    Public IndirizzoAssolutoInizioTab1 As AddressS
    Public IndirizzoAssolutoWwTab1 As AddressS

    Public IndirizzoAssolutoInizioTabSelezionata As AddressS
    Public IndirizzoAssolutoWwTabSelezionata As AddressS

    ''' <summary>
    ''' Flag che indica se l'utente ha stoppato le operazioni
    ''' </summary>
    Public PausaFlag As Boolean

    ''' <summary>
    ''' Tempo di ritardo tra le letture del ECU
    ''' </summary>
    Public DD_ByteUpdateDelay As Long

    ''' <summary>
    ''' Page size utilizzabile dal DD
    ''' </summary>
    Public DD_PageSize As Integer

    ''' <summary>
    ''' Flag che indica se la tabella dei parametri base ha avuto un ok
    ''' </summary>
    Public DeviceParametersOk As Boolean

    ''' <summary>
    ''' Dimensione massima del buffer di scaricamento (A0)
    ''' </summary>
    Public MaxDownloadBuffer As Integer

    ''' <summary>
    ''' flag che rappresenta lo stato di scrittura del dispositivo da parte dell'utente
    ''' </summary>
    Public ReadOnlyFlag As Boolean

    '''<summary>
    ''' Flag che indica se il file è in formato binario
    ''' </summary>
    Public Binary_Format As Boolean
    ''' <summary>
    ''' TRUE: la ECU è crypted
    ''' </summary>
    Public CurrentDeviceIsEncrypted As Boolean
    ''' <summary>
    ''' TRUE: la ECU è programmable parameter (PP)
    ''' </summary>
    Public CurrentDeviceIsPP As Boolean

#End Region

    ''' <summary>
    ''' Costruttore
    ''' </summary>
    Public Sub New()
        'L'inizializzazione delle variabili elencate qui sotto è lasciata al costruttore
        'cioè al suo ri-settaggio. Ciò si rende necessario in modo che questi parametri
        'siano inizializzati alla creazione ed in seguito ad ogni successivo 
        'utilizzo della variabile, senza dover attendere che siano settati dall'utente
        'o dalle varie funzioni interne.

        TabelType = 0
        ' Creating the addresses here gives every new instance initialized addresses without
        ' waiting for the user or internal functions to set them.
        IndirizzoAssolutoInizioTab1 = New AddressS()
        IndirizzoAssolutoWwTab1 = New AddressS()
        IndirizzoAssolutoInizioTabSelezionata = New AddressS()
        IndirizzoAssolutoWwTabSelezionata = New AddressS()

        ' Parola_richiesta and the other flags not set here keep the Boolean default, False.
        Parola_Ok = False

    End Sub

End Class
