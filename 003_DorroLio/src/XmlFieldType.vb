Namespace Global.DorroLio

''' <summary>Column types for AggiungiCampoXML (the codes DBMsTypeName turns into .NET types).</summary>
Public Enum XmlFieldType As Integer
    TypeBoolean = 1
    TypeInt16 = 3
    TypeInt32 = 4
    TypeString = 10
    TypeUInt16 = 18
End Enum

''' <summary>Column types for AggiungiCampoXML by their short names.</summary>
Public Enum ColumnTypeEnum As Integer
    Int = XmlFieldType.TypeInt32
End Enum

''' <summary>Field types of the shared device data, as AggiungiCampo codes.</summary>
Public Class ECTSharedDataType
    Public Enum eType As Integer
        Int32 = XmlFieldType.TypeInt32
    End Enum
End Class

''' <summary>Brings a database loaded by EFIDbOpen up to the current layout.</summary>
Public Class EFIDtbUpdater
    Implements IDisposable

    ''' <summary>Older settings databases keep the value in a field named Dato: it becomes Value.</summary>
    Public Sub UpdateXdb(ByVal dtb As EFITBaseNET, ByVal DataDirectory As String)
        Dim index As Integer
        If dtb.EFIDtbSetActiveTable("Settings") AndAlso Not dtb.EFIDtbTableFieldExists("Value") _
            AndAlso dtb.EFIDtbTableFieldExists("Dato", index) Then
            dtb.EFIDtbRenameField(index, "Value")
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
