// Stand-in for the host program's ActiveX class (prjBextActiveX.clsStart): records each call the bridge makes and prints it.
using System;
using System.Collections.Generic;

namespace prjBextActiveX
{
	public class clsStart
	{
		public List<string> Calls = new List<string>();

		public virtual void BextRun()
		{
			Record("BextRun");
		}

		public void BextExit()
		{
			Record("BextExit");
		}

		public void PrtMessage(string message)
		{
			Record("PrtMessage " + message);
		}

		public virtual object CallActiveXMethod(string name, object[] args)
		{
			string ret = name + "(" + string.Join(",", args) + ")";
			Record("CallActiveXMethod " + ret);
			return ret;
		}

		private void Record(string call)
		{
			lock (Calls) Calls.Add(call);
			Console.WriteLine("host: " + call);
		}
	}
}
