using System.Collections.Generic;
using System.ComponentModel;

namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// The Dependent-Characteristic Parameter Type defines the block of a dependent characteristic. 
    /// A dependent characteristic is based on a formula to compute the value of that characteristic 
    /// with the formula references and variables. 
    /// It is not allowed to use this type with the VAR_CHARACTERISTIC group ... /end VAR_CHARACTERISTIC.
    /// </para>
    /// <para>
    /// Syntax:
    /// <code><b>
    /// /begin DEPENDENT_CHARACTERISTIC formula identifier_nameList
    /// /end DEPENDENT_CHARACTERISTIC
    /// </b></code>
    /// </para>
    /// </summary>
    public class A2LDEPENDENT_CHARACTERISTIC : A2LREFERENCE
    {
        #region Fields

        string mFormula;

        #endregion

        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LDEPENDENT_CHARACTERISTIC(int startLine) : base(startLine)
        { }

        #endregion

        #region A2ML Attributes

        [Category("Data")]
        public string Formula
        {
            get { return mFormula; }
            set { mFormula = value; }
        }

        #endregion

        #region Methods

        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int param = startIndex;

            // The first parameter is always taken as the formula, and every remaining token
            // becomes a reference name, so the references are never read as keywords.
            Formula = parameterList[param++];
            // Each build replaces the reference list rather than adding to it, and when no tokens
            // follow the formula the list is empty.
            References = new List<string>();

            while (param < parameterList.Count)
                References.Add(parameterList[param++]);
            
            return true;
        }

        #endregion
    }
}
