/*
 * Reads a comma-separated text file, drops a leading block of columns and optionally one more
 * column, and can prefix each row with a 1-based row number. It feeds every remaining cell to one
 * ColumnTypeJudge per column to build one ColumnInfo per column. MakeCSVInfo drives this in a
 * single pass: RenameHeader builds the output header, and ModifyLine reshapes each data row with
 * the same column selection so cells stay aligned with headers. The optional outputs (rewritten
 * CSV, column-info file, row/column count file, input-file record) come from that pass. TMSAtr2CSV
 * passes FindTMSRemoveLine's result into MakeCSVInfo, and SendStatus reports progress through the
 * optional StatusChecker.
 */
using System;
using System.Collections;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.IO;

using VMSToolLib.Util;
using VMSToolLib.Param;

namespace VMSToolLib.Cmd
{
	/// <summary>
	/// CSVファイルの各カラムの型を解析します。
	/// </summary>
	public class CSVColumnJudge
	{
		/// <summary>
		/// Optional progress sink; while it is null, SendStatus drops every message.
		/// </summary>
		public IStatusChecker StatusChecker = null;
		public CSVColumnJudge()
		{
		}
		/// <summary>
		/// Writes no files and adds no row numbers.
		/// </summary>
		public ColumnInfo[] MakeCSVInfo(string incsv)
		{
			// Passing 0 leading columns and -1 for the removed column keeps every input column in
			// the analysis; the result is null on any failure.
			return MakeCSVInfo(  incsv,  0,  -1 , "" , "" ,"",false);
		}

		public void SendStatus(string msg1line)
		{
			if(StatusChecker!=null)
				StatusChecker.SendStatus(msg1line);
		}
		/// <summary>
		/// Drops the first two columns and the column found by FindTMSRemoveLine, adds a row-number
		/// column, and reports only whether MakeCSVInfo returned a result, so a short header or any
		/// caught exception gives false.
		/// </summary>
		public bool TMSAtr2CSV(string inatr, string outcsv, string outcinfocsv , string outiinfocsv )
		{
			ColumnInfo[] ci=null;

			// fpos is -1 when no header matches, which removes no extra column and lowers the
			// header-length threshold in MakeCSVInfo to two fields.
			int fpos = FindTMSRemoveLine(inatr);
			ci = MakeCSVInfo( inatr ,2, fpos , outcsv , outcinfocsv , outiinfocsv,true);

			if( ci ==null)
				return false;
			else
				return true;
		}

		/// <summary>
		/// TMSで生成した属性ファイルのヘッダから
		/// 「テキスト名」の列を探し、その列番号をintで返します。
		/// </summary>
		/// <param name="inatr"></param>
		/// <returns></returns>
		public int FindTMSRemoveLine(string inatr)
		{
			int ret = -1;

			string[] headers = Func.PickupCSVHeader(inatr);
			int i=0;
			int len=headers.Length;
			string str="";
			if(len>0)
			{
				i=len-1;
				// The scan runs from the last header down to index 1, so the last match wins and a
				// match at index 0 is never reported; for "A,B,テキスト名,C" it returns 2.
				for(;i>0;i--)
				{
					str = headers[i];
					if(str== "テキスト名")
					{
						ret = i;
						break;
					}
				}
			}
			return ret;
		}
		
		/// <summary>
		/// Copies every cell from index start onward except the one at endrmn, an index into the
		/// original line, so -1 or a value below start removes nothing; for lineno true, lc 1,
		/// "A,B,テキスト名,C", start 0 and endrmn 2 the result is 1, A, B, C.
		/// </summary>
		public string[] ModifyLine(bool lineno, long lc , string[] line ,int start,int endrmn)
		{
			int i=0;
			int n=0;
			n= line.Length;
			string str="";
			ArrayList retArrayList = new ArrayList();
			if(lineno)
				retArrayList.Add(lc.ToString());
			
			for(i=start;i<n;i++)
			{
				if(i!=endrmn)
				{
					str = line[i];
					retArrayList.Add(str);
				}
			}
			return (string[])retArrayList.ToArray(typeof(string));
		}
		
