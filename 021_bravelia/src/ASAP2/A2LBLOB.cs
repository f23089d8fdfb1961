/*
 * Models a memory block given by an address and a byte size, with an optional address type,
 * address extension, refresh rate, calibration access and links. It is built either by the parser
 * or from an instance of a blob type definition. The parser reads the address and size by position
 * and then scans optional keywords. Built from an instance, it copies the definition's size and
 * address type and registers itself in the project's BlobDict under its Name. Its memory size is
 * simply Size.
 */
using System.ComponentModel;
using System.Xml.Serialization;
using System;
using System.Collections.Generic;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    public sealed class A2LBLOB : A2LADDRESS
    {
        #region fields

        uint mSize;
        ADDR_TYPE mAddrType;

        #endregion

        #region constr/destr

        internal A2LBLOB(int startLine)
            : base(startLine) { }

        internal A2LBLOB(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_BLOB tdBlob)
            : base(module, instance)
        {
            // Size and address type are copied from the type definition, so that definition's
            // values apply to every blob built this way.
            Size = tdBlob.Size;
            AddrType = tdBlob.AddrType;
            addFromInstance(module, A2LType.BLOB, tdBlob);
            // This runs last, so the blob is entered under whatever Name the steps before it left.
            module.getParent<A2LPROJECT>().BlobDict[Name] = this;
        }

        #endregion

        #region properties

        [XmlAttribute, Category("Data"), TypeConverter(typeof(TCHexType))]
        public uint Size
        {
            get => mSize;
            set => mSize = value;
        }

        [XmlAttribute, Category("Data"), DefaultValue(ADDR_TYPE.DIRECT)]
        public ADDR_TYPE AddrType
        {
            get => mAddrType;
            set => mAddrType = value;
        }

        #endregion

        #region methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseInternal(parser, ref parameterList, startIndex);
            // Address and then size are required positional values, starting two entries past
            // startIndex; the keyword loop starts only after both are read.
            int serCount = startIndex + 2;
            Address = (uint)parameterList[serCount++].parse2IntVal();
            Size = (uint)parameterList[serCount++].parse2IntVal();
            // Each pass reads one keyword and then the arguments that keyword takes; a token that
            // matches no case is passed over on its own.
            while (serCount < parameterList.Count)
            {
                string keyword = parameterList[serCount++];
                switch (keyword)
                {
                    case A2LC_EcuAdrExt: AddressExtension = (int)parameterList[serCount++].parse2IntVal(); break;
                    case A2LC_MaxRefresh:
                        // Takes two arguments in this order: the unit index, cast to ScalingUnits,
                        // then the rate.
                        MaxRefreshUnit = (ScalingUnits)(int)parameterList[serCount++].parse2IntVal();
                        MaxRefreshRate = (int)parameterList[serCount++].parse2IntVal();
                        break;
                    case A2LC_CalAccess: CalibAccess = parse2Enum<CALIBRATION_ACCESS>(parameterList[serCount++], parser); break;
                    case A2LC_SymbolLink:
                        SymbolLink = parameterList[serCount++];
                        SymbolOffset = (int)parameterList[serCount++].parse2IntVal();
                        break;
                    case A2LC_ModelLink: ModelLink = parameterList[serCount++]; break;
                    case A2LC_ADDRESS_TYPE: AddrType = parse2Enum<ADDR_TYPE>(parameterList[serCount++], parser); break;
                    case A2LC_DisplayId: mDisplayName = parameterList[serCount++]; break;
                }
            }
            return true;
        }

        /// <summary>
        /// Convert.ToInt32 throws OverflowException when Size is above int.MaxValue; for example, a
        /// Size of 0x100 gives 256.
        /// </summary>
        public override int getMemorySize()
            => Convert.ToInt32(Size);

        #endregion
    }
}
