using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// Functional element description.
    /// References to other functional descriptions and characteristics (REF_CHARACTERISTIC).
    /// Optionally hierarchies of functional descriptons.
    /// Typically one FUNCTION per C-Source file.
    /// Syntax:
    /// <code><b>
    /// /begin FUNCTION
    ///		name
    ///		long_identifier
    ///		def_characteristic
    ///		ref_characteristic
    ///		( function_version )
    /// /end FUNCTION
    /// </b></code>
    /// </para>
    /// <para><b>
    /// defCharacteristic   References all Axis/Function/Map/Curve... Characteristics defined within the function.<br></br>
    /// refCharacteristic   References all Function/Map/Curve... Characteristics referenced within the function.<br></br>
    /// subFunctions        List of sub-FUNCTIONs within this A2L-file.<br></br>
    /// </b></para>
    /// </summary>
    public sealed class A2LFUNCTION : A2LREFBASE
    {
		#region Fields

        string mVersion;

		#endregion

		#region Constructors

		/// <summary>
		/// Create principal element from parser with startline info
		/// </summary>
        /// <param name="startLine">Line count at description start</param>
		internal A2LFUNCTION(int startLine) : base(startLine)
        { }

		#endregion

		#region A2ML Attributes

		[Category("Data")]
		public string Version
		{
			get { return mVersion; }
			set { mVersion = value; }
		}

        [Category("Data")]
        [Description("The list of refenced nodes within the ASAP2 hierarchy.")]
        [XmlIgnore]
        public override List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                // The list is built once and then cached, so references added after the first read
                // are not picked up.
                if (mReferencedNodes == null)
                {
                    // The list returned by the base class is extended in place.
                    mReferencedNodes = base.ReferencedNodes;

                    List<A2LSUB_FUNCTION> subFunctions = getNodeList<A2LSUB_FUNCTION>(false);
                    for (int i = 0; i < subFunctions.Count; i++)
                    {
                        A2LSUB_FUNCTION subFunction = subFunctions[i];
                        foreach (A2LNAMEDNODE sf in subFunction.ReferencedNodes)
                        {
                            // Only nodes that carry a conversion reference are taken from
                            // sub-functions, and each one is added only once. The outer loop
                            // repeats the same inner pass once for every referenced node.
                            for (int j = 0; j < subFunction.ReferencedNodes.Count; j++)
                            {
                                if (subFunction.ReferencedNodes[j] is A2LCONVERSION_REF crt &&
                                    !mReferencedNodes.Contains(crt))
                                {
                                    mReferencedNodes.Add(crt);
                                }
                            }
                        }
                    }
                }
                return mReferencedNodes;
            }
        }

        #endregion

        #region Methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			// A FUNCTION has no base build call; the name and the long identifier come first, and
			// each is read here directly.
			int param = startIndex;
			Name = parameterList[param++];
			Description = parameterList[param++].unescapeStr();

			// read other optional fields
			while (param < parameterList.Count)
			{
				string attr = parameterList[param++];
				// Of the optional keywords, only FUNCTION_VERSION is read, and it takes one value.
				// Other keywords are passed over a single token at a time.
				switch (attr)
				{
                    case "FUNCTION_VERSION":
                        Version = parameterList[param++];
                        break;
				}
			}
			return true;
		}

		#endregion
	}
}
