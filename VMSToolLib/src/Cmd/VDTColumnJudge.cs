/*
 * Reads binary data sheets through VDTAPI and turns them into column metadata. MakeVDTInfo
 * inspects a whole sheet, builds one ColumnInfo per title entry plus a leading index entry, and
 * can also write column, input-file and row/column CSV files. SetupVDT1 analyses a one-column
 * sheet to fill detailed properties for a single column. Each method calls VDTAPI.SetRoot before
 * creating a sheet handle, and releases the handle with DataSheet_reset in a finally block, so it
 * is freed on early returns and on exceptions alike. Progress text goes to the optional
 * StatusChecker.
 */
using System;
using System.Data;
using System.Text;
using System.IO;
using Infragistics.Win.UltraWinGrid;
using VMSToolLib.Util;
using VMSToolLib.Param;

namespace VMSToolLib.Cmd
{
	public class VDTColumnJudge : CSVColumnJudge
	{
		/// <summary>
		/// Optional progress receiver; while it is null, SendStatus drops every message.
		/// </summary>
		public IStatusChecker StatusChecker=null;
		
		public VDTColumnJudge()
		{
		}

		public void SendStatus(String msg1line)
		{
			if (StatusChecker!=null) StatusChecker.SendStatus(msg1line);
		}

		//列情報をCSVファイルに書き出す。
		//成功した場合、columninfoを返し、失敗した場合nullを返す。
		//入力 
		//   inv: vmsrootからの絶対パス
		//   indexv: vmsrootからの絶対パス（インデックス作成なら）
		//   rowcolinfo: rowcolinfoファイルを作るなら
		//   columninfocsv: columninfoファイルを作るなら
		//fc:targetをデフォルト値にするとき、その列番号
		public ColumnInfo [] MakeVDTInfo(String vmsroot,
										 String invdt,
										 String indexvdt,
										 String outcinfocsv,
										 String outiinfocsv,
										 String outrccsv,
										 out int fc)
		{
			// fc stays -1 when no column qualifies, or when the method fails before the column
			// scan.
			fc=-1;

			int startCol=0;
			int removeCol=-1;
			bool addLineNo=true;

			// Used as the starting minimum hash size, so the first qualifying string column always
			// replaces it.
			const int POS_NOT_SET=Int32.MaxValue;

			int i;
			String lineTitle="";
			String [] columnNameTemp=null;
			int numColumnName=0;
			ColumnInfo [] columnInfoArray=null;
			InputFileInfo iinfo= new InputFileInfo();

			int maxBufferSize=100000000;
			IntPtr handle = IntPtr.Zero;
			Boolean oipok = false;

			///////////////////////////////////////////////////
			//vdt
			///////////////////////////////////////////////////

			//system設定
			oipok = VDTAPI.SetRoot(vmsroot);
			// A failed SetRoot returns null before any handle exists, so there is nothing to
			// release.
			if (oipok==false) return null;

			int [] columnType=null;
			int NC=0,NL=0;
			// Title bytes are decoded with code page 932.
			Encoding enc = Encoding.GetEncoding(932);
			try
			{
				VDTAPI.DataSheet_new(maxBufferSize,out handle);
				// With no handle allocated, the finally block skips the reset because handle is
				// still zero.
				if (handle==IntPtr.Zero) return null;

				VDTAPI.DataSheet_read_binary(handle,Func.ToVMSPath(invdt));
				VDTAPI.DataSheet_num_cols(handle,out NC);
				VDTAPI.DataSheet_num_rows(handle,out NL);
				SendStatus("入力データ: " + NC + "列, " + NL + "行");

                // The buffer allows 1024 bytes per column, for example 10240 bytes for 10 columns;
                // expectedLen from the call says how many of them to decode.
                int lineTitleBufLen = NC * 1024;
				byte [] lineTitleBuf = new byte [lineTitleBufLen];
				int expectedLen=0;

				VDTAPI.DataSheet_get_line_title(handle,lineTitleBuf,
												lineTitleBufLen,out expectedLen);

				lineTitle = enc.GetString(lineTitleBuf,0,expectedLen);
				// The title is split on commas into one name per column, so a name containing a
				// comma would add an extra entry and fail the count check below.
				columnNameTemp = lineTitle.Split(new Char [] {','});

				//列数が、ヘッダの列数と一致しない場合
				if (NC!=columnNameTemp.Length) 
				{
					// The finally block still resets the handle on this early return.
					return null;
				}

				columnType = new int[NC];
				int type=0;
				int hashSize=0;
				int firstNumCol=-1;
               
				//列の属性を取得する。
				int minHashSize=POS_NOT_SET;
				int minHashSizeCol=-1;
				// Chooses the default target column fc: the string column whose hash size is
				// smallest among those of at most 20 other than 1, or else the first numeric
				// column (type 2 or 3). Example: types [1 with hash 5, 2, 1 with hash 3] give
				// fc=2. The strict < keeps the earlier column on ties.
				for (i=0;i<NC;i++) 
				{
					VDTAPI.DataSheet_get_column_type(handle,i,out type);
					columnType[i]=type;
					//状態数が1を除く20以下のstring列があれば、最小のものを第一候補採用。
					//なければ、最初に見つかった数値を含む列を採用する。

					//columnType
					//0 none (文字列)
					//1 string
					//2 int
					//3 dbl

					if (type>=2)//数値列なら 
					{
						if (firstNumCol==-1) firstNumCol=i; //最初の数値列を保存しておく。
					}
					if (type==1)//string
					{
						VDTAPI.DataSheet_get_hash_size(handle,i,
													   out hashSize);
						if (hashSize!=1 && hashSize<=20)
						{
							if (hashSize<minHashSize)
							{
								minHashSize=hashSize;
								minHashSizeCol=i;
							}
						}
					}
				}

				if (minHashSizeCol!=-1) fc=minHashSizeCol;
				else if (firstNumCol!=-1) fc=firstNumCol;

				// Called with 1 and NL, the same range the index entry below records as MinValue
				// and MaxValue.
				VDTAPI.DtSheet_make_index(Func.ToVMSPath(indexvdt),"Index",
										  1,NL);

				columnNameTemp =
					RenameHeader(addLineNo,
						columnNameTemp,startCol,removeCol);

				numColumnName = columnNameTemp.Length;
				columnInfoArray =
					new ColumnInfo [numColumnName];

				//0 "any" 1"str" 2"int" 3"dbl"
				String [] type2vms = new String [] {
											"any","str","int","dbl"};
				
				// Entry 0 is the index column, and entry i>0 takes its type from sheet column i-1,
				// so fc (a sheet column) matches entry fc+1. type2vms maps type codes 0 to 3 to
				// names, for example code 3 to "dbl".
				for(i=0;i<numColumnName;i++) {
					columnInfoArray[i]=new ColumnInfo();
					columnInfoArray[i].ColName = 
										columnNameTemp[i];
					columnInfoArray[i].ColFileName = 
										Func.FStrEncode(columnInfoArray[i].ColName);

					// The index entry is an ascending int from 1 to NL with NL values and user
					// sorting enabled.
					if (i==0) 
					{
						columnInfoArray[i].VMSTypeNum = 
										"2";
						columnInfoArray[i].VMSType =
										"int";
						columnInfoArray[i].VMSUtilType =
										"Index";
						columnInfoArray[i].SortType =
										"int";
						columnInfoArray[i].Asc = 
										"Asc";
						columnInfoArray[i].MinValue=
										"1";
						columnInfoArray[i].MaxValue=
										NL.ToString();
						columnInfoArray[i].Count =
										NL.ToString();
						columnInfoArray[i].UserSortEnable =
										"1";
					} 
					else 
					{
						// VMSTypeNum keeps the raw code and VMSType the name, for example "2" and
						// "int".
						columnInfoArray[i].VMSTypeNum = 
							columnType[i-1].ToString();

						columnInfoArray[i].VMSType=
										type2vms[columnType[i-1]];
					}

					columnInfoArray[i].Display=
										"1";
					columnInfoArray[i].Origin=
										"1";
				}

				// An empty or null path skips this file. A failed write nulls the result, but the
				// remaining files are still attempted.
				if (outcinfocsv!=""&&outcinfocsv!=null)
				{
					oipok = CSVParamFunc.WriteCSVFile(columnInfoArray,
													outcinfocsv);

					//失敗した場合には、NULL値を返しておく。
					if (oipok==false) { columnInfoArray=null;}
				}

				// Its last-write time goes into the rowcolinfo line.
				FileInfo inv_fileinfo = 
					new System.IO.FileInfo(Func.ToSystemPath(invdt));

				//rowcolinfo.csv
				if (outrccsv!=""&&outrccsv!=null) 
				{
					// The file is overwritten with one header line and one data line such as
					// "5000,12,<time>" for NL=5000 and NC=12. NC counts sheet columns without the
					// index entry, and the time is formatted by DateTime.ToString.
					System.IO.StreamWriter sw=null;

					try 
					{
						// 上書きモードで Stream Writer を開く
						sw = new System.IO.StreamWriter(outrccsv, false, System.Text.Encoding.Default);

						//ヘッダを記述
						sw.WriteLine("Row,Column,LastWriteTime");

						//書き出す
						sw.WriteLine(NL.ToString()+","
									+NC.ToString()+","
									+inv_fileinfo.LastWriteTime);
					} 
					catch (Exception)
					{
						// A write failure only nulls the result; the exception does not reach the
						// outer catch.
						columnInfoArray=null;
					}
					finally
					{
						if (sw!=null) sw.Close();
					}
				}

				//コラム情報
				FileInfo vdv_fileinfo =
					new System.IO.FileInfo(invdt);
				// Describes the input sheet: full and bare file name, last-write time converted by
				// Func.ToVMSTime, an encoded comma delimiter, a title row marked present and used,
				// and NL as content length.
				iinfo.AbsFileName=System.IO.Path.GetFullPath(invdt);
				iinfo.RelFileName=System.IO.Path.GetFileName(invdt);
				iinfo.LastModify=Func.ToVMSTime(vdv_fileinfo.LastWriteTime);
				iinfo.FileType="vdt";
				iinfo.Delimiter=Func.FStrEncode(",");
				iinfo.TitleRowExist="1";
				iinfo.TitleRowUse="1";
				iinfo.ContentsLength=NL.ToString();

				if (outiinfocsv!=""&&outiinfocsv!=null)
				{
					// Appends this single record, passing "AbsFileName" as the key column name.
					InputFileInfo [] iinfoArray = new InputFileInfo[]{iinfo};

					//書き出す
					oipok =CSVParamFunc.AppendCSVFile(iinfoArray,
													outiinfocsv,"AbsFileName");
					//失敗したら、返される値を失敗にしておく
					if (oipok==false) { columnInfoArray=null;}
				}
			}
			catch (Exception)
			{
				// Any exception from the sheet API or file calls yields null and discards partial
				// results. fc may already hold the chosen column.
				return null;
			}
			finally
			{
				if (handle!=IntPtr.Zero)
				{
					VDTAPI.DataSheet_reset(handle);
					handle=IntPtr.Zero;
				}
			}
			// Null here means a CSV or rowcolinfo write failed.
			return columnInfoArray;
		}

