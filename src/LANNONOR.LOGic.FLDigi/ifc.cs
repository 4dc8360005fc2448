/*
 * Gives typed access to an FLDigi XML-RPC server at localhost port 7362. Each interface maps C#
 * methods to remote method names through XmlRpcMethod attributes, and Ifc builds one proxy per
 * interface against the same URL. _LOGic then wraps some of those proxies with conversions: raw
 * bytes become UTF-8 strings, Hz becomes kHz or megahertz, and state text is upper-cased. Error
 * trapping is a static setting on XmlRpcProxyGen, so the Ifc members that read or change it act on
 * every proxy at once.
 */
using System;
using System.Globalization;
using CookComputing.XmlRpc;
using LANNONOR.UtilFunctions;

namespace LANNONOR.LOGic.FLDigi
{
    /// <summary>
    /// Each method sends the rig.* name given in its attribute; XmlRpcProxyGen.Create generates the
    /// implementation in the Ifc constructor.
    /// </summary>
    public interface RigProxy : IXmlRpcProxy
    {
        [XmlRpcMethod("rig.get_mode")]
        String get_mode();

        [XmlRpcMethod("rig.set_mode")]
        void set_mode(String Mode);

		[XmlRpcMethod("rig.get_modes")]
		String[] get_modes();

        [XmlRpcMethod("rig.get_name")]
        String get_name();

        [XmlRpcMethod("rig.set_name")]
        void set_name(String Name);

        [XmlRpcMethod("rig.get_bandwidths")]
        String[] get_bandwidths();
    }

    /// <summary>
    /// The setters are declared to return the server's String reply, while the rig setters return
    /// nothing.
    /// </summary>
    public interface LogProxy : IXmlRpcProxy
    {
        [XmlRpcMethod("log.clear")]
        void clear();

        [XmlRpcMethod("log.get_az")]
        String get_az();

        [XmlRpcMethod("log.get_band")]
        String get_band();

        [XmlRpcMethod("log.get_call")]
        String get_call();

        [XmlRpcMethod("log.get_country")]
        String get_country();

        [XmlRpcMethod("log.get_exchange")]
        String get_exchange();

        [XmlRpcMethod("log.get_frequency")]
        String get_frequency();

        [XmlRpcMethod("log.get_locator")]
        String get_locator();

        [XmlRpcMethod("log.get_name")]
        String get_name();

        [XmlRpcMethod("log.get_notes")]
        String get_notes();

        [XmlRpcMethod("log.get_province")]
        String get_province();

        [XmlRpcMethod("log.get_qth")]
        String get_qth();

        [XmlRpcMethod("log.get_rst_in")]
        String get_rst_in();

        [XmlRpcMethod("log.get_rst_out")]
        String get_rst_out();

        [XmlRpcMethod("log.get_serial_number")]
        String get_serial_number();

        [XmlRpcMethod("log.get_serial_number_sent")]
        String get_serial_number_sent();

        [XmlRpcMethod("log.set_call")]
        String set_call(String Call);

        [XmlRpcMethod("log.set_exchange")]
        String set_exchange(String Exchange);

        [XmlRpcMethod("log.set_locator")]
        String set_locator(String Locator);

        [XmlRpcMethod("log.set_name")]
        String set_name(String Name);

        [XmlRpcMethod("log.set_qth")]
        String set_qth(String QTH);

        [XmlRpcMethod("log.set_rst_in")]
        String set_rst_in(String RST);

        [XmlRpcMethod("log.set_rst_out")]
        String set_rst_out(String RST);

        [XmlRpcMethod("log.set_serial_number")]
        String set_serial_number(String SerialNumber);
    }

    public interface TextProxy : IXmlRpcProxy
    {
        [XmlRpcMethod("text.add_tx")]
        void add_tx(String Text);

        [XmlRpcMethod("text.add_tx_bytes")]
        void add_tx_bytes(Byte[] Text);

        [XmlRpcMethod("text.clear_rx")]
        void clear_rx();

        [XmlRpcMethod("text.clear_tx")]
        void clear_tx();

        /// <summary>
        /// Returns raw bytes for the range from Start of Length bytes; callers such as
        /// _text.get_rx_all decode them.
        /// </summary>
        [XmlRpcMethod("text.get_rx")]
        Byte[] get_rx(int Start, int Length);

        [XmlRpcMethod("text.get_rx_length")]
        int get_rx_length();

    }

    /// <summary>
    /// Frequencies here are plain Hz as doubles; _main scales them to and from megahertz.
    /// </summary>
    public interface MainProxy : IXmlRpcProxy
    {
        /// <summary>
        /// The C# method name is independent of the remote name in the attribute, and
        /// _main.set_frequency calls it under this exact name.
        /// </summary>
        [XmlRpcMethod("main.set_frequency")]    // Set current frequency (Hz) and return new frequency
        double set_frequeny(double Hz);

