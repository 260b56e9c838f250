namespace VMSToolLib.Util
{
	/// <summary>
	/// 定数(IntTimeDigit: 0 以下は桁未定/不一致)
	/// </summary>
	public class Def
	{
		public const int INTTIME_INIT = 0;
		public const int INTTIME_NG = -1;
	}
}
