using System.Net;

namespace LANNONOR.UtilFunctions.IP
{
    /// <summary>
    /// Splits "host", "host:port" or "a.b.c.d:port" into the host and the port; IPAddress is set
    /// when the host is an address literal, and stays null for a name.
    /// </summary>
    public class ParseIPAddress
    {
        public string HostWithoutPort { get; private set; }
        public int? Port { get; private set; }
        public IPAddress IPAddress { get; private set; }

        public void Parse(string host)
        {
            HostWithoutPort = host;
            Port = null;
            IPAddress = null;
            IPAddress address;
            // TryParse reads "[::1]:7300" as an address too, dropping the port, so that form is split below.
            if (!host.Contains("]:") && IPAddress.TryParse(host, out address))
            {
                IPAddress = address;
                return;
            }
            int colon = host.LastIndexOf(':');
            int port;
            if (colon > 0 && int.TryParse(host.Substring(colon + 1), out port))
            {
                HostWithoutPort = host.Substring(0, colon);
                Port = port;
            }
            if (IPAddress.TryParse(HostWithoutPort, out address))
            {
                IPAddress = address;
            }
        }
    }
}
