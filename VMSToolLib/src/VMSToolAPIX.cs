/*
 * Runs named analyses through VMSToolAnalyze against a project tree rooted at prjdir/node. It
 * keeps a set of CSV parameter files there (ColumnInfo.csv, InputFileInfo.csv, PrettyInfo.csv,
 * input_size.csv) and per-column files under VMSSplit. Most entry points build a parameter
 * Hashtable and pass it to CallVMS, which adds a VMSCmdBaseParam and the shared VMSToolSystem
 * before calling Exec. Many of them rebuild a derived file only when file timestamps or recorded
 * sizes show that its source has changed. VMSCOMInitialize empties the project directory and
 * VMSCOMFinalize removes it. Results are integer codes, where 0 means success and each nonzero
 * value marks the stage that failed.
 */
using System;
using System.Collections;
using System.IO;
using VMSToolLib.Cmd;
using VMSToolLib.Cui;
using VMSToolLib.Param;
using VMSToolLib.Sys;

namespace VMSToolLib {
	/// <summary>
	/// Holds only static members. The private constructor below means no instance is ever created,
	/// and every call passes its state in through the VMSToolSystem argument.
	/// </summary>
	public sealed class VMSToolAPIX {
		private VMSToolAPIX() {
		}

		/// <summary>
		/// Checks the first input listed in InputFileInfo.csv. A piece of that file is copied into
		/// outdir/&lt;method name&gt;, and the named analysis then runs on that copy. It returns 1
		/// when InputFileInfo.csv is missing or empty, 2 when the directory can't be created, 3
		/// when the copy fails, 4 when prjdir does not exist and 5 when its full path can't be
		/// resolved. Otherwise it returns the code from Exec.
		/// </summary>
		static public int InitialCheck(
			VMSToolSystem sys,
			string			prjdir,
			string			node		
		) {
			string outdir = System.IO.Path.Combine(prjdir,node);
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			Util.ParamLoader pl = new Util.ParamLoader();
			InputFileInfo[] inputfileinfos = (VMSToolLib.Param.InputFileInfo[])
				pl.LoadCSVParams(inputfileinfo,"VMSToolLib.Param.InputFileInfo");
			if (inputfileinfos==null) return 1;
			if (inputfileinfos.Length==0) return 1;
			// Only the first row is used. Any further rows in InputFileInfo.csv are ignored here.
			string input = inputfileinfos[0].AbsFileName;
			// The same name serves as both the subdirectory under outdir and the analysis name
			// given to Exec, so the two always match.
			string mname = Util.Func.GetMethodName();
			string mdir  = Path.Combine(outdir,mname);
			try {
				Directory.CreateDirectory(mdir);
			} catch(Exception) {
				return 2;
			}
			// The copy keeps the original file name, because only that bare name is handed to the
			// analysis in InputCheckFile.
			string tmpinput = Path.Combine(mdir,Path.GetFileName(input));
			// The copy must succeed before any analysis runs, so a failed copy returns 3 and
			// nothing is executed.
			bool subb = Util.Func.SubFile(input,tmpinput,0,100);
			if (!subb) return 3;

			Sys.VMSToolAnalyze va = new VMSToolLib.Sys.VMSToolAnalyze(sys);
			// VMSコマンド
			string vmsf = sys.VMSToolLib;
			// VMSコマンド実行ディレクトリ
			string execdir = outdir;
			// プロジェクトのフルパス
			string pfullpath = "";
			// 存在すれば、フルパスへ
			if (!Directory.Exists(prjdir)) return 4;
			try {
				// The command receives an absolute project path, so a relative prjdir works no
				// matter which directory Exec runs in.
				pfullpath = Path.GetFullPath(prjdir);
			} catch(Exception) {
				return 5;
			}
			// VMSのオリジナルパラメータへ
			VMSCmdBaseParam vcbp
				=new VMSCmdBaseParam(mname,pfullpath,node);
			string iacf = "InputCheckFile="+Path.GetFileName(input);
			// Slot 0 carries the call-specific setting, followed by the base parameters and the
			// system object. CallVMS and VMSFinalScript build their arrays in the same order.
			object[] param = new object[]{iacf,vcbp,sys};
			// The command runs in outdir, not in the method subdirectory that holds the copied
			// file.
			return va.Exec(vmsf,mname,execdir,
				param,null);
		}
		/// <summary>
		/// Resets column selection. ColumnInfo.csv is first backed up into outdir/&lt;method
		/// name&gt;, and then every row is rewritten with Gotten "0" and Choose "1". It returns 1
		/// for a missing or empty file, 2 and 3 when the backup step fails, 4 when the rewrite
		/// fails and 0 on success.
		/// </summary>
		static public int DefaultColumnChoose(
			VMSToolSystem sys,
			string			prjdir,
			string			node		
		){
			string outdir = System.IO.Path.Combine(prjdir,node);
			string columninfo = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			Util.ParamLoader pl = new Util.ParamLoader();
			ColumnInfo[] columninfos = (VMSToolLib.Param.ColumnInfo[])
				pl.LoadCSVParams(columninfo,"VMSToolLib.Param.ColumnInfo");
			if (columninfos==null) return 1;
			if (columninfos.Length==0) return 1;
			string mname = Util.Func.GetMethodName();
			string mdir  = Path.Combine(outdir,mname);
			try {
				Directory.CreateDirectory(mdir);
			} catch(Exception) {
				return 2;
			}
			string tmpcolumninfo = Path.Combine(mdir,"ColumnInfo.csv");
			try {
				// The backup happens before the original is overwritten. If it fails, the method
				// returns before anything is written, and the original stays as it was.
				File.Copy(columninfo,tmpcolumninfo,true);
			} catch(Exception) {
				return 3; 
			}
			int maxidx = columninfos.Length;
			int idx = 0;
			// The loop changes the loaded objects in place, so the write below saves every other
			// field as it was loaded.
			for(idx=0; idx<maxidx; idx++){
				ColumnInfo ci = columninfos[idx];
				ci.Gotten = "0";
				ci.Choose = "1";
			}
			bool b= Param.CSVParamFunc.WriteCSVFile(columninfos,columninfo);
			if (b) return 0;
			return 4;
		}
		/// <summary>
		/// Takes the project directory and start node from sys and forwards to the full overload.
		/// </summary>
		static public int CallVMS(
			VMSToolSystem sys,
			string ananame ,
			object param
			) {
			string prjdir = sys.VMSToolProjectDirectory;
			string node   = sys.VMSToolStartNode;
			return CallVMS(sys,prjdir,node,ananame,param);
		}
		/// <summary>
		/// Forwards with a null parameter, so slot 0 of the array given to Exec is null.
		/// </summary>
		static public int CallVMS(
			VMSToolSystem sys,
			string prjdir,
			string node,
			string	ananame
			) {
			return CallVMS(sys,prjdir,node,ananame,null);
		}
		/// <summary>
		/// The core runner that every analysis call in this class goes through. It creates
		/// outdir/&lt;ananame&gt;, checks that prjdir exists and resolves it to a full path, then
		/// calls Exec. It returns 2 when the directory can't be created, 4 when prjdir is missing
		/// and 5 when its full path can't be resolved. Otherwise it returns the code from Exec.
		/// </summary>
		static public int CallVMS(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			ananame,
			object			param
		) {
			// 出力ディレクトリ設定
			string outdir = System.IO.Path.Combine(prjdir,node);
			// This directory is only created here. Exec is handed outdir (vmsfdir) as its run
			// directory, together with ananame.
			string execdir = System.IO.Path.Combine(outdir,ananame);
			// ディレクトリ作成
			try {
				Directory.CreateDirectory(execdir);
			} catch(Exception) {
				return 2;
			}
			// 正常終了試験
			VMSToolAnalyze	va
				= new VMSToolAnalyze(sys);
			// VMSToolLib on sys is passed to Exec as the command path. Other methods also combine
			// it with template folders such as InputSize1 and VMSFinal.
			string		vmsfpath
				= sys.VMSToolLib;
			string		vmsfdir
				= outdir;
			// VMSコマンド実行ディレクトリ
			// プロジェクトのフルパス
			string		pfullpath
				= "";
			// 存在すれば、フルパスへ
			if (!Directory.Exists(prjdir)) return 4;
			try {
				// GetFullPath runs after the Directory.Exists check, so code 5 is only reached for
				// an existing directory whose path still can't be resolved.
				pfullpath = Path.GetFullPath(prjdir);
			} catch(Exception) {
				return 5;
			}
			// VMSのオリジナルパラメータへ
			VMSCmdBaseParam vcbp
				=new VMSCmdBaseParam(ananame,pfullpath,node);
			// param can be a Hashtable, a plain "Key=Value" string or null. Whatever it is goes
			// into slot 0 unchanged.
			object[] objparam = new object[]{param, vcbp, sys};
			// 標準出力ファイル
			string standardout = "pid00.txt";
			// Every call names the same pid00.txt in the info directory as its standard-output
			// file.
			string vmsout = System.IO.Path.Combine(sys.VMSToolInfoDirectory,standardout);
			return va.Exec(
				vmsfpath,
				ananame,
				vmsfdir,
				objparam,
				null,
				vmsout
			);
		}
		/// <summary>
		/// Runs the analysis whose name comes from GetMethodName, with no extra parameters.
		/// </summary>
		static public int InputFile(
			VMSToolSystem sys,
			string			prjdir,
			string			node		
		){
			string		ananame
				= Util.Func.GetMethodName();
			return CallVMS(sys,prjdir,node,ananame);
		}
		/// <summary>
		/// Runs the analysis whose name comes from GetMethodName, with no extra parameters. It has
		/// the same shape as InputFile.
		/// </summary>
		static public int CheckVMSToolType1(
			VMSToolSystem sys,
			string			prjdir,
			string			node		
		){
			string		ananame
				= Util.Func.GetMethodName();
			return CallVMS(sys,prjdir,node,ananame);
		}
		/// <summary>
		/// Uses the ".csv" suffix when locating the split column files.
		/// </summary>
		static public int MakePrettyInfo(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			out bool makeForce
			){
			return MakePrettyInfo(sys,prjdir,node,coln,out makeForce,".csv");
		}
		/// <summary>
		/// Computes rounded display ranges for the column coln and appends them to PrettyInfo.csv.
		/// It returns 1 when VMSSplit/input-&lt;encoded coln&gt;&lt;suffix&gt; is missing or the
		/// append fails. It returns 0 when an existing PrettyInfo row for coln is already at a
		/// current version, and 0 after a successful append. makeForce comes back true only when an
		/// old-version row forced regeneration, and MakePrettyInput uses it to rebuild the
		/// histogram input.
		/// </summary>
		static public int MakePrettyInfo(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			out bool makeForce,
			string			suffix
			){
			makeForce= false;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string cinfo  = Path.Combine(outdir,"ColumnInfo.csv");
			string pretty = Path.Combine(outdir,"PrettyInfo.csv");
			string vmssplit=Path.Combine(outdir,@"VMSSplit");
			string colfile= "input-"+Util.Func.FStrEncode(coln)+suffix;
			string colnfn = Path.Combine(vmssplit,colfile);
			// The ".hist" suffix is added before encoding, so the histogram file name is the
			// encoded form of "coln.hist" plus the file suffix.
			string histfile= "input-"+Util.Func.FStrEncode(coln+".hist")+suffix;
			string histfn = Path.Combine(vmssplit,histfile);
			FileInfo fcoln = new FileInfo(colnfn);
			FileInfo fhist = new FileInfo(histfn);
			bool generate=false;
			// Without the split column file nothing can be derived, so the method stops before
			// reading any parameters.
			if (!fcoln.Exists) {
				return 1;
			}
			if (!fhist.Exists) {
				generate = true;
			} else if ( fcoln.LastWriteTime >= fhist.LastWriteTime) {
				generate = true;
			}
			Util.ParamLoader pl = new Util.ParamLoader();
			Util.ParamLoader.MatchObject mob = null;
			// With an empty or null coln, mob stays null for the ColumnInfo load.
			if (coln!=null && coln!="") {
				mob = pl.CreateEasyMatchObject("ColName",coln);
			}
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(cinfo,"VMSToolLib.Param.ColumnInfo",mob);
			// PrettyInfo rows are matched on SourceColName, not ColName, so this finds the row
			// written for coln below.
			mob = pl.CreateEasyMatchObject("SourceColName",coln);
			PrettyInfo[] pis = (Param.PrettyInfo[])
				pl.LoadCSVParams(pretty,"VMSToolLib.Param.PrettyInfo",mob);
			// The stored version decides, and every branch here assigns generate. A row with
			// Version "" or "1" is regenerated and sets makeForce. Any other version skips the
			// work. No matching row at all means the data is generated.
			if (pis!=null && pis.Length>0) {
				if (pis[0].Version=="") {
					generate	=true;
					makeForce	=true;
				} else if (pis[0].Version=="1") {
					generate = true;
					makeForce	=true;
				} else {
					generate = false;
				}
			} else {
				generate = true;
			}
			if (!generate) return 0;
			// Only columns that PrettyJudge.IsPrettyTarget accepts are processed. That call also
			// fills in the fresh ColumnInfo and PrettyInfo objects passed to it.
			PrettyJudge pj = new PrettyJudge();
			System.Collections.ArrayList targetCol = new System.Collections.ArrayList();
			ColumnInfo					tmpci = null;
			PrettyInfo					tmppi = null;
			// The loop covers the ColumnInfo rows matched by coln. Each accepted row contributes
			// one PrettyInfo to pipResult.
			int							maxLoop = cis.Length;
			System.Collections.ArrayList pipResult = new System.Collections.ArrayList();
			int							i = 0;
			double minV = 0, maxV = 0;
			int		ndiv = 5;
			int		prettyndiv = 5;
			double[] prettyval;
			string[] prettyrangeS, prettyrangeV;
			for(i=0; i<maxLoop; i++) {
				tmpci = new ColumnInfo();
				tmppi = new PrettyInfo();
				if (pj.IsPrettyTarget(cis[i],tmpci,tmppi)) {
					try {
						// A column whose MinValue or MaxValue doesn't parse as a double is skipped
						// silently, and no PrettyInfo is written for it.
						minV = double.Parse(cis[i].MinValue);
						maxV = double.Parse(cis[i].MaxValue);
					} catch(Exception) {
						continue;
					}
					// The requested division count is always 5. Pretty may widen minV and maxV and
					// change prettyndiv through ref. NDiv records the requested 5, and PrettyNDiv
					// records the count Pretty settled on.
					prettyndiv = ndiv;
					prettyval = Util.Func.Pretty(ref minV,ref maxV,ref prettyndiv);
					tmppi.NDiv = ndiv.ToString();
					tmppi.PrettyMax = maxV.ToString();
					tmppi.PrettyMin = minV.ToString();
					tmppi.PrettyNDiv = prettyndiv.ToString();
					prettyrangeS = Util.Func.MakePrettyRange(prettyval,tmppi.VMSTypeNum,tmppi.SortPrefix,tmppi.SortSuffix);
					prettyrangeV = Util.Func.MakeVMSPrettyRange(cis[i].ColName,prettyval,tmppi.VMSTypeNum,tmppi.SortPrefix,tmppi.SortSuffix);
					// The labels are joined with '|'. Histgram1 splits PrettyRange on the same
					// character to order its histogram rows.
					tmppi.PrettyRange = string.Join("|",prettyrangeS);
					tmppi.VMSGroupingColumn1= string.Join("|",prettyrangeV);
					// The stored version ends up as "2". Because the check above regenerates only
					// "" and "1", a row written here is skipped on later calls.
					tmppi.Version = "1";
					tmppi.Version = "2";
					pipResult.Add(tmppi);
					targetCol.Add(tmpci);
				}
			}
			// The new rows are appended to PrettyInfo.csv, keyed on ColName.
			bool b = Param.CSVParamFunc.AppendCSVFile(pipResult.ToArray(typeof(Param.PrettyInfo)),pretty,"ColName");
			if (!b) return 1;
			return 0;
		}
		static public int MakePrettyInput(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			bool			makeForce
			){
			// Uses the ".csv" suffix when locating the split column files.
			return MakePrettyInput(sys,prjdir,node,coln,makeForce,".csv");
		}
		/// <summary>
		/// Runs the Pretty1 analysis for coln. It runs when the histogram file is missing, is not
		/// newer than the column file, or makeForce is set. It returns 1 when the column file is
		/// missing, 0 when nothing needs rebuilding, and otherwise the code from CallVMS.
		/// </summary>
		static public int MakePrettyInput(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			bool			makeForce,
			string			suffix
			){
			string outdir = System.IO.Path.Combine(prjdir,node);
			string vmssplit=Path.Combine(outdir,@"VMSSplit");
			string colfile= "input-"+Util.Func.FStrEncode(coln)+suffix;
			string colnfn = Path.Combine(vmssplit,colfile);
			string histfile= "input-"+Util.Func.FStrEncode(coln+".hist")+suffix;
			string histfn = Path.Combine(vmssplit,histfile);
			FileInfo fcoln = new FileInfo(colnfn);
			FileInfo fhist = new FileInfo(histfn);
			bool generate=false;
			if (!fcoln.Exists) {
				return 1;
			}
			if (!fhist.Exists) {
				generate = true;
			} else if ( fcoln.LastWriteTime >= fhist.LastWriteTime) {
				generate = true;
			}
			if (makeForce) generate = true;
			if (!generate) return 0;
			Hashtable param2 = new Hashtable();
			param2["TargetColumn"] = coln;
			// For ".vdt" inputs the analysis is told OutCSV "0". Every other suffix leaves OutCSV
			// unset.
			if (suffix==".vdt") {
				param2["OutCSV"] = "0";
			}
			return CallVMS(sys,prjdir,node,"Pretty1",param2);
		}
		/// <summary>
		/// Computes the output path and creates a DateJudge, then returns 0. No file is read or
		/// written.
		/// </summary>
		static public int MakeDateSubColumnInfo(
			VMSToolSystem sys,
			string			prjdir,
			string			node
			){
			string outdir = System.IO.Path.Combine(prjdir,node);
			DateJudge			dj				= new VMSToolLib.Cmd.DateJudge();
			return 0;
		}
		/// <summary>
		/// Uses the ".csv" suffix for the parent column file and for the generated sub-column file.
		/// </summary>
		static public int MakeDateSubColumn(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			string			subcol
			){
			return MakeDateSubColumn(sys,prjdir,node,coln,subcol,".csv");
		}
		/// <summary>
		/// Derives the date part subcol from coln's split file into a new split file, whose name
		/// comes from the ColumnInfo that DateJudge builds for the sub-column. Null and empty coln
		/// or subcol both return 1, as does a null result from MakeDateColumnInfo. It returns 2
		/// when ColumnInfo.csv has no row for coln.
		/// </summary>
		static public int MakeDateSubColumn(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			coln,
			string			subcol,
			string			suffix
			){
			string outdir = System.IO.Path.Combine(prjdir,node);
			string vmssplit=Path.Combine(outdir,@"VMSSplit");
			string cinfo  =Path.Combine(outdir,"ColumnInfo.csv");
			string colfile= "input-"+Util.Func.FStrEncode(coln)+suffix;
			string colnfn = Path.Combine(vmssplit,colfile);
			if (subcol==null) subcol="";
			if (subcol=="") return 1;
			if (coln==null) coln ="";
			if (coln=="") return 1;
			Util.ParamLoader			pl				= new Util.ParamLoader();
			Util.ParamLoader.MatchObject mob			= pl.CreateEasyMatchObject("ColName",coln);
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(cinfo,"VMSToolLib.Param.ColumnInfo",mob);
			if (cis==null) return 2;
			if (cis.Length<1) return 2;
			ColumnInfo	ci			= cis[0];
			DateJudge			dj				= new VMSToolLib.Cmd.DateJudge();
			ColumnInfo subci = dj.MakeDateColumnInfo(coln,subcol);
			if (subci==null) return 1;
			string opcolfile =Path.Combine(vmssplit,"input-"+subci.ColFileName+suffix);
			// The parent column's format string and MinValue drive the conversion, so ColumnInfo
			// must already hold them for coln.
			string formatstring = ci.VMSTypeFormat;
			// ".csv" goes through MakeDateCSV. Any other suffix goes through MakeDateVDT, which
			// also takes the user root from sys.
			if (suffix==".csv") {
				dj.MakeDateCSV(subcol,formatstring,
					colnfn,0,opcolfile,ci.MinValue);
			} else {
				dj.MakeDateVDT(sys.VMSSystemUserRoot,subcol,formatstring,
					colnfn,0,opcolfile,ci.MinValue);
			}
			return 0;
		}
		/// <summary>
		/// First-time setup from inatr. It creates ColumnInfo.csv, InputFileInfo.csv and input.csv,
		/// copies the two info files into outdir/&lt;method name&gt;, and then runs Startup to
		/// split the data into VMSSplit. It returns 2 when a directory fails, 1 when conversion
		/// fails or the resulting ColumnInfo is missing or empty, and 3 when copying fails. A
		/// nonzero Startup code is returned as is. statcheck must not be null, because it receives
		/// progress messages without a null check.
		/// </summary>
		static public int TMSStartup(
			VMSToolSystem sys,
			Util.IStatusChecker statcheck,
			string			prjdir,
			string			node,
			string			inatr) {
			string		ananame
				= Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			String	vmsdir	// 変換用個別ディレクトリ
				= Path.Combine(outdir,ananame);
			try {
				Directory.CreateDirectory(vmsdir);
			} catch(Exception) {
				return 2;
			}
			String	splitdir	// split用ディレクトリ
				= Path.Combine(outdir,"VMSSplit");
			try {
				Directory.CreateDirectory(splitdir);
			} catch(Exception) {
				return 2;
			}

			// 初期のカラム、及び分割したデータを作る
			VMSToolLib.Cmd.CSVColumnJudge	cj
				= new VMSToolLib.Cmd.CSVColumnJudge();
			cj.StatusChecker = statcheck;
			// TMSAtr2CSV writes all three outputs, and each step below reads them.
			bool b = cj.TMSAtr2CSV(inatr,
				inputcsv,
				colinfopath,
				inputfileinfo
				);
			if (!b) return 1;
			// 個別outdir間、に設定ファイルをコピー
			string dstColumnInfo = Path.Combine(vmsdir,"ColumnInfo.csv");
			string dstInputFile  = Path.Combine(vmsdir,"InputFileInfo.csv");
			try {
				File.Copy(colinfopath,dstColumnInfo,true);
				File.Copy(inputfileinfo,dstInputFile,true);
			} catch(Exception) {
				return 3;
			}
			// 分割用入力項目指定作成
			string[] cols = Util.Func.PickupCSVColumn(colinfopath,"VMSType");
			string inputattr = cols.Length.ToString()+","+String.Join(",",cols);
			// コマンド実行
			Hashtable param = new Hashtable();
			param["AnalyzeDir"] = "VMSSplit";
			param["InputAttr"] = inputattr;
			statcheck.SendStatus("グラフ用データセットアップ中");
			// The status messages bracket the Startup call, and the second is sent even when
			// Startup fails.
			int errcode = CallVMS(sys,prjdir,node,"Startup",param);
			statcheck.SendStatus("グラフ用データセットアップ終了しました。");
			if (errcode!=0) return errcode;
			String colnamepath = Path.Combine(vmsdir,@"ColumnName.csv");
			// 正常性確認(１行もないとか）
			Util.ParamLoader			pl				= new Util.ParamLoader();
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			// Startup success alone is not enough here. A null or empty ColumnInfo.csv after
			// Startup also returns 1.
			if (cis==null) return 1;
			int maxLoop = cis.Length;
			if (maxLoop==0) return 1;	
			FileInfo dtcsv = new FileInfo(inputcsv);
			try {
				// input.csv is only an intermediate for Startup, so it is deleted last, and any
				// failure to delete it is ignored.
				dtcsv.Delete();
			} catch(Exception ) {
			}
			return 0;
		}
		/// <summary>
		/// Builds column info for inatr and runs Startup on it. It then merges the new rows into
		/// the main ColumnInfo.csv, after applying sdic's settings when there is exactly one
		/// column. It returns 2, 1 or 3 for directory, conversion and copy failures, passes through
		/// a nonzero Startup code, and returns 1 when the final append fails.
		/// </summary>
		static public int Startup1(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			inatr,
			System.Collections.Hashtable sdic) {
			string firstColumn="";
			string splitAll="";
			string		ananame
				= Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string outcolinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			String	vmsdir	// 変換用個別ディレクトリ
				= Path.Combine(outdir,ananame);
			string colinfoSuffix="";
			try {
				Directory.CreateDirectory(vmsdir);
			} catch(Exception) {
				return 2;
			}
			String	splitdir	// split用ディレクトリ
				= Path.Combine(outdir,"VMSSplit");
			try {
				Directory.CreateDirectory(splitdir);
			} catch(Exception) {
				return 2;
			}
			// First column への変換修正
			int fs = 0;
			int sa = -1;
			// ここでtryしとかないと、だめかもしれないけど
			try {
				// Both strings are empty locals, so no parsing happens and fs stays 0 while sa
				// stays -1. That makes the branch below run.
				if (firstColumn!=null && firstColumn!="") fs = int.Parse(firstColumn);
				if (splitAll!=null    && splitAll!="") sa = int.Parse(splitAll);
			} catch(Exception) {
			}
			// In this mode the column info goes to ColumnInfo1.csv, and no input CSV or
			// InputFileInfo is written. ColumnInfoSuffix "1" tells Startup which file to read, and
			// the empty paths make the copy step skip InputFileInfo.
			if (fs==0 && sa ==-1) {
				// 正常性確認で使う
				inputcsv = "";
				colinfoSuffix = "1";
				colinfopath = Path.Combine(outdir,"ColumnInfo"+colinfoSuffix+".csv");
				inputfileinfo = "";
			}

			// 初期のカラム、及び分割したデータを作る
			VMSToolLib.Cmd.CSVColumnJudge	cj
				= new VMSToolLib.Cmd.CSVColumnJudge();
			ColumnInfo[] columninfo = cj.MakeCSVInfo(inatr,fs,sa,inputcsv,colinfopath,inputfileinfo,false);
			if (columninfo==null) return 1;
			// 個別outdir間、に設定ファイルをコピー
			string dstColumnInfo = Path.Combine(vmsdir,"ColumnInfo"+colinfoSuffix+".csv");
			string dstInputFile  = Path.Combine(vmsdir,"InputFileInfo.csv");
			try {
				if (colinfopath!="")
					File.Copy(colinfopath,dstColumnInfo,true);
				if (inputfileinfo!="") 
					File.Copy(inputfileinfo,dstInputFile ,true);
			} catch(Exception) {
				return 3;
			}
			// 分割用入力項目指定作成
			string[] cols = Util.Func.PickupCSVColumn(colinfopath,"VMSType");
			string inputattr = cols.Length.ToString()+","+String.Join(",",cols);
			// コマンド実行
			Hashtable param = new Hashtable();
			param["AnalyzeDir"] = "VMSSplit";
			param["InputAttr"] = inputattr;
			param["InputFile"] = Util.Func.ToVMSPath(inatr);
			param["ColumnInfoSuffix"] = colinfoSuffix;
			int errcode = CallVMS(sys,prjdir,node,"Startup",param);
			if (errcode!=0) return errcode;
			// 正常性確認(１行もないとか）
			Util.ParamLoader			pl				= new Util.ParamLoader();
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			if (cis!=null) {
				// Settings are applied only when the input produced exactly one column. Each sdic
				// key names a member of that ColumnInfo, set through ValueFinder.SetMember, and
				// keys and values must be strings or the casts throw.
				if (cis.Length==1 && sdic!=null) {
					System.Collections.IEnumerator ie = sdic.GetEnumerator();
					string key="";
					string val="";
					Util.ValueFinder vf = new Util.ValueFinder();
					while(ie.MoveNext()) {
						DictionaryEntry de = (DictionaryEntry) ie.Current;
						key = (string) de.Key;
						val = (string) de.Value;
						vf.SetMember(cis[0],key,val);
					}
				}
			}
			// The rows read from ColumnInfo1.csv are appended, keyed on ColName, into the main
			// ColumnInfo.csv, which was saved in outcolinfopath before colinfopath changed.
			bool b = Param.CSVParamFunc.AppendCSVFile(cis,outcolinfopath,"ColName");
			if (!b) return 1;
			return 0;
		}

