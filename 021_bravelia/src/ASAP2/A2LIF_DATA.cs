/*
 * Parses an IF_DATA node and, when its first parameter names a protocol it knows, swaps itself in
 * the parent's child list for a more specific node. The first parameter picks the branch, the
 * second picks the node type for the CCP and KWP2000 branches, and that node's parseInternal reads
 * the parameters after it. If no branch succeeds, the raw content is kept through the base class
 * handling.
 */
namespace bravelia.ASAP2 {
 using System;
 using System.Collections.Generic;
 using System.Diagnostics.CodeAnalysis;
 using System.Text;
 using System.Xml.Serialization;
 using bravelia.ASAP2.CCP;
 using bravelia.ASAP2.KWP;
 public sealed class A2LIF_DATA : A2LUNSUPPORTEDNODE {
  #region Constructors (1) 
  internal A2LIF_DATA(int startLine)
   : base(startLine) {
  }
  #endregion Constructors
  #region Properties (1) 
  [XmlAttribute]
  public sealed override string Name {
   get { return base.Name; }
   set {
    // Setting the name also sets Content to the same string, so both always hold the same text.
    Content = base.Name = value;
   }
  }
  #endregion Properties
  #region Methods (1) 
  protected internal override void setContent(A2LParser parser,
       ref List<string> parameterList,
       int startIndex,
       StringBuilder content) {
   int count = startIndex;
   // At least three parameters must remain after startIndex: the interface type, a sub-type, and
   // at least one more. Shorter lists go straight to the base handling.
   if (parameterList.Count - count > 2) {
    string ifType = parameterList[count++];
    switch (ifType) {
     #region ASAP1B_CCP 
     case A2LC_ASAP1B_CCP:
      A2LCCP_NAMEDNODE ccpSC;
      A2LType ccpType;
      // The sub-type must parse as an A2LType, and only DP_BLOB, KP_BLOB and ADDRESS_MAPPING get a
      // specific node. Any other value leaves ccpSC null and ends in the base handling.
      if (Enum.TryParse<A2LType>(parameterList[count++], out ccpType))
      {
       switch (ccpType)
       {
        case A2LType.DP_BLOB:
         ccpSC = new A2LCCP_DP_BLOB(Parent, StartLine, EndLine, ccpType);
         break;
        case A2LType.KP_BLOB:
         ccpSC = new A2LCCP_KP_BLOB(Parent, StartLine, EndLine, ccpType);
         break;
        case A2LType.ADDRESS_MAPPING:
         ccpSC = new A2LCCP_ADDRESS_MAPPING(Parent, StartLine, EndLine, ccpType);
         break;
        default:
         ccpSC = null;
         break;
       }
       // parseInternal starts at the index just past the sub-type. Only when it returns true does
       // the new node replace this one, and the early return skips base.setContent.
       if (ccpSC != null && ccpSC.parseInternal(parser, ref parameterList, count))
       {
        Parent.Childs.Remove(this);
        Parent.Childs.Add(ccpSC);
        return;
       }
      }
      break;
     #endregion
     
     #region ASAP1B_KWP2000 
     case A2LC_ASAP1B_KWP2000:
      A2LKWP_NAMEDNODE kwpSC;
      A2LType kwpType;
      if (Enum.TryParse<A2LType>(parameterList[count++], out kwpType))
      {
       switch (kwpType)
       {
        case A2LType.DP_BLOB:
         kwpSC = new A2LKWP_DP_BLOB(Parent, StartLine, EndLine, kwpType);
         break;
        case A2LType.KP_BLOB:
         kwpSC = new A2LKWP_KP_BLOB(Parent, StartLine, EndLine, kwpType);
         break;
        case A2LType.ADDRESS_MAPPING:
         kwpSC = new A2LKWP_ADDRESS_MAPPING(Parent, StartLine, EndLine, kwpType);
         break;
        default:
         kwpSC = null;
         break;
       }
       if (kwpSC != null && kwpSC.parseInternal(parser, ref parameterList, count))
       {
        Parent.Childs.Remove(this);
        Parent.Childs.Add(kwpSC);
        return;
       }
      }
      break;
     #endregion

     #region CANAPE_EXT 
     case A2LC_CANAPE_EXT:
      // Here count points at the parameter right after the interface type, since no sub-type is
      // consumed. parseInternal's return value is ignored, so only an exception keeps this node
      // generic, and the empty catch sends it on to the base handling.
      try {
       A2LCANAPE_EXT ce = new A2LCANAPE_EXT(Parent, StartLine, EndLine);
       ce.parseInternal(parser, ref parameterList, count);
       Parent.Childs.Remove(this);
       Parent.Childs.Add(ce);
       return;
      } catch {
      }
      break;
     #endregion
    }
   }
   base.setContent(parser, ref parameterList, startIndex, content);
  }
  #endregion Methods
 }
}
