using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// USER-RIGHTS. Describes the read/write permissions of groups.
    /// Access permission is not yet implemented in any of the existing ASAM-MCD 2MC systems and it is 
    /// also unclear if this information is really to be able to switch off access to details within the 
    /// ASAM-MCD 2MC system or just some comments on how external variables are accessed.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin USER_RIGHTS name { REF_GROUP }
    ///		( readOnly )
    /// /end USER_RIGHTS
    /// </b></code>
    /// </summary>
    public sealed class A2LUSER_RIGHTS : A2LNAMEDNODE
    {
		#region Fields

        bool mReadOnly;

		#endregion

		#region Constructors

		/// <summary>
		/// Create principal element from parser with startline info
		/// </summary>
        /// <param name="startLine">Line count at description start</param>
		internal A2LUSER_RIGHTS(int startLine) : base(startLine)
        { }

		#endregion

		#region A2ML Attributes

		[Category("Data")]
		public bool ReadOnly
		{
			get { return mReadOnly; }
			set { mReadOnly = value; }
		}

		#endregion

		#region Methods

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			// The name is the only fixed field here; the REF_GROUP list is not read by this build.
			int param = startIndex;
			Name = parameterList[param++];

			// read other optional fields
			while (param < parameterList.Count)
			{
				// READ_ONLY is a flag that takes no value. Every other token is ignored.
				string attr = parameterList[param++];
				switch (attr)
				{
                    case A2LC_ReadOnly:
                        ReadOnly = true;
                        break;
				}
			}
			return true;
		}

		#endregion
	}
}
