using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace bravelia.ASAP2
{
    /// <summary>
    /// A node that completes itself once the whole file is read (see A2LParser.parse).
    /// </summary>
    public interface IParserCallback
    {
        void execute(A2LParser parser);
    }

    /// <summary>
    /// A module that adds the objects the standard requires and the file left out.
    /// </summary>
    public interface IAsap2StdEnd
    {
        void AddStdObligatoryObjects(A2LParser parser);
    }

    public interface IA2LParserFinished
    {
        void onParsingFinished(A2LParser parser);
    }

    public interface IA2LObject
    {
        void BuildCrossReferences(A2LParser parser);
    }

    public interface IA2LDependent
    {
        void buildInternalReferences(A2LParser parser);
    }

    /// <summary>
    /// How a paste into a value table went.
    /// </summary>
    public enum PasteResult { OK, Failed }

    /// <summary>
    /// The address ranges that a module's objects occupy.
    /// </summary>
    public sealed class MemoryRangeList : List<MemoryRange>
    {
        /// <summary>
        /// Widens each range to whole blocks of alignment bytes and joins ranges that lie at most
        /// maxGap bytes apart.
        /// </summary>
        public void reduce(uint alignment, uint maxGap)
        {
            if (alignment > 1)
                foreach (MemoryRange r in this)
                {
                    r.Start -= r.Start % alignment;
                    r.Next += (alignment - r.Next % alignment) % alignment;
                }
            Sort((x, y) => x.Start.CompareTo(y.Start));
            for (int i = Count - 1; i > 0; i--)
                if (this[i].Start <= this[i - 1].Next + maxGap)
                {
                    this[i - 1].Next = System.Math.Max(this[i - 1].Next, this[i].Next);
                    RemoveAt(i);
                }
        }
    }

    /// <summary>
    /// Addresses from Start to before Next.
    /// </summary>
    public sealed class MemoryRange
    {
        public MemoryRange(uint start, uint next)
        {
            Start = start;
            Next = next;
        }

        public uint Start { get; set; }
        public uint Next { get; set; }
    }

    /// <summary>
    /// State of an adaptive characteristic.
    /// </summary>
    public enum AdaptiveState { NotSet }
}

namespace bravelia.ASAP2.Helpers
{
    /// <summary>
    /// Shows a dictionary in the property grid as its entries.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public class DictionaryProxy<TKey, TValue>
    {
        public DictionaryProxy(IDictionary<TKey, TValue> dictionary) => Dictionary = dictionary;

        [Browsable(false)]
        public IDictionary<TKey, TValue> Dictionary { get; }

        public int Count => Dictionary?.Count ?? 0;

        /// <summary>
        /// Puts the entries shown here into target.
        /// </summary>
        public void getDict(IDictionary<TKey, TValue> target)
        {
            if (ReferenceEquals(target, Dictionary) || Dictionary == null)
                return;
            target.Clear();
            foreach (var kv in Dictionary)
                target[kv.Key] = kv.Value;
        }

        public override string ToString() => Dictionary == null ? string.Empty : string.Join("; ", Dictionary.Select(kv => kv.Key + "=" + kv.Value));
    }

    /// <summary>
    /// As DictionaryProxy, for values that are lists.
    /// </summary>
    public class DictionaryProxyComplex<TKey, TValue> : DictionaryProxy<TKey, TValue> where TValue : System.Collections.IEnumerable
    {
        public DictionaryProxyComplex(IDictionary<TKey, TValue> dictionary) : base(dictionary) { }

        public override string ToString() => Dictionary == null ? string.Empty : string.Join("; ", Dictionary.Select(kv => kv.Key + "=" + string.Join(",", kv.Value.Cast<object>())));
    }

