Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports System.Threading
Imports CalneZa
Imports ECTSCLibrary
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient

Namespace App.DeviceWorkspace
Partial Friend Module CalibrationWindowLoader
#Region "general functions"

    ''' <summary>
    '''   Reads a device db from an XML file, decrypting it when it is not plain XML.
    '''   serflag is set when the file was encrypted.
    ''' </summary>
    Private Function ReadDeviceXml(ByVal PathLavoro As String, ByRef ds As DataSet, ByRef serflag As Boolean) As Boolean
        Dim xmlDoc As XmlDocument
        serflag = False
        Try
            ds = New DataSet

            Dim fileAlone As Boolean = False
            Dim DBstream As FileStream = Nothing
            ' apertura e lettura file xml
            Dim startTimeout As Long = Global.Application.AppHost.ectglobal.Clock.TickCount

            ' Busy-waits without sleeping until TryOpenFile returns False, giving up after 5000
            ' clock ticks.
            Do While TryOpenFile(PathLavoro, DBstream, FileMode.Open, FileAccess.Read) ' these are a sort of spinlocks
                If Global.Application.AppHost.ectglobal.Clock.TickCount - startTimeout > 5000 Then
                    InstantErrorLog("Device XML read - Can't open stream - file is locked:" & PathLavoro, True)
                    fileAlone = True
                    Return False
                End If
            Loop

            Try
                DBstream.Position = 0 ' riavvolgo/resetto lo stream
            Catch ex As Exception
                Try
                    DBstream.Close()
                Catch ex2 As Exception
                    SuperDebugPrint("catch: " & ex2.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & PathLavoro, True)
                End Try
                Return False
            End Try


            Dim lavorostringa As String = "" 'vuoto
            ' test if the db is encrypted
            Try
                ' If this sniffing throws, serflag stays False and the file is read as plain XML.
                Dim len2 As Integer = 5
                ' len2 = 5 gives a six-byte array (indices 0 to 5), one byte for each character of
                ' "<?xml ".
                Dim b(len2) As Byte
                DBstream.Read(b, 0, b.Length)
                Dim str As String = System.Text.Encoding.ASCII.GetString(b, 0, b.Length)
                ' Only an exact "<?xml " prefix counts as plain XML. A file starting with a BOM,
                ' whitespace or fewer than six bytes takes the encrypted path.
                If str <> "<?xml " Then serflag = True
                DBstream.Position = 0 ' riavvolgo/resetto lo stream
            Catch ex As Exception

            End Try
            If serflag Then
                ' Both branches reread the file by path. DBstream is only used to sniff the
                ' header.
                lavorostringa = System.IO.File.ReadAllText(PathLavoro)
                Dim coo As Byte() = BriraLix.cooler()
                ' The key is the first 100 bytes of cooler() read as ASCII and passed through
                ' PULISCI_STRINGA. If cooler() returns fewer than 100 bytes, GetString throws and
                ' the outer Catch returns False.
                lavorostringa = StringCipher.Decrypt(lavorostringa, PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(coo, 0, 100)))
            Else
                ' Plain files are decoded as Windows-1252. Encrypted text uses ReadAllText's
                ' default encoding detection.
                lavorostringa = System.IO.File.ReadAllText(PathLavoro, System.Text.Encoding.GetEncoding(1252))
            End If

            ' create an XML document which will be read later through ADO
            xmlDoc = New XmlDocument
            Try
                xmlDoc.LoadXml(lavorostringa)
            Catch ex As Exception
                SuperDebugPrint("catch: " & ex.Message)
                InstantErrorLog("Device XML read - LoadXml - Can't read db:" & PathLavoro, True)
                Try
                    DBstream.Close()
                Catch ex2 As Exception
                    SuperDebugPrint("catch: " & ex2.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & PathLavoro, True)
                End Try
                Return False
            End Try
            ' normale lettura
            Try
                Dim localdr As XmlNodeReader
                localdr = New XmlNodeReader(xmlDoc)
                ds.ReadXml(localdr)

                ' restituisce true se letto
                Try
                    DBstream.Close()
                Catch ex2 As Exception
                    SuperDebugPrint("catch: " & ex2.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & PathLavoro, True)
                End Try

            Catch ex As Exception
                ' ds becomes Nothing only here. After a LoadXml failure it stays an empty DataSet.
                ds = Nothing
                SuperDebugPrint("catch: " & ex.Message)
                InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" & PathLavoro, True)
                Try
                    DBstream.Close()
                Catch ex2 As Exception
                    SuperDebugPrint("catch: " & ex2.Message)
                    InstantErrorLog("Device XML read - can't close stream:" & PathLavoro, True)
                End Try
                Return False
            End Try

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

