/*
 * Runs the socket client against a loopback TcpListener on a free port. A background task plays
 * the remote end, and the client's events from its own threads are queued in a BlockingCollection
 * that the test drains until 5 seconds pass without a new event. The tests cover a reply and a
 * normal close, a reset, and a refused connect.
 */
using System.Collections.Concurrent;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using LANNONOR.AsyncSocketClient;
using Xunit;

namespace LOGic.Tests
{
    public class ClientTests
    {
        [Fact]
        public void ConnectSendReceiveAndRemoteClose()
        {
            // Port 0 lets the system pick a free port, read back from LocalEndpoint.
            var server = new TcpListener(IPAddress.Loopback, 0);
            server.Start();
            int port = ((IPEndPoint)server.LocalEndpoint).Port;
            Task.Run(() =>
            {
                using (var peer = server.AcceptTcpClient())
                {
                    var s = peer.GetStream();
                    var buf = new byte[100];
                    int n = s.Read(buf, 0, buf.Length);
                    // The peer answers "got " plus whatever one read returned, then holds the
                    // connection for 500 ms before closing it.
                    byte[] reply = Encoding.ASCII.GetBytes("got " + Encoding.ASCII.GetString(buf, 0, n));
                    s.Write(reply, 0, reply.Length);
                    Thread.Sleep(500);
                }
            });
            var events = new BlockingCollection<string>();
            using (var client = new Client())
            {
                client.OnConnectOrDisconnect += () => events.Add("connect " + client.Connected);
                client.DataReceived += d => events.Add(d);
                client.OnErrorDisconnect += () => events.Add("error disconnect");
                Assert.True(client.Connect("127.0.0.1:" + port));
                client.Send("CQ");
                string e;
                var seen = new System.Collections.Generic.List<string>();
                while (events.TryTake(out e, 5000)) seen.Add(e);
                Assert.Contains("connect True", seen);
                Assert.Contains("got CQ", seen);
                // A normal close by the peer is expected to raise OnErrorDisconnect too.
                Assert.Contains("error disconnect", seen);
                Assert.False(client.Connected);
            }
            server.Stop();
        }

        [Fact]
        public void RemoteResetDisconnectsWithAnError()
        {
            var server = new TcpListener(IPAddress.Loopback, 0);
            server.Start();
            int port = ((IPEndPoint)server.LocalEndpoint).Port;
            Task.Run(() =>
            {
                var peer = server.AcceptSocket();
                Thread.Sleep(300);
                // A zero linger time makes Close send a reset.
                peer.LingerState = new LingerOption(true, 0);
                peer.Close();   // a reset, not a close
            });
            var events = new BlockingCollection<string>();
            using (var client = new Client())
            {
                client.OnErrorDisconnect += () => events.Add("error disconnect");
                Assert.True(client.Connect("127.0.0.1:" + port));
                string e;
                Assert.True(events.TryTake(out e, 5000));
                Assert.False(client.Connected);
            }
            server.Stop();
        }

        [Fact]
        public void ClosedPortGivesFalseAndMessage()
        {
            // Listening on a free port and stopping at once leaves a port number that nothing
            // listens on.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            using (var client = new Client())
            {
                Assert.False(client.Connect("127.0.0.1:" + port));
                Assert.Equal("Host did not respond", client.ConnectErrorMessage);
                Assert.False(client.Connect("::1"));   // an IPv6 host, on port 23
                Assert.Equal("Host did not respond", client.ConnectErrorMessage);
            }
        }
    }
}
