/*
 * Adds timed connects to Socket: each overload starts BeginConnect and waits on its handle for at
 * most the timeout in milliseconds. Neither overload throws on a timeout or a refused connect, so
 * callers check socket.Connected afterwards.
 */
using System;
using System.Net;
using System.Net.Sockets;

namespace LANNONOR.AsyncSocketClient
{
    public static class SocketExtensions
    {
        public static void Connect(this Socket socket, IPAddress[] addresses, int port, int timeout)
        {
            AsyncConnect(socket, (s, a, o) => s.BeginConnect(addresses, port, a, o), timeout);
        }
        private static void AsyncConnect(Socket socket, Func<Socket, AsyncCallback, object, IAsyncResult> connect, int timeout)
        {
            IAsyncResult connectResult = connect(socket, null, null);
            // False on timeout, in which case EndConnect is skipped; connect errors that do
            // complete in time are swallowed.
            if (connectResult.AsyncWaitHandle.WaitOne(timeout, true))
            {
                try
                {
                    socket.EndConnect(connectResult);
                }
                catch (SocketException) { }
                catch (ObjectDisposedException) { }
            }
        }
        public static void Connect(this Socket socket, IPEndPoint EndPoint, int timeout)
        {
            AsyncConnect(socket, (s, a, o) => s.BeginConnect(EndPoint, a, o), timeout);
        }
    }
}