#End Region

#Region "image to from base64"
    ''' <summary>
    '''  Converts an image to a base64 string.
    ''' </summary>
    Public Function ImageToBase64(imageIn As Image) As String
        If imageIn Is Nothing Then
            Return Nothing
        End If
        Dim imageConverter = New ImageConverter
        Dim arrByteImage() As Byte = DirectCast(imageConverter.ConvertTo(imageIn, GetType(Byte())), Byte())
        ' Breaks lines every 76 characters. FromBase64String ignores that whitespace, so
        ' Base64ToImage reads it back.
        Return Convert.ToBase64String(arrByteImage, Base64FormattingOptions.InsertLineBreaks)

    End Function
    ''' <summary>
    '''  Converts a base64 string back to an image.
    ''' </summary>
    Public Function Base64ToImage(base64EncodedData As String) As Image
        Dim retVal As Image = Nothing
        If String.IsNullOrWhiteSpace(base64EncodedData) Then
            Return Nothing
        End If
        ' Invalid base64 throws FormatException to the caller and is not caught here.
        Dim arrByteImage() As Byte = Convert.FromBase64String(base64EncodedData)
        If arrByteImage IsNot Nothing Then
            Dim imageConverter = New ImageConverter
            ' Returns Nothing when the bytes do not convert to an Image.
            retVal = TryCast(imageConverter.ConvertFrom(arrByteImage), Image)
        End If
        Return retVal
    End Function
#End Region

#Region "allignement to 8 bytes"
    ''' <summary>
    '''  used by postprocessing to allign structures to 8 bytes boundaries.
    '''  used as needed, use at beginning of each structure and at each element
    ''' </summary>
    Public Function RoundToNearestMultipleOf8(ByVal oldaddress As Integer) As Integer
        Dim lento, veloce As Integer
        ' struttura a blocchi overlapped
        ' allinea veloce, salta lento
        lento = oldaddress \ 8 * 8
        veloce = lento + 8

        ' A tie rounds up. For example, 12 gives 16, 11 gives 8 and 16 stays 16. Negative input
        ' truncates toward zero, so -3 gives 0.
        If Math.Abs(oldaddress - lento) < Math.Abs(oldaddress - veloce) Then
            Return lento
        Else
            Return veloce
        End If

    End Function
#End Region

#Region "allignement to 8 bytes"
    ''' <summary>
    '''  used by postprocessing to allign structures to 8 bytes boundaries.
    '''  used as needed, use at beginning of each structure and at each element
    ''' </summary>
    Public Function SnapToMultipleOf8(ByVal oldaddress As Integer) As Integer
        Dim lento, veloce As Integer
        ' struttura a blocchi overlapped
        ' allinea veloce, salta lento
        lento = oldaddress \ 8 * 8
        veloce = lento + 8

        ' Same rounding as RoundToNearestMultipleOf8: 12 gives 16, 11 gives 8.
        If Math.Abs(oldaddress - lento) < Math.Abs(oldaddress - veloce) Then
            Return lento
        Else
            Return veloce
        End If

    End Function
#End Region

#Region "numeric val"
    Public Function ParseLegacyNumber(ByVal s As String) As Double
        ' Val reads leading numeric characters only and always uses '.' as the decimal separator,
        ' whatever the culture. "12abc" gives 12, and text with no number gives 0.
        Return Val(s)
    End Function
#End Region


End Module

End Namespace
