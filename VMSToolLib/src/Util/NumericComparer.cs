/*
 * Orders values numerically when both are strings that parse as doubles, otherwise by
 * culture-sensitive text comparison.
 */
using System;
using System.Collections;

namespace VMSToolLib.Util
{
	public class NumericComparer : IComparer
	{
		public NumericComparer()
		{
		}
		#region IComparer メンバ

		public int Compare(object x, object y)
		{
			double a = 0, b = 0;
			try
			{
				a = Double.Parse((string)x);
				b = Double.Parse((string)y);
				// Numeric order puts "4" before "11.111", which text order would reverse.
				return a.CompareTo(b);
			}
			catch(System.Exception )
			{
				// Reached when either value isn't a string or fails to parse, as with "caa".
				return String.Compare(x.ToString(),y.ToString());
			}
				
		}
		/// <summary>
		/// Returns true without checking either sort.
		/// </summary>
		public static bool DebugClass()
		{
			NumericComparer nc = new NumericComparer();
			string s = "0.1,1.11,4,11.111";
			string[] aary = s.Split(new char[]{','});
			Array.Sort(aary, nc);
			s = "caa,baa,aaa";
			aary= s.Split(new char[]{','});
			Array.Sort(aary, nc);
			return true;
		}
		#endregion
	}
}