        [XmlRpcMethod("main.get_frequency")]    // Get current frequency (Hz)
        double get_frequency();

        [XmlRpcMethod("main.rx")]               // Receive
        void rx();

        [XmlRpcMethod("main.tx")]               // Transmit
        void tx();

        [XmlRpcMethod("main.tune")]             // Tune
        void tune();

        [XmlRpcMethod("main.abort")]            // Abort current activity (tx/rx/tune)
        void abort();

        [XmlRpcMethod("main.get_trx_state")]    // Get current trx state
        String get_trx_state();

        [XmlRpcMethod("main.get_trx_status")]    // Get current trx status
        String get_trx_status();
    }


    /// <summary>
    /// Holds one proxy per remote namespace, all sharing one URL, plus the _LOGic wrapper built on
    /// top of them.
    /// </summary>
    public class Ifc
    {
        /// <summary>
        /// version is the call TestConnection uses as a probe of whether the server answers.
        /// </summary>
        public interface FLDigiProxy : IXmlRpcProxy
        {
            [XmlRpcMethod("fldigi.version")]
            String version();

            [XmlRpcMethod("fldigi.terminate")]
            void terminate(int flag);

            [XmlRpcMethod("fldigi.list")]
			XmlRpcStruct[] list();
        }

        public FLDigiProxy FLDigi { get; private set; }
        
        public LogProxy Log { get; private set; }

        /// <summary>
        /// The constructor fills this public field, and the Rig property returns whatever it holds
        /// when read.
        /// </summary>
        public RigProxy _Rig = null;
        public RigProxy Rig
        {
            get
            {
                return _Rig;
            }
        }

        /// <summary>
        /// Only _LOGic._rx uses this proxy, decoding its bytes as UTF-8.
        /// </summary>
        public interface RxProxy : IXmlRpcProxy
        {
            [XmlRpcMethod("rx.get_data")]
            Byte[] get_data();
        }


        public RxProxy _Rx = null;
        public RxProxy Rx
        {
            get
            {
                return _Rx;
            }
        }

        /// <summary>
        /// RxTx and Tx below are exposed only as raw byte proxies, with no wrapper in _LOGic.
        /// </summary>
        public interface RxTxProxy : IXmlRpcProxy
        {
            [XmlRpcMethod("rxtx.get_data")]
            Byte[] get_data();
        }

        public RxTxProxy RxTx { get; private set; }

        public interface TxProxy : IXmlRpcProxy
        {
            [XmlRpcMethod("tx.get_data")]
            Byte[] get_data();
        }

        public TxProxy Tx { get; private set; }

        public TextProxy _Text = null;
        public TextProxy Text
        {
            get
            {
                return _Text;
            }
        }

        public MainProxy Main { get; private set; }


        public _LOGic LOGic { get; private set; }


        /// <summary>
        /// LOGic is created last and receives this instance; its helpers keep the Ifc and read the
        /// proxy properties on each call rather than copying them here.
        /// </summary>
        public Ifc()
        {
            String url = "http://localhost:7362";   // Not fancy (no https)

			FLDigi = XmlRpcProxyGen.Create<FLDigiProxy>(url);
            Log = XmlRpcProxyGen.Create<LogProxy>(url);
			_Rig = XmlRpcProxyGen.Create<RigProxy>(url);
			_Rx = XmlRpcProxyGen.Create<RxProxy>(url);
            RxTx = XmlRpcProxyGen.Create<RxTxProxy>(url);
            Tx = XmlRpcProxyGen.Create<TxProxy>(url);
			_Text = XmlRpcProxyGen.Create<TextProxy>(url);
			Main = XmlRpcProxyGen.Create<MainProxy>(url);

            LOGic = new _LOGic(this);
        }

        /// <summary>
        /// This forwards to a static setting, so changing it here also changes the behaviour of
        /// other Ifc instances and of any other proxy made by XmlRpcProxyGen.
        /// </summary>
        public bool TrapServerErrors
        {
            get { return XmlRpcProxyGen.TrapErrors; }
            set { XmlRpcProxyGen.TrapErrors = value; }
        }

        /// <summary>
        /// This is read from the same static store, so it may hold an error raised through a proxy
        /// other than this instance's.
        /// </summary>
        public Exception LastTrappedError
        {
            get { return XmlRpcProxyGen.LastTrappedServerError; }
        }

