namespace bravelia.ASAP2 {
    ///<summary>
    ///Return modified value
    ///</summary>
    public delegate double ModifyFunc(double originalValue, A2LRECORD_LAYOUT_REF layoutRef);

    ///<summary>
    ///Return value modified by <i>value</i>
    ///</summary>
    public delegate double ModifyFuncByValue(double originalValue, double value, bool treatValueAsPercent);
}
