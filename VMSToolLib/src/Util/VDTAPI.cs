/*
 * Declares the native data-sheet calls through P/Invoke and adds managed helpers around them. A
 * sheet handle comes from DataSheet_new and is filled by DataSheet_read_binary. It is then queried
 * for counts, titles, attributes and column arrays, and passed to DataSheet_reset after use. A
 * string column is built by DtSheet_init_str1, then DtSheet_set_str1 for each row, then
 * DtSheet_write_str1. SetRoot puts ROOTDIR into the process environment, and DebugClass runs these
 * calls over fixed test files before parsing a sheet file byte by byte.
 */
using System;
using System.Runtime.InteropServices;
using VMSToolLib.Sys;

namespace VMSToolLib.Util
{
	/// <summary>
	/// Has only static members, and the private constructor keeps it from being instantiated.
	/// </summary>
	public sealed class VDTAPI
	{
		// dll imports //----------------------------------------------------
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern bool SetEnvironmentVariable(string lpName, string lpValue);
		[DllImport("kernel32.dll", SetLastError = true)]
		public static extern uint GetLastError();
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_new(int msize, out IntPtr p);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_read_binary(IntPtr p, string fname);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_num_rows(IntPtr p, out int l);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_line_text(IntPtr p, int lstart0, string format, [Out]Byte[] outbuf, int outbufsiz, out int outbuflen);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_reset(IntPtr p);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_dbl_array(IntPtr p, int coln, int from, int to, Double[] resultx);
		/// <summary>
		/// DebugClass passes from 0 and to equal to the row count, with an array of exactly that
		/// many elements.
		/// </summary>
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_num_array(IntPtr p, int coln, int from, int to, int[] resultx);
		/// <summary>
		/// The caller allocates the buffer and passes its size. The helpers below decode only the
		/// first outbuflen bytes reported back.
		/// </summary>
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_line_title(IntPtr p, [Out]Byte[] outbufx, int outbufsiz, out int outbuflen);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_num_cols(IntPtr p, out int l);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_column_type(IntPtr p, int coln, out int vtype);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_make_index(string fname, string colname, int from, int to);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_hash_size(IntPtr p, int coln, out int hsiz);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_hash_buf_size(IntPtr p, int coln, out int hsiz);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DataSheet_get_line_attr(IntPtr p, int coln, [Out]Byte[] outbufx, int outbufsiz, out int outbuflen);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_make_int1(string fname, string colname, int[] int1, int int1siz);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_init_str1(string colname, int str1siz, out IntPtr p);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_set_str1(IntPtr p, int rowi, string str);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_write_str1(IntPtr p, string fname);
		[DllImport("VDTLibvc0.dll", CallingConvention=CallingConvention.StdCall)]
		public static extern int DtSheet_make_dbl1(string fname, string colname, Double[] dbl1, int dbl1siz);
		//-----------------------------------------------------------------
		public static bool VMSRootSet = false;
		private VDTAPI(){}

