namespace Asap3ClassLibrary
{
    /// <summary>
    /// This class contains all the data related to each ASAP3 channels defined in a KP driver
    /// </summary>
    public class Asap3Channel
    {
        string _asapName;
        string _unit;
        /// <summary>
        /// Address and Size are the only fields with setters, so they can change after
        /// construction. Every other value stays as given to the constructor.
        /// </summary>
        ulong _address;
        int _size;
        /// <summary>
        /// No check ties this per-value byte count to the total in _size, so callers must keep the
        /// two consistent themselves.
        /// </summary>
        int _nByteSingleValue;
        bool _signed;
        bool _float;
        /// <summary>
        /// Both gain/offset pairs are only stored here. This class applies neither pair, so any
        /// conversion between raw and physical values is done by the caller.
        /// </summary>
        double _g1;
        double _o1;
        double _g2;
        double _o2;
        /// <summary>
        /// The range and step are float while the gains and offsets are double, so range values
        /// computed as double lose precision when passed in.
        /// </summary>
        float _minimumValue;
        float _maximumValue;
        float _minimumIncrement;
        string _format;

        /// <summary>
        /// ASAP name property
        /// </summary>
        public string AsapName
        {
            get { return _asapName; }
        }

        /// <summary>
        /// Address property
        /// </summary>
        public ulong Address
        {
            get { return _address; }
            // Setting a new address leaves size, signedness and scaling unchanged, so the same
            // definition is read from the new location.
            set { _address = value; }
        }

        /// <summary>
        /// Channel size total in bytes
        /// </summary>
        public int Size
        {
            get { return _size; }
            set { _size = value; }
        }

        /// <summary>
        /// Number of bytes per channel
        /// </summary>
        public int NByteSingleValue
        {
            get { return _nByteSingleValue; }
        }

        /// <summary>
        /// Is channel signed?
        /// </summary>
        public bool IsSigned
        {
            get { return _signed; }
        }

        /// <summary>
        /// Is floating point?
        /// </summary>
        public bool IsFloat
        {
            // proprietà in sola lettura
            get { return _float; }
        }

        /// <summary>
        /// Gain1 property
        /// </summary>
        public double Gain1
        {
            get { return _g1; }
        }

        /// <summary>
        /// Offset 1 property
        /// </summary>
        public double Offset1
        {
            get { return _o1; }
        }

        /// <summary>
        /// Gain 2 property
        /// </summary>
        public double Gain2
        {
            get { return _g2; }
        }

        /// <summary>
        /// Offset 2
        /// </summary>
        public double Offset2
        {
            get { return _o2; }
        }

        /// <summary>
        /// Minimum value permissible
        /// </summary>
        public float MinimunValue
        {
            get { return _minimumValue; }
        }

        /// <summary>
        /// Maximum value permissible
        /// </summary>
        public float MaximunValue
        {
            get { return _maximumValue; }
        }

        /// <summary>
        /// Minimum increment of the channel value
        /// </summary>
        public float MinimumIncrement
        {
            get { return _minimumIncrement; }
        }

        /// <summary>
        /// Channel unit
        /// </summary>
        public string Unit
        {
            get { return _unit; }
        }

        /// <summary>
        /// Channel format
        /// </summary>
        public string Format
        {
            // proprietà in sola lettura
            get { return _format; }
        }

        /// <summary>
        /// Class constructor. The class contains all the ASAP3 channels data definitions
        /// </summary>
        /// <param name="_asapName">ASAP3 name</param>
        /// <param name="_unit">Unit</param>
        /// <param name="_address">Memory address</param>
        /// <param name="_size">Channel size in bytes</param>
        /// <param name="_nByteSingleValue">Number of bytes per channel data</param>
        /// <param name="_signed">Is signed?</param>
        /// <param name="_float">Is floating point</param>
        /// <param name="_g1">Gain 1</param>
        /// <param name="_o1">Offset 1</param>
        /// <param name="_g2">Gain 2</param>
        /// <param name="_o2">Offset 2</param>
        /// <param name="_minimumValue">Minimum value admitted</param>
        /// <param name="_maximumValue">Maximum value admitted</param>
        /// <param name="_minimumIncrement">Minimum value increment</param>
        /// <param name="_format">Channel format</param>
        public Asap3Channel(string _asapName, string _unit, ulong _address, int _size, int _nByteSingleValue, bool _signed, bool _float, double _g1, double _o1, double _g2, double _o2, float _minimumValue, float _maximumValue, float _minimumIncrement, string _format)
        {
            // inizializzo le variabili
            this._asapName = _asapName;
            this._unit = _unit;
            // The parameters share the field names, so the "this." prefix is required. Without it
            // each line would assign the parameter to itself and leave the field at its default.
            this._address = _address;
            this._size = _size;
            this._nByteSingleValue = _nByteSingleValue;
            this._signed = _signed;
            this._float = _float;
            this._g1 = _g1;
            this._o1 = _o1;
            this._g2 = _g2;
            this._o2 = _o2;
            // No validation is done. A minimum above the maximum, a zero or negative increment, or
            // a null name, unit or format are all stored unchanged.
            this._minimumValue = _minimumValue;
            this._maximumValue = _maximumValue;
            this._minimumIncrement = _minimumIncrement;
            this._format = _format;
        }
    }
}