		/// <summary>
		/// Uses the same column selection as ModifyLine, prepends "Index" when lineno is set, and
		/// turns every pipe in a kept name into the full-width ｜.
		/// </summary>
		public string[] RenameHeader(bool lineno,string[] header,int start ,int endrm)
		{
			int i=0;
			int n=0;
			int newIndexID = -1;
			n= header.Length;
			string wd="";
			string dupname="";
			Hashtable hash = new Hashtable();
			ArrayList retArrayList = new ArrayList();
			if(lineno)
				retArrayList.Add("Index");

			for(i=start;i<n;i++)
			{
				if(i!=endrm)
				{
					wd=header[i];
					hash[wd]=wd;
				}
			}
			// 同一カラムが存在
			if(hash.ContainsKey("Index"))
			{
				// The smallest k in 0..n-1 whose Index_k is unused is chosen; one always exists
				// because the hash holds at most n-1 names besides Index. For
				// "Index,Index_0,Index_1,Index_2" k is 3. This runs even when lineno is false.
				for(i=0;i<n;i++)
				{
					wd="Index_"+i.ToString();
					if(!hash.ContainsKey(wd))
					{
						newIndexID=i;
						break;
					}
				}
			}
			for(i=start;i<n;i++)
			{
				if(i!=endrm)
				{
					wd=header[i];
					// All kept columns named Index receive the same Index_k.
					if(wd=="Index" && newIndexID >=0)
					{
						wd="Index_"+newIndexID.ToString();
						retArrayList.Add(wd);
						continue;
					}
					else
					{
						dupname=wd.Replace("|","｜");
						retArrayList.Add(dupname);
					}
				}
			}
			return (string[])retArrayList.ToArray(typeof(string));
		}

		/// <summary>
		/// Rewrites the given array in place and returns it; only positions from start up to len-1
		/// are renamed, no Index column is added, and the Index_k search stops below len.
		/// </summary>
		public string[] RenameHeader_old(string[] header,int start ,int len)
		{
			int i=0;
			int n=0;
			int newIndexID = -1;
			n= header.Length;
			string wd="";
			string dupname="";
			Hashtable hash = new Hashtable();
			for(i=start;i<n;i++)
			{
				if(i<len)
				{
					wd=header[i];
					hash[wd]=wd;
				}
			}
			// 同一カラムが存在
			if(hash.ContainsKey("Index"))
			{
				for(i=0;i<len;i++)
				{
					wd="Index_"+i.ToString();
					if(!hash.ContainsKey(wd))
					{
						newIndexID=i;
						break;
					}
				}
			}
			for(i=start;i<n;i++)
			{
				if(i<len)
				{
					wd=header[i];
					if(wd=="Index" && newIndexID >=0)
					{
						wd="Index_"+newIndexID.ToString();
						header[i]=wd;
						continue;
					}
					else
					{
						dupname=wd.Replace("|","｜");
						header[i]=dupname;
					}
				}
			}
			return header;
		}

		/// <summary>
		/// Same as the full overload, without a row/column count file.
		/// </summary>
		public ColumnInfo[] MakeCSVInfo(
			string incsv , int startrm , int endrmn, 
			string outcsv , string outcinfocsv ,string outiinfocsv,bool lineno)
		{
			return MakeCSVInfo( incsv ,startrm, endrmn, 
				outcsv , outcinfocsv ,outiinfocsv, lineno, "");
		}
		
