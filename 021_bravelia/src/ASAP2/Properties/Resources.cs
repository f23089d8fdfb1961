using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;

namespace bravelia.ASAP2.Properties
{
    [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), DebuggerNonUserCode]
    public class Resources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public static ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(Resources.resourceMan, null))
                {
                    Resources.resourceMan = new ResourceManager("bravelia.ASAP2.Properties.Resources", typeof(Resources).Assembly);
                }
                return Resources.resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public static CultureInfo Culture
        {
            get
            {
                return Resources.resourceCulture;
            }
            set
            {
                Resources.resourceCulture = value;
            }
        }

        public static string strAnnotationLabel
        {
            get
            {
                return Resources.ResourceManager.GetString("strAnnotationLabel", Resources.resourceCulture);
            }
        }

        public static string strAnnotationText
        {
            get
            {
                return Resources.ResourceManager.GetString("strAnnotationText", Resources.resourceCulture);
            }
        }

        public static string strASAPInclude
        {
            get
            {
                return Resources.ResourceManager.GetString("strASAPInclude", Resources.resourceCulture);
            }
        }

        public static string strBinEPKNotFound
        {
            get
            {
                return Resources.ResourceManager.GetString("strBinEPKNotFound", Resources.resourceCulture);
            }
        }

        public static string strBinExtWildcard
        {
            get
            {
                return Resources.ResourceManager.GetString("strBinExtWildcard", Resources.resourceCulture);
            }
        }

        public static string strBinMissingDatasegment
        {
            get
            {
                return Resources.ResourceManager.GetString("strBinMissingDatasegment", Resources.resourceCulture);
            }
        }

        public static string strBinMissingEPK
        {
            get
            {
                return Resources.ResourceManager.GetString("strBinMissingEPK", Resources.resourceCulture);
            }
        }

        public static string strCalExportFileFilter
        {
            get
            {
                return Resources.ResourceManager.GetString("strCalExportFileFilter", Resources.resourceCulture);
            }
        }

        public static string strCalImportFileFilter
        {
            get
            {
                return Resources.ResourceManager.GetString("strCalImportFileFilter", Resources.resourceCulture);
            }
        }

        public static string strCommentNotBalanced
        {
            get
            {
                return Resources.ResourceManager.GetString("strCommentNotBalanced", Resources.resourceCulture);
            }
        }

        public static string strCompuMethodError
        {
            get
            {
                return Resources.ResourceManager.GetString("strCompuMethodError", Resources.resourceCulture);
            }
        }

        public static string strConstantsAssemblyEntry
        {
            get
            {
                return Resources.ResourceManager.GetString("strConstantsAssemblyEntry", Resources.resourceCulture);
            }
        }

        public static string strConstantsAssemblyHeader
        {
            get
            {
                return Resources.ResourceManager.GetString("strConstantsAssemblyHeader", Resources.resourceCulture);
            }
        }

        public static string strConstNameIsReserved
        {
            get
            {
                return Resources.ResourceManager.GetString("strConstNameIsReserved", Resources.resourceCulture);
            }
        }

        public static string strCreateUnsupportedNode
        {
            get
            {
                return Resources.ResourceManager.GetString("strCreateUnsupportedNode", Resources.resourceCulture);
            }
        }

        public static string strDataFileChecksumFailure
        {
            get
            {
                return Resources.ResourceManager.GetString("strDataFileChecksumFailure", Resources.resourceCulture);
            }
        }

        public static string strDataFileFilter
        {
            get
            {
                return Resources.ResourceManager.GetString("strDataFileFilter", Resources.resourceCulture);
            }
        }

        public static string strDataFileWildCards
        {
            get
            {
                return Resources.ResourceManager.GetString("strDataFileWildCards", Resources.resourceCulture);
            }
        }

        public static string strDBC_BABORegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BABORegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BABURegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BABURegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BADEFDEFRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BADEFDEFRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BADEFEnumRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BADEFEnumRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BADEFMinMaxRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BADEFMinMaxRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BADEFRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BADEFRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BAEVRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BAEVRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BARegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BARegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BASGRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BASGRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_BOFmt
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BOFmt", Resources.resourceCulture);
            }
        }

        public static string strDBC_BORegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_BORegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_CMBORegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_CMBORegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_CMBURegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_CMBURegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_CMEVRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_CMEVRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_CMRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_CMRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_CMSGRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_CMSGRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_EVRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_EVRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_NameAlreadyUsed
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_NameAlreadyUsed", Resources.resourceCulture);
            }
        }

        public static string strDBC_SGFmt
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_SGFmt", Resources.resourceCulture);
            }
        }

        public static string strDBC_SGRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_SGRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_SigGroupRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_SigGroupRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_SIGVALTYPERegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_SIGVALTYPERegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_VALRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_VALRegex", Resources.resourceCulture);
            }
        }

        public static string strDBC_ValTableRegex
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBC_ValTableRegex", Resources.resourceCulture);
            }
        }

        public static string strDBCInvalidDLCMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strDBCInvalidDLCMsg", Resources.resourceCulture);
            }
        }

        public static string strDbcNs
        {
            get
            {
                return Resources.ResourceManager.GetString("strDbcNs", Resources.resourceCulture);
            }
        }

        public static string strDCMAscii
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMAscii", Resources.resourceCulture);
            }
        }

        public static string strDCMAxisPts
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMAxisPts", Resources.resourceCulture);
            }
        }

        public static string strDCMCreatedAt
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMCreatedAt", Resources.resourceCulture);
            }
        }

        public static string strDCMCreatedBy
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMCreatedBy", Resources.resourceCulture);
            }
        }

        public static string strDCMCurve
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMCurve", Resources.resourceCulture);
            }
        }

        public static string strDCMDefFunction
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMDefFunction", Resources.resourceCulture);
            }
        }

        public static string strDCMDualEnd
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMDualEnd", Resources.resourceCulture);
            }
        }

        public static string strDCMEncoding
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMEncoding", Resources.resourceCulture);
            }
        }

        public static string strDCMFestwert
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMFestwert", Resources.resourceCulture);
            }
        }

        public static string strDCMFormat
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMFormat", Resources.resourceCulture);
            }
        }

        public static string strDCMFunction
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMFunction", Resources.resourceCulture);
            }
        }

        public static string strDCMFunctions
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMFunctions", Resources.resourceCulture);
            }
        }

        public static string strDCMGroupCurve
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMGroupCurve", Resources.resourceCulture);
            }
        }

        public static string strDCMGroupMap
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMGroupMap", Resources.resourceCulture);
            }
        }

        public static string strDCMLangName
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMLangName", Resources.resourceCulture);
            }
        }

        public static string strDCMMap
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMMap", Resources.resourceCulture);
            }
        }

        public static string strDCMSingleEnd
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMSingleEnd", Resources.resourceCulture);
            }
        }

        public static string strDCMText
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMText", Resources.resourceCulture);
            }
        }

        public static string strDCMUnitW
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMUnitW", Resources.resourceCulture);
            }
        }

        public static string strDCMUnitX
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMUnitX", Resources.resourceCulture);
            }
        }

        public static string strDCMUnitY
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMUnitY", Resources.resourceCulture);
            }
        }

        public static string strDCMValBlk
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMValBlk", Resources.resourceCulture);
            }
        }

        public static string strDCMValue
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMValue", Resources.resourceCulture);
            }
        }

        public static string strDCMVersion
        {
            get
            {
                return Resources.ResourceManager.GetString("strDCMVersion", Resources.resourceCulture);
            }
        }

        public static string strDefaultInstanceCreated
        {
            get
            {
                return Resources.ResourceManager.GetString("strDefaultInstanceCreated", Resources.resourceCulture);
            }
        }

        public static string strEmptySystemConstant
        {
            get
            {
                return Resources.ResourceManager.GetString("strEmptySystemConstant", Resources.resourceCulture);
            }
        }

        public static string strFailedBracketsCount
        {
            get
            {
                return Resources.ResourceManager.GetString("strFailedBracketsCount", Resources.resourceCulture);
            }
        }

        public static string strFailedSCBracketsCount
        {
            get
            {
                return Resources.ResourceManager.GetString("strFailedSCBracketsCount", Resources.resourceCulture);
            }
        }

        public static string strFailedToCompile
        {
            get
            {
                return Resources.ResourceManager.GetString("strFailedToCompile", Resources.resourceCulture);
            }
        }

        public static string strFormulaAssemblyHeader
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaAssemblyHeader", Resources.resourceCulture);
            }
        }

        public static string strFormulaClass
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaClass", Resources.resourceCulture);
            }
        }

        public static string strFormulaCompError
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaCompError", Resources.resourceCulture);
            }
        }

        public static string strFormulaCompileMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaCompileMsg", Resources.resourceCulture);
            }
        }

        public static string strFormulaConstRef
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaConstRef", Resources.resourceCulture);
            }
        }

        public static string strFormulaFunction
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaFunction", Resources.resourceCulture);
            }
        }

        public static string strFormulaFunctionParm
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaFunctionParm", Resources.resourceCulture);
            }
        }

        public static string strFormulaName
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaName", Resources.resourceCulture);
            }
        }

        public static string strFormulaNS
        {
            get
            {
                return Resources.ResourceManager.GetString("strFormulaNS", Resources.resourceCulture);
            }
        }

        public static string strFunBracketCountNotMatch
        {
            get
            {
                return Resources.ResourceManager.GetString("strFunBracketCountNotMatch", Resources.resourceCulture);
            }
        }

        public static string strFunEmpty
        {
            get
            {
                return Resources.ResourceManager.GetString("strFunEmpty", Resources.resourceCulture);
            }
        }

        public static string strHexExt
        {
            get
            {
                return Resources.ResourceManager.GetString("strHexExt", Resources.resourceCulture);
            }
        }

        public static string strIdentIsReserved
        {
            get
            {
                return Resources.ResourceManager.GetString("strIdentIsReserved", Resources.resourceCulture);
            }
        }

        public static string strInvalidEnum
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidEnum", Resources.resourceCulture);
            }
        }

        public static string strInvalidFormatStr
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidFormatStr", Resources.resourceCulture);
            }
        }

        public static string strInvalidIdentifier
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidIdentifier", Resources.resourceCulture);
            }
        }

        public static string strInvalidLayoutPos
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidLayoutPos", Resources.resourceCulture);
            }
        }

        public static string strInvalidPrjMissingModule
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidPrjMissingModule", Resources.resourceCulture);
            }
        }

        public static string strInvalidValueFormat
        {
            get
            {
                return Resources.ResourceManager.GetString("strInvalidValueFormat", Resources.resourceCulture);
            }
        }

        public static string strLengthNotValid
        {
            get
            {
                return Resources.ResourceManager.GetString("strLengthNotValid", Resources.resourceCulture);
            }
        }

        public static string strLowerLimitViolation
        {
            get
            {
                return Resources.ResourceManager.GetString("strLowerLimitViolation", Resources.resourceCulture);
            }
        }

        public static string strMatlabCreatedAt
        {
            get
            {
                return Resources.ResourceManager.GetString("strMatlabCreatedAt", Resources.resourceCulture);
            }
        }

        public static string strMatlabCreatedBy
        {
            get
            {
                return Resources.ResourceManager.GetString("strMatlabCreatedBy", Resources.resourceCulture);
            }
        }

        public static string strMDFCompressFails
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFCompressFails", Resources.resourceCulture);
            }
        }

        public static string strMDFComputationMismatch
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFComputationMismatch", Resources.resourceCulture);
            }
        }

        public static string strMDFHandleNotAllocated
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFHandleNotAllocated", Resources.resourceCulture);
            }
        }

        public static string strMDFHandleRunning
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFHandleRunning", Resources.resourceCulture);
            }
        }

        public static string strMDFInvalidTSDesc
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFInvalidTSDesc", Resources.resourceCulture);
            }
        }

        public static string strMDFOpenedMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFOpenedMsg", Resources.resourceCulture);
            }
        }

        public static string strMDFOpenMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFOpenMsg", Resources.resourceCulture);
            }
        }

        public static string strMDFRecordSizeExeeded
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFRecordSizeExeeded", Resources.resourceCulture);
            }
        }

        public static string strMDFRefTime
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFRefTime", Resources.resourceCulture);
            }
        }

        public static string strMDFResortMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strMDFResortMsg", Resources.resourceCulture);
            }
        }

        public static string strMemorySegmentCount
        {
            get
            {
                return Resources.ResourceManager.GetString("strMemorySegmentCount", Resources.resourceCulture);
            }
        }

        public static string strMemorySegmentDesc
        {
            get
            {
                return Resources.ResourceManager.GetString("strMemorySegmentDesc", Resources.resourceCulture);
            }
        }

        public static string strMissingAxisCompuMethod
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingAxisCompuMethod", Resources.resourceCulture);
            }
        }

        public static string strMissingAxisDesc
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingAxisDesc", Resources.resourceCulture);
            }
        }

        public static string strMissingAxisLayout
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingAxisLayout", Resources.resourceCulture);
            }
        }

        public static string strMissingAxisPtsRef
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingAxisPtsRef", Resources.resourceCulture);
            }
        }

        public static string strMissingCmdRspID
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCmdRspID", Resources.resourceCulture);
            }
        }

        public static string strMissingCompuMethod
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCompuMethod", Resources.resourceCulture);
            }
        }

        public static string strMissingCountElements
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCountElements", Resources.resourceCulture);
            }
        }

        public static string strMissingCriterion
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCriterion", Resources.resourceCulture);
            }
        }

        public static string strMissingCriterionValue
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCriterionValue", Resources.resourceCulture);
            }
        }

        public static string strMissingCurveAxisRef
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingCurveAxisRef", Resources.resourceCulture);
            }
        }

        public static string strMissingFncValuesInRecordLayout
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingFncValuesInRecordLayout", Resources.resourceCulture);
            }
        }

        public static string strMissingFormula
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingFormula", Resources.resourceCulture);
            }
        }

        public static string strMissingInputQuantity
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingInputQuantity", Resources.resourceCulture);
            }
        }

        public static string strMissingRecordLayout
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingRecordLayout", Resources.resourceCulture);
            }
        }

        public static string strMissingTabConversion
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingTabConversion", Resources.resourceCulture);
            }
        }

        public static string strMissingTypedef
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingTypedef", Resources.resourceCulture);
            }
        }

        public static string strMissingVarCharacteristic
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingVarCharacteristic", Resources.resourceCulture);
            }
        }

        public static string strMissingVarMeasurement
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingVarMeasurement", Resources.resourceCulture);
            }
        }

        public static string strMissingVarSelectionCharacteristic
        {
            get
            {
                return Resources.ResourceManager.GetString("strMissingVarSelectionCharacteristic", Resources.resourceCulture);
            }
        }

        public static string strModCommonCreated
        {
            get
            {
                return Resources.ResourceManager.GetString("strModCommonCreated", Resources.resourceCulture);
            }
        }

        public static string strNestedCommentNotAllowed
        {
            get
            {
                return Resources.ResourceManager.GetString("strNestedCommentNotAllowed", Resources.resourceCulture);
            }
        }

        public static string strNodeCompletedMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strNodeCompletedMsg", Resources.resourceCulture);
            }
        }

        public static string strNodeNameNotConform
        {
            get
            {
                return Resources.ResourceManager.GetString("strNodeNameNotConform", Resources.resourceCulture);
            }
        }

        public static string strNodeNotBalanced
        {
            get
            {
                return Resources.ResourceManager.GetString("strNodeNotBalanced", Resources.resourceCulture);
            }
        }

        public static string strNonCyclic
        {
            get
            {
                return Resources.ResourceManager.GetString("strNonCyclic", Resources.resourceCulture);
            }
        }

        public static string strNotAnA2LFile
        {
            get
            {
                return Resources.ResourceManager.GetString("strNotAnA2LFile", Resources.resourceCulture);
            }
        }

        public static string strNotSupported
        {
            get
            {
                return Resources.ResourceManager.GetString("strNotSupported", Resources.resourceCulture);
            }
        }

        public static string strNullArgumentErr
        {
            get
            {
                return Resources.ResourceManager.GetString("strNullArgumentErr", Resources.resourceCulture);
            }
        }

        public static string strNumberValuePairsInvalid
        {
            get
            {
                return Resources.ResourceManager.GetString("strNumberValuePairsInvalid", Resources.resourceCulture);
            }
        }

        public static string strODXDiagServicesHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXDiagServicesHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXDocRevHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXDocRevHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXDTCHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXDTCHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXFailedReference
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXFailedReference", Resources.resourceCulture);
            }
        }

        public static string strODXHtml
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXHtml", Resources.resourceCulture);
            }
        }

        public static string strODXInitEndMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXInitEndMsg", Resources.resourceCulture);
            }
        }

        public static string strODXInitStartMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXInitStartMsg", Resources.resourceCulture);
            }
        }

        public static string strODXModHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXModHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXProtocolsHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXProtocolsHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXRelDocHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXRelDocHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strODXTeamMemberHtmlTbl
        {
            get
            {
                return Resources.ResourceManager.GetString("strODXTeamMemberHtmlTbl", Resources.resourceCulture);
            }
        }

        public static string strOptimizeRemoveUnref
        {
            get
            {
                return Resources.ResourceManager.GetString("strOptimizeRemoveUnref", Resources.resourceCulture);
            }
        }

        public static string strOptimizeReplaced
        {
            get
            {
                return Resources.ResourceManager.GetString("strOptimizeReplaced", Resources.resourceCulture);
            }
        }

        public static string strParsingCompleted
        {
            get
            {
                return Resources.ResourceManager.GetString("strParsingCompleted", Resources.resourceCulture);
            }
        }

        public static string strPrjMissingModPar
        {
            get
            {
                return Resources.ResourceManager.GetString("strPrjMissingModPar", Resources.resourceCulture);
            }
        }

        public static string strQuotesUnbalanced
        {
            get
            {
                return Resources.ResourceManager.GetString("strQuotesUnbalanced", Resources.resourceCulture);
            }
        }

        public static string strRefAlreadyExisting
        {
            get
            {
                return Resources.ResourceManager.GetString("strRefAlreadyExisting", Resources.resourceCulture);
            }
        }

        public static string strRefChars
        {
            get
            {
                return Resources.ResourceManager.GetString("strRefChars", Resources.resourceCulture);
            }
        }

        public static string strRefFailedToIncludedMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strRefFailedToIncludedMsg", Resources.resourceCulture);
            }
        }

        public static string strRefIncludedFileMsg
        {
            get
            {
                return Resources.ResourceManager.GetString("strRefIncludedFileMsg", Resources.resourceCulture);
            }
        }

        public static string strs19Ext
        {
            get
            {
                return Resources.ResourceManager.GetString("strs19Ext", Resources.resourceCulture);
            }
        }

        public static string strStartCheckingLinks
        {
            get
            {
                return Resources.ResourceManager.GetString("strStartCheckingLinks", Resources.resourceCulture);
            }
        }

        public static string strUndefinedFormula
        {
            get
            {
                return Resources.ResourceManager.GetString("strUndefinedFormula", Resources.resourceCulture);
            }
        }

        public static string strUpperLimitViolation
        {
            get
            {
                return Resources.ResourceManager.GetString("strUpperLimitViolation", Resources.resourceCulture);
            }
        }

        public static string strValueFormatError
        {
            get
            {
                return Resources.ResourceManager.GetString("strValueFormatError", Resources.resourceCulture);
            }
        }

        public static string strValueOverflowError
        {
            get
            {
                return Resources.ResourceManager.GetString("strValueOverflowError", Resources.resourceCulture);
            }
        }

        public static string strValueUnkownError
        {
            get
            {
                return Resources.ResourceManager.GetString("strValueUnkownError", Resources.resourceCulture);
            }
        }

        public static string strVarMeasurementSelection
        {
            get
            {
                return Resources.ResourceManager.GetString("strVarMeasurementSelection", Resources.resourceCulture);
            }
        }

        public static string strVerbAlreadyExisting
        {
            get
            {
                return Resources.ResourceManager.GetString("strVerbAlreadyExisting", Resources.resourceCulture);
            }
        }

        public static string strWriterFailed
        {
            get
            {
                return Resources.ResourceManager.GetString("strWriterFailed", Resources.resourceCulture);
            }
        }

        public static string strWriterHeader
        {
            get
            {
                return Resources.ResourceManager.GetString("strWriterHeader", Resources.resourceCulture);
            }
        }

        public static string strWriterSuccessful
        {
            get
            {
                return Resources.ResourceManager.GetString("strWriterSuccessful", Resources.resourceCulture);
            }
        }

        public static string strWriterXMLFailed
        {
            get
            {
                return Resources.ResourceManager.GetString("strWriterXMLFailed", Resources.resourceCulture);
            }
        }

        public static string strWrongExtCANIdDef
        {
            get
            {
                return Resources.ResourceManager.GetString("strWrongExtCANIdDef", Resources.resourceCulture);
            }
        }

        internal Resources()
        {
        }
    }
}
