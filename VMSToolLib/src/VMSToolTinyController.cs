/*
 * Turns a user's choice of columns and graph settings into the data files a graph is drawn from.
 * Column names arrive in a command Hashtable and are resolved against AnaDataColumns, which is
 * loaded from ColumnInfo.csv. Per-column input files are then aggregated by external commands run
 * through VMSToolAPIX.CallVMS, and AttrSorter rule tables give the category orders. Result paths,
 * labels and error codes go back in a result Hashtable, and toolbar button states are written as
 * rows appended to toolbar.csv. The expected order is: set prjdir, node and infodir, call
 * InitializeSystem, then Startup, then LoadInput or LoadInputVDT for the chosen columns, then
 * MakeData for each request.
 */
namespace VMSToolLib
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Windows.Forms;
    using VMSToolLib.Cmd;
    using VMSToolLib.Cui;
    using VMSToolLib.Gui.Common;
    using VMSToolLib.Gui.VC;
    using VMSToolLib.Param;
    using VMSToolLib.Sys;
    using VMSToolLib.Util;

    /// <summary>
    /// Acts as its own IStatusChecker. The constructor points statcheck at this instance, so every
    /// status message below goes through SendStatus to the console unless statcheck is replaced.
    /// </summary>
    public class VMSToolTinyController : IStatusChecker
    {
        /// <summary>
        /// Last GraphArgs parsed by MakeData or SortCompToolBar_ButtonClick. Both GetSortedColumns
        /// overloads read m_ga.sonota, so one of those entry points must have run first or that
        /// read fails on a null reference.
        /// </summary>
        public GraphArgs m_ga;
        /// <summary>
        /// When false, MakeData returns after its skip checks without building anything. That
        /// leaves resulth at its defaults, with Return "0".
        /// </summary>
        private bool make_graph = true;
        private int m_readcsvc;
        /// <summary>
        /// Receiver of progress and failure messages, set to this instance in the constructor.
        /// </summary>
        protected IStatusChecker statcheck;
        public VMSToolSystem sys;
        /// <summary>
        /// These three are set only at the end of a MakeData run that got past all early returns:
        /// the X column description, the axis index chosen before the horizontal-bar and user
        /// overrides, and the parsed column arguments.
        /// </summary>
        private ColumnInfo last_xci = null;
        private int last_xaxis;
        private ColumnArgs lastMakeColumn = null;
        /// <summary>
        /// True while MakeData is building data past its skip checks. The finally block resets it,
        /// including on early returns and exceptions.
        /// </summary>
        private bool making_graph = false;
        /// <summary>
        /// The sort-and-completion dialog, its hosted control and its controller are created lazily
        /// in SortCompToolBar_ButtonClick and kept for reuse. scinitialize makes sure the control
        /// is wired into the dialog only once.
        /// </summary>
        public SortCompDlg SCDlg;
        public SortCompControl1 SortCompControl;
        private bool scinitialize = false;
        public SortCompController2 SCController;
        /// <summary>
        /// Rule tables used by AttrSorter.RecommendInfo: string rules for String columns, and
        /// integer rules for IntStrNA and attribute columns. User and project entries sit in front
        /// of the library entries.
        /// </summary>
        public SortAttrInfo[] SysSortAttr;
        public SortAttrIntInfo[] SysSortAttrInt;
        /// <summary>
        /// Per-column cache of rule lookups, indexed like AnaDataColumns. Startup sizes it,
        /// GetSortedColumns fills a slot on first use, and UpdateSortComp clears a slot so the next
        /// lookup runs again.
        /// </summary>
        public AttrSorter.AttrSortResult[] SortResults;
        /// <summary>
        /// Column descriptions loaded from nodedir\ColumnInfo.csv. Every column index in this
        /// class, whether in the sumup and cross lists or in SortResults, is a position in this
        /// array, and several methods write the whole array back to the same file.
        /// </summary>
        public ColumnInfo[] AnaDataColumns;
        public ColumnInfo[] AnaDataColumnsMaster;
        /// <summary>
        /// Set by InitializeSystem only after the output folder exists and both rule tables have
        /// loaded.
        /// </summary>
        public bool Initialized = false;
        /// <summary>
        /// Synthetic ColumnInfo objects for combined columns, keyed by the combined column name.
        /// MakeData fills it, and its finally block appends every entry to CombiColumnInfo.csv.
        /// </summary>
        public Hashtable XYColumnh = new Hashtable();

        /// <summary>
        /// prjdir and node give nodedir (prjdir\node), which holds the VMSSplit, Sumup1, Cross1,
        /// Group1, VMSCat and Combi folders. infodir receives the per-graph output files.
        /// </summary>
        public string node = "";
        public string prjdir = "";
        public string nodedir = "";
        public string infodir = "";
        public string outinfodir = "";
        public string VMSParam = "";
        public string TMSParam = "";
        public string LibDir = "";
        public string HolidayFile = "";
        public string AnaData = "";
        /// <summary>
        /// Fixed output paths under infodir, plus toolbar.csv under nodedir, all set by
        /// InitializeSystem. Each graph run overwrites these files.
        /// </summary>
        public string outcsv = "";
        public string outtype = "";
        public string outlabel = "";
        public string outrowcol = "";
        public string outtoolbar = "";
        public string useddata = "";
        /// <summary>
        /// Parallel arrays: position i of vmstype is a column type code and position i of
        /// vmstypename is its display name. The constructor copies them into typeh, so for example
        /// "DblNA" maps to "数値". MakeOutColInfoInput uses typeh for the ColType shown to the user.
        /// </summary>
        protected string[] vmstype = new string[0x7] { "Index", "String", "Date", "IntStrNA", "DblNA", "Int", "ID" };
        protected string[] vmstypename = new string[0x7] { "インデックス", "文字列", "日付", "数値文字列", "数値", "整数", "ID" };
        public Hashtable typeh = new Hashtable();

        public VMSToolTinyController()
        {
            this.statcheck = this;
            for (int i = 0; i < this.vmstype.Length; i++)
            {
                this.typeh[this.vmstype[i]] = this.vmstypename[i];
            }
        }

        /// <summary>
        /// Registers an aggregate CSV as the current graph data. It copies the file to outcsv,
        /// converts the copy to a VDT with Csv2Vdt2, and writes the type, label and row/column side
        /// files. When other values are grouped (otherx, othery), it rewrites the X or Y input with
        /// Group1 and binds the two with CBind1. Every path written goes into resulth. Copy,
        /// conversion and file-writing failures return false at once. A failed Group1 or a missing
        /// grouped or numeric file only clears the result, and the remaining steps still run.
        /// </summary>
        public bool ReloadCSV(string csvfile, string sheetname, string attr, string x, string y, string rtype, string cmd, bool label, Hashtable resulth, GraphArgs ga, Hashtable paramht, ColumnInfo sumupci, string[] sumnames, string[] outsumnames, string[] crossnames, string[] outcrossnames, string dsuffix, bool otherx, bool othery)
        {
            bool flag = true;
            if ((csvfile == null) || (csvfile == ""))
            {
                return false;
            }
            if ((sheetname == null) || (sheetname == ""))
            {
                sheetname = Path.GetFileNameWithoutExtension(csvfile);
            }
            // Leading header columns ending in ".Key" are the cross keys. keyCount is the count of
            // such columns, e.g. header "A.Key,B.Key,n1,n2" gives keyCount 2.
            string[] header = Func.PickupCSVHeader(csvfile);
            int keyCount = 0;
            // The loop stops at the first header not ending in ".Key", so a key column placed
            // after a value column is not counted. For example, "n1,A.Key" gives 0.
            for (int i = header.Length; keyCount < i; keyCount++)
            {
                if (!header[keyCount].EndsWith(".Key"))
                {
                    break;
                }
            }
            // Default labels: for a Cross1 table X is the list of key headers and Y the list of
            // value headers. Otherwise they are the first two headers. "リスト" (list) always uses
            // the first two. If the header has fewer than two columns, header[1] throws.
            if ((x == null) || (x == ""))
            {
                // Trace for header "A.Key,B.Key,n1,n2": with cmd "Cross1", X becomes "A.Key,B.Key"
                // and Y becomes "n1,n2". With any other cmd, X is "A.Key" and Y is "B.Key".
                if (cmd == "Cross1")
                {
                    x = string.Join(",", header, 0, keyCount);
                }
                else
                {
                    x = header[0];
                }
                if (rtype == "リスト")
                {
                    x = header[0];
                }
            }
            if ((y == null) || (y == ""))
            {
                if (cmd == "Cross1")
                {
                    y = string.Join(",", header, keyCount, header.Length - keyCount);
                }
                else
                {
                    y = header[1];
                }
                if (rtype == "リスト")
                {
                    y = header[1];
                }
            }
            // The copy overwrites outcsv, a single fixed path, so each call replaces the previous
            // graph's data. A copy failure returns false before anything is recorded in resulth.
            try
            {
                File.Copy(csvfile, this.outcsv, true);
            }
            catch (Exception)
            {
                flag = false;
            }
            if (!flag)
            {
                return flag;
            }
            resulth["OutputCSVFile"] = this.outcsv;
            resulth["OutputOriginalCSVFile"] = csvfile;
            // The VDT name carries the data suffix, so dsuffix "x" gives infodir\outputx.vdt.
            // Different suffixes therefore keep separate VDT files, while outcsv stays shared.
            string path = "output" + dsuffix + ".vdt";
            string str = Path.Combine(this.infodir, path);
            resulth["OutputVDTFile"] = str;
            Hashtable hashtable = new Hashtable();
            hashtable["InputCsvFile"] = Func.ToVMSPath(this.outcsv);
            hashtable["OutputVdtFile"] = Func.ToVMSPath(str);
            // Paths pass through Func.ToVMSPath before being handed to the command. A nonzero
            // return code aborts with false, with OutputCSVFile and OutputVDTFile already set in
            // resulth.
            int ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "Csv2Vdt2", hashtable);
            if (ret != 0)
            {
                return false;
            }
            // The attribute string is expanded into per-column attributes, which are written
            // beside the header names as the type file.
            string[] attrs = Func.MakeVMSSumupAttribute(attr);
            flag = Func.MakeVMSTypeFile(header, attrs, this.outtype);
            if (!flag)
            {
                return flag;
            }
            resulth["OutputCSVTypeFile"] = this.outtype;
            // The label pair is chosen again after the type file, overriding both caller-given and
            // default labels. Sumup1 uses the first two headers. Cross1 outside list mode uses the
            // first key header plus a count name built by dropping its last four characters, so
            // "A.Key" gives X "A.Key" and Y "A.数". For the bubble graph (gi 3), the XColName and
            // YColName from paramht are used instead.
            if (cmd == "Sumup1")
            {
                x = header[0];
                y = header[1];
            }
            else if (((cmd == "Cross1") && (rtype != "リスト")) && (ga.gi != 3))
            {
                x = header[0];
                y = header[0].Substring(0, header[0].Length - 4) + ".数";
            }
            else if (((cmd == "Cross1") && (rtype != "リスト")) && (ga.gi == 3))
            {
                x = (string)paramht["XColName"];
                y = (string)paramht["YColName"];
            }
            flag = Func.MakeVMSLabelFile(x, y, this.outlabel);
            if (!flag)
            {
                return flag;
            }
            resulth["OutputCSVLabelFile"] = this.outlabel;
            // The row/column result becomes the running flag but does not stop the method. The
            // file path is reported either way.
            flag = this.GetRowColumn(csvfile, this.outrowcol);
            resulth["OutputCSVRowColumnFile"] = this.outrowcol;
            // The Group1 folder is created on every call, even when no grouping is requested, and
            // a failure to create it returns false.
            string groupDir = Path.Combine(this.nodedir, "Group1");
            try
            {
                Directory.CreateDirectory(groupDir);
            }
            catch (Exception)
            {
                return flag = false;
            }
            string groupedXVDTName = "inputx" + dsuffix + ".vdt";
            string groupedXVDTFile = Path.Combine(this.infodir, groupedXVDTName);
            string groupedYVDTName = "inputy" + dsuffix + ".vdt";
            string groupedYVDTFile = Path.Combine(this.infodir, groupedYVDTName);
            string inputVDTDir = Path.Combine(this.nodedir, "VMSSplit");
            // These paramht entries come from VCUtil.SetSumupParam or SetCrossParam in MakeData.
            // The ungrouped inputs are VMSSplit\input-<FNBodyX>.vdt and input-<FNBodyY>.vdt, which
            // are used unchanged when no grouping applies.
            string fNBodyX = (string)paramht["FNBodyX"];
            string xColName = (string)paramht["XColName"];
            string fNBodyY = (string)paramht["FNBodyY"];
            string yColName = (string)paramht["YColName"];
            string inputXName = "input-" + fNBodyX + ".vdt";
            string inputXFile = Path.Combine(inputVDTDir, inputXName);
            string inputYName = "input-" + fNBodyY + ".vdt";
            string inputYFile = Path.Combine(inputVDTDir, inputYName);
            string inputVDT1 = inputXFile;
            string inputVDT2 = inputYFile;
            // X grouping: two single-column CSVs under Group1, headed by the X column name, list
            // the original X names (sumnames) and their output names (outsumnames) in the same
            // order. They are passed to Group1 as FromGroupFile and ToGroupFile. Failing to write
            // either list returns false. A nonzero Group1 result or a missing output only clears
            // flag, and the grouped path is adopted as the X input regardless.
            if (otherx)
            {
                string fromGroupName = "Sumname0-" + fNBodyX + ".csv";
                string toGroupName = "Sumname1-" + fNBodyX + ".csv";
                string fromGroupFile = Path.Combine(groupDir, fromGroupName);
                string toGroupFile = Path.Combine(groupDir, toGroupName);
                if (!Func.Line2File(xColName, sumnames, fromGroupFile))
                {
                    return flag = false;
                }
                if (!Func.Line2File(xColName, outsumnames, toGroupFile))
                {
                    return flag = false;
                }
                Hashtable htCmdline = new Hashtable();
                htCmdline["Input1File"] = Func.ToVMSPath(inputXFile);
                htCmdline["OutputFile"] = Func.ToVMSPath(groupedXVDTFile);
                htCmdline["FromGroupFile"] = Func.ToVMSPath(fromGroupFile);
                htCmdline["ToGroupFile"] = Func.ToVMSPath(toGroupFile);
                int groupRet = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "Group1", htCmdline);
                if (groupRet != 0)
                {
                    flag = false;
                }
                FileInfo groupedXInfo = new FileInfo(groupedXVDTFile);
                if (!groupedXInfo.Exists)
                {
                    flag = false;
                }
                inputVDT1 = groupedXVDTFile;
            }
            // The same steps for Y, using the cross names (crossnames, outcrossnames) and the Y
            // column name. The grouped file is adopted as the second input.
            if (othery)
            {
                string fromGroupName = "Sumname0-" + fNBodyY + ".csv";
                string toGroupName = "Sumname1-" + fNBodyY + ".csv";
                string fromGroupFile = Path.Combine(groupDir, fromGroupName);
                string toGroupFile = Path.Combine(groupDir, toGroupName);
                if (!Func.Line2File(yColName, crossnames, fromGroupFile))
                {
                    return flag = false;
                }
                if (!Func.Line2File(yColName, outcrossnames, toGroupFile))
                {
                    return flag = false;
                }
                Hashtable htCmdline = new Hashtable();
                htCmdline["Input1File"] = Func.ToVMSPath(inputYFile);
                htCmdline["OutputFile"] = Func.ToVMSPath(groupedYVDTFile);
                htCmdline["FromGroupFile"] = Func.ToVMSPath(fromGroupFile);
                htCmdline["ToGroupFile"] = Func.ToVMSPath(toGroupFile);
                int groupRet = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "Group1", htCmdline);
                if (groupRet != 0)
                {
                    flag = false;
                }
                FileInfo groupedYInfo = new FileInfo(groupedYVDTFile);
                if (!groupedYInfo.Exists)
                {
                    flag = false;
                }
                inputVDT2 = groupedYVDTFile;
            }
            // For Sumup1, only the grouped X file needs reporting as InputVDTFile. For Cross1 with
            // any grouping, the two possibly grouped inputs are bound with CBind1, and the bound
            // file becomes InputVDTFile.
            if (cmd == "Sumup1")
            {
                if (otherx)
                {
                    resulth["InputVDTFile"] = groupedXVDTFile;
                }
            }
            else if ((cmd == "Cross1") && (otherx || othery))
            {
                Hashtable htCmdline = new Hashtable();
                htCmdline["Input1"] = Func.ToVMSPath(inputVDT1);
                htCmdline["Input2"] = Func.ToVMSPath(inputVDT2);
                htCmdline["Output"] = dsuffix;
                string catDir = Path.Combine(this.nodedir, "VMSCat");
                try
                {
                    Directory.CreateDirectory(catDir);
                }
                catch (Exception)
                {
                    return flag = false;
                }
                // The bound file name follows the dsuffix passed as Output, so "x" gives
                // nodedir\VMSCat\x.vdt.
                string catVDTFile = Path.Combine(catDir, dsuffix + ".vdt");
                int bindRet = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "CBind1", htCmdline);
                if (bindRet != 0)
                {
                    return false;
                }
                resulth["InputVDTFile"] = catVDTFile;
            }
            // With MakeNumeric, the numeric companion of the X input,
            // VMSSplit\input-<FNBodyX>-numeric.vdt, is reported. If it does not exist, the result
            // turns false, but the path is still recorded.
            if (ga.make_numeric)
            {
                fNBodyX = (string)paramht["FNBodyX"];
                string numericName = "input-" + fNBodyX + "-numeric.vdt";
                string numericFile = Path.Combine(inputVDTDir, numericName);
                FileInfo numericInfo = new FileInfo(numericFile);
                if (!numericInfo.Exists)
                {
                    flag = false;
                }
                resulth["InputModifiedVDTFile"] = numericFile;
            }
            return flag;
        }

        /// <summary>
        /// Builds graph data from two single-column VDT files, as used by the scatter and index
        /// graphs. It binds them with CBind1 into VMSCat\&lt;dsuffix&gt;.vdt, writes type and label
        /// files for the two column names, exports the bound file to outcsv with Vdt2Csv, and
        /// writes the row/column file. Each failing step returns false at once, so resulth may hold
        /// only the earlier paths. The original-file entry joins both input paths with "|".
        /// </summary>
        public bool ReloadCSV2(string csvfile, string csvfile2, string sheetname, string attr, string attr2, string x, string y, Hashtable resulth, string dsuffix)
        {
            if ((csvfile == null) || (csvfile == ""))
            {
                return false;
            }
            if ((csvfile2 == null) || (csvfile2 == ""))
            {
                return false;
            }
            if ((sheetname == null) || (sheetname == ""))
            {
                sheetname = Path.GetFileNameWithoutExtension(csvfile);
            }
            bool flag = true;
            if (!flag)
            {
                return flag;
            }
            string catDir = Path.Combine(this.nodedir, "VMSCat");
            try
            {
                Directory.CreateDirectory(catDir);
            }
            catch (Exception)
            {
                return flag = false;
            }
            Hashtable hashtable = new Hashtable();
            // MakeData passes VDT paths here despite the parameter names. They go to CBind1 as
            // Input1 and Input2 in the same order in which x and y are named below.
            hashtable["Input1"] = Func.ToVMSPath(csvfile);
            hashtable["Input2"] = Func.ToVMSPath(csvfile2);
            hashtable["Output"] = dsuffix;
            string catVDTFile = Path.Combine(catDir, dsuffix + ".vdt");
            int ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "CBind1", hashtable);
            if (ret != 0)
            {
                return false;
            }
            // A zero return from CBind1 is not enough: the bound file must also exist before any
            // result path is recorded.
            FileInfo info = new FileInfo(catVDTFile);
            if (!info.Exists)
            {
                return false;
            }
            resulth["InputVDTFile"] = catVDTFile;
            resulth["OutputCSVFile"] = this.outcsv;
            resulth["OutputOriginalCSVFile"] = csvfile + "|" + csvfile2;
            resulth["OutputVDTFile"] = catVDTFile;
            string[] names = new string[] { x, y };
            // MakeData passes one-letter codes such as "D" and "S". These are joined into a single
            // string such as "DS" before expansion, matching the two names in x and y.
            string[] attrs = Func.MakeVMSSumupAttribute(attr + attr2);
            flag = Func.MakeVMSTypeFile(names, attrs, this.outtype);
            if (!flag)
            {
                return flag;
            }
            resulth["OutputCSVTypeFile"] = this.outtype;
            flag = Func.MakeVMSLabelFile(x, y, this.outlabel);
            if (!flag)
            {
                return flag;
            }
            resulth["OutputCSVLabelFile"] = this.outlabel;
            hashtable = new Hashtable();
            hashtable["InputVdtFile"] = Func.ToVMSPath(catVDTFile);
            hashtable["OutputCsvFile"] = Func.ToVMSPath(this.outcsv);
            // The type file was already written above, so the export gets an empty type-file path.
            hashtable["OutputCsvTypeFile"] = "";
            if (VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, "Vdt2Csv", hashtable) != 0)
            {
                return false;
            }
            // Rows and columns are counted on the exported outcsv, not on the input VDTs.
            flag = this.GetRowColumn(this.outcsv, this.outrowcol);
            resulth["OutputCSVRowColumnFile"] = this.outrowcol;
            return flag;
        }

        /// <summary>
        /// Returns true as soon as any listed column needs skipping according to SkipData1. A null
        /// or empty array gives false, so unset index lists never stop MakeData.
        /// </summary>
        public bool SkipData(int[] xory)
        {
            bool flag = true;
            if (xory == null)
            {
                return !flag;
            }
            int length = xory.Length;
            for (int i = 0; i < length; i++)
            {
                if (this.SkipData1(xory[i]))
                {
                    return flag;
                }
            }
            return !flag;
        }

        /// <summary>
        /// Decides for one column index. A negative index gives false, and an index past the end of
        /// AnaDataColumns gives true. Otherwise it is true only for a column with Origin "1" whose
        /// Gotten is not "1", such as Origin "1" with Gotten "0". AnaDataColumns must already be
        /// loaded by Startup.
        /// </summary>
        public bool SkipData1(int x)
        {
            bool flag = true;
            if (x < 0)
            {
                return !flag;
            }
            if (x >= this.AnaDataColumns.Length)
            {
                return flag;
            }
            ColumnInfo info = this.AnaDataColumns[x];
            if ((info.Origin == "1") && (info.Gotten != "1"))
            {
                return flag;
            }
            return !flag;
        }

        /// <summary>
        /// Returns 0 whatever the column name.
        /// </summary>
        public int MakeGroup1(string col)
        {
            return 0;
        }

        /// <summary>
        /// Loads the column table from nodedir\ColumnInfo.csv and allocates SortResults with one
        /// empty slot per column, so the cache lines up by index. nodedir is set by
        /// InitializeSystem, which must run first. Calling Startup again discards every cached rule
        /// lookup.
        /// </summary>
        public int Startup()
        {
            string columnInfoFile = Path.Combine(this.nodedir, "ColumnInfo.csv");
            ParamLoader loader = new ParamLoader();
            this.AnaDataColumns = (ColumnInfo[])loader.LoadCSVParams(columnInfoFile, "VMSToolLib.Param.ColumnInfo");
            int length = this.AnaDataColumns.Length;
            this.SortResults = new AttrSorter.AttrSortResult[length];
            return 0;
        }

        /// <summary>
        /// Handles one graph request end to end. It resolves the SumupX and SumupY names, parses
        /// the graph settings, skips work for columns not yet loaded, and picks an allowed graph
        /// type. It then orders the X and Y categories, runs Sumup1 or Cross1 when the aggregate is
        /// stale, filters and reorders rows, and hands the result to ReadCSV or ReloadCSV2. Errors
        /// set ErrorMessage and a Return code from "1" to "17" in resulth, while skip returns leave
        /// Return "0". The finally block always appends the combined-column cache to
        /// CombiColumnInfo.csv.
        /// </summary>
        public void MakeData(Hashtable cmdinfo, Hashtable resulth)
        {
            int num = 0;
            // Every output key gets a default first, so callers can read all keys even after an
            // early return. Paths start empty, match counts start at "-1" (no count filter ran),
            // and maximum label lengths start at "1".
            resulth["ErrorMessage"] = "";
            resulth["Return"] = "0";
            resulth["OutputCSVFile"] = "";
            resulth["OutputVDTFile"] = "";
            resulth["OutputCSVTypeFile"] = "";
            resulth["OutputCSVLabelFile"] = "";
            resulth["OutputOriginalCSVFile"] = "";
            resulth["OutputCSVRowColumnFile"] = "";
            resulth["OutputToolBarFile"] = this.outtoolbar;
            resulth["OutputXTotalLabel"] = "";
            resulth["OutputYTotalLabel"] = "";
            resulth["OutputXAxis"] = "";
            resulth["OutputGraphType"] = "";
            resulth["OutputXMatchCount"] = "-1";
            resulth["OutputYMatchCount"] = "-1";
            resulth["OutputXMaxLength"] = "1";
            resulth["OutputYMaxLength"] = "1";
            resulth["OutputLMaxLength"] = "1";
            resulth["InputVDTFile"] = "";
            resulth["InputModifiedVDTFile"] = "";
            resulth["UsedVDTFile"] = "";
            string sumupx = (string)cmdinfo["SumupX"];
            string sumupy = (string)cmdinfo["SumupY"];
            ColumnArgs newca = new ColumnArgs();
            // A nonzero result means no SumupX name resolved to a column. Names that do not
            // resolve are dropped silently, as long as at least one sumup name resolves.
            num = this.MakeColumnArgs(sumupx, sumupy, newca);
            if (num != 0)
            {
                resulth["ErrorMessage"] = "SumupXの設定エラー";
                resulth["Return"] = "1";
                return;
            }
            GraphArgs ga = new GraphArgs();
            num = this.MakeGraphArgs(cmdinfo, ga);
            if (ga.make_input != "")
            {
                ga.make_input = this.useddata;
            }
            // m_ga is stored before the error check, so GetSortedColumns can read it.
            // MakeGraphArgs only fails for an unknown GraphType.
            this.m_ga = ga;
            if (num != 0)
            {
                resulth["ErrorMessage"] = "SumupTypeの設定エラー";
                resulth["Return"] = "2";
                return;
            }
            string caller = ga.caller;
            // A failure to create the Combi folder is ignored here. The folder receives the
            // Combi-*.txt definition files written for new combined columns below.
            string combiDir = Path.Combine(this.nodedir, "Combi");
            try
            {
                Directory.CreateDirectory(combiDir);
            }
            catch (Exception)
            {
            }
            try
            {
                bool saveColumnInfo = false;
                int[] modifiedSumupIndices = newca.ModifiedSumupIndices;
                int[] modifiedCrossIndices = newca.ModifiedCrossIndices;
                int[] modifiedSumupFixIndices = newca.ModifiedSumupFixIndices;
                int[] modifiedCrossFixIndices = newca.ModifiedCrossFixIndices;
                // Each of the four index lists is checked for columns that SkipData1 flags. Any
                // hit sends one status message and returns with Return still "0".
                if (this.SkipData(modifiedSumupIndices))
                {
                    this.statcheck.SendStatus("表示に時間がかかるためグラフ作成をスキップします。");
                    return;
                }
                if (this.SkipData(modifiedCrossIndices))
                {
                    this.statcheck.SendStatus("表示に時間がかかるためグラフ作成をスキップします。");
                    return;
                }
                if (this.SkipData(modifiedSumupFixIndices))
                {
                    this.statcheck.SendStatus("表示に時間がかかるためグラフ作成をスキップします。");
                    return;
                }
                if (this.SkipData(modifiedCrossFixIndices))
                {
                    this.statcheck.SendStatus("表示に時間がかかるためグラフ作成をスキップします。");
                    return;
                }
                if (!this.make_graph)
                {
                    return;
                }
                this.making_graph = true;
                // Graph-type indices follow the GraphType list in MakeGraphArgs: 0 bar, 1 line, 2
                // pie, 3 bubble, 4 scatter, 5 index.
                bool inputChanged = ga.input_changed;
                int gi = ga.gi;
                int selectedIndex = 0;
                int xrci = -1;
                ControllerSortInfo asr = null;
                // onlySumup means a single X column with no fixed columns. The local otherx means
                // exactly one Y column and is separate from ga.otherx, which comes from a trailing
                // comma in CountX.
                bool onlySumup = true;
                bool otherx = false;
                bool barYoko = false;
                if (modifiedSumupIndices.Length == 0)
                {
                    return;
                }
                // MakeColumnArgs puts the selected column (the last name in SumupX) first, so
                // selectedIndex equals modifiedSumupIndices[0]. Any other sumup names are fixed
                // columns and make X a combination.
                selectedIndex = newca.ModifiedSumupSelectedIndex;
                if (modifiedSumupFixIndices.Length > 0)
                {
                    onlySumup = false;
                }
                this.statcheck.SendStatus("データ集計中。");
                if (modifiedCrossIndices.Length != 0)
                {
                    xrci = newca.ModifiedCrossSelectedIndex;
                }
                if (modifiedCrossIndices.Length == 1)
                {
                    otherx = true;
                }
                if (gi == -1)
                {
                    gi = 0;
                }
                // GetEnableGraph returns a regex character class of allowed graph indices;
                // "[^34]", for example, allows 0, 1, 2 and 5. Matched against the one-digit gi, a
                // disallowed type falls back to bar. The same pattern enables the graph buttons in
                // toolbar.csv, and then the button of the final gi is pushed.
                string matchstr = this.GetEnableGraph(modifiedSumupIndices, modifiedCrossIndices);
                Match match = new Regex(matchstr).Match(gi.ToString());
                if (!match.Success)
                {
                    gi = 0;
                }
                this.SetToolBarButtonBoolProp("GraphToolBar", matchstr, "Enabled");
                this.SetToolBarButtonBoolProp("GraphToolBar", "[" + gi.ToString() + "]", "Pushed");
                resulth["OutputGraphType"] = gi.ToString();
                // crossci stays null when there are no Y columns. The branches below that read it
                // are reached only with a Y column, since scatter is allowed only when Y columns
                // exist.
                ColumnInfo sumupci = this.AnaDataColumns[selectedIndex];
                ColumnInfo crossci = null;
                if (xrci >= 0)
                {
                    crossci = this.AnaDataColumns[xrci];
                }
                string vMSUtilType = sumupci.VMSUtilType;
                string maxValue = sumupci.MaxValue;
                string minValue = sumupci.MinValue;
                PrettyJudge judge = new PrettyJudge();
                string colFileSuffix = "";
                // For a column PrettyJudge treats as binnable, GoptToolBar button 0 is the
                // histogram toggle. A graph-toolbar click or input change to scatter or index with
                // a single X column turns it off. Any other graph-toolbar click turns it on, and
                // other callers keep the requested ga.xhist. The toggle is disabled for scatter
                // only. When it is on, X is read from the ".hist" files and handled as a String
                // column.
                if (judge.IsPrettyTarget(vMSUtilType, maxValue, minValue))
                {
                    if (((caller == "GraphToolBar_ButtonClick") || (caller == "InputChanged") || inputChanged) && ((gi == 4) || (gi == 5)) && onlySumup)
                    {
                        this.SetToolBarButtonBoolProp("GoptToolBar", "[0]", "Pushed", false, false);
                        ga.xhist = false;
                    }
                    else if (caller == "GraphToolBar_ButtonClick")
                    {
                        this.SetToolBarButtonBoolProp("GoptToolBar", "[0]", "Pushed", true, false);
                        ga.xhist = true;
                    }
                    if (gi != 4)
                    {
                        this.SetToolBarButtonBoolProp("GoptToolBar", "[0]", "Enabled", true, false);
                    }
                    else
                    {
                        this.SetToolBarButtonBoolProp("GoptToolBar", "[0]", "Enabled", false, false);
                    }
                    if (ga.xhist && (gi != 4))
                    {
                        colFileSuffix = ".hist";
                        vMSUtilType = "String";
                    }
                }
                else
                {
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[0]", "Enabled", false, false);
                }
                // sumupHists holds the file suffix of each fixed sumup column. crossHists and the
                // two sort-info arrays are sized one larger than the fixed lists, with one slot
                // per column in index-list order.
                Hashtable paramht = null;
                ColumnInfo xci = null;
                ColumnInfo yci = null;
                string[] sumupHists = new string[modifiedSumupFixIndices.Length];
                string[] crossHists = new string[modifiedCrossFixIndices.Length + 1];
                ControllerSortInfo[] sumupSortInfos = new ControllerSortInfo[modifiedSumupFixIndices.Length + 1];
                ControllerSortInfo[] crossSortInfos = new ControllerSortInfo[modifiedCrossFixIndices.Length + 1];
                // Only the selected column honours the histogram toggle (unhist is true when
                // colFileSuffix is empty). Fixed columns are always sorted with unhist false, so
                // binnable ones use their ".hist" files. MakeColumnArgs reverses both lists, so
                // modifiedSumupIndices[j] for j ≥ 1 equals modifiedSumupFixIndices[j - 1]. That is
                // why its suffix lands in sumupHists[j - 1].
                for (int j = 0; j < modifiedSumupIndices.Length; j++)
                {
                    if (j == 0)
                    {
                        asr = this.GetSortedColumns(modifiedSumupIndices[j], colFileSuffix == "", -1, -1);
                    }
                    else
                    {
                        asr = this.GetSortedColumns(modifiedSumupIndices[j], false, -1, -1);
                    }
                    sumupSortInfos[j] = asr;
                    if (asr == null)
                    {
                        resulth["ErrorMessage"] = "集計処理に失敗しました";
                        resulth["Return"] = "3";
                        return;
                    }
                    if (j > 0)
                    {
                        sumupHists[j - 1] = asr.Hist;
                    }
                }
                // SetSumupParam builds the Sumup1 parameters and the file-name bodies (FNBody and
                // related keys). With Y columns, SetCrossParam replaces them with Cross1
                // parameters, and later steps read paramht either way.
                paramht = VCUtil.SetSumupParam(selectedIndex, modifiedSumupFixIndices, colFileSuffix, sumupHists, this.AnaDataColumns, ga.make_input);
                // The cross layout is fixed to the matrix form. It appears in the Cross1 output
                // file names and is passed to ReadCSV as rtype, so the list-mode branches of
                // ReloadCSV are not taken from here.
                string crosstype = "マトリックス";
                if (xrci >= 0)
                {
                    for (int k = 0; k < modifiedCrossIndices.Length; k++)
                    {
                        asr = this.GetSortedColumns(modifiedCrossIndices[k], false, -1, -1);
                        crossSortInfos[k] = asr;
                        if (asr == null)
                        {
                            resulth["ErrorMessage"] = "集計処理に失敗しました";
                            resulth["Return"] = "4";
                            return;
                        }
                        crossHists[k] = asr.Hist;
                    }
                    paramht = VCUtil.SetCrossParam(selectedIndex, modifiedSumupFixIndices, colFileSuffix, sumupHists, modifiedCrossIndices, crossHists, crosstype, this.AnaDataColumns, ga.make_input);
                }
                string fNBody = (string)paramht["FNBody"];
                if ((fNBody == null) || (fNBody == ""))
                {
                    resulth["ErrorMessage"] = "ファイルの確定に失敗しました。";
                    resulth["Return"] = "5";
                    return;
                }
                // Scatter and index graphs of a single IntStrNA column read the "-numeric" variant
                // of its input VDT.
                string numericSuffix = "";
                if (((gi == 4) || (gi == 5)) && (sumupci.VMSUtilType == "IntStrNA"))
                {
                    if (onlySumup)
                    {
                        numericSuffix = "-numeric";
                    }
                }
                string inputVDTDir = Path.Combine(this.nodedir, "VMSSplit");
                // For example, ColFileName "age" with the histogram on gives
                // VMSSplit\input-age.hist.vdt and inputX-age.hist.vdt. The inputX name is the
                // target for the category-to-position version made later for scatter or index.
                string inputVDTName = "input-" + sumupci.ColFileName + colFileSuffix + numericSuffix + ".vdt";
                string inputXVDTName = "inputX-" + sumupci.ColFileName + colFileSuffix + numericSuffix + ".vdt";
                string inputVDTFile = Path.Combine(inputVDTDir, inputVDTName);
                string inputXVDTFile = Path.Combine(inputVDTDir, inputXVDTName);
                string input2VDTName = "";
                string input2VDTFile = "";
                string inputX2VDTName = "";
                string inputX2VDTFile = "";
                string useSuffix = "";
                // For scatter, the second input is the Y data. A single Y column uses its own VDT
                // ("-numeric" for IntStrNA), while several Y columns are first combined into
                // input-<FNBodyY>.vdt by MakeCombinationInputVDT. For the index graph, the second
                // input is the generated Index column.
                if (gi == 4)
                {
                    if (otherx)
                    {
                        if (crossci.VMSUtilType == "IntStrNA")
                        {
                            useSuffix = "-numeric";
                        }
                        input2VDTName = "input-" + crossci.ColFileName + useSuffix + ".vdt";
                        input2VDTFile = Path.Combine(inputVDTDir, input2VDTName);
                        inputX2VDTName = "inputX-" + crossci.ColFileName + useSuffix + ".vdt";
                        inputX2VDTFile = Path.Combine(inputVDTDir, inputX2VDTName);
                    }
                    else
                    {
                        string fNBodyY = (string)paramht["FNBodyY"];
                        input2VDTName = "input-" + fNBodyY + ".vdt";
                        input2VDTFile = Path.Combine(inputVDTDir, input2VDTName);
                        inputX2VDTName = "inputX-" + fNBodyY + ".vdt";
                        inputX2VDTFile = Path.Combine(inputVDTDir, inputX2VDTName);
                        // The combination overload treats the first Y index as the main column and
                        // the others as fixed ones, each with its histogram suffix from
                        // crossHists.
                        if (!this.MakeCombinationInputVDT(modifiedCrossIndices, crossHists, this.AnaDataColumns, input2VDTFile))
                        {
                            resulth["ErrorMessage"] = "組み合わせ集計に失敗しました。";
                            resulth["Return"] = "6";
                            return;
                        }
                    }
                }
                else if (gi == 5)
                {
                    input2VDTName = "input-Index.vdt";
                    input2VDTFile = Path.Combine(inputVDTDir, input2VDTName);
                    inputX2VDTName = "inputX-Index.vdt";
                    inputX2VDTFile = Path.Combine(inputVDTDir, inputX2VDTName);
                }
                string xColName = (string)paramht["XColName"];
                string yColName = (string)paramht["YColName"];
                // xci describes the X side. A single sumup column uses its own ColumnInfo. A
                // combination gets a synthetic ColumnInfo cached in XYColumnh by combined name, so
                // its sort and complete choices last between calls in this session, and its Combi
                // definition is written once, when first created.
                if (onlySumup)
                {
                    xci = this.AnaDataColumns[modifiedSumupIndices[0]];
                }
                else if (this.XYColumnh.ContainsKey(xColName))
                {
                    xci = (ColumnInfo)this.XYColumnh[xColName];
                }
                else
                {
                    xci = new ColumnInfo();
                    xci.ColName = xColName;
                    xci.ColFileName = (string)paramht["FNBody"];
                    this.XYColumnh[xColName] = xci;
                    xci.LastModifiedTime = DateTime.Now.ToString();
                    CombiColumnInfo combiInfo = new CombiColumnInfo();
                    combiInfo.ColName = (string)paramht["CombiColName"];
                    combiInfo.Attr = (string)paramht["CombiAttr"];
                    combiInfo.AttrCol = (string)paramht["CombiAttrCol"];
                    combiInfo.AttrColSuffix = (string)paramht["CombiAttrColSuffix"];
                    combiInfo.AttrColFileName = (string)paramht["CombiAttrColFileName"];
                    combiInfo.ColFileName = (string)paramht["CombiColFileName"];
                    // The definition file is named from CombiColFileName, so a name body such as
                    // "a-b" would give Combi\Combi-a-b.txt.
                    string combiName = "Combi-" + combiInfo.ColFileName + ".txt";
                    string outfilename = Path.Combine(combiDir, combiName);
                    combiInfo.ToFile(outfilename);
                }
                // The Y side follows the same rule as X: one Y column uses its own description,
                // and a combination gets a cached synthetic one whose Combi definition is written
                // when first created.
                if (xrci >= 0)
                {
                    if (otherx)
                    {
                        yci = this.AnaDataColumns[modifiedCrossIndices[0]];
                    }
                    else if (this.XYColumnh.ContainsKey(yColName))
                    {
                        yci = (ColumnInfo)this.XYColumnh[yColName];
                    }
                    else
                    {
                        yci = new ColumnInfo();
                        yci.ColName = yColName;
                        yci.ColFileName = (string)paramht["FNBodyY"];
                        yci.LastModifiedTime = DateTime.Now.ToString();
                        this.XYColumnh[yColName] = yci;
                        CombiColumnInfo yCombiInfo = new CombiColumnInfo();
                        yCombiInfo.ColName = (string)paramht["YCombiColName"];
                        yCombiInfo.Attr = (string)paramht["YCombiAttr"];
                        yCombiInfo.AttrCol = (string)paramht["YCombiAttrCol"];
                        yCombiInfo.AttrColSuffix = (string)paramht["YCombiAttrColSuffix"];
                        yCombiInfo.AttrColFileName = (string)paramht["YCombiAttrColFileName"];
                        yCombiInfo.ColFileName = (string)paramht["YCombiColFileName"];
                        string yCombiName = "Combi-" + yCombiInfo.ColFileName + ".txt";
                        string yCombiFile = Path.Combine(combiDir, yCombiName);
                        yCombiInfo.ToFile(yCombiFile);
                    }
                }
                // For example, FNBody "age" gives nodedir\Sumup1\Sumup1-age.csv and the filtered
                // copy Sumup1X-age.csv. With Y columns, the names become
                // Cross1\Cross1-マトリックス-<FNBody>.csv and Cross1X-マトリックス-<FNBody>.csv.
                string outputCSVName = "Sumup1-" + fNBody + ".csv";
                string outputXCSVName = "Sumup1X-" + fNBody + ".csv";
                string inputName = "input-" + fNBody + ".vdt";
                string inputVDT = "";
                if (xrci >= 0)
                {
                    fNBody = (string)paramht["FNBody"];
                    if (fNBody == null)
                    {
                        fNBody = "";
                    }
                    outputCSVName = "Cross1-" + crosstype + "-" + fNBody + ".csv";
                    outputXCSVName = "Cross1X-" + crosstype + "-" + fNBody + ".csv";
                    inputName = "input-" + fNBody + ".vdt";
                }
                string outputCSVDir = Path.Combine(this.nodedir, "Sumup1");
                if (xrci >= 0)
                {
                    outputCSVDir = Path.Combine(this.nodedir, "Cross1");
                }
                string outputCSVFile = Path.Combine(outputCSVDir, outputCSVName);
                string outputXCSVFile = Path.Combine(outputCSVDir, outputXCSVName);
                inputVDT = Path.Combine(inputVDTDir, inputName);
                // Reported as the input of the aggregation. ReloadCSV or ReloadCSV2 may later
                // replace it with a grouped or bound file.
                resulth["InputVDTFile"] = inputVDT;
                // Scatter and index draw from the input VDT itself, so the existence check below
                // is made against that file.
                if ((gi == 4) || (gi == 5))
                {
                    outputCSVFile = inputVDTFile;
                }
                FileInfo inputVDTInfo = new FileInfo(inputVDTFile);
                FileInfo outputCSVInfo = new FileInfo(outputCSVFile);
                // Without the input VDT nothing can be built; LoadInput or LoadInputVDT normally
                // creates it.
                if (!inputVDTInfo.Exists)
                {
                    resulth["ErrorMessage"] = "入力ファイルが存在しません。";
                    resulth["Return"] = "7";
                    return;
                }
                // The aggregate is rebuilt when it is missing or when the input is at least as
                // new, so equal timestamps also trigger a run. Scatter and index never aggregate,
                // and MakeInput always forces a run.
                bool needSumup = false;
                if (!outputCSVInfo.Exists)
                {
                    needSumup = true;
                }
                else if (inputVDTInfo.LastWriteTime >= outputCSVInfo.LastWriteTime)
                {
                    needSumup = true;
                }
                if ((gi == 4) || (gi == 5))
                {
                    needSumup = false;
                }
                if (ga.make_input != "")
                {
                    needSumup = true;
                }
                string vMSCommandName = "Sumup1";
                if (xrci >= 0)
                {
                    vMSCommandName = "Cross1";
                }
                int ret = 0;
                if (needSumup)
                {
                    // The same paramht that named the files is passed as the command's parameters,
                    // with vMSCommandName being Sumup1 or Cross1.
                    ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, vMSCommandName, paramht);
                    if (ret != 0)
                    {
                        this.statcheck.SendStatus("集計に失敗しました。");
                        resulth["ErrorMessage"] = "集計に失敗しました。";
                        resulth["Return"] = "8";
                        return;
                    }
                }
                // ret is nonzero only after a failed call, which has already returned above. So
                // this branch is not reached in the shown flow.
                if (ret != 0)
                {
                    resulth["ErrorMessage"] = "集計に失敗しました。";
                    resulth["Return"] = "9";
                    return;
                }
                // The file is checked again after the command, since a FileInfo object keeps the
                // state it read when first queried.
                outputCSVInfo = new FileInfo(outputCSVFile);
                if (!outputCSVInfo.Exists)
                {
                    resulth["ErrorMessage"] = "集計結果が存在しません。";
                    resulth["Return"] = "10";
                    return;
                }
                // An index graph over a combined X needs a combined input VDT. It is named from
                // FNBody, built by MakeCombinationInputVDT, and then replaces the single-column
                // input.
                if (!onlySumup && (gi == 5))
                {
                    inputVDTName = "input-" + fNBody + ".vdt";
                    inputVDTFile = Path.Combine(inputVDTDir, inputVDTName);
                    inputXVDTName = "inputX-" + fNBody + ".vdt";
                    inputXVDTFile = Path.Combine(inputVDTDir, inputXVDTName);
                    if (!this.MakeCombinationInputVDT(selectedIndex, modifiedSumupFixIndices, colFileSuffix, sumupHists, this.AnaDataColumns, inputVDTFile))
                    {
                        resulth["ErrorMessage"] = "組み合わせ作成に失敗しました。";
                        resulth["Return"] = "11";
                        return;
                    }
                    outputCSVFile = inputVDTFile;
                }
                // rows feeds the X label-width heuristic below. For bar, line, pie and bubble it
                // holds the distinct first-column values of the aggregate. For index it holds the
                // comma list of the last sort info computed above. For scatter it stays empty.
                string[] xValues = new string[0];
                string[] rows = new string[0];
                int rowCount = 0;
                if ((gi != 4) && (gi != 5))
                {
                    xValues = Func.PickupCSVColumn(outputCSVFile, 0);
                    rows = Func.StringUniq(xValues);
                    rowCount = rows.Length;
                }
                else if (gi == 5)
                {
                    string recommends = asr.Recommends;
                    xValues = recommends.Split(new char[] { ',' });
                    rows = xValues;
                    rowCount = rows.Length;
                }
                AttrSorter sorter = new AttrSorter();
                string useList = string.Join(",", rows);
                int completeNum = -1;
                AttrSorter.AttrSortResult sortResult = null;
                // The saved completion choice of the X column is the starting value. A non-numeric
                // saved value is ignored and leaves -1.
                if (xci.UsedComplete != "")
                {
                    try
                    {
                        completeNum = int.Parse(xci.UsedComplete);
                    }
                    catch (Exception)
                    {
                    }
                }
                // inputChanged is ga.input_changed. A call that is neither an input change nor a changed
                // input counts as a user action, so the toolbar values win over the saved ones.
                if ((((caller != "InputChanged") && !inputChanged) || (caller == "FlushControllerInfo")) || (caller == "sys_proc"))
                {
                    completeNum = ga.recommend;
                    if (caller == "CompleteToolBar_ButtonClick")
                    {
                        xci.UsedComplete = completeNum.ToString();
                        xci.LastModifiedTime = DateTime.Now.ToString();
                        saveColumnInfo = true;
                    }
                }
                if (caller == "CloseButton_Click")
                {
                    try
                    {
                        completeNum = int.Parse(xci.UsedComplete);
                    }
                    catch (Exception)
                    {
                    }
                }
                // Of the requested sort order, only the count orders 4 and 5 survive as a default,
                // and a saved UsedSort takes priority over it. For example, during an input
                // change, ga.sort 4 with UsedSort "2" gives 2, and with UsedSort empty it stays 4.
                int sortIndex = ga.sort;
                if ((sortIndex != 4) && (sortIndex != 5))
                {
                    sortIndex = -1;
                }
                if (xci.UsedSort != "")
                {
                    try
                    {
                        sortIndex = int.Parse(xci.UsedSort);
                    }
                    catch (Exception)
                    {
                    }
                }
                if ((((caller != "InputChanged") && !inputChanged) || (caller == "FlushControllerInfo")) || (caller == "sys_proc"))
                {
                    // On a user action the requested order wins. Only a SortToolBar click with
                    // order 0 to 3 is saved to the column, so count orders 4 and 5 are not
                    // persisted here.
                    sortIndex = ga.sort;
                    if ((sortIndex <= 3) && (caller == "SortToolBar_ButtonClick"))
                    {
                        xci.UsedSort = sortIndex.ToString();
                        xci.LastModifiedTime = DateTime.Now.ToString();
                        saveColumnInfo = true;
                    }
                }
                if (caller == "CloseButton_Click")
                {
                    try
                    {
                        sortIndex = int.Parse(xci.UsedSort);
                    }
                    catch (Exception)
                    {
                    }
                }
                // xkukuri first decides whether GoptToolBar button 4 is available: it is when there
                // are fixed sumup columns, or, for scatter, two or more cross columns. Then it is
                // reused as the X grouping switch (ga.xkukuri), passed on as !xkukuri to the sorters.
                bool xkukuri = true;
                if (modifiedSumupFixIndices.Length > 0)
                {
                    xkukuri = true;
                }
                else
                {
                    xkukuri = false;
                }
                if ((gi == 4) && (modifiedCrossIndices.Length == 1))
                {
                    xkukuri = false;
                }
                else if ((gi == 4) && (modifiedCrossIndices.Length >= 2))
                {
                    xkukuri = true;
                }
                this.SetToolBarButtonBoolProp("GoptToolBar", "[4]", "Enabled", xkukuri, false);
                if (ga.xkukuri && (modifiedSumupFixIndices.Length > 0))
                {
                    xkukuri = true;
                }
                else
                {
                    xkukuri = false;
                }
                if (gi == 4)
                {
                    if (ga.xkukuri && (modifiedCrossIndices.Length >= 2))
                    {
                        xkukuri = true;
                    }
                    else
                    {
                        xkukuri = false;
                    }
                }
                bool blabel = false;
                // GoptToolBar button 5 is offered for bar and bubble, but the label option only
                // takes effect for bubble.
                this.SetToolBarButtonBoolProp("GoptToolBar", "[5]", "Enabled", (gi == 3) || (gi == 0), false);
                if ((gi == 3) && ga.blabel)
                {
                    blabel = true;
                }
                string xRecommends = useList;
                if (onlySumup)
                {
                    // A single X column is ordered by GetSortedColumns with the current completion
                    // and sort. A combination uses the overload that builds combined keys from
                    // each column's sort info. Both return the order, the rule result, and the
                    // completion and sort index finally in effect, and the toolbars below reflect
                    // these.
                    asr = this.GetSortedColumns(selectedIndex, colFileSuffix == "", completeNum, sortIndex);
                    if (asr == null)
                    {
                        resulth["ErrorMessage"] = "集計に失敗しました。";
                        resulth["Return"] = "12";
                        return;
                    }
                    xRecommends = asr.Recommends;
                    sortResult = asr.Asr;
                    completeNum = asr.Recommend;
                    sortIndex = asr.SortIndex;
                }
                else if (!onlySumup)
                {
                    asr = this.GetSortedColumns(modifiedSumupIndices, xci, sumupSortInfos, completeNum, sortIndex, !xkukuri);
                    if (asr == null)
                    {
                        resulth["ErrorMessage"] = "集計に失敗しました。";
                        resulth["Return"] = "13";
                        return;
                    }
                    xRecommends = asr.Recommends;
                    sortResult = asr.Asr;
                    completeNum = asr.Recommend;
                    sortIndex = asr.SortIndex;
                }
                // When a rule was found, every sort button is enabled. Otherwise only buttons 2 to
                // 5 (string and count orders) are, and scatter and index disable all sort buttons
                // again.
                if ((sortResult != null) && sortResult.Found)
                {
                    this.SetToolBarButtonBoolProp("SortToolBar", @"\d", "Enabled");
                    this.SetToolBarButtonBoolProp("SortToolBar", "[" + sortIndex.ToString() + "]", "Pushed");
                }
                else
                {
                    this.SetToolBarButtonBoolProp("SortToolBar", "[2345]", "Enabled");
                    this.SetToolBarButtonBoolProp("SortToolBar", "[" + sortIndex.ToString() + "]", "Pushed");
                    if ((gi == 4) || (gi == 5))
                    {
                        this.SetToolBarButtonBoolProp("SortToolBar", @"\d", "Enabled", false, false);
                    }
                }
                // Completion buttons: for a single X column without Y, MakeCompleteToolBarSetting
                // turns the rule result into the enabled and pushed buttons, or only button 0 is
                // used when there is no result. Otherwise, a rule result gives the rule settings
                // for a single X column and only button 0 for a combination. Without a result,
                // completeNum 0 keeps button 0 and any other value disables and releases every
                // button. The index graph then disables them all.
                if (onlySumup && (xrci < 0))
                {
                    if (sortResult == null)
                    {
                        this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Enabled");
                        this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Pushed");
                    }
                    else
                    {
                        string[] completeSetting = VCUtil.MakeCompleteToolBarSetting(completeNum, sortResult.CompletedAttrs, sortResult.RecommendCompleteType);
                        this.SetToolBarButtonBoolProp("CompleteToolBar", completeSetting[0], "Enabled");
                        this.SetToolBarButtonBoolProp("CompleteToolBar", completeSetting[1], "Pushed");
                    }
                }
                else if (sortResult != null)
                {
                    if (!onlySumup)
                    {
                        this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Enabled");
                        this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Pushed");
                    }
                    else
                    {
                        string[] completeSetting = VCUtil.MakeCompleteToolBarSetting(completeNum, sortResult.CompletedAttrs, sortResult.RecommendCompleteType);
                        this.SetToolBarButtonBoolProp("CompleteToolBar", completeSetting[0], "Enabled");
                        this.SetToolBarButtonBoolProp("CompleteToolBar", completeSetting[1], "Pushed");
                    }
                }
                else if (completeNum == 0)
                {
                    this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Enabled");
                    this.SetToolBarButtonBoolProp("CompleteToolBar", "[0]", "Pushed");
                }
                else
                {
                    this.SetToolBarButtonBoolProp("CompleteToolBar", @"\d", "Enabled", false, false);
                    this.SetToolBarButtonBoolProp("CompleteToolBar", @"\d", "Pushed", false, false);
                }
                if (gi == 5)
                {
                    this.SetToolBarButtonBoolProp("CompleteToolBar", @"\d", "Enabled", false, false);
                }
                string yRecommends = "";
                ControllerSortInfo yAsr = null;
                // A single Y column is sorted on its own with its saved completion and sort.
                // Several Y columns go through the combination overload, whose last argument is
                // false except for scatter, where it follows !xkukuri.
                if ((xrci >= 0) && otherx)
                {
                    yAsr = this.GetSortedColumns(xrci, false, -1, -1);
                    if (yAsr == null)
                    {
                        resulth["ErrorMessage"] = "集計に失敗しました。";
                        resulth["Return"] = "14";
                        return;
                    }
                    yRecommends = yAsr.Recommends;
                }
                else if ((xrci >= 0) && !otherx)
                {
                    if (gi != 4)
                    {
                        yAsr = this.GetSortedColumns(modifiedCrossIndices, yci, crossSortInfos, -1, -1, false);
                    }
                    else
                    {
                        yAsr = this.GetSortedColumns(modifiedCrossIndices, yci, crossSortInfos, -1, -1, !xkukuri);
                    }
                    if (yAsr == null)
                    {
                        resulth["ErrorMessage"] = "集計に失敗しました。";
                        resulth["Return"] = "15";
                        return;
                    }
                    yRecommends = yAsr.Recommends;
                }
                int topX = ga.topx;
                int topY = ga.topy;
                int atleastNX = ga.mtx;
                int atleastNY = ga.mty;
                // Totals appear as "/N" labels, so 12 recommended X categories give "/12", and
                // "/-" means no count is known. Scatter uses the Count of the X and Y columns, and
                // index uses the Count of the Index column and of X. A non-numeric Count leaves
                // the total at 0, while the label still shows the raw text.
                string xTotalLabel = "/-";
                string yTotalLabel = "/-";
                int xTotal = 0;
                int yTotal = 0;
                if (((gi != 4) && (gi != 5)) && ((asr != null) && (asr.RecommendCount > 0)))
                {
                    xTotal = asr.RecommendCount;
                    xTotalLabel = "/" + asr.RecommendCount.ToString();
                }
                else if (gi == 4)
                {
                    try
                    {
                        xTotal = int.Parse(sumupci.Count);
                    }
                    catch (Exception)
                    {
                    }
                    xTotalLabel = "/" + sumupci.Count;
                }
                else if (gi == 5)
                {
                    try
                    {
                        xTotal = int.Parse(this.AnaDataColumns[0].Count);
                    }
                    catch (Exception)
                    {
                    }
                    xTotalLabel = "/" + this.AnaDataColumns[0].Count;
                }
                if (((((xrci >= 0) && (yAsr != null)) && (yAsr.RecommendCount > 0)) && (gi != 4)) && (gi != 5))
                {
                    yTotal = yAsr.RecommendCount;
                    yTotalLabel = "/" + yAsr.RecommendCount.ToString();
                }
                else if (gi == 4)
                {
                    try
                    {
                        yTotal = int.Parse(crossci.Count);
                    }
                    catch (Exception)
                    {
                    }
                    yTotalLabel = "/" + crossci.Count;
                }
                else if (gi == 5)
                {
                    try
                    {
                        yTotal = int.Parse(sumupci.Count);
                    }
                    catch (Exception)
                    {
                    }
                    yTotalLabel = "/" + sumupci.Count;
                }
                resulth["OutputXTotalLabel"] = xTotalLabel;
                resulth["OutputYTotalLabel"] = yTotalLabel;
                // Count filters apply only to aggregated graphs. The X filter is always offered
                // there, and the Y filter only when a Y sort result with at least one category
                // exists.
                if ((gi != 4) && (gi != 5))
                {
                    this.SetToolBarButtonBoolProp("XCountToolBar", "[0]", "Enabled", true, false);
                }
                else
                {
                    this.SetToolBarButtonBoolProp("XCountToolBar", "[0]", "Enabled", false, false);
                }
                if (((((xrci >= 0) && (yAsr != null)) && (yAsr.RecommendCount > 0)) && (gi != 4)) && (gi != 5))
                {
                    this.SetToolBarButtonBoolProp("YCountToolBar", "[0]", "Enabled", true, false);
                }
                else
                {
                    this.SetToolBarButtonBoolProp("YCountToolBar", "[0]", "Enabled", false, false);
                }
                string pat = "";
                string[] sonotaNames = null;
                // OtherValues is a comma list handed to SortSonotaN. An empty value leaves
                // sonotaNames null.
                if (ga.sonota != "")
                {
                    pat = ga.sonota;
                    if (pat == null)
                    {
                        pat = "";
                    }
                    if (pat != "")
                    {
                        sonotaNames = pat.Split(new char[] { ',' });
                    }
                }
                bool gotResult = true;
                string[] sumupNames = null;
                string[] sourceArray = null;
                string countRecommends = "";
                string[] outSumNames = null;
                string[] sumNames = null;
                int xMatchCount = -1;
                int yMatchCount = -1;
                string[] outCrossNames = null;
                string[] crossNames = null;
                // For aggregated graphs, the aggregate lines are reordered by the X order and
                // filtered by the X count setting. With Y columns they are transposed so the same
                // is done for Y, then transposed back and written to the X file. gotResult turns
                // false only when the aggregate cannot be read or the X file cannot be written.
                if ((gi != 4) && (gi != 5))
                {
                    string[] source = Func.File2Line(outputCSVFile);
                    sumupNames = new string[] { xRecommends };
                    if (source == null)
                    {
                        gotResult = false;
                    }
                    if (gotResult)
                    {
                        // sumonly is passed to every X filter. It is ga.otherx (a trailing comma
                        // in CountX), and it is forced on when names are rewritten by
                        // MakeWithIndex or MakeSameFigure.
                        bool sumonly = ga.otherx;
                        if (ga.make_with_index)
                        {
                            sumonly = true;
                        }
                        if (ga.make_same_figure)
                        {
                            sumonly = true;
                        }
                        source = sorter.SortRowAttrSumup(source, sumupNames, 1, !xkukuri);
                        // sumNames keeps the names as sorted, while outSumNames holds the names to
                        // display. Both go to ReloadCSV for X grouping.
                        sumNames = Func.PickupCSVColumn(source, 0);
                        if (ga.make_with_index)
                        {
                            outSumNames = Func.MakeWithIndex(sumNames);
                        }
                        else if (ga.make_same_figure)
                        {
                            outSumNames = Func.MakeSameFigure(sumNames, sumupci.MaxValue, sumupci.SortPrefix, sumupci.SortSuffix);
                        }
                        else
                        {
                            outSumNames = Func.PickupCSVColumn(source, 0);
                        }
                        // ctypex comes from the CountX text in MakeGraphArgs. When none is set
                        // (e.g. "すべて"), every row is kept. xMatchCount receives the number of
                        // matches and is reported as OutputXMatchCount.
                        if (ga.ctypex == "Top")
                        {
                            // Top is the only filter given a ranking list:
                            // asr.MuchOrderRecommends, built by count in GetSortedColumns.
                            source = sorter.TopN(topX, source, asr.MuchOrderRecommends, 1, sumonly, outSumNames, out xMatchCount);
                        }
                        else if (ga.ctypex == "件以上")
                        {
                            source = sorter.MoreThanN(atleastNX, source, 1, sumonly, outSumNames, out xMatchCount);
                        }
                        else if (ga.ctypex == "Match")
                        {
                            source = sorter.MatchN(ga.matchx, source, 1, sumonly, outSumNames, out xMatchCount);
                        }
                        else if (ga.ctypex == "FromTo")
                        {
                            source = sorter.FromToN(ga.fromx, ga.tox, source, 1, sumonly, outSumNames, out xMatchCount);
                        }
                        // Pie drops rows whose count is 0 after filtering.
                        if (gi == 2)
                        {
                            source = Func.RemoveCount0(source);
                        }
                        string[] xNames = Func.PickupCSVColumn(source, 0);
                        // The longest X label among the remaining rows, reported as at least 1.
                        int val = Func.GetMaxLength(xNames);
                        if (val == 0)
                        {
                            val = 1;
                        }
                        resulth["OutputXMaxLength"] = val.ToString();
                        if (xrci >= 0)
                        {
                            // After transposing, each row is one Y category whose name starts with
                            // yColName and a dot. The Y order therefore gets the same prefix
                            // before sorting and filtering, and the prefix is removed from the
                            // collected names afterwards.
                            source = Func.TransCSV(source);
                            string colname = VCUtil.ChangeStringStart(yRecommends, yColName + ".");
                            source = sorter.SortRowAttrSumup(source, new string[] { colname }, sumupNames.Length, !xkukuri);
                            string otherString = VCUtil.ChangeStringStart(yAsr.MuchOrderRecommends, yColName + ".");
                            crossNames = Func.PickupCSVColumn(source, 0);
                            outCrossNames = Func.PickupCSVColumn(source, 0);
                            if (ga.ctypey == "Top")
                            {
                                source = sorter.TopN(topY, source, otherString, 1, ga.othery, outCrossNames, out yMatchCount);
                            }
                            else if (ga.ctypey == "件以上")
                            {
                                source = sorter.MoreThanN(atleastNY, source, 1, ga.othery, outCrossNames, out yMatchCount);
                            }
                            else if (ga.ctypey == "Match")
                            {
                                source = sorter.MatchN(ga.matchy, source, 1, ga.othery, outCrossNames, out yMatchCount);
                            }
                            else if (ga.ctypey == "FromTo")
                            {
                                source = sorter.FromToN(ga.fromy, ga.toy, source, 1, ga.othery, outCrossNames, out yMatchCount);
                            }
                            string yPrefix = yColName + ".";
                            string[] yNames = Func.PickupCSVColumn(source, 0);
                            int yMaxLength = Func.GetMaxLength(yNames);
                            if (yMaxLength == 0)
                            {
                                yMaxLength = 1;
                            }
                            // The legend width keeps the full prefixed length, while the Y width
                            // drops the prefix when the name is longer. For example, prefix "sex."
                            // and longest name "sex.Female" give a Y width of 6 and an L width of
                            // 10.
                            int lMaxLength = yMaxLength;
                            if (yMaxLength > yPrefix.Length)
                            {
                                yMaxLength -= yPrefix.Length;
                            }
                            resulth["OutputYMaxLength"] = yMaxLength.ToString();
                            resulth["OutputLMaxLength"] = lMaxLength.ToString();
                            source = Func.TransCSV(source);
                            VCUtil.RemoveStringStart(crossNames, yColName + ".");
                            VCUtil.RemoveStringStart(outCrossNames, yColName + ".");
                            // With a count order, SortByCount ranks the data after it is
                            // transposed back and SortSonotaN repositions the OtherValues names.
                            // The resulting comma list is then used as the order for one more
                            // SortRowAttrSumup pass.
                            if ((sortIndex == 4) || (sortIndex == 5))
                            {
                                sourceArray = sorter.SortByCount(source, true, sortIndex == 4);
                                sourceArray = sorter.SortSonotaN(modifiedSumupIndices.Length, sourceArray, sonotaNames);
                                countRecommends = string.Join(",", sourceArray);
                                string[] countSumupNames = new string[1];
                                countSumupNames[0] = countRecommends;
                                source = sorter.SortRowAttrSumup(source, countSumupNames, 1, !xkukuri);
                            }
                        }
                    }
                    // The X file is written even when the filters left no data rows.
                    gotResult = Func.Line2File(source, outputXCSVFile);
                }
                else if (gi == 300)
                {
                    if (xrci >= 0)
                    {
                        string[] source = Func.File2Line(outputCSVFile);
                        if (source != null)
                        {
                            string[] yOrder = yRecommends.Split(new char[] { ',' });
                            Array.Reverse(yOrder);
                            yRecommends = string.Join(",", yOrder);
                            source = sorter.SortRowAttrSumup(source, new string[] { xRecommends, yRecommends }, 1, !xkukuri);
                            gotResult = Func.Line2File(source, outputXCSVFile);
                        }
                    }
                    else
                    {
                        gotResult = sorter.SortRowAttrSumup(outputCSVFile, outputXCSVFile, xRecommends, true);
                    }
                }
                else
                {
                    // Scatter and index use the input VDT directly as the X file.
                    outputXCSVFile = outputCSVFile;
                }
                if (!gotResult)
                {
                    resulth["ErrorMessage"] = "集計結果の取得に失敗しました。";
                    resulth["Return"] = "16";
                    return;
                }
                // Scatter: a non-numeric single Y, or any combined Y, is turned into "X" files in
                // which each category is mapped through the recommended order yRecommends, so that
                // categories can be plotted as positions.
                if (gi == 4)
                {
                    if ((otherx && !VCUtil.IsNumericColumn(crossci)) || (modifiedCrossIndices.Length >= 2))
                    {
                        VCUtil.MakeInputXVDT(inputVDTFile, inputXVDTFile, input2VDTFile, inputX2VDTFile, yRecommends);
                        // Both inputs now point at the mapped X files, so ReloadCSV2 binds the
                        // position versions rather than the raw categories.
                        inputVDTFile = inputXVDTFile;
                        input2VDTFile = inputX2VDTFile;
                        int val = Func.GetMaxLength(yRecommends);
                        if (val == 0)
                        {
                            val = 1;
                        }
                        resulth["OutputYMaxLength"] = val.ToString();
                    }
                }
                else if (gi == 5)
                {
                    // Index: a non-numeric X, an X shown as histogram bins, or a combined X is
                    // mapped the same way through its recommended order xRecommends.
                    if ((onlySumup && !VCUtil.IsNumericColumn(sumupci)) || ((onlySumup && VCUtil.IsNumericColumn(sumupci) && (colFileSuffix != "")) || (modifiedSumupIndices.Length >= 2)))
                    {
                        VCUtil.MakeInputXVDT(input2VDTFile, inputX2VDTFile, inputVDTFile, inputXVDTFile, xRecommends);
                        inputVDTFile = inputXVDTFile;
                        input2VDTFile = inputX2VDTFile;
                        int val = Func.GetMaxLength(xRecommends);
                        if (val == 0)
                        {
                            val = 1;
                        }
                        resulth["OutputXMaxLength"] = val.ToString();
                    }
                }
                // The match counts stay -1 unless a count filter ran.
                resulth["OutputXMatchCount"] = xMatchCount.ToString();
                resulth["OutputYMatchCount"] = yMatchCount.ToString();
                // The first column is always passed as "D". ch becomes "S" for the second column
                // when the scatter Y or the index X is non-numeric, histogram-binned or combined.
                char ch = 'D';
                bool reloaded = true;
                // Aggregated graphs go through ReadCSV, with grouping switched on by ga.otherx and
                // ga.othery. Scatter binds its X and Y inputs through ReloadCSV2, and index binds
                // Index first and X second.
                if ((gi != 4) && (gi != 5))
                {
                    reloaded = this.ReadCSV(outputXCSVFile, crosstype, vMSCommandName, blabel, resulth, ga, paramht, sumupci, sumNames, outSumNames, crossNames, outCrossNames, ga.dsuffix, ga.otherx, ga.othery);
                }
                else if (gi == 4)
                {
                    if (!VCUtil.IsNumericColumn(crossci))
                    {
                        ch = 'S';
                    }
                    if (!otherx)
                    {
                        ch = 'S';
                    }
                    if (otherx)
                    {
                        yColName = crossci.ColName;
                    }
                    reloaded = this.ReloadCSV2(inputVDTFile, input2VDTFile, "", "D", ch.ToString(), xColName, yColName, resulth, ga.dsuffix);
                }
                else if (gi == 5)
                {
                    if (!VCUtil.IsNumericColumn(sumupci) || (colFileSuffix != ""))
                    {
                        ch = 'S';
                    }
                    if (!onlySumup)
                    {
                        ch = 'S';
                    }
                    reloaded = this.ReloadCSV2(input2VDTFile, inputVDTFile, "", "D", ch.ToString(), "Index", xColName, resulth, ga.dsuffix);
                }
                else
                {
                    reloaded = false;
                }
                // Bubble, scatter and index always get the slow-graph note. Other types get it
                // when MayBeLateGraph sees 50 or more X or Y categories.
                if (reloaded)
                {
                    string message = "グラフ用データを作成しました。";
                    if (gi >= 3)
                    {
                        message = message + "グラフ出力に時間がかかる場合があります。";
                    }
                    else if (this.MayBeLateGraph(xTotal, yTotal, gi))
                    {
                        message = message + "グラフ出力に時間がかかる場合があります。";
                    }
                    this.statcheck.SendStatus(message);
                }
                else
                {
                    this.statcheck.SendStatus("グラフ用データ作成に失敗しました。");
                    resulth["ErrorMessage"] = "グラフ用データ作成に失敗しました。";
                    resulth["Return"] = "17";
                }
                // GoptToolBar button 3 and the horizontal-bar option belong to bar only.
                this.SetToolBarButtonBoolProp("GoptToolBar", "[3]", "Enabled", gi == 0, false);
                if (gi == 0)
                {
                    barYoko = ga.bar_yoko;
                }
                // Axis index from the X label lengths, 0 when there are no rows. A longest label
                // over 8 gives 3, and over 4 gives 1; labels over 2 with more than 7 rows give 3.
                // For example, two labels of 5 characters give 1, and ten labels of 3 give 3. Y
                // columns with a combined X force 3. A saved UsedXAxis then overrides these,
                // horizontal bars use 0, and on a user action a nonnegative ga.xaxis wins.
                int axisIndex = 0;
                int maxLength = 0;
                if ((gi != 4) && (gi != 5))
                {
                    for (int n = 0; n < rowCount; n++)
                    {
                        maxLength = Math.Max(maxLength, rows[n].Length);
                    }
                }
                if (maxLength > 8)
                {
                    axisIndex = 3;
                }
                else if (maxLength > 4)
                {
                    axisIndex = 1;
                }
                if ((maxLength > 2) && (rowCount > 7))
                {
                    axisIndex = 3;
                }
                if ((xrci >= 0) && (modifiedSumupFixIndices.Length > 0))
                {
                    axisIndex = 3;
                }
                if (xci.UsedXAxis != "")
                {
                    try
                    {
                        axisIndex = int.Parse(xci.UsedXAxis);
                    }
                    catch (Exception)
                    {
                    }
                }
                // Recorded before the horizontal-bar and user overrides are applied.
                this.last_xaxis = axisIndex;
                if (gi == 0)
                {
                    if (barYoko)
                    {
                        axisIndex = 0;
                    }
                }
                if ((((caller != "InputChanged") && !inputChanged) || (caller == "sys_proc")) && (ga.xaxis >= 0))
                {
                    axisIndex = ga.xaxis;
                }
                // Net effect: the cross options are available only with Y columns and a bar, line
                // or pie graph.
                bool crossOptEnabled = false;
                if (xrci >= 0)
                {
                    crossOptEnabled = true;
                }
                if (gi == 5)
                {
                    crossOptEnabled = false;
                }
                if (gi == 4)
                {
                    crossOptEnabled = false;
                }
                if (gi == 3)
                {
                    crossOptEnabled = false;
                }
                if (gi == 2)
                {
                    crossOptEnabled = false;
                }
                if ((gi == 2) && (xrci >= 0))
                {
                    crossOptEnabled = true;
                }
                // Bar enables GoptToolBar buttons 1 and 2 by that flag, line disables both, and
                // pie enables only button 1 by the flag. Other types disable both.
                if (gi == 0)
                {
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[12]", "Enabled", crossOptEnabled, false);
                }
                else if (gi == 1)
                {
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[1]", "Enabled", false, false);
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[2]", "Enabled", false, false);
                }
                else if (gi == 2)
                {
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[1]", "Enabled", crossOptEnabled, false);
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[2]", "Enabled", false, false);
                }
                else
                {
                    this.SetToolBarButtonBoolProp("GoptToolBar", "[12]", "Enabled", false, false);
                }
                // X axis buttons are enabled, with the chosen axis pushed, for bar, line and
                // bubble. They are disabled for horizontal bars, pie, scatter and index, and
                // horizontal bars report axis 0.
                if (gi == 0)
                {
                    this.SetToolBarButtonBoolProp("XToolBar", @"\d", "Enabled");
                }
                if (barYoko)
                {
                    this.SetToolBarButtonBoolProp("XToolBar", @"\d", "Enabled", false, false);
                }
                else if (((gi != 4) && (gi != 2)) && (gi != 5))
                {
                    this.SetToolBarButtonBoolProp("XToolBar", @"\d", "Enabled");
                    this.SetToolBarButtonBoolProp("XToolBar", "[" + axisIndex.ToString() + "]", "Pushed");
                }
                else
                {
                    this.SetToolBarButtonBoolProp("XToolBar", @"\d", "Enabled", false, false);
                }
                if (!barYoko)
                {
                    resulth["OutputXAxis"] = axisIndex.ToString();
                }
                else
                {
                    resulth["OutputXAxis"] = "0";
                }
                // Reached only when no early return happened.
                this.last_xci = xci;
                this.lastMakeColumn = newca;
                // Set by a completion or sort toolbar click, and writes the whole column table
                // back.
                if (saveColumnInfo)
                {
                    string columnInfoFile = Path.Combine(this.nodedir, "ColumnInfo.csv");
                    CSVParamFunc.WriteCSVFile(this.AnaDataColumns, columnInfoFile);
                }
            }
            finally
            {
                // Runs on every exit, including early and error returns. Each cached combined
                // column is appended to CombiColumnInfo.csv as its own one-row write.
                string combiColumnInfoFile = Path.Combine(this.nodedir, "CombiColumnInfo.csv");
                IDictionaryEnumerator enumerator = this.XYColumnh.GetEnumerator();
                ColumnInfo combici = null;
                ColumnInfo[] infoArray = new ColumnInfo[1];
                while (enumerator.MoveNext())
                {
                    string key = (string)enumerator.Key;
                    combici = (ColumnInfo)enumerator.Value;
                    infoArray[0] = combici;
                    CSVParamFunc.AppendCSVFile(infoArray, combiColumnInfoFile);
                }
                this.making_graph = false;
            }
        }

        /// <summary>
        /// Opens the sort-and-completion dialog for the columns in SumupX and SumupY. Column and
        /// graph arguments are parsed as in MakeData, and m_ga is updated. The dialog objects are
        /// created on first use and wired once, the controller is set up with the parsed columns,
        /// and the dialog is shown modally on top. After it closes, MakeGraph is "1" if the
        /// controller asks for a redraw and "0" otherwise. The method returns 0, or 1 or 2 for
        /// argument errors.
        /// </summary>
        public int SortCompToolBar_ButtonClick(Hashtable cmdinfo, Hashtable resulth)
        {
            string sumupx = (string)cmdinfo["SumupX"];
            string sumupy = (string)cmdinfo["SumupY"];
            ColumnArgs lastcis = new ColumnArgs();
            int num = this.MakeColumnArgs(sumupx, sumupy, lastcis);
            if (num != 0)
            {
                resulth["ErrorMessage"] = "SumupX SumupYの設定エラー";
                resulth["Return"] = "1";
                return 1;
            }
            GraphArgs ga = new GraphArgs();
            num = this.MakeGraphArgs(cmdinfo, ga);
            this.m_ga = ga;
            if (num != 0)
            {
                resulth["ErrorMessage"] = "設定エラー";
                resulth["Return"] = "2";
                return 2;
            }
            if (this.SCDlg == null)
            {
                this.SCDlg = new SortCompDlg();
            }
            if (this.SortCompControl == null)
            {
                this.SortCompControl = new SortCompControl1();
            }
            if (this.SCController == null)
            {
                this.SCController = new SortCompController2();
            }
            if (!this.scinitialize)
            {
                this.InitializeSortCompControl(this.SCDlg, this.SortCompControl, this.SCController, this);
                this.scinitialize = true;
            }
            this.SCController.Setup(lastcis);
            // The dialog title is replaced only when TMSSystemRoot is empty.
            if (this.sys.TMSSystemRoot == "")
            {
                this.SCDlg.Text = "配置と補間の設定";
            }
            this.SCDlg.TopMost = true;
            this.SCDlg.ShowDialog();
            if (this.SCController.make_graph)
            {
                resulth["MakeGraph"] = "1";
                return 0;
            }
            resulth["MakeGraph"] = "0";
            return 0;
        }

        /// <summary>
        /// When a rule result came from a user-defined rule (DefType "ユーザー設定"), that rule is put at
        /// the front of both the work-directory and the project rule files, keyed by SortName. A
        /// user-defined string rule is handled before the integer one, so at most one is saved.
        /// Returns true only if both writes succeed. A null result, or one from a library rule,
        /// returns true with nothing written.
        /// </summary>
        public bool SaveSortAttrSearchTime(AttrSorter.AttrSortResult asr)
        {
            SortAttrInfo sAInfo = null;
            SortAttrIntInfo sAIntInfo = null;
            int num = 0;
            string emergedir = "";
            string prjemergedir = "";
            if (asr == null)
            {
                return true;
            }
            sAInfo = asr.SAInfo;
            sAIntInfo = asr.SAIntInfo;
            if ((sAInfo != null) && (sAInfo.DefType == "ユーザー設定"))
            {
                emergedir = this.sys.VMSToolWorkDirectory + @"\UserSortAttr1.csv";
                prjemergedir = this.prjdir + @"\UserSortAttr2.csv";
                SortAttrInfo[] userSiary = new SortAttrInfo[1];
                userSiary[0] = sAInfo;
                if (CSVParamFunc.UnshiftCSVFile(userSiary, emergedir, "SortName"))
                {
                    num++;
                }
                SortAttrInfo[] prjSiary = new SortAttrInfo[1];
                prjSiary[0] = sAInfo;
                if (CSVParamFunc.UnshiftCSVFile(prjSiary, prjemergedir, "SortName"))
                {
                    num++;
                }
                return (num == 2);
            }
            if ((sAIntInfo != null) && (sAIntInfo.DefType == "ユーザー設定"))
            {
                emergedir = this.sys.VMSToolWorkDirectory + @"\UserSortAttrInt1.csv";
                prjemergedir = this.prjdir + @"\UserSortAttrInt2.csv";
                SortAttrIntInfo[] userSiary = new SortAttrIntInfo[1];
                userSiary[0] = sAIntInfo;
                if (CSVParamFunc.UnshiftCSVFile(userSiary, emergedir, "SortName"))
                {
                    num++;
                }
                SortAttrIntInfo[] prjSiary = new SortAttrIntInfo[1];
                prjSiary[0] = sAIntInfo;
                if (CSVParamFunc.UnshiftCSVFile(prjSiary, prjemergedir, "SortName"))
                {
                    num++;
                }
                return (num == 2);
            }
            return true;
        }

        /// <summary>
        /// Rebuilds SysSortAttr. The library table SortAttr.csv under the VMSToolLib folder is
        /// required, and its absence returns false. The user file in the work directory and the
        /// project file are optional and read as empty when missing. User and project rules are
        /// merged by SortName, sorted with SortAttrInfo as the comparer and reversed, then placed
        /// ahead of the library rules.
        /// </summary>
        public bool SetupSysSortAttr()
        {
            ParamLoader loader = new ParamLoader();
            SortAttrInfo[] siary = null;
            SortAttrInfo[] prjsortattrs = null;
            SortAttrInfo[] usersortattrs = null;
            SortAttrInfo[] siarys = null;
            SortAttrInfo info = new SortAttrInfo();
            siary = (SortAttrInfo[])loader.LoadCSVParams(this.sys.VMSToolLib + @"\SortAttr.csv", "VMSToolLib.Param.SortAttrInfo");
            if (siary == null)
            {
                return false;
            }
            string userSortAttrFile = this.sys.VMSToolWorkDirectory + @"\UserSortAttr1.csv";
            FileInfo userSortAttrInfo = new FileInfo(userSortAttrFile);
            if (userSortAttrInfo.Exists)
            {
                usersortattrs = (SortAttrInfo[])loader.LoadCSVParams(userSortAttrFile, "VMSToolLib.Param.SortAttrInfo");
            }
            if (usersortattrs == null)
            {
                usersortattrs = new SortAttrInfo[0];
            }
            string prjSortAttrFile = this.prjdir + @"\UserSortAttr2.csv";
            FileInfo prjSortAttrInfo = new FileInfo(prjSortAttrFile);
            if (prjSortAttrInfo.Exists)
            {
                prjsortattrs = (SortAttrInfo[])loader.LoadCSVParams(prjSortAttrFile, "VMSToolLib.Param.SortAttrInfo");
            }
            if (prjsortattrs == null)
            {
                prjsortattrs = new SortAttrInfo[0];
            }
            siarys = (SortAttrInfo[])CSVParamFunc.ParamMerge(usersortattrs, prjsortattrs, "SortName");
            Array.Sort(siarys, info);
            Array.Reverse(siarys);
            this.SysSortAttr = (SortAttrInfo[])CSVParamFunc.ParamAdd(siarys, siary);
            return true;
        }

        /// <summary>
        /// The same as SetupSysSortAttr for the integer rules in SortInt.csv, except that user and
        /// project rules are joined with ParamAdd instead of merged by SortName.
        /// </summary>
        public bool SetupSysSortAttrInt()
        {
            ParamLoader loader = new ParamLoader();
            SortAttrIntInfo[] siary = null;
            SortAttrIntInfo[] prjsortattrs = null;
            SortAttrIntInfo[] usersortattrs = null;
            SortAttrIntInfo[] siarys = null;
            SortAttrIntInfo info = new SortAttrIntInfo();
            siary = (SortAttrIntInfo[])loader.LoadCSVParams(this.sys.VMSToolLib + @"\SortInt.csv", "VMSToolLib.Param.SortAttrIntInfo");
            if (siary == null)
            {
                return false;
            }
            string userSortAttrFile = this.sys.VMSToolWorkDirectory + @"\UserSortAttrInt1.csv";
            FileInfo userSortAttrInfo = new FileInfo(userSortAttrFile);
            if (userSortAttrInfo.Exists)
            {
                usersortattrs = (SortAttrIntInfo[])loader.LoadCSVParams(userSortAttrFile, "VMSToolLib.Param.SortAttrIntInfo");
            }
            if (usersortattrs == null)
            {
                usersortattrs = new SortAttrIntInfo[0];
            }
            string prjSortAttrFile = this.prjdir + @"\UserSortAttrInt2.csv";
            FileInfo prjSortAttrInfo = new FileInfo(prjSortAttrFile);
            if (prjSortAttrInfo.Exists)
            {
                prjsortattrs = (SortAttrIntInfo[])loader.LoadCSVParams(prjSortAttrFile, "VMSToolLib.Param.SortAttrIntInfo");
            }
            if (prjsortattrs == null)
            {
                prjsortattrs = new SortAttrIntInfo[0];
            }
            siarys = (SortAttrIntInfo[])CSVParamFunc.ParamAdd(usersortattrs, prjsortattrs);
            Array.Sort(siarys, info);
            Array.Reverse(siarys);
            this.SysSortAttrInt = (SortAttrIntInfo[])CSVParamFunc.ParamAdd(siarys, siary);
            return true;
        }

        /// <summary>
        /// Derives every working path from prjdir, node and infodir, which must be set first. The
        /// VMSToolSystem instance is fetched only when none was assigned. The method creates
        /// outinfodir and loads both rule tables. It returns 0 on success and 1 on a folder or
        /// rule-table failure, in which case Initialized stays false.
        /// </summary>
        public int InitializeSystem()
        {
            if (this.sys == null)
            {
                this.sys = VMSToolSystem.GetVMSToolSystem();
            }
            this.nodedir = Path.Combine(this.prjdir, this.node);
            this.outinfodir = Path.Combine(this.infodir, "outinfo");
            try
            {
                Directory.CreateDirectory(this.outinfodir);
            }
            catch (Exception)
            {
                return 1;
            }
            this.outcsv = Path.Combine(this.infodir, "output.csv");
            this.outtype = Path.Combine(this.infodir, "output_type.csv");
            this.outlabel = Path.Combine(this.infodir, "output_label.csv");
            this.outrowcol = Path.Combine(this.infodir, "output_rc.csv");
            this.outtoolbar = Path.Combine(this.nodedir, "toolbar.csv");
            this.useddata = Path.Combine(this.infodir, "useddata.vdt");
            // Toolbar rows are only ever appended, so deleting the file here drops rows from
            // earlier sessions. File.Delete does nothing when the file is absent.
            File.Delete(this.outtoolbar);
            if (!this.SetupSysSortAttr())
            {
                return 1;
            }
            if (!this.SetupSysSortAttrInt())
            {
                return 1;
            }
            this.Initialized = true;
            return 0;
        }

        /// <summary>
        /// Applies a string rule chosen in the dialog to column sumi. The rule is put at the front
        /// of the user and project rule files and the tables are reloaded. If any of those steps
        /// fails, the rule is only prepended to the in-memory table. The column gets the rule name,
        /// sort 0, the completion index and the enable flag, and its cached lookup is cleared.
        /// ColumnInfo.csv is rewritten only if all earlier steps succeeded, and the method is true
        /// only when all four steps succeed.
        /// </summary>
        public bool UpdateSortComp(int sumi, SortAttrInfo sai, string senable)
        {
            ColumnInfo newci = this.AnaDataColumns[sumi];
            // The position in this list is the completion index, matching the positions of the
            // completion names in MakeGraphArgs. An empty or unknown range becomes "Range", index
            // 1, and "LeftRange", for example, gives UsedComplete "3".
            string[] completeranges = new string[] { "Exists", "Range", "ALL", "LeftRange", "RightRange" };
            string emergedir = this.sys.VMSToolWorkDirectory + @"\UserSortAttr1.csv";
            string prjemergedir = this.prjdir + @"\UserSortAttr2.csv";
            SortAttrInfo[] oldsai = this.SysSortAttr;
            int num = 0;
            SortAttrInfo[] userSiary = new SortAttrInfo[1];
            userSiary[0] = sai;
            if (CSVParamFunc.UnshiftCSVFile(userSiary, emergedir))
            {
                num++;
            }
            SortAttrInfo[] prjSiary = new SortAttrInfo[1];
            prjSiary[0] = sai;
            if (CSVParamFunc.UnshiftCSVFile(prjSiary, prjemergedir))
            {
                num++;
            }
            if ((num == 2) && this.SetupSysSortAttr())
            {
                num++;
            }
            if (num != 3)
            {
                SortAttrInfo[] siary = new SortAttrInfo[1];
                siary[0] = sai;
                this.SysSortAttr = (SortAttrInfo[])CSVParamFunc.ParamAdd(siary, oldsai);
            }
            string completerange = sai.SortCompleteRange;
            if ((completerange == null) || (completerange == ""))
            {
                completerange = "Range";
            }
            if (Array.IndexOf<string>(completeranges, completerange) < 0)
            {
                completerange = "Range";
            }
            int completeNum = Array.IndexOf<string>(completeranges, completerange);
            newci.SortName = sai.SortName;
            newci.UsedSort = "0";
            newci.UsedComplete = completeNum.ToString();
            newci.UserSortEnable = senable;
            // Clearing the slot makes the next GetSortedColumns call run RecommendInfo again with
            // the new rule.
            this.SortResults[sumi] = null;
            if (num == 3)
            {
                string path = Path.Combine(this.nodedir, "ColumnInfo.csv");
                if (CSVParamFunc.AppendCSVFile(this.AnaDataColumns, path, "ColName"))
                {
                    num++;
                }
            }
            return (num == 4);
        }

        /// <summary>
        /// Integer-rule counterpart of the method above. It updates the rule files, tables,
        /// completion index and cache in the same way, but leaves the column's UsedSort and
        /// UserSortEnable unchanged.
        /// </summary>
        public bool UpdateSortComp(int sumi, SortAttrIntInfo sai)
        {
            ColumnInfo newci = this.AnaDataColumns[sumi];
            string[] completeranges = new string[] { "Exists", "Range", "ALL", "LeftRange", "RightRange" };
            string emergedir = this.sys.VMSToolWorkDirectory + @"\UserSortAttrInt1.csv";
            string prjemergedir = this.prjdir + @"\UserSortAttrInt2.csv";
            SortAttrIntInfo[] oldsai = this.SysSortAttrInt;
            int num = 0;
            SortAttrIntInfo[] userSiary = new SortAttrIntInfo[1];
            userSiary[0] = sai;
            if (CSVParamFunc.UnshiftCSVFile(userSiary, emergedir))
            {
                num++;
            }
            SortAttrIntInfo[] prjSiary = new SortAttrIntInfo[1];
            prjSiary[0] = sai;
            if (CSVParamFunc.UnshiftCSVFile(prjSiary, prjemergedir))
            {
                num++;
            }
            if ((num == 2) && this.SetupSysSortAttrInt())
            {
                num++;
            }
            if (num != 3)
            {
                SortAttrIntInfo[] siary = new SortAttrIntInfo[1];
                siary[0] = sai;
                this.SysSortAttrInt = (SortAttrIntInfo[])CSVParamFunc.ParamAdd(siary, oldsai);
            }
            string completerange = sai.SortCompleteRange;
            if ((completerange == null) || (completerange == ""))
            {
                completerange = "Range";
            }
            if (Array.IndexOf<string>(completeranges, completerange) < 0)
            {
                completerange = "Range";
            }
            int completeNum = Array.IndexOf<string>(completeranges, completerange);
            newci.SortName = sai.SortName;
            newci.UsedComplete = completeNum.ToString();
            this.SortResults[sumi] = null;
            if (num == 3)
            {
                string path = Path.Combine(this.nodedir, "ColumnInfo.csv");
                if (CSVParamFunc.AppendCSVFile(this.AnaDataColumns, path, "ColName"))
                {
                    num++;
                }
            }
            return (num == 4);
        }

        /// <summary>
        /// Builds the input-side description of a column for display. A combined column (single
        /// false) is always output, typed as "文字列", and has no sort or options. A single column
        /// takes its type name from typeh, which gives null for a type code not in the table, and
        /// gets sort "自動" only when it is String. Empty min, max and count show "-". State follows
        /// Sumup1. Source is Attr, else "入力データ", and the Index column shows "自動生成".
        /// </summary>
        public OutColumnInfo MakeOutColInfoInput(ColumnInfo ci, bool single)
        {
            OutColumnInfo info = new OutColumnInfo();
            info.Output = ci.Origin;
            if (!single)
            {
                info.Output = "1";
            }
            info.ColName = ci.ColName;
            if (single)
            {
                info.ColType = (string)this.typeh[ci.VMSUtilType];
            }
            else
            {
                info.ColType = "文字列";
            }
            info.Sort = "-";
            if (single && (ci.VMSUtilType == "String"))
            {
                info.Sort = "自動";
            }
            if (!single)
            {
                info.Sort = "-";
            }
            info.MakeOption = "-";
            info.MakeOptionList = "-";
            // String and IntStrNA get "なし" first, but the next check resets String (as well as
            // Date and an empty type) to "-", so only a single IntStrNA column keeps it.
            if ((ci.VMSUtilType == "String") || (ci.VMSUtilType == "IntStrNA"))
            {
                if (single)
                {
                    info.MakeOption = "なし";
                    info.MakeOptionList = "なし";
                }
            }
            info.AddData = "なし";
            info.AddDataList = "なし";
            if (((ci.VMSUtilType == "String") || (ci.VMSUtilType == "Date")) || (ci.VMSUtilType == ""))
            {
                info.MakeOption = "-";
                info.MakeOptionList = "-";
            }
            if (!single)
            {
                info.MakeOption = "-";
                info.MakeOptionList = "-";
            }
            info.Others = "すべて";
            info.MinValue = ci.MinValue;
            if (info.MinValue == "")
            {
                info.MinValue = "-";
            }
            info.MaxValue = ci.MaxValue;
            if (info.MaxValue == "")
            {
                info.MaxValue = "-";
            }
            info.Count = ci.Count;
            if (info.Count == "")
            {
                info.Count = "-";
            }
            if (ci.Sumup1 == "1")
            {
                info.State = "集計済み";
            }
            else
            {
                info.State = "未集計";
            }
            if (ci.Attr != "")
            {
                info.Source = ci.Attr;
            }
            else
            {
                info.Source = "入力データ";
            }
            if (ci.ColName == "Index")
            {
                info.Source = "自動生成";
            }
            return info;
        }

        /// <summary>
        /// Writes the description as one "name=value" line per field, in the order given by
        /// GetColumnNames. Returns null when the file cannot be written.
        /// </summary>
        public OutColumnInfo MakeOutColInfoInput(ColumnInfo ci, string file, bool single)
        {
            OutColumnInfo oci = this.MakeOutColInfoInput(ci, single);
            if (oci == null)
            {
                return null;
            }
            string[] header = oci.GetColumnNames();
            string[] values = oci.ToValues();
            int num = header.Length;
            string[] wl = new string[num];
            string line = "";
            for (int i = 0; i < num; i++)
            {
                line = header[i] + "=" + values[i];
                wl[i] = line;
            }
            if (Func.Line2File(wl, file))
            {
                return oci;
            }
            return null;
        }

        /// <summary>
        /// Lays the graph-side values over an input description. Output becomes "1" once the column
        /// has been aggregated, Sort takes the rule type recorded at aggregation, and Others takes
        /// the saved count setting when there is one. The object is changed in place and returned.
        /// </summary>
        public OutColumnInfo MakeOutColInfoGraph(ColumnInfo ci, OutColumnInfo oci, bool single)
        {
            if (ci.Sumup1 == "1")
            {
                oci.Output = "1";
            }
            oci.Sort = ci.Sumup1Sort;
            if (ci.UsedCountX != "")
            {
                oci.Others = ci.UsedCountX;
            }
            return oci;
        }

        /// <summary>
        /// Uses the same file format as the input writer, starting from the input description with
        /// the graph values laid over it.
        /// </summary>
        public OutColumnInfo MakeOutColInfoGraph(ColumnInfo ci, string file, bool single)
        {
            OutColumnInfo oci = this.MakeOutColInfoInput(ci, single);
            if (oci == null)
            {
                return null;
            }
            this.MakeOutColInfoGraph(ci, oci, single);
            string[] header = oci.GetColumnNames();
            string[] values = oci.ToValues();
            int num = header.Length;
            string[] wl = new string[num];
            string line = "";
            for (int i = 0; i < num; i++)
            {
                line = header[i] + "=" + values[i];
                wl[i] = line;
            }
            if (Func.Line2File(wl, file))
            {
                return oci;
            }
            return null;
        }

        /// <summary>
        /// Writes one numbered file per column (0.txt, 1.txt, …) into the input and graph folders
        /// under outinfodir, plus a list.txt that starts with the count, and alli.csv and allg.csv
        /// holding every row. The return value is false when a per-column file or a list.txt could
        /// not be written. The alli.csv and allg.csv writes are not checked.
        /// </summary>
        public bool MakeOutColInfo(string inputdir, string graphdir)
        {
            string inputPath = Path.Combine(this.outinfodir, inputdir);
            try
            {
                Directory.CreateDirectory(inputPath);
            }
            catch (Exception)
            {
                return false;
            }
            string graphPath = Path.Combine(this.outinfodir, graphdir);
            try
            {
                Directory.CreateDirectory(graphPath);
            }
            catch (Exception)
            {
                return false;
            }
            ArrayList inputFiles = new ArrayList();
            ArrayList graphFiles = new ArrayList();
            ArrayList inputOcis = new ArrayList();
            ArrayList graphOcis = new ArrayList();
            int fileCount = 0;
            ColumnInfo[] anaDataColumns = this.AnaDataColumns;
            int colCount = anaDataColumns.Length;
            bool single = true;
            ColumnInfo ci = null;
            OutColumnInfo oci = null;
            string fileName = "";
            string file = "";
            bool result = true;
            // File numbers follow column positions, so column 2 writes 2.txt in both folders. A
            // column whose file fails is left out of list.txt and the CSV, but the counter still
            // advances, so the count at the head of list.txt is the number of columns.
            for (int i = 0; i < colCount; i++)
            {
                ci = anaDataColumns[i];
                fileName = fileCount.ToString() + ".txt";
                file = Path.Combine(inputPath, fileName);
                oci = this.MakeOutColInfoInput(ci, file, single);
                if (oci == null)
                {
                    result = false;
                }
                else
                {
                    inputOcis.Add(oci);
                    inputFiles.Add(file);
                }
                file = Path.Combine(graphPath, fileName);
                oci = this.MakeOutColInfoGraph(ci, file, single);
                if (oci == null)
                {
                    result = false;
                }
                else
                {
                    graphOcis.Add(oci);
                    graphFiles.Add(file);
                }
                fileCount++;
            }
            // For example, three columns give a list.txt that starts with "3", followed by the
            // full paths of the files written.
            inputFiles.Insert(0, fileCount.ToString());
            graphFiles.Insert(0, fileCount.ToString());
            fileName = "list.txt";
            file = Path.Combine(inputPath, fileName);
            result &= Func.Line2File((string[])inputFiles.ToArray(typeof(string)), file);
            file = Path.Combine(graphPath, fileName);
            result &= Func.Line2File((string[])graphFiles.ToArray(typeof(string)), file);
            fileName = "alli.csv";
            file = Path.Combine(inputPath, fileName);
            CSVParamFunc.WriteCSVFile((OutColumnInfo[])inputOcis.ToArray(typeof(OutColumnInfo)), file);
            fileName = "allg.csv";
            file = Path.Combine(graphPath, fileName);
            CSVParamFunc.WriteCSVFile((OutColumnInfo[])graphOcis.ToArray(typeof(OutColumnInfo)), file);
            return result;
        }

        /// <summary>
        /// Resolves a column name to its position in AnaDataColumns. MakeColumnArgs treats -1 as
        /// not found.
        /// </summary>
        protected int ColumnName2Index(string coln)
        {
            return VCUtil.ColumnName2Index(coln, this.AnaDataColumns);
        }

        /// <summary>
        /// Returns a regex character class of the graph indices allowed for the chosen columns, or
        /// "" when there is no sumup column or the cross list is null. With no Y, the single-X
        /// rules apply. With one X and one different Y, a numeric X allows all but index, and
        /// otherwise all but scatter and index are allowed. If X equals Y, the single-X rules
        /// apply. One numeric X with several Y allows all but index. Several X columns allow all
        /// but scatter and index.
        /// </summary>
        public string GetEnableGraph(int[] sumupi, int[] crossi)
        {
            if ((sumupi == null) || (sumupi.Length == 0))
            {
                return "";
            }
            if (crossi == null)
            {
                return "";
            }
            if (crossi.Length == 0)
            {
                return this.GetEnableGraph(sumupi);
            }
            if ((sumupi.Length == 1) && (crossi.Length == 1))
            {
                if ((sumupi[0] != crossi[0]) && VCUtil.IsNumericColumn(this.AnaDataColumns[sumupi[0]]))
                {
                    return "[^5]";
                }
                if (sumupi[0] == crossi[0])
                {
                    return this.GetEnableGraph(sumupi);
                }
            }
            else if ((sumupi.Length == 1) && (crossi.Length > 1))
            {
                if (VCUtil.IsNumericColumn(this.AnaDataColumns[sumupi[0]]))
                {
                    return "[^5]";
                }
                return "[^45]";
            }
            return "[^45]";
        }

        /// <summary>
        /// Single-X rules. The column at position 0 allows only bar, line and pie. Numeric columns
        /// and any non-Date type allow all but bubble and scatter, while a Date column allows only
        /// bar, line and pie. Several X columns allow all but bubble and scatter.
        /// </summary>
        public string GetEnableGraph(int[] sumupi)
        {
            string vMSUtilType = "";
            if ((sumupi == null) || (sumupi.Length == 0))
            {
                return "";
            }
            if (sumupi.Length == 1)
            {
                if (sumupi[0] == 0)
                {
                    return "[^345]";
                }
                vMSUtilType = this.AnaDataColumns[sumupi[0]].VMSUtilType;
                if (VCUtil.IsNumericColumn(this.AnaDataColumns[sumupi[0]]))
                {
                    return "[^34]";
                }
                if (vMSUtilType != "Date")
                {
                    return "[^34]";
                }
                return "[^345]";
            }
            return "[^34]";
        }

        /// <summary>
        /// Returns the Sumup1 aggregate for a combination of columns, with the first column as the
        /// main one (carrying its histogram suffix) and the rest as fixed columns, in sort-info
        /// order. The file name follows FNBody from SetSumupParam. An existing file is returned as
        /// is, with no timestamp check; otherwise Sumup1 runs. Returns null when the command fails
        /// or leaves no file. colis needs at least one index, and csis at least as many entries.
        /// </summary>
        public string GetSumupCSV(int[] colis, ControllerSortInfo[] csis)
        {
            int index = colis[0];
            string hist = csis[0].Hist;
            int[] copycolis = new int[colis.Length - 1];
            string[] copyhists = new string[colis.Length - 1];
            for (int i = 1; i < colis.Length; i++)
            {
                copycolis[i - 1] = colis[i];
                copyhists[i - 1] = csis[i].Hist;
            }
            Hashtable ht = VCUtil.SetSumupParam(index, copycolis, hist, copyhists, this.AnaDataColumns, "");
            string fNBody = (string)ht["FNBody"];
            string outputCSVName = "Sumup1-" + fNBody + ".csv";
            string outputCSVDir = Path.Combine(this.nodedir, "Sumup1");
            string outputCSVFile = Path.Combine(outputCSVDir, outputCSVName);
            FileInfo info = new FileInfo(outputCSVFile);
            string vMSCommandName = "Sumup1";
            bool flag = false;
            int ret = 0;
            if (!info.Exists)
            {
                flag = true;
            }
            if (flag)
            {
                ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, vMSCommandName, ht);
            }
            else
            {
                return outputCSVFile;
            }
            if (ret != 0)
            {
                this.statcheck.SendStatus("集計に失敗しました。");
                return null;
            }
            info = new FileInfo(outputCSVFile);
            if (!info.Exists)
            {
                return null;
            }
            return outputCSVFile;
        }

        /// <summary>
        /// Builds the category order of a combined column from the orders of its parts. Each part's
        /// Recommends is collected, the list is reversed, and Func.MakeCrossLine expands it into
        /// combined keys whose inner commas become "-", so "a,x" becomes "a-x". The sort index then
        /// applies string sort, reversal or a count order, OtherValues names are repositioned, and
        /// a count-merged order is returned alongside. The combined column description is marked
        /// aggregated and appended to CombiColumnInfo.csv on every call.
        /// </summary>
        public ControllerSortInfo GetSortedColumns(int[] colis, ColumnInfo ci, ControllerSortInfo[] csis, int orecommend, int osi, bool start0)
        {
            ControllerSortInfo info = new ControllerSortInfo();
            int index = 0;
            int length = colis.Length;
            int completeNum = 0;
            int sortindex = -1;
            string src = "";
            AttrSorter sorter = new AttrSorter();
            string[] ary = new string[colis.Length];
            for (index = 0; index < length; index++)
            {
                // The rule result of the last part whose rule was found is kept as the
                // combination's result, so the sort toolbar can offer the rule-based orders.
                ary[index] = csis[index].Recommends;
                if ((csis[index].Asr != null) && csis[index].Asr.Found)
                {
                    info.Asr = csis[index].Asr;
                }
            }
            Array.Reverse(ary);
            if (orecommend >= 0)
            {
                completeNum = orecommend;
            }
            ArrayList list = Func.MakeCrossLine(Func.ToArrayList(ary), null, start0);
            string[] crossKeys = (string[])list.ToArray(typeof(string));
            int keyCount = crossKeys.Length;
            for (index = 0; index < keyCount; index++)
            {
                crossKeys[index] = crossKeys[index].Replace(',', '-');
            }
            src = string.Join(",", crossKeys);
            string[] sa = null;
            char[] separator = new char[] { ',' };
            sa = src.Split(separator);
            // completeNum is 0 or more on this line, so sortindex starts at 0 and only osi can change it.
            if (completeNum >= 0)
            {
                sortindex = 0;
            }
            else
            {
                sortindex = 2;
            }
            if (osi >= 0)
            {
                sortindex = osi;
            }
            // Sort index here: 0 keeps the cross-product order and 1 reverses it. 2 sorts as
            // strings and 3 sorts then reverses. 4 and 5 order by count, most and fewest first
            // respectively, merged with the current order.
            if ((sortindex == 2) || (sortindex == 3))
            {
                Array.Sort(sa);
                src = string.Join(",", sa);
            }
            if ((sortindex == 1) || (sortindex == 3))
            {
                sa = src.Split(new char[] { ',' });
                Array.Reverse(sa);
                src = string.Join(",", sa);
            }
            // The aggregate is fetched even for non-count orders, since it also feeds
            // MuchOrderRecommends below.
            string sumupCSV = this.GetSumupCSV(colis, csis);
            if ((sortindex == 4) || (sortindex == 5))
            {
                if (sumupCSV != null)
                {
                    sa = sorter.SortByCount(sumupCSV, true, sortindex == 4);
                    if ((sa != null) && (completeNum >= 0))
                    {
                        src = VCUtil.MergeRecommends(src, sa, sortindex == 4);
                    }
                    else if (sa != null)
                    {
                        src = string.Join(",", sa);
                    }
                }
            }
            string pat = "";
            string[] sonotaNames = null;
            if (this.m_ga.sonota != "")
            {
                pat = this.m_ga.sonota;
                if (pat == null)
                {
                    pat = "";
                }
                if (pat != "")
                {
                    sonotaNames = pat.Split(new char[] { ',' });
                    sa = sorter.SortSonotaN(colis.Length, src.Split(new char[] { ',' }), sonotaNames);
                    src = string.Join(",", sa);
                }
            }
            // MuchOrderRecommends is a count-descending list merged with the chosen order. Without
            // an aggregate, it is simply the chosen order.
            if (sumupCSV != null)
            {
                sa = sorter.SortByCount(sumupCSV, true, true);
                sa = sorter.SortSonotaN(colis.Length, sa, sonotaNames);
                if (sa != null)
                {
                    info.MuchOrderRecommends = VCUtil.MergeRecommends(src, sa, true);
                }
            }
            else
            {
                info.MuchOrderRecommends = src;
            }
            info.Recommends = src;
            info.Hist = "";
            info.Recommend = completeNum;
            info.SortIndex = sortindex;
            // Splitting an empty order still yields one element, so RecommendCount is at least 1.
            info.RecommendCount = info.Recommends.Split(new char[] { ',' }).Length;
            bool flag = true;
            if (ci.Sumup1 != "1")
            {
                flag = true;
            }
            if (flag)
            {
                ci.Sumup1 = "1";
                if ((info.Asr != null) && (info.Asr.SAInfo != null))
                {
                    ci.Sumup1Sort = info.Asr.SAInfo.DefType;
                }
                ci.LastModifiedTime = DateTime.Now.ToString();
                string path = Path.Combine(this.nodedir, "CombiColumnInfo.csv");
                ColumnInfo[] infoArray = new ColumnInfo[1];
                infoArray[0] = ci;
                CSVParamFunc.AppendCSVFile(infoArray, path);
            }
            return info;
        }

        /// <summary>
        /// Computes the display order of one column's categories. It picks the plain or ".hist"
        /// files, runs Sumup1 when the aggregate is missing or stale, reads the category names,
        /// looks up a sort rule once per column, and applies the completion and sort choices.
        /// Returns null for a negative index, a missing input VDT or a failed aggregation. The
        /// column is marked aggregated, and ColumnInfo.csv is rewritten, when the aggregation ran
        /// or on first use.
        /// </summary>
        public ControllerSortInfo GetSortedColumns(int coli, bool unhist, int orecommend, int osi)
        {
            if (coli < 0)
            {
                return null;
            }
            ColumnInfo info = this.AnaDataColumns[coli];
            string c = info.VMSType;
            string vMSUtilType = info.VMSUtilType;
            string maxValue = info.MaxValue;
            string minValue = info.MinValue;
            PrettyJudge judge = new PrettyJudge();
            bool flag = false;
            string colFileSuffix = "";
            // With unhist true, a binnable column stays on its raw files. With unhist false, it
            // switches to its ".hist" files and is treated as a string column. flag still records
            // that the column is binnable; this keeps its bins in their given order below and
            // skips the string-rule branch.
            if (judge.IsPrettyTarget(vMSUtilType, maxValue, minValue))
            {
                flag = true;
                if (!unhist)
                {
                    colFileSuffix = ".hist";
                    vMSUtilType = "String";
                }
            }
            string colName = info.ColName;
            // Sumup1 parameters are passed as one string. For example, column "age" with suffix
            // ".hist" gives Col1={"age"},Col1Hist={".hist"}.
            string cmdline = "Col1={\"" + colName + "\"},Col1Hist={\"" + colFileSuffix + "\"}";
            string inputVDTDir = Path.Combine(this.nodedir, "VMSSplit");
            string inputVDTName = "input-" + info.ColFileName + colFileSuffix + ".vdt";
            string inputVDTFile = Path.Combine(inputVDTDir, inputVDTName);
            string outputCSVName = "Sumup1-" + info.ColFileName + colFileSuffix + ".csv";
            string outputCSVDir = Path.Combine(this.nodedir, "Sumup1");
            string outputCSVFile = Path.Combine(outputCSVDir, outputCSVName);
            FileInfo inputVDTInfo = new FileInfo(inputVDTFile);
            FileInfo outputCSVInfo = new FileInfo(outputCSVFile);
            string[] sa = null;
            ControllerSortInfo csi = new ControllerSortInfo();
            if (!inputVDTInfo.Exists)
            {
                return null;
            }
            // The same staleness rule as in MakeData: a missing output, or an input at least as
            // new, reruns the command.
            bool needSumup = false;
            if (!outputCSVInfo.Exists)
            {
                needSumup = true;
            }
            else if (inputVDTInfo.LastWriteTime >= outputCSVInfo.LastWriteTime)
            {
                needSumup = true;
            }
            string vMSCommandName = "Sumup1";
            int ret = 0;
            if (needSumup)
            {
                // A nonzero code is reported as a status message, and no sort info is returned.
                ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, vMSCommandName, cmdline);
                if (ret != 0)
                {
                    this.statcheck.SendStatus("集計に失敗しました。");
                    return null;
                }
            }
            outputCSVInfo = new FileInfo(outputCSVFile);
            if (!outputCSVInfo.Exists)
            {
                return null;
            }
            // Category names come from the aggregate's first column. They are ordered numerically
            // for "int" and "dbl" VMSType columns and as strings otherwise.
            string[] dst = Func.PickupCSVColumn(outputCSVFile, 0);
            NumericComparer comparer = new NumericComparer();
            if ((c == "int") || (c == "dbl"))
            {
                Array.Sort(dst, comparer);
            }
            else
            {
                Array.Sort(dst);
            }
            AttrSorter sorter = new AttrSorter();
            string useList = string.Join(",", dst);
            int completeNum = -1;
            AttrSorter.AttrSortResult sortResult = null;
            // Completion choice: the saved one, overridden by orecommend when nonnegative. If
            // neither set it, the rule's recommended type is used when a rule is found.
            if (info.UsedComplete != "")
            {
                try
                {
                    completeNum = int.Parse(info.UsedComplete);
                }
                catch (Exception)
                {
                }
            }
            if (orecommend >= 0)
            {
                completeNum = orecommend;
            }
            // Only plain string columns with user sorting enabled use the string rule table.
            // Numeric-string and attribute types use the integer table. For the others, sortResult
            // stays null.
            if (((vMSUtilType == "String") && (colFileSuffix == "")) && !flag)
            {
                // The rule lookup runs once per column and is cached in SortResults. String rules
                // are looked up only when user sorting is enabled ("1") for the column.
                if ((this.SortResults[coli] == null) && (info.UserSortEnable == "1"))
                {
                    this.SortResults[coli] = sorter.RecommendInfo(useList, this.SysSortAttr, info.SortName);
                }
                sortResult = this.SortResults[coli];
                if (((sortResult != null) && sortResult.Found) && (completeNum == -1))
                {
                    completeNum = sortResult.RecommendCompleteType;
                }
            }
            else if (",IntStrNA,Attr,AttrNA,".IndexOf("," + vMSUtilType + ",") >= 0)
            {
                if (this.SortResults[coli] == null)
                {
                    this.SortResults[coli] = sorter.RecommendInfo(useList, this.SysSortAttrInt, info.SortName);
                }
                sortResult = this.SortResults[coli];
                if (((sortResult != null) && sortResult.Found) && (completeNum == -1))
                {
                    completeNum = sortResult.RecommendCompleteType;
                }
            }
            // Keeps a user-defined rule at the front of the rule files.
            this.SaveSortAttrSearchTime(sortResult);
            string src = useList;
            string prettyInfoFile = Path.Combine(this.nodedir, "PrettyInfo.csv");
            // For the ".hist" files of a binnable column, the bin ranges from PrettyInfo.csv, when
            // present, replace the names read from the aggregate.
            if (colFileSuffix != "")
            {
                if (flag)
                {
                    string[] prettyRange = VCUtil.GetPrettyRange(colName, prettyInfoFile);
                    if (prettyRange != null)
                    {
                        src = string.Join(",", prettyRange);
                    }
                }
            }
            // Default sort index: the saved UsedSort, else 0 when a found rule and a completion
            // exist, else 2. osi overrides all of these. For example, with no saved sort and no
            // rule, the result is 2, string order.
            int sortindex = -1;
            if (info.UsedSort != "")
            {
                try
                {
                    sortindex = int.Parse(info.UsedSort);
                }
                catch (Exception)
                {
                }
            }
            if (sortindex < 0)
            {
                if ((completeNum >= 0) && ((sortResult != null) && sortResult.Found))
                {
                    sortindex = 0;
                }
                else
                {
                    sortindex = 2;
                }
            }
            if (osi >= 0)
            {
                sortindex = osi;
            }
            // Orders 0 and 1 use the rule's completed list for the chosen completion. Orders 2 and
            // 3 use that list too when available, then sort it, except for binnable columns, whose
            // bins keep their order. Orders 1 and 3 then reverse. Orders 4 and 5 rank by count
            // from the aggregate and merge with the current order.
            if ((sortindex == 0) || (sortindex == 1))
            {
                if ((completeNum >= 0) && ((sortResult != null) && sortResult.Found))
                {
                    // CompletedAttrs is indexed by the completion number, whose positions follow
                    // the completion ranges in UpdateSortComp.
                    src = sortResult.CompletedAttrs[completeNum];
                }
            }
            if ((sortindex == 2) || (sortindex == 3))
            {
                if ((completeNum >= 0) && ((sortResult != null) && sortResult.Found))
                {
                    src = sortResult.CompletedAttrs[completeNum];
                }
                if (!flag)
                {
                    sa = src.Split(new char[] { ',' });
                    if ((c == "int") || (c == "dbl"))
                    {
                        Array.Sort(sa, comparer);
                    }
                    else
                    {
                        Array.Sort(sa);
                    }
                    src = string.Join(",", sa);
                }
            }
            if ((sortindex == 1) || (sortindex == 3))
            {
                sa = src.Split(new char[] { ',' });
                Array.Reverse(sa);
                src = string.Join(",", sa);
            }
            if ((sortindex == 4) || (sortindex == 5))
            {
                if ((completeNum >= 0) && ((sortResult != null) && sortResult.Found))
                {
                    src = sortResult.CompletedAttrs[completeNum];
                }
                sa = sorter.SortByCount(outputCSVFile, true, sortindex == 4);
                if (sa != null)
                {
                    src = VCUtil.MergeRecommends(src, sa, sortindex == 4);
                }
            }
            string pat = "";
            string[] sonotaNames = null;
            if (this.m_ga.sonota != "")
            {
                pat = this.m_ga.sonota;
                if (pat == null)
                {
                    pat = "";
                }
                if (pat != "")
                {
                    sonotaNames = pat.Split(new char[] { ',' });
                    sa = sorter.SortSonotaN(1, src.Split(new char[] { ',' }), sonotaNames);
                    src = string.Join(",", sa);
                }
            }
            // MuchOrderRecommends ranks by count, most first, with OtherValues repositioned, and
            // is merged with the chosen order. MakeData's Top filter uses it as the ranking.
            sa = sorter.SortByCount(outputCSVFile, true, true);
            sa = sorter.SortSonotaN(1, sa, sonotaNames);
            if (sa != null)
            {
                csi.MuchOrderRecommends = VCUtil.MergeRecommends(src, sa, true);
            }
            csi.Recommends = src;
            csi.Asr = sortResult;
            csi.Hist = colFileSuffix;
            csi.Recommend = completeNum;
            csi.SortIndex = sortindex;
            csi.RecommendCount = csi.Recommends.Split(new char[] { ',' }).Length;
            // ColumnInfo.csv is rewritten when the aggregation ran or the column was not yet
            // marked as aggregated.
            bool saveColumnInfo = needSumup;
            if (info.Sumup1 != "1")
            {
                saveColumnInfo = true;
            }
            if (saveColumnInfo)
            {
                info.Sumup1 = "1";
                if ((csi.Asr != null) && (csi.Asr.SAInfo != null))
                {
                    info.Sumup1Sort = csi.Asr.SAInfo.DefType;
                }
                string columnInfoFile = Path.Combine(this.nodedir, "ColumnInfo.csv");
                CSVParamFunc.WriteCSVFile(this.AnaDataColumns, columnInfoFile);
            }
            return csi;
        }

        /// <summary>
        /// Resolves the comma-separated SumupX and SumupY names into column indices. The last sumup
        /// name is the selected column and the others are fixed columns. Both sumup lists are
        /// reversed, so the selected column comes first: "A,B,C" at positions 1, 2 and 3 gives
        /// selected 3, fixed [2, 1] and sumup [3, 2, 1]. Y works the same, except that its fixed
        /// list keeps input order: "D,E,F" at 4, 5 and 6 gives fixed [4, 5] and cross [6, 5, 4].
        /// Returns 1 when no sumup name resolves.
        /// </summary>
        protected int MakeColumnArgs(string sx, string sy, ColumnArgs newca)
        {
            if (sx == null)
            {
                sx = "";
            }
            if (sy == null)
            {
                sy = "";
            }
            string[] sumupColNames = sx.Split(new char[] { ',' });
            string[] crossColNames = sy.Split(new char[] { ',' });
            int index = 0;
            int length = 0;
            int coli = -1;
            ArrayList sumupList = new ArrayList();
            ArrayList crossList = new ArrayList();
            Hashtable pickupSet = new Hashtable();
            string coln = "";
            length = sumupColNames.Length;
            for (index = 0; index < length; index++)
            {
                coln = sumupColNames[index];
                // Empty entries, such as those from "A,,B" or an empty string, are skipped.
                // Unknown names clear ColumnOK and are left out.
                if (coln != "")
                {
                    coli = this.ColumnName2Index(coln);
                    if (coli != -1)
                    {
                        pickupSet[coli] = coli;
                        sumupList.Add(coli);
                    }
                    else
                    {
                        newca.ColumnOK = false;
                    }
                }
            }
            length = crossColNames.Length;
            for (index = 0; index < length; index++)
            {
                coln = crossColNames[index];
                if (coln != "")
                {
                    coli = this.ColumnName2Index(coln);
                    if (coli != -1)
                    {
                        pickupSet[coli] = coli;
                        crossList.Add(coli);
                    }
                    else
                    {
                        newca.ColumnOK = false;
                    }
                }
            }
            int[] sumupIndices = (int[])sumupList.ToArray(typeof(int));
            int[] crossIndices = (int[])crossList.ToArray(typeof(int));
            length = sumupIndices.Length;
            if (length < 1)
            {
                return 1;
            }
            newca.ModifiedSumupSelectedIndex = sumupIndices[length - 1];
            if (length > 1)
            {
                int[] sumupFixIndices = new int[sumupIndices.Length - 1];
                Array.Copy(sumupIndices, sumupFixIndices, sumupIndices.Length - 1);
                newca.ModifiedSumupFixIndices = sumupFixIndices;
                Array.Reverse(newca.ModifiedSumupFixIndices);
            }
            newca.ModifiedSumupIndices = sumupIndices;
            Array.Reverse(newca.ModifiedSumupIndices);
            length = crossIndices.Length;
            if (length > 0)
            {
                newca.ModifiedCrossSelectedIndex = crossIndices[length - 1];
                if (length > 1)
                {
                    int[] crossFixIndices = new int[crossIndices.Length - 1];
                    Array.Copy(crossIndices, crossFixIndices, crossIndices.Length - 1);
                    newca.ModifiedCrossFixIndices = crossFixIndices;
                }
                newca.ModifiedCrossIndices = crossIndices;
                Array.Reverse(newca.ModifiedCrossIndices);
            }
            // PickupIndices is the sorted set of all resolved indices from both lists. Each index
            // appears once, even when a column is in both lists.
            ICollection keys = pickupSet.Keys;
            int[] pickupIndices = new int[keys.Count];
            keys.CopyTo(pickupIndices, 0);
            Array.Sort<int>(pickupIndices);
            newca.PickupIndices = pickupIndices;
            return 0;
        }

        /// <summary>
        /// Writes a combined input CSV for a main column plus fixed columns. The main column's
        /// input lines are joined line by line with each fixed column's lines, with "-" between
        /// them, through Func.StringArrayJoin. It returns true without writing when fname exists
        /// and is newer than the main column's input; only that one input is compared. Returns
        /// false when any input cannot be read or joined.
        /// </summary>
        public bool MakeCombinationInput(int sumi, int[] scheck, string shist, string[] schist, ColumnInfo[] ci, string fname)
        {
            string colName = "";
            string colFileName = "";
            int index = 0;
            int length = 0;
            ArrayList list = new ArrayList();
            string inputCSVDir = Path.Combine(this.nodedir, "VMSSplit");
            string inputCSVFile = "";
            string inputCSVName = "";
            string[] lines = null;
            string[] combined = null;
            colName = ci[sumi].ColName + shist;
            colFileName = ci[sumi].ColFileName + shist;
            list.Add(colName);
            inputCSVName = "input-" + colFileName + ".csv";
            inputCSVFile = Path.Combine(inputCSVDir, inputCSVName);
            FileInfo inputCSVInfo = new FileInfo(inputCSVFile);
            FileInfo fnameInfo = new FileInfo(fname);
            bool flag = false;
            if (!fnameInfo.Exists)
            {
                flag = true;
            }
            else if (inputCSVInfo.LastWriteTime >= fnameInfo.LastWriteTime)
            {
                flag = true;
            }
            if (!flag)
            {
                return true;
            }
            combined = Func.File2Line(inputCSVFile);
            if (combined == null)
            {
                return false;
            }
            length = scheck.Length;
            for (index = 0; index < length; index++)
            {
                colName = ci[scheck[index]].ColName + schist[index];
                colFileName = ci[scheck[index]].ColFileName + schist[index];
                list.Add(colName);
                inputCSVName = "input-" + colFileName + ".csv";
                inputCSVFile = Path.Combine(inputCSVDir, inputCSVName);
                lines = Func.File2Line(inputCSVFile);
                if (lines == null)
                {
                    return false;
                }
                combined = Func.StringArrayJoin(lines, combined, "-");
                if (combined == null)
                {
                    return false;
                }
            }
            return Func.Line2File(combined, fname);
        }

        /// <summary>
        /// Splits a column list into the first (main) column and the remaining fixed columns with
        /// their suffixes. For example, [7, 3, 5] gives main 7 and fixed [3, 5]. Both arrays need
        /// at least one entry.
        /// </summary>
        public bool MakeCombinationInput(int[] colis, string[] colhists, ColumnInfo[] ci, string fname)
        {
            int index = colis[0];
            int i = 0;
            string str = colhists[0];
            int length = colis.Length;
            int[] sCheck = new int[length - 1];
            string[] sCHist = new string[length - 1];
            for (i = 0; i < (length - 1); i++)
            {
                sCheck[i] = colis[i + 1];
                sCHist[i] = colhists[i + 1];
            }
            return this.MakeCombinationInput(index, sCheck, str, sCHist, ci, fname);
        }

        /// <summary>
        /// VDT counterpart of MakeCombinationInput. It applies the same freshness rule against the
        /// main column's input VDT, then runs Combi1 with parameters from VCUtil.SetSumupParam.
        /// Since fname is not among those parameters, it only serves the freshness check. Returns
        /// true when the build is skipped or Combi1 returns 0.
        /// </summary>
        public bool MakeCombinationInputVDT(int sumi, int[] scheck, string shist, string[] schist, ColumnInfo[] ci, string fname)
        {
            string colName = "";
            string colFileName = "";
            ArrayList list = new ArrayList();
            string inputVDTDir = Path.Combine(this.nodedir, "VMSSplit");
            string inputVDTFile = "";
            string inputVDTName = "";
            colName = ci[sumi].ColName + shist;
            colFileName = ci[sumi].ColFileName + shist;
            list.Add(colName);
            inputVDTName = "input-" + colFileName + ".vdt";
            inputVDTFile = Path.Combine(inputVDTDir, inputVDTName);
            FileInfo inputVDTInfo = new FileInfo(inputVDTFile);
            FileInfo fnameInfo = new FileInfo(fname);
            bool flag = false;
            if (!fnameInfo.Exists)
            {
                flag = true;
            }
            else if (inputVDTInfo.LastWriteTime >= fnameInfo.LastWriteTime)
            {
                flag = true;
            }
            if (!flag)
            {
                return true;
            }
            Hashtable htCmdline = VCUtil.SetSumupParam(sumi, scheck, shist, schist, ci, "");
            string function = "Combi1";
            int ret = VMSToolAPIX.CallVMS(this.sys, this.prjdir, this.node, function, htCmdline);
            return (ret == 0);
        }

        /// <summary>
        /// The same split as the CSV overload: the first entry is the main column and the rest are
        /// fixed.
        /// </summary>
        public bool MakeCombinationInputVDT(int[] colis, string[] colhists, ColumnInfo[] ci, string fname)
        {
            int index = colis[0];
            int i = 0;
            string str = colhists[0];
            int length = colis.Length;
            int[] sCheck = new int[length - 1];
            string[] sCHist = new string[length - 1];
            for (i = 0; i < (length - 1); i++)
            {
                sCheck[i] = colis[i + 1];
                sCHist[i] = colhists[i + 1];
            }
            return this.MakeCombinationInputVDT(index, sCheck, str, sCHist, ci, fname);
        }

        /// <summary>
        /// Builds the attribute string from the CSV itself, flagging the matrix layout and Cross1
        /// output. It then calls ReloadCSV with no sheet name and no labels, so ReloadCSV derives
        /// the labels from the header, and blabel goes in as the label flag.
        /// </summary>
        public bool ReadCSV(string csvfullpath, string rtype, string cmd, bool blabel, Hashtable resulth, GraphArgs ga, Hashtable paramht, ColumnInfo sumupci, string[] sumnames, string[] outsumnames, string[] crossnames, string[] outcrossnames, string dsuffix, bool otherx, bool othery)
        {
            string attrs = Func.MakeTMSSumupAttribute(csvfullpath, rtype == "マトリックス", cmd == "Cross1");
            return this.ReloadCSV(csvfullpath, null, attrs, null, null, rtype, cmd, blabel, resulth, ga, paramht, sumupci, sumnames, outsumnames, crossnames, outcrossnames, dsuffix, otherx, othery);
        }

        /// <summary>
        /// Hosts the control in the dialog, filling it, and gives the controller this instance, the
        /// dialog and the control.
        /// </summary>
        private void InitializeSortCompControl(SortCompDlg dlg, SortCompControl1 scc1, SortCompController2 scc, VMSToolTinyController vtc)
        {
            dlg.Controls.Add(scc1);
            scc1.Dock = DockStyle.Fill;
            scc.Initialize(vtc, dlg, scc1);
        }

        /// <summary>
        /// Writes a two-line CSV with the row and column counts of csvfile, such as "Row,Column"
        /// followed by "120,3", using Encoding.Default. Returns false when counting or writing
        /// fails. The finally block closes the writer even after the return inside try.
        /// </summary>
        public bool GetRowColumn(string csvfile, string rccsvfile)
        {
            long row = 0L;
            int column = 0;
            bool flag = Func.GetRowColumn(csvfile, out row, out column);
            if (!flag)
            {
                return flag;
            }
            StreamWriter writer = null;
            try
            {
                writer = new StreamWriter(rccsvfile, false, Encoding.Default);
                writer.WriteLine("Row,Column");
                writer.WriteLine(row.ToString() + "," + column.ToString());
                return true;
            }
            catch (Exception)
            {
                flag = false;
            }
            finally
            {
                if (writer != null)
                {
                    writer.Close();
                }
            }
            return flag;
        }

        /// <summary>
        /// Prepares the per-column CSV inputs of every column named in sx or sy, each once and in
        /// index order. A naming error returns the code from MakeColumnArgs.
        /// </summary>
        public int LoadInput(string sx, string sy)
        {
            ColumnArgs newca = new ColumnArgs();
            int ret = this.MakeColumnArgs(sx, sy, newca);
            if (ret != 0)
            {
                return ret;
            }
            int[] pickupIndices = newca.PickupIndices;
            return this.LoadInput(pickupIndices);
        }

        /// <summary>
        /// VDT counterpart of the name-based LoadInput.
        /// </summary>
        public int LoadInputVDT(string sx, string sy)
        {
            ColumnArgs newca = new ColumnArgs();
            int ret = this.MakeColumnArgs(sx, sy, newca);
            if (ret != 0)
            {
                return ret;
            }
            int[] pickupIndices = newca.PickupIndices;
            return this.LoadInputVDT(pickupIndices);
        }

        /// <summary>
        /// Prepares CSV inputs for the listed column indices, skipping negative entries. Always
        /// returns 0: failures only produce status messages, and the loop moves on to the next
        /// column. Entries of cind can be rewritten in place, as described below.
        /// </summary>
        public int LoadInput(int[] cind)
        {
            int index = 0;
            int length = 0;
            int dotIndex = 0;
            int coli = 0;
            length = cind.Length;
            string outCSVName = "";
            string srcCSVName = "";
            string outFieldDir = Path.Combine(this.nodedir, "VMSSplit");
            string outCSVFile = "";
            string srcColName = "";
            string fieldName = "";
            ColumnInfo info = null;
            PrettyJudge judge = new PrettyJudge();
            string vMSUtilType = "";
            string maxValue = "";
            string minValue = "";
            string infile = "";
            int ret = 0;
            string columnInfoFile = Path.Combine(this.nodedir, "ColumnInfo.csv");
            FileInfo srcFileInfo = null;
            FileInfo outFileInfo = null;
            bool flag = false;
            for (index = 0; index < length; index++)
            {
                coli = cind[index];
                if (coli >= 0)
                {
                    info = this.AnaDataColumns[cind[index]];
                    // A Date column is swapped for its numeric companion named ColName + ".数値"
                    // when exactly one such column exists. The swap is also written back into the
                    // caller's array.
                    if (info.VMSUtilType == "Date")
                    {
                        ParamLoader loader = new ParamLoader();
                        ParamLoader.MatchObject match = loader.CreateEasyMatchObject("ColName", info.ColName + ".数値");
                        int[] paramsIndex = null;
                        paramsIndex = loader.FindParamsIndex(this.AnaDataColumns, match);
                        if (paramsIndex != null)
                        {
                            if (paramsIndex.Length == 1)
                            {
                                cind[index] = paramsIndex[0];
                                info = this.AnaDataColumns[cind[index]];
                            }
                        }
                    }
                    outCSVName = "input-" + info.ColFileName + ".csv";
                    outCSVFile = Path.Combine(outFieldDir, outCSVName);
                    // A derived column (Origin not "1") is built from the source column named by
                    // its Attr, and a missing source skips the column. A missing or stale output
                    // is rebuilt with MakeDateSubColumn, using the text after the last dot as the
                    // field, so "Birth.Year" gives "Year". A name without a dot skips the column.
                    if (info.Origin != "1")
                    {
                        flag = false;
                        ret = 0;
                        srcColName = info.Attr;
                        srcCSVName = "input-" + Func.FStrEncode(srcColName) + ".csv";
                        string srcCSVFile = Path.Combine(outFieldDir, srcCSVName);
                        srcFileInfo = new FileInfo(srcCSVFile);
                        outFileInfo = new FileInfo(outCSVFile);
                        if (!srcFileInfo.Exists)
                        {
                            continue;
                        }
                        if (!outFileInfo.Exists)
                        {
                            flag = true;
                        }
                        else if (srcFileInfo.LastWriteTime >= outFileInfo.LastWriteTime)
                        {
                            flag = true;
                        }
                        if (flag)
                        {
                            dotIndex = info.ColName.LastIndexOf('.');
                            if (dotIndex < 0)
                            {
                                continue;
                            }
                            fieldName = info.ColName.Substring(dotIndex + 1);
                            ret = VMSToolAPIX.MakeDateSubColumn(this.sys, this.prjdir, this.node, srcColName, fieldName);
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムの作成に失敗しました。(" + fieldName + ")");
                            }
                        }
                        // Analysis runs when the column was rebuilt or not yet analysed (Gotten
                        // not "1"), but Startup1 is skipped if the rebuild failed. Afterwards,
                        // only this column's entry is refreshed from ColumnInfo.csv, and only if
                        // the file still has the same number of columns.
                        if (info.Gotten != "1")
                        {
                            flag = true;
                        }
                        if (flag)
                        {
                            string fullPath = Path.GetFullPath(outCSVFile);
                            Hashtable ht = new Hashtable();
                            ht["SortName"] = info.SortName;
                            ht["Attr"] = info.Attr;
                            ht["Origin"] = "0";
                            if (ret == 0)
                            {
                                ret = VMSToolAPIX.Startup1(this.sys, this.prjdir, this.node, fullPath, ht);
                            }
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムの解析に失敗しました。");
                            }
                            ParamLoader loader = new ParamLoader();
                            ColumnInfo[] infoArray = (ColumnInfo[])loader.LoadCSVParams(columnInfoFile, "VMSToolLib.Param.ColumnInfo");
                            if ((infoArray != null) && (this.AnaDataColumns.Length == infoArray.Length))
                            {
                                this.AnaDataColumns[cind[index]] = infoArray[cind[index]];
                            }
                        }
                    }
                    // A binnable column gets its bin info and ".hist" input built. The unhistable
                    // result from MakePrettyInfo is passed on to MakePrettyInput. A failure at
                    // either step sends a status message and moves on.
                    if (File.Exists(outCSVFile))
                    {
                        info = this.AnaDataColumns[cind[index]];
                        maxValue = info.MaxValue;
                        minValue = info.MinValue;
                        vMSUtilType = info.VMSUtilType;
                        if (judge.IsPrettyTarget(vMSUtilType, maxValue, minValue))
                        {
                            this.statcheck.SendStatus("ヒストグラムデータ準備中。(時間がかかる場合があります)");
                            bool unhistable = false;
                            ret = VMSToolAPIX.MakePrettyInfo(this.sys, this.prjdir, this.node, info.ColName, out unhistable);
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムのヒストグラム化に失敗しました。");
                                continue;
                            }
                            ret = VMSToolAPIX.MakePrettyInput(this.sys, this.prjdir, this.node, info.ColName, unhistable);
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("ヒストグラムデータの作成に失敗しました。");
                                continue;
                            }
                            this.statcheck.SendStatus("ヒストグラムデータ作成しました。");
                            outCSVName = "input-" + info.ColFileName + ".hist.csv";
                            infile = Path.Combine(outFieldDir, outCSVName);
                            File.Exists(infile);
                        }
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// VDT counterpart of LoadInput(int[]). It applies the same Date swap and derived-column
        /// rules, with SetupVDT in place of Startup1. If the ".hist" input cannot be built,
        /// SetupVDT runs again and the table is reloaded before moving on to the next column.
        /// Always returns 0.
        /// </summary>
        public int LoadInputVDT(int[] cind)
        {
            int index = 0;
            int length = 0;
            int dotIndex = 0;
            int coli = 0;
            length = cind.Length;
            string outVDTName = "";
            string srcVDTName = "";
            string outFieldDir = Path.Combine(this.nodedir, "VMSSplit");
            string outVDTFile = "";
            string srcColName = "";
            string fieldName = "";
            ColumnInfo info = null;
            PrettyJudge judge = new PrettyJudge();
            string vMSUtilType = "";
            string maxValue = "";
            string minValue = "";
            string infile = "";
            int ret = 0;
            string columnInfoFile = Path.Combine(this.nodedir, "ColumnInfo.csv");
            FileInfo srcFileInfo = null;
            FileInfo outFileInfo = null;
            bool flag = false;
            for (index = 0; index < length; index++)
            {
                coli = cind[index];
                if (coli >= 0)
                {
                    info = this.AnaDataColumns[cind[index]];
                    if (info.VMSUtilType == "Date")
                    {
                        ParamLoader loader = new ParamLoader();
                        ParamLoader.MatchObject match = loader.CreateEasyMatchObject("ColName", info.ColName + ".数値");
                        int[] paramsIndex = null;
                        paramsIndex = loader.FindParamsIndex(this.AnaDataColumns, match);
                        if (paramsIndex != null)
                        {
                            if (paramsIndex.Length == 1)
                            {
                                cind[index] = paramsIndex[0];
                                info = this.AnaDataColumns[cind[index]];
                            }
                        }
                    }
                    outVDTName = "input-" + info.ColFileName + ".vdt";
                    outVDTFile = Path.Combine(outFieldDir, outVDTName);
                    // An IntStrNA column without a Version is first rebuilt with SetupVDT. After
                    // that, the whole AnaDataColumns array is replaced by a fresh load of
                    // ColumnInfo.csv, not just this column's entry.
                    if ((info.VMSUtilType == "IntStrNA") && (info.Version == ""))
                    {
                        Hashtable ht = new Hashtable();
                        string fullPath = Path.GetFullPath(outVDTFile);
                        ret = VMSToolAPIX.SetupVDT(this.sys, info.ColName, "0", this);
                        if (ret == 0)
                        {
                            ParamLoader loader = new ParamLoader();
                            this.AnaDataColumns = (ColumnInfo[])loader.LoadCSVParams(columnInfoFile, "VMSToolLib.Param.ColumnInfo");
                            info = this.AnaDataColumns[cind[index]];
                        }
                    }
                    if (info.Origin != "1")
                    {
                        flag = false;
                        ret = 0;
                        srcColName = info.Attr;
                        srcVDTName = "input-" + Func.FStrEncode(srcColName) + ".vdt";
                        string srcVDTFile = Path.Combine(outFieldDir, srcVDTName);
                        srcFileInfo = new FileInfo(srcVDTFile);
                        outFileInfo = new FileInfo(outVDTFile);
                        if (!srcFileInfo.Exists)
                        {
                            continue;
                        }
                        if (!outFileInfo.Exists)
                        {
                            flag = true;
                        }
                        else if (srcFileInfo.LastWriteTime >= outFileInfo.LastWriteTime)
                        {
                            flag = true;
                        }
                        if (flag)
                        {
                            dotIndex = info.ColName.LastIndexOf('.');
                            if (dotIndex < 0)
                            {
                                continue;
                            }
                            fieldName = info.ColName.Substring(dotIndex + 1);
                            ret = VMSToolAPIX.MakeDateSubColumn(this.sys, this.prjdir, this.node, srcColName, fieldName, ".vdt");
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムの作成に失敗しました。(" + fieldName + ")");
                            }
                        }
                        if (info.Gotten != "1")
                        {
                            flag = true;
                        }
                        if (flag)
                        {
                            string fullPath = Path.GetFullPath(outVDTFile);
                            Hashtable ht = new Hashtable();
                            ht["SortName"] = info.SortName;
                            ht["Attr"] = info.Attr;
                            ht["Origin"] = "0";
                            if (ret == 0)
                            {
                                ret = VMSToolAPIX.SetupVDT(this.sys, info.ColName, "0", this);
                            }
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムの解析に失敗しました。");
                            }
                            ParamLoader loader = new ParamLoader();
                            ColumnInfo[] infoArray = (ColumnInfo[])loader.LoadCSVParams(columnInfoFile, "VMSToolLib.Param.ColumnInfo");
                            if ((infoArray != null) && (this.AnaDataColumns.Length == infoArray.Length))
                            {
                                this.AnaDataColumns[cind[index]] = infoArray[cind[index]];
                            }
                        }
                    }
                    if (File.Exists(outVDTFile))
                    {
                        info = this.AnaDataColumns[cind[index]];
                        maxValue = info.MaxValue;
                        minValue = info.MinValue;
                        vMSUtilType = info.VMSUtilType;
                        if (judge.IsPrettyTarget(vMSUtilType, maxValue, minValue))
                        {
                            string unhistsuffix = ".hist";
                            bool toUnHist = false;
                            this.statcheck.SendStatus("ヒストグラムデータ準備中。(時間がかかる場合があります)");
                            ret = VMSToolAPIX.MakePrettyInfo(this.sys, this.prjdir, this.node, info.ColName, out toUnHist, ".vdt");
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("カラムのヒストグラム化に失敗しました。");
                                continue;
                            }
                            ret = VMSToolAPIX.MakePrettyInput(this.sys, this.prjdir, this.node, info.ColName, toUnHist, ".vdt");
                            if (ret != 0)
                            {
                                this.statcheck.SendStatus("ヒストグラムデータの作成に失敗しました。");
                                Hashtable ht = new Hashtable();
                                string fullPath = Path.GetFullPath(outVDTFile);
                                ret = VMSToolAPIX.SetupVDT(this.sys, info.ColName, "0", this);
                                if (ret == 0)
                                {
                                    ParamLoader loader = new ParamLoader();
                                    this.AnaDataColumns = (ColumnInfo[])loader.LoadCSVParams(columnInfoFile, "VMSToolLib.Param.ColumnInfo");
                                    info = this.AnaDataColumns[cind[index]];
                                    VCUtil.MakeTMSDataSheetAttribute(info);
                                    maxValue = info.MaxValue;
                                    minValue = info.MinValue;
                                    vMSUtilType = info.VMSUtilType;
                                    unhistsuffix = "";
                                }
                                continue;
                            }
                            this.statcheck.SendStatus("ヒストグラムデータ作成しました。");
                            outVDTName = "input-" + info.ColFileName + unhistsuffix + ".vdt";
                            infile = Path.Combine(outFieldDir, outVDTName);
                            File.Exists(infile);
                        }
                    }
                }
            }
            return 0;
        }

        /// <summary>
        /// Translates the request's string settings into GraphArgs. Only an unknown GraphType
        /// returns 1. An empty GraphType means "bar", and its position in graphTypes becomes gi,
        /// from 0 for bar to 5 for index. Other settings fall back quietly: an unknown CompleteType
        /// or SortType gives -1, an unreadable XAxis gives 0, and an empty DataSuffix gives "x".
        /// CountX and CountY default to "すべて" and are matched against the count patterns below.
        /// </summary>
        protected int MakeGraphArgs(Hashtable cmdinfo, GraphArgs ga)
        {
            string graphType = (string)cmdinfo["GraphType"];
            if (graphType == null)
            {
                graphType = "";
            }
            if (graphType == "")
            {
                graphType = "bar";
            }
            string[] graphTypes = new string[] { "bar", "line", "pie", "bubble", "scatter", "index" };
            int num = Array.IndexOf<string>(graphTypes, graphType);
            if (num < 0)
            {
                return 1;
            }
            ga.gi = num;
            string sumupXHistgram = (string)cmdinfo["SumupXHistgram"];
            if (sumupXHistgram == null)
            {
                sumupXHistgram = "";
            }
            ga.xhist = sumupXHistgram == "1";
            string otherValues = (string)cmdinfo["OtherValues"];
            if (otherValues == null)
            {
                otherValues = "";
            }
            ga.sonota = otherValues;
            // Positions 0 to 4 line up with the completion ranges in UpdateSortComp, from "Exists"
            // to "RightRange".
            string[] completeTypes = new string[] { "なし", "出現項目内", "設定範囲", "左埋め", "右埋め" };
            string completeType = (string)cmdinfo["CompleteType"];
            if (completeType == null)
            {
                completeType = "";
            }
            num = Array.IndexOf<string>(completeTypes, completeType);
            ga.recommend = num;
            // Positions 1 and 3 are the reversed forms of 0 and 2, and positions 4 and 5 are the
            // count orders, most first and fewest first.
            string[] sortTypes = new string[] { "自動整列", "自動整列(逆)", "文字列(数値)順", "文字列(数値)順(逆)", "多い順", "少ない順" };
            string sortType = (string)cmdinfo["SortType"];
            if (sortType == null)
            {
                sortType = "";
            }
            num = Array.IndexOf<string>(sortTypes, sortType);
            ga.sort = num;
            // Caller names the UI event. MakeData compares it with names such as
            // "GraphToolBar_ButtonClick", "InputChanged", "CloseButton_Click" and "sys_proc" to
            // decide whether request values or saved column settings win.
            ga.caller = (string)cmdinfo["Caller"];
            string xArrange = (string)cmdinfo["XArrange"];
            if (xArrange == null)
            {
                xArrange = "";
            }
            ga.xkukuri = xArrange == "1";
            string xAxis = (string)cmdinfo["XAxis"];
            if (xAxis == null)
            {
                xAxis = "0";
            }
            try
            {
                ga.xaxis = int.Parse(xAxis);
            }
            catch (Exception)
            {
                ga.xaxis = 0;
            }
            string blabel = (string)cmdinfo["Blabel"];
            if (blabel == null)
            {
                blabel = "";
            }
            ga.blabel = blabel == "1";
            string stackBarMode = (string)cmdinfo["StackBarMode"];
            if (stackBarMode == null)
            {
                stackBarMode = "";
            }
            ga.sekisou = stackBarMode == "1";
            string inputChanged = (string)cmdinfo["InputChanged"];
            if (inputChanged == null)
            {
                inputChanged = "";
            }
            ga.input_changed = inputChanged == "1";
            string horizontalBarMode = (string)cmdinfo["HorizontalBarMode"];
            if (horizontalBarMode == null)
            {
                horizontalBarMode = "";
            }
            ga.bar_yoko = horizontalBarMode == "1";
            // The count patterns accept ASCII and full-width letters, and a trailing comma sets
            // the other-values flag. Top: "Top10", "T10" or "ｔ10" give 10. At least: "M5", ">=5",
            // "5件以上" or a bare "5" give 5. Match: "pabc" gives "abc". Range: "F3-10" or "3-10"
            // give 3 to 10. Any other text except "すべて" becomes a match pattern as it is.
            string topPattern = @"^[TtＴｔ]([oOＯｏ][PpｐＰ]|)(?<num>\d+)(?<sonota>,?)$";
            string atLeastPattern = @"^([MmＭｍ]|>=)?(?<num>\d+)(件以上|)(?<sonota>,?)$";
            string matchPattern = @"^[pPＰｐ](?<pat>.+[^,])(?<sonota>,?)$";
            string rangePattern = @"^[FfＦｆ]?(?<from>\d*)\-(?<to>\d*)(?<sonota>,?)$";
            string anyPattern = @"(?<pat>.+[^,])(?<sonota>,?)$";
            Match match = null;
            Regex topRegex = new Regex(topPattern);
            Regex atLeastRegex = new Regex(atLeastPattern);
            Regex matchRegex = new Regex(matchPattern);
            Regex anyRegex = new Regex(anyPattern);
            Regex rangeRegex = new Regex(rangePattern);
            string countX = (string)cmdinfo["CountX"];
            if (countX == null)
            {
                countX = "すべて";
            }
            string countY = (string)cmdinfo["CountY"];
            if (countY == null)
            {
                countY = "すべて";
            }
            bool flag = false;
            string value = "";
            string toValue = "";
            string sonota = "";
            try
            {
                // Patterns are tried in that order and the first success wins, so "20" becomes an
                // at-least filter, not a match. If a number is too large for int.Parse, that
                // pattern's value becomes -1 and later patterns still get a try. "Top99999999999",
                // for example, ends up as a match pattern.
                match = topRegex.Match(countX);
                if (match.Success)
                {
                    ga.ctypex = "Top";
                    // On an anchored pattern that matched, Replace with a group reference returns
                    // just that group. For example, "Top10," gives value "10" and sonota ",".
                    value = topRegex.Replace(countX, "${num}");
                    sonota = topRegex.Replace(countX, "${sonota}");
                    try
                    {
                        ga.topx = int.Parse(value);
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.topx = -1;
                    }
                }
                match = atLeastRegex.Match(countX);
                if (match.Success && !flag)
                {
                    ga.ctypex = "件以上";
                    value = atLeastRegex.Replace(countX, "${num}");
                    try
                    {
                        ga.mtx = int.Parse(value);
                        sonota = atLeastRegex.Replace(countX, "${sonota}");
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.mtx = -1;
                    }
                }
                match = matchRegex.Match(countX);
                if (match.Success && !flag)
                {
                    ga.ctypex = "Match";
                    value = matchRegex.Replace(countX, "${pat}");
                    sonota = matchRegex.Replace(countX, "${sonota}");
                    ga.matchx = value;
                    flag = true;
                }
                match = rangeRegex.Match(countX);
                if (match.Success && !flag)
                {
                    ga.ctypex = "FromTo";
                    value = rangeRegex.Replace(countX, "${from}");
                    toValue = rangeRegex.Replace(countX, "${to}");
                    sonota = rangeRegex.Replace(countX, "${sonota}");
                    if (value == null)
                    {
                        value = "";
                    }
                    if (toValue == null)
                    {
                        toValue = "";
                    }
                    try
                    {
                        if (value != "")
                        {
                            ga.fromx = int.Parse(value);
                        }
                        if (toValue != "")
                        {
                            ga.tox = int.Parse(toValue);
                        }
                        // A reversed range is swapped, so "10-3" becomes 3 to 10. An empty side
                        // leaves that bound at the value it already had.
                        if (ga.fromx > ga.tox)
                        {
                            int tmp = ga.fromx;
                            ga.fromx = ga.tox;
                            ga.tox = tmp;
                        }
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.fromx = 0;
                        ga.tox = Int32.MaxValue;
                    }
                }
                // "すべて" leaves ctypex unset, so MakeData runs no X count filter.
                if (!flag && ("すべて" != countX))
                {
                    match = anyRegex.Match(countX);
                    if (match.Success && !flag)
                    {
                        ga.ctypex = "Match";
                        value = anyRegex.Replace(countX, "${pat}");
                        sonota = anyRegex.Replace(countX, "${sonota}");
                        ga.matchx = value;
                        flag = true;
                    }
                }
                if (flag && (sonota != ""))
                {
                    ga.otherx = true;
                }
            }
            catch (Exception)
            {
            }
            // Y is parsed the same way, filling the y fields and othery.
            flag = false;
            sonota = "";
            try
            {
                match = topRegex.Match(countY);
                if (match.Success && !flag)
                {
                    ga.ctypey = "Top";
                    value = topRegex.Replace(countY, "${num}");
                    sonota = topRegex.Replace(countY, "${sonota}");
                    try
                    {
                        ga.topy = int.Parse(value);
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.topy = -1;
                    }
                }
                match = atLeastRegex.Match(countY);
                if (match.Success && !flag)
                {
                    ga.ctypey = "件以上";
                    value = atLeastRegex.Replace(countY, "${num}");
                    sonota = atLeastRegex.Replace(countY, "${sonota}");
                    try
                    {
                        ga.mty = int.Parse(value);
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.mty = -1;
                    }
                }
                match = matchRegex.Match(countY);
                if (match.Success && !flag)
                {
                    ga.ctypey = "Match";
                    value = matchRegex.Replace(countY, "${pat}");
                    sonota = matchRegex.Replace(countY, "${sonota}");
                    ga.matchy = value;
                    flag = true;
                }
                match = rangeRegex.Match(countY);
                if (match.Success && !flag)
                {
                    ga.ctypey = "FromTo";
                    value = rangeRegex.Replace(countY, "${from}");
                    toValue = rangeRegex.Replace(countY, "${to}");
                    sonota = rangeRegex.Replace(countY, "${sonota}");
                    if (value == null)
                    {
                        value = "";
                    }
                    if (toValue == null)
                    {
                        toValue = "";
                    }
                    try
                    {
                        if (value != "")
                        {
                            ga.fromy = int.Parse(value);
                        }
                        if (toValue != "")
                        {
                            ga.toy = int.Parse(toValue);
                        }
                        if (ga.fromy > ga.toy)
                        {
                            int tmp = ga.fromy;
                            ga.fromy = ga.toy;
                            ga.toy = tmp;
                        }
                        flag = true;
                    }
                    catch (Exception)
                    {
                        ga.fromy = 0;
                        ga.toy = Int32.MaxValue;
                    }
                }
                if (!flag && ("すべて" != countY))
                {
                    match = anyRegex.Match(countY);
                    if (match.Success && !flag)
                    {
                        ga.ctypey = "Match";
                        value = anyRegex.Replace(countY, "${pat}");
                        sonota = anyRegex.Replace(countY, "${sonota}");
                        ga.matchy = value;
                        flag = true;
                    }
                }
                if (flag && (sonota != ""))
                {
                    ga.othery = true;
                }
            }
            catch (Exception)
            {
            }
            string modifyInput = (string)cmdinfo["ModifyInput"];
            if (modifyInput == null)
            {
                modifyInput = "";
            }
            // Only these three ModifyInput values set a flag; any other value leaves all three
            // unchanged.
            if (modifyInput == "MakeWithIndex")
            {
                ga.make_with_index = true;
            }
            if (modifyInput == "MakeSameFigure")
            {
                ga.make_same_figure = true;
            }
            if (modifyInput == "MakeNumeric")
            {
                ga.make_numeric = true;
            }
            string makeInput = (string)cmdinfo["MakeInput"];
            if (makeInput == null)
            {
                makeInput = "";
            }
            // "0" counts as no MakeInput.
            if (makeInput == "0")
            {
                makeInput = "";
            }
            ga.make_input = makeInput;
            // The data suffix names outputX.vdt in ReloadCSV and the bound file in VMSCat, so an
            // empty suffix becomes "x", giving outputx.vdt.
            string dataSuffix = (string)cmdinfo["DataSuffix"];
            if (dataSuffix == null)
            {
                dataSuffix = "";
            }
            if (dataSuffix == "")
            {
                dataSuffix = "x";
            }
            ga.dsuffix = dataSuffix;
            return 0;
        }

        /// <summary>
        /// True when either count reaches 50. For example, (60, 0) and (0, 50) give true, while
        /// (49, 49) gives false. MakeData passes the X and Y category totals.
        /// </summary>
        public bool MayBeLateGraph(int xrci, int yrci, int gi)
        {
            if ((xrci >= 50) && (yrci >= 50))
            {
                return true;
            }
            if (xrci >= 50)
            {
                return true;
            }
            if (yrci >= 50)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Shorthand that sets the property on with the toggle flag on.
        /// </summary>
        public bool SetToolBarButtonBoolProp(string tb, string matchstr, string prop)
        {
            return this.SetToolBarButtonBoolProp(tb, matchstr, prop, true, true);
        }

        /// <summary>
        /// Appends one row to toolbar.csv naming a toolbar, a button pattern, a property, its "1"
        /// or "0" value and a toggle flag. Rows accumulate across calls, since only
        /// InitializeSystem deletes the file. The pattern is a regex as built in MakeData, such as
        /// "[" + gi + "]" for one button or \d for all. Returns the result of the append.
        /// </summary>
        public bool SetToolBarButtonBoolProp(string tb, string matchstr, string prop, bool b, bool toggle)
        {
            ToolBarInfo info = new ToolBarInfo();
            info.ToolBar = tb;
            info.MatchStr = matchstr;
            info.Prop = prop;
            info.BoolValue = b ? "1" : "0";
            info.ToggleValue = toggle ? "1" : "0";
            ToolBarInfo[] siary = new ToolBarInfo[1];
            siary[0] = info;
            return CSVParamFunc.AppendCSVFile(siary, this.outtoolbar);
        }

        /// <summary>
        /// Writes each status message as a line on standard output.
        /// </summary>
        public void SendStatus(string msg1line)
        {
            Console.Out.WriteLine(msg1line);
        }
    }
}
