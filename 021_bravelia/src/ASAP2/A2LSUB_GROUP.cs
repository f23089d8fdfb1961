namespace bravelia.ASAP2
{
    /// <summary>
    /// References to subgroups within this A2L-file.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin SUB_GROUP identifier_list
    /// /end SUB_GROUP
    /// </b></code>
    /// </summary>
    public sealed class A2LSUB_GROUP : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LSUB_GROUP(int startLine) : base(startLine)
        { }

        #endregion
    }
}
