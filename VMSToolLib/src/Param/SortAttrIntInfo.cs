/*
 * A sort settings row that is also its own IComparer, so an array of these rows can be sorted by
 * SortName.
 */
using System.Collections;

namespace VMSToolLib.Param
{
    /// <summary>
    /// SortAttrIntInfo
    /// 数値文字列のソート情報
    /// </summary>
    public class SortAttrIntInfo : CSVParamBase, IComparer
    {
        public string DefType = "";
        public string SortName = "";
        public string SortPrefix = "";
        public string SortSuffix = "";
        public string SortMinValue = "";
        public string SortMaxValue = "";
        public string SortStep = "";
        public string SortFormat = "";
        public string SortCompleteRange = "";

        public int Compare(object x, object y)
        {
            // Culture-sensitive string comparison, and a null SortName sorts first. Passing
            // anything other than a SortAttrIntInfo throws on the cast.
            return string.Compare(((SortAttrIntInfo)x).SortName, ((SortAttrIntInfo)y).SortName);
        }
    }
}
