''' <summary>
''' Keeps an ordered list of calibration history entries, built either empty or from an XML node,
''' with one entry per child node in document order and no check of node names. HistoryEntries
''' returns the live list, not a copy, so callers' additions and removals change what gets written.
''' GetXMLString wraps each entry's GetXmlstring_ output between SW-CS-HISTORY tags at the given
''' indent. It returns an empty string when there are no entries, so no empty element is written.
''' Clone builds a new list and clones each entry into it, so adding or removing entries on the copy
''' leaves the original alone.
''' </summary>
Public Class calibrationHistoryClass : Implements ICloneable
    Dim calibhistory As List(Of calibrationHistoryEntryClass)
    Public Sub New()
        calibhistory = New List(Of calibrationHistoryEntryClass)
        calibhistory = New List(Of calibrationHistoryEntryClass)
    End Sub
    Public Sub New(historyNode As Xml.XmlNode)
        calibhistory = New List(Of calibrationHistoryEntryClass)
        calibhistory = New List(Of calibrationHistoryEntryClass)
        For Each calentryNode As Xml.XmlNode In historyNode.ChildNodes
            Dim calentry As New calibrationHistoryEntryClass(calentryNode)
            calibhistory.Add(calentry)
        Next
    End Sub
    ReadOnly Property HistoryEntries As List(Of calibrationHistoryEntryClass)
        Get
            Return calibhistory
        End Get
    End Property
    Public Function GetXMLString(spaziocorrente As String) As String
        Dim st As String
        If (calibhistory.Count) > 0 Then
            st = spaziocorrente + "<SW-CS-HISTORY>" + Environment.NewLine
            For Each calhistentry As calibrationHistoryEntryClass In calibhistory
                st = st + calhistentry.GetXmlstring_(spaziocorrente)
            Next
            st = st + spaziocorrente + "</SW-CS-HISTORY>" + Environment.NewLine
            GetXMLString = st
        Else
            GetXMLString = ""
        End If
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim newistance As New calibrationHistoryClass
        newistance.calibhistory = New List(Of calibrationHistoryEntryClass)
        For Each calek As calibrationHistoryEntryClass In calibhistory
            newistance.calibhistory.Add(CType(calek.Clone, calibrationHistoryEntryClass))
        Next
        Return newistance
    End Function
End Class
