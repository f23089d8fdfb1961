/*
 * Holds one SimpleSeriesDataClass item per string key and gives access to each item's fields
 * through a getter or setter that takes the key. Every accessor looks the item up with the
 * dictionary indexer, so an unknown key throws KeyNotFoundException instead of returning a default
 * or adding an item. Items are added whole with Add and are changed only through their setters
 * afterwards. GetACopyOfPrivateDictionary hands out the entries for enumeration, and SeriesManager
 * builds its editable list from it.
 */
using System.Collections.Generic;
using ElneTix;

namespace ZentaRio
{
    /// <summary>
    /// The settings and cursor readings of every series on the chart, by series GUID.
    /// </summary>
    public class SeriesDataClass
    {
        /// <summary>
        /// Keys are whatever strings the callers pass in; this class neither creates nor checks
        /// them.
        /// </summary>
        private readonly Dictionary<string, SimpleSeriesDataClass> items = new Dictionary<string, SimpleSeriesDataClass>();

        /// <summary>
        /// The key comes second; adding under an existing key replaces the earlier item instead of
        /// throwing, as Dictionary.Add would.
        /// </summary>
        public void Add(SimpleSeriesDataClass item, string key) { items[key] = item; }
        /// <summary>
        /// Removing a key that is not present does nothing and reports nothing.
        /// </summary>
        public void Remove(string key) { items.Remove(key); }
        public void Clear() { items.Clear(); }
        public int Count() { return items.Count; }
        public bool KeyExists(string key) { return items.ContainsKey(key); }
        /// <summary>
        /// Throws KeyNotFoundException for a missing key, so callers that are unsure should check
        /// KeyExists first.
        /// </summary>
        public SimpleSeriesDataClass GetItem(string key) { return items[key]; }
        /// <summary>
        /// The dictionary is new, so adding or removing keys on the copy leaves this collection
        /// alone, but its values are the same item objects, so changing their fields changes them
        /// here too; SeriesManager clones each item before editing it.
        /// </summary>
        public Dictionary<string, SimpleSeriesDataClass> GetACopyOfPrivateDictionary() { return new Dictionary<string, SimpleSeriesDataClass>(items); }
        /// <summary>
        /// Sets the temporary index of every stored item to -1; on an empty collection nothing
        /// happens.
        /// </summary>
        public void ResetTemporarySeriesIndexes() { foreach (SimpleSeriesDataClass item in items.Values) item.temporarySeriesIndex = -1; }

