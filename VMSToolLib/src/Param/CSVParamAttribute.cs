/*
 * Defines marker attributes for CSV parameter fields, plus a tally of character kinds. Every
 * attribute derives from CSVParamAttribute, so a reflection lookup for that base type also matches
 * each subclass. Two of them carry a string Value; for the others, their presence is the whole
 * meaning. CharType holds counters that InitCharType zeroes and Add accumulates from another
 * instance.
 */
using System;

namespace VMSToolLib.Param
{
    /// <summary>
    /// CSVパラメータ属性の基底クラス
    /// </summary>
    public class CSVParamAttribute : Attribute
    {
        /// <summary>
        /// No AttributeUsage is declared, so the defaults apply to this class and its subclasses:
        /// any target, at most one instance per member, and inherited by derived classes.
        /// </summary>
        public CSVParamAttribute()
        {
        }
    }

    /// <summary>
    /// パラメータの表示名 
    /// </summary>
    public class ParamDisplayNameAttribute : CSVParamAttribute
    {
        public string Value = "";

        public ParamDisplayNameAttribute(string name)
        {
            Value = name;
        }
    }

    /// <summary>
    /// パラメータの説明 
    /// </summary>
    public class ParamDescriptionAttribute : CSVParamAttribute
    {
        public string Value = "";

        public ParamDescriptionAttribute(string desc)
        {
            Value = desc;
        }
    }

    /// <summary>
    /// この属性を付けた項目は表示しない
    /// </summary>
    public class ParamHiddenAttribute : CSVParamAttribute
    {
        public ParamHiddenAttribute()
        {
        }
    }

    /// <summary>
    /// 廃止予定 
    /// </summary>
    public class ParamObsoleteAttribute : CSVParamAttribute
    {
        public ParamObsoleteAttribute()
        {
        }
    }

    public class ParamHAlignAdjustAttribute : CSVParamAttribute
    {
        public ParamHAlignAdjustAttribute()
        {
        }
    }

    /// <summary>
    /// 文字の型を調べるクラス
    /// </summary>
    public class CharType
    {
        public int Length = 0;
        public int IsIntNum = 0;
        public int MaybeNum = 0;
        public int MaybeDbl = 0;
        public int MaybeTime = 0;
        public int IsLetter = 0;
        public int IsIntLetter = 0;
        public int IntConti = 0;
        public int IntString = 0;

        public void InitCharType()
        {
            Length = 0;
            IsIntNum = 0;
            MaybeNum = 0;
            MaybeDbl = 0;
            IsLetter = 0;
            MaybeTime = 0;
            IsIntLetter = 0;
            IntConti = 0;
            IntString = 0;
        }

        /// <summary>
        /// Only five counters are summed; Length, IsIntLetter, IntConti and IntString keep this
        /// instance's values. Example: an IsIntNum of 2 plus another instance's 3 leaves 5.
        /// </summary>
        public void Add(CharType charj)
        {
            IsIntNum += charj.IsIntNum;
            MaybeNum += charj.MaybeNum;
            MaybeDbl += charj.MaybeDbl;
            IsLetter += charj.IsLetter;
            MaybeTime += charj.MaybeTime;
        }
    }

}
