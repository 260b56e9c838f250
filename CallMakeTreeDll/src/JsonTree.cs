/*
 * Defines the node shape of a decision tree written as JSON. Each JsonTree holds an id, name,
 * weight and gain, category rates or a regression value in DataInfo, and its split range in
 * BranchInfo, linked to its children and parent.
 */
using System.Collections.Generic;

namespace CallMakeTreeDll
{
    /// <summary>
    /// JsonTree用のデータ情報
    /// </summary>
    public class DataInfo
    {
        public Dictionary<string, double> ctgryRate { get; set; }
        public double regValue { get; set; }
        public System.Collections.Generic.List<double> values { get; set; }
    }

    /// <summary>
    /// JsonTree用の条件式情報
    /// </summary>
    public class BranchInfo
    {
        public double lValue { get; set; }
        public string lSymbol { get; set; }
        public string condition { get; set; }
        public string rSymbol { get; set; }
        public double rValue { get; set; }

    }

    /// <summary>
    /// 決定木のJsonデータ
    /// </summary>
    public class JsonTree
    {
        public string kind { get; set; }
        public string target { get; set; }
        public int id { get; set; }
        public string name { get; set; }
        public double weight { get; set; }
        public double gain { get; set; }
        public DataInfo dataInfo { get; set; }

        public BranchInfo branchInfo { get; set; }
        public JsonTree parent { get; set; }
        public System.Collections.Generic.List<JsonTree> children { get; set; }

        /// <summary>
        /// A new node starts with an unbounded range, double.MinValue ≦ value ≦ double.MaxValue, so
        /// a split only needs to set the bound it uses. The children list stays null until
        /// assigned.
        /// </summary>
        public JsonTree()
        {
            dataInfo = new DataInfo();
            branchInfo = new BranchInfo();
            branchInfo.lValue = double.MinValue;
            branchInfo.lSymbol = "≦";
            branchInfo.rSymbol = "≦";
            branchInfo.rValue = double.MaxValue;
        }
    }
}
