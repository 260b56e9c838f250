/*
 * Integer codes 0 through 7, one per string pattern kind. Callers compare results against these
 * constants, so each value must stay distinct.
 */
namespace VMSToolLib.Cmd
{
    /// <summary>
    /// 文字列パターン種別(CheckStringTypeSumup の戻り値)
    /// </summary>
    public class StrPat
    {
        public const int StrNull = 0;
        public const int Str = 1;
        public const int StrInt = 2;
        public const int StrDbl = 3;
        public const int StrTime = 4;
        public const int StrIntStr = 5;
        public const int StrNA = 6;
        public const int StrNumericOrTime = 7;
    }
}
