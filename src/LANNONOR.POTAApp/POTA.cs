/*
 * Polls a JSON spot feed and turns each row whose ID hasn't been seen into a Spot. Request
 * downloads and deserializes POTARow objects, then records new IDs in ProcessedIDs. A Timer
 * started in the constructor prunes that dictionary from a thread-pool thread, so both paths lock
 * it. Failures return null with the reason in StatusCode and StatusMessage.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Threading;
using System.Net;
using System.Runtime.Serialization.Json;
using LANNONOR.Spots;

namespace LANNONOR.POTAApp
{
    public class POTA : IDisposable
    {
        public int ProcessedListCount { get { return ProcessedIDs.Count; } }

        int _LastDownloadCount = 0;
        public int LastDownloadCount { get { return _LastDownloadCount; } }
        /// <summary>
        /// Gives e.g. "3 spots at 14:05:09"; before any download the null time formats as empty,
        /// giving "0 spots at ".
        /// </summary>
        public string StatusText => $"{(_LastDownloadCount == 1 ? $"1 spot at {_LastDownloadedUTC:HH:mm:ss}" : $"{_LastDownloadCount} spots at {_LastDownloadedUTC:HH:mm:ss}")}";

        DateTime? _LastDownloadedUTC = null;
        public DateTime? LastDownloadedUTC { get { return _LastDownloadedUTC; } }
        public string URL { get; private set; }
        /// <summary>
        /// Maps spot ID to the local time it was first returned, and is the lock shared by Request
        /// and TimerCallback.
        /// </summary>
        public Dictionary<int, DateTime> ProcessedIDs = new Dictionary<int, DateTime>();
        private Timer Timer;
        private bool disposed = false;
        private const int CleanupInterval = 1000 * 60 * 20; // 20 minutes in milliseconds, one timer hit to remove any items older than 20 mins

        int _Limit = 25;
        public int Limit
        {
            get { return _Limit; }
            set { _Limit = value; ConstructURL(); }
        }

        public string StatusCode { get; private set; }
        public string StatusMessage { get; private set; }

        public POTA()
        {
            ConstructURL();
            Timer = new Timer(TimerCallback, null, CleanupInterval, CleanupInterval);
        }

        ~POTA()
        {
            Dispose();
        }

        public void ConstructURL()
        {
            // The POTA_URL setting points the feed elsewhere (a local server); the fixed one otherwise.
            URL = Environment.GetEnvironmentVariable("POTA_URL") ?? "https://api.pota.app/spot/activator";
        }

        /// <summary>
        /// Drops IDs first seen over 20 minutes ago; with sweeps also 20 minutes apart, one added
        /// at 10:01 survives the 10:20 sweep (cutoff 10:00) and goes at 10:40. A removed ID still
        /// in the feed is returned again.
        /// </summary>
        private void TimerCallback(Object state)
        {
            lock (ProcessedIDs)
            {
                DateTime cutoff = DateTime.Now.AddMilliseconds(-CleanupInterval);
                // ToList copies the keys first, since removing from a Dictionary while enumerating
                // it throws.
                foreach (var x in ProcessedIDs.Where(x => x.Value < cutoff).Select(y => new { y.Key }).ToList())
                {
                    ProcessedIDs.Remove(x.Key);
                }
            }
        }

        public Spot[] Request()
        {
            List<POTARow> R;

            try
            {
                // These ServicePointManager settings are process-wide, so they also apply to other
                // HttpWebRequests.
                ServicePointManager.Expect100Continue = true;
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

                HttpWebRequest httpWebRequest = WebRequest.Create(URL) as HttpWebRequest;
                using (HttpWebResponse webResponse = httpWebRequest.GetResponse() as HttpWebResponse)
                {
                    // GetResponse throws WebException for error statuses, so those reach the catch
                    // with an empty StatusCode instead.
                    if (webResponse.StatusCode != HttpStatusCode.OK)
                    {
                        StatusCode = webResponse.StatusCode.ToString();
                        StatusMessage = webResponse.StatusDescription;
                        return null;
                    }
                    DataContractJsonSerializer js = new DataContractJsonSerializer(typeof(POTARow[]));
                    R = ((POTARow[])js.ReadObject(webResponse.GetResponseStream())).ToList();
                }
            }
            catch (Exception e)
            {
                // The status properties are written only on failure, so after a later success they
                // still hold the old values.
                StatusCode = "";
                StatusMessage = e.Message;
                return null;
            }

            List<Spot> Spots = new List<Spot>();
            // Each ID is recorded before its Spot is built, so a repeat within one download is
            // skipped too.
            lock (ProcessedIDs)
            {
                foreach (POTARow row in R)
                {
                    if (!ProcessedIDs.ContainsKey(row.spotId))
                    {
                        ProcessedIDs.Add(row.spotId, DateTime.Now);
                        // Spot_datet parses spotTime here, outside the try: a null or unparsable
                        // value throws to the caller with this row's ID already recorded. Freq
                        // 14074 becomes 14.074; Comment reads e.g. "CW POTA K-1234 QRT".
                        Spots.Add(new Spot()
                        {
                            Spot_by = row.spotter,
                            Call = row.activator,
                            Comment = row.mode + " POTA " + row.reference + " " + row.comments,
                            Freq = row.frequency / 1000,
                            Spot_datet = row.Spot_datet,
                            ID = row.spotId
                        });
                    }
                }
            }
            // Counts only new spots, so a download of already-seen rows records 0.
            _LastDownloadCount = Spots.Count();
            _LastDownloadedUTC = DateTime.UtcNow;

            return Spots.ToArray();
        }

        /// <summary>
        /// The flag limits Timer.Dispose to the first call, including the one from the finalizer.
        /// </summary>
        public void Dispose()
        {
            if (!disposed)
            {
                Timer.Dispose();
            }
            disposed = true;
        }
    }

    /// <summary>
    /// Spot_datet has no DataMember, so the serializer skips it and it parses spotTime on every
    /// read.
    /// </summary>
    [System.Runtime.Serialization.DataContract]
    public class POTARow
    {
        [System.Runtime.Serialization.DataMemberAttribute(Name = "spotId")]
        public int spotId { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "activator")]
        public string activator { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "frequency")]
        public double frequency { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "mode")]
        public string mode { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "reference")]
        public string reference { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "parkName")]
        public string parkName { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "spotTime")]
        public string spotTime { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "spotter")]
        public string spotter { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "comments")]
        public string comments { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "source")]
        public string source { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "invalid")]
        public bool? invalid { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "name")]
        public string name { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "grid4")]
        public string grid4 { get; set; }

        [System.Runtime.Serialization.DataMemberAttribute(Name = "grid6")]
        public string grid6 { get; set; }

        public DateTime Spot_datet { get { return DateTime.Parse(spotTime); } }

    }
}