		#region set properties
		// functions -------------------------------------------------------
		public static bool SetRoot(string vmsroot)
		{
			// Returns true once ROOTDIR has been set by this call or an earlier one. A failed
			// SetEnvironmentVariable leaves VMSRootSet false, so the next call tries again. After
			// a success, any later vmsroot is ignored while VMSRootSet stays true.
			bool envSet = false;
			if (!VMSRootSet)
			{
				envSet = SetEnvironmentVariable("ROOTDIR", vmsroot);
				VMSRootSet = envSet;
			}
			return VMSRootSet;
		}
		/// <summary>
		/// Gives one string per comma-separated piece of the sheet's title line. Zero columns, an
		/// empty title line or any exception all give an empty array.
		/// </summary>
		public static string[] DataSheet_get_titles(IntPtr p)
		{
			int colCount = 0;
			byte[] titleBuf;
			int titleLen;
			string msg;
			try
			{
				DataSheet_num_cols(p, out colCount); 
				if(colCount == 0)
				{
					return new string[0];
				}
				// Allows 1024 bytes per column, so a 3-column sheet gets a 3072-byte buffer, and
				// passes that same figure as outbufsiz.
				titleBuf = new Byte[1024*colCount];
				titleLen = 0;
				DataSheet_get_line_title(p, titleBuf, 1024*colCount, out titleLen);
				if(titleLen == 0)
				{
					return new string[0];
				}
				// Code page 932 is Shift JIS.
				msg = System.Text.Encoding.GetEncoding(932).GetString(titleBuf, 0, titleLen);
				return msg.Split(new char[] {','});
			}
			catch(System.Exception )
			{
				return new string[0];
			}

		}
		/// <summary>
		/// Gives column coln's attribute text split on commas. A zero buffer size or any exception
		/// gives an empty array.
		/// </summary>
		public static string[] DataSheet_get_string_hash(IntPtr p, int coln)
		{
			int bufSize = 0;
			byte[] attrBuf;
			int attrLen;
			string msg;
			try
			{
				DataSheet_get_hash_buf_size(p, coln, out bufSize);
				if(bufSize == 0)
				{
					return new string[0];
				}
				// Adds 1000 bytes to the reported size, so a reported 500 gives a 1500-byte
				// buffer.
				attrBuf = new Byte[bufSize+1000];
				attrLen = 0;
				DataSheet_get_line_attr(p, coln, attrBuf, bufSize+1000, out attrLen); 
				// If attrLen comes back 0, the empty text still splits into one empty string, not
				// an empty array.
				msg = System.Text.Encoding.GetEncoding(932).GetString(attrBuf, 0, attrLen);
				return msg.Split(new char[] {','});
			}
			catch(System.Exception )
			{
				return new string[0];
			}
		}
		#endregion
		/// <summary>
		/// Runs the native calls on fixed test files, times a large in-memory sort, then parses a
		/// sheet file directly. Only the parsing part is inside try, so exceptions before it
		/// propagate. Otherwise the method returns true.
		/// </summary>
		public static bool DebugClass()
		{
			// root setup
			string vmsroot = @"C:\PROGRA~1\VENDOR~1\VISUAL~1\Users\devuser";
			// Sets ROOTDIR through Win32API rather than SetRoot, so VMSRootSet is left unchanged.
			Win32API.SetEnvironmentVariable("ROOTDIR", vmsroot);
			// *.vdtファイルの読込機能
			string p1 = System.IO.Path.GetFullPath(@"..\..\..\testdata\vssample1.vdt");
			string p2 = System.IO.Path.GetFullPath(@"..\..\..\testdata\str1.vdt");
			int msize = 100000000;
			IntPtr p = new IntPtr();
			DataSheet_new(msize, out p);
			DataSheet_read_binary(p, Func.ToVMSPath(p1));
			int cols, rows;
			DataSheet_num_cols(p, out cols);
			DataSheet_num_rows(p, out rows);
			string[] ss;
			ss = DataSheet_get_string_hash(p, 2);
			ss = DataSheet_get_string_hash(p, 5);
			int[] intarry = new int[rows];
			DataSheet_get_num_array(p, 5, 0, rows, intarry);
			ss = DataSheet_get_titles(p);
			DataSheet_reset(p);
				
			// write dtsheet
			p = new IntPtr();
			// Builds a 5-row string column named 文字列, fills rows 0 to 4 with 文字列0 to 文字列4, and
			// writes it to str1.vdt.
			DtSheet_init_str1("文字列", 5, out p);
			for(int i = 0; i < 5; i++)
			{
				DtSheet_set_str1(p, i, "文字列" + i.ToString());
			}
			DtSheet_write_str1(p, Func.ToVMSPath(p2));

			//--------------------
			p = new IntPtr();
			msize = 10000000;
			DataSheet_new(msize, out p);
			string col1fn = System.IO.Path.GetFullPath(@"K:\devuser\test\tmp\sample\sample.vdt");
			string[] col1s = new string[10000000];
			string[] sss = new string[4];
			sss[0] = "あいうえ";
			sss[1] = "かきくけ";
			sss[2] = "ffff";
			sss[3] = "123x";
			int ss3j;
			// Builds ten million strings, each the index followed by the suffix chosen by i % 4.
			// For example, i = 5 picks sss[1] and gives 5かきくけ.
			for(int i = 0; i < 10000000; i++)
			{
				ss3j = i % 4;
				col1s[i] = i.ToString() + sss[ss3j];
			}
			// The two message boxes show the clock time before and after Array.Sort, which orders
			// the strings with the current culture's comparer.
			DateTime start = DateTime.Now;
			System.Windows.Forms.MessageBox.Show(start.ToString());
			Array.Sort(col1s);
			System.Windows.Forms.MessageBox.Show(DateTime.Now.ToString());
			System.IO.FileStream fs = null;
			try
			{

			p1 = System.IO.Path.GetFullPath(@"..\..\..\testdata\easy0.vdt");
			string path = @"K:\devuser\test\tmp\sample\bigs.vdt";
			p1 = System.IO.Path.GetFullPath(@"..\..\..\testdata\vssample1.vdt");
			string fpath = path;
			fs = new System.IO.FileStream(
				fpath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);
			byte[] b = new byte[8];
			int colmax = 0;
			int rowmax = 0; 
			// The file starts with two Int32 values read with BitConverter: the column count, then
			// the row count.
			fs.Read(b,0,8);
			colmax = BitConverter.ToInt32(b,0);
			rowmax = BitConverter.ToInt32(b,4); // long 4 byte!
			b = new byte[colmax*4]; 
			fs.Read(b,0,colmax*4);
			int[] vv = new int[colmax];
			int jj = 0;
			int[] ss1 = new int[colmax];
			int[] ss2 = new int[colmax];
			// Reads one Int32 type code per column. Code 3 takes 8 bytes in a row and any other
			// code takes 4. ss1 gets each width, ss2 each byte offset and jj the row length. For
			// example, codes 1, 3, 1 give widths 4, 8, 4, offsets 0, 4, 12 and jj = 16.
			for(int i = 0; i < colmax; i++)
			{
				vv[i] = BitConverter.ToInt32(b,i*4);
				ss2[i] = jj;
				jj = jj + ((vv[i]==3)?8:4);
				ss1[i] = (vv[i]==3)?8:4;
			}
			byte[] cbuf = new Byte[colmax * 1025];
			byte[] b1, b2;
			b1 = new Byte[1]; // 1 Byte particular io
			byte tc = (byte)10;
			int btmp = 0;
			int len = 0;
			// Each newline ends one column's title, and the loop stops after colmax of them or at
			// end of file. Newlines between titles are kept but the last is not, so two columns
			// "a\nb\n" leave "a\nb" in cbuf.
			for(int i = 0; i < colmax; )
			{
				if (fs.Read(b1,0,1) == 0)// EOF
					break;
				btmp = b1[0];
				if(btmp == tc) // \n control code
				{
					i++;
				}
				if(i < colmax)
				{
					cbuf[len] = (byte)btmp;
					len++;
				}
			}
			string title;
			title = System.Text.Encoding.GetEncoding(932).GetString(cbuf, 0, len);
			title.Split(new char[]{'\n'});
			// get format
			string wrfmat = "vms2005rowformat";
			// The marker read right after the titles is as long as wrfmat, which is 16 bytes.
			byte[] wf;
			wf = new Byte[wrfmat.Length];
			fs.Read(wf,0,wrfmat.Length);
			string wfdmat;
			wfdmat = System.Text.Encoding.GetEncoding(932).GetString(wf, 0, wf.Length);
			int cpostmp;
			cpostmp = (int)fs.Position;
			// read 1 line
			byte[] fsbuf;
			// Reads the first row as jj bytes and decodes it at the ss2 offsets: 4-byte columns as
			// Int32 and 8-byte columns as Double. This gives text such as "0= 5:1= 2.5:".
			fsbuf = new Byte[jj];
			fs.Read(fsbuf,0,jj);
			// convert 1 line
			int ri; 
			ri = 0;
			double tr = 0;
			string str;
			str = "";
			for(int i = 0; i < colmax; i++)
			{
				if (ss1[i] == 4)
				{
					ri = BitConverter.ToInt32(fsbuf, ss2[i]);
					str = str + i.ToString() + "= "+ ri.ToString() + ":";
				}
				else
				{
					tr = BitConverter.ToDouble(fsbuf, ss2[i]);
					str = str + i.ToString() + "= "+ tr.ToString() + ":";
				}
			}

			// get 1 line
			fs.Seek((long)jj*(rowmax-1), System.IO.SeekOrigin.Current);
			// The seek skips the remaining rowmax-1 rows, which puts the position just past the
			// row data. The loop then counts every byte left in currrows and each newline among
			// them in in1.
			long currrows = 0;
			int in1 = 0;
			while (fs.Read(b1,0,1) != 0)
			{
				currrows = currrows + 1;
				btmp = b1[0];
				if(btmp == tc) // \n control code
				{
					in1 = in1+1;
				}
			}
			}
			catch(System.Exception )
			{
			}
			finally
			{
				// Closes the file whether the parse finished or threw.
				if (fs != null) fs.Close();
			}
			return true;
		}
	}
}