        /// <summary>
        /// Test the connection between this machine and the FLDigi XML-RPC server
        /// </summary>
        /// <returns>The exception raised, or null when the server answered</returns>
        public Exception TestConnection()
        {
            // Save the current value for TrapErrors setting
            bool save = XmlRpcProxyGen.TrapErrors;
            // Trapping is switched off so that a failure in version() reaches the catch block
            // below as an exception.
            XmlRpcProxyGen.TrapErrors = false;

            Exception returnException = null;
            try
            {
                FLDigi.version();
            }
            catch (Exception ex)
            {
                // Any exception type counts as a failed connection and is returned to the caller
                // instead of being rethrown.
                returnException = ex;
            }

            // This is reached whether or not version() threw, because the catch above handles
            // every exception, so the caller's setting is always restored.
            XmlRpcProxyGen.TrapErrors = save;
            return returnException;
        }


        /// <summary>
        /// This delegates to the shared helper in UtilFunctions, which defines how the messages of
        /// nested exceptions are combined.
        /// </summary>
        public String WalkExceptionMessages(Exception ex)
        {
            return ExceptionExtensions.WalkExceptionMessages(ex);
        }

    }


    /// <summary>
    /// Class to provide higher level access to the XmlRpc interface methods
    /// </summary>
    public class _LOGic
    {
        /// <summary>
        /// These four helper groups are created in the constructor, and each wraps the proxies of
        /// one remote namespace.
        /// </summary>
        public _rx rx { get; private set; }
        public _log log { get; private set; }
        public _text text { get; private set; }
        public _main main { get; private set; }



        /// <summary>
        /// All helpers share the same Ifc, so they all talk to the same server with the same
        /// trapping setting.
        /// </summary>
        public _LOGic(Ifc ifc)
        {
            rx = new _rx(ifc);
            log = new _log(ifc);
            text = new _text(ifc);
            main = new _main(ifc);
        }

        public class _rx
        {
            private Ifc _ifc;

            public _rx(Ifc ifc)
            {
                _ifc = ifc;
            }

            /// <summary>
            /// Returns null for both a null and an empty reply, never an empty string, so callers
            /// should test for null.
            /// </summary>
            public String get_data()
            {
                Byte[] bytes = _ifc.Rx.get_data();
                if (bytes == null || bytes.Length == 0)
                    return null;

                return System.Text.Encoding.UTF8.GetString(bytes);
            }
        }

        public class _log
        {
            private Ifc _ifc;

            public _log(Ifc ifc)
            {
                _ifc = ifc;
            }

            public Decimal? get_frequency()
            {
                // The initial 0 is overwritten by TryParse; for example, "14070000" parses to
                // 14070000 and becomes 14070 kHz.
                Decimal val = 0;
                // The log frequency arrives as text; an empty or non-numeric string yields null
                // rather than an exception. The server writes a dot as the decimal separator, so it
                // is read in the invariant culture whatever the machine settings.
                if (Decimal.TryParse(_ifc.Log.get_frequency(), NumberStyles.Number, CultureInfo.InvariantCulture, out val))
                    return (val / 1000);    // Hz ==> kHz

                return null;
            }
        }

        public class _text
        {
            private Ifc _ifc;

            public _text(Ifc ifc)
            {
                _ifc = ifc;
            }

            /// <summary>
            /// Reads the whole receive buffer in two round trips: the length first, then the bytes
            /// from offset 0 up to that length, decoded as UTF-8.
            /// </summary>
            public String get_rx_all()
            {
				return System.Text.Encoding.UTF8.GetString(_ifc.Text.get_rx(0, _ifc.Text.get_rx_length()));
            }
        }

        public class _main
        {
            private Ifc _ifc;

            public _main(Ifc ifc)
            {
                _ifc = ifc;
            }

            /// <summary>
            /// The server value in Hz is divided by 1E6, so 14070000 Hz is returned as 14.07
            /// megahertz.
            /// </summary>
            public double get_frequency()
            {
                return (_ifc.Main.get_frequency() / 1E6);   // convert to mHz
            }

            public double set_frequency(double mHz)
            {
                // The argument is scaled to Hz before sending, e.g. 14.07 becomes 14070000, and the
                // returned value is scaled back to MHz, as get_frequency does.
                return (_ifc.Main.set_frequeny(mHz * 1E6) / 1E6); // convert from and to mHz
            }

            /// <summary>
            /// The state is upper-cased so that callers compare it against upper-case text whatever
            /// case the server sends.
            /// </summary>
            public String get_trx_state()
            {
                return _ifc.Main.get_trx_state().ToUpper();
            }

            /// <summary>
            /// This upper-cases the status like get_trx_state, but being private it can be called
            /// only from inside _main.
            /// </summary>
            private String get_trx_status()
            {
                return _ifc.Main.get_trx_status().ToUpper();
            }
        }
    }
}
