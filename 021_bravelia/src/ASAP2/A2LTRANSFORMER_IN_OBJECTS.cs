/*
 * A reference node for transformer input objects that adds only a start-line constructor.
 */
namespace bravelia.ASAP2
{
    public sealed class A2LTRANSFORMER_IN_OBJECTS : A2LREFERENCE
    {
        internal A2LTRANSFORMER_IN_OBJECTS(int startLine)
          : base(startLine)
        {
        }
    }

}