		//指定した列のプロパティを設定する
		//戻り値はＯＫなら列情報。ＮＧならnull
		//vmsroot
		//colFileName=vdt1
		public ColumnInfo SetupVDT1(String vmsroot,
									String vdt1,
									ColumnInfo oldci,
									out Int32 [] m0p,
									out Int32 [] pat,
									out Int32 [] len,
									out Int32 [] num)
		{
			// oldci must be non-null, because its name is read here before any guard.
			SendStatus("解析中: "+oldci.ColName);

			// The out arrays start null, so callers get null for those the column's type does not
			// produce: a string column fills pat, len and num, and int or double columns fill m0p.
			m0p=null;
			pat=null;
			len=null;
			num=null;

			ColumnInfo newci = new ColumnInfo();
			oldci.CopyParams(newci);

			Boolean oipok=false;

			//vmsroot指定
			oipok = VDTAPI.SetRoot(vmsroot);
			if (oipok==false) return null;

			int maxBufferSize=100000000;
			IntPtr handle=IntPtr.Zero;

			int NL=0;
			int [] columnType={0};
			Int32 [] numArray=null;
			Int32 number=0;
			String [] str=null;
			Double [] dblArray=null;
			// The judge is seeded with the column name and collects the analysis results for
			// ToProperty.
			ColumnTypeJudge ctj = new ColumnTypeJudge(oldci.ColName);

			try
			{
				VDTAPI.DataSheet_new(maxBufferSize,out handle);
				if(handle==IntPtr.Zero) return null;
				VDTAPI.DataSheet_read_binary(handle,Func.ToVMSPath(vdt1));
				VDTAPI.DataSheet_num_rows(handle,out NL);
				// Only column 0 of vdt1 is examined.
				VDTAPI.DataSheet_get_column_type(handle,0,out number);
				columnType[0]=number;

				if(columnType[0]==1)//STRING
				{
					// Every array is sized NL. numArray receives the column's numeric array and
					// str its string hash, and JudgeVDTString fills pat, len and num from both.
					numArray =new Int32 [NL];
					pat= new Int32[NL];
					len= new Int32[NL];
					num= new Int32[NL];

					VDTAPI.DataSheet_get_num_array(handle,0,0,NL,numArray);
					str = VDTAPI.DataSheet_get_string_hash(handle,0);

					ctj.JudgeVDTString(numArray,str,pat,len,num);
				}
				else if(columnType[0]==2)//INT
				{
					// JudgeVDT fills m0p from the int values; the double branch does the same from
					// dblArray.
					m0p = new Int32[NL];
					numArray =new Int32 [NL];
					VDTAPI.DataSheet_get_num_array(handle,0,0,NL,numArray);

					ctj.JudgeVDT(ColumnTypeJudge.VDTInt,numArray,m0p);

				}
				else if (columnType[0]==3)//DOUBLE
				{
					m0p = new Int32[NL];
					dblArray =new Double [NL];
					VDTAPI.DataSheet_get_dbl_array(handle,0,0,NL,dblArray);

					ctj.JudgeVDT(ColumnTypeJudge.VDTDbl,dblArray,m0p);
				}

				// Runs for every type code, including ones where no arrays were read. ctj's
				// properties then overwrite the values copied from oldci at the start.
				ctj.ToProperty();
				ctj.CopyParams(newci);


				String us = "1";
				int csvcount=0;
				try
				{
					// A null or unparsable Count leaves csvcount at 0, so user sorting stays
					// enabled.
					csvcount=int.Parse(newci.Count);
				}
				catch (Exception)
				{
				}
				// Example: VMSUtilType "String" with Count "120" gives UserSortEnable "0", while
				// Count "50" keeps "1".
				if (newci.VMSUtilType=="String" && csvcount>50)
				{
					us = "0";
				}
				newci.UserSortEnable =us;

				newci.SetupTime=DateTime.Now.ToString();
				newci.SetupTo=NL.ToString();
				newci.Version="2";

				// A non-empty type already on oldci wins over the judged one, and VMSType and
				// VMSTypeNum are set together so they stay in step.
				if (oldci.VMSType!="") 
				{
					newci.VMSType=oldci.VMSType;
					newci.VMSTypeNum=oldci.VMSTypeNum;
				}
			}
			catch (Exception)
			{
				// On failure the out arrays may already have been allocated, but the result is
				// null.
				return null;
			}
			finally
			{
				if (handle!=IntPtr.Zero)
				{
					VDTAPI.DataSheet_reset(handle);
					handle=IntPtr.Zero;
				}
			}
			return newci;
		}

