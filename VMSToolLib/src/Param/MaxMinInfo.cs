/*
 * Stores a column name, type fields and maximum and minimum values, all strings defaulting to
 * empty.
 */
#region


#endregion

namespace VMSToolLib.Param
{
    public class MaxMinInfo : CSVParamBase
    {
        public string ColName = "";
        public string VMSType = "";
        public string VMSTypeNum = "";
        public string MaxValue = "";
        public string MinValue = "";
    }
}
