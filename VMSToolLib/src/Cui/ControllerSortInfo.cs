using VMSToolLib.Cmd;

namespace VMSToolLib.Cui
{
    /// <summary>
    /// ControllerSortInfo
    /// パラメータのソートチェック結果表示のためのクラス
    /// </summary>
    public class ControllerSortInfo
    {
        /// <summary>
        /// ソート結果
        /// </summary>
        public AttrSorter.AttrSortResult Asr = null;
        /// <summary>
        /// 推奨箇所数
        /// </summary>
        public int RecommendCount = 0;
        /// <summary>
        /// 推奨文字列
        /// </summary>
        public string Recommends = "";
        public string Hist = "";
        /// <summary>
        /// 推奨指定有無
        /// </summary>
        public int Recommend = -1;
        /// <summary>
        /// Like Recommend, starts at -1, which stays apart from any index from 0 up.
        /// </summary>
        public int SortIndex = -1;
        public string MuchOrderRecommends = "";
    }
}
