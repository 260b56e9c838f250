/*
 * A combined-column parameter row that can also save itself as one name=value line per field
 * instead of a CSV row.
 */
using VMSToolLib.Util;

namespace VMSToolLib.Param
{
    /// <summary>
    /// CombiColumnInfo
    /// 組み合わせカラムの情報
    /// </summary>
    public class CombiColumnInfo : CSVParamBase
    {
        public string ColName = "";
        public string Attr = "";
        public string AttrCol = "";
        public string AttrColSuffix = "";
        public string AttrColFileName = "";
        public string ColFileName = "";

        /// <summary>
        /// name=value の行でファイルへ書く(値にカンマを含むため)。
        /// </summary>
        public bool ToFile(string path)
        {
            string[] names = GetColumnNames();
            string[] values = ToValues();
            string[] lines = new string[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                // Lines follow GetColumnNames order. Null values are already empty text after
                // ToValues.
                lines[i] = names[i] + "=" + values[i];
            }
            return Func.Line2File(lines, path);
        }
    }
}
