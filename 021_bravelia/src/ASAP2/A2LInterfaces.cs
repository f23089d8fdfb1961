using System;
using System.Collections.Generic;
using System.Windows.Forms;
using bravelia.Helpers;

namespace bravelia.ASAP2 {
    #region IA2LMemory

    ///<summary>base behaviour for memory related objects</summary>
    public interface IA2LMemory {
        /// <summary>address of object</summary>
        UInt32 Address { get; }

        /// <summary>size of object to memory</summary>
        UInt32 Size { get; }

        ///<summary>
        ///Offsets relative to address<para/>
        ///Used by A2LBLOB and A2LCHARACTERISTIC currently (U8 to 4D opcodes)
        ///</summary>
        int[] Offsets { get; set; }

        /// <summary>returns a internal object description, currently only used for debugging</summary>
        string toUserDescriptrion();

        /// <summary>
        /// Checks if <i>address</i> is contained by this object
        /// </summary>
        bool contains(UInt32 address);
        /// <summary>
        /// Returns if this object could not be modified from asap2 (readonly)
        /// </summary>
        bool IsReadOnly { get; }
    }
    #endregion

    #region IA2LDescription

    /// <summary>Description methods for some objects</summary>
    public interface IA2LDescription {
        /// <summary>Returns name, like NAME defined in ASAP2 document</summary>
        string Name { get; }

        /// <summary>Returns description, like LONG_IDENTIFIER defined in ASAP2 document</summary>
        string Description { get; }

        ///<summary>
        ///Same as calling Helpers.<see cref="bravelia.Helpers.Exporter.toString(object)">Exporter.toString(object)</see>
        ///</summary>
        string DisplayName { get; }

        /// <summary>Returns combined object description, prefix and suffix</summary>
        string getDescriptionAndAnnotation(bool addUserObjects, int maxLines);
    }
    #endregion

    #region IDataFile

    /// <summary>Encapsulates data source: srec file, ihex file, bds file or emulink</summary>
    public interface IDataFile : ICloneable, IDisposable {
        /// <summary>Source file name without extension</summary>
        string SourceFilename { get; }
        /// <summary>File data changed?</summary>
        bool IsDirty { get; set; }

        /// <summary>data segment list read from file</summary>
        MemorySegmentList SegmentList { get; }

        ///<summary>
        ///Save file to disk
        ///</summary>
        ///<param name="fileName">filename to save. Extension will be set according to used file format</param>
        ///<param name="onlyDataSegments">
        ///srec and ihex<br/>
        ///<c>true</c>: save only data segments, <c>false</c>: save segments and overlapping segments
        ///</param>
        ///<param name="dataBytesPerLine">
        ///Only srec and ihex file type<br/>
        ///Only used when saving as srec or ihex
        ///</param>
        bool save(string fileName, bool onlyDataSegments = true, int dataBytesPerLine = 0);

        ///<summary>
        ///Searches data file <i>address</i> with according memory <i>segment</i>
        ///</summary>
        MemorySegment findMemSeg(uint address);

        ///<summary>
        ///Compares EPK in data file with <i>expectEPK</i>
        ///</summary>
        ///<param name="epkAddress">TRUE if it's match, FALSE on mismatch or segment before <i>address</i> is emtpy</param>
        bool checkEPK(uint epkAddress, string expectedEPK);

        ///<summary>
        ///Sets EPK in data file
        ///</summary>
        ///<param name="epkAddress">address to set EPK</param>
        ///<param name="epkToSet">EPK to set</param>
        bool setEPK(uint epkAddress, string epkToSet);
        /// <summary>Completely replace file data with <i>segments</i></summary>
        void setSegmentsData(MemorySegmentList segments);

        ///<summary>
        ///Import characteristic raw values into loaded datafile<para/>
        ///The given characteristic values could overlap mulitple segments
        ///</summary>
        void import(IEnumerable<ICharValue> values);

        /// <summary>
        /// Reloads file data from its source.
        /// </summary>
        void reLoad();

        /// <summary>
        /// Record layouts whose values have changed in this file.
        /// </summary>
        HashSet<A2LRECORD_LAYOUT_REF> ChangedValues { get; }
    }
    #endregion

    #region ICharValue

    /// <summary>
    /// Interface with all operations which could be applied to <see cref="bravelia.ASAP2.A2LCHARACTERISTIC"/> and <see cref="bravelia.ASAP2.A2LINSTANCE"/>
    /// </summary>
    public interface ICharValue : IComparable<ICharValue> {
        /// <summary>Returns the record layout containing memory layout info</summary>
        A2LRECORD_LAYOUT_REF Characteristic { get; set; }

        /// <summary>Characteristic type</summary>
        CHAR_TYPE CharType { get; }

        /// <summary>
        /// Number format of value
        /// </summary>
        ValueObjectFormat ValueFormat { get; set; }

        /// <summary>Single FNC_VALUE / ASCII value</summary>
        object Value { get; set; }

        ///<summary>
        ///Array containing all axis values<para/>
        ///[0] : X axis<br/>
        ///[1] : Y axis<br/>
        ///etc...
        ///</summary>
        double[][] AxisValue { get; set; }

        ///<summary>
        ///Array containing number of decimal places for all axis
        ///</summary>
        int[] DecimalCountAxis { get; set; }

