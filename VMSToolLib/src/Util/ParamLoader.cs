/*
 * Holds string key/value pairs in a Hashtable and writes them into object members by name through
 * ValueFinder.SetMember. Text lines matching a regex become stored pairs and are applied at once;
 * LoadParam(object) reapplies every stored pair to another object. CSV loading reads member names
 * from the header row, builds one instance of the named class per data row, keeps the ones a
 * MatchObject predicate accepts and returns a typed array. CreateEasyMatchObject stores its key
 * and value in shared fields that the predicate reads when called, so a later call changes earlier
 * predicates too.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using System.Reflection;
using VMSToolLib.Util;

namespace VMSToolLib.Util
{
	public class ParamLoader : Hashtable
	{
		public delegate bool MatchObject(object o);

		protected string m_pat;
		protected ValueFinder m_vf;
		
		string m_key = "";
		string m_val = "";
		
		public ParamLoader(string pat)
		{
			m_pat = pat;
			m_vf = new ValueFinder();
		}
		/// <summary>
		/// Key is a word, then '=' or ','; the value is the rest of the line. "Foo=bar" gives Foo
		/// and "bar", but "Foo = bar" keeps the leading space in " bar".
		/// </summary>
		public ParamLoader() : this(@"(\w+)\s*[=,](.*)$")
		{
		}
		public void LoadParam(object o)
		{
			IDictionaryEnumerator ie = this.GetEnumerator();
			string key = "";
			string val = "";
			while(ie.MoveNext())
			{
				key = (string)ie.Key;
				// Every stored value must be a string or the cast throws.
				val = (string)ie.Value;
				m_vf.SetMember(o, key, val);
			}
		}
		public void LoadParam(TextReader reader, object o)
		{
			string line;
			Regex reg = new Regex(m_pat);
			Match m = null;
			string key = "";
			string val = "";
			while((line = reader.ReadLine()) != null)
			{
				// Lines starting with '#', empty lines and non-matching lines are skipped; a
				// repeated key overwrites the earlier value.
				if(line.StartsWith("#")) continue;
				if(line == "") continue;
				m = reg.Match(line);
				if(m.Success)
				{
					key = m.Groups[1].Value;
					val = m.Groups[2].Value;
					this[key] = val;
					m_vf.SetMember(o, key, val);
				}
			}
		}
		public void LoadParam(string file, object o)
		{
			StreamReader sr = null;
			try
			{
				// Any failure is swallowed, and pairs loaded before it stay stored and applied.
				sr = new StreamReader(file, Encoding.Default);
				LoadParam(sr, o);
			}
			catch(Exception)
			{
			}
			finally
			{
				if(sr != null) sr.Close();
			}
		}
		public MatchObject CreateEasyMatchObject(string key, string val)
		{
			this.m_key = key;
			this.m_val = val;
			return new MatchObject(EasyMatchObject);
		}
		public bool EasyMatchObject(object o)
		{
			//指定のkeyの値とvalが一致しているならばtrueを返します
			string x = m_vf.Find(m_key, o);
			if(x == m_val)
				return true;
			return false;
		}
		public Array LoadCSVParams(string csv, string classfullname)
		{
			return LoadCSVParams(csv, classfullname, null);
		}
		public Array LoadCSVParams(string csv, string classfullname, MatchObject match)
		{
			// Retry count passed to Func.GetFileStream; a stream that cannot be opened gives null.
			int TRYN = 200;
			return LoadCSVParams(csv, classfullname, match, TRYN);
		}
		public Array LoadCSVParams(string csv, string classfullname, MatchObject match, int tryn)
		{
			FileStream fs = Func.GetFileStream(csv, 
				System.IO.FileMode.Open, 
				System.IO.FileAccess.Read, 
				System.IO.FileShare.Read,
				tryn);

			if(fs == null)
				return null;

			Array a = LoadCSVParams(fs, classfullname, match);
			
			fs.Close();
			
			return a;
		}
		public Array LoadCSVParams(System.IO.Stream fst, string classfullname, MatchObject match)
		{
			//
			//	csvファイルからプロパティをLoadして指定のクラスに入力する
			//
			StreamReader sr = null;
			string line = "";
			string head = "";
			string name = "";
			string val = "";
			ArrayList als = new ArrayList();
			object o = null;
			string[] prop = null;
			string[] values = null;
			int values_len = 0;
			int prop_len = 0;
			int i = 0;
			bool matched = false;
			try
			{
				if(fst == null)
					return null;

				sr = new StreamReader(fst, Encoding.Default);
				head = sr.ReadLine();
				if(head == null) return null;
				prop = head.Split(",".ToCharArray());
				prop_len = prop.Length;
				while((line = sr.ReadLine()) != null)
				{
					// Plain comma split with no quoting; columns beyond the header are ignored,
					// and a short row leaves the remaining members unset.
					values = line.Split(",".ToCharArray());
					values_len = values.Length;
					o = Func.CreateInstance(classfullname);
					if(o == null) 
						return null;
					for(i = 0;i < prop_len;i++)
					{
						if( i < values_len ) {
							name = prop[i];
							val = values[i];
							m_vf.SetMember(o, name, val);
						}
					}
					if(match != null)
					{
						matched = match(o);
					}
					else
					{
						matched = true;
					}
					if(matched)
						als.Add(o);
				}
				
			}
			catch(Exception)
			{
				// A read that fails partway loads nothing, as the other failures do.
				return null;
			}
			Type t = null;
			Assembly asm = null;
			// The array's element type comes from the class name, so a header-only file gives an
			// empty typed array.
			Func.FindType(classfullname, out asm, out t);
			
			return als.ToArray(t);
		}
		public Array FindParams(Array oa, MatchObject match)
		{
			ArrayList als = new ArrayList();
			object o = null;
			int i = 0;
			int len = 0;
			bool matched = false;
			len = oa.Length;
			for(i = 0;i < len;i++)
			{
				o = oa.GetValue(i);
				if(match != null)
				{
					matched = match(o);
				}
				else
				{
					matched = true;
				}
				if(matched)
					als.Add(o);
			}
			// The element type is taken from the last element examined, matched or not, so empty
			// input or a null last element gives null.
			if(o == null)
				return null;
			Type t = o.GetType();
			return als.ToArray(t);
		}
		public int[] FindParamsIndex(Array oa, MatchObject match)
		{
			ArrayList als = new ArrayList();
			object o = null;
			int i = 0;
			int len = 0;
			// Returns positions within oa rather than elements, which keeps them valid as indexes
			// into the same array.
			if(oa == null) return null;
			bool matched = false;
			len = oa.Length;
			for(i = 0;i < len;i++)
			{
				o = oa.GetValue(i);
				if(match != null)
				{
					matched = match(o);
				}
				else
				{
					matched = true;
				}
				if(matched)
					als.Add(i);
			}
			return (int[])als.ToArray(typeof(int));
		}
		
		#region debug
		public bool DebugClass()
		{
			ParamLoader pl = new ParamLoader();
			SpecialParam sp = new SpecialParam();
			pl.LoadParam(@"..\..\..\testdata\special.txt", sp);
			sp = new SpecialParam();
			pl.LoadParam(@"..\..\..\testdata\special.csv", sp);
			pl.LoadParam((object)null);
			SpecialParam[] spa = (SpecialParam[])pl.LoadCSVParams(@"..\..\..\testdata\special2.csv", "VMSToolLib.Util.SpecialParam");
			MatchObject mo = pl.CreateEasyMatchObject("Foo", "d");
			spa = (SpecialParam[])pl.LoadCSVParams(@"..\..\..\testdata\special2.csv", 
				"VMSToolLib.Util.SpecialParam",
				 mo);
			spa = (SpecialParam[])pl.LoadCSVParams(@"..\..\..\testdata\special2.csv", 
				"VMSToolLib.Util.SpecialParam");
			spa = (SpecialParam[])pl.FindParams(spa, mo);
			return true;
		}
		#endregion
	}
}
