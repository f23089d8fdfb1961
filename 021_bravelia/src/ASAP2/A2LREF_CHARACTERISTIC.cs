namespace bravelia.ASAP2
{
    /// <summary>
    /// <para>
    /// A list of references to characteristic names which have to be defined in the ASAP2 file as AXIS_PTS, 
    /// BLOB, CHARACTERISTIC and TYPEDEF_XXX  objects.<br></br>
    /// Syntax:
    /// <code><b>
    /// /begin REF_CHARACTERISTIC identifier_list
    /// /end REF_CHARACTERISTIC
    /// </b></code>
    /// </para>
    /// </summary>
    public sealed class A2LREF_CHARACTERISTIC : A2LREFERENCE
    {
        #region Constructors

        /// <summary>
        /// Create principal element from parser with startline info
        /// </summary>
        /// <param name="startLine">Line count at description start</param>
        internal A2LREF_CHARACTERISTIC(int startLine) : base(startLine)
        { }

        #endregion
    }
}