		/// <summary>
		/// 
		/// </summary>
		/// <param name="incsv">解析対象ファイル</param>
		/// <param name="startrm">解析より除外する先頭の列数(0開始）</param>
		/// <param name="endrmn">解析より除外する末尾の列位置(0開始）</param>
		/// <param name="outcsv">出力csvファイル</param>
		/// <param name="outcinfocsv">出力カラム情報ファイル</param>
		/// <param name="outiinfocsv">出力対象一覧ファイル</param>
		/// <param name="lineno">行番号を追加する場合はtrue</param>
		/// <param name="outrccsv">行数、列数</param>
		/// <returns></returns>
		public ColumnInfo[] MakeCSVInfo(
			string incsv , int startrm , int endrmn, 
			string outcsv , string outcinfocsv ,string outiinfocsv,bool lineno , string outrccsv)
		{
			bool result=true;
			StreamReader sr=null;
			string tmpl="";
			string[] tmpaline=null;

			string buff="";
			string[] aline=null;
			StreamWriter sw =null;

			string tmpOut="";
			string[] headers=null;
			int cols=0;
			ColumnTypeJudge[] judges=null;
			ColumnInfo[] cinfoAll=null;
			InputFileInfo iinfo=new InputFileInfo();

			int handledCols=0;
			int ctr=0;
			long lineCtr=0;
			int inputCols=0;

			string[] tmpComp=null;

			// dTmpLine counts the one column removed when endrmn is set, so the header then needs
			// at least startrm+1 fields; a shorter header returns null before any output file is
			// opened.
			int dTmpLine=0;
			if(endrmn<0)
				dTmpLine = 0;
			else
				dTmpLine = 1;

			try
			{
				sr = new System.IO.StreamReader(incsv, System.Text.Encoding.Default);
				// An empty input makes ReadLine return null, so the Split throws and the outer
				// catch returns null.
				tmpl = sr.ReadLine();
				// Fields are split at every comma with no quote handling, so a quoted value
				// containing a comma counts as several fields.
				tmpaline = tmpl.Split(",".ToCharArray());
				inputCols=tmpaline.Length;
				handledCols=tmpaline.Length;
				if(handledCols<startrm+dTmpLine)
				{
					sr.Close();
					sr = null;
					return cinfoAll;
				}
				
				if(outcsv!="" && outcsv!=null)
					sw = new StreamWriter(outcsv, false, System.Text.Encoding.Default);
				
				//2005.03.17 リネーム
				headers = RenameHeader(lineno,
					tmpaline,startrm,endrmn);
				// cols includes the added Index column when lineno is set, so it can differ from
				// inputCols.
				cols=headers.Length;

				tmpOut =String.Join(",", headers);
				if(sw != null)
					sw.WriteLine(tmpOut);

				judges = new ColumnTypeJudge[cols];
				cinfoAll = new ColumnInfo[cols];
				
				for(ctr=0;ctr<cols;ctr++)
				{
					judges[ctr] = new ColumnTypeJudge(headers[ctr]);
					cinfoAll[ctr] = new ColumnInfo();
				}
				SendStatus("ファイル読み込み中");
				while((buff=sr.ReadLine())!=null)
				{
					lineCtr++;
					aline=buff.Split(",".ToCharArray());
					// A row short of the header's fields has its missing trailing cells empty.
					if(aline.Length<tmpaline.Length)
						Array.Resize(ref aline, tmpaline.Length);
					// After the padding, tmpComp is at least cols long; cells beyond the header's
					// width are written to the output row but are not judged.
					tmpComp= ModifyLine(lineno,lineCtr,aline,startrm,endrmn);
					
					for(ctr=0;ctr<cols;ctr++)
					{
						if (ctr>=cols) break;
						// Empty cells and padded nulls are replaced inside tmpComp, so the
						// placeholder 空欄 is both judged and written to the output CSV.
						if(tmpComp[ctr]==""||tmpComp[ctr]==null)
							tmpComp[ctr]="空欄";
						judges[ctr].Put(tmpComp[ctr]);
					}
					tmpOut =String.Join(",", tmpComp);
					if(sw != null)
						sw.WriteLine(tmpOut);
				}
				// Nulled after closing so the finally block does not close the reader again.
				sr.Close();
				sr=null;
				if(sw != null)
					sw.Close();

				SendStatus("カラム解析中");

				int tMaxCount=0;
				string tUserSortEnable="";
				
				for(ctr=0;ctr<judges.Length;ctr++)
				{
					judges[ctr].Judge();
					judges[ctr].ToProperty();
					judges[ctr].CopyParams(cinfoAll[ctr]);
					cinfoAll[ctr].Display="1";
					cinfoAll[ctr].Origin="1";
					// Reset for each column; it stays 0 when Count is not an integer, which keeps
					// sorting enabled.
					tMaxCount=0;
					try
					{
						tMaxCount = int.Parse(cinfoAll[ctr].Count);
					}
					catch(Exception){}
					// A String column whose Count exceeds 30 gets UserSortEnable 0; every other
					// column gets 1.
					tUserSortEnable="1";
					if(cinfoAll[ctr].VMSUtilType== "String")
					{
						if(tMaxCount > 30)
							tUserSortEnable="0";
					}
					cinfoAll[ctr].UserSortEnable=tUserSortEnable;
					cinfoAll[ctr].ColFileName=Func.FStrEncode(cinfoAll[ctr].ColName);

					// The counter is 0-based, so five columns report 0/5 through 4/5.
					SendStatus("カラム解析中: " + ctr.ToString()+"/"+ judges.Length.ToString());
				}
				if(outcinfocsv!="" && outcinfocsv!=null)
				{
					// A failed write nulls the result, but the method continues, so the count file
					// and the input-file record are still attempted.
					result = CSVParamFunc.WriteCSVFile( cinfoAll , outcinfocsv );
					if(result == false)
						cinfoAll=null;
					
				}

				if(outrccsv!="" && outrccsv!=null)
				{
					StreamWriter swrc=null;
					try
					{
						// Writes the number of data rows read and the input's field count before
						// any column was removed or Index added; a 6-field header with 100 rows
						// gives 100,6.
						swrc = new StreamWriter(outrccsv, false, System.Text.Encoding.Default);
						swrc.WriteLine("Row,Column");
						swrc.WriteLine(lineCtr.ToString()+","+inputCols.ToString());
					}
					catch(Exception )
					{
						// A failure here nulls the result without leaving the method.
						cinfoAll=null;
					}
					finally
					{
						if(swrc!=null)
							swrc.Close();
					}
				}




				FileInfo fi = new FileInfo( incsv);
				iinfo.AbsFileName = Path.GetFullPath(incsv);
				iinfo.RelFileName = Path.GetFileName(incsv);
				iinfo.LastModify=  Func.ToVMSTime( fi.LastWriteTime ) ;
				iinfo.FileType="csv"; 
				iinfo.Delimiter=Func.FStrEncode(","); 
				iinfo.TitleRowExist="1";
				iinfo.TitleRowUse="1";
				// Counts data rows only, excluding the header line.
				iinfo.ContentsLength=lineCtr.ToString();
				if(outiinfocsv!="" && outiinfocsv!=null)
				{
					InputFileInfo[]iinfos= new InputFileInfo[1];
					iinfos[0]=iinfo;
					result = CSVParamFunc.AppendCSVFile( iinfos , outiinfocsv ,"AbsFileName");
					if(result == false)
						cinfoAll=null;
				}

			}
			catch(Exception){return null;}
			finally
			{
				// Any exception, such as a missing or empty input, returns null, and this block
				// still closes both streams.
				if(sr!=null)sr.Close();
				if(sw!=null)sw.Close();
			}
			// Null when the header was too short or an output write failed; otherwise one
			// ColumnInfo per output column in header order.
			return cinfoAll;
		}
		
