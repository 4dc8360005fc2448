/*
 * Keys a serial control line, DTR or RTS, as push-to-talk while a sound play queue is playing.
 * Setup releases any earlier port and opens a pooled port. It then binds pttdelegate to the
 * keyHardwareIO method for the chosen line and subscribes a PttEventRelay, whose start and stop
 * handlers set PTT on this queue. The PTT setter drives the line only while pttPooledPort is set,
 * so before Setup or after Dispose it just records the value. Dispose undoes Setup in the same
 * order.
 */
using System;
using System.IO.Ports;
using LANNONOR.ComPort;

namespace LANNONOR.LOGic.Sound {
    [System.Runtime.InteropServices.GuidAttribute("85D7EE35-6569-4511-8966-E59B6EB1B72E")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class PlayQueue : LANNONOR.Sound.PlayQueue, IDisposable {

        public SerialLineEnum Line {
            get {
                return new SerialLineEnum();
            }
        }

        public string pttPort {
            get {
                return pttPooledPort != null ? pttPooledPort.PortName : "";
            }
        }

        public SerialLines pttLine {
            get {
                if (pttIO != null) {
                    // Delegate equality matches on target and method, so these checks find which
                    // keyHardwareIO method Setup bound. Setup and Dispose null pttIO, so an
                    // unconfigured queue reports none.
                    if (pttdelegate == pttIO.key_dtr) return SerialLines.DTR;
                    if (pttdelegate == pttIO.key_rts) return SerialLines.RTS;
                }
                return SerialLines.none;
            }
        }

        public bool PTT {
            get {
                return _PTT;
            }
            set {
                _PTT = value;
                if(pttPooledPort != null) pttdelegate(_PTT);
            }
        }

        private delegate void setPTTDelegate(bool key);
        private SerialLineEnum _line = new SerialLineEnum();

        private PttEventRelay pttRelay;
        private Pool pttPooledPort;
        private IPort pttComPort;
        private setPTTDelegate pttdelegate;
        private keyHardwareIO pttIO;
        private bool _PTT = false;

        /// <summary>
        /// The relay's caller is set here so its handlers can reach this queue once Setup
        /// subscribes them.
        /// </summary>
        public PlayQueue() {
            pttRelay = new PttEventRelay();
            pttRelay.caller = this;
        }

        public void Setup(string pttPortName, SerialLines pttLine) {
            // Removing the handlers first keeps repeated Setup calls from subscribing the relay
            // twice. Removing a handler that was never added does nothing.
            this.OnStartPlaying -= pttRelay.OnStartPlaying;
            this.OnStopPlaying  -= pttRelay.OnStopPlaying;

            // PTT is dropped while the old port is still open, so the line is released before that
            // port is disposed.
            this.PTT = false;
            if (pttPooledPort != null) {
                pttPooledPort.Dispose();
                pttPooledPort = null;
            }
            pttIO = null;

            // An empty port name or SerialLines.none leaves PTT unconfigured: no port, no relays,
            // and setting PTT only records the value.
            if (! string.IsNullOrEmpty(pttPortName) && pttLine != SerialLines.none) {
                // The pool is kept only once its Setup succeeds, so a port that fails to open leaves
                // PTT unconfigured and the reason is thrown.
                Pool pool = new LANNONOR.ComPort.Pool();
                if (!pool.Setup(pttPortName, 0, 0, "Voice PTT (" + pttLine.ToString() + ")",
                    pttLine == SerialLines.DTR,
                    pttLine == SerialLines.RTS,
                    false))
                    throw new Exception(pool.ErrorMsg);
                pttPooledPort = pool;

                pttComPort = pttPooledPort.Library.Port;

                pttIO = new keyHardwareIO();
                pttIO.ComPort = pttComPort;
                if (pttLine == SerialLines.DTR) {
                    pttdelegate = new setPTTDelegate(pttIO.key_dtr);
                } else if (pttLine == SerialLines.RTS) {
                    pttdelegate = new setPTTDelegate(pttIO.key_rts);
                } else {
                    throw new Exception("Invalid value passed to pttLine");
                }

                // Handlers are attached only after the port and delegate exist, so a start event
                // never reaches an unbound pttdelegate.
                this.OnStartPlaying += pttRelay.OnStartPlaying;
                this.OnStopPlaying += pttRelay.OnStopPlaying;
            }
        }

        /// <summary>
        /// Works without a prior Setup: the removals do nothing, and PTT = false only records the
        /// value because no port is held.
        /// </summary>
        public void Dispose() {
            this.OnStartPlaying -= pttRelay.OnStartPlaying;
            this.OnStopPlaying -= pttRelay.OnStopPlaying;

            this.PTT = false;
            if (pttPooledPort != null) {
                pttPooledPort.Dispose();
                pttPooledPort = null;
            }
            pttIO = null;
        }
    }

    /// <summary>
    /// Forwards only the start and stop playing events to the owning queue, turning PTT on and off.
    /// The other queue events are ignored.
    /// </summary>
    public class PttEventRelay : LANNONOR.Sound.IwwPrireNexEvents {
        public PlayQueue caller;

        public void OnAdd() { }
        public void OnQueueStart() { }
        public void OnQueueDone() { }
        public void OnFileStart() { }
        public void OnStartPlaying() { caller.PTT = true; }
        public void OnStopPlaying() { caller.PTT = false; }
    }
}
