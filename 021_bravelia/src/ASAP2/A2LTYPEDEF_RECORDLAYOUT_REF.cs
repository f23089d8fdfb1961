/*
 * Abstract base that adds a record layout name, a maximum difference, extended limits and a step
 * size to conversion-referencing type definitions. The axis and characteristic definitions fill
 * these fields while parsing.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public abstract class A2LTYPEDEF_RECORDLAYOUT_REF : A2LTYPEDEF_CONVERSION_REF
    {
        #region fields

        string mRecordLayout;
        double mMaxDiff;
        double mMinLowerEx;
        double mMaxUpperEx;
        /// <summary>
        /// StepSize stays NaN unless a step-size keyword is parsed; test it with double.IsNaN,
        /// because NaN never equals itself.
        /// </summary>
        double mStepSize = double.NaN;

        #endregion

        #region construc./destr.

        protected A2LTYPEDEF_RECORDLAYOUT_REF(int startLine) : base(startLine) 
        {
        }

        #endregion

        #region properties

        [XmlAttribute, Category("Data")]
        public string RecordLayout { get => mRecordLayout; set => mRecordLayout = value; }

        [XmlAttribute, Category("Data")]
        public double MaxDiff { get => mMaxDiff; set => mMaxDiff = value; }

        [XmlAttribute, Category("Data.Limit")]
        public double LowerLimitEx { get => mMinLowerEx; set=> mMinLowerEx = value; }

        [XmlAttribute, Category("Data.Limit")]
        public double UpperLimitEx { get => mMaxUpperEx; set => mMaxUpperEx = value; }

        [XmlAttribute, Category("Data")]
        public double StepSize { get => mStepSize; set => mStepSize = value; }

        #endregion
    }
}
