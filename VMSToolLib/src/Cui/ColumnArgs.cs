using VMSToolLib.Gui.VC;

namespace VMSToolLib.Cui
{
	/// <summary>
	/// ColumnMoveEventArgs と同じ内容の列指定(同ファイルと対)
	/// </summary>
	public class ColumnArgs : ColumnMoveEventArgs
	{
	}
}
