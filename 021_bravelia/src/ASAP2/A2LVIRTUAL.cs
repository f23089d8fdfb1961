namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// Defines the mathematical function and input measurements 
    /// (both defined or virtual) used to compute the value of a virtual measurement.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin VIRTUAL identifier_list
    /// /end VIRTUAL
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LVIRTUAL : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LVIRTUAL(int startLine) : base(startLine)
        { }

        #endregion
    }
}
