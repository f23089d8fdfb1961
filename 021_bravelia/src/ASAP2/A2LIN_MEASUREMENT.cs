namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// OBSOLETE - Superseded in ASAP2 version 1.31 by MEASUREMENTs defined within FUNCTION. 
    /// Identifications of the input MEASUREMENT for a function.<br></br>
    /// Identification of a list of input MEASUREMENTs which are needed for describing a function. 
    /// These variables designate the inputs of a function. 
    /// It is understood that variables which are described as inputs for one function may be 
    /// outputs for another and vice-versa. 
    /// Syntax:
    /// <code><b>
    /// /begin IN_MEASUREMENT identifier_list
    /// /end IN_MEASUREMENT
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LIN_MEASUREMENT : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LIN_MEASUREMENT(int startLine) : base(startLine)
        { }

        #endregion
    }
}
