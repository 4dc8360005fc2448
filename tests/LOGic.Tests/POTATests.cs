/*
 * Checks POTA against a local HTTP server that Serve starts and points the POTA_URL environment
 * variable at. The first test covers spot mapping, skipping spots already returned, and the result
 * on a server error. The second passes spot comments through QSL.Process, FindVia and
 * GetViaFromQSLInfo to get a QSL route.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using LANNONOR.POTAApp;
using Xunit;

namespace LOGic.Tests
{
    public class POTATests
    {
        /// <summary>
        /// The third entry repeats spotId 7 with a later time and another spotter.
        /// </summary>
        const string Feed = "[{\"spotId\":7,\"activator\":\"K1ABC\",\"frequency\":14062,\"mode\":\"CW\",\"reference\":\"K-0001\",\"spotTime\":\"2024-06-01T14:05:00\",\"spotter\":\"W1AW\",\"comments\":\"QRP\"},"
            + "{\"spotId\":8,\"activator\":\"EA5XX\",\"frequency\":7144.5,\"mode\":\"SSB\",\"reference\":\"EA-0123\",\"spotTime\":\"2024-06-01T14:07:00\",\"spotter\":\"EA5YY\",\"comments\":\"\"},"
            + "{\"spotId\":7,\"activator\":\"K1ABC\",\"frequency\":14062,\"mode\":\"CW\",\"reference\":\"K-0001\",\"spotTime\":\"2024-06-01T14:06:00\",\"spotter\":\"N1XYZ\",\"comments\":\"again\"}]";

        /// <summary>Serves one answer at a local URL and points the POTA_URL setting at it.</summary>
        static HttpListener Serve(int status, string body)
        {
            // Binding to port 0 lets the system pick a free port; stopping the probe frees it for
            // HttpListener.
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            // Answers every request with the same status and body until the listener stops; then
            // GetContext throws and the loop returns.
            Task.Run(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext c;
                    try { c = listener.GetContext(); } catch { return; }
                    byte[] b = Encoding.UTF8.GetBytes(body);
                    c.Response.StatusCode = status;
                    c.Response.OutputStream.Write(b, 0, b.Length);
                    c.Response.Close();
                }
            });
            Environment.SetEnvironmentVariable("POTA_URL", "http://127.0.0.1:" + port + "/spot/activator");
            return listener;
        }

        [Fact]
        public void RequestReturnsEachSpotOnceAndServerErrorGivesNull()
        {
            using (var server = Serve(200, Feed))
            using (var pota = new POTA())
            {
                var first = pota.Request();
                // Three entries give two spots, so a repeated ID is returned once, in its first
                // form.
                Assert.Equal(new[] { 7, 8 }, Array.ConvertAll(first, s => s.ID));
                Assert.Equal("K1ABC", first[0].Call);
                Assert.Equal("W1AW", first[0].Spot_by);
                // The feed gives frequency in kHz and the spot holds MHz: 14062 becomes 14.062.
                Assert.Equal(14.062, first[0].Freq, 6);
                // The comment joins mode, POTA, reference and the spotter's comments.
                Assert.Equal("CW POTA K-0001 QRP", first[0].Comment);
                Assert.Equal(new DateTime(2024, 6, 1, 14, 5, 0), first[0].Spot_datet);
                Assert.StartsWith("2 spots at ", pota.StatusText);

                // A second request gets the same three entries but returns none, because both IDs
                // were kept; the processed count stays 2.
                Assert.Empty(pota.Request());
                Assert.StartsWith("0 spots at ", pota.StatusText);
                Assert.Equal(2, pota.ProcessedListCount);
            }
            using (var server = Serve(500, "down"))
            using (var pota = new POTA())
            {
                // On status 500 Request returns null, StatusCode is empty and StatusMessage names
                // the status.
                Assert.Null(pota.Request());
                Assert.Equal("", pota.StatusCode);
                Assert.Contains("500", pota.StatusMessage);
            }
        }

        [Theory]
        [InlineData("tu qsl mgr ea5xx/p", "EA5XX/P")]
        [InlineData("LOTW ONLY", "LOTW ONLY")]
        [InlineData("lotw or eqsl", "LOTW OR EQSL")]
        [InlineData("eqsl", "EQSL")]
        [InlineData("BURO", "BUREAU")]
        [InlineData("HC", "HOME CALL")]
        [InlineData("qsl via hc1abc", "HC1ABC")]
        [InlineData("via aurora 599 qsl via w1aw", "W1AW")]
        [InlineData("QSL VIA JO59AB", null)]
        [InlineData("tnx qso", null)]
        public void QSLRouteFromSpotComment(string comment, string route)
        {
            // In the data rows, a manager call becomes the route, and LOTW, eQSL, bureau and home
            // call words map to fixed texts. With several vias, the call after "qsl via" wins. A
            // via followed by a grid locator, or no route at all, gives null.
            Assert.Equal(route, QSL.GetViaFromQSLInfo(QSL.FindVia(QSL.Process(comment))));
        }
    }
}
