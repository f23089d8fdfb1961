namespace bravelia.ASAP2
{
    /// <summary>
    /// Local Input variable description. An additional input variable without an address
    /// in the ECU address space.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin LOC_MEASUREMENT identifier_list
    /// /end LOC_MEASUREMENT
    /// </b></code>
    /// </summary>
    public sealed class A2LLOC_MEASUREMENT : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LLOC_MEASUREMENT(int startLine) : base(startLine)
        { }

        #endregion
    }
}
