/*
 * Decides whether a column is a histogram target, from its utility type and its min and max given
 * as strings. Both overloads test in the same order: an empty min or max rejects, a type
 * containing "Dbl" accepts, a type containing "Date" rejects, and any other type is accepted only
 * when min and max parse as doubles more than 31 apart. The ColumnInfo overload also fills in an
 * output column and a PrettyInfo for an accepted column. DebugClass runs that overload over a test
 * CSV.
 */
using System;
using VMSToolLib.Util;
using VMSToolLib.Param;

namespace VMSToolLib.Cmd
{
    /// <summary>
    /// ヒストグラム化の対象となるカラムかを判定する
    /// </summary>
    public class PrettyJudge
    {
        public PrettyJudge()
        {
        }

        /// <summary>
        /// IsPrettyTarget
        /// </summary>
        public bool IsPrettyTarget(string utiltype, string maxs, string mins)
        {
            int hit = 0;
            double min = 0;
            double max = 0;

            // Only the exact text "String" is rejected here; a type that merely contains it goes
            // on to the substring tests. A null utiltype passes this test and the empty checks,
            // then throws at IndexOf.
            if (utiltype == "String")
            {
                return false;
            }
            if (maxs == "")
            {
                return false;
            }
            if (mins == "")
            {
                return false;
            }

            // This test runs before the "Date" test, so a type containing both substrings is
            // accepted. Dbl types skip the range test entirely.
            hit = utiltype.IndexOf("Dbl");
            if (hit >= 0)
            {
                return true;
            }
            
            hit = utiltype.IndexOf("Date");
            if (hit >= 0)
            {
                return false;
            }

            hit = utiltype.IndexOf("Index");
            try
            {
                max = Double.Parse(maxs);
                min = Double.Parse(mins);
                // The span must exceed 31. Max "40" and min "5" give 35 and accept; max "31" and
                // min "0" give 31 and reject. Parsing uses the current culture, and a bound that
                // does not parse, or is null, lands in the catch and rejects.
                if ( Math.Abs(max-min) > 31 )
                {
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Unlike the string overload, this one has no exact "String" check. A column of that type
        /// is therefore rejected only when its bounds fail to parse or differ by 31 or less.
        /// </summary>
        public bool IsPrettyTarget(ColumnInfo inci, ColumnInfo oci, PrettyInfo opi)
        {
            int hit = 0;
            double min = 0;
            double max = 0;
            string utiltype = inci.VMSUtilType;
            string maxs = inci.MaxValue;
            string mins = inci.MinValue;
            if (maxs == "")
            {
                return false;
            }
            if (mins == "")
            {
                return false;
            }

            hit = utiltype.IndexOf("Dbl");
            if (hit >= 0)
            {
                if (oci != null)
                {
                    // oci and opi are changed only on the two accepting paths. The suffix, Attr,
                    // Origin and Display are assigned after CopyParams, so that call cannot
                    // overwrite them; likewise SourceColName follows oci.CopyParams(opi).
                    inci.CopyParams(oci);
                    oci.ColName = oci.ColName + ".hist";
                    oci.ColFileName = oci.ColFileName + ".hist";
                    oci.Attr = inci.ColName;
                    oci.Origin = "0";
                    oci.Display = "0";
                    if (opi != null)
                    {
                        oci.CopyParams(opi);
                        opi.SourceColName = inci.ColName;
                        opi.SourceColFileName = inci.ColFileName;
                    }
                }
                return true;
            }

            hit = utiltype.IndexOf("Date");
            if (hit >= 0)
            {
                return false;
            }

            hit = utiltype.IndexOf("Index");
            try
            {
                max = Double.Parse(maxs);
                min = Double.Parse(mins);
                if (Math.Abs(max - min) > 31)
                {
                    if (oci != null)
                    {
                        inci.CopyParams(oci);
                        oci.ColName = oci.ColName + ".hist";
                        oci.ColFileName = oci.ColFileName + ".hist";
                        oci.Attr = inci.ColName;
                        oci.Origin = "0";
                        oci.Display = "0";
                        if (opi != null)
                        {
                            oci.CopyParams(opi);
                            opi.SourceColName = inci.ColName;
                            opi.SourceColFileName = inci.ColFileName;
                        }
                    }
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }
            return false;
        }

        public static bool DebugClass()
        {
            PrettyJudge pj = new PrettyJudge();

            string fn = @"..\..\..\testdata\testprj1\node0001\";
            string fn2 = fn + @"ColumnInfo.csv";

            ParamLoader pl = new ParamLoader();
            ColumnInfo[] cia = (ColumnInfo[])pl.LoadCSVParams(
                fn2,
                "VMSToolLib.Param.ColumnInfo");

            int columnCount = 0;
            ColumnInfo ci = null;
            ColumnInfo hci = null;
            PrettyInfo pi = null;

            // Each column gets a fresh output ColumnInfo and PrettyInfo, so filled values never
            // carry over. The relative path resolves against the current directory, the results
            // are discarded, and true is always returned.
            for (columnCount = 0; columnCount < cia.Length; columnCount++)
            {
                hci = new ColumnInfo();
                pi = new PrettyInfo();
                ci = cia[columnCount];
                pj.IsPrettyTarget(ci, hci, pi);
            }

            return true;
        }

    }
}