		private String [] SortDateColumn (String vmsroot,
									String datef,
									String date_numf)
		{
			String [] columnInfoArray = null;
			int [] sortColumn =null;
			int bufferSize = 100000000;
			IntPtr handle1=IntPtr.Zero;
			IntPtr handle2=IntPtr.Zero;

			int NL=0;
			Boolean oipok = VDTAPI.SetRoot(vmsroot);
			if (oipok==false) return null;
			try
			{
				VDTAPI.DataSheet_new(bufferSize,out handle1);
				if (handle1==IntPtr.Zero) return null;
				VDTAPI.DataSheet_read_binary(handle1,Func.ToVMSPath(datef));
				VDTAPI.DataSheet_num_rows(handle1,out NL);
				sortColumn = new int [NL];
				VDTAPI.DataSheet_get_num_array(handle1,0,0,NL,sortColumn);
			}
			catch(Exception)
			{
				return null;
			}
			finally
			{
				if (handle1!=IntPtr.Zero)
				{
					VDTAPI.DataSheet_reset(handle1);
					handle1=IntPtr.Zero;
				}
				if (handle2!=IntPtr.Zero)
				{
					VDTAPI.DataSheet_reset(handle2);
					handle2=IntPtr.Zero;
				}
			}
			return columnInfoArray;
		}