        /// <summary>
        /// From here on each getter reads one field of the item under the key; a few names differ
        /// from the field they read: GetG1 to GetG3 read Gain1 to Gain3, GetO1 to GetO3 read
        /// Offset1 to Offset3, GetColor reads SeriesColor and GetThickness reads LinePenWidth.
        /// </summary>
        public double GetAverageBetweenCursors(string key) { return items[key].AverageBetweenCursors; }
        public double GetAverageSamplingRate(string key) { return items[key].AverageSamplingRate; }
        public bool GetAxisVisible(string key) { return items[key].AxisVisible; }
        public string GetChannelDisplayName(string key) { return items[key].ChannelDisplayName; }
        public string GetChannelFactoryName(string key) { return items[key].ChannelFactoryName; }
        public System.Drawing.Color GetColor(string key) { return items[key].SeriesColor; }
        public double GetCurrentValues1(string key) { return items[key].CurrentValues1; }
        public int GetCurrentValues1XIndex(string key) { return items[key].CurrentValues1XIndex; }
        public double GetCurrentValues2(string key) { return items[key].CurrentValues2; }
        public int GetCurrentValues2XIndex(string key) { return items[key].CurrentValues2XIndex; }
        public string GetDeviceName(string key) { return items[key].DeviceName; }
        public double GetDifferenceBetweenCursors(string key) { return items[key].DifferenceBetweenCursors; }
        public int GetEFIID(string key) { return items[key].EFIID; }
        public string GetFormat(string key) { return items[key].Format; }
        /// <summary>
        /// Reads the lower-case formula field of the item.
        /// </summary>
        public string GetFormula(string key) { return items[key].formula; }
        public double GetG1(string key) { return items[key].Gain1; }
        public double GetG2(string key) { return items[key].Gain2; }
        public double GetG3(string key) { return items[key].Gain3; }
        public string GetIDSymbol(string key) { return items[key].IDSymbol; }
        public bool GetIsFloat(string key) { return items[key].IsFloat; }
        public int GetLineType(string key) { return items[key].LineType; }
        public bool GetManaged(string key) { return items[key].Managed; }
        public double GetMaximum(string key) { return items[key].Maximum; }
        public double GetMaximumBetweenCursors(string key) { return items[key].MaximumBetweenCursors; }
        public int GetMaximumBetweenCursorsIndex(string key) { return items[key].MaximumBetweenCursorsIndex; }
        public double GetMaximumSamplingRate(string key) { return items[key].MaximumSamplingRate; }
        public double GetMaximumValue(string key) { return items[key].MaximumValue; }
        public double GetMinimum(string key) { return items[key].Minimum; }
        public double GetMinimumBetweenCursors(string key) { return items[key].MinimumBetweenCursors; }
        public int GetMinimumBetweenCursorsIndex(string key) { return items[key].MinimumBetweenCursorsIndex; }
        public double GetMinimumSamplingRate(string key) { return items[key].MinimumSamplingRate; }
        public double GetMinimumValue(string key) { return items[key].MinimumValue; }
        public double GetO1(string key) { return items[key].Offset1; }
        public double GetO2(string key) { return items[key].Offset2; }
        public double GetO3(string key) { return items[key].Offset3; }
        /// <summary>
        /// The item's part index as stored; the collection does nothing to it.
        /// </summary>
        public int GetOriginalPartIndex(string key) { return items[key].OriginalPartIndex; }
        public bool GetSamplingRateIsVariable(string key) { return items[key].SamplingRateIsVariable; }
        public int GetSegment(string key) { return items[key].Segment; }
        public bool GetSeriesVisible(string key) { return items[key].SeriesVisible; }
        public CommonEnums.SIDE GetSide(string key) { return items[key].Side; }
        public bool GetSigned(string key) { return items[key].Signed; }
        public int GetSize(string key) { return items[key].Size; }
        /// <summary>
        /// Returns -1 for every item after ResetTemporarySeriesIndexes until a new value is set.
        /// </summary>
        public int GetTemporarySeriesIndex(string key) { return items[key].temporarySeriesIndex; }
        public int GetThickness(string key) { return items[key].LinePenWidth; }
        public string GetUnit(string key) { return items[key].Unit; }
        /// <summary>
        /// Reads the xValues_Count field; SetXValuesCount below writes the same field.
        /// </summary>
        public int GetXValuesCount(string key) { return items[key].xValues_Count; }
        /// <summary>
        /// From here on each setter writes into the stored item in place, so a dictionary copy
        /// taken earlier sees the change; an unknown key throws rather than adding an item. Only
        /// the fields listed below can be set here: names, device, EFIID, formula, gains, offsets,
        /// IDSymbol, IsFloat, OriginalPartIndex, Side, Signed and Size have getters only.
        /// </summary>
        public void SetAverageBetweenCursors(string key, double value) { items[key].AverageBetweenCursors = value; }
        public void SetAverageSamplingRate(string key, double value) { items[key].AverageSamplingRate = value; }
        public void SetAxisVisible(string key, bool value) { items[key].AxisVisible = value; }
        /// <summary>
        /// Writes SeriesColor, the field GetColor reads.
        /// </summary>
        public void SetColor(string key, System.Drawing.Color value) { items[key].SeriesColor = value; }
        public void SetCurrentValues1(string key, double value) { items[key].CurrentValues1 = value; }
        public void SetCurrentValues1XIndex(string key, int value) { items[key].CurrentValues1XIndex = value; }
        public void SetCurrentValues2(string key, double value) { items[key].CurrentValues2 = value; }
        public void SetCurrentValues2XIndex(string key, int value) { items[key].CurrentValues2XIndex = value; }
        public void SetDifferenceBetweenCursors(string key, double value) { items[key].DifferenceBetweenCursors = value; }
        public void SetFormat(string key, string value) { items[key].Format = value; }
        public void SetLineType(string key, int value) { items[key].LineType = value; }
        public void SetManaged(string key, bool value) { items[key].Managed = value; }
        public void SetMaximum(string key, double value) { items[key].Maximum = value; }
        public void SetMaximumBetweenCursors(string key, double value) { items[key].MaximumBetweenCursors = value; }
        public void SetMaximumBetweenCursorsIndex(string key, int value) { items[key].MaximumBetweenCursorsIndex = value; }
        public void SetMaximumSamplingRate(string key, double value) { items[key].MaximumSamplingRate = value; }
        public void SetMaximumValue(string key, double value) { items[key].MaximumValue = value; }
        public void SetMinimum(string key, double value) { items[key].Minimum = value; }
        public void SetMinimumBetweenCursors(string key, double value) { items[key].MinimumBetweenCursors = value; }
        public void SetMinimumBetweenCursorsIndex(string key, int value) { items[key].MinimumBetweenCursorsIndex = value; }
        public void SetMinimumSamplingRate(string key, double value) { items[key].MinimumSamplingRate = value; }
        public void SetMinimumValue(string key, double value) { items[key].MinimumValue = value; }
        public void SetSamplingRateIsVariable(string key, bool value) { items[key].SamplingRateIsVariable = value; }
        public void SetSegment(string key, int value) { items[key].Segment = value; }
        public void SetSeriesVisible(string key, bool value) { items[key].SeriesVisible = value; }
        /// <summary>
        /// Writes the same field that ResetTemporarySeriesIndexes clears to -1 on every item.
        /// </summary>
        public void SetTemporarySeriesIndex(string key, int value) { items[key].temporarySeriesIndex = value; }
        /// <summary>
        /// Writes LinePenWidth, the field GetThickness reads.
        /// </summary>
        public void SetThickness(string key, int value) { items[key].LinePenWidth = value; }
        public void SetUnit(string key, string value) { items[key].Unit = value; }
        /// <summary>
        /// Writes xValues_Count, the field GetXValuesCount reads.
        /// </summary>
        public void SetXValuesCount(string key, int value) { items[key].xValues_Count = value; }
    }
}
