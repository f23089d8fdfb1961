namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// Objects of type A2L-OBJECTS can be referenced in DEF_CHARACTERISTIC blocks which are referenced by FUNCTION objects.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin DEF_CHARACTERISTIC identifier_list ...
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LDEF_CHARACTERISTIC : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LDEF_CHARACTERISTIC(int startLine) : base(startLine)
        { }

        #endregion
    }
}
