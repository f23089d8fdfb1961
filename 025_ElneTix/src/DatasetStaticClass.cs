using System.Data;
using CalneZa;

namespace ElneTix
{
    public static class DatasetStaticClass
    {
        /// <summary>A DataTable column of the given database type code (CommonModuleAC.AggiungiCampo).</summary>
        public static DataColumn MacroAggiungiCampo(string name, int typeCode)
        {
            return CommonModuleAC.AggiungiCampo(name, typeCode);
        }
    }
}