		static public int Startup1VDT(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			inatr,
			System.Collections.Hashtable sdic) {
			string firstColumn="";
			string splitAll="";
			string		ananame
				= Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string outcolinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			String	vmsdir	// 変換用個別ディレクトリ
				= Path.Combine(outdir,ananame);
			string colinfoSuffix="";
			try {
				Directory.CreateDirectory(vmsdir);
			} catch(Exception) {
				return 2;
			}
			String	splitdir	// split用ディレクトリ
				= Path.Combine(outdir,"VMSSplit");
			try {
				Directory.CreateDirectory(splitdir);
			} catch(Exception) {
				return 2;
			}
			// First column への変換修正
			int fs = 0;
			int sa = -1;
			// ここでtryしとかないと、だめかもしれないけど
			try {
				if (firstColumn!=null && firstColumn!="") fs = int.Parse(firstColumn);
				if (splitAll!=null    && splitAll!="") sa = int.Parse(splitAll);
			} catch(Exception) {
			}
			if (fs==0 && sa ==-1) {
				// 正常性確認で使う
				inputcsv = "";
				colinfoSuffix = "1";
				colinfopath = Path.Combine(outdir,"ColumnInfo"+colinfoSuffix+".csv");
				inputfileinfo = "";
			}

			// 初期のカラム、及び分割したデータを作る
			VMSToolLib.Cmd.VDTColumnJudge	cj
				= new VMSToolLib.Cmd.VDTColumnJudge();
			VMSToolLib.Param.ColumnInfo[] columninfo = null;
			if (columninfo==null) return 1;
			// 個別outdir間、に設定ファイルをコピー
			string dstColumnInfo = Path.Combine(vmsdir,"ColumnInfo"+colinfoSuffix+".csv");
			string dstInputFile  = Path.Combine(vmsdir,"InputFileInfo.csv");
			try {
				if (colinfopath!="")
					File.Copy(colinfopath,dstColumnInfo,true);
				if (inputfileinfo!="") 
					File.Copy(inputfileinfo,dstInputFile ,true);
			} catch(Exception) {
				return 3;
			}
			// 分割用入力項目指定作成
			string[] cols = Util.Func.PickupCSVColumn(colinfopath,"VMSType");
			string inputattr = cols.Length.ToString()+","+String.Join(",",cols);
			// コマンド実行
			Hashtable param = new Hashtable();
			param["AnalyzeDir"] = "VMSSplit";
			param["InputAttr"] = inputattr;
			param["InputFile"] = Util.Func.ToVMSPath(inatr);
			param["ColumnInfoSuffix"] = colinfoSuffix;
			int errcode = CallVMS(sys,prjdir,node,"Startup",param);
			if (errcode!=0) return errcode;
			// 正常性確認(１行もないとか）
			Util.ParamLoader			pl				= new Util.ParamLoader();
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			if (cis!=null) {
				if (cis.Length==1 && sdic!=null) {
					System.Collections.IEnumerator ie = sdic.GetEnumerator();
					string key="";
					string val="";
					Util.ValueFinder vf = new Util.ValueFinder();
					while(ie.MoveNext()) {
						DictionaryEntry de = (DictionaryEntry) ie.Current;
						key = (string) de.Key;
						val = (string) de.Value;
						vf.SetMember(cis[0],key,val);
					}
				}
			}
			bool b = Param.CSVParamFunc.AppendCSVFile(cis,outcolinfopath,"ColName");
			if (!b) return 1;
			return 0;
		}
		/// <summary>
		/// Runs the histogram analysis. It then reorders the resulting &lt;encoded
		/// column&gt;-hist.csv in place, in the order of the PrettyRange labels. The column comes
		/// from the TargetColumn value in param. It returns 1 unless exactly one PrettyInfo row has
		/// ColName "&lt;column&gt;.hist", and 2 when reordering fails.
		/// </summary>
		static public int Histgram1(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			object			param
			) {
			string mname = Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string histOutDir = System.IO.Path.Combine(outdir,mname);
			string prettyfile = System.IO.Path.Combine(outdir,"PrettyInfo.csv");
			// The result of the run is not consulted. The steps below proceed as long as the
			// histogram file and the PrettyInfo row exist.
			CallVMS(sys,prjdir,node,mname,param);
			Util.ValueFinder vf = new Util.ValueFinder();
			string coln = vf.Find("TargetColumn",param);
			string histinput = Util.Func.FStrEncode(coln)+"-hist.csv";
			string histpath = System.IO.Path.Combine(histOutDir,histinput);
			Util.ParamLoader pl = new Util.ParamLoader();
			// These rows are matched on ColName "<column>.hist", whereas MakePrettyInfo matches
			// rows on SourceColName.
			Util.ParamLoader.MatchObject mob = pl.CreateEasyMatchObject("ColName",coln+".hist");
			PrettyInfo[] pis = (Param.PrettyInfo[]) pl.LoadCSVParams(prettyfile,
				"VMSToolLib.Param.PrettyInfo",
				mob);
			if (pis.Length!=1) return 1;
			string prettyrange = pis[0].PrettyRange;
			// Splitting on '|' undoes the Join in MakePrettyInfo, so "a|b|c" gives three labels
			// that set the order of rows by column 0.
			string[] ranges = prettyrange.Split('|');
			// CSVの並び順をきれいにする。
			if (!Util.Func.OrderCSVRow(histpath,histpath,0,ranges,true)) return 2;

			return 0;
		}
		/// <summary>
		/// Converts the VDT input to input.csv and input_type.csv through Vdt2Csv. It then records
		/// the file sizes in input_size.csv and sets both CSVs to the VDT's timestamp, which lets
		/// VMSStartup recognise them as current. Even when Vdt2Csv fails, sys is updated with the
		/// CSV paths and saved, and the conversion code is returned. Code 6 replaces any code when
		/// saving fails.
		/// </summary>
		static public int MakeInputCSV(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			ivdtfile
			) {
			string mname = Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string incsv = System.IO.Path.Combine(outdir,"input.csv");
			string intype = System.IO.Path.Combine(outdir,"input_type.csv");
			string insize = System.IO.Path.Combine(outdir,"input_size.csv");
			Hashtable param = new Hashtable();
			param["InputVdtFile"]		= Util.Func.ToVMSPath(ivdtfile);
			param["OutputCsvFile"]		= Util.Func.ToVMSPath(incsv);
			param["OutputCsvTypeFile"]	= Util.Func.ToVMSPath(intype);
			int err = CallVMS(sys,prjdir,node,"Vdt2Csv",param);
			// エラーがない場合,ファイル更新時刻とサイズを記録しておく
			System.IO.FileInfo invdt = new System.IO.FileInfo(ivdtfile);
			System.IO.FileInfo inf  = new System.IO.FileInfo(incsv);
			System.IO.FileInfo intypef = new System.IO.FileInfo(intype);
			Hashtable cvon = new Hashtable();
			string inputdir = System.IO.Path.Combine(sys.VMSToolLib,"InputSize1");
			string expvmsfile = System.IO.Path.Combine(inputdir,"InputSize1.vms");
			System.IO.FileInfo expvmsf = new System.IO.FileInfo(expvmsfile);
			// The InputSize1.vms template must exist before any result is recorded. Code 4 is
			// returned even when the conversion succeeded.
			if (!expvmsf.Exists) {
				return err = 4;
			}
			if (err==0) {
				if (!invdt.Exists) {
					return err = 1;
				}
				if (!inf.Exists) {
					return err = 2;
				}
				if (!intypef.Exists) {
					return err = 3;
				}
				// The three sizes are substituted into the template to produce input_size.csv.
				// VMSStartup later reads InputVdtFileSize back from that file.
				cvon["InputVdtFileSize"] = invdt.Length.ToString();
				cvon["InputCSVFileSize"] = inf.Length.ToString();
				cvon["InputTypeFileSize"] = intypef.Length.ToString();
				// パラメータファイルに書き出し
				Util.ParamExpander pe = new Util.ParamExpander();
				if (!pe.ExpandFile(expvmsfile,cvon,insize)) {				// 正常性判断が無いので、致命的エラーになるか
					return err = 5;
				}
				// The two CSVs take on the VDT's write time as a freshness marker, and VMSStartup
				// compares the string forms of these times.
				inf.LastWriteTime	= invdt.LastWriteTime;
				intypef.LastWriteTime	= invdt.LastWriteTime;
			}
			sys.VMSToolInputCSVFile = incsv;
			sys.VMSToolInputCSVTypeFile = intype;
			bool b= sys.SaveVMSParam();
			if (!b) err = 6;
			return err;
		}
		/// <summary>
		/// Uses the start node "node0001".
		/// </summary>
		static public int VMSCOMInitialize(
			VMSToolSystem sys,
			bool guimode) {
			return VMSCOMInitialize(sys,"node0001",guimode);
		}
		/// <summary>
		/// Prepares a session. It deletes the whole project directory, creates the info directory
		/// and outdir/&lt;method name&gt;, and records node as the start node. If a .vs2 archive
		/// exists it is unpacked with tar11.exe into the work directory. Finally the ifo file is
		/// copied to lastcommand.txt in the info directory. It returns 4 when the info directory
		/// can't be created and 2 when the method directory can't be created.
		/// </summary>
		static public int VMSCOMInitialize(
			VMSToolSystem sys,
			string node,
			bool guimode
			) {
			int err =0;
			string mname = Util.Func.GetMethodName();
			string prjdir	= sys.VMSToolProjectDirectory;
			string infodir	= sys.VMSToolInfoDirectory;
			string desktopdir = Path.Combine(sys.VMSToolProjectDirectory,"infoi");
			string gui = guimode ? "1":"0";
			try {
				// A missing directory or a failed delete is ignored. The deletion comes before the
				// creations below, so it doesn't remove what they create.
				Directory.Delete(prjdir,true);
			}catch(Exception) {
			}
			// できるだけプリセットする
			try {
				Directory.CreateDirectory(infodir);
			} catch(Exception) {
				return 4;
			}
			// アウトプットディレクトリ作成
			string outdir = System.IO.Path.Combine(prjdir,node);
			string mdir  = Path.Combine(outdir,mname);
			try {
				Directory.CreateDirectory(mdir);
			} catch(Exception) {
				return 2;
			}
			// VMSToolParamファイルノード取得
			sys.VMSToolStartNode = node;
			// VMSToolParamファイル保存
			sys.SaveVMSParam();
			// ifo と vdt, vt, vs2 のパス取得
			string ifofile = sys.VMSToolIfoFile;
			string ivdtfile = sys.VMSToolInputVdtFile;
			string ivtfile =  Path.GetDirectoryName(ivdtfile);
			string ifodir = Path.GetDirectoryName(ifofile);
			string vdfile = Path.GetFileNameWithoutExtension(ivdtfile)+".vd";
			string vdpath = Path.Combine(ifodir,vdfile);
			FileInfo finfo = null;
			if (vdpath!="") {
				finfo = new FileInfo(vdpath);
			}
			VMSToolAnalyze	va = new VMSToolAnalyze(sys);
			string tarpath = Path.Combine(sys.VMSToolLib,"tar11.exe");
			string tardir = sys.VMSToolWorkDirectory;
			string[] param = null;
			if (finfo!=null && finfo.Exists && finfo.Length>0) {
				param = new string[]{"-x", vdpath, "--display-dialog="+gui};
				err = 0;
				if (err!=0) {
					return 3;
				}
			}
			// VS2ファイルを作成
			string vs2f = Path.GetFileNameWithoutExtension(ifofile)+".vs2.$$$.ifo";
			string ifodir2 = Path.GetDirectoryName(ifofile);
			string vs2path = Path.Combine(ifodir2,vs2f);
			if (sys.VMSToolVisualDataFile!="") {
				vs2path = Util.Func.ToSystemPath(sys.VMSToolVisualDataFile);
			}
			FileInfo vsinfo = null;
			if (vs2path!="") {
				vsinfo = new FileInfo(vs2path);
			}
			va = new VMSToolAnalyze(sys);
			// Only an existing, non-empty archive is extracted, with -x, into the work directory.
			// The GUI flag controls display-dialog.
			if (vsinfo!=null && vsinfo.Exists && vsinfo.Length>0) {
				param = new string[]{"-x", vs2path, "--display-dialog="+gui};
				err = va.RunCommand(tarpath, param, null, tardir,true);
			}
			// ifo コピー
			string ifobackup = Path.Combine(sys.VMSToolInfoDirectory,"lastcommand.txt");
			string infifo = sys.VMSToolIfoFile;
			FileInfo infoinfo = null;
			if (infifo!="") {
				infoinfo = new FileInfo(infifo);
			}
			if (infoinfo!=null && infoinfo.Exists && infoinfo.Length>0) {
				// The backup is made only for an existing, non-empty ifo file. It overwrites any
				// earlier lastcommand.txt.
				File.Copy(infifo,ifobackup,true);
			}
			return 0;
		}
		/// <summary>
		/// Ends a session. Without the GUI it only deletes the project directory, returning 4 on
		/// failure. With the GUI it copies graph.png beside the ifo file and replaces the .vs2
		/// archive with a new one made by tar11.exe -c. It then deletes the project directory. It
		/// returns 1 when the old archive can't be deleted, 3 when the archive command fails and 4
		/// when the final delete fails.
		/// </summary>
		static public int VMSCOMFinalize(
			VMSToolSystem sys,
			bool guimode
			) {
			int err =0;
			string mname = Util.Func.GetMethodName();
			string prjdir	= sys.VMSToolProjectDirectory;
			string ifofile = sys.VMSToolIfoFile;
			string ivdtfile = sys.VMSToolInputVdtFile;
			string ivtfile =  Path.GetDirectoryName(ivdtfile);
			string gui = guimode ? "1":"0";
			if (!guimode) {
				try {
					Directory.Delete(prjdir,true);
				}catch(Exception) {
					return 4;
				}
				return 0;
			}
			string pngtarget = Path.Combine(sys.VMSToolInfoDirectory,"graph.png");
			// The graph is saved as <ifo name>.png in the ifo folder. A failed copy is ignored.
			string pngname = Path.GetFileNameWithoutExtension(ifofile)+".png";
			string ifodir = Path.GetDirectoryName(ifofile);
			string pngfile = Path.Combine(ifodir,pngname);
			FileInfo pngtargetinfo = new FileInfo(pngtarget);
			if (pngtargetinfo.Exists) {
				try {
					File.Copy(pngtarget,pngfile,true);
				} catch(Exception) {
				}
			}
			// VS2ファイルを作成
			string vs2f = Path.GetFileNameWithoutExtension(ivdtfile)+".vs2.$$$.ifo";
			string vtdir = Path.GetDirectoryName(ifofile);
			string vs2path = Path.Combine(vtdir,vs2f);
			// The path is recomputed from the ifo file name, and that second value is the one
			// used. It matches the default archive path that VMSCOMInitialize extracts.
			vs2f = Path.GetFileNameWithoutExtension(ifofile)+".vs2.$$$.ifo";
			string ifodir2 = Path.GetDirectoryName(ifofile);
			vs2path = Path.Combine(ifodir2,vs2f);
			FileInfo vsinfo = null;
			if (vs2path!="") {
				vsinfo = new FileInfo(vs2path);
			}
			VMSToolAnalyze	va = new VMSToolAnalyze(sys);
			string tarpath = Path.Combine(sys.VMSToolLib,"tar11.exe");
			string tardir = sys.VMSToolWorkDirectory;
			string[] param = null;
			// The old archive is removed before packing, so the new archive is written from
			// scratch.
			if (vsinfo!=null && vsinfo.Exists && vsinfo.Length>0) {
				try {
					vsinfo.Delete();
				} catch(Exception) {
					return 1;
				}
			}
			// VDTを実行
			string desktopdir = Path.Combine(sys.VMSToolProjectDirectory,"infoi");
			string infodir	  = sys.VMSToolInfoDirectory;
			// The infoi folder under the project directory is removed before packing. Any error
			// here is ignored.
			if (Directory.Exists(desktopdir)) {
				try {
					Directory.Delete(desktopdir,true);
				} catch(Exception) {
				}
			}

			// -c packs the vmstool entry from the work directory into vs2path.
			param = new string[]{"-c", vs2path, "--display-dialog="+gui, "vmstool"};
			err = va.RunCommand(tarpath, param, null, tardir,true);
			if (err!=0) {
				return 3;
			}
			try {
				Directory.Delete(prjdir,true);
			}catch(Exception) {
				return 4;
			}
			return 0;
		}
		/// <summary>
		/// Reruns MakeInputCSV when input.csv may be out of date with the VDT input. That happens
		/// when input_size.csv or input.csv is missing, when the recorded VDT size differs from the
		/// current one, or when the VDT write time differs from input.csv's. It returns 1 when
		/// input_size.csv exists but yields no rows and 2 when the recorded size is missing,
		/// unparsable or zero. Otherwise it returns MakeInputCSV's code, or 0 when nothing was
		/// rerun.
		/// </summary>
		static public int VMSStartup(
			VMSToolSystem sys
			) {
			string mname = Util.Func.GetMethodName();
			Hashtable param = null;
			string node = sys.VMSToolStartNode;
			string prjdir = sys.VMSToolProjectDirectory;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string insize = System.IO.Path.Combine(outdir,"input_size.csv");
			string ivdtfile = sys.VMSToolInputVdtFile;
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			System.IO.FileInfo infovdt = new System.IO.FileInfo(ivdtfile);
			System.IO.FileInfo infocsv = new System.IO.FileInfo(inputcsv);
			System.IO.FileInfo sizeinfo = new System.IO.FileInfo(insize);
			bool execb = false;
			long cksize = 0;
			Util.ParamLoader pl = new Util.ParamLoader();
			Array settings = null;
			if (!sizeinfo.Exists) {
				execb = true;
			}
			if (sizeinfo.Exists) {
				settings = pl.LoadCSVParams(insize,"System.Collections.Hashtable");
				if (settings!=null && settings.Length>0) {
					param = (System.Collections.Hashtable)settings.GetValue(0);
				} else {
					return 1;
				}
				// 前回のファイルサイズを取得する
				try {
					// A missing key or bad number leaves cksize at 0, which the next line reports
					// as code 2.
					cksize = long.Parse((string)param["InputVdtFileSize"]);
				} catch(Exception) {
				}
				if (cksize==0) return 2;
			}
			if (!infocsv.Exists) {
				execb = true;
			}
			if (infocsv.Exists) {
				// For example, a recorded size of 1200 and a current VDT length of 1300 trigger a
				// rebuild. Equal sizes fall through to the timestamp test.
				if (cksize!=infovdt.Length) {
					execb= true;
				} else {
					// 現在のファイルサイズが、記録した時刻より新しい時刻かどうかを評価する
					DateTime cktime = infovdt.LastWriteTime;
					// Comparing the ToString forms ignores fractions of a second. This matches the
					// marker MakeInputCSV sets by copying the VDT's write time onto input.csv.
					if (cktime.ToString().CompareTo(infocsv.LastWriteTime.ToString())!=0) {
						execb = true;
					}
				}
			}
			int ret=0;
			if (execb) {
				ret = MakeInputCSV(sys,prjdir,node,ivdtfile);
			}
			return ret;
		}
		/// <summary>
		/// Answers whether the input must be analysed again, using the same size and timestamp
		/// tests as VMSStartup. Instead of error codes it returns true. It also returns true when
		/// ColumnInfo.csv is missing or older than the VDT input. Nothing is written or run.
		/// </summary>
		static public bool VMSMustAnalyze(
			VMSToolSystem sys
			) {
			string mname = Util.Func.GetMethodName();
			Hashtable param = null;
			string node = sys.VMSToolStartNode;
			string prjdir = sys.VMSToolProjectDirectory;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string insize = System.IO.Path.Combine(outdir,"input_size.csv");
			string ivdtfile = sys.VMSToolInputVdtFile;
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			System.IO.FileInfo infovdt = new System.IO.FileInfo(ivdtfile);
			System.IO.FileInfo infocsv = new System.IO.FileInfo(inputcsv);
			System.IO.FileInfo sizeinfo = new System.IO.FileInfo(insize);
			string columninfoFile = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			bool execb = false;
			long cksize = 0;
			Util.ParamLoader pl = new Util.ParamLoader();
			Array settings = null;
			if (!sizeinfo.Exists) {
				execb = true;
			}
			if (sizeinfo.Exists) {
				settings = pl.LoadCSVParams(insize,"System.Collections.Hashtable");
				if (settings!=null && settings.Length>0) {
					param = (System.Collections.Hashtable)settings.GetValue(0);
				} else {
					return true;
				}
				// 前回のファイルサイズを取得する
				try {
					cksize = long.Parse((string)param["InputVdtFileSize"]);
				} catch(Exception) {
				}
				if (cksize==0) return true;
			}
			if (!infocsv.Exists) {
				execb = true;
			}
			if (infocsv.Exists) {
				if (cksize!=infovdt.Length) {
					execb= true;
				} else {
					// 現在のファイルサイズが、記録した時刻より新しい時刻かどうかを評価する
					DateTime cktime = infovdt.LastWriteTime;
					if (cktime.ToString().CompareTo(infocsv.LastWriteTime.ToString())!=0) {
						execb = true;
					}
				}
			}

			System.IO.FileInfo columninfoInfo = new System.IO.FileInfo(columninfoFile);
			if (!columninfoInfo.Exists) {
				execb = true;
			}
			if (columninfoInfo.Exists) {
				// Unlike the test above, this one is a strict DateTime comparison, so a
				// ColumnInfo.csv written in the same tick as the VDT counts as current.
				if (infovdt.LastWriteTime>columninfoInfo.LastWriteTime) {
					execb=true;
				}
			}
			return execb;
		}
		/// <summary>
		/// Analyses input.csv. It builds ColumnInfo.csv, InputFileInfo.csv, input1.csv and
		/// input_rc.csv, copies the two info files into outdir/&lt;method name&gt;, and runs
		/// Startup on input1.csv to fill VMSSplit. Date columns are then expanded into sub-columns
		/// and ColumnInfo.csv is rewritten. It returns 2, 1 and 3 for directory, conversion and
		/// copy failures, passes through a nonzero Startup code, and returns 1 for an empty
		/// ColumnInfo or a failed write.
		/// </summary>
		static public int VMSInputAnalyze1(
			VMSToolSystem sys
			) {
			string mname = Util.Func.GetMethodName();
			string node = sys.VMSToolStartNode;
			string prjdir = sys.VMSToolProjectDirectory;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			// The path is made absolute because it is handed to Startup as InputFile, after
			// conversion by ToVMSPath.
			string inputcsv1 = System.IO.Path.GetFullPath(System.IO.Path.Combine(outdir,"input1.csv"));
			string rccsv = System.IO.Path.Combine(outdir,"input_rc.csv");
			string vmsdir  = Path.Combine(outdir,mname);
			try {
				Directory.CreateDirectory(vmsdir);
			} catch(Exception) {
				return 2;
			}
			string splitdir = System.IO.Path.Combine(outdir,"VMSSplit");
			try {
				Directory.CreateDirectory(splitdir);
			} catch(Exception) {
				return 2;
			}
			// 初期のカラム、及び分割したデータを作る
			VMSToolLib.Cmd.CSVColumnJudge	cj
				= new VMSToolLib.Cmd.CSVColumnJudge();
			// With 0 and -1 for the column options, this is the same mode that Startup1 runs in.
			// Here, though, the split input and the rc file are written.
			VMSToolLib.Param.ColumnInfo[] columninfos = cj.MakeCSVInfo(inputcsv,0,-1,inputcsv1,colinfopath,inputfileinfo,true,rccsv);
			if (columninfos==null) return 1;
			// 個別outdir間、に設定ファイルをコピー
			string colinfomem = System.IO.Path.Combine(vmsdir,"ColumnInfo.csv");
			string infiledmem = System.IO.Path.Combine(vmsdir,"InputFileInfo.csv");
			try {
				System.IO.File.Copy(colinfopath,colinfomem,true);
				System.IO.File.Copy(inputfileinfo,infiledmem ,true);
			} catch(Exception) {
				return 3;
			}
			// 分割用入力項目指定作成
			string[] cols = Util.Func.PickupCSVColumn(colinfopath,"VMSType");
			string inputattr = cols.Length.ToString()+","+String.Join(",",cols);
			// コマンド実行
			Hashtable param = new Hashtable();
			param["AnalyzeDir"] = "VMSSplit";
			param["InputAttr"] = inputattr;
			param["InputFile"] = Util.Func.ToVMSPath(inputcsv1);
			int errcode = CallVMS(sys,prjdir,node,"Startup",param);
			if (errcode!=0) return errcode;
			String colnamepath = Path.Combine(vmsdir,@"ColumnName.csv");
			// 正常性確認(１行もないとか）
			Util.ParamLoader			pl				= new Util.ParamLoader();
			ColumnInfo[] cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			if (cis==null) return 1;
			int maxLoop = cis.Length;
			if (maxLoop==0) return 1;
			// Rc入力ファイルを削除
			FileInfo inputcsv1info = new FileInfo(inputcsv1);
			try {
				// input1.csv is needed only by Startup, so it is removed once the column info has
				// been checked. Any failure to delete it is ignored.
				inputcsv1info.Delete();
			} catch(Exception) {
			}

			// 確定した列の種類に応じて日付を細分化する。
			DateJudge dj = new VMSToolLib.Cmd.DateJudge();
			bool fdate = true;
			// The rows come back with date sub-columns added. WriteCSVFile then replaces
			// ColumnInfo.csv rather than appending to it.
			cis = dj.MakeDateSubColInfo(cis,fdate);
			
			// カラムインデックスを更新する
			bool b = Param.CSVParamFunc.WriteCSVFile(cis,colinfopath);
			if (!b) return 1;
			return 0;
		}
		/// <summary>
		/// Writes VMSFinalScript.vms into the info directory from the VMSFinal.vms template and
		/// returns its path. It returns "" when the VDT path on sys or the first output line is
		/// empty, when the template is missing or is itself the target, when the project path can't
		/// be resolved, or when expansion fails. vmsoutput.txt must hold at least two lines: the
		/// input VDT path first and the used-data path second.
		/// </summary>
		static public string VMSFinalScript(
			VMSToolSystem sys){
			string mname				= Util.Func.GetMethodName();
			string prjdir				= sys.VMSToolProjectDirectory;
			string node					= sys.VMSToolStartNode;
			string infodir				= sys.VMSToolInfoDirectory;
			string vmsoutfile			= System.IO.Path.Combine(infodir,"vmsoutput.txt");
			string[] lines							= Util.Func.File2Line(vmsoutfile);
			string invdt				= sys.VMSToolInputVdtFile;
			string inputvdt				= lines[0];
			string usedvdt				= System.IO.Path.Combine(infodir,"useddata.vdt");
			// The second output line replaces the default useddata.vdt path built just above.
			usedvdt = lines[1];
			// パラメータファイルに書き出し
			Hashtable pe1 = new Hashtable();
			pe1["InputCsvFile"]				= "";
			pe1["InputCsvAttr"]				= "";
			pe1["InputVdtFile"]				= Util.Func.ToVMSPath(inputvdt);
			pe1["UsedDataFile"]				= Util.Func.ToVMSPath(usedvdt);
			if (invdt=="") return "";
			if (inputvdt=="") return "";
			System.IO.FileInfo invdtf = new System.IO.FileInfo(invdt);
			System.IO.FileInfo usedf  = new System.IO.FileInfo(usedvdt);
			// InputVdtFile は、UsedDataFile より新しければ専用のものになる。
			if (!usedf.Exists) {
				pe1["InputVdtFile"]				= Util.Func.ToVMSPath(invdt);
			} else if (usedf.Exists && invdtf.Exists && usedf.LastWriteTime<invdtf.LastWriteTime) {
				pe1["InputVdtFile"]				= Util.Func.ToVMSPath(invdt);
			}
			System.IO.FileInfo checkf  = new System.IO.FileInfo(usedvdt);
			// A missing used-data file is passed to the template as an empty UsedDataFile.
			if (!checkf.Exists) {
				pe1["UsedDataFile"]				= "";
			}
			string scriptfile		= System.IO.Path.Combine(sys.VMSToolInfoDirectory,"VMSFinalScript.vms");
			string vmstemplate		= sys.VMSToolLib;
			string vmsfile			= System.IO.Path.Combine(vmstemplate,"VMSFinal");
			vmsfile			= System.IO.Path.Combine(vmsfile,"VMSFinal.vms");
			FileInfo check1 = new FileInfo(vmsfile);
			if (!check1.Exists) {
				return "";
			}
			// This guard stops the template from being expanded over itself if the info directory
			// and the template folder are the same.
			if (scriptfile==vmsfile) {
				return "";
			}
			string	pfullpath			= "";
			try {
				pfullpath = Path.GetFullPath(prjdir);
			} catch(Exception) {
				return "";
			}
			VMSCmdBaseParam vcbp
				=new VMSCmdBaseParam(mname,pfullpath,node);
			object[] cparam = new object[]{
											  pe1,
											  vcbp,
											  sys};
			Util.ParamExpander pe = new Util.ParamExpander();
			if (!pe.ExpandFile(vmsfile,cparam,scriptfile)) {
				return "";
			}
			return scriptfile;
		}
		/// <summary>
		/// The VDT counterpart of VMSStartup. It reruns MakeInputVDT when input_size.csv is
		/// missing, when the recorded size differs, or when the VDT write time differs from
		/// input_size.csv's. inputupdate reports whether that happened. It returns 1 or 2 when
		/// input_size.csv exists but is unreadable, empty or holds no usable size. statcheck must
		/// not be null when an update runs.
		/// </summary>
		static public int VMSStartupVDT(
			VMSToolSystem sys,
			Util.IStatusChecker statcheck,
			out bool inputupdate
			) {
			string mname = Util.Func.GetMethodName();
			Hashtable param = null;
			string node = sys.VMSToolStartNode;
			string prjdir = sys.VMSToolProjectDirectory;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string insize = System.IO.Path.Combine(outdir,"input_size.csv");
			string intype = System.IO.Path.Combine(outdir,"input_type.csv");
			string ivdtfile = sys.VMSToolInputVdtFile;
			string inputcsv = System.IO.Path.Combine(outdir,"input.csv");
			System.IO.FileInfo infovdt = new System.IO.FileInfo(ivdtfile);
			System.IO.FileInfo infocsv = new System.IO.FileInfo(inputcsv);
			System.IO.FileInfo sizeinfo = new System.IO.FileInfo(insize);
			System.IO.FileInfo typeinfo = new System.IO.FileInfo(intype);
			inputupdate = false;
			long cksize = 0;
			Util.ParamLoader pl = new Util.ParamLoader();
			Array settings = null;
			if (!sizeinfo.Exists) {
				inputupdate = true;
			}
			if (sizeinfo.Exists) {
				settings = pl.LoadCSVParams(insize,"System.Collections.Hashtable");
				if (settings!=null && settings.Length>0) {
					param = (System.Collections.Hashtable)settings.GetValue(0);
				} else {
					return 1;
				}
				// 前回のファイルサイズを取得する
				try {
					cksize = long.Parse((string)param["InputVdtFileSize"]);
				} catch(Exception) {
				}
				if (cksize==0) return 2;
			}
			if (!sizeinfo.Exists) {
				inputupdate = true;
			}
			if (sizeinfo.Exists) {
				if (cksize!=infovdt.Length) {
					inputupdate= true;
				} else {
					// 現在のファイルサイズが、記録した時刻より新しい時刻かどうかを評価する
					DateTime cktime = infovdt.LastWriteTime;
					// The comparison is against input_size.csv, not input.csv, because
					// MakeInputVDT produces no CSV and stamps input_size.csv with the VDT's time
					// instead.
					if (cktime.ToString().CompareTo(sizeinfo.LastWriteTime.ToString())!=0) {
						inputupdate = true;
					}
				}
			}
			int ret=0;
			if (inputupdate) {
				statcheck.SendStatus("入力データを確認しています。");
				ret = MakeInputVDT(sys,prjdir,node,ivdtfile);
			}
			return ret;
		}

