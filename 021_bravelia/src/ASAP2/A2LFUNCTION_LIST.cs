namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// A list of references to function names which have to be defined as
    /// FUNCTION objects in the ASAP2 file.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin FUNCTION_LIST identifier_list
    /// /end FUNCTION_LIST
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LFUNCTION_LIST : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LFUNCTION_LIST(int startLine) : base(startLine)
        { }

        #endregion
    }
}