		//Debug用 クラスデバッグ
		public static Boolean DebugClass()
		{
			String invdt = @"C:\PROGRA~1\VENDOR~1\VISUAL~1\Users\user1\Work_76081.48\vdmNode2.noName.ifo";
			int tnoi = invdt.LastIndexOf('.');
			String infovdt = invdt.Substring(0,tnoi) + ".vd";
			String aaa = Path.GetFullPath(infovdt);
			// Loads system parameters, then runs MakeVDTInfo on test files resolved against the
			// working directory. The returned array and fc are discarded, and the method always
			// returns true.
			VDTColumnJudge csvcj = new VDTColumnJudge();
			Sys.VMSToolSystem toolsys = Sys.VMSToolSystem.GetVMSToolSystem();
			toolsys.LoadVMSParam(@"..\..\..\testdata\systemInformationsForActiveX.txt");
			int fc=-1;
			csvcj.MakeVDTInfo(toolsys.VMSSystemUserRoot,
				Path.GetFullPath(@"..\..\..\testdata\vssample1.vdt"),
				Path.GetFullPath(@"..\..\..\testdata\vssample1-index.vdt"),
				@"..\..\..\testdata\vssample1-cinfo.csv",
				@"..\..\..\testdata\vssample1-iinfo.csv",
				@"..\..\..\testdata\vssample1-rc.csv",
				out fc);

			return true;
		}
	}
}