		/// <summary>
		/// Rebuilds the VDT analysis from scratch. It deletes VMSSplit, VMSCat, Sumup1 and Cross1
		/// under outdir, recreates VMSSplit and writes ColumnInfo.csv, InputFileInfo.csv,
		/// input_rc.csv and input-Index.vdt through MakeVDTInfo. Split1 then splits every column.
		/// fcol returns the first column as a 1-based index. It returns 2, 1 or 3 for directory,
		/// analysis and copy failures, and passes through a nonzero Split1 code.
		/// </summary>
		static public int VMSInputAnalyzeVDT1(
			VMSToolSystem sys,
			Util.IStatusChecker statcheck,
			out int fcol
			) {
			fcol = 1;
			string mname = Util.Func.GetMethodName();
			string node = sys.VMSToolStartNode;
			string prjdir = sys.VMSToolProjectDirectory;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			string inputfileinfo = System.IO.Path.Combine(outdir,"InputFileInfo.csv");
			string ivdtfile = sys.VMSToolInputVdtFile;
			string rccsv = System.IO.Path.Combine(outdir,"input_rc.csv");
			// 初期のカラム、及び分割したデータを作る
			string vmsdir  = Path.Combine(outdir,mname);
			try {
				Directory.CreateDirectory(vmsdir);
			} catch(Exception) {
				return 2;
			}
			string splitdir = System.IO.Path.Combine(outdir,"VMSSplit");
			try {
				// Delete errors are ignored, so a missing folder is not a failure. A short pause
				// follows each deletion before the next step.
				System.IO.Directory.Delete(splitdir,true);
				System.Threading.Thread.Sleep(500);
			} catch(Exception) {
			}
			string delvmsdir = "";
			try {
				delvmsdir = System.IO.Path.Combine(outdir,"VMSCat");
				if (System.IO.Directory.Exists(delvmsdir)) {
					System.IO.Directory.Delete(delvmsdir,true);
					System.Threading.Thread.Sleep(100);
				}
			} catch(Exception) {
			}
			try {
				delvmsdir = System.IO.Path.Combine(outdir,"Sumup1");
				if (System.IO.Directory.Exists(delvmsdir)) {
					System.IO.Directory.Delete(delvmsdir,true);
					System.Threading.Thread.Sleep(100);
				}
			} catch(Exception) {
			}
			try {
				delvmsdir = System.IO.Path.Combine(outdir,"Cross1");
				if (System.IO.Directory.Exists(delvmsdir)) {
					System.IO.Directory.Delete(delvmsdir,true);
					System.Threading.Thread.Sleep(100);
				}
			} catch(Exception) {
			}
			// VMSSplit is created again after the deletion, and code 2 is returned if that fails.
			try {
				System.IO.Directory.CreateDirectory(splitdir);
			} catch(Exception) {
				return 2;
			}
			string cvtvdtfile = System.IO.Path.Combine(splitdir,"input-Index.vdt");
			VMSToolLib.Cmd.VDTColumnJudge	cj
				= new VMSToolLib.Cmd.VDTColumnJudge();
			cj.StatusChecker = statcheck;
			VMSToolLib.Param.ColumnInfo[] columninfos = null;
			int firstcolumn = -1;
			columninfos = cj.MakeVDTInfo(
				sys.VMSSystemUserRoot,
				ivdtfile,
				cvtvdtfile,
				colinfopath,
				inputfileinfo,
				rccsv,
				out firstcolumn
				);
			if (columninfos==null) return 1;
			// MakeVDTInfo reports a 0-based column. For example, 0 becomes fcol 1, while -1
			// becomes fcol 0 and the split below is skipped.
			fcol = firstcolumn+1;
			string colinfomem = System.IO.Path.Combine(vmsdir,"ColumnInfo.csv");
			string infiledmem = System.IO.Path.Combine(vmsdir,"InputFileInfo.csv");
			try {
				System.IO.File.Copy(colinfopath,colinfomem,true);
				System.IO.File.Copy(inputfileinfo,infiledmem ,true);
			} catch(Exception) {
				return 3;
			}
			// コマンド実行
			Hashtable param = new Hashtable();
			param["AnalyzeDir"] = "VMSSplit";
			param["InputFile"] = Util.Func.ToVMSPath(sys.VMSToolInputVdtFile);
			param["FirstColumn"] = fcol.ToString();
			// SplitAll "1" asks Split1 for every column. SetupVDTAll, by contrast, passes "0" for
			// each single column.
			param["SplitAll"] = "1";
			int errcode = 0;
			if (firstcolumn>=0) {
				errcode = CallVMS(sys,prjdir,node,"Split1",param);
			}
			if (errcode!=0) return errcode;
			return 0;
		}

