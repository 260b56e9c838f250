// Stand-in for the host's archive tool tar11.exe: -x/-c <archive> [-z] [--display-dialog=n] [files], run through tar.
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace tar11 {
	class Program {
		static int Main(string[] args) {
			List<string> targs = new List<string>();
			string archive = null;
			foreach (string a in args) {
				if (a.StartsWith("--display-dialog")) continue;
				if (a == "-x" || a == "-c" || a == "-z") {
					targs.Add(a);
				} else if (archive == null) {
					// ToSystemPath で \ 区切りになったパスを戻す
					archive = a.Replace('\\', '/');
					targs.Add("-f");
					targs.Add(archive);
				} else {
					targs.Add(a);
				}
			}
			ProcessStartInfo info = new ProcessStartInfo("tar", "\"" + string.Join("\" \"", targs.ToArray()) + "\"");
			info.UseShellExecute = false;
			Process p = Process.Start(info);
			p.WaitForExit();
			return p.ExitCode;
		}
	}
}