		/// <summary>
		/// 
		/// </summary>
		/// <param name="incsv">解析対象ファイル</param>
		/// <param name="startrm">解析より除外する先頭の列数(0開始）</param>
		/// <param name="endrm">解析より除外する末尾の列数</param>
		/// <param name="outcsv">出力csvファイル</param>
		/// <param name="outcinfocsv">出力ファイル</param>
		/// <param name="lineno">行番号を追加する場合はtrue</param>
		/// <returns></returns>
		public ColumnInfo[] MakeCSVInfo_bak(
			string incsv , int startrm , int endrm, 
			string outcsv , string outcinfocsv ,string outiinfocsv,bool lineno)
		{
			// Unlike MakeCSVInfo, this variant treats endrm as a count of trailing columns to
			// drop, not an index, and feeds the row counter to the Index judge directly.
			bool result=true;
			StreamReader sr=null;
			string tmpl="";
			string[] tmpaline=null;

			string buff="";
			string[] aline=null;
			StreamWriter sw =null;

			string tmpOut="";
			ColumnTypeJudge[] judges=null;
			ColumnInfo[] cinfoAll=null;
			InputFileInfo iinfo=new InputFileInfo();

			int cnt=0;

			int i=startrm;
			int len=0;
			int lc=0;
			int hd=0;
			int ctr=0;

			int ignorehdlen=0;
			if(lineno==true)
				ignorehdlen=1;

			try
			{
				sr = new System.IO.StreamReader(incsv, System.Text.Encoding.Default);
				tmpl = sr.ReadLine();
				tmpaline = tmpl.Split(",".ToCharArray());
				// len is the exclusive end of the kept columns: with 6 fields, startrm 2 and endrm
				// 1, len is 5 and indexes 2 to 4 are kept; the method returns null unless len
				// exceeds startrm+endrm.
				len=tmpaline.Length-endrm;
				if(len<=startrm+endrm)
				{
					sr.Close();
					sr = null;
					return cinfoAll;
				}
				if(outcsv!="" && outcsv!=null)
					sw = new StreamWriter(outcsv, false, System.Text.Encoding.Default);
				tmpOut ="";
				if(lineno)
					tmpOut ="Index,";
				if(lineno)
					tmpaline = RenameHeader_old(tmpaline,i,len-i);

				tmpOut +=String.Join(",", tmpaline , i , len-i);
				
				if(sw != null)
					sw.WriteLine(tmpOut);

				// One slot per kept column, plus one for Index when lineno is set.
				judges = new ColumnTypeJudge[len-i+ignorehdlen];
				cinfoAll = new ColumnInfo[len-i+ignorehdlen];
				if(lineno)
				{
					judges[0] = new ColumnTypeJudge("Index");
					cinfoAll[0] = new ColumnInfo();
				}
				for(hd=ignorehdlen;hd<len-i+ignorehdlen;hd++)
				{
					judges[hd] = new ColumnTypeJudge(tmpaline[hd+i-ignorehdlen]);
					cinfoAll[hd] = new ColumnInfo();
				}
				SendStatus("ファイル読み込み中");
				while((buff=sr.ReadLine())!=null)
				{
					lc++;
					aline=buff.Split(",".ToCharArray());
					cnt = aline.Length;
					if(lineno)
						judges[0].Put(lc.ToString());
					for(ctr=ignorehdlen;ctr<len-i+ignorehdlen;ctr++)
					{
						if(ctr+i>=cnt)break;
						if(aline[ctr+i-ignorehdlen]=="")
							aline[ctr+i-ignorehdlen]="空欄";
						judges[ctr].Put(aline[ctr+i-ignorehdlen]);
					}
					tmpOut =lineno? lc.ToString() + ",":"";
					// string.Join over a range throws when a row has fewer than len fields, and
					// the outer catch then returns null for the whole file.
					tmpOut += string.Join(",", aline ,i ,len-i);
					if(sw != null)
						sw.WriteLine(tmpOut);
				}
				sr.Close();
				sr=null;
				if(sw != null)
					sw.Close();

				SendStatus("カラム解析中");

				for(hd=0;hd<len-i+ignorehdlen;hd++)
				{
					judges[hd].Judge();
					judges[hd].ToProperty();
					judges[hd].CopyParams(cinfoAll[hd]);
					cinfoAll[hd].Display="1";
					cinfoAll[hd].Origin="1";
					
					// Sorting stays enabled for every column here, and no row/column count file is
					// written.
					cinfoAll[hd].UserSortEnable="1";
					cinfoAll[hd].ColFileName=Func.FStrEncode(cinfoAll[hd].ColName);
					SendStatus("カラム解析中: " + hd.ToString()+"/"+ (len-i).ToString());

				}
				if(outcinfocsv!="" && outcinfocsv!=null)
				{
					result = CSVParamFunc.WriteCSVFile( cinfoAll , outcinfocsv );
					if(result == false)
						cinfoAll=null;
					
				}

				FileInfo fi = new FileInfo( incsv);
				iinfo.AbsFileName = Path.GetFullPath(incsv);
				iinfo.RelFileName = Path.GetFileName(incsv);
				iinfo.LastModify=  Func.ToVMSTime( fi.LastWriteTime ) ;
				iinfo.FileType="csv"; 
				iinfo.Delimiter=Func.FStrEncode(","); 
				iinfo.TitleRowExist="1";
				iinfo.TitleRowUse="1";
				iinfo.ContentsLength=lc.ToString();
				if(outiinfocsv!="" && outiinfocsv!=null)
				{
					InputFileInfo[]iinfos= new InputFileInfo[1];
					iinfos[0]=iinfo;
					result = CSVParamFunc.AppendCSVFile( iinfos , outiinfocsv ,"AbsFileName");
					if(result == false)
						cinfoAll=null;
				}

			}
			catch(Exception){return null;}
			finally
			{
				if(sr!=null)sr.Close();
				if(sw!=null)sw.Close();
			}
			return cinfoAll;
		}
		/// <summary>
		/// Runs the renaming, scanning and conversion methods on fixed samples and on files under a
		/// relative testdata folder; every result is discarded, and true is returned once the calls
		/// finish.
		/// </summary>
		static public bool DebugClass()		// TestClass
		{
			CSVColumnJudge csv = new CSVColumnJudge();
			string txt="Index,A,B|,C";
			// endrm 4 lies past the last index, so nothing is dropped, giving Index, Index_0, A,
			// B｜, C.
			csv.RenameHeader(true,txt.Split(",".ToCharArray()),0,4);
			txt="0,A|x,B,C";
			csv.RenameHeader(true,txt.Split(",".ToCharArray()),0,4);
			txt="Index,Index_0,Index_1,Index_2";
			csv.RenameHeader(true,txt.Split(",".ToCharArray()),0,4);


			csv.FindTMSRemoveLine("..\\..\\..\\testdata\\オリジナルテキスト.wtl.atr");
			txt="A,B,C,テキスト名";
			csv.RenameHeader(true,txt.Split(",".ToCharArray()),0,3);
			txt="A,B,テキスト名,C";
			csv.RenameHeader(true,txt.Split(",".ToCharArray()),0,2);

			// txt still holds "A,B,テキスト名,C", so this yields 1, A, B, C.
			csv.ModifyLine(true,1,txt.Split(",".ToCharArray()),0,2);



			csv.TMSAtr2CSV(
				"..\\..\\..\\testdata\\dat00.csv" , 
				"..\\..\\..\\testdata\\dat002.csv",   
				"..\\..\\..\\testdata\\cinfo00.csv",
				null);
			csv.MakeCSVInfo(
				"..\\..\\..\\testdata\\dat07.csv",2,1,
				"..\\..\\..\\testdata\\dat07_mod2.csv",  
				"..\\..\\..\\testdata\\dat07_mod_cinfo2.csv",
				"..\\..\\..\\testdata\\dat07_mod_iinfo.csv",
				true);
			
			csv.TMSAtr2CSV(
				"..\\..\\..\\testdata\\times.csv" , 
				"..\\..\\..\\testdata\\times.wtl.atr",   
				"..\\..\\..\\testdata\\times_cinfo.csv",
				null);
			
			csv.TMSAtr2CSV(
				"..\\..\\..\\testdata\\オリジナルテキスト.wtl.atr" , 
				"..\\..\\..\\testdata\\tms.wtl.csv",   
				"..\\..\\..\\testdata\\tms_cinfo.csv",
				null);

			csv.TMSAtr2CSV(
				"..\\..\\..\\testdata\\jk10.csv" , 
				"..\\..\\..\\testdata\\jk10_mod.csv",   
				"..\\..\\..\\testdata\\jk10_mod_cinfo.csv",
				null);
			
			csv.MakeCSVInfo(
				"..\\..\\..\\testdata\\jk10.csv",2,1,
				"..\\..\\..\\testdata\\jk10_mod2.csv",  
				"..\\..\\..\\testdata\\jk10_mod_cinfo2.csv",
				"..\\..\\..\\testdata\\jk10_mod_iinfo.csv",
				true);

			FileInfo fi = new FileInfo("..\\..\\..\\testdata\\jk10_mod_iinfo.csv");
			DateTime time1 = fi.LastWriteTime;
			return true;
		}
	}
}
