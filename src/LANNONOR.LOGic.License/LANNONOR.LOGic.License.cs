/*
 * Reads the single *.license file in the working directory as a read-only configuration section
 * named "License", derives issue and expiry dates, and, when given a password, checks the stored
 * Key against an encryption of the license's own fields. The constructor works in a fixed order:
 * find the file, point the base configuration at it, read the keys, then compute dates and
 * validity. Two layouts are handled, one with LicenseIssued and an older one with only
 * UpdatesThrough. LicenseSerializable is a data-contract copy of the fields, and the conversion
 * members map between the two classes.
 */
using LANNONOR.Config;
using LANNONOR.Encryption2;
using System;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Text;

namespace LANNONOR.LOGic.License
{
    public class License : LANNONORConfig
    {
        public string Product { get; set; }
        public string CustNo { get; set; }
        public string Callsigns { get; set; }
        public string Callsign { get; set; }
        public string LicenseIssued { get; set; }
        public DateTime LicenseIssuedDate { get; set; }
        public string UpdatesThrough { get; set; }
        public string Expires { get; set; }
        public DateTime ExpiresDate { get; set; }
        public string FName { get; set; }
        public string LName { get; set; }
        public string Address { get; set; }
        public string City { get; set; }
        public string StateProv { get; set; }
        public string PostalCode { get; set; }
        public string Country { get; set; }
        public string Email { get; set; }
        public string Key { get; set; }
        public string KeyString { get; set; }
        public bool LicenseValid { get; set; }
        public int LicenseVersion { get; set; }


