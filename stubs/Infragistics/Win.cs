// Stand-in for the Infragistics.Win enums that the dialog's designer code sets.
namespace Infragistics.Win
{
	public enum DefaultableBoolean
	{
		Default,
		True,
		False
	}

	public enum UIElementButtonStyle
	{
		Default,
		Button
	}
}