    /// <summary>
    /// Lists in the property grid the names of a project's objects of one kind, to pick a reference.
    /// </summary>
    public abstract class TCNodeRef<T> : StringConverter where T : A2LNODE
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context) => true;

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            var node = context?.Instance as A2LNODE;
            var module = node?.getParent<A2LMODULE>();
            return new StandardValuesCollection(module == null ? new string[0] : module.getNodeList<T>().Select(n => n.Name).Distinct().OrderBy(n => n).ToArray());
        }
    }

    public sealed class TCConversionRef : TCNodeRef<A2LCOMPU_METHOD> { }

    public sealed class TCTypedefRef : TCNodeRef<A2LTYPEDEF> { }

    public sealed class TCTransformerRef : TCNodeRef<A2LTRANSFORMER> { }

    /// <summary>
    /// A display format "%length.layout" in the property grid.
    /// </summary>
    public sealed class TCFormatRef : StringConverter { }
}

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Base of the XCP IF_DATA nodes; used as it is for the groups whose content is kept as read
    /// (PREDEFINED, ECU_STATES).
    /// </summary>
    public class A2LXCP_NODE : A2LNODE
    {
        internal const string A2LC_EVENT = "EVENT";
        internal const string A2LC_VARIABLE = "VARIABLE";
        internal const string A2LC_FREEZE_SUPPORTED = "FREEZE_SUPPORTED";
        internal const string A2LC_COMM_MODE_SUPPORTED = "COMM_MODE_SUPPORTED";

        internal A2LXCP_NODE(int startLine) : base(startLine) { }

        protected internal A2LXCP_NODE() { }

        /// <summary>
        /// The settings of src, overridden by those that defined sets (its values that are not
        /// the type's default).
        /// </summary>
        protected internal A2LXCP_NODE(A2LXCP_NODE src, A2LXCP_NODE defined) : base(int.MaxValue)
        {
            Parent = src.Parent;
            Type = src.Type;
            if (src.Childs != null)
                Childs = new List<A2LNODE>(src.Childs);
            foreach (var property in GetType().GetProperties())
            {
                if (!property.CanRead || !property.CanWrite || property.DeclaringType == typeof(A2LNODE) || property.DeclaringType == typeof(A2LXCP_NODE) || property.GetIndexParameters().Length > 0)
                    continue;
                object value = property.GetValue(defined);
                object unset = property.PropertyType.IsValueType ? System.Activator.CreateInstance(property.PropertyType) : null;
                value = value == null || value.Equals(unset) ? property.GetValue(src) : value;
                // Arrays such as the protocol layer's timings are copied, not shared with the source.
                property.SetValue(this, value is System.Array array ? array.Clone() : value);
            }
        }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex) => true;

        /// <summary>
        /// Reads the COMM_MODE_SUPPORTED keywords from index (BLOCK, SLAVE, MASTER with their
        /// numbers, INTERLEAVED) and leaves index on the first other token.
        /// </summary>
        internal static XCPCommModes getCommModes(A2LNODE node, A2LParser parser, ref List<string> parameterList, ref int index)
        {
            XCPCommModes modes = XCPCommModes.NotSet;
            while (index < parameterList.Count)
            {
                string token = parameterList[index];
                if (System.Enum.TryParse(token, out XCPCommModes mode) && mode != XCPCommModes.NotSet)
                    modes |= mode;
                else if (token == "MAX_BS" || token == "MIN_ST" || token == "QUEUE_SIZE" || token == "MAX_BS_PGM" || token == "MIN_ST_PGM")
                    index++;
                else
                    break;
                index++;
            }
            return modes;
        }
    }

    /// <summary>
    /// An XCP node whose first parameter is its name.
    /// </summary>
    public abstract class A2LXCP_NAMEDNODE : A2LXCP_NODE
    {
        internal A2LXCP_NAMEDNODE(int startLine) : base(startLine) { }

        [Category("Data")]
        public override string Name { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            Name = parameterList[startIndex];
            return true;
        }
    }

    /// <summary>
    /// A DAQ list with the event it is bound to.
    /// </summary>
    public sealed class DAQAndEvt
    {
        public DAQAndEvt(A2LNODE daqList, A2LNODE evt)
        {
            DAQList = daqList;
            Event = evt;
        }

        public A2LNODE DAQList { get; }
        public A2LNODE Event { get; }
    }

    /// <summary>
    /// The optional commands an XCP slave supports, by name.
    /// </summary>
    public sealed class OptionalCommandSet : SortedSet<string>
    {
        public OptionalCommandSet() { }

        public OptionalCommandSet(IEnumerable<string> commands) : base(commands) { }

        public override string ToString() => string.Join(", ", this);
    }
}

namespace bravelia.ASAP2.Formulas
{
    /// <summary>
    /// A compiled FORMULA (and FORMULA_INV) of a conversion method.
    /// </summary>
    public sealed class A2LFormula
    {
        private readonly IEvaluator compute, inverse;

        internal A2LFormula(IEvaluator compute, IEvaluator inverse)
        {
            this.compute = compute;
            this.inverse = inverse;
        }

        public double toPhysical(double raw) => compute.Evaluate(raw);

        public double toRaw(DATA_TYPE dataType, double physical)
        {
            if (inverse == null)
                throw new System.NotSupportedException("FORMULA_INV missing");
            double raw = inverse.Evaluate(physical);
            return dataType == DATA_TYPE.FLOAT32_IEEE || dataType == DATA_TYPE.FLOAT64_IEEE || dataType == DATA_TYPE.FLOAT16_IEEE || dataType == DATA_TYPE.UNKNOWN ? raw : System.Math.Round(raw);
        }
    }

    /// <summary>
    /// The class each compiled formula becomes.
    /// </summary>
    public interface IEvaluator
    {
        double Evaluate(double x);
    }
}

namespace bravelia.ASAP2
{
    /// <summary>
    /// A node that remembers whether it was changed since it was read.
    /// </summary>
    public interface IHaveModifications
    {
        void ResetModificationFlag(A2LParser parser);
    }

    /// <summary>
    /// A node names another one that the file does not hold.
    /// </summary>
    public sealed class ReferenceNotFoundException : System.Exception
    {
        public ReferenceNotFoundException(string message) : base(message) { }
    }

