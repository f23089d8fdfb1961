namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// A list of references to measurement names which have to be defined in the ASAP2 file as MEASUREMENT objects.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin REF_MEASUREMENT identifier_list
    /// /end REF_MEASUREMENT
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LREF_MEASUREMENT : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LREF_MEASUREMENT(int startLine) : base(startLine)
        { }

        #endregion
    }
}
