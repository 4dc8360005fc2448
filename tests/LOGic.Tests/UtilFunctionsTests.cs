/*
 * Tests ParseIPAddress, which splits a host from an optional port and fills IPAddress only for
 * literal addresses, and the IsCallsign and IsGridSquare string extensions.
 */
using LANNONOR.UtilFunctions.HamFunctions;
using LANNONOR.UtilFunctions.IP;
using Xunit;

namespace LOGic.Tests
{
    public class UtilFunctionsTests
    {
        /// <summary>
        /// An IPv6 literal keeps its brackets in the host. A host name leaves IPAddress null.
        /// </summary>
        [Theory]
        [InlineData("cluster.example", "cluster.example", null, false)]
        [InlineData("cluster.example:7300", "cluster.example", 7300, false)]
        [InlineData("127.0.0.1:7373", "127.0.0.1", 7373, true)]
        [InlineData("127.0.0.1", "127.0.0.1", null, true)]
        [InlineData("[::1]:7373", "[::1]", 7373, true)]
        public void ParseIPAddressSplitsHostAndPort(string text, string host, int? port, bool isAddress)
        {
            var p = new ParseIPAddress();
            p.Parse(text);
            Assert.Equal(host, p.HostWithoutPort);
            Assert.Equal(port, p.Port);
            Assert.Equal(isAddress, p.IPAddress != null);
        }

        /// <summary>
        /// A six-character locator such as JO59AB passes both checks, while a four-character one is
        /// only a grid.
        /// </summary>
        [Theory]
        [InlineData("DL/G4ABC", true, false)]
        [InlineData("3DA0RU", true, false)]
        [InlineData("JO59AB", true, true)]
        [InlineData("FN54", false, true)]
        [InlineData("BUREAU", false, false)]
        public void CallsignAndGridChecks(string word, bool callsign, bool grid)
        {
            Assert.Equal(callsign, word.IsCallsign());
            Assert.Equal(grid, word.IsGridSquare());
        }
    }
}
