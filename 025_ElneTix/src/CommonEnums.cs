namespace ElneTix
{
    /// <summary>
    /// Enums shared by the loaders and the chart. SIDE is the log a series comes from (main or
    /// compare; the callers also call these left/right and file A/C) and the direction of an offset.
    /// </summary>
    public static class CommonEnums
    {
        public enum SIDE
        {
            MAIN = 0, Main = 0, FileA = 0, SIDE_A = 0, LEFT = 0, SX = 0,
            COMPARE = 1, FileC = 1, RIGHT = 1, Right = 1,
            Both = 2,
            NONE = 3,
            FRONT, BACK, TOP
        }

        public enum TIPO_CURVA
        {
            NONE, COPPIA, CARICO, AVANZAMENTO, AREA_MIN, AREA_MAX, MARK_POWER, MARK_AVANZAMENTO
        }

        public enum dataFileTypeEnum
        {
            none, EBL, ETL, CSV, MDF, TDMS, Stream, ebl = EBL, mf4 = MDF
        }
    }
}
