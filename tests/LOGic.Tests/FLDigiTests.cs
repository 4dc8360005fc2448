using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using CookComputing.XmlRpc;
using LANNONOR.LOGic.FLDigi;
using Xunit;

namespace LOGic.Tests
{
    /// <summary>Each test serves FLDigi's port 127.0.0.1:7362 itself: replies by method name, requests kept.</summary>
    public class FLDigiTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test binds this same fixed port
        /// again; the ReuseAddress option set below lets it rebind right after the previous
        /// listener stopped.
        /// </summary>
        readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 7362);
        /// <summary>
        /// Maps each method name to the inner XML placed inside methodResponse; a test must add an
        /// entry before calling that method.
        /// </summary>
        readonly Dictionary<string, string> replies = new Dictionary<string, string>();
        /// <summary>
        /// Serve adds to this list from its own thread while the test reads it, so both sides lock
        /// it.
        /// </summary>
        readonly List<string> requests = new List<string>();

        public FLDigiTests()
        {
            listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose() { listener.Stop(); XmlRpcProxyGen.TrapErrors = false; }

        /// <summary>
        /// Handles one request per connection: it reads header lines up to the blank line, keeping
        /// Content-Length, then reads exactly that many characters of body. It records the body,
        /// takes the method name between &lt;methodName&gt; and the next '&lt;', and writes an HTTP
        /// 200 reply with Connection: close before the client is disposed.
        /// </summary>
        void Serve()
        {
            try
            {
                while (true)
                    using (TcpClient c = listener.AcceptTcpClient())
                    {
                        var r = new StreamReader(c.GetStream(), Encoding.ASCII);
                        int length = 0;
                        for (string line; (line = r.ReadLine()) != "";)
                            if (line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase))
                                length = int.Parse(line.Substring(15).Trim());
                        var body = new char[length];
                        // Read can return fewer characters than asked, so the loop continues until
                        // the whole body is in; with ASCII decoding one character is one byte, so
                        // the count matches Content-Length.
                        for (int n = 0; n < length;)
                            n += r.Read(body, n, length - n);
                        string request = new string(body);
                        lock (requests) requests.Add(request);
                        // 12 skips "<methodName>", e.g. "<methodName>fldigi.version</methodName>"
                        // yields "fldigi.version".
                        int i = request.IndexOf("<methodName>") + 12;
                        string reply = "<?xml version=\"1.0\"?><methodResponse>" + replies[request.Substring(i, request.IndexOf('<', i) - i)] + "</methodResponse>";
                        // Content-Length counts the reply's UTF-8 bytes, not its characters.
                        byte[] b = Encoding.UTF8.GetBytes("HTTP/1.1 200 OK\r\nContent-Type: text/xml\r\nConnection: close\r\nContent-Length: "
                            + Encoding.UTF8.GetByteCount(reply) + "\r\n\r\n" + reply);
                        c.GetStream().Write(b, 0, b.Length);
                    }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
        }

        /// <summary>
        /// Wraps the value in one param; an untyped value is an XML-RPC string, and the newline and
        /// tab before it check that the client skips that whitespace.
        /// </summary>
        void Reply(string method, string value) { replies[method] = "<params><param>\n\t<value>" + value + "</value></param></params>"; }

        string Request(int i) { lock (requests) return requests[i]; }

        [Fact]
        public void ProxyCallsEncodeArgumentsAndDecodeTypedReplies()
        {
            var ifc = new Ifc();
            Reply("fldigi.version", "4.1.23");
            Assert.Equal("4.1.23", ifc.FLDigi.version());
            Assert.Equal("<?xml version=\"1.0\"?><methodCall><methodName>fldigi.version</methodName><params></params></methodCall>", Request(0));

            Reply("rig.set_mode", "");
            ifc.Rig.set_mode("A&B<C>");
            Assert.Contains("<param><value><string>A&amp;B&lt;C&gt;</string></value></param>", Request(1));

            Reply("rig.get_modes", "<array><data><value>USB</value><value><string>  </string></value></data></array>");
            Assert.Equal(new[] { "USB", "  " }, ifc.Rig.get_modes());

            Reply("main.set_frequency", "<double>7035000.000000</double>");
            // The argument is given in MHz and sent as 14070000 (Hz); the 7035000 Hz reply comes
            // back as 7.035.
            Assert.Equal(7.035, ifc.LOGic.main.set_frequency(14.07));
            Assert.Contains("<value><double>14070000</double></value>", Request(3));

            Reply("text.add_tx_bytes", "");
            ifc.Text.add_tx_bytes(new byte[] { 1, 2, 255 });
            Assert.Contains("<value><base64>AQL/</base64></value>", Request(4));

            Reply("text.get_rx_length", "<i4>5</i4>");
            Reply("text.get_rx", "<base64>aGVsbG8=</base64>");
            // get_rx_all first asks get_rx_length (Request(5)) and then get_rx from 0 for that
            // length (Request(6)), decoding the base64 reply to text.
            Assert.Equal("hello", ifc.LOGic.text.get_rx_all());
            Assert.Contains("<param><value><i4>0</i4></value></param><param><value><i4>5</i4></value></param>", Request(6));

            Reply("fldigi.list", "<array><data><value><struct><member><name>name</name><value>fldigi.list</value></member>"
                + "<member><name>n</name><value><int>3</int></value></member></struct></value></data></array>");
            XmlRpcStruct[] list = ifc.FLDigi.list();
            Assert.Equal("fldigi.list", list[0]["name"]);
            Assert.Equal(3, list[0]["n"]);

            Reply("main.get_trx_state", "<boolean>1</boolean>");
            // A boolean reply where the proxy expects another type is not converted and surfaces
            // as InvalidCastException.
            Assert.Throws<InvalidCastException>(() => ifc.Main.get_trx_state());

            Reply("log.set_call", "");
            Assert.Equal("", ifc.Log.set_call("W1AW"));
            // Index 9 because list was call 7 and get_trx_state call 8.
            Assert.Contains("<params><param><value><string>W1AW</string></value></param></params>", Request(9));
        }

        [Fact]
        public void FaultsThrowOrAreTrapped()
        {
            var ifc = new Ifc();
            // Both methods get the same fault struct, faultCode -1 and a faultString.
            replies["log.get_call"] = replies["main.get_frequency"] = "<fault><value><struct><member><name>faultCode</name><value><i4>-1</i4></value></member>"
                + "<member><name>faultString</name><value>log.get_call: no</value></member></struct></value></fault>";
            var f = Assert.Throws<XmlRpcFaultException>(() => ifc.Log.get_call());
            Assert.Contains("[-1] log.get_call: no", f.Message);

            // While trapping, a fault gives the default result (null, 0) and the exception is kept
            // in LastTrappedError instead of thrown.
            ifc.TrapServerErrors = true;
            Assert.Null(ifc.Log.get_call());
            Assert.Equal(0, ifc.LOGic.main.get_frequency());
            Assert.IsType<XmlRpcFaultException>(ifc.LastTrappedError);
        }

        [Fact]
        public void TestConnectionReturnsTheErrorEvenWhileTrapping()
        {
            var ifc = new Ifc();
            Reply("fldigi.version", "4.1.23");
            Assert.Null(ifc.TestConnection());

            // With the listener stopped the connection fails; TestConnection still returns that
            // WebException while trapping and leaves TrapServerErrors on.
            listener.Stop();
            ifc.TrapServerErrors = true;
            Assert.IsType<WebException>(ifc.TestConnection());
            Assert.True(ifc.TrapServerErrors);
        }

        [Fact]
        public void LOGicConvertsUnits()
        {
            var ifc = new Ifc();
            // Culture is per thread and decimal parsing could follow it, so it is fixed here and
            // restored after the de-DE check.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            Reply("rx.get_data", "<base64></base64>");
            // An empty base64 reply gives null rather than "".
            Assert.Null(ifc.LOGic.rx.get_data());
            Reply("rx.get_data", "<base64>aGk=</base64>");
            Assert.Equal("hi", ifc.LOGic.rx.get_data());

            Reply("log.get_frequency", "14071.500");
            // The text reply in kHz, 14071.500, becomes 14.0715 as a decimal; an empty reply
            // becomes null.
            Assert.Equal(14.0715m, ifc.LOGic.log.get_frequency());
            Reply("log.get_frequency", "");
            Assert.Null(ifc.LOGic.log.get_frequency());
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");    // the server's dot is no group separator here
            Reply("log.get_frequency", "14071.500");
            Assert.Equal(14.0715m, ifc.LOGic.log.get_frequency());
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;

            Reply("main.get_frequency", "<double>14070000.000000</double>");
            Assert.Equal(14.07, ifc.LOGic.main.get_frequency());
            Reply("main.get_trx_state", "rx");
            // The state text is returned upper-cased.
            Assert.Equal("RX", ifc.LOGic.main.get_trx_state());
        }
    }
}
