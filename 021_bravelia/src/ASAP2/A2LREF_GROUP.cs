namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// A list of references to group names which are defined in the ASAP2 file as GROUP objects.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin REF_GROUP identifier_list
    /// /end REF_GROUP
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LREF_GROUP : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LREF_GROUP(int startLine) : base(startLine)
        { }

        #endregion
    }
}
