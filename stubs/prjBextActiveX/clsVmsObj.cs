// Stand-in for the host program's node object (prjBextActiveX.clsVmsObj); the host itself is not here.
namespace prjBextActiveX
{
	public class clsVmsObj
	{
	}
}
