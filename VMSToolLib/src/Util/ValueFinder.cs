/*
 * Reads and writes string values by name on arbitrary objects. Find resolves a key through
 * FindObject, which parses strings of the form "key=value,..." into a Hashtable, or otherwise asks
 * Func.GetStringFieldValue and falls back to Hashtable entries. SetMember goes through
 * SetMemberObject, which tries a method taking one String, then a property, then a field, then a
 * Hashtable entry. For arrays and ArrayLists, both walk the elements in order and stop at the
 * first one that yields a result.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Text.RegularExpressions;

namespace VMSToolLib.Util
{
	/// <summary>
	/// 名前に対して値を返す。
	/// 配列、リスト、文字列、Hashtable、メソッド群が可能。
	/// </summary>
	public class ValueFinder
	{
		public ValueFinder()
		{
		}

		//配列/リストの場合、最初に値を返したものをもって値とする。
		public String Find(String key,Object o)
		{
			if (o==null) return null;
			Type t = o.GetType();
			Type arrayT = typeof(ArrayList);
			if (t.IsArray) 
			{
				// The cast succeeds only for arrays of reference types; an int[] would throw here,
				// and Find does not catch it.
				Object [] objects = (Object[]) o;
				int len = objects.Length;
				String val=null;
				for(int i=0;i<len;i++)
				{
					val = this.FindObject(key,objects[i]);
					if (val!=null) return val;
				}
				// An empty array, or one where no element yields a value, gives null.
				return val;
			}
			else if (this.IsDerivedClass(t,arrayT)) 
			{
				ArrayList list = (ArrayList) o;
				int len = list.Count;
				String val=null;
				for(int i=0;i<len;i++)
				{
					val = this.FindObject(key,list[i]);
					if (val!=null) return val;
				}
				return val;
			}
			else
			{
				return this.FindObject(key,o);
			}
		}

		protected String FindObject(String key,Object o)
		{
			if (o==null) return null;
			Type t = o.GetType();
			Type stringT = typeof(string);
			Type hashT = typeof(Hashtable);

			//stringの場合
			Hashtable hash;
			String val = null;
			// A string is reparsed on every lookup, and a missing key gives null.
			if (IsDerivedClass(t,stringT)) 
			{
				String str = (String) o;
				hash = MakeHashtable(str);
				val = (String)hash[key];
			} 
			else 
			{
				val = this.FindClass(key,o);
				// For a Hashtable the member lookup runs first, and the entry is used only when
				// that lookup returns null. A non-string entry makes the cast throw.
				if (val==null && IsDerivedClass(t,hashT)) 
				{
					hash = (Hashtable) o;
					val = (String) hash[key];
				}
			}
			return val;
		}

		protected bool IsDerivedClass(Type t,Type supert)
		{
			// Walks the base-type chain starting with t itself; interfaces are not checked.
			for(Type at=t;at != null; at = at.BaseType) 
			{
				if (at==supert) return true;
			}
			return false;
		}

		protected Hashtable MakeHashtable(String s)
		{
			Hashtable hash = new Hashtable();
			// Each value ends at the next comma, so it cannot contain one, and a repeated key
			// keeps its last value. Example: "FFF=ff,Bbb=xxx" gives FFF to "ff" and Bbb to "xxx",
			// and "a=f(x)" gives a to "f(x)".
			Regex regex = new Regex(@"(\w+)=([^,]*)");
			for(Match match=regex.Match(s);match.Success;match=match.NextMatch())
			{
				String key = match.Groups[1].Value;
				String val = match.Groups[2].Value;
				hash[key] = val;
			}
			return hash;
		}

		//オブジェクトから、名前keyの値を返す。
		protected String FindClass(String key,Object o)
		{
			return Func.GetStringFieldValue(key,
											o);
		}

		//配列/リストの場合、最初に値を返したものをもって値とする。
		public Object SetMember(Object o,String key,String val)
		{
			if (o==null) return null;
			Type t = o.GetType();
			Type arrayT = typeof(ArrayList);
			Object result = null;
			if (t.IsArray) 
			{
				Object [] objects = (Object[]) o;
				int len = objects.Length;
				for(int i=0;i<len;i++)
				{
					result = this.SetMemberObject(objects[i],key,val);
					// Stops at the first element that accepted the value; later elements are left
					// unchanged.
					if (result!=null) break;
				}
			}
			else if (this.IsDerivedClass(t,arrayT)) 
			{
				ArrayList list = (ArrayList) o;
				int len = list.Count;
				for(int i=0;i<len;i++)
				{
					result = this.SetMemberObject(list[i],key,val);
					if (result!=null) break;
				}
			}
			else
			{
				result = this.SetMemberObject(o,key,val);
			}
			return result;
		}

		public Object SetMemberObject(Object o,String key,String val)
		{
			if (o==null) return null;
			Type hashT = typeof(Hashtable);
			Type t = o.GetType();
			PropertyInfo pi=null;
			FieldInfo fi=null;
			MethodInfo [] methods=null;
			ParameterInfo [] pas=null;
			ParameterInfo pa=null;
			Hashtable hash=null;

			try 
			{
				//親クラスに定義されているメソッドを返す。
				methods = t.GetMethods();
				// GetMethods returns public methods, inherited ones included. The first method
				// named key that takes exactly one String is invoked and its return value ignored.
				// Example: on SpecialParam, key "Baz" runs Baz(String) and skips the parameterless
				// overload.
				if (methods!=null) 
				{
					MethodInfo method=null;
					int i=0;
					for(i=0;i<methods.Length;i++)
					{
						method = methods[i];
						if (method.Name!=key) continue;
						pas = method.GetParameters();
						if (pas.Length!=1) continue;
						pa = pas[0];
						if (pa.ParameterType==typeof(String)) 
						{
							Object [] pos = new String []{val};
							method.Invoke(o,pos);
							return o;
						}
					}
				}

				// A property's setter is named set_Key, so key "Bar" misses the method scan and is
				// set here. A property of non-string type makes SetValue throw, which leads to
				// null.
				pi = t.GetProperty(key);
				if (pi!=null) 
				{
					pi.SetValue(o,val,null);
					return o;
				}

				fi = t.GetField(key);
				if (fi!=null) 
				{
					fi.SetValue(o,val);
					return o;
				}

				// A Hashtable entry is set only when no public member matched, and the key is
				// added if it is absent.
				if (IsDerivedClass(t,hashT)) 
				{
					hash = (Hashtable) o;
					hash[key] = val;
					return o;
				}
			}
			catch(Exception)
			{
				// Any reflection failure, including an exception from the invoked method, gives
				// null, the same result as no match.
				return null;
			}

			return null;
		}

		public Boolean DebugClass()
		{
			// Exercises the three setter paths: Foo through the field, Bar through the property
			// via a one-element array, and Baz through the method. It always returns true.
			Prop1 prop1 = new Prop1();
			ValueFinder vf = new ValueFinder();

			Hashtable hash = vf.MakeHashtable("foo=bar,baz=qux");
			Object [] objs = new Object[6] {prop1,null,"FFF=ff,Bbb=xxx",
												hash,"a=f(x)","b=g(x)"};

			//名前で値をセットする。
			SpecialParam sp = new SpecialParam();
			SpecialParam [] sps = new SpecialParam[]{sp};
			vf.SetMember(sp,"Foo","foo");
			vf.SetMember(sps,"Bar","bar");
			vf.SetMember(sp,"Baz","baz");

			return true;
		}
	}

	class Prop0
	{
		public String Abc;
		public String m_Bbb;
	}

	class Prop1 : Prop0
	{
		/// <summary>
		/// Wraps the inherited field m_Bbb, so the same value is reachable both as property Bbb and
		/// as field m_Bbb.
		/// </summary>
		public String Bbb
		{
			get
			{
				return m_Bbb;
			}
			set
			{
				m_Bbb=value;
			}
		}
		public String Ccc() {
			return "Ccc";
		}
		public Prop1() {
			this.Abc= "Abc";
			this.m_Bbb = "Bbb";
		}
	}

	class SpecialParam
	{
		public String Foo;
		public String m_Bar;
		public String m_Baz;

		public String Bar
		{
			get
			{
				return m_Bar;
			}
			set
			{
				m_Bar = value;
			}
		}
		/// <summary>
		/// SetMemberObject picks this String overload; the parameterless one reads the value back.
		/// </summary>
		public void Baz(String val) {
			this.m_Baz = val;
		}
		public String Baz() {
			return this.m_Baz;
		}
	}

	class SpecialParam2 : SpecialParam
	{
		public String Quux;
	}
}
