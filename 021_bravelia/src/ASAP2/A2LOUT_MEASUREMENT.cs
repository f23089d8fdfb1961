namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// OBSOLETE - Superseded in ASAP2 version 1.31 by MEASUREMENTs defined within FUNCTION. 
    /// Identification of the output MEASUREMENT for a function.<br></br>
    /// Identification of a list of output variables that result from a function when the 
    /// function is actually running. 
    /// These variables designate the outputs of a function. It is understood that variables 
    /// which are described as input in one function may be outputs   and vice versa. 
    /// Syntax:
    /// <code><b>
    /// /begin OUT_MEASUREMENT identifier_list
    /// /end OUT_MEASUREMENT
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LOUT_MEASUREMENT : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LOUT_MEASUREMENT(int startLine) : base(startLine)
        { }

        #endregion
    }
}
