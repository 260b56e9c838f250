/*
 * Holds a sort definition of four strings and writes it as a CSV header and row. As an IComparer
 * it orders instances by SortName. GetColumnNames and ToCSVRow list the fields in the same order,
 * which keeps each value under its header.
 */
using System.Collections;

namespace VMSToolLib.Param
{
    /// <summary>
    /// SortAttrInfo
    /// ソート情報
    /// </summary>
    public class SortAttrInfo : CSVParamBase, IComparer
    {
        public string DefType = "";
        public string SortName = "";
        public string SortExpect = "";
        public string SortCompleteRange = "";

        public SortAttrInfo()
        {
        }

        public int Compare(object x, object y)
        {
            // Both arguments must be SortAttrInfo, or the cast throws InvalidCastException. The
            // culture-sensitive string.Compare puts a null SortName before any non-null one.
            SortAttrInfo xsi = (SortAttrInfo)x;
            SortAttrInfo ysi = (SortAttrInfo)y;

            return string.Compare(xsi.SortName, ysi.SortName);
        }

        override public string[] GetColumnNames()
        {
            string[] names = {
                "DefType",
                "SortName",
                "SortExpect",
                "SortCompleteRange",
            };
            return names;
        }

        override public string GetCSVHeader()
        {
            return string.Join(",", GetColumnNames());
        }

        override public string ToCSVRow()
        {
            string[] atts = {
                DefType,
                SortName,
                SortExpect,
                SortCompleteRange,
            };
            return string.Join(",", atts);
        }


    }
}