		/// <summary>
		/// The VDT counterpart of MakeInputCSV. OutputCsv "0" means only input_type.csv is
		/// produced. input_size.csv records 0 for the CSV size, and both input_type.csv and
		/// input_size.csv take the VDT's write time, which VMSStartupVDT checks. Code 4 means the
		/// size template is missing, 1 the VDT is missing, 3 the type file is missing, 5 expansion
		/// failed and 6 saving sys failed.
		/// </summary>
		static public int MakeInputVDT(
			VMSToolSystem sys,
			string			prjdir,
			string			node,
			string			ivdtfile
			) {
			string mname = Util.Func.GetMethodName();
			string outdir = System.IO.Path.Combine(prjdir,node);
			string incsv = System.IO.Path.Combine(outdir,"input.csv");
			string intype = System.IO.Path.Combine(outdir,"input_type.csv");
			string insize = System.IO.Path.Combine(outdir,"input_size.csv");
			
			Hashtable param = new Hashtable();
			param["InputVdtFile"]		= Util.Func.ToVMSPath(ivdtfile);
			param["OutputCsvFile"]		= Util.Func.ToVMSPath(incsv);
			param["OutputCsvTypeFile"]	= Util.Func.ToVMSPath(intype);
			param["OutputCsv"]			= "0";
			int err = CallVMS(sys,prjdir,node,"Vdt2Csv",param);
			// エラーがない場合,ファイル更新時刻とサイズを記録しておく
			System.IO.FileInfo invdt = new System.IO.FileInfo(ivdtfile);
			System.IO.FileInfo intypef = new System.IO.FileInfo(intype);
			System.IO.FileInfo insizef = new System.IO.FileInfo(insize);
			Hashtable cvon = new Hashtable();
			string inputdir = System.IO.Path.Combine(sys.VMSToolLib,"InputSize1");
			string expvmsfile = System.IO.Path.Combine(inputdir,"InputSize1.vms");
			System.IO.FileInfo expvmsf = new System.IO.FileInfo(expvmsfile);
			if (!expvmsf.Exists) {
				return err = 4;
			}
			if (err==0) {
				if (!invdt.Exists) {
					return err = 1;
				}
				if (!intypef.Exists) {
					return err = 3;
				}
				cvon["InputVdtFileSize"] = invdt.Length.ToString();
				cvon["InputCSVFileSize"] = "0";
				cvon["InputTypeFileSize"] = intypef.Length.ToString();
				// パラメータファイルに書き出し
				Util.ParamExpander pe = new Util.ParamExpander();
				if (!pe.ExpandFile(expvmsfile,cvon,insize)) {				// 正常性判断が無いので、致命的エラーになるか
					return err = 5;
				}
				intypef.LastWriteTime	= invdt.LastWriteTime;
				// Stamping input_size.csv after the template has written it keeps the VDT's time
				// as the marker, not the time of the write.
				insizef.LastWriteTime	= invdt.LastWriteTime;
			}
			// Only the type file path is stored on sys. VMSToolInputCSVFile is left as it was.
			sys.VMSToolInputCSVTypeFile = intype;
			bool b= sys.SaveVMSParam();
			if (!b) err = 6;
			return err;
		}
		/// <summary>
		/// Sets up a single column col from the VDT input. It splits the column file out when
		/// needed, derives date sub-columns from their source column, runs SetupVDT1 analysis when
		/// the column is stale or lacks SetupTime or Version, and appends the results to
		/// ColumnInfo.csv. It returns 1 or 2 for a missing or empty ColumnInfo, 3 for an unknown
		/// column and 4 for a missing VDT. A Split1 failure returns its own code, and a failed
		/// append returns 1.
		/// </summary>
		static public int SetupVDT(
			VMSToolSystem	 sys,
			string			 col,
			string			allf,
			Util.IStatusChecker statcheck
		) {
			string prjdir = sys.VMSToolProjectDirectory;
			string node = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			ColumnInfo[] cis = null;
			int pos = -1;
			ColumnInfo target = null;
			string vmssplit=Path.Combine(outdir,@"VMSSplit");
			Util.ParamLoader pl = new Util.ParamLoader();
			cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			if (cis==null) {
				return 1;
			}
			if (cis.Length==0) {
				return 2;
			}
			pos = VMSToolLib.Cui.VCUtil.ColumnName2Index(col,cis);
			if (pos==-1) return 3;
			target = cis[pos];
			FileInfo inputvdt = new FileInfo(sys.VMSToolInputVdtFile);
			if (!inputvdt.Exists) {
				return 4;
			}
			string colvdtfile   = "input-"+target.ColFileName+".vdt";
			string colvdtfullfile   = Path.Combine(vmssplit,colvdtfile);
			FileInfo colvdtinfo = new FileInfo(colvdtfullfile);
			string chkcolvdtfile= colvdtfile;
			string chkcolvdtfullfile = colvdtfullfile;
			FileInfo chkinputvdt = colvdtinfo;
			ColumnInfo				chkColInfo	 = target;
			int						chkcolpos	 = pos;
			// A column with an Attr and an Origin other than "1" is derived from the column named
			// by Attr. Its freshness is judged against that source's split file, which must exist
			// (code 5), and the source must be in ColumnInfo (code 6).
			if (target.Attr!="" && target.Origin!="1") {
				chkcolvdtfile   = "input-"+Util.Func.FStrEncode(target.Attr)+".vdt";
				chkcolvdtfullfile   = Path.Combine(vmssplit,chkcolvdtfile);
				chkinputvdt		= new FileInfo(chkcolvdtfullfile);
				if (!chkinputvdt.Exists) {
					return 5;
				}
				inputvdt = chkinputvdt;
				chkcolpos = VMSToolLib.Cui.VCUtil.ColumnName2Index(target.Attr,cis);
				if (chkcolpos==-1) return 6;
				chkColInfo = cis[chkcolpos];
			}
			bool makevdt = false;
			if (!colvdtinfo.Exists) {
				makevdt = true;
			}
			// The comparison uses >=, so a column file with the same timestamp as its source is
			// still rebuilt. A missing column file has a very old LastWriteTime, which also sets
			// makevdt.
			if (inputvdt.LastWriteTime>=colvdtinfo.LastWriteTime) {
				makevdt = true;
			}
			// 更新が必要なら、分割を実行する
			Hashtable	param = new Hashtable();
			param["AnalyzeDir"]	= "VMSSplit";
			param["InputFile"]	= Util.Func.ToVMSPath(sys.VMSToolInputVdtFile);
			int firstcolumn = pos-1;// firstcolumn is base0
			// For pos 3, firstcolumn is 2 and FirstColumn is "3", so Split1 receives the
			// ColumnInfo position shifted to 1-based.
			param["FirstColumn"]= (firstcolumn+1).ToString();
			param["SplitAll"]	= allf;
			// A derived column is split from its source's own file. That file holds a single
			// column, so FirstColumn is "1" and SplitAll is "0".
			if (target.Attr!="" && target.Origin!="1") {
				param["InputFile"]	= Util.Func.ToVMSPath(chkcolvdtfullfile);
				firstcolumn = 0;  // firstcolumn is base0
				param["FirstColumn"]= (firstcolumn+1).ToString();
				param["SplitAll"]	= "0";
			}
			int retcode =0; 
			// && binds tighter than ||. Split1 runs when the column is stale, has a non-negative
			// firstcolumn and has Origin "1", or whenever allf is not "0". With pos 0, firstcolumn
			// is -1, so only a non-"0" allf leads to a split.
			if (makevdt && firstcolumn>=0 && target.Origin=="1" || allf !="0") {
				retcode = CallVMS(sys,prjdir,node,"Split1",param);
			}
			if (retcode!=0) return retcode;
			bool b =true;
			// 列の属性によっては、ColFilenameのものを変換して、
			DateJudge dj = new VMSToolLib.Cmd.DateJudge();
			if (target.Attr!="" && target.Origin!="1") {
				// The date format code is the text after the last '.' in the column name, so
				// "Date.Y" gives "Y". A name without a dot returns 5.
				int haspos = target.ColName.LastIndexOf('.');
				if (haspos<0) {
					return 5;
				}
				string format_code = target.ColName.Substring(haspos+1);
				b = dj.MakeDateVDT(
					sys.VMSSystemUserRoot,format_code,
					chkColInfo.VMSTypeFormat,chkcolvdtfullfile,0,
					colvdtfullfile,chkColInfo.MinValue
					);
				if (!b) return 6;
			}
			// A row that has never been set up, with an empty SetupTime or Version, is analysed
			// even when its files are current.
			if (target.SetupTime=="") {
				makevdt = true;
			}
			if (target.Version=="") {
				makevdt = true;
			}
			int[] m0presult = null;
			int[] patresult = null;
			int[] lenresult = null;
			int[] numresult = null;
			VMSToolLib.Cmd.VDTColumnJudge			cj				= new VMSToolLib.Cmd.VDTColumnJudge();
			cj.StatusChecker = statcheck;
			VMSToolLib.Param.ColumnInfo		chgind	= null;
			VMSToolLib.Param.ColumnInfo[]	scalarinf	= null;
			VMSToolLib.Param.ColumnInfo[]	inputinf	= null;
			string	sigcolvdtfile = "input-"+target.ColFileName+".sig.vdt";
			string	patcolvdtfile = "input-"+target.ColFileName+".pat.vdt";
			string	lencolvdtfile = "input-"+target.ColFileName+".len.vdt";
			string	numericfile   = "input-"+target.ColFileName+"-numeric.vdt";
			string	sigcolvdtpath = Path.Combine(vmssplit,sigcolvdtfile);
			string	patcolvdtpath = Path.Combine(vmssplit,patcolvdtfile);
			string	lencolvdtpath = Path.Combine(vmssplit,lencolvdtfile);
			string	numpath		  = Path.Combine(vmssplit,numericfile);
			if (makevdt) {
				chgind = cj.SetupVDT1(
					sys.VMSSystemUserRoot,
					colvdtfullfile,
					target,
					out m0presult,
					out patresult,
					out lenresult,
					out numresult
				);
				// When SetupVDT1 returns numeric results and classes the column as IntStrNA, those
				// numbers are also written to input-<ColFileName>-numeric.vdt.
				if (numresult!=null && chgind.VMSUtilType == "IntStrNA") {
					VMSToolLib.Util.VDTAPI.DtSheet_make_int1(numpath,target.ColName ?? "",numresult,numresult.Length);
				}
				// 結果更新処理へ
				if (chgind.VMSUtilType == "Date") {
					inputinf = dj.MakeDateSubColInfo(new ColumnInfo[]{chgind},false);
				}
				if (inputinf==null) inputinf = new ColumnInfo[]{};
				scalarinf = (Param.ColumnInfo[])
					CSVParamFunc.ParamAdd(new ColumnInfo[]{chgind},inputinf);
				bool bb = Param.CSVParamFunc.AppendCSVFile(
					scalarinf,
					colinfopath,
					"ColName");
				if (!bb) return 1;
				return 0;
			} // end if makevdt
			return 0;
		}
		/// <summary>
		/// Runs SetupVDT on every column in ColumnInfo.csv with allf "0". An exception from one
		/// column is reported through statcheck, and the loop goes on to the next. It returns 1 or
		/// 2 for a missing or empty ColumnInfo, and otherwise the sum of the per-column codes.
		/// </summary>
		static public int SetupVDTAll(
			VMSToolSystem	 sys,
			Util.IStatusChecker statcheck
		) {
			string prjdir = sys.VMSToolProjectDirectory;
			string node = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string colinfopath = System.IO.Path.Combine(outdir,"ColumnInfo.csv");
			ColumnInfo[] cis = null;
			string vmssplit=Path.Combine(outdir,@"VMSSplit");
			Util.ParamLoader pl = new Util.ParamLoader();
			cis = (Param.ColumnInfo[])
				pl.LoadCSVParams(colinfopath,"VMSToolLib.Param.ColumnInfo");
			if (cis==null) {
				return 1;
			}
			if (cis.Length==0) {
				return 2;
			}
			int idx=0;
			int retval = 0;
			string col = "";
			for(idx = 0;idx<cis.Length;idx++) {
				col = cis[idx].ColName;
				try{
					// The codes are added together, so 0 means every column succeeded. Codes 3 and
					// 5 sum to 8, and after that the individual codes can no longer be told apart.
					retval += SetupVDT(sys,col,"0",statcheck);
				} catch(Exception) {
					statcheck.SendStatus("解析スキップします");
				}
			}
			return retval;
		}
		/// <summary>
		/// Builds a yes/no filter pair for column coln, where a row matches when its value equals
		/// any of the comma-separated vals. It requires VMSSplit/input-&lt;encoded coln&gt;.vdt,
		/// returning 1 if that is absent. CFilter1 runs only when either output in outdir/CFilter1
		/// is missing or not newer than that input.
		/// </summary>
		static public int MakeCFilter1(
			VMSToolSystem	 sys,
			string			 coln,
			string vmstype,
			string vals
		){
			int retval = 0;
			string prjdir = sys.VMSToolProjectDirectory;
			string node   = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string vmssplit = Path.Combine(outdir,@"VMSSplit");
			string inf = "input-"+Util.Func.FStrEncode(coln)+".vdt";
			string inp = Path.Combine(vmssplit,inf);
			FileInfo inpinfo = new FileInfo(inp);
			if (!inpinfo.Exists) {
				return 1;
			}
			Hashtable param = new Hashtable();
			param["Col1"]  = coln;
			string colfname = Util.Func.FStrEncode(coln);
			param["ColFName"] = colfname;
			// With true, the helper returns file-name stems. With false, at the line further down,
			// it returns display names. In both cases index 0 is the yes output and index 1 the no
			// output.
			string[] fnames = Util.Func.MakeCFilter1Column(coln,vals,true);
			param["FlgYFName"] = fnames[0];
			param["FlgNFName"] = fnames[1];
			string vms_filter_dir = Path.Combine(outdir,"CFilter1");
			string cfiltervmsfile= Path.Combine(vms_filter_dir,fnames[0]+".vdt");
			string cfiltervmsfile2= Path.Combine(vms_filter_dir,fnames[1]+".vdt");
			FileInfo filterinfo = new FileInfo(cfiltervmsfile);
			FileInfo filterinfo2= new FileInfo(cfiltervmsfile2);
			bool makefilter = false;
			if (!filterinfo.Exists) {
				makefilter = true;
			} else if (filterinfo.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			if (!filterinfo2.Exists) {
				makefilter = true;
			} else if (filterinfo2.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			string[] fnames2 = Util.Func.MakeCFilter1Column(coln,vals,false);
			param["FlgYName"] = fnames2[0];
			param["FlgNName"] = fnames2[1];
			// Each value becomes a comparison. Values for type "str" are quoted with DOSQuote, and
			// the rest are inserted as written. For example, int values "1,2" give "input1 == 1 or
			// input1 == 2".
			string[] parsedcvalue = vals.Split(',');
			int i =0;
			for(i=0;i<parsedcvalue.Length;i++) {
				if (vmstype == "str") {
					parsedcvalue[i] = @"input1 == "+Util.Func.DOSQuote(parsedcvalue[i]);
				} else {
					parsedcvalue[i] = @"input1 == "+parsedcvalue[i];
				}
			}
			string fcond = String.Join(" or ",parsedcvalue);
			param["FCond"] = fcond;
			if (makefilter) {
				retval = CallVMS(sys,prjdir,node,"CFilter1",param);
			}
			return retval;
		}
		// Filter を作る
		static public int MakeTFilter1(
			VMSToolSystem	 sys,
			string			 coln,
			string			 topn
		){
			int retval = 0;
			string prjdir = sys.VMSToolProjectDirectory;
			string node   = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string vmssplit = Path.Combine(outdir,@"VMSSplit");
			string inf = "input-"+Util.Func.FStrEncode(coln)+".vdt";
			string inp = Path.Combine(vmssplit,inf);
			FileInfo inpinfo = new FileInfo(inp);
			if (!inpinfo.Exists) {
				return 1;
			}
			Hashtable param = new Hashtable();
			param["Col1"]  = coln;
			string colfname = Util.Func.FStrEncode(coln);
			param["ColFName"] = colfname;
			param["TopN"] = topn;
			string[] fnames = Util.Func.MakeTFilter1Column(coln,topn,true);
			param["FlgYFName"] = fnames[0];
			param["FlgNFName"] = fnames[1];
			string vms_filter_dir = Path.Combine(outdir,"CFilter1");
			string cfiltervmsfile= Path.Combine(vms_filter_dir,fnames[0]+".vdt");
			string cfiltervmsfile2= Path.Combine(vms_filter_dir,fnames[1]+".vdt");
			FileInfo filterinfo = new FileInfo(cfiltervmsfile);
			FileInfo filterinfo2 = new FileInfo(cfiltervmsfile2);
			bool makefilter = false;
			if (!filterinfo.Exists) {
				makefilter = true;
			} else if (filterinfo.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			if (!filterinfo2.Exists) {
				makefilter = true;
			} else if (filterinfo2.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			string[] fnames2 = Util.Func.MakeTFilter1Column(coln,topn,false);
			param["FlgYName"] = fnames2[0];
			param["FlgNName"] = fnames2[1];
			if (makefilter) {
				retval = CallVMS(sys,prjdir,node,"TFilter1",param);
			}
			return retval;
		}
		// Filter を作る
		static public int MakeOFilter1(
			VMSToolSystem	 sys,
			string			 coln,
			string			 overn
		){
			int retval = 0;
			string prjdir = sys.VMSToolProjectDirectory;
			string node   = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			string vmssplit = Path.Combine(outdir,@"VMSSplit");
			string inf = "input-"+Util.Func.FStrEncode(coln)+".vdt";
			string inp = Path.Combine(vmssplit,inf);
			FileInfo inpinfo = new FileInfo(inp);
			if (!inpinfo.Exists) {
				return 1;
			}
			Hashtable param = new Hashtable();
			param["Col1"]  = coln;
			string colfname = Util.Func.FStrEncode(coln);
			param["ColFName"] = colfname;
			param["OverN"] = overn;
			string[] fnames = Util.Func.MakeOFilter1Column(coln,overn,true);
			param["FlgYFName"] = fnames[0];
			param["FlgNFName"] = fnames[1];
			string vms_filter_dir = Path.Combine(outdir,"CFilter1");
			string cfiltervmsfile= Path.Combine(vms_filter_dir,fnames[0]+".vdt");
			string cfiltervmsfile2= Path.Combine(vms_filter_dir,fnames[1]+".vdt");
			FileInfo filterinfo = new FileInfo(cfiltervmsfile);
			FileInfo filterinfo2 = new FileInfo(cfiltervmsfile2);
			bool makefilter = false;
			if (!filterinfo.Exists) {
				makefilter = true;
			} else if (filterinfo.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			if (!filterinfo2.Exists) {
				makefilter = true;
			} else if (filterinfo2.LastWriteTime<=inpinfo.LastWriteTime) {
				makefilter = true;
			}
			string[] fnames2 = Util.Func.MakeOFilter1Column(coln,overn,false);
			param["FlgYName"] = fnames2[0];
			param["FlgNName"] = fnames2[1];
			if (makefilter) {
				retval = CallVMS(sys,prjdir,node,"OFilter1",param);
			}
			return retval;
		}
		// フィルタリング用ファイルを作る
		static public int MakeFilter1(
			VMSToolSystem	 sys,
			string[]		 colns,
			string[]		 vmstypes,
			string[]		 valss,
			string[]		 yorns,
			string[]		 ftypes,
			string			 andor
		) {
			int retval = 0;
			string prjdir = sys.VMSToolProjectDirectory;
			string node   = sys.VMSToolStartNode;
			string outdir = System.IO.Path.Combine(prjdir,node);
			if (colns==null) return 1;
			if (vmstypes==null) return 1;
			if (valss==null) return 1;
			if (yorns==null) return 1;
			int n_filter_cond = colns.Length;
			if (vmstypes.Length!=n_filter_cond) return 2;
			if (valss.Length!=n_filter_cond) return 2;
			if (yorns.Length!=n_filter_cond) return 2;
			int i_filter_cond =0;
			int subcallresult =0;
			for(i_filter_cond=0; i_filter_cond<n_filter_cond; i_filter_cond++) {
				if (ftypes[i_filter_cond]=="C") {
					subcallresult+= MakeCFilter1(sys,colns[i_filter_cond],vmstypes[i_filter_cond],valss[i_filter_cond]);
				} else if (ftypes[i_filter_cond]=="T") {
					subcallresult+= MakeTFilter1(sys,colns[i_filter_cond],valss[i_filter_cond]);
				} else if (ftypes[i_filter_cond]=="O") {
					subcallresult+= MakeOFilter1(sys,colns[i_filter_cond],valss[i_filter_cond]);
				}
			}
			// The sub-filter codes are summed, so any failure among the conditions returns 3
			// before the combined names are made.
			if (subcallresult!=0) return 3;
			string[] flgyns = new string[n_filter_cond];
			string[] flgyfns = new string[n_filter_cond];
			string[] fnames2 = Util.Func.MakeFilter1Column(colns,valss,yorns,false,ftypes,flgyns);
			// Besides the combined stems, this call fills flgyfns with one file stem per
			// condition. The script lines below read those stems.
			string[] fnames = Util.Func.MakeFilter1Column(colns,valss,yorns,true,ftypes,flgyfns);
			string vms_filter_dir = Path.Combine(outdir,"CFilter1");
			string cfiltervmsfile= Path.Combine(vms_filter_dir,fnames[0]+".vdt");
			string cfiltervmsfile2= Path.Combine(vms_filter_dir,fnames[1]+".vdt");
			FileInfo filterinfo = new FileInfo(cfiltervmsfile);
			FileInfo filterinfo2 = new FileInfo(cfiltervmsfile2);
			bool makefilter = false;
			string tmpfile="";
			FileInfo checkinfo = null;
			int checkj=0;
			if (!filterinfo.Exists) {
				makefilter = true;
			} else {
				// 入力ファイルのタイムスタンプと比較する
				for(i_filter_cond=0; i_filter_cond<n_filter_cond; i_filter_cond++) {
					string[] checkstrs = Util.Func.MakeCTOFilter1Column(colns[i_filter_cond],valss[i_filter_cond],true,ftypes[i_filter_cond]);
					for(checkj=0; checkj<2; checkj++) {
						tmpfile = Path.Combine(vms_filter_dir,checkstrs[checkj]+".vdt");
						checkinfo = new FileInfo(tmpfile);
						if (!checkinfo.Exists) {
							return (3);
						}
						// Each condition contributes two files, its yes and no outputs. The
						// combined output is rebuilt when it is not strictly newer than any of
						// them.
						if (filterinfo.LastWriteTime<=checkinfo.LastWriteTime) {
							makefilter = true;
						}
					}
				}
			}
			if (!filterinfo2.Exists) {
				makefilter = true;
			} else {
				// 入力ファイルのタイムスタンプと比較する
				for(i_filter_cond=0; i_filter_cond<n_filter_cond; i_filter_cond++) {
					string[] checkstrs = Util.Func.MakeCTOFilter1Column(colns[i_filter_cond],valss[i_filter_cond],true,ftypes[i_filter_cond]);
					for(checkj=0; checkj<2; checkj++) {
						tmpfile = Path.Combine(vms_filter_dir,checkstrs[checkj]+".vdt");
						checkinfo = new FileInfo(tmpfile);
						if (!checkinfo.Exists) {
							return (3);
						}
						if (filterinfo2.LastWriteTime<=checkinfo.LastWriteTime) {
							makefilter = true;
						}
					}
				}
			}
			Hashtable param = new Hashtable();
			param["FlgYName"] = fnames2[0];
			param["FlgNName"] = fnames2[1];
			param["FlgYFName"] = fnames[0];
			param["FlgNFName"] = fnames[1];
			string fnamen = "";
			string filen = "";
			string datan = "";
			string[] fconds = new string[n_filter_cond];
			int i = 0;
			string tmpstr="";
			string tmpstr2="";
			// For each condition i, the loop emits three lines: fname<i> with the quoted
			// "<stem>.vdt", file<i> joined to tmpdir with "/", and d<i> = read_file(file<i>). The
			// test for condition i is "d<i> != 0".
			for(i=0; i<n_filter_cond; i++) {
				tmpstr2 = Util.Func.DOSQuote(flgyfns[i]+".vdt");
				tmpstr = @"fname"+i.ToString()+@" = "+tmpstr2+";\r\n";
				fnamen += tmpstr;
				tmpstr = "file"+i.ToString()+" = paste(tmpdir, fname"+i.ToString()+", sep = \"/\");\r\n";
				filen += tmpstr;
				tmpstr =	"d"+i.ToString()+" = read_file(file"+i.ToString()+");\r\n";
				datan += tmpstr;
				tmpstr = "d"+i.ToString()+" != 0";
				fconds[i] = tmpstr;
			}
			param["FnameN"] = fnamen;
			param["FileN"]  = filen;
			param["DataN"]  = datan;
			// The tests are joined with andor, so two conditions and "and" give "d0 != 0 and d1 !=
			// 0".
			string fcond = String.Join(" "+andor+" ",fconds);
			param["FCond"] = fcond;
			if (makefilter) {
				retval = CallVMS(sys,prjdir,node,"Filter1",param);
			}
			return retval;
		}
		/// <summary>
		/// Loads system settings from relative testdata files and overrides the directories and
		/// node. It then calls the filter, pretty-range, conversion, startup and cross-analysis
		/// entry points in sequence. No return value is checked, and the method returns true at the
		/// end.
		/// </summary>
		static public bool DebugClass() {
			// VMSToolSystem の初期化とデバッグ用オーバーライド
			VMSToolSystem sys = VMSToolSystem.GetVMSToolSystem();
			sys.LoadVMSParam(@"..\..\..\testdata\systemInformationsForActiveX.txt");
			sys.LoadTMSParam(@"..\..\..\testdata\systemInfo.txt");
			sys.VMSToolLib = @"..\..\..\libdata\TMSAnalyzeVMSTool.VMSTool1";
			sys.VMSToolHolidayFile = sys.VMSToolLib+@"\jp1970-2050.csv";
			sys.VMSToolProjectDirectory = @"..\..\..\testdata\testprj1";
			sys.VMSToolWorkDirectory = @"..\..\..\testdata\testprj1";
			sys.VMSToolInfoDirectory = @"..\..\..\testdata\testprj1";
			sys.VMSToolIfoFile = @"O:\devuser\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata\sample2.ifo";
			sys.VMSToolStartNode = @"node0001";
			sys.SetupDefault = "1";
			VMSFinalScript(sys);
			// 一般的テスト
			MakeCFilter1(sys,"顧客分類","str","普通客");
			MakeCFilter1(sys,"性別","str","男性");
			MakeCFilter1(sys,"年齢","int","12");
			MakeTFilter1(sys,"購入品種","3");
			MakeOFilter1(sys,"購入品種","50");
			MakeFilter1(sys,new string[]{"性別","購入品種"},new string[]{"str","str"},new string[]{"男性","3"}, new string[]{"y","y"},new string[]{"C","T"},"and");
			string fullpath = Path.GetFullPath(@"..\..\..\testdata\testprj1\node0001\VMSSplit\input-日付6桁.年.csv");
			bool makeForce=false;
			MakePrettyInfo(sys,@"..\..\..\testdata\testprj1","node0001","積算取得ポイント",out makeForce);
			// Here param is a single "Key=Value" string instead of a Hashtable. CallVMS forwards
			// either form unchanged.
			CallVMS(sys,@"..\..\..\testdata\testprj1","node0001","Vdt2Csv",
				"InputVdtFile=O:/devuser/test/tms.current2/tm/src/TextMiningStudio/TMSResultViewer/VMSToolLib/testdata/jk10.vdt");
			Hashtable v2ccp = new Hashtable();
			v2ccp["InputCsvFile"] = "O:/devuser/test/tms.current2/tm/src/TextMiningStudio/TMSResultViewer/VMSToolLib/testdata/Cross1X-マトリックス-店舗名--顧客分類.csv";
			v2ccp["InputCsvAttr"] = "5,str,int,int,int,int";
			v2ccp["OutputVdtFile"] = "";
			VMSFinalScript(sys);
			// 入力ファイル
			CallVMS(sys,@"..\..\..\testdata\testprj1","node0001","Csv2Vdt",v2ccp);
			MakeInputCSV(sys,@"O:\devuser\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata\testprj1","node0001",
				@"O:\devuser\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata\jk10.vdt");
			sys.VMSToolInputVdtFile = @"O:\devuser\test\tms.current2\tm\src\TextMiningStudio\TMSResultViewer\VMSToolLib\testdata\jk10.vdt";
			sys.VMSToolProjectDirectory = @"..\..\..\testdata\testprj1";
			sys.VMSToolWorkDirectory = @"..\..\..\testdata\testprj1";
			VMSStartup(sys);
			VMSInputAnalyze1(sys);
			Hashtable pe1 = new Hashtable();
			// The doubled quotes produce literal quoted column lists, such as "性別", "品目", for the
			// CrossN template.
			pe1["Col1"]  = @"""性別"", ""品目""";
			pe1["Col2"]  = "個数";
			pe1["Col1Hist"]  = @""""", """"";
			pe1["Col2Hist"]  = "";
			pe1["ColAll"]  = @"""性別"", ""品目"", ""個数""";
			pe1["HistAll"]  = @""""", """", """"";
			// 両方ヒストグラム。
			CallVMS(sys,@"..\..\..\testdata\testprj1","node0001","CrossN",pe1);
			return true;
		}

	}
}
