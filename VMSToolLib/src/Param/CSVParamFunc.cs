/*
 * Reads, writes and merges files of CSVParamBase rows. The row class is taken from the array's
 * element type, so one set of methods serves every parameter class. WriteCSVFile rewrites the
 * whole file with a header built from a fresh instance. The keyed append and both unshift variants
 * load the existing rows, combine them with the new ones in memory, and rewrite the file. Rows are
 * matched by the string value of the field named by key.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using VMSToolLib.Util;

namespace VMSToolLib.Param
{
    /// <summary>
    /// CSVParamBase 配列の CSV ファイル入出力(1行目ヘッダ、Encoding.Default)
    /// </summary>
    public class CSVParamFunc
    {
        private CSVParamFunc()
        {
        }

        public static bool WriteCSVFile(Array rows, string path)
        {
            if (rows == null) return false;
            // The header comes from a new instance of the element type, so it works with zero
            // rows. The element type needs a public parameterless constructor.
            CSVParamBase head = (CSVParamBase)Activator.CreateInstance(rows.GetType().GetElementType());
            string[] lines = new string[rows.Length];
            for (int i = 0; i < lines.Length; i++)
            {
                lines[i] = ((CSVParamBase)rows.GetValue(i)).ToCSVRow();
            }
            return Func.Line2File(head.GetCSVHeader(), lines, path);
        }

        /// <summary>
        /// 末尾に追加(重複は除かない)。ファイルが無ければヘッダ付きで作成。
        /// </summary>
        public static bool AppendCSVFile(Array rows, string path)
        {
            if (rows == null) return false;
            // A missing file is written in full with a header. Otherwise lines are appended with
            // no header check, so the existing header must match.
            if (!File.Exists(path)) return WriteCSVFile(rows, path);
            try
            {
                using (StreamWriter sw = new StreamWriter(path, true, Encoding.Default))
                {
                    foreach (CSVParamBase row in rows) sw.WriteLine(row.ToCSVRow());
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// key が同じ行は置き換え、残りを末尾に追加する。
        /// </summary>
        public static bool AppendCSVFile(Array rows, string path, string key)
        {
            if (rows == null) return false;
            // Example: file keys A,B and new rows B,C give A, new B, C.
            return WriteCSVFile(ParamMerge(LoadCSVFile(path, rows), rows, key), path);
        }

        /// <summary>
        /// rows を先頭に置き、同じ key の旧行は除く。
        /// </summary>
        public static bool UnshiftCSVFile(Array rows, string path, string key)
        {
            ArrayList olds = new ArrayList();
            foreach (object o in LoadCSVFile(path, rows))
            {
                // Example: file keys A,B,C and rows B,D give B,D,A,C; the old B is dropped.
                if (FindKey(rows, key, Func.GetStringFieldValue(key, o)) < 0) olds.Add(o);
            }
            return WriteCSVFile(ParamAdd(rows, olds.ToArray(rows.GetType().GetElementType())), path);
        }

        public static bool UnshiftCSVFile(Array rows, string path)
        {
            // Without a key every old row is kept after the new ones, duplicates included.
            return WriteCSVFile(ParamAdd(rows, LoadCSVFile(path, rows)), path);
        }

        /// <summary>
        /// a の後に b を連結(型は a の要素型)
        /// </summary>
        public static Array ParamAdd(Array a, Array b)
        {
            ArrayList al = new ArrayList(a);
            al.AddRange(b);
            return al.ToArray(a.GetType().GetElementType());
        }

        /// <summary>
        /// key で和集合。同じ key は b の行が a の位置に入る。
        /// </summary>
        public static Array ParamMerge(Array a, Array b, string key)
        {
            ArrayList al = new ArrayList(a);
            ArrayList rest = new ArrayList();
            foreach (object o in b)
            {
                // Only the original rows are searched. Two new rows with the same key both
                // overwrite the same slot (the last one wins) or are both appended.
                int i = FindKey(al, key, Func.GetStringFieldValue(key, o));
                if (i >= 0) al[i] = o;
                else rest.Add(o);
            }
            al.AddRange(rest);
            return al.ToArray(a.GetType().GetElementType());
        }

        private static int FindKey(IList rows, string key, string val)
        {
            for (int i = 0; i < rows.Count; i++)
            {
                // Returns the first match, using exact string equality on the field value.
                if (Func.GetStringFieldValue(key, rows[i]) == val) return i;
            }
            return -1;
        }

        /// <summary>
        /// 既存ファイルの行(無ければ空配列)。型は like の要素型。
        /// </summary>
        private static Array LoadCSVFile(string path, Array like)
        {
            Type t = like.GetType().GetElementType();
            Array a = null;
            if (File.Exists(path)) a = new ParamLoader().LoadCSVParams(path, t.FullName);
            // A missing file, or a null result from the loader, gives an empty array of the
            // element type.
            return a != null ? a : Array.CreateInstance(t, 0);
        }
    }
}
