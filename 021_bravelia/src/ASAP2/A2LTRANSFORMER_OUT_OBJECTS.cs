/*
 * A reference node for transformer output objects that adds only a start-line constructor.
 */
namespace bravelia.ASAP2
{
    public sealed class A2LTRANSFORMER_OUT_OBJECTS : A2LREFERENCE
    {
        internal A2LTRANSFORMER_OUT_OBJECTS(int startLine)
          : base(startLine)
        {
        }
    }

}
