/*
 * One row of column metadata. Every field is a public string, so CSVParamBase writes them as CSV
 * columns, and numeric or flag values such as VMSTypeNum, Count, Display and Origin are kept as
 * text. MakeDateColumnInfo fills ColName, ColFileName, VMSType, VMSTypeNum, Attr, Origin and
 * Display.
 */
namespace VMSToolLib.Param
{
    /// <summary>
    /// ColumnInfo
    /// カラム情報(ColumnInfo.csv の1行)
    /// </summary>
    public class ColumnInfo : CSVParamBase
    {
        public string ColName = "";
        public string ColFileName = "";
        public string VMSType = "";
        public string VMSTypeNum = "";
        public string VMSUtilType = "";
        /// <summary>
        /// MakeDateSubColInfo searches this for the precision letters y, M, d, H, m and s.
        /// </summary>
        public string VMSTypeAttr = "";
        public string VMSTypeFormat = "";
        public string SortType = "";
        public string Asc = "";
        public string Count = "";
        public string MaxValue = "";
        public string MinValue = "";
        public string SortPrefix = "";
        public string SortSuffix = "";
        public string Display = "";
        public string Origin = "";
        public string Attr = "";
        public string Choose = "";
        public string Gotten = "";
        public string UserSortEnable = "";
        public string SortName = "";
        public string UsedSort = "";
        public string UsedComplete = "";
        public string UsedXAxis = "";
        public string UsedCountX = "";
        public string Sumup1 = "";
        public string Sumup1Sort = "";
        public string SetupTime = "";
        public string SetupTo = "";
        public string Version = "";
        public string LastModifiedTime = "";
    }
}
