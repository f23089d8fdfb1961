/*
 * Represents a parsed frame node. parseInternal fills the name, description, scaling unit and
 * rate, plus the measurement names that follow a FRAME_MEASUREMENT tag. ReferencedNodes later
 * resolves those names against the parent project's measurement dictionary. Resolving them prunes
 * References as a side effect, so the stored name list shrinks to the names that exist in the
 * project.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing.Design;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;

namespace bravelia.ASAP2
{
	public sealed class A2LFRAME : A2LNAMEDNODE, IA2LDescription
	{
		internal A2LFRAME(int startLine) : base(startLine)
		{		
		}

		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor)), Category("Data")]
		[XmlAttribute]
		public string Description { get; set; }

		[XmlAttribute, Category("Data")]
		public int ScalingUnit { get; set; }

		[XmlAttribute, Category("Data")]
		public long Rate { get; set; }

		[Category("Data")]
		public List<string> References { get; set; }

		[Description("The list of refenced nodes within the ASAP2 hierarchy.")]
		[Category("Data"), XmlIgnore]
		public A2LNODE[] ReferencedNodes
		{
			get
			{
				if(References == null)
					return new A2LNODE[0];
				List<A2LNODE> measList = new List<A2LNODE>(References.Count);

				A2LPROJECT parentProject = getParent<A2LPROJECT>();
				// Walks backwards so RemoveAt does not shift entries that are still to be visited.
				// The returned array is therefore in reverse order of References: names [a, b]
				// give [b, a].
				for(int i=References.Count-1; i>=0; i--)
				{
					A2LMEASUREMENT meas;
					if(parentProject.MeasDict.TryGetValue(References[i], out meas))
						measList.Add(meas);
					else
						References.RemoveAt(i);
				}
				return measList.ToArray();
			}
		}

		#region ==================== INTERNALS ===========================

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int i = startIndex;
			Name = parameterList[i++];
			Description = parameterList[i++].unescapeStr();
			ScalingUnit = (int)(parameterList[i++]).parse2IntVal();
			Rate = (parameterList[i++]).parse2IntVal();
			while(i < parameterList.Count)
			{
				string tag = parameterList[i++];
				if(tag == "FRAME_MEASUREMENT")
				{
					References = new List<string>();
					for(int x=i; x<parameterList.Count; x++)
						References.Add(parameterList[i++]);
				}
			}
			return true;
		}

		#endregion ================== INTERNALS =========================

		public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
			=> getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
	}
}
