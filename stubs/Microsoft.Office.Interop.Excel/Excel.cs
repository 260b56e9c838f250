// Stand-in for Excel's interop types (Microsoft.Office.Interop.Excel): only the names that CallMakeTreeDll puts in signatures.
namespace Microsoft.Office.Interop.Excel
{
	public interface Application
	{
	}

	public interface Workbook
	{
	}

	public interface Worksheet
	{
	}
}
