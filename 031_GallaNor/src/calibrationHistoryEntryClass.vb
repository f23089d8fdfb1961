' Represents one calibration history entry: a state name, several text fields, a remark and a
' date, read from an XML entry node and written back as a CS-ENTRY fragment. The constructor scans
' the node's children by element name, and GetXmlstring_ writes the fields in a fixed order, once
' per entry, when the history list serialises. The state is kept as a string. Its position in
' CalibrationState matches the enum value and the colour index.
Imports System.Drawing

Public Class calibrationHistoryEntryClass : Implements ICloneable
    ''' <summary>
    ''' The seven names line up by position with calibrationItemState and CalibrationStatecolors, so
    ''' adding a state means extending all three in the same order; "---" sits at index 2, the slot
    ''' of swdefault.
    ''' </summary>
    Public CalibrationState As List(Of String) = New List(Of String)(New String() {"_NODATA_", "changed", "---", "prelimCalibrated", "calibrated", "checked", "completed"})
    ''' <summary>
    ''' The colour at index i belongs to state i; for example "calibrated" is index 4 and maps to
    ''' FromArgb(254, 204, 0).
    ''' </summary>
    Public CalibrationStatecolors As List(Of Color) = New List(Of Color)(New Color() {Color.FromArgb(254, 0, 0), Color.FromArgb(150, 50, 102), Color.FromArgb(102, 102, 158), Color.FromArgb(254, 153, 0), Color.FromArgb(254, 204, 0), Color.FromArgb(154, 204, 0), Color.FromArgb(0, 128, 0)})
    Public Enum calibrationItemState
        NODATA
        changed
        swdefault
        prelimCalibrated
        calibrated
        checked
        completed
    End Enum

    Dim csin_STATE As String = ""
    Dim csin_CSWP As String = ""
    Dim csin_CSPR As String = ""
    Dim csin_CSTV As String = ""
    Dim csin_CSTO As String = ""
    Dim csin_CSPI As String = ""
    Dim csin_CSDI As String = ""
    Dim csin_CSUS As String = ""
    Dim csin_REMARK As String = ""
    ''' <summary>
    ''' Stays at the DateTime default when the node has no DATE child, and that default is what
    ''' GetXmlstring_ then writes.
    ''' </summary>
    Dim csin_ENTRYDATE As DateTime

    ''' <summary>
    ''' Linear search that returns the matching position, e.g. "checked" gives 5; an unknown or
    ''' empty state also gives 0, the same as "_NODATA_".
    ''' </summary>
    Function GetStateIndex() As Integer
        Dim trovato = 0
        For i As Integer = 0 To CalibrationState.Count - 1
            If csin_STATE = CalibrationState(i) Then
                trovato = i
                Exit For
            End If
        Next
        GetStateIndex = trovato
    End Function
    ReadOnly Property r_STATE As String
        Get
            Return csin_STATE
        End Get
    End Property
    ReadOnly Property r_CSWP As String
        Get
            Return csin_CSWP
        End Get
    End Property
    ReadOnly Property r_CSPR As String
        Get
            Return csin_CSPR
        End Get
    End Property
    ReadOnly Property r_CSTV As String
        Get
            Return csin_CSTV
        End Get
    End Property
    ReadOnly Property r_CSTO As String
        Get
            Return csin_CSTO
        End Get
    End Property
    ReadOnly Property r_CSPI As String
        Get
            Return csin_CSPI
        End Get
    End Property
    ReadOnly Property r_CSDI As String
        Get
            Return csin_CSDI
        End Get
    End Property

    ReadOnly Property r_CSUS As String
        Get
            Return csin_CSUS
        End Get
    End Property
    ReadOnly Property r_REMARK As String
        Get
            Return csin_REMARK
        End Get
    End Property
    ReadOnly Property r_ENTRYDATE As DateTime
        Get
            Return csin_ENTRYDATE
        End Get
    End Property

    Public Sub New()
    End Sub
    ''' <summary>
    ''' A child with a name not listed below is ignored, and a repeated element overwrites the
    ''' earlier value because the last match wins; fields with no element keep their defaults.
    ''' </summary>
    Public Sub New(csentryNode As Xml.XmlNode)
        For Each csin As Xml.XmlNode In csentryNode.ChildNodes
            ' Each child's text goes through PULISCI_STRINGA_DA_CARATTERE with C_CrCommento and is
            ' then trimmed before the name is matched.
            Dim val As String = PULISCI_STRINGA_DA_CARATTERE(csin.InnerText, C_CrCommento).Trim
            Select Case csin.Name
                Case "STATE"
                    ' Only an exact, case-sensitive match with one of the seven names is kept;
                    ' anything else leaves the previous state, empty by default.
                    If CalibrationState.Contains(val) Then csin_STATE = val
                Case "CSWP"
                    csin_CSWP = val
                Case "CSPR"
                    csin_CSPR = val
                Case "CSTV"
                    csin_CSTV = val
                Case "CSTO"
                    csin_CSTO = val
                Case "CSPI"
                    csin_CSPI = val
                Case "CSDI"
                    csin_CSDI = val
                Case "CSUS"
                    csin_CSUS = val
                Case "REMARK"
                    ' Only P children of REMARK are read, and with several P elements the last one
                    ' wins.
                    For Each rmk As Xml.XmlNode In csin.ChildNodes
                        Select Case rmk.Name
                            Case "P"
                                csin_REMARK = PULISCI_STRINGA_DA_CARATTERE(rmk.InnerText, C_CrCommento).Trim
                        End Select
                    Next
                Case "DATE"
                    ' RoundtripKind keeps the zone kind written in the text; empty or malformed
                    ' text throws FormatException and aborts the whole constructor.
                    csin_ENTRYDATE = DateTime.Parse(val, Nothing, Globalization.DateTimeStyles.RoundtripKind)
                Case "SD"
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Every field is written even when empty, in this fixed order whatever the input order was.
    ''' Text fields go through SecurityElement.Escape, so characters such as &amp; and &lt; become
    ''' entities.
    ''' </summary>
    Friend Function GetXmlstring_(spaziocorrente As String) As String
        Dim st As String
        st = spaziocorrente + tabbi(1) + "<CS-ENTRY>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<STATE>" + csin_STATE + "</STATE>" + Environment.NewLine
        ' The "s" format gives yyyy-MM-ddTHH:mm:ss, so fractional seconds and any zone marker from
        ' parsing are not written back.
        st = st + spaziocorrente + tabbi(2) + "<DATE>" + csin_ENTRYDATE.ToString("s") + "</DATE>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSUS>" + System.Security.SecurityElement.Escape(csin_CSUS) + "</CSUS>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSPR>" + System.Security.SecurityElement.Escape(csin_CSPR) + "</CSPR>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSWP>" + System.Security.SecurityElement.Escape(csin_CSWP) + "</CSWP>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSTO>" + System.Security.SecurityElement.Escape(csin_CSTO) + "</CSTO>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSTV>" + System.Security.SecurityElement.Escape(csin_CSTV) + "</CSTV>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSPI>" + System.Security.SecurityElement.Escape(csin_CSPI) + "</CSPI>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(2) + "<CSDI>" + System.Security.SecurityElement.Escape(csin_CSDI) + "</CSDI>" + Environment.NewLine
        ' The remark always goes inside a single P element, the same shape the constructor reads.
        st = st + spaziocorrente + tabbi(2) + "<REMARK><P>" + System.Security.SecurityElement.Escape(csin_REMARK) + "</P></REMARK>" + Environment.NewLine
        st = st + spaziocorrente + tabbi(1) + "</CS-ENTRY>" + Environment.NewLine
        GetXmlstring_ = st
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim newistance As New calibrationHistoryEntryClass
        ' MemberwiseClone copies the string fields, which cannot be changed in place, but the copy
        ' shares the CalibrationState and CalibrationStatecolors lists with the original.
        Clone = CType(MemberwiseClone(), calibrationHistoryEntryClass)
    End Function
End Class
