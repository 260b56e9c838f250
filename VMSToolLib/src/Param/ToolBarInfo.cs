/*
 * Toolbar button state row whose five text fields, ToolBar through ToggleValue, become CSV columns
 * through CSVParamBase.
 */
namespace VMSToolLib.Param
{
    /// <summary>
    /// ToolBarInfo
    /// ツールバーボタンの状態(toolbar.csv の1行)
    /// </summary>
    public class ToolBarInfo : CSVParamBase
    {
        public string ToolBar = "";
        public string MatchStr = "";
        public string Prop = "";
        public string BoolValue = "";
        public string ToggleValue = "";
    }
}
