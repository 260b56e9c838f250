using System;
using System.IO;
using System.Text;

namespace VMSToolLib.Tests
{
	// Test helper: a fresh temporary folder and text files in the encoding the library reads.
	public static class TestDir
	{
		public static string Make()
		{
			string d = Path.Combine(Path.GetTempPath(), "vmstl-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(d);
			return d;
		}

		public static string Write(string dir, string name, params string[] lines)
		{
			string f = Path.Combine(dir, name);
			Directory.CreateDirectory(Path.GetDirectoryName(f));
			File.WriteAllLines(f, lines, Encoding.Default);
			return f;
		}

		public static string[] Read(string f)
		{
			return File.ReadAllLines(f, Encoding.Default);
		}
	}
}
