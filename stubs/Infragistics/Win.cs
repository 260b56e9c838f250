// Stand-in for the Infragistics.Win enums that the dialog's designer code sets.
namespace Infragistics.Win
{
	public enum DefaultableBoolean
	{
		False
	}

	public enum UIElementButtonStyle
	{
		Button
	}
}
