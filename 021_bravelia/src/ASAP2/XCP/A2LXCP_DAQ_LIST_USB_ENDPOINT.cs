/*
 * Parses a DAQ list's USB endpoint mapping: a DAQ list number, followed by tokens that each name
 * an endpoint type. The fixed IN and OUT types also carry an endpoint number.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    /// <summary>
    /// Ties one DAQ list to a USB endpoint; EPNo stays 0xFF unless a fixed IN or OUT endpoint
    /// supplies a number.
    /// </summary>
    public sealed class A2LXCP_DAQ_LIST_USB_ENDPOINT : A2LXCP_NODE
    {
        internal A2LXCP_DAQ_LIST_USB_ENDPOINT(int startLine) : base(startLine)
        {
            // 0xFF matches the DefaultValue attribute, so XmlSerializer leaves EPNo out of the
            // output when no endpoint number was parsed.
            EPNo = 0xFF;
        }

        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public UInt16 DAQNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(byte), "0xFF")]
        public byte EPNo { get; set; }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(XCP_ENDPOINT.NotSet)]
        public XCP_ENDPOINT EPType { get; set; }

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int paramIdx = startIndex;
            DAQNo = (UInt16)parameterList[paramIdx++].parse2IntVal();
            // The loop runs while paramIdx is below Count - 1, so the final entry is never read as
            // a type token, though it can still be consumed as an endpoint number. Example: with
            // only DAQNo and two tokens after it, the loop runs once, reading the type and then
            // its number.
            while (paramIdx < parameterList.Count - 1)
                switch (parameterList[paramIdx++])
                {
                    // EP_TYPE
                    default:
                        // Tokens shorter than six characters are skipped without changing EPType.
                        // The switch has only a default branch, so every token goes through this
                        // test.
                        if (parameterList[paramIdx - 1].Length >= 6)
                        {
                            // The first six characters are dropped before the enum lookup. If
                            // several type tokens appear, EPType keeps the last one.
                            EPType = this.parse2Enum<XCP_ENDPOINT>(parameterList[paramIdx - 1].Substring(6), parser, false);
                            switch (EPType)
                            {
                                // The fixed IN and OUT endpoint types take a following endpoint
                                // number; other types consume just their own token.
                                case XCP_ENDPOINT.USB_CMD_STIM:
                                case XCP_ENDPOINT.USB_ONLY_STIM:
                                case XCP_ENDPOINT.IN:
                                case XCP_ENDPOINT.OUT:
                                    // Numbers above 255 are clamped to 255 before narrowing to
                                    // byte; for example, 300 becomes 0xFF.
                                    EPNo = (byte)Math.Min(parameterList[paramIdx++].parse2IntVal(), (UInt16)Byte.MaxValue);
                                    break;
                            }
                        }
                        break;
                }
            return true;
        }
    }
}