        /// <summary>
        /// The search runs in the current working directory and needs exactly one match; zero or
        /// several matches throw before any configuration is read.
        /// </summary>
        public License(string EncryptionPassword = null) : base(false)
        {
            string[] licFile = Directory.GetFiles(Directory.GetCurrentDirectory(), "*.license");
            if (licFile.Count() == 0)
                throw new Exception("No license file found (" +
                    Directory.GetCurrentDirectory() + ")");
            if (licFile.Count() > 1)
                throw new Exception("More than one license file found (" +
                    Path.Combine(Directory.GetCurrentDirectory(), "*.license") + ")");

            // These base-class calls come before ReadKeysFromConfig, because they name the file
            // and section that the read uses.
            SetReadOnly();
            SetConfigurationFileName(licFile[0]);
            SetConfigurationSection("License");
            ReadKeysFromConfig();
            // LicenseValid is the key check's result below, never a value from the file.
            LicenseValid = false;

            // Callsigns must be present in the file. Its first comma-separated entry becomes the
            // primary callsign, so "W1AW,K1ABC" gives "W1AW", and a value with no comma gives the
            // whole string.
            Callsigns = Callsigns.Trim();
            Callsign = Callsigns.Split(',')[0];

            string key;
            // The presence of LicenseIssued selects the layout. Both branches build the check
            // string from the values as read, so Expires goes in as read even when it is blank and
            // defaulted further down.
            if (LicenseIssued != null)
            {
                key = (Product + CustNo + Callsigns + LicenseIssued + Expires + LName + FName);
                // ParseExact throws unless the value matches yyyyMMdd exactly, eight digits.
                LicenseIssuedDate = DateTime.ParseExact(LicenseIssued, "yyyyMMdd",
                    System.Globalization.CultureInfo.InvariantCulture);
                LicenseVersion = 2;
            }
            else // support the old format
            {
                key = (Product + CustNo + Callsigns + UpdatesThrough + Expires);

                // Old licenses carry only an updates-through date, so the issue date is taken as
                // one year earlier: 20240315 gives 20230315. LicenseIssued is then filled in, so
                // later code sees both layouts alike.
                DateTime uT = DateTime.ParseExact(UpdatesThrough, "yyyyMMdd",
                    System.Globalization.CultureInfo.InvariantCulture);
                LicenseIssuedDate = uT.AddYears(-1);
                LicenseIssued = LicenseIssuedDate.ToString("yyyyMMdd");

                LicenseVersion = 1;
            }
            // A missing expiry defaults to one year after the issue date, so a license issued
            // 20230315 expires 20240315.
            if (String.IsNullOrWhiteSpace(Expires))
                Expires = LicenseIssuedDate.AddYears(1).ToString("yyyyMMdd");

            ExpiresDate = DateTime.ParseExact(Expires, "yyyyMMdd",
                System.Globalization.CultureInfo.InvariantCulture);

            // KeyString is the check string, Base64-encoded from its ASCII bytes, while the
            // comparison below encrypts its UTF-8 bytes.
            KeyString = Convert.ToBase64String(Encoding.ASCII.GetBytes(key));

            // Without a password LicenseValid stays false. With one, the encrypted check string is
            // written as uppercase hex pairs, and it must equal Key exactly, letter case included.
            if (!String.IsNullOrWhiteSpace(EncryptionPassword))
            {
                byte[] encrypted = Encryption.Encrypt(Encoding.UTF8.GetBytes(key), EncryptionPassword);
                string encryptString = BitConverter.ToString(encrypted).Replace("-", "");  // No dashes

                LicenseValid = Key == encryptString;
            }
        }
        /// <summary>
        /// Builds a License through the parameterless constructor, which reads the license file
        /// again, and then overwrites the listed fields with the values from the serializable copy.
        /// </summary>
        public static explicit operator License(LicenseSerializable l)
        {
            License license = new License()
            {
                CustNo = l.CustNo,
                Callsigns = l.Callsigns,
                Callsign = l.Callsign,
                LicenseIssuedDate = l.LicenseIssuedDate,
                ExpiresDate = l.ExpiresDate,
                FName = l.FName,
                LName = l.LName,
                Address = l.Address,
                City = l.City,
                StateProv = l.StateProv,
                PostalCode = l.PostalCode,
                Country = l.Country,
                Email = l.Email,
                KeyString = l.KeyString,
                Key = l.Key,
                LicenseValid = l.LicenseValid,
            };
            return license;
        }
        /// <summary>
        /// Copies the fields of the instance passed in, not of this one, into a new
        /// LicenseSerializable.
        /// </summary>
        public LicenseSerializable GetSerializable(License l)
        {
            LicenseSerializable license = new LicenseSerializable()
            {
                Product = l.Product,
                CustNo = l.CustNo,
                Callsigns = l.Callsigns,
                Callsign = l.Callsign,
                LicenseIssuedDate = l.LicenseIssuedDate,
                ExpiresDate = l.ExpiresDate,
                FName = l.FName,
                LName = l.LName,
                Address = l.Address,
                City = l.City,
                StateProv = l.StateProv,
                PostalCode = l.PostalCode,
                Country = l.Country,
                Email = l.Email,
                KeyString = l.KeyString,
                Key = l.Key,
                LicenseValid = l.LicenseValid,
            };

            return license;
        }
    }
    /// <summary>
    /// Plain public fields marked for data-contract serialization under the urn:WCFLicense
    /// namespace.
    /// </summary>
    [DataContract(Namespace = "urn:WCFLicense")]
    public class LicenseSerializable
    {
        [DataMember]
        public string Product;
        [DataMember]
        public string CustNo;
        [DataMember]
        public string Callsigns;
        [DataMember]
        public string Callsign;
        [DataMember]
        public DateTime LicenseIssuedDate;
        [DataMember]
        public DateTime ExpiresDate;
        [DataMember]
        public string FName;
        [DataMember]
        public string LName;
        [DataMember]
        public string Address;
        [DataMember]
        public string City;
        [DataMember]
        public string StateProv;
        [DataMember]
        public string PostalCode;
        [DataMember]
        public string Country;
        [DataMember]
        public string Email;
        [DataMember]
        public string KeyString;
        [DataMember]
        public string Key;
        [DataMember]
        public bool LicenseValid;
        [DataMember]
        public int LicenseVersion;
    }
}
