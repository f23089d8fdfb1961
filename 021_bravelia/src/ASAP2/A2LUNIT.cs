/*
 * Holds one UNIT entry: name, description, display text, unit type, and an optional reference
 * unit, conversion pair and SI exponents. parseInternal reads the first four tokens by position,
 * then scans keyword tokens for the optional parts.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
	public sealed class A2LUNIT : A2LNAMEDNODE, IA2LDescription
	{
		internal A2LUNIT(int startLine) : base(startLine)
		{ }

		[XmlAttribute]
		[Category("Data")]
		[Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(UITypeEditor))]
		public string Description { get; set; } // String

		[XmlAttribute]
		[Category("Data")]
		public string Display { get; set; } // String

		[XmlAttribute]
		[Category("Data")]
		public UNIT_TYPE UnitType { get; set; }

		[TypeConverter(typeof(TCUnitRef))]
		[Category("Data")]
		[XmlAttribute]
		public string RefUnit { get; set; }

		[Category("Data")]
		public double[] UnitConversion { get; set; }

		[Category("Data")]
		public int[] SIExponents { get; set; }

		internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			var e = startIndex;
			Name = parameterList[e++];
			Description = parameterList[e++].unescapeStr();
			Display = parameterList[e++];
			UnitType = parse2Enum<UNIT_TYPE>(parameterList[e++], parser);

			// Each keyword consumes itself plus a fixed number of arguments; an unrecognized token
			// consumes only itself.
			while (e < parameterList.Count)
			{
				switch (parameterList[e++])
				{
					case A2LC_RefUnit:
						RefUnit = parameterList[e++];
						break;
					case A2LC_UnitConv:
						// Always two values, stored in token order.
						UnitConversion = new double[] { parameterList[e++].parse2DoubleVal(), parameterList[e++].parse2DoubleVal() };
						break;
					case A2LC_SIExponents:
						// Always seven integers, stored in token order.
						SIExponents = new int[] { (int)parameterList[e++].parse2IntVal(), (int)parameterList[e++].parse2IntVal(),
							(int)parameterList[e++].parse2IntVal(), (int)parameterList[e++].parse2IntVal(), (int)parameterList[e++].parse2IntVal(),
							(int)parameterList[e++].parse2IntVal(), (int)parameterList[e++].parse2IntVal() };
						break;
					default:
						break;
				}
			}
			// Returns true whenever parsing finishes; a missing token makes the list indexer throw
			// instead.
			return true;
		}

        /// <summary>
        /// Passes this unit's Description to the inherited overload.
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
            => getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
    }
}
