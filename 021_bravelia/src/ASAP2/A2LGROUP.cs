using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// Describes a group (of objects or other groups).
    /// Contains a list of referenced subgroups and functions (REF_GROUP).
    /// Syntax:
    /// <code><b>
    /// /begin GROUP name long_identifier
    ///		{ root }
    ///		//--- Function & Characteristic References ----
    ///		( ref_characteristic )
    ///		( sub_group )
    /// /end GROUP
    /// </b></code>
    /// </para>
    /// <para><b>
    /// refCharacteristic   References all (A2L)FUNCTION objects, and characteristics of type 
    ///						VALUE, (VAL_BLK), CURVE, MAP, CUBOID, CUBE_4 and CUBE_5 belonging to the group.<br></br>
    /// subGroups           References the (A2L)GROUP objects it contains.<br></br>
    /// root                Indicates that the group serves as top-level entry for parsing the (A2L)FUNCTION objects it refers to.<br></br>
    /// </b></para>
    /// </summary>
    public sealed class A2LGROUP : A2LREFBASE
    {
		#region Fields

        bool mRoot;

		#endregion

		#region Constructors

		/// <summary>
		/// Create principal element from parser with startline info
		/// </summary>
        /// <param name="startLine">Line count at description start</param>
		internal A2LGROUP(int startLine) : base(startLine)
        { }

		#endregion

		#region A2ML Attributes

		[Category("Data")]
        [ReadOnly(true)]
		public bool Root
		{
			get { return mRoot; }
			set { mRoot = value; }
		}

        [Category("Data")]
        [Description("The list of refenced nodes within the ASAP2 hierarchy.")]
        [XmlIgnore]
        public override List<A2LNAMEDNODE> ReferencedNodes
        {
            get
            {
                // The list is cached after the first read. Nested subgroups are flattened through
                // their own cached ReferencedNodes.
                if (mReferencedNodes == null)
                {
                    mReferencedNodes = base.ReferencedNodes;

                    List<A2LSUB_GROUP> subGroups = getNodeList<A2LSUB_GROUP>(false);
                    for (int i = 0; i < subGroups.Count; i++)
                    {
                        // Each node listed in a SUB_GROUP is cast to A2LGROUP, and unlike the
                        // function case the nodes are appended without any duplicate check.
                        foreach (A2LGROUP subGroup in subGroups[i].ReferencedNodes)
                            mReferencedNodes.AddRange(subGroup.ReferencedNodes);
                    }
                }
                return mReferencedNodes;
            }
        }

        #endregion

        #region Methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int param = startIndex;
			Name = parameterList[param++];
			Description = parameterList[param++].unescapeStr();

			// read other optional fields
			while (param < parameterList.Count)
			{
				string attr = parameterList[param++];
				switch (attr)
				{
                    // ROOT is a flag that takes no value, so param is not advanced again.
                    case "ROOT":
                        Root = true;
                        break;
				}
			}
			return true;
		}

		#endregion
	}
}
