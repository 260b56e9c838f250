/*
 * Display row for the column list. All fields are public strings, so CSVParamBase writes Output
 * through Source as CSV columns, and CSVParamFunc can key merges on any of them, such as ColName.
 */
namespace VMSToolLib.Param
{
    /// <summary>
    /// OutColumnInfo
    /// カラム一覧の表示行(alli.csv / allg.csv、N.txt)
    /// </summary>
    public class OutColumnInfo : CSVParamBase
    {
        public string Output = "";
        public string ColName = "";
        public string ColType = "";
        public string Sort = "";
        public string MakeOption = "";
        public string MakeOptionList = "";
        public string AddData = "";
        public string AddDataList = "";
        public string Others = "";
        public string MinValue = "";
        public string MaxValue = "";
        public string Count = "";
        public string State = "";
        public string Source = "";
    }
}
