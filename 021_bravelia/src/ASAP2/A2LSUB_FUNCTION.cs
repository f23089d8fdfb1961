namespace bravelia.ASAP2
{
    /// <summary>
    /// References to sub-FUNCTIONs within this A2L-file.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin SUB_FUNCTION identifier_list
    /// /end SUB_FUNCTION
    /// </b></code>
    /// </summary>
    public sealed class A2LSUB_FUNCTION : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LSUB_FUNCTION(int startLine) : base(startLine)
        { }

        #endregion
    }
}
