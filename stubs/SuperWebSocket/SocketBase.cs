// Stand-in for the SuperSocket.SocketBase types that the bridge's server code names.
namespace SuperSocket.SocketBase
{
	public delegate void SessionHandler<TAppSession, TParam>(TAppSession session, TParam value);

	public enum CloseReason
	{
		ServerClosing,
		ClientClosing
	}

	public enum ServerState
	{
		NotStarted,
		Running
	}
}
