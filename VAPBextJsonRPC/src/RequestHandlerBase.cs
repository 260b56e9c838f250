/*
 * Defines how one text message from a WebSocket session is handled.
 */
using System.Net.Sockets;
using Newtonsoft.Json;
using SuperWebSocket;

namespace VAP.Bext.JsonRPC
{
    public abstract class RequestHandlerBase
    {
        public abstract void HandleRequest(WebSocketSession session, string jsonMessage);
    }
}