        /// <summary>
        /// String array containing all axis units
        /// </summary>
        string[] UnitAxis { get; set; }

        /// <summary>
        /// Number format of FNC_VALUEs<para/>
        /// Same as DISPLAY_IDENTIFIER of referenced RECORD_LAYOUT.FNC_VALUES.A2LMEMBER.A2LDATA_F.DISPLAY_IDENTIFIDER or 3
        /// </summary>
        int DecimalCount { get; set; }
        /// <summary>
        /// Physical unit of FNC_VALUE
        /// </summary>
        string Unit { get; set; }

        /// <summary>
        /// A call to this function means: one click on <see cref="bravelia.ASAP2.A2LCHARACTERISTIC.increment(int,int)">Memory layout button Increment</see> 
        /// </summary>
        bool increment(IDataFile dataFile, int count, IList<string> criterionValues = null);
        /// <summary>
        /// Increments every <i>indexes</i> element value by one count
        /// </summary>
        bool increment(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues = null);
        /// <summary>
        /// Increments all indexes values on <i>axis</i><para/>
        /// Values must not exist in file (no raw data value change)<br/>
        /// Call <see cref="bravelia.ASAP2.ICharValue.setFncValue(double)">setFncValue</see> or <see cref="bravelia.ASAP2.ICharValue.setFncValue(double,int,int,int)">setFncValue</see> first
        /// </summary>
        bool increment(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues = null);

        /// <summary>
        /// A call to this function means: one click on <see cref="bravelia.ASAP2.A2LCHARACTERISTIC.Decrement">Memory layout button Decrement</see>
        /// </summary>
        bool decrement(IDataFile dataFile, int count, IList<string> criterionValues = null);
        /// <summary>
        /// Decrements every <i>indexes</i> element value by one count
        /// </summary>
        bool decrement(IDataFile dataFile, int count, IEnumerable<int[]> indexes, IList<string> criterionValues = null);
        /// <summary>
        /// Decrements all indexes values on <i>axis</i><para/>
        /// Values must not exist in file (no raw data value change)<br/>
        /// Call <see cref="bravelia.ASAP2.ICharValue.setFncValue(double)">setFncValue</see> or <see cref="bravelia.ASAP2.ICharValue.setFncValue(double,int,int,int)">setFncValue</see> first
        /// </summary>
        bool decrement(IDataFile dataFile, AxisValueType axis, int count, IEnumerable<int> indexes, IList<string> criterionValues = null);

        ///<summary>
        ///Returns formatted single char value as <see cref="bravelia.ASAP2.A2LCHARACTERISTIC.CharType">string</see>
        ///</summary>
        string toSingleValue();

        ///<summary>
        ///Returns formatted char value at index as <see cref="bravelia.ASAP2.A2LCHARACTERISTIC.CharType">string</see>
        ///</summary>
        string toSingleValue(int x, int y, int z);

        /// <summary>Get formatted single values as object (byte, short, int, long, char or string)</summary>
        T getFncValue<T>();

#pragma warning disable CS0419 // Ambiguous reference in cref attribute
        /// <summary>Get FNC_VALUE at [0]</summary>
        double getFncValue();
#pragma warning restore CS0419 // Ambiguous reference in cref attribute

        /// <summary>
        /// Get FNC_VALUE as list, single values as one entry list
        /// </summary>
        IEnumerable<double> GetFncValuesEnumerator();

        ///<summary>
        ///Get FNC_VALUE at [x, y, z]
        ///</summary>
        double getFncValue(int x, int y, int z);
        /// <summary>
        /// Set FNC_VALUE at [0]
        /// </summary>
        /// <param name="value">value</param>
        void setFncValue(double value);
        ///<summary>
        ///Set FNC_VALUE at [x, y, z]
        ///</summary>
        ///<param name="value">value</param>
        void setFncValue(double value, int x, int y, int z);

        ///<summary>
        ///Get characteristics FNC_VALUES as excel clipboard format
        ///</summary>
        string toClipboardFormat(DataGridViewSelectedCellCollection srcCells);
        /// <summary>
        /// Pastes clipboard text into the target cells and writes the values to dataFile.
        /// </summary>
        PasteResult pasteClipboardString(string cbString, IDataFile dataFile, DataGridViewSelectedCellCollection targetCells);
        /// <summary>
        /// Checks clipboard text against the target cells without a data file.
        /// </summary>
        PasteResult pasteClipboardStringTest(string cbString, DataGridViewSelectedCellCollection targetCells);

        /// <summary>
        /// Modifies all values with <i>modifyFunc</i>
        /// </summary>
        void modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc);
        /// <summary>
        /// Modifies <i>indexes</i> values with <i>modifyFunc</i>
        /// </summary>
        void modifyValue(double newValue, bool treatValueAsPercent, ModifyFuncByValue modifyFunc, IEnumerable<int[]> indexes);

        /// <summary>
        /// Modifies all values with <i>modifyFunc</i>
        /// </summary>
        void modifyValue(ModifyFunc modifyFunc);
        /// <summary>
        /// Modifies <i>indexes</i> values with <i>modifyFunc</i>
        /// </summary>
        void modifyValue(ModifyFunc modifyFunc, IEnumerable<int[]> indexes);
    }
    #endregion
}
