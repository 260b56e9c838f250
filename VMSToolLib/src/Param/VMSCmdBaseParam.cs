/*
 * Holds three public, writable strings that stay empty until the constructor stores its three
 * arguments in the order given. No argument is checked, so a null passes straight in.
 */
namespace VMSToolLib.Param
{
    /// <summary>
    /// VMSCmdBaseParam
    /// スクリプトテンプレート展開用の基本値(%AnalyzeName% %ProjectFullPath% %Node%)
    /// </summary>
    public class VMSCmdBaseParam
    {
        public string AnalyzeName = "";
        public string ProjectFullPath = "";
        public string Node = "";

        public VMSCmdBaseParam(string ananame, string projectFullPath, string node)
        {
            AnalyzeName = ananame;
            ProjectFullPath = projectFullPath;
            Node = node;
        }
    }
}
