/*
 * Static helpers for working with column parameter rows (ColumnInfo) and recommend lists. They
 * build column-name lists and parameter hashtables for sum-up and cross runs, pick a first column,
 * compose toolbar activation strings, and reorder the paired rows of two files by a recommend
 * order, either directly or through Vdt2Csv and Csv2Vdt2 calls via VMSToolAPIX.CallVMS. They also
 * merge or apply column settings from a master array by matching ColName through ParamLoader. Each
 * shown method is static and keeps no shared state, so calls can be made in any order.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;

using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinTabControl;
using VMSToolLib.Param;
using VMSToolLib.Util;
using VMSToolLib.Sys;
using VMSToolLib;

namespace VMSToolLib.Cui
{
	/// <summary>
	/// VMSToolLib.Cui の概要の説明です。
	/// </summary>
	public class VCUtil
	{
		/// <summary>
		/// The constructor is private, so the class is only used through its static members.
		/// </summary>
		private VCUtil()
		{
		}
		/// <summary>
		/// Returns the ColName of each entry in input order, so the result has the same length and
		/// indices as cis.
		/// </summary>
		public static string[] MakeColNameList(ColumnInfo[] cis){
			int i=0,n=0;
			n=cis.Length;
			ColumnInfo ci=null;
			ArrayList ret=new ArrayList();

			for(i=0;i<n;i++){
				ci=cis[i];
				ret.Add(ci.ColName);
			}

			return (string[]) ret.ToArray(typeof(string));
		}

		/// <summary>
		/// Every value is followed by a comma, including the last one: {3,5} gives "3,5,", and an
		/// empty array gives "".
		/// </summary>
		public static string IntArray2String(int[] ia){
			int i=0,n=0;
			n=ia.Length;
			string ret="";

			for(i=0;i<n;i++){
				ret+=ia[i].ToString()+",";
			}
			return ret;
		}

		/// <summary>
		/// Considers only entries with Origin "1" whose VMSUtilType is neither Index nor Date and
		/// whose Count parses to an int other than 1. It returns the index of the entry with the
		/// smallest Count. If two entries share a Count, the later index wins because hs[colItem]
		/// is overwritten. Example: Counts "5" at 2, "3" at 4 and "3" at 7 give minitem 3 and
		/// return 7. When nothing qualifies the result is 0, the same as a real match at index 0.
		/// </summary>
		public static int FindFirstColumn(ColumnInfo[] cis){
			int i=0,n=0,ret=0;
			ColumnInfo ci=null;
			n=cis.Length;
			int minitem=int.MaxValue;
			int colItem=int.MaxValue;

			Hashtable hs=new Hashtable();
			for(i=0;i<n;i++){
				ci=cis[i];
				if(ci.Origin!="1"){continue;}
				if(ci.VMSUtilType=="Index"){continue;}
				if(ci.VMSUtilType=="Date"){continue;}

				// A Count that is not numeric skips the entry rather than failing the search.
				try{colItem=int.Parse(ci.Count);}catch(Exception){continue;}
				if(colItem==1){continue;}

				minitem=Math.Min(colItem,minitem);
				hs[colItem]=i;
			}
			// A qualifying Count equal to int.MaxValue leaves minitem unchanged, so the result in
			// that case is also 0.
			if((hs.Count>0)&&(minitem!=int.MaxValue)){
				ret=(int) hs[minitem];
			}

			return ret;
		}

		/// <summary>
		/// Maps Index and ID utility types to "I" and every other type, including null, to "S".
		/// </summary>
		public static string MakeTMSDataSheetAttribute(ColumnInfo ci){
			string vut=ci.VMSUtilType;

			if(vut=="Index"){return "I";}
			if(vut=="ID"){return "I";}
			return "S";
		}


		/// <summary>
		/// Builds two regex character-class strings. upactive always contains "0", plus the digits
		/// of asrrecommend when it is non-negative, plus 1 to 4 where that reclist entry differs
		/// from the earlier ones checked. reclist needs at least five entries. Example:
		/// asrrecommend 2 and reclist {a,b,b,c,a} give "[0213]". Entry 2 equals entry 1, and entry
		/// 4 equals entry 0, so neither is added.
		/// </summary>
		public static string[] MakeCompleteToolBarSetting(int recommend,string[] reclist,int asrrecommend){
			string upactive="0";
			int tempActive=reclist.Length;
			string downactive="0";
			if(asrrecommend>=0){upactive+=asrrecommend.ToString();}
			if(recommend>=0){downactive=recommend.ToString();}

			// Entry 1 is compared only with entry 0 and entry 2 only with entry 1. Entries 3 and 4
			// are compared with entries 0, 1 and 2.
			if(reclist[0]!=reclist[1]){upactive+="1";}
			if(reclist[1]!=reclist[2]){upactive+="2";}
			if((reclist[2]!=reclist[3])&&(reclist[0]!=reclist[3])&&(reclist[1]!=reclist[3])){upactive+="3";}
			if((reclist[2]!=reclist[4])&&(reclist[0]!=reclist[4])&&(reclist[1]!=reclist[4])){upactive+="4";}

			// The digits are placed inside brackets, so the regex matches if any single character
			// of recommend's text is one of them. With recommend 3 and "0213" this matches, and
			// downactive becomes "[3]".
			Regex re=new Regex("["+upactive+"]");
			Match m=re.Match(recommend.ToString());
			if(m.Success){
				downactive=recommend.ToString();
			}

			string[] ret=
			{
				"["+upactive+"]",
				"["+downactive+"]"
			};
			return ret;
		}

		/// <summary>
		/// プレマジック情報から値の範囲を取得
		/// </summary>
		/// <param name="coln"></param>
		/// <param name="picsv"></param>
		/// <returns></returns>
		public static string[] GetPrettyRange(string coln,string picsv){
			// Loads PrettyInfo rows from the CSV whose SourceColName equals coln. Exactly one
			// match is required; zero or several return null. The single row's PrettyRange is
			// split on '|'.
			ParamLoader ploader=new ParamLoader();
			ParamLoader.MatchObject m=ploader.CreateEasyMatchObject("SourceColName",coln);
			PrettyInfo[] pis=(PrettyInfo[]) ploader.LoadCSVParams(picsv,"VMSToolLib.Param.PrettyInfo",m);
			if(pis==null){return null;}
			if(pis.Length!=1){return null;}
			return pis[0].PrettyRange.Split('|');
		}

		/// <summary>
		/// カンマ区切り文字列の各要素の先頭に指定の文字列を付加する
		/// </summary>
		/// <param name="recommends"></param>
		/// <param name="top_period"></param>
		/// <returns></returns>
		public static string ChangeStringStart(string recommends,string top_period){
			// Example: "a,b" with prefix "p." gives "p.a,p.b". An empty string still yields one
			// element, so it becomes just the prefix.
			if(recommends==null){return null;}
			string[] split=recommends.Split(',');

			int n=split.Length;
			int i=0;

			for(i=0;i<n;i++){
				string one=split[i];
				one=top_period+one;
				split[i]=one;
			}

			return String.Join(",",split);
		}

		/// <summary>
		/// 文字列配列の先頭の文字列を削除する
		/// </summary>
		/// <param name="names"></param>
		/// <param name="top_period"></param>
		public static void RemoveStringStart(string[] names,string top_period){
			// Changes the array in place. A name is stripped only when it is strictly longer than
			// the prefix, so a name equal to the prefix is left as is. This undoes
			// ChangeStringStart element by element.
			int n=names.Length;
			int i=0;
			int lhead=top_period.Length;

			for(i=0;i<n;i++){
				string one=names[i];
				if((one.Length>lhead)&&(one.StartsWith(top_period))){
					one=one.Remove(0,lhead);
					names[i]=one;
				}
			}
		}

		public static Hashtable SetSumupParam(int sumi, int[] scheck, string shist, string[] schist, ColumnInfo[] ci){
			// Passes an empty make_input, so the MakeInput key stays "".
			return SetSumupParam(sumi,scheck,shist,schist,ci,"");
		}

		/// <summary>
		/// 集計
		/// </summary>
		/// <param name="sumi"></param>
		/// <param name="scheck"></param>
		/// <param name="shist"></param>
		/// <param name="schist"></param>
		/// <param name="ci"></param>
		/// <returns></returns>
		public static Hashtable SetSumupParam(int sumi, int[] scheck, string shist, string[] schist, ColumnInfo[] ci, string make_input){
			// Every list is filled with Insert(0, …), so the joined order is the reverse of the
			// input: the last scheck column comes first and the sumi column comes last. schist
			// runs parallel to scheck and needs at least as many entries. Example: sumi "A"/"h"
			// with scheck "B"/"x" and "C"/"y" gives Col1 "\"C\", \"B\", \"A\"", XColName
			// "Cy-Bx-Ah" and CombiAttr "Cy,Bx,Ah".
			Hashtable  ret=new Hashtable();
			int i=0,n=0;
			string s=null;
			string str=null;
			string[] split=null;
			ArrayList al1=new ArrayList();
			ArrayList al2=new ArrayList();
			ArrayList al3=new ArrayList();
			ArrayList alx=new ArrayList();
			ArrayList al4=new ArrayList();
			ArrayList al5=new ArrayList();
			string ss="";
			string xss="";


			str=ci[sumi].ColName;
			// ColName entries are quoted and joined by ", " for Col1. Unquoted name+suffix pairs
			// go to XColName and the Combi keys.
			al1.Insert(0,"\""+str+"\"");
			al2.Insert(0,"\""+shist+"\"");
			alx.Insert(0,str+shist);
			al4.Insert(0,str);
			al5.Insert(0,shist);


			// File-name parts use ColFileName instead of ColName, with the same suffix appended.
			str=ci[sumi].ColFileName;
			al3.Insert(0,str+shist);

			// A null scheck means only the sumi column is used.
			if(scheck==null){n=0;}else{n=scheck.Length;}

			for(i=0;i<n;i++){
				str=ci[scheck[i]].ColName;
				al1.Insert(0,"\""+str+"\"");
				al2.Insert(0,"\""+schist[i]+"\"");
				alx.Insert(0,str+schist[i]);
				al4.Insert(0,str);
				al5.Insert(0,schist[i]);
				str=ci[scheck[i]].ColFileName;
				al3.Insert(0,str+schist[i]);

			}

			split=(string[]) al1.ToArray(typeof(string));
			s=String.Join(", ",split);
			ret["Col1"]=s;

			split=(string[]) al2.ToArray(typeof(string));
			str=String.Join(", ",split);
			ret["Col1Hist"]=str;

			split=(string[]) al3.ToArray(typeof(string));
			xss=String.Join("-",split);
			// FNBody, FNBodyX and CombiColFileName carry the same "-"-joined file body, and
			// XColName and CombiColName share the same name string.
			ret["FNBody"]=xss;
			ret["FNBodyX"]=xss;

			split=(string[]) alx.ToArray(typeof(string));
			ss=String.Join("-",split);
			ret["XColName"]=ss;
			//make_input
			ret["MakeInput"]="";
			// ToVMSPath is applied only when a make_input value is actually given.
			if(make_input!=""){
				ret["MakeInput"]=Func.ToVMSPath(make_input);
			}
			ret["CombiColName"]=ss;

			split=(string[]) alx.ToArray(typeof(string));
			s=String.Join(",",split);
			ret["CombiAttr"]=s;

			split=(string[]) al4.ToArray(typeof(string));
			s=String.Join(",",split);
			ret["CombiAttrCol"]=s;

			split=(string[]) al5.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["CombiAttrColSuffix"]=str;

			split=(string[]) al3.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["CombiAttrColFileName"]=str;

			ret["CombiColFileName"]=xss;

			return ret;
		}

		public static Hashtable SetCrossParam(int sumi, int[] scheck, string shist, string[] schist, int[] cris, string[] chists, string rtype, ColumnInfo[] ci){
			return SetCrossParam(sumi,scheck,shist,schist,cris,chists,rtype,ci,"");
		}
		/// <summary>
		/// Builds the same X-side keys as SetSumupParam from sumi and scheck, and a matching Y side
		/// from cris and chists under Col2, YColName and YCombi* keys. cris is required, unlike
		/// scheck. Both sides are reversed by Insert(0, …).
		/// </summary>
		public static Hashtable SetCrossParam(int sumi, int[] scheck, string shist, string[] schist, int[] cris, string[] chists, string rtype, ColumnInfo[] ci, string make_input){
			Hashtable  ret=new Hashtable();
			int i=0,n=0;
			string s=null;
			string str=null;
			string[] split=null;
			ArrayList al1=new ArrayList();
			ArrayList al2=new ArrayList();
			ArrayList al3=new ArrayList();
			ArrayList alx=new ArrayList();
			ArrayList aly=new ArrayList();

			ArrayList alxcol=new ArrayList();
			ArrayList alxsuf=new ArrayList();

			ArrayList alyc1=new ArrayList();
			ArrayList alyhist1=new ArrayList();
			ArrayList alyfile=new ArrayList();
			ArrayList alycol=new ArrayList();
			ArrayList alysuf=new ArrayList();

			string ss="";
			string sc="";
			string syn="";

			str=ci[sumi].ColName;
			al1.Insert(0,"\""+str+"\"");
			al2.Insert(0,"\""+shist+"\"");
			alx.Insert(0,str+shist);
			alxcol.Insert(0,str);
			alxsuf.Insert(0,shist);

			str=ci[sumi].ColFileName;
			al3.Insert(0,str+shist);

			if(scheck==null){n=0;}else{n=scheck.Length;}

			for(i=0;i<n;i++){
				str=ci[scheck[i]].ColName;
				al1.Insert(0,"\""+str+"\"");
				al2.Insert(0,"\""+schist[i]+"\"");
				alx.Insert(0,str+schist[i]);
				alxcol.Insert(0,str);
				alxsuf.Insert(0,schist[i]);
				str=ci[scheck[i]].ColFileName;
				al3.Insert(0,str+schist[i]);
			}
			split=(string[])al1.ToArray(typeof(string));
			s=String.Join(", ",split);
			ret["Col1"]=s;

			split=(string[])al2.ToArray(typeof(string));
			str=String.Join(", ",split);
			ret["Col1Hist"]=str;

			split=(string[])alx.ToArray(typeof(string));
			syn=String.Join("-",split);
			ret["XColName"]=syn;
			ret["CombiColName"]=syn;

			split=(string[])alx.ToArray(typeof(string));
			s=String.Join(",",split);
			ret["CombiAttr"]=s;

			split=(string[])alxcol.ToArray(typeof(string));
			s=String.Join(",",split);
			ret["CombiAttrCol"]=s;

			split=(string[])alxsuf.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["CombiAttrColSuffix"]=str;

			split=(string[])al3.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["CombiAttrColFileName"]=str;

			// The Y columns follow the same reversed order. For example, cris P/"1" and Q/"2" give
			// YColName "Q2-P1".
			n=cris.Length;
			for(i=0;i<n;i++){
				str=ci[cris[i]].ColName;
				alyc1.Insert(0,"\""+str+"\"");
				alyhist1.Insert(0,"\""+chists[i]+"\"");
				aly.Insert(0,str+chists[i]);
				alycol.Insert(0,str);
				alysuf.Insert(0,chists[i]);
				str=ci[cris[i]].ColFileName;
				alyfile.Insert(0,str+chists[i]);
			}
			split=(string[])alyc1.ToArray(typeof(string));
			ss=String.Join(", ",split);
			ret["Col2"]=ss;

			split=(string[])alyhist1.ToArray(typeof(string));
			str=String.Join(", ",split);
			ret["Col2Hist"]=str;


			split=(string[])aly.ToArray(typeof(string));
			syn=String.Join("-",split);
			ret["YColName"]=syn;
			ret["MakeInput"]="";
			if(make_input!=""){
				ret["MakeInput"]=Func.ToVMSPath(make_input);
			}

			ret["YCombiColName"]=syn;

			split=(string[])aly.ToArray(typeof(string));
			ss=String.Join(",",split);
			ret["YCombiAttr"]=ss;

			split=(string[])alycol.ToArray(typeof(string));
			ss=String.Join(",",split);
			ret["YCombiAttrCol"]=ss;

			split=(string[])alysuf.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["YCombiAttrColSuffix"]=str;

			split=(string[])alyfile.ToArray(typeof(string));
			str=String.Join(",",split);
			ret["YCombiAttrColFileName"]=str;

			// ResultType is passed through unchanged for later use.
			ret["ResultType"]=rtype;

			split=(string[])al3.ToArray(typeof(string));
			s=String.Join("-",split);
			split=(string[])alyfile.ToArray(typeof(string));
			sc=String.Join("-",split);

			// The double dash joins the X and Y file bodies. For example, X "fA-fB" and Y "fQ"
			// give FNBody "fA-fB--fQ"; each part is also kept separately in FNBodyX and FNBodyY.
			str=s+"--"+sc;
			ret["FNBody"]=str;
			ret["FNBodyY"]=sc;
			ret["FNBodyX"]=s;

			ret["CombiColFileName"]=str;

			ret["YCombiColFileName"]=sc;
			return ret;
		}

		/// <summary>
		/// The result starts with reca in its own order. Each recommends item not in reca is then
		/// appended in order when machOrder is true, or inserted at the front when it is false,
		/// which reverses those items. Example: "a,b,c" with reca {b} gives "b,a,c" or "c,a,b".
		/// Repeated items from recommends are not deduplicated.
		/// </summary>
		public static string MergeRecommends(string recommends, string[] reca, bool machOrder){
			string[] split=recommends.Split(',');
			Hashtable ht=new Hashtable();

			int i=0,ml=0;
			ArrayList al=new ArrayList();

			for(i=0;i<reca.Length;i++){
				al.Add(reca[i]);
				ht[reca[i]]=reca[i];
			}

			ml=split.Length;
			for(i=0;i<ml;i++){
				if(!ht.ContainsKey(split[i])){
					if(machOrder){
						al.Add(split[i]);
					}else{
						al.Insert(0,split[i]);
					}
				}
			}
			string[] sss=(string[]) al.ToArray(typeof(string));
			return String.Join(",",sss);
		}

		public static bool IsNumericColumn(ColumnInfo ci){
			// This is a substring test on "int,dbl", so "int" and "dbl" match, as does any other
			// piece of that text such as "in".
			if(("int,dbl").IndexOf(ci.VMSType)>=0){
				return true;
			}
			if("IntStrNA"==ci.VMSUtilType){
				return true;
			}
			return false;
		}

		public static bool MakeInputX(string f1,
			string f1out,
			string f2,
			string f2out,
			string recom){

				// Pairs line i of f1 with line i of f2 and groups the pairs by the f2 line text.
				// It writes the header, then the groups in recom order, then any groups left over,
				// into f1out and f2out. Example: f2 data rows a,b,c,a with recom "a,b" (reversed
				// to b,a) give b,a,a,c, and the f1 lines follow their partners.
				Hashtable ht=new Hashtable();



				string[] split=recom.Split(',');
				// The recom order is reversed before use; MakeInputXVDT uses it without reversing.
				Array.Reverse(split);
				int i=0,j=0;
				int n=0;
				int nrows=0;
				int l=0;
				int n1=0;
				int n2=0;
				ArrayList al=null;
				n=split.Length;
				String[] s1=VMSToolLib.Util.Func.File2Line(f1);
				String[] s2=VMSToolLib.Util.Func.File2Line(f2);
				// A null line array from either input aborts before anything is written.
				if(s1==null){ return false;}
				if(s2==null){ return false;}

				n1=s1.Length;
				n2=s2.Length;
				nrows=Math.Min(n1,n2);
				// At least a header and one data row are needed in both files.
				if(nrows<=1){return false;}

				// Row 0 of each file is a header and is copied through as is; rows 1..nrows-1 are
				// grouped by the line text of f2, so s1[i] and s2[i] stay paired. Extra rows in
				// the longer file past nrows are dropped.
				for(i=1;i<nrows;i++){
					if(!ht.ContainsKey(s2[i])){
						ht[s2[i]]=new ArrayList();
					}
					al=(ArrayList)ht[s2[i]];
					al.Add(new String[]{s1[i],s2[i]});
				}

				ArrayList al1=new ArrayList();
				ArrayList al2=new ArrayList();
				al1.Add(s1[0]);
				al2.Add(s2[0]);

				String[] one=null;

				for(i=0;i<n;i++){
					al=(ArrayList)ht[split[i]];
					if(al!=null){
						l=al.Count;
						for(j=0;j<l;j++){
							one=(String[])al[j];
							al1.Add(one[0]);
							al2.Add(one[1]);
						}
						// Removing the group keeps it out of the leftover pass. A value repeated
						// in recom finds no group the second time, so its rows are emitted only
						// once.
						ht.Remove(split[i]);
					}
				}

				// Leftover groups come out in Hashtable key order, not in their file order.
				foreach(Object o in ht.Keys){
					al=(ArrayList) ht[o];
					if(al!=null){
						l=al.Count;
						for(j=0;j<l;j++){
							one=(String[])al[j];
							al1.Add(one[0]);
							al2.Add(one[1]);
						}
					}
				}
				// Every grouped row is emitted exactly once, so the count must equal nrows (header
				// plus nrows-1 rows); a mismatch aborts before any output file is written.
				if(al1.Count!=nrows){return false;}
				if(al2.Count!=nrows){return false;}

				// f1out is written before f2out. If the second write fails, the first file has
				// already been written.
				if(!VMSToolLib.Util.Func.Line2File((string[]) al1.ToArray(typeof(string)),f1out)){
					return false;
				}
				if(!VMSToolLib.Util.Func.Line2File((string[]) al2.ToArray(typeof(string)),f2out)){
					return false;
				}

				return true;

		}

		public static bool MakeInputXVDT(string f1,
			string f1out,
			string f2,
			string f2out,
			string recom){
				//テーブルデータをCSVに変換
				//結果をVDTに変換
				Hashtable ht=new Hashtable();



				// Does the same pairing and reordering as MakeInputX, but for VDT files. Each
				// input is converted to f+".csv" with Vdt2Csv. The reordered lines go to
				// f1out+".csv" and f2out+".csv", which are converted back to f1out and f2out with
				// Csv2Vdt2. Here recom is used in its given order. Any non-zero CallVMS return
				// stops the run with false, and files made by earlier steps stay in place.
				string[] split=recom.Split(',');
				int i=0,j=0;
				int n=0;
				int nrows=0;
				int l=0;
				int n1=0;
				int n2=0;
				ArrayList al=null;
				n=split.Length;

				// The project directory and start node from the system object are passed to every
				// CallVMS call.
				VMSToolSystem vmss=VMSToolSystem.GetVMSToolSystem();
				String vp=vmss.VMSToolProjectDirectory;
				String vn=vmss.VMSToolStartNode;
				String f1c=f1+".csv";
				String f2c=f2+".csv";

				Hashtable h=new Hashtable();
				h["InputVdtFile"]=Func.ToVMSPath(f1);
				h["OutputCsvFile"]=Func.ToVMSPath(f1c);
				h["OutputCsvTypeFile"]="";
				int iret=0;

				iret=VMSToolAPIX.CallVMS(vmss,vp,vn,"Vdt2Csv",h);
				if(iret!=0){
					return false;
				}

				// The same table is reused; all three keys are overwritten for the second file.
				h["InputVdtFile"]=Func.ToVMSPath(f2);
				h["OutputCsvFile"]=Func.ToVMSPath(f2c);
				h["OutputCsvTypeFile"]="";
				iret=VMSToolAPIX.CallVMS(vmss,vp,vn,"Vdt2Csv",h);
				if(iret!=0){
					return false;
				}



				String[] s1=VMSToolLib.Util.Func.File2Line(f1c);
				String[] s2=VMSToolLib.Util.Func.File2Line(f2c);
				if(s1==null){ return false;}
				if(s2==null){ return false;}


				n1=s1.Length;
				n2=s2.Length;
				nrows=Math.Min(n1,n2);
				if(nrows<=1){return false;}

				for(i=1;i<nrows;i++){
					if(!ht.ContainsKey(s2[i])){
						ht[s2[i]]=new ArrayList();
					}
					al=(ArrayList)ht[s2[i]];
					al.Add(new String[]{s1[i],s2[i]});
				}

				ArrayList al1=new ArrayList();
				ArrayList al2=new ArrayList();
				al1.Add(s1[0]);
				al2.Add(s2[0]);

				String[] one=null;

				for(i=0;i<n;i++){
					al=(ArrayList)ht[split[i]];
					if(al!=null){
						l=al.Count;
						for(j=0;j<l;j++){
							one=(String[])al[j];
							al1.Add(one[0]);
							al2.Add(one[1]);
						}
						ht.Remove(split[i]);
					}
				}

				foreach(Object o in ht.Keys){
					al=(ArrayList) ht[o];
					if(al!=null){
						l=al.Count;
						for(j=0;j<l;j++){
							one=(String[])al[j];
							al1.Add(one[0]);
							al2.Add(one[1]);
						}
					}
				}
				if(al1.Count!=nrows){return false;}
				if(al2.Count!=nrows){return false;}

				String f1ccsv=f1out+".csv";
				String f2ccsv=f2out+".csv";
				if(!VMSToolLib.Util.Func.Line2File((string[]) al1.ToArray(typeof(string)),f1ccsv)){
					return false;
				}
				if(!VMSToolLib.Util.Func.Line2File((string[]) al2.ToArray(typeof(string)),f2ccsv)){
					return false;
				}

				//SET f1 and outpu f1out

				h=new Hashtable();
				// A new table is used here so that the Vdt2Csv keys are not passed to Csv2Vdt2.
				h["InputCsvFile"]=Func.ToVMSPath(f1ccsv);
				h["OutputVdtFile"]=Func.ToVMSPath(f1out);
				iret=VMSToolAPIX.CallVMS(vmss,vp,vn,"Csv2Vdt2",h);
				if(iret!=0){
					return false;
				}
				//SET f2 and outpu f2out
				h["InputCsvFile"]=Func.ToVMSPath(f2ccsv);
				h["OutputVdtFile"]=Func.ToVMSPath(f2out);
				iret=VMSToolAPIX.CallVMS(vmss,vp,vn,"Csv2Vdt2",h);
				if(iret!=0){
					return false;
				}


				return true;

		}

		/// <summary>
		/// For each ana entry, looks for master entries with the same ColName. With exactly one
		/// match, the master object goes into the result. Before that, anap.CopyParams(mstp) runs
		/// unless ana's Gotten is not "1" and master's Gotten is "1". Otherwise the ana entry
		/// itself is kept. The result has ana's length, and a null ana gives an empty array.
		/// </summary>
		public static ColumnInfo[] MergeColumnInfo(ColumnInfo[] ana, ColumnInfo[] master){
			int anl=0,msl=0;
			int ai=0;
			if(ana!=null){
				anl=ana.Length;
			}
			if(master!=null){
				msl=master.Length;
			}

			ColumnInfo anap=null,mstp=null;
			ParamLoader ploader=new ParamLoader();
			ParamLoader.MatchObject m=null;
			ArrayList al=new ArrayList();

			for(ai=0;ai<anl;ai++){
				anap=ana[ai];
				m=ploader.CreateEasyMatchObject("ColName",anap.ColName);
				int[] sp=ploader.FindParamsIndex(master,m);
				if((sp!=null)&&(sp.Length==1)){
					mstp=master[sp[0]];
					if(anap.Gotten=="1"){
						anap.CopyParams(mstp);
					}else{
						if(mstp.Gotten!="1"){
							anap.CopyParams(mstp);
						}
					}

					al.Add(mstp);
				}else{
					al.Add(anap);
				}
			}

			return (VMSToolLib.Param.ColumnInfo[]) al.ToArray(typeof(VMSToolLib.Param.ColumnInfo));
		}

		/// <summary>
		/// ソート名が「日付@～」の形式かどうかを判定
		/// </summary>
		/// <param name="sn"></param>
		/// <returns></returns>
		public static bool UserSetSortName(string sn){
			// True only when sn has exactly one '@' and the part before it parses with
			// DateTime.Parse under the current culture. "abc@x" and "x@y@z" both give false.
			if(sn==null){return false;}
			if(sn==""){return false;}
			string[] split=sn.Split('@');
			if(split==null){return false;}
			if(split.Length!=2){return false;}

			try{
				DateTime t=DateTime.Parse(split[0]);
			}catch(Exception){
				return false;
			}
			return true;
		}

		/// <summary>
		/// マスタの列情報からソート設定と使用状況を反映する
		/// </summary>
		/// <param name="ana"></param>
		/// <param name="master"></param>
		public static void ApplyColumnInfo(ColumnInfo[] ana, ColumnInfo[] master){
			// Changes ana entries in place and returns nothing; only entries with exactly one
			// master row of the same ColName are touched.
			int anl=0,msl=0;
			int ai=0;
			if(ana!=null){
				anl=ana.Length;
			}
			if(master!=null){
				msl=master.Length;
			}

			ColumnInfo anap=null,mstp=null;
			ParamLoader ploader=new ParamLoader();
			ParamLoader.MatchObject m=null;
			ArrayList al=new ArrayList();

			for(ai=0;ai<anl;ai++){
				anap=ana[ai];
				m=ploader.CreateEasyMatchObject("ColName",anap.ColName);
				int[] sp=ploader.FindParamsIndex(master,m);
				if((sp!=null)&&(sp.Length==1)){
					mstp=master[sp[0]];
					// SortName and UserSortEnable are copied only when master is Gotten, both
					// entries are String typed, master has user sort on with a date@ sort name,
					// and ana does not already have one. A user-set name on ana is therefore never
					// replaced.
					if((mstp.Gotten=="1")&&
						(mstp.VMSUtilType=="String")&&
						(mstp.VMSUtilType==anap.VMSUtilType)&&
						(mstp.UserSortEnable=="1")&&
						UserSetSortName(mstp.SortName)&&
						(!UserSetSortName(anap.SortName))){
						anap.SortName=mstp.SortName;
						anap.UserSortEnable=mstp.UserSortEnable;
				    }
					// The Used flags are copied whenever master is Gotten and both entries have
					// the same utility type, whatever the sort state is.
					if(
						(mstp.Gotten=="1")&&
						(mstp.VMSUtilType==anap.VMSUtilType)){
						anap.UsedSort=mstp.UsedSort;
						anap.UsedComplete=mstp.UsedComplete;
						anap.UsedXAxis=mstp.UsedXAxis;
			        }
			    }
			}
		}

		/// <summary>
		/// Returns -1 for a null or empty name, and when the name matches no entry or more than
		/// one.
		/// </summary>
		public static int ColumnName2Index(string coln,ColumnInfo[] cinfo){
			if(coln==null){coln="";}
			if(coln==""){return -1;}
			ParamLoader ploader=new ParamLoader();
			int[] sp=null;
			ParamLoader.MatchObject m=null;
			int i=-1;
			m=ploader.CreateEasyMatchObject("ColName",coln);
			sp=ploader.FindParamsIndex(cinfo,m);
			if((sp!=null)&&(sp.Length==1)){
				i=sp[0];
			}
			return i;
		}

		public static bool DebugClass(){
			// The relative path is resolved against the current working directory. The method
			// loads two ColumnInfo CSVs, applies the master to the other, writes the result to
			// ColumnInfo_bak.csv, and returns true whatever those steps produced.
			string dirn="..\\..\\..\\testdata\\testprj1\\node0001\\";
			string another=dirn+"ColumnInfo.csv";
			string master=dirn+"ColumnInfoMaster.csv";
			string save=dirn+"ColumnInfo_bak.csv";
			ParamLoader pl=new ParamLoader();

			ColumnInfo[] anacis=(ColumnInfo[])pl.LoadCSVParams(another,"VMSToolLib.Param.ColumnInfo");
			ColumnInfo[] mstcis=(ColumnInfo[])pl.LoadCSVParams(master,"VMSToolLib.Param.ColumnInfo");
			VMSToolLib.Cui.VCUtil.ApplyColumnInfo(anacis,mstcis);
			CSVParamFunc.WriteCSVFile(anacis,save);
			string[] ss=VCUtil.MakeColNameList(anacis);

			int i=0;
			for(i=0;i<ss.Length;i++){
			}

			Hashtable ht=new Hashtable();
			ICollection icl=ht.Keys;
			string[] sss=new string[icl.Count];
			icl.CopyTo(sss,0);

			for(i=0;i<sss.Length;i++){
				string key=sss[i];
				string val=(string)ht[key];
			}

			return true;



		}
	}
}
