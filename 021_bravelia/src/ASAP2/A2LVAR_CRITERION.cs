/*
 * Parses a variant criterion from its name, description, optional measurement and selection
 * characteristic names, and a list of criterion values. The referenced objects are resolved
 * lazily. Each Ref property looks its name up in the project dictionaries, found through
 * getParent, on first access. The resolved object is then cached until the matching name property
 * is set again.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LVAR_CRITERION : A2LNAMEDNODE, IA2LDescription
    {
        internal A2LVAR_CRITERION(int startLine) : base(startLine) { }

        //    <VAR_CRITERION: criterionName, longIdentifier, 
        //[VAR_MEASUREMENT: measurement]
        //[VAR_SELECTION_CHARACTERISTIC: characteristicName]
        //value1 [value2 ... valuen]>

        A2LMEASUREMENT m_refVarMeasurement;
        /// <summary>
        /// Cache for RefVarSelectionCharacteristic, filled from the project's CharDict and reset
        /// when VarSelectionCharacteristic is assigned.
        /// </summary>
        A2LRECORD_LAYOUT_REF m_refVarSelectionCharacteristic;

        string m_description;
        [Category("Data"), Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor)), XmlAttribute]
        public string Description
        {
            get { return this.m_description; }
            set { this.m_description = value; }
        }

        List<string> m_values;
        [Category("Data")]
        public List<string> CriterionValues
        {
            get { return m_values; }
            set { m_values = value; }
        }

        string m_varMeasurement;
        [Category("Data"), XmlAttribute]
        public string VarMeasurement
        {
            get { return this.m_varMeasurement; }
            // Clearing the cached reference forces the next RefVarMeasurement read to look up the
            // new name rather than return the old object.
            set { this.m_varMeasurement = value; m_refVarMeasurement = null; }
        }

        string m_varSelectionCharacteristic;
        [Category("Data"), XmlAttribute]
        public string VarSelectionCharacteristic
        {
            get { return this.m_varSelectionCharacteristic; }
            set { this.m_varSelectionCharacteristic = value; m_refVarSelectionCharacteristic = null; }
        }

        [Category("Data"),
        ReadOnly(true), XmlIgnore]
        public A2LMEASUREMENT RefVarMeasurement
        {
            // Resolution needs this node to sit under an A2LPROJECT. If the name is absent from
            // MeasDict, TryGetValue leaves the cache null, so the lookup is repeated on every
            // read.
            get
            {
                if (m_refVarMeasurement == null && !string.IsNullOrEmpty(m_varMeasurement))
                    this.getParent<A2LPROJECT>().MeasDict.TryGetValue(m_varMeasurement, out m_refVarMeasurement);
                return m_refVarMeasurement;
            }
        }

        [Category("Data"),
        ReadOnly(true), XmlIgnore]
        public A2LCHARACTERISTIC RefVarSelectionCharacteristic
        {
            // Same lazy lookup as RefVarMeasurement, but against CharDict. The cached value is
            // cast to A2LCHARACTERISTIC before it is returned.
            get
            {
                if (m_refVarSelectionCharacteristic == null && !string.IsNullOrEmpty(m_varSelectionCharacteristic))
                    this.getParent<A2LPROJECT>().CharDict.TryGetValue(m_varSelectionCharacteristic, out m_refVarSelectionCharacteristic);
                return (A2LCHARACTERISTIC)m_refVarSelectionCharacteristic;
            }
        }

        /// <summary>
        /// The first two tokens are always Name and the unescaped Description. After that, each
        /// keyword token takes the next token as its name and moves i past both. Any other token
        /// becomes a criterion value. The backing fields are written directly. For tokens crit,
        /// "desc", VAR_MEASUREMENT, m1, 0, 1 this gives a measurement named m1 and values 0 and 1.
        /// </summary>
        internal override bool parseInternal(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            this.Name = parameterList[i++];
            this.Description = parameterList[i++].unescapeStr();
            while (i < parameterList.Count)
            {
                switch (parameterList[i])
                {
                    case A2LC_VAR_MEASUREMENT:
                        this.m_varMeasurement = parameterList[++i];
                        i++;
                        break;
                    case A2LC_VAR_SELECTION_CHARACTERISTIC:
                        this.m_varSelectionCharacteristic = parameterList[++i];
                        i++;
                        break;
                    default:
                        if (this.CriterionValues == null)
                            this.CriterionValues = new List<string>();
                        this.CriterionValues.Add(parameterList[i++]);
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Passes this criterion's Description to the shared overload, which combines it with
        /// annotations up to maxLines.
        /// </summary>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines) =>
            getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
    }
}
