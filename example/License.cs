/*
 * Builds a License from the optional password and prints its holder, address, issue and expiry
 * details, key and validity; an exception from the constructor is printed and ends the command.
 */
using System;
using LANNONOR.LOGic.License;

namespace Example
{
    static partial class Program
    {
        /// <summary>license PASSWORD: reads the one *.license file in the current folder</summary>
        static void Cmd_license(string[] a)
        {
            License l;
            // With no argument, the constructor receives null as the password.
            try { l = new License(a.Length > 0 ? a[0] : null); }
            catch (Exception e) { Console.WriteLine("error: " + e.Message); return; }
            Console.WriteLine("Product={0} CustNo={1} Callsigns={2} Callsign={3} Name={4} {5}", l.Product, l.CustNo, l.Callsigns, l.Callsign, l.FName, l.LName);
            Console.WriteLine("Address={0}, {1}, {2} {3}, {4} Email={5}", l.Address, l.City, l.StateProv, l.PostalCode, l.Country, l.Email);
            // The two date properties are printed as year-month-day next to their raw
            // counterparts.
            Console.WriteLine("LicenseVersion={0} LicenseIssued={1} LicenseIssuedDate={2:yyyy-MM-dd} UpdatesThrough={3} Expires={4} ExpiresDate={5:yyyy-MM-dd}",
                l.LicenseVersion, l.LicenseIssued, l.LicenseIssuedDate, l.UpdatesThrough, l.Expires, l.ExpiresDate);
            Console.WriteLine("KeyString={0} Key={1} LicenseValid={2}", l.KeyString, l.Key, l.LicenseValid);
        }
    }
}
