' Mirrors four lists of ASAP3 channels and calibration items into dictionaries keyed by name, with
' one routine for each pair: loop-read channels, write channels, loop-read calibrations and write
' calibrations. Each routine first empties its dictionary when it holds more entries than its
' source list. It then walks the list, creating an entry for a name not yet present and otherwise
' refreshing the live fields of the stored entry. New entries take their static definition from
' the Device dictionaries when the name is known there, or from a placeholder otherwise. The
' access mode and definition are written only when an entry is created, so later calls change just
' the value, time, validity and LUN fields.
Imports Asap3ClassLibrary.Asap3Shared
Imports CalneZa

Namespace Asap3ChannelSync
Partial Module AsapDataSync

    ''' <summary>
    ''' Keeps LoopReadChannels in step with LoopReadingAsapChannels, and the count test is its only
    ''' pruning. If the list shrinks from 5 names to 3 while the dictionary still has 5 entries, 5
    ''' &gt; 3 clears it and the loop rebuilds 3 entries. If the list instead swaps one name for
    ''' another at the same length, the old key stays and the dictionary grows to 6, so the clear
    ''' happens on the next call.
    ''' </summary>
    Private Sub SyncLoopReadChannels()
        'cancello dizionario chains perchè quelle scritte per ultime non vengono visualizzate mai'
        If LoopReadChannels.Values.Count > LoopReadingAsapChannels.Count Then
            ' Clearing before the loop means every entry below is rebuilt, including a fresh
            ' definition lookup. An empty list (Count 0) with a non-empty dictionary ends with an
            ' empty dictionary, because the loop from 0 to -1 does not run.
            LoopReadChannels.Clear()
        End If

        For i = 0 To LoopReadingAsapChannels.Count - 1
            Dim channel = LoopReadingAsapChannels(i)
            ' A name already present only has its live fields refreshed. If the list holds the
            ' same name twice, the later occurrence takes the update branch, so its value wins and
            ' the dictionary ends with fewer entries than the list.
            If Not LoopReadChannels.ContainsKey(channel.channelname) Then
                Dim entry As New AsapValueEntry
                ' The mode is set only here; the update branch never touches Metadata or
                ' Definition.
                entry.Metadata = AccessMode.F_LoopRead
                entry.Timestamp = channel.readWriteTime
                entry.Value = channel.value
                entry.IsValid = channel.validValue
                entry.Flags = channel.emulatorLUN
                ' Known names copy the device definition's properties into a new Asap3Channel in
                ' the constructor's positional order, indexing the device dictionary by the same
                ' key once per argument.
                If Device.channelsDictionary.ContainsKey(channel.channelname) Then
                    entry.Definition = New Asap3ClassLibrary.Asap3Channel(Device.channelsDictionary(channel.channelname).AsapName,
                                                                       Device.channelsDictionary(channel.channelname).Unit,
                                                                       Device.channelsDictionary(channel.channelname).Address,
                                                                       Device.channelsDictionary(channel.channelname).Size,
                                                                       Device.channelsDictionary(channel.channelname).NByteSingleValue,
                                                                       Device.channelsDictionary(channel.channelname).IsSigned,
                                                                       Device.channelsDictionary(channel.channelname).IsFloat,
                                                                       Device.channelsDictionary(channel.channelname).Gain1,
                                                                       Device.channelsDictionary(channel.channelname).Offset1,
                                                                       Device.channelsDictionary(channel.channelname).Gain2,
                                                                       Device.channelsDictionary(channel.channelname).Offset2,
                                                                       Device.channelsDictionary(channel.channelname).MinimunValue,
                                                                       Device.channelsDictionary(channel.channelname).MaximunValue,
                                                                       Device.channelsDictionary(channel.channelname).MinimumIncrement,
                                                                       Device.channelsDictionary(channel.channelname).Format)
                Else
                    ' Unknown names get a placeholder definition whose name ends in " ???", with
                    ' an empty unit, zero address and sizes, and fixed numbers and a "0.#" format
                    ' in the same positional slots, so the entry can still be stored and shown.
                    entry.Definition = New Asap3ClassLibrary.Asap3Channel(channel.channelname & " ???",
                                                                       "",
                                                                       0UL,
                                                                       0,
                                                                       0,
                                                                       False,
                                                                       False,
                                                                       1.0R,
                                                                       0.0R,
                                                                       0.0R,
                                                                       1.0R,
                                                                       0.0F,
                                                                       0.0F,
                                                                       0.0F,
                                                                       "0.#")
                End If
                ' The ContainsKey test above ensures the key is new here, so Add does not meet a
                ' duplicate.
                LoopReadChannels.Add(channel.channelname, entry)
            Else
                ' The entry is read, changed and stored back under the same key. For a value type,
                ' whose indexer returns a copy, this write-back is what keeps the change; for a
                ' reference type it stores the same object again.
                Dim existing = LoopReadChannels(channel.channelname)
                existing.Value = channel.value
                existing.Timestamp = channel.readWriteTime
                existing.IsValid = channel.validValue
                existing.Flags = channel.emulatorLUN
                LoopReadChannels(channel.channelname) = existing
            End If
        Next
    End Sub


    ''' <summary>
    ''' Applies the same steps as SyncLoopReadChannels to WriteAsapChannels and WriteChannels, so
    ''' edits to the shared steps have to be made in both routines to keep them matching.
    ''' </summary>
    Private Sub SyncWriteChannels()
        'cancello dizionario chains perchè quelle scritte per ultime non vengono visualizzate mai'
        If WriteChannels.Values.Count > WriteAsapChannels.Count Then
            WriteChannels.Clear()
        End If

        For i = 0 To WriteAsapChannels.Count - 1
            Dim channel = WriteAsapChannels(i)
            If Not WriteChannels.ContainsKey(channel.channelname) Then
                Dim entry As New AsapValueEntry
                ' This is the only field set differently from SyncLoopReadChannels.
                entry.Metadata = AccessMode.F_WriteOnce
                entry.Value = channel.value
                entry.Timestamp = channel.readWriteTime
                entry.IsValid = channel.validValue
                entry.Flags = channel.emulatorLUN
                If Device.channelsDictionary.ContainsKey(channel.channelname) Then
                    entry.Definition = New Asap3ClassLibrary.Asap3Channel(Device.channelsDictionary(channel.channelname).AsapName,
                                                                       Device.channelsDictionary(channel.channelname).Unit,
                                                                       Device.channelsDictionary(channel.channelname).Address,
                                                                       Device.channelsDictionary(channel.channelname).Size,
                                                                       Device.channelsDictionary(channel.channelname).NByteSingleValue,
                                                                       Device.channelsDictionary(channel.channelname).IsSigned,
                                                                       Device.channelsDictionary(channel.channelname).IsFloat,
                                                                       Device.channelsDictionary(channel.channelname).Gain1,
                                                                       Device.channelsDictionary(channel.channelname).Offset1,
                                                                       Device.channelsDictionary(channel.channelname).Gain2,
                                                                       Device.channelsDictionary(channel.channelname).Offset2,
                                                                       Device.channelsDictionary(channel.channelname).MinimunValue,
                                                                       Device.channelsDictionary(channel.channelname).MaximunValue,
                                                                       Device.channelsDictionary(channel.channelname).MinimumIncrement,
                                                                       Device.channelsDictionary(channel.channelname).Format)
                Else
                    ' The " ???" suffix keeps a name that is missing from
                    ' Device.channelsDictionary recognisable. The placeholder is replaced only
                    ' after a clear rebuilds the entry.
                    entry.Definition = New Asap3ClassLibrary.Asap3Channel(channel.channelname & " ???",
                                                                       "",
                                                                       0UL,
                                                                       0,
                                                                       0,
                                                                       False,
                                                                       False,
                                                                       1.0R,
                                                                       0.0R,
                                                                       0.0R,
                                                                       1.0R,
                                                                       0.0F,
                                                                       0.0F,
                                                                       0.0F,
                                                                       "0.#")
                End If
                WriteChannels.Add(channel.channelname, entry)
            Else
                ' Only Value, Timestamp, IsValid and Flags are refreshed. A definition built while
                ' the name was unknown therefore stays a placeholder, even after the device
                ' dictionary gains the name.
                Dim existing = WriteChannels(channel.channelname)
                existing.Value = channel.value
                existing.Timestamp = channel.readWriteTime
                existing.IsValid = channel.validValue
                existing.Flags = channel.emulatorLUN
                WriteChannels(channel.channelname) = existing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Calibration counterpart of the channel routines: it mirrors LoopReadingAsapCalibrationItems
    ''' into LoopReadCalibrations, keyed by calibrationitemname. Each CalibrationSnapshot holds the
    ''' item's formatted value matrix, time, validity flag and LUN.
    ''' </summary>
    Private Sub SyncLoopReadCalibrations()
        'cancello dizionario chains perchè quelle scritte per ultime non vengono visualizzate mai'
        If LoopReadCalibrations.Values.Count > LoopReadingAsapCalibrationItems.Count Then
            ' As with channels, pruning happens only when the dictionary outnumbers the list. For
            ' example, 4 snapshots against 2 items clears all 4 and recreates 2.
            LoopReadCalibrations.Clear()
        End If

        For i = 0 To LoopReadingAsapCalibrationItems.Count - 1
            Dim item = LoopReadingAsapCalibrationItems(i)
            If Not LoopReadCalibrations.ContainsKey(item.calibrationitemname) Then
                Dim entry As New CalibrationSnapshot
                entry.Mode = AccessMode.F_LoopRead
                entry.Labels = item.FormattedStringValuesMatrix
                entry.UpdatedAt = item.readWriteTime
                ' IsDirty is filled from the item's validValue and Code from emulatorLUN, matching
                ' IsValid and Flags on channel entries.
                entry.IsDirty = item.validValue
                entry.Code = item.emulatorLUN
                If Device.calibrationItemsDictionary.ContainsKey(item.calibrationitemname) Then
                    ' A known name rebuilds the item from the device entry's type index, full
                    ' address and descriptor.
                    entry.CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(Device.calibrationItemsDictionary(item.calibrationitemname).CalibrationTypeIndex,
                                                                                       Device.calibrationItemsDictionary(item.calibrationitemname).FullAddress,
                                                                                       Device.calibrationItemsDictionary(item.calibrationitemname).DescriptorItem)
                Else
                    ' This fallback gives each snapshot a newly created CalibrationItem whether or
                    ' not the device knows the name.
                    entry.CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(0, 0UL, New OggettoDescrittoreClass())
                End If
                LoopReadCalibrations.Add(item.calibrationitemname, entry)
            Else
                ' An existing snapshot keeps its Mode and CalibrationItem; only the four live
                ' fields change before it is stored back under its key.
                Dim existing = LoopReadCalibrations(item.calibrationitemname)
                existing.Labels = item.FormattedStringValuesMatrix
                existing.UpdatedAt = item.readWriteTime
                existing.IsDirty = item.validValue
                existing.Code = item.emulatorLUN
                LoopReadCalibrations(item.calibrationitemname) = existing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same steps as SyncLoopReadCalibrations, applied to WriteAsapCalibrationItems and
    ''' WriteCalibrations and differing only in the F_WriteOnce mode given to new snapshots.
    ''' </summary>
    Private Sub SyncWriteCalibrations()
        'cancello dizionario chains perchè quelle scritte per ultime non vengono visualizzate mai'
        If WriteCalibrations.Values.Count > WriteAsapCalibrationItems.Count Then
            ' An empty WriteAsapCalibrationItems list clears any remaining snapshots here, and the
            ' loop then does nothing.
            WriteCalibrations.Clear()
        End If

        For i = 0 To WriteAsapCalibrationItems.Count - 1
            Dim item = WriteAsapCalibrationItems(i)
            If Not WriteCalibrations.ContainsKey(item.calibrationitemname) Then
                Dim entry As New CalibrationSnapshot
                entry.Mode = AccessMode.F_WriteOnce
                entry.Labels = item.FormattedStringValuesMatrix
                entry.UpdatedAt = item.readWriteTime
                entry.IsDirty = item.validValue
                entry.Code = item.emulatorLUN
                If Device.calibrationItemsDictionary.ContainsKey(item.calibrationitemname) Then
                    entry.CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(Device.calibrationItemsDictionary(item.calibrationitemname).CalibrationTypeIndex,
                                                                                       Device.calibrationItemsDictionary(item.calibrationitemname).FullAddress,
                                                                                       Device.calibrationItemsDictionary(item.calibrationitemname).DescriptorItem)
                Else
                    ' The placeholder is built for each new snapshot, so each unknown name gets
                    ' its own descriptor object.
                    entry.CalibrationItem = New Asap3ClassLibrary.Asap3CalibrationItem(0, 0UL, New OggettoDescrittoreClass())
                End If
                WriteCalibrations.Add(item.calibrationitemname, entry)
            Else
                ' When the same calibration name appears twice in the list, the later item
                ' overwrites here the values stored from the earlier one.
                Dim existing = WriteCalibrations(item.calibrationitemname)
                existing.Labels = item.FormattedStringValuesMatrix
                existing.UpdatedAt = item.readWriteTime
                existing.IsDirty = item.validValue
                existing.Code = item.emulatorLUN
                WriteCalibrations(item.calibrationitemname) = existing
            End If
        Next
    End Sub
End Module
End Namespace
