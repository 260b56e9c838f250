/*
 * Gives subclasses CSV behaviour through reflection. The header, row text and values all come from
 * the same field-name list, so they stay aligned. CopyParams moves values by field name between
 * instances, which may be of different subclasses.
 */
using VMSToolLib.Util;

namespace VMSToolLib.Param
{
    /// <summary>
    /// CSVパラメータクラスの基底。列は public string フィールド(宣言順)。
    /// </summary>
    public class CSVParamBase
    {
        public CSVParamBase()
        {
        }

        virtual public string[] GetColumnNames()
        {
            // Virtual, so a subclass can narrow or reorder its columns. The header, ToCSVRow and
            // ToValues all follow that override.
            return Func.GetFieldNames(GetType(), typeof(string));
        }

        virtual public string GetCSVHeader()
        {
            // Names and values are joined with bare commas and no quoting, so a value holding a
            // comma shifts the later columns.
            return string.Join(",", GetColumnNames());
        }

        virtual public string ToCSVRow()
        {
            return string.Join(",", ToValues());
        }

        /// <summary>
        /// GetColumnNames の順の値
        /// </summary>
        public string[] ToValues()
        {
            string[] names = GetColumnNames();
            string[] values = new string[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                values[i] = Func.GetStringFieldValue(names[i], this);
                // Null fields are written as empty text.
                if (values[i] == null) values[i] = "";
            }
            return values;
        }

        /// <summary>
        /// 同名の public string フィールドを target へ複写する。
        /// </summary>
        public void CopyParams(CSVParamBase target)
        {
            foreach (string name in Func.GetFieldNames(GetType(), typeof(string)))
            {
                System.Reflection.FieldInfo fi = target.GetType().GetField(name);
                // Fields the target lacks, or has with a non-string type, are skipped silently.
                if (fi != null && fi.FieldType == typeof(string))
                {
                    fi.SetValue(target, GetType().GetField(name).GetValue(this));
                }
            }
        }
    }
}
