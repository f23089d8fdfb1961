/*
 * Declares the value-type records nested in A2LGen, each holding one row of loaded calibration
 * data. CurveRecord is filled column by column by CurveLoader, and GroupEntry by GroupLoader. Both
 * are structs, so storing one in a dictionary or reading it back copies its fields, while a
 * List<string> field such as GroupIds still refers to the same list in every copy.
 */
using System.Collections.Generic;
using IniParser;
using IniParser.Model;
using System.Diagnostics.Eventing.Reader;
using System.Runtime.Remoting.Contexts;
using System.Security.Policy;
using IniParser.Parser;
using System.Security.AccessControl;
using System.Runtime.Remoting.Messaging;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        internal struct AxisRecord
        {
            internal uint ByteSize;

            internal uint SingleValueByteSize;

            internal uint Address;

            internal uint DataType;

            internal bool IsSigned;

            internal bool IsEquiSpaced;

            internal bool IsExportable;

            internal double MinValue;

            internal double MaxValue;

            internal double MinEditValue;

            internal double MaxEditValue;

            internal int BreakPointCount;

            internal uint Monotonicity;

            internal string FactoryName;

            internal string VariableName;

            internal string Description;

            internal string Unit;

            internal List<string> GroupIds;

            internal string ScalingId;

            internal string CalibrationTypeId;

            internal string ReferenceChannel;

            internal string BreakPointUnit;

            internal string BreakPointFormat;

            internal string BreakPointScalingId;
        }

        internal struct MapCurveRecord
        {
            internal uint ByteSize;

            internal uint SingleValueByteSize;

            internal uint Address;

            internal bool IsSigned;

            internal bool IsEquiSpaced;

            internal bool IsExportable;

            internal double MinValue;

            internal double MaxValue;

            internal double MinEditValue;

            internal double MaxEditValue;

            internal double BreakPoint1Min;

            internal bool BreakPointFlag;

            internal double BreakPoint1Max;

            internal bool IsMonotonic;

            internal double BreakPoint2Min;

            internal double BreakPoint2Max;

            internal string FactoryName;

            internal string VariableName;

            internal string Description;

            internal string Unit;

            internal string ScalingId;

            internal string Format3;

            internal string ReferenceChannel;

            internal List<string> GroupIds;

            internal string FormatString;
        }

        private struct ProjectInfo
        {
            internal string Text;
        }

        internal struct ScalingEntry
        {
            internal string Id;

            internal double Min;

            internal double Max;

            internal double MinEdit;

            internal double MaxEdit;
        }

        /// <summary>
        /// Filled by GroupLoader: Id comes from the ID column, and VariableName from the VarNameL
        /// column of the chosen language with double quotes backslash-escaped.
        /// </summary>
        internal struct GroupEntry
        {
            internal string Id;

            internal string VariableName;
        }

        /// <summary>
        /// Holds one row of the CalibrationCurves table. CurveLoader keeps it only when
        /// IsExportable is true and the checks on FactoryName, ByteSize, DataType and the scaling
        /// IDs pass.
        /// </summary>
        internal struct CurveRecord
        {
            internal uint ByteSize;

            internal uint SingleValueByteSize;

            /// <summary>
            /// Parsed from hexadecimal text in the Address column.
            /// </summary>
            internal uint Address;

            internal uint DataType;

            internal bool IsSigned;

            /// <summary>
            /// True only when the ELFVarType column equals 3.
            /// </summary>
            internal bool IsElfTypeThree;

            /// <summary>
            /// Starts as true, so a table without an Exportable column exports every curve that
            /// passes the checks.
            /// </summary>
            internal bool IsExportable;

            internal double MinValue;

            internal double MaxValue;

            internal double MinEditValue;

            internal double MaxEditValue;

            internal double BreakPoint1Min;

            internal double BreakPoint1Max;

            internal double BreakPoint1MinEdit;

            internal double BreakPoint1MaxEdit;

            internal int BreakPoint1Count;

            internal bool IsEquiSpaced;

            /// <summary>
            /// Stays at 0 when the table has no BreakPoint1_Monotonicity column.
            /// </summary>
            internal uint BreakPoint1Monotonicity;

            internal string FactoryName;

            internal string Unit;

            internal string VariableName;

            /// <summary>
            /// Double quotes are already escaped as \" when loaded.
            /// </summary>
            internal string Description;

            internal string Format4;

            internal string ScalingId;

            /// <summary>
            /// Raw GroupID text; GroupIds holds its parts split at ';', e.g. "A;B" gives A and B.
            /// </summary>
            internal string GroupIdText;

            internal List<string> GroupIds;

            internal string BreakPoint1ScalingId;

            internal string BreakPoint1Unit;

            internal string BreakPoint1Format;

            internal string ReferenceChannel;

            internal string BreakPoint1ReferenceChannel;

            internal string BreakPoint1FactoryName;
        }


    }
}