    /// <summary>
    /// The A2ML block of a file, kept as its text.
    /// </summary>
    public sealed class A2LA2ML : A2LUNSUPPORTEDNODE
    {
        internal A2LA2ML(int startLine) : base(startLine) => Type = A2LType.A2ML;
    }

    public enum WriterIndents { Space, Tab }

    /// <summary>
    /// Conversion through a COMPU_TAB: TAB_INTP interpolates between its pairs (and holds the
    /// ends), TAB_NOINTP takes the nearest pair; a value outside a table without interpolation
    /// gives the table's default value when it has one.
    /// </summary>
    internal static class TabCoeffs
    {
        internal static double toPhysical(CONVERSION_TYPE type, A2LCOMPU_TAB tab, double raw)
        {
            if (tab == null || tab.Values.Count == 0)
                return raw;
            double[] x = tab.Values.Keys.Select(k => (double)k).ToArray();
            double[] y = tab.Values.Values.ToArray();
            if (type == CONVERSION_TYPE.TAB_NOINTP && (raw < x[0] || raw > x[x.Length - 1]) && !double.IsNaN(tab.DefaultValueNumeric))
                return tab.DefaultValueNumeric;
            return lookUp(x, y, raw, type == CONVERSION_TYPE.TAB_INTP);
        }

        internal static double toRaw(CONVERSION_TYPE type, A2LCOMPU_TAB tab, DATA_TYPE dataType, double physical)
        {
            if (tab == null || tab.Values.Count == 0)
                return physical;
            var pairs = tab.Values.OrderBy(kv => kv.Value).ToArray();
            double raw = lookUp(pairs.Select(kv => kv.Value).ToArray(), pairs.Select(kv => (double)kv.Key).ToArray(), physical, type == CONVERSION_TYPE.TAB_INTP);
            return dataType == DATA_TYPE.FLOAT32_IEEE || dataType == DATA_TYPE.FLOAT64_IEEE || dataType == DATA_TYPE.FLOAT16_IEEE ? raw : System.Math.Round(raw);
        }

        private static double lookUp(double[] x, double[] y, double v, bool interpolate)
        {
            if (v <= x[0]) return y[0];
            if (v >= x[x.Length - 1]) return y[y.Length - 1];
            int i = 1;
            while (x[i] < v) i++;
            if (interpolate)
                return y[i - 1] + (v - x[i - 1]) * (y[i] - y[i - 1]) / (x[i] - x[i - 1]);
            return v - x[i - 1] < x[i] - v ? y[i - 1] : y[i];
        }
    }
}

namespace bravelia.ASAP2.Properties
{
    /// <summary>
    /// The parser's settings: strict parsing (keywords and names case-sensitive, nested comments
    /// refused), the indentation of written files and the byte order of a MOD_COMMON the parser adds.
    /// </summary>
    public sealed class Settings
    {
        public static Settings Default { get; } = new Settings();

        public bool StrictParsing { get; set; }

        public WriterIndents WriterIndent { get; set; } = WriterIndents.Space;

        public bravelia.Helpers.BYTEORDER_TYPE ModCommonBO { get; set; } = bravelia.Helpers.BYTEORDER_TYPE.MSB_LAST;
    }
}

namespace bravelia.ASAP2.Helpers
{
    /// <summary>
    /// The C# form of the C math functions a formula may use.
    /// </summary>
    public static class CToCSharpMath
    {
        private static readonly Dictionary<string, string> functions = new Dictionary<string, string>
        {
            { "abs", "Math.Abs" }, { "fabs", "Math.Abs" }, { "acos", "Math.Acos" }, { "asin", "Math.Asin" }, { "atan", "Math.Atan" },
            { "ceil", "Math.Ceiling" }, { "cos", "Math.Cos" }, { "cosh", "Math.Cosh" }, { "exp", "Math.Exp" }, { "floor", "Math.Floor" },
            { "log", "Math.Log" }, { "log10", "Math.Log10" }, { "pow", "Math.Pow" }, { "sin", "Math.Sin" }, { "sinh", "Math.Sinh" },
            { "sqrt", "Math.Sqrt" }, { "tan", "Math.Tan" }, { "tanh", "Math.Tanh" },
        };

        /// <summary>
        /// The C# function for a C function name, null for any other name.
        /// </summary>
        public static string getFunction(string name) => name != null && functions.TryGetValue(name, out string f) ? f : null;
    }

    public static class Checksum
    {
        /// <summary>
        /// CRC-32 (IEEE 802.3) of length bytes at data + offset.
        /// </summary>
        public static uint CRC32(System.IntPtr data, int offset, int length)
        {
            byte[] bytes = new byte[length];
            System.Runtime.InteropServices.Marshal.Copy(data + offset, bytes, 0, length);
            uint crc = 0xFFFFFFFF;
            foreach (byte b in bytes)
            {
                crc ^= b;
                for (int k = 0; k < 8; k++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320 : crc >> 1;
            }
            return ~crc;
        }
    }
}
